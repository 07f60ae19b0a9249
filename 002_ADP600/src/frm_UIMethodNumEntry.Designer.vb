<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_UIMethodNumEntry
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.labMethodName = New System.Windows.Forms.Label
        Me.txtValue = New System.Windows.Forms.TextBox
        Me.picValueBack = New System.Windows.Forms.PictureBox
        Me.picSeparator0 = New System.Windows.Forms.PictureBox
        Me.picHeader = New System.Windows.Forms.PictureBox
        Me.picSeparator1 = New System.Windows.Forms.PictureBox
        Me.picSelect = New System.Windows.Forms.PictureBox
        Me.picBackspace = New System.Windows.Forms.PictureBox
        Me.picQuit = New System.Windows.Forms.PictureBox
        Me.picNum3C = New System.Windows.Forms.PictureBox
        Me.picNum3A = New System.Windows.Forms.PictureBox
        Me.picNum3B = New System.Windows.Forms.PictureBox
        Me.picNum2C = New System.Windows.Forms.PictureBox
        Me.picNum2A = New System.Windows.Forms.PictureBox
        Me.picNum2B = New System.Windows.Forms.PictureBox
        Me.picNum1C = New System.Windows.Forms.PictureBox
        Me.picNum1A = New System.Windows.Forms.PictureBox
        Me.picNum1B = New System.Windows.Forms.PictureBox
        Me.picSeparator2 = New System.Windows.Forms.PictureBox
        Me.picNum4A = New System.Windows.Forms.PictureBox
        Me.picHome = New System.Windows.Forms.PictureBox
        Me.picMethodPicture = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'labMethodName
        '
        Me.labMethodName.BackColor = System.Drawing.Color.Gray
        Me.labMethodName.Font = New System.Drawing.Font("Tahoma", 15.0!, System.Drawing.FontStyle.Regular)
        Me.labMethodName.ForeColor = System.Drawing.Color.Black
        Me.labMethodName.Location = New System.Drawing.Point(240, 186)
        Me.labMethodName.Name = "labMethodName"
        Me.labMethodName.Size = New System.Drawing.Size(163, 26)
        Me.labMethodName.Text = "Label3"
        '
        'txtValue
        '
        Me.txtValue.BackColor = System.Drawing.Color.MidnightBlue
        Me.txtValue.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtValue.Font = New System.Drawing.Font("Tahoma", 15.0!, System.Drawing.FontStyle.Regular)
        Me.txtValue.ForeColor = System.Drawing.Color.White
        Me.txtValue.Location = New System.Drawing.Point(240, 137)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(215, 31)
        Me.txtValue.TabIndex = 113
        Me.txtValue.Text = "1.33299"
        '
        'picValueBack
        '
        Me.picValueBack.BackColor = System.Drawing.Color.MidnightBlue
        Me.picValueBack.Location = New System.Drawing.Point(237, 131)
        Me.picValueBack.Name = "picValueBack"
        Me.picValueBack.Size = New System.Drawing.Size(223, 34)
        '
        'picSeparator0
        '
        Me.picSeparator0.BackColor = System.Drawing.Color.Black
        Me.picSeparator0.Location = New System.Drawing.Point(0, 258)
        Me.picSeparator0.Name = "picSeparator0"
        Me.picSeparator0.Size = New System.Drawing.Size(480, 4)
        '
        'picHeader
        '
        Me.picHeader.BackColor = System.Drawing.Color.Black
        Me.picHeader.Location = New System.Drawing.Point(0, 0)
        Me.picHeader.Name = "picHeader"
        Me.picHeader.Size = New System.Drawing.Size(480, 78)
        '
        'picSeparator1
        '
        Me.picSeparator1.BackColor = System.Drawing.Color.Black
        Me.picSeparator1.Location = New System.Drawing.Point(0, 354)
        Me.picSeparator1.Name = "picSeparator1"
        Me.picSeparator1.Size = New System.Drawing.Size(480, 4)
        '
        'picSelect
        '
        Me.picSelect.Location = New System.Drawing.Point(244, 270)
        Me.picSelect.Name = "picSelect"
        Me.picSelect.Size = New System.Drawing.Size(220, 76)
        '
        'picBackspace
        '
        Me.picBackspace.Location = New System.Drawing.Point(16, 270)
        Me.picBackspace.Name = "picBackspace"
        Me.picBackspace.Size = New System.Drawing.Size(220, 76)
        '
        'picQuit
        '
        Me.picQuit.Location = New System.Drawing.Point(16, 708)
        Me.picQuit.Name = "picQuit"
        Me.picQuit.Size = New System.Drawing.Size(216, 76)
        '
        'picNum3C
        '
        Me.picNum3C.Location = New System.Drawing.Point(318, 530)
        Me.picNum3C.Name = "picNum3C"
        Me.picNum3C.Size = New System.Drawing.Size(145, 76)
        Me.picNum3C.Tag = "3"
        '
        'picNum3A
        '
        Me.picNum3A.Location = New System.Drawing.Point(16, 530)
        Me.picNum3A.Name = "picNum3A"
        Me.picNum3A.Size = New System.Drawing.Size(145, 76)
        Me.picNum3A.Tag = "1"
        '
        'picNum3B
        '
        Me.picNum3B.Location = New System.Drawing.Point(167, 530)
        Me.picNum3B.Name = "picNum3B"
        Me.picNum3B.Size = New System.Drawing.Size(145, 76)
        Me.picNum3B.Tag = "2"
        '
        'picNum2C
        '
        Me.picNum2C.Location = New System.Drawing.Point(318, 448)
        Me.picNum2C.Name = "picNum2C"
        Me.picNum2C.Size = New System.Drawing.Size(145, 76)
        Me.picNum2C.Tag = "6"
        '
        'picNum2A
        '
        Me.picNum2A.Location = New System.Drawing.Point(16, 448)
        Me.picNum2A.Name = "picNum2A"
        Me.picNum2A.Size = New System.Drawing.Size(145, 76)
        Me.picNum2A.Tag = "4"
        '
        'picNum2B
        '
        Me.picNum2B.Location = New System.Drawing.Point(167, 448)
        Me.picNum2B.Name = "picNum2B"
        Me.picNum2B.Size = New System.Drawing.Size(145, 76)
        Me.picNum2B.Tag = "5"
        '
        'picNum1C
        '
        Me.picNum1C.Location = New System.Drawing.Point(318, 366)
        Me.picNum1C.Name = "picNum1C"
        Me.picNum1C.Size = New System.Drawing.Size(145, 76)
        Me.picNum1C.Tag = "9"
        '
        'picNum1A
        '
        Me.picNum1A.Location = New System.Drawing.Point(16, 366)
        Me.picNum1A.Name = "picNum1A"
        Me.picNum1A.Size = New System.Drawing.Size(145, 76)
        Me.picNum1A.Tag = "7"
        '
        'picNum1B
        '
        Me.picNum1B.Location = New System.Drawing.Point(167, 366)
        Me.picNum1B.Name = "picNum1B"
        Me.picNum1B.Size = New System.Drawing.Size(145, 76)
        Me.picNum1B.Tag = "8"
        '
        'picSeparator2
        '
        Me.picSeparator2.BackColor = System.Drawing.Color.Black
        Me.picSeparator2.Location = New System.Drawing.Point(0, 696)
        Me.picSeparator2.Name = "picSeparator2"
        Me.picSeparator2.Size = New System.Drawing.Size(480, 4)
        '
        'picNum4A
        '
        Me.picNum4A.Location = New System.Drawing.Point(16, 612)
        Me.picNum4A.Name = "picNum4A"
        Me.picNum4A.Size = New System.Drawing.Size(145, 76)
        Me.picNum4A.Tag = "0"
        '
        'picHome
        '
        Me.picHome.Location = New System.Drawing.Point(248, 708)
        Me.picHome.Name = "picHome"
        Me.picHome.Size = New System.Drawing.Size(216, 76)
        '
        'picMethodPicture
        '
        Me.picMethodPicture.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.picMethodPicture.Location = New System.Drawing.Point(407, 185)
        Me.picMethodPicture.Name = "picMethodPicture"
        Me.picMethodPicture.Size = New System.Drawing.Size(56, 56)
        '
        'frm_UIMethodNumEntry
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.picMethodPicture)
        Me.Controls.Add(Me.picHome)
        Me.Controls.Add(Me.labMethodName)
        Me.Controls.Add(Me.txtValue)
        Me.Controls.Add(Me.picValueBack)
        Me.Controls.Add(Me.picSeparator0)
        Me.Controls.Add(Me.picHeader)
        Me.Controls.Add(Me.picSeparator1)
        Me.Controls.Add(Me.picSelect)
        Me.Controls.Add(Me.picBackspace)
        Me.Controls.Add(Me.picQuit)
        Me.Controls.Add(Me.picNum4A)
        Me.Controls.Add(Me.picNum3C)
        Me.Controls.Add(Me.picNum3A)
        Me.Controls.Add(Me.picNum3B)
        Me.Controls.Add(Me.picNum2C)
        Me.Controls.Add(Me.picNum2A)
        Me.Controls.Add(Me.picNum2B)
        Me.Controls.Add(Me.picNum1C)
        Me.Controls.Add(Me.picNum1A)
        Me.Controls.Add(Me.picNum1B)
        Me.Controls.Add(Me.picSeparator2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frm_UIMethodNumEntry"
        Me.Text = "frm_UIMethodNumEntry3"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents labMethodName As System.Windows.Forms.Label
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents picValueBack As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator0 As System.Windows.Forms.PictureBox
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator1 As System.Windows.Forms.PictureBox
    Friend WithEvents picSelect As System.Windows.Forms.PictureBox
    Friend WithEvents picBackspace As System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As System.Windows.Forms.PictureBox
    Friend WithEvents picNum3C As System.Windows.Forms.PictureBox
    Friend WithEvents picNum3A As System.Windows.Forms.PictureBox
    Friend WithEvents picNum3B As System.Windows.Forms.PictureBox
    Friend WithEvents picNum2C As System.Windows.Forms.PictureBox
    Friend WithEvents picNum2A As System.Windows.Forms.PictureBox
    Friend WithEvents picNum2B As System.Windows.Forms.PictureBox
    Friend WithEvents picNum1C As System.Windows.Forms.PictureBox
    Friend WithEvents picNum1A As System.Windows.Forms.PictureBox
    Friend WithEvents picNum1B As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator2 As System.Windows.Forms.PictureBox
    Friend WithEvents picNum4A As System.Windows.Forms.PictureBox
    Friend WithEvents picHome As System.Windows.Forms.PictureBox
    Friend WithEvents picMethodPicture As System.Windows.Forms.PictureBox
End Class
