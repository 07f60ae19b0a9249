<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenuSetupUsersUserAdvanced
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        SuspendLayout()
        '
        'frmMenuSetupUsersUserAdvanced
        '
        AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi
        AutoScroll = True
        ClientSize = New System.Drawing.Size(480, 800)
        ControlBox = False
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Name = "frmMenuSetupUsersUserAdmin"
        Text = "frmMenuSetupUsersUserAdmin"
        ResumeLayout(False)

    End Sub
#End Region

    Private WithEvents timerUpdateHeader As System.Windows.Forms.Timer = New System.Windows.Forms.Timer
    Private WithEvents timerIdleExit As System.Windows.Forms.Timer = New System.Windows.Forms.Timer

    Friend WithEvents picHeader As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox
    Friend WithEvents picHome As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu0 As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu1 As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu2 As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu3 As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu4 As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu5 As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu6 As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox

End Class
