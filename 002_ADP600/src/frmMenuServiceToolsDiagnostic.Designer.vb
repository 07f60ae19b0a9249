<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenuServiceToolsDiagnostic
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMenuServiceToolsDiagnostic))
        Me.picProgress = New System.Windows.Forms.PictureBox()
        Me.picSpinner = New System.Windows.Forms.PictureBox()
        Me.picRecord = New System.Windows.Forms.PictureBox()
        Me.picHome = New System.Windows.Forms.PictureBox()
        Me.picSeparator = New System.Windows.Forms.PictureBox()
        Me.picQuit = New System.Windows.Forms.PictureBox()
        Me.picHeader = New System.Windows.Forms.PictureBox()
        Me.txtOutput = New System.Windows.Forms.TextBox()
        Me.labCaption = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'picProgress
        '
        Me.picProgress.Location = New System.Drawing.Point(16, 612)
        Me.picProgress.Name = "picProgress"
        Me.picProgress.Size = New System.Drawing.Size(226, 64)
        '
        'picSpinner
        '
        Me.picSpinner.Image = CType(resources.GetObject("picSpinner.Image"), System.Drawing.Image)
        Me.picSpinner.Location = New System.Drawing.Point(16, 612)
        Me.picSpinner.Name = "picSpinner"
        Me.picSpinner.Size = New System.Drawing.Size(157, 64)
        Me.picSpinner.Visible = False
        '
        'picRecord
        '
        Me.picRecord.Location = New System.Drawing.Point(248, 612)
        Me.picRecord.Name = "picRecord"
        Me.picRecord.Size = New System.Drawing.Size(216, 76)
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
        'txtOutput
        '
        Me.txtOutput.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtOutput.Font = New System.Drawing.Font("MS Hei", 11.0!, System.Drawing.FontStyle.Regular)
        Me.txtOutput.Location = New System.Drawing.Point(17, 121)
        Me.txtOutput.Multiline = True
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.ReadOnly = True
        Me.txtOutput.Size = New System.Drawing.Size(447, 480)
        Me.txtOutput.TabIndex = 8
        '
        'labCaption
        '
        Me.labCaption.Location = New System.Drawing.Point(16, 92)
        Me.labCaption.Name = "labCaption"
        Me.labCaption.Size = New System.Drawing.Size(252, 26)
        Me.labCaption.Text = "Test Results..."
        '
        'frmMenuServiceToolsDiagnostic
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.labCaption)
        Me.Controls.Add(Me.picSpinner)
        Me.Controls.Add(Me.picRecord)
        Me.Controls.Add(Me.picHome)
        Me.Controls.Add(Me.picSeparator)
        Me.Controls.Add(Me.picQuit)
        Me.Controls.Add(Me.picHeader)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.picProgress)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMenuServiceToolsDiagnostic"
        Me.Text = "frmMenuServiceToolsDiagnostic"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picProgress As System.Windows.Forms.PictureBox
    Friend WithEvents picSpinner As System.Windows.Forms.PictureBox
    Friend WithEvents picRecord As System.Windows.Forms.PictureBox
    Friend WithEvents picHome As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator As System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As System.Windows.Forms.PictureBox
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox
    Friend WithEvents txtOutput As System.Windows.Forms.TextBox
    Friend WithEvents labCaption As System.Windows.Forms.Label
End Class
