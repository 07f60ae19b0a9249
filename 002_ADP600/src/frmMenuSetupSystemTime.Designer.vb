<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenuSetupSystemTime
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
        Me.picPleasewait = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picPleasewait
        '
        Me.picPleasewait.BackColor = System.Drawing.Color.Gray
        Me.picPleasewait.Location = New System.Drawing.Point(40, 383)
        Me.picPleasewait.Name = "picPleasewait"
        Me.picPleasewait.Size = New System.Drawing.Size(400, 35)
        '
        'frmMenuSetupSystemTime
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.picPleasewait)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmMenuSetupSystemTime"
        Me.Text = "frm_UIMenuTemplate"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picPleasewait As System.Windows.Forms.PictureBox
End Class
