<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenuSetupUsersUserPairRFID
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
        Me.picHeader = New System.Windows.Forms.PictureBox
        Me.picSeparator = New System.Windows.Forms.PictureBox
        Me.picQuit = New System.Windows.Forms.PictureBox
        Me.labPairRFIDCaption = New System.Windows.Forms.Label
        Me.timerCheckRFID = New System.Windows.Forms.Timer
        Me.picClear = New System.Windows.Forms.PictureBox
        Me.picRFIDSymbol = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picHome
        '
        Me.picHome.Location = New System.Drawing.Point(248, 708)
        Me.picHome.Name = "picHome"
        Me.picHome.Size = New System.Drawing.Size(216, 76)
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
        'labPairRFIDCaption
        '
        Me.labPairRFIDCaption.Font = New System.Drawing.Font("Tahoma", 15.0!, System.Drawing.FontStyle.Regular)
        Me.labPairRFIDCaption.ForeColor = System.Drawing.Color.Black
        Me.labPairRFIDCaption.Location = New System.Drawing.Point(125, 108)
        Me.labPairRFIDCaption.Name = "labPairRFIDCaption"
        Me.labPairRFIDCaption.Size = New System.Drawing.Size(339, 79)
        Me.labPairRFIDCaption.Text = "Place {0}'s ID tag onto the tag reader."
        '
        'timerCheckRFID
        '
        Me.timerCheckRFID.Enabled = True
        '
        'picClear
        '
        Me.picClear.Location = New System.Drawing.Point(248, 212)
        Me.picClear.Name = "picClear"
        Me.picClear.Size = New System.Drawing.Size(216, 76)
        Me.picClear.Tag = "0"
        '
        'picRFIDSymbol
        '
        Me.picRFIDSymbol.Location = New System.Drawing.Point(0, 108)
        Me.picRFIDSymbol.Name = "picRFIDSymbol"
        Me.picRFIDSymbol.Size = New System.Drawing.Size(122, 69)
        '
        'frmMenuSetupUsersUserPairRFID
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.picRFIDSymbol)
        Me.Controls.Add(Me.picClear)
        Me.Controls.Add(Me.picHome)
        Me.Controls.Add(Me.labPairRFIDCaption)
        Me.Controls.Add(Me.picHeader)
        Me.Controls.Add(Me.picSeparator)
        Me.Controls.Add(Me.picQuit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMenuSetupUsersUserPairRFID"
        Me.Text = "frmMenuPair"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picHome As System.Windows.Forms.PictureBox
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator As System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As System.Windows.Forms.PictureBox
    Friend WithEvents labPairRFIDCaption As System.Windows.Forms.Label
    Friend WithEvents timerCheckRFID As System.Windows.Forms.Timer
    Friend WithEvents picClear As System.Windows.Forms.PictureBox
    Friend WithEvents picRFIDSymbol As System.Windows.Forms.PictureBox
End Class
