<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenuData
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMenuData))
        Me.picPopup = New System.Windows.Forms.PictureBox
        Me.PictureBoxWait = New System.Windows.Forms.PictureBox
        Me.picExporting = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picPopup
        '
        Me.picPopup.BackColor = System.Drawing.Color.Gray
        Me.picPopup.Location = New System.Drawing.Point(85, 383)
        Me.picPopup.Name = "picPopup"
        Me.picPopup.Size = New System.Drawing.Size(310, 35)
        Me.picPopup.Visible = False
        '
        'PictureBoxWait
        '
        Me.PictureBoxWait.Image = CType(resources.GetObject("PictureBoxWait.Image"), System.Drawing.Image)
        Me.PictureBoxWait.Location = New System.Drawing.Point(307, 406)
        Me.PictureBoxWait.Name = "PictureBoxWait"
        Me.PictureBoxWait.Size = New System.Drawing.Size(73, 73)
        Me.PictureBoxWait.Visible = False
        '
        'picExporting
        '
        Me.picExporting.BackColor = System.Drawing.Color.Gray
        Me.picExporting.Location = New System.Drawing.Point(40, 356)
        Me.picExporting.Name = "picExporting"
        Me.picExporting.Size = New System.Drawing.Size(400, 88)
        Me.picExporting.Visible = False
        '
        'frmMenuData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.PictureBoxWait)
        Me.Controls.Add(Me.picPopup)
        Me.Controls.Add(Me.picExporting)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmMenuData"
        Me.Text = "frm_UIMenuTemplate"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picPopup As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxWait As System.Windows.Forms.PictureBox
    Friend WithEvents picExporting As System.Windows.Forms.PictureBox
End Class
