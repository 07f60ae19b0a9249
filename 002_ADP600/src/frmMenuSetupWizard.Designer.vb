<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenuSetupWizard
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
        Me.picHome = New System.Windows.Forms.PictureBox
        Me.picLang = New System.Windows.Forms.PictureBox
        Me.picHeader = New System.Windows.Forms.PictureBox
        Me.picSeparator = New System.Windows.Forms.PictureBox
        Me.picQuit = New System.Windows.Forms.PictureBox
        Me.labInstructions = New System.Windows.Forms.Label
        Me.picClock = New System.Windows.Forms.PictureBox
        Me.picCopyToUSB = New System.Windows.Forms.PictureBox
        Me.picNormal = New System.Windows.Forms.PictureBox
        Me.picRecord = New System.Windows.Forms.PictureBox
        Me.picUser = New System.Windows.Forms.PictureBox
        Me.picProgress = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picHome
        '
        Me.picHome.Location = New System.Drawing.Point(248, 708)
        Me.picHome.Name = "picHome"
        Me.picHome.Size = New System.Drawing.Size(216, 76)
        '
        'picLang
        '
        Me.picLang.Location = New System.Drawing.Point(16, 156)
        Me.picLang.Name = "picLang"
        Me.picLang.Size = New System.Drawing.Size(448, 76)
        Me.picLang.Tag = "0"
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
        Me.labInstructions.Size = New System.Drawing.Size(448, 53)
        Me.labInstructions.Text = "Setup the instrument by clicking on each task."
        '
        'picClock
        '
        Me.picClock.Location = New System.Drawing.Point(16, 336)
        Me.picClock.Name = "picClock"
        Me.picClock.Size = New System.Drawing.Size(448, 76)
        Me.picClock.Tag = "0"
        '
        'picCopyToUSB
        '
        Me.picCopyToUSB.Location = New System.Drawing.Point(16, 246)
        Me.picCopyToUSB.Name = "picCopyToUSB"
        Me.picCopyToUSB.Size = New System.Drawing.Size(448, 76)
        Me.picCopyToUSB.Tag = "0"
        '
        'picNormal
        '
        Me.picNormal.Location = New System.Drawing.Point(16, 426)
        Me.picNormal.Name = "picNormal"
        Me.picNormal.Size = New System.Drawing.Size(448, 76)
        Me.picNormal.Tag = "0"
        '
        'picRecord
        '
        Me.picRecord.Location = New System.Drawing.Point(16, 516)
        Me.picRecord.Name = "picRecord"
        Me.picRecord.Size = New System.Drawing.Size(448, 76)
        Me.picRecord.Tag = "0"
        '
        'picUser
        '
        Me.picUser.Location = New System.Drawing.Point(16, 606)
        Me.picUser.Name = "picUser"
        Me.picUser.Size = New System.Drawing.Size(448, 76)
        Me.picUser.Tag = "0"
        '
        'picProgress
        '
        Me.picProgress.Location = New System.Drawing.Point(41, 363)
        Me.picProgress.Name = "picProgress"
        Me.picProgress.Size = New System.Drawing.Size(398, 74)
        '
        'frmMenuSetupWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.picProgress)
        Me.Controls.Add(Me.picUser)
        Me.Controls.Add(Me.picRecord)
        Me.Controls.Add(Me.picNormal)
        Me.Controls.Add(Me.picCopyToUSB)
        Me.Controls.Add(Me.picClock)
        Me.Controls.Add(Me.labInstructions)
        Me.Controls.Add(Me.picHome)
        Me.Controls.Add(Me.picLang)
        Me.Controls.Add(Me.picHeader)
        Me.Controls.Add(Me.picSeparator)
        Me.Controls.Add(Me.picQuit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMenuSetupWizard"
        Me.Text = "frmMenuToolsWizard"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picHome As System.Windows.Forms.PictureBox
    Friend WithEvents picLang As System.Windows.Forms.PictureBox
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator As System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As System.Windows.Forms.PictureBox
    Friend WithEvents labInstructions As System.Windows.Forms.Label
    Friend WithEvents picClock As System.Windows.Forms.PictureBox
    Friend WithEvents picCopyToUSB As System.Windows.Forms.PictureBox
    Friend WithEvents picNormal As System.Windows.Forms.PictureBox
    Friend WithEvents picRecord As System.Windows.Forms.PictureBox
    Friend WithEvents picUser As System.Windows.Forms.PictureBox
    Friend WithEvents picProgress As System.Windows.Forms.PictureBox
    Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
End Class
