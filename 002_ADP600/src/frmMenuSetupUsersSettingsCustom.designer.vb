<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenuSetupUsersSettingsCustom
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMenuSetupUsersSettingsCustom))
        Me.PictureBoxWait = New System.Windows.Forms.PictureBox
        Me.picTesting = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'PictureBoxWait
        '
        Me.PictureBoxWait.Image = CType(resources.GetObject("PictureBoxWait.Image"), System.Drawing.Image)
        Me.PictureBoxWait.Location = New System.Drawing.Point(307, 389)
        Me.PictureBoxWait.Name = "PictureBoxWait"
        Me.PictureBoxWait.Size = New System.Drawing.Size(73, 73)
        Me.PictureBoxWait.Visible = False
        '
        'picTesting
        '
        Me.picTesting.BackColor = System.Drawing.Color.Gray
        Me.picTesting.Location = New System.Drawing.Point(40, 339)
        Me.picTesting.Name = "picTesting"
        Me.picTesting.Size = New System.Drawing.Size(400, 88)
        Me.picTesting.Visible = False
        '
        'frmMenuSetupUsersSettingsCustom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.PictureBoxWait)
        Me.Controls.Add(Me.picTesting)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmMenuSetupUsersSettingsCustom"
        Me.Text = "frm_UIMenuTemplate"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBoxWait As System.Windows.Forms.PictureBox
    Friend WithEvents picTesting As System.Windows.Forms.PictureBox
End Class
