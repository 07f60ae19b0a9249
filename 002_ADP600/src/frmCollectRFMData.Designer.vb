<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCollectRFMData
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCollectRFMData))
        Me.picHome = New System.Windows.Forms.PictureBox
        Me.picSeparator = New System.Windows.Forms.PictureBox
        Me.picQuit = New System.Windows.Forms.PictureBox
        Me.picHeader = New System.Windows.Forms.PictureBox
        Me.picOk = New System.Windows.Forms.PictureBox
        Me.picInstructions = New System.Windows.Forms.PictureBox
        Me.picSpinner = New System.Windows.Forms.PictureBox
        Me.picApplySample = New System.Windows.Forms.PictureBox
        Me.picLowerPresser = New System.Windows.Forms.PictureBox
        Me.picProgress = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picHome
        '
        Me.picHome.Location = New System.Drawing.Point(248, 708)
        Me.picHome.Name = "picHome"
        Me.picHome.Size = New System.Drawing.Size(216, 76)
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
        'picHeader
        '
        Me.picHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.picHeader.Location = New System.Drawing.Point(0, 0)
        Me.picHeader.Name = "picHeader"
        Me.picHeader.Size = New System.Drawing.Size(480, 78)
        '
        'picOk
        '
        Me.picOk.Location = New System.Drawing.Point(248, 612)
        Me.picOk.Name = "picOk"
        Me.picOk.Size = New System.Drawing.Size(216, 76)
        '
        'picInstructions
        '
        Me.picInstructions.Location = New System.Drawing.Point(25, 102)
        Me.picInstructions.Name = "picInstructions"
        Me.picInstructions.Size = New System.Drawing.Size(431, 277)
        '
        'picSpinner
        '
        Me.picSpinner.Image = CType(resources.GetObject("picSpinner.Image"), System.Drawing.Image)
        Me.picSpinner.Location = New System.Drawing.Point(25, 486)
        Me.picSpinner.Name = "picSpinner"
        Me.picSpinner.Size = New System.Drawing.Size(157, 64)
        Me.picSpinner.Visible = False
        '
        'picApplySample
        '
        Me.picApplySample.Image = CType(resources.GetObject("picApplySample.Image"), System.Drawing.Image)
        Me.picApplySample.Location = New System.Drawing.Point(188, 486)
        Me.picApplySample.Name = "picApplySample"
        Me.picApplySample.Size = New System.Drawing.Size(120, 120)
        Me.picApplySample.Visible = False
        '
        'picLowerPresser
        '
        Me.picLowerPresser.Image = CType(resources.GetObject("picLowerPresser.Image"), System.Drawing.Image)
        Me.picLowerPresser.Location = New System.Drawing.Point(314, 486)
        Me.picLowerPresser.Name = "picLowerPresser"
        Me.picLowerPresser.Size = New System.Drawing.Size(120, 120)
        Me.picLowerPresser.Visible = False
        '
        'picProgress
        '
        Me.picProgress.Location = New System.Drawing.Point(25, 102)
        Me.picProgress.Name = "picProgress"
        Me.picProgress.Size = New System.Drawing.Size(431, 73)
        '
        'frmCollectRFMData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.picProgress)
        Me.Controls.Add(Me.picLowerPresser)
        Me.Controls.Add(Me.picApplySample)
        Me.Controls.Add(Me.picSpinner)
        Me.Controls.Add(Me.picInstructions)
        Me.Controls.Add(Me.picOk)
        Me.Controls.Add(Me.picHome)
        Me.Controls.Add(Me.picSeparator)
        Me.Controls.Add(Me.picQuit)
        Me.Controls.Add(Me.picHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmCollectRFMData"
        Me.Text = "frmCollectRFMData"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picHome As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator As System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As System.Windows.Forms.PictureBox
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox
    Friend WithEvents picOk As System.Windows.Forms.PictureBox
    Friend WithEvents picInstructions As System.Windows.Forms.PictureBox
    Friend WithEvents picSpinner As System.Windows.Forms.PictureBox
    Friend WithEvents picApplySample As System.Windows.Forms.PictureBox
    Friend WithEvents picLowerPresser As System.Windows.Forms.PictureBox
    Friend WithEvents picProgress As System.Windows.Forms.PictureBox
End Class
