<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenuMaintenanceDiagnostics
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMenuMaintenanceDiagnostics))
        Me.PictureBoxWait = New System.Windows.Forms.PictureBox
        Me.picProgress = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'PictureBoxWait
        '
        Me.PictureBoxWait.Image = CType(resources.GetObject("PictureBoxWait.Image"), System.Drawing.Image)
        Me.PictureBoxWait.Location = New System.Drawing.Point(307, 406)
        Me.PictureBoxWait.Name = "PictureBoxWait"
        Me.PictureBoxWait.Size = New System.Drawing.Size(73, 73)
        Me.PictureBoxWait.Visible = False
        '
        'picProgress
        '
        Me.picProgress.BackColor = System.Drawing.Color.Gray
        Me.picProgress.Location = New System.Drawing.Point(50, 321)
        Me.picProgress.Name = "picProgress"
        Me.picProgress.Size = New System.Drawing.Size(380, 73)
        '
        'frmMenuMaintenanceDiagnostics
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.PictureBoxWait)
        Me.Controls.Add(Me.picProgress)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMenuMaintenanceDiagnostics"
        Me.Text = "frmMenuMaintenanceDiagnostics"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBoxWait As System.Windows.Forms.PictureBox
    Friend WithEvents picProgress As System.Windows.Forms.PictureBox
End Class
