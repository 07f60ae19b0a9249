<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenuMaintenance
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
        Me.picPopup = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picPopup
        '
        Me.picPopup.BackColor = System.Drawing.Color.Gray
        Me.picPopup.Location = New System.Drawing.Point(85, 383)
        Me.picPopup.Name = "picPopup"
        Me.picPopup.Size = New System.Drawing.Size(310, 35)
        '
        'frmMenuMaintenance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.picPopup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMenuMaintenance"
        Me.Text = "frmMenuMaintenance"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picPopup As System.Windows.Forms.PictureBox
End Class
