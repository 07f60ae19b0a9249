<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_UIPasswordEntry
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
        Me.picSeparator2 = New System.Windows.Forms.PictureBox
        Me.picNum1B = New System.Windows.Forms.PictureBox
        Me.picNum1A = New System.Windows.Forms.PictureBox
        Me.picNum1C = New System.Windows.Forms.PictureBox
        Me.picNum2C = New System.Windows.Forms.PictureBox
        Me.picNum2A = New System.Windows.Forms.PictureBox
        Me.picNum2B = New System.Windows.Forms.PictureBox
        Me.picNum3C = New System.Windows.Forms.PictureBox
        Me.picNum3A = New System.Windows.Forms.PictureBox
        Me.picNum3B = New System.Windows.Forms.PictureBox
        Me.picNum4A = New System.Windows.Forms.PictureBox
        Me.picBackspace = New System.Windows.Forms.PictureBox
        Me.picSelect = New System.Windows.Forms.PictureBox
        Me.picSeparator1 = New System.Windows.Forms.PictureBox
        Me.picHeader = New System.Windows.Forms.PictureBox
        Me.picQuit = New System.Windows.Forms.PictureBox
        Me.picSeparator0 = New System.Windows.Forms.PictureBox
        Me.picEnteredPIN = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.picChange = New System.Windows.Forms.PictureBox
        Me.picHome = New System.Windows.Forms.PictureBox
        Me.picHiddenNumA = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picSeparator2
        '
        Me.picSeparator2.BackColor = System.Drawing.Color.Black
        Me.picSeparator2.Location = New System.Drawing.Point(0, 696)
        Me.picSeparator2.Name = "picSeparator2"
        Me.picSeparator2.Size = New System.Drawing.Size(480, 4)
        '
        'picNum1B
        '
        Me.picNum1B.Location = New System.Drawing.Point(167, 366)
        Me.picNum1B.Name = "picNum1B"
        Me.picNum1B.Size = New System.Drawing.Size(145, 76)
        Me.picNum1B.Tag = "8"
        '
        'picNum1A
        '
        Me.picNum1A.Location = New System.Drawing.Point(16, 366)
        Me.picNum1A.Name = "picNum1A"
        Me.picNum1A.Size = New System.Drawing.Size(145, 76)
        Me.picNum1A.Tag = "7"
        '
        'picNum1C
        '
        Me.picNum1C.Location = New System.Drawing.Point(318, 365)
        Me.picNum1C.Name = "picNum1C"
        Me.picNum1C.Size = New System.Drawing.Size(145, 76)
        Me.picNum1C.Tag = "9"
        '
        'picNum2C
        '
        Me.picNum2C.Location = New System.Drawing.Point(318, 447)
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
        'picNum3C
        '
        Me.picNum3C.Location = New System.Drawing.Point(318, 529)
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
        'picNum4A
        '
        Me.picNum4A.Location = New System.Drawing.Point(16, 612)
        Me.picNum4A.Name = "picNum4A"
        Me.picNum4A.Size = New System.Drawing.Size(145, 76)
        Me.picNum4A.Tag = "0"
        '
        'picBackspace
        '
        Me.picBackspace.Location = New System.Drawing.Point(16, 270)
        Me.picBackspace.Name = "picBackspace"
        Me.picBackspace.Size = New System.Drawing.Size(158, 76)
        '
        'picSelect
        '
        Me.picSelect.Location = New System.Drawing.Point(306, 270)
        Me.picSelect.Name = "picSelect"
        Me.picSelect.Size = New System.Drawing.Size(158, 76)
        '
        'picSeparator1
        '
        Me.picSeparator1.BackColor = System.Drawing.Color.Black
        Me.picSeparator1.Location = New System.Drawing.Point(0, 354)
        Me.picSeparator1.Name = "picSeparator1"
        Me.picSeparator1.Size = New System.Drawing.Size(480, 5)
        '
        'picHeader
        '
        Me.picHeader.BackColor = System.Drawing.Color.Black
        Me.picHeader.Location = New System.Drawing.Point(0, 0)
        Me.picHeader.Name = "picHeader"
        Me.picHeader.Size = New System.Drawing.Size(480, 78)
        '
        'picQuit
        '
        Me.picQuit.Location = New System.Drawing.Point(16, 708)
        Me.picQuit.Name = "picQuit"
        Me.picQuit.Size = New System.Drawing.Size(216, 76)
        '
        'picSeparator0
        '
        Me.picSeparator0.BackColor = System.Drawing.Color.Black
        Me.picSeparator0.Location = New System.Drawing.Point(0, 258)
        Me.picSeparator0.Name = "picSeparator0"
        Me.picSeparator0.Size = New System.Drawing.Size(480, 4)
        '
        'picEnteredPIN
        '
        Me.picEnteredPIN.Location = New System.Drawing.Point(0, 119)
        Me.picEnteredPIN.Name = "picEnteredPIN"
        Me.picEnteredPIN.Size = New System.Drawing.Size(480, 105)
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(16, 89)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(292, 29)
        Me.Label1.Text = "Label1"
        '
        'picChange
        '
        Me.picChange.Location = New System.Drawing.Point(180, 270)
        Me.picChange.Name = "picChange"
        Me.picChange.Size = New System.Drawing.Size(120, 76)
        Me.picChange.Tag = "8"
        '
        'picHome
        '
        Me.picHome.Location = New System.Drawing.Point(248, 708)
        Me.picHome.Name = "picHome"
        Me.picHome.Size = New System.Drawing.Size(216, 76)
        '
        'picHiddenNumA
        '
        Me.picHiddenNumA.Location = New System.Drawing.Point(16, 612)
        Me.picHiddenNumA.Name = "picHiddenNumA"
        Me.picHiddenNumA.Size = New System.Drawing.Size(447, 76)
        Me.picHiddenNumA.Tag = "1"
        '
        'frm_UIPasswordEntry
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.picHome)
        Me.Controls.Add(Me.picChange)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.picSeparator0)
        Me.Controls.Add(Me.picHeader)
        Me.Controls.Add(Me.picSeparator1)
        Me.Controls.Add(Me.picSelect)
        Me.Controls.Add(Me.picBackspace)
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
        Me.Controls.Add(Me.picQuit)
        Me.Controls.Add(Me.picEnteredPIN)
        Me.Controls.Add(Me.picHiddenNumA)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frm_UIPasswordEntry"
        Me.Text = "frmNumericEntry"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picSeparator2 As System.Windows.Forms.PictureBox
    Friend WithEvents picNum1B As System.Windows.Forms.PictureBox
    Friend WithEvents picNum1A As System.Windows.Forms.PictureBox
    Friend WithEvents picNum1C As System.Windows.Forms.PictureBox
    Friend WithEvents picNum2C As System.Windows.Forms.PictureBox
    Friend WithEvents picNum2A As System.Windows.Forms.PictureBox
    Friend WithEvents picNum2B As System.Windows.Forms.PictureBox
    Friend WithEvents picNum3C As System.Windows.Forms.PictureBox
    Friend WithEvents picNum3A As System.Windows.Forms.PictureBox
    Friend WithEvents picNum3B As System.Windows.Forms.PictureBox
    Friend WithEvents picNum4A As System.Windows.Forms.PictureBox
    Friend WithEvents picBackspace As System.Windows.Forms.PictureBox
    Friend WithEvents picSelect As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator1 As System.Windows.Forms.PictureBox
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator0 As System.Windows.Forms.PictureBox
    Friend WithEvents picEnteredPIN As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents picChange As System.Windows.Forms.PictureBox
    Friend WithEvents picHome As System.Windows.Forms.PictureBox
    Friend WithEvents picHiddenNumA As System.Windows.Forms.PictureBox

End Class
