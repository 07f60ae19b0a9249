<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenuSetupWizardLang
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
        Me.picLang4 = New System.Windows.Forms.PictureBox
        Me.picLang3 = New System.Windows.Forms.PictureBox
        Me.picLang1 = New System.Windows.Forms.PictureBox
        Me.picLang2 = New System.Windows.Forms.PictureBox
        Me.picHome = New System.Windows.Forms.PictureBox
        Me.picLang0 = New System.Windows.Forms.PictureBox
        Me.picHeader = New System.Windows.Forms.PictureBox
        Me.picSeparator = New System.Windows.Forms.PictureBox
        Me.picQuit = New System.Windows.Forms.PictureBox
        Me.labInstructions = New System.Windows.Forms.Label
        Me.picLang5 = New System.Windows.Forms.PictureBox
        Me.picLang11 = New System.Windows.Forms.PictureBox
        Me.picLang10 = New System.Windows.Forms.PictureBox
        Me.picLang9 = New System.Windows.Forms.PictureBox
        Me.picLang7 = New System.Windows.Forms.PictureBox
        Me.picLang8 = New System.Windows.Forms.PictureBox
        Me.picLang6 = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picLang4
        '
        Me.picLang4.Location = New System.Drawing.Point(16, 508)
        Me.picLang4.Name = "picLang4"
        Me.picLang4.Size = New System.Drawing.Size(216, 76)
        Me.picLang4.Tag = "4"
        '
        'picLang3
        '
        Me.picLang3.Location = New System.Drawing.Point(16, 416)
        Me.picLang3.Name = "picLang3"
        Me.picLang3.Size = New System.Drawing.Size(216, 76)
        Me.picLang3.Tag = "3"
        '
        'picLang1
        '
        Me.picLang1.Location = New System.Drawing.Point(16, 232)
        Me.picLang1.Name = "picLang1"
        Me.picLang1.Size = New System.Drawing.Size(216, 76)
        Me.picLang1.Tag = "1"
        '
        'picLang2
        '
        Me.picLang2.Location = New System.Drawing.Point(16, 324)
        Me.picLang2.Name = "picLang2"
        Me.picLang2.Size = New System.Drawing.Size(216, 76)
        Me.picLang2.Tag = "2"
        '
        'picHome
        '
        Me.picHome.Location = New System.Drawing.Point(248, 708)
        Me.picHome.Name = "picHome"
        Me.picHome.Size = New System.Drawing.Size(216, 76)
        '
        'picLang0
        '
        Me.picLang0.Location = New System.Drawing.Point(16, 140)
        Me.picLang0.Name = "picLang0"
        Me.picLang0.Size = New System.Drawing.Size(216, 76)
        Me.picLang0.Tag = "0"
        '
        'picHeader
        '
        Me.picHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.picHeader.Location = New System.Drawing.Point(0, 0)
        Me.picHeader.Name = "picHeader"
        Me.picHeader.Size = New System.Drawing.Size(480, 78)
        '
        'picSeparator
        '
        Me.picSeparator.BackColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.picSeparator.Location = New System.Drawing.Point(0, 696)
        Me.picSeparator.Name = "picSeparator"
        Me.picSeparator.Size = New System.Drawing.Size(480, 4)
        '
        'picQuit
        '
        Me.picQuit.Location = New System.Drawing.Point(16, 708)
        Me.picQuit.Name = "picQuit"
        Me.picQuit.Size = New System.Drawing.Size(216, 76)
        Me.picQuit.Tag = "-1"
        '
        'labInstructions
        '
        Me.labInstructions.Location = New System.Drawing.Point(16, 100)
        Me.labInstructions.Name = "labInstructions"
        Me.labInstructions.Size = New System.Drawing.Size(448, 37)
        Me.labInstructions.Text = "Select your language..."
        '
        'picLang5
        '
        Me.picLang5.Location = New System.Drawing.Point(16, 600)
        Me.picLang5.Name = "picLang5"
        Me.picLang5.Size = New System.Drawing.Size(216, 76)
        Me.picLang5.Tag = "5"
        '
        'picLang11
        '
        Me.picLang11.Location = New System.Drawing.Point(248, 600)
        Me.picLang11.Name = "picLang11"
        Me.picLang11.Size = New System.Drawing.Size(216, 76)
        Me.picLang11.Tag = "11"
        '
        'picLang10
        '
        Me.picLang10.Location = New System.Drawing.Point(248, 508)
        Me.picLang10.Name = "picLang10"
        Me.picLang10.Size = New System.Drawing.Size(216, 76)
        Me.picLang10.Tag = "10"
        '
        'picLang9
        '
        Me.picLang9.Location = New System.Drawing.Point(248, 416)
        Me.picLang9.Name = "picLang9"
        Me.picLang9.Size = New System.Drawing.Size(216, 76)
        Me.picLang9.Tag = "9"
        '
        'picLang7
        '
        Me.picLang7.Location = New System.Drawing.Point(248, 232)
        Me.picLang7.Name = "picLang7"
        Me.picLang7.Size = New System.Drawing.Size(216, 76)
        Me.picLang7.Tag = "7"
        '
        'picLang8
        '
        Me.picLang8.Location = New System.Drawing.Point(248, 324)
        Me.picLang8.Name = "picLang8"
        Me.picLang8.Size = New System.Drawing.Size(216, 76)
        Me.picLang8.Tag = "8"
        '
        'picLang6
        '
        Me.picLang6.Location = New System.Drawing.Point(248, 140)
        Me.picLang6.Name = "picLang6"
        Me.picLang6.Size = New System.Drawing.Size(216, 76)
        Me.picLang6.Tag = "6"
        '
        'frmMenuSetupWizardLang
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.picLang11)
        Me.Controls.Add(Me.picLang10)
        Me.Controls.Add(Me.picLang9)
        Me.Controls.Add(Me.picLang7)
        Me.Controls.Add(Me.picLang8)
        Me.Controls.Add(Me.picLang6)
        Me.Controls.Add(Me.picLang5)
        Me.Controls.Add(Me.labInstructions)
        Me.Controls.Add(Me.picLang4)
        Me.Controls.Add(Me.picLang3)
        Me.Controls.Add(Me.picLang1)
        Me.Controls.Add(Me.picLang2)
        Me.Controls.Add(Me.picHome)
        Me.Controls.Add(Me.picLang0)
        Me.Controls.Add(Me.picHeader)
        Me.Controls.Add(Me.picSeparator)
        Me.Controls.Add(Me.picQuit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmMenuSetupWizardLang"
        Me.Text = "frmMenuToolsWizardLang"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picLang4 As System.Windows.Forms.PictureBox
    Friend WithEvents picLang3 As System.Windows.Forms.PictureBox
    Friend WithEvents picLang1 As System.Windows.Forms.PictureBox
    Friend WithEvents picLang2 As System.Windows.Forms.PictureBox
    Friend WithEvents picHome As System.Windows.Forms.PictureBox
    Friend WithEvents picLang0 As System.Windows.Forms.PictureBox
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator As System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As System.Windows.Forms.PictureBox
    Friend WithEvents labInstructions As System.Windows.Forms.Label
    Friend WithEvents picLang5 As System.Windows.Forms.PictureBox
    Friend WithEvents picLang11 As System.Windows.Forms.PictureBox
    Friend WithEvents picLang10 As System.Windows.Forms.PictureBox
    Friend WithEvents picLang9 As System.Windows.Forms.PictureBox
    Friend WithEvents picLang7 As System.Windows.Forms.PictureBox
    Friend WithEvents picLang8 As System.Windows.Forms.PictureBox
    Friend WithEvents picLang6 As System.Windows.Forms.PictureBox
End Class
