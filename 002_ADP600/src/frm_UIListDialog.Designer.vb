<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_UIListDialog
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
        Me.picScrollbar = New System.Windows.Forms.PictureBox
        Me.picButUp = New System.Windows.Forms.PictureBox
        Me.picList6 = New System.Windows.Forms.PictureBox
        Me.picList5 = New System.Windows.Forms.PictureBox
        Me.picList4 = New System.Windows.Forms.PictureBox
        Me.picList3 = New System.Windows.Forms.PictureBox
        Me.picList2 = New System.Windows.Forms.PictureBox
        Me.picList1 = New System.Windows.Forms.PictureBox
        Me.picList0 = New System.Windows.Forms.PictureBox
        Me.picHeader = New System.Windows.Forms.PictureBox
        Me.picSeparator = New System.Windows.Forms.PictureBox
        Me.picQuit = New System.Windows.Forms.PictureBox
        Me.picButDown = New System.Windows.Forms.PictureBox
        Me.picHome = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picScrollbar
        '
        Me.picScrollbar.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.picScrollbar.Location = New System.Drawing.Point(388, 176)
        Me.picScrollbar.Name = "picScrollbar"
        Me.picScrollbar.Size = New System.Drawing.Size(77, 414)
        '
        'picButUp
        '
        Me.picButUp.Location = New System.Drawing.Point(389, 94)
        Me.picButUp.Name = "picButUp"
        Me.picButUp.Size = New System.Drawing.Size(76, 76)
        Me.picButUp.Tag = "up"
        '
        'picList6
        '
        Me.picList6.Location = New System.Drawing.Point(16, 598)
        Me.picList6.Name = "picList6"
        Me.picList6.Size = New System.Drawing.Size(366, 76)
        Me.picList6.Tag = "6"
        '
        'picList5
        '
        Me.picList5.Location = New System.Drawing.Point(16, 514)
        Me.picList5.Name = "picList5"
        Me.picList5.Size = New System.Drawing.Size(366, 76)
        Me.picList5.Tag = "5"
        '
        'picList4
        '
        Me.picList4.Location = New System.Drawing.Point(16, 430)
        Me.picList4.Name = "picList4"
        Me.picList4.Size = New System.Drawing.Size(366, 76)
        Me.picList4.Tag = "4"
        '
        'picList3
        '
        Me.picList3.Location = New System.Drawing.Point(16, 346)
        Me.picList3.Name = "picList3"
        Me.picList3.Size = New System.Drawing.Size(366, 76)
        Me.picList3.Tag = "3"
        '
        'picList2
        '
        Me.picList2.Location = New System.Drawing.Point(16, 262)
        Me.picList2.Name = "picList2"
        Me.picList2.Size = New System.Drawing.Size(366, 76)
        Me.picList2.Tag = "2"
        '
        'picList1
        '
        Me.picList1.Location = New System.Drawing.Point(16, 178)
        Me.picList1.Name = "picList1"
        Me.picList1.Size = New System.Drawing.Size(366, 76)
        Me.picList1.Tag = "1"
        '
        'picList0
        '
        Me.picList0.Location = New System.Drawing.Point(16, 94)
        Me.picList0.Name = "picList0"
        Me.picList0.Size = New System.Drawing.Size(366, 76)
        Me.picList0.Tag = "0"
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
        Me.picSeparator.BackColor = System.Drawing.Color.Black
        Me.picSeparator.Location = New System.Drawing.Point(0, 696)
        Me.picSeparator.Name = "picSeparator"
        Me.picSeparator.Size = New System.Drawing.Size(480, 4)
        '
        'picQuit
        '
        Me.picQuit.Location = New System.Drawing.Point(16, 708)
        Me.picQuit.Name = "picQuit"
        Me.picQuit.Size = New System.Drawing.Size(216, 76)
        '
        'picButDown
        '
        Me.picButDown.Location = New System.Drawing.Point(389, 598)
        Me.picButDown.Name = "picButDown"
        Me.picButDown.Size = New System.Drawing.Size(76, 76)
        Me.picButDown.Tag = "down"
        '
        'picHome
        '
        Me.picHome.Location = New System.Drawing.Point(248, 708)
        Me.picHome.Name = "picHome"
        Me.picHome.Size = New System.Drawing.Size(216, 76)
        '
        'frm_UIListDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.MidnightBlue
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.picHome)
        Me.Controls.Add(Me.picButDown)
        Me.Controls.Add(Me.picScrollbar)
        Me.Controls.Add(Me.picButUp)
        Me.Controls.Add(Me.picList6)
        Me.Controls.Add(Me.picList5)
        Me.Controls.Add(Me.picList4)
        Me.Controls.Add(Me.picList3)
        Me.Controls.Add(Me.picList2)
        Me.Controls.Add(Me.picList1)
        Me.Controls.Add(Me.picList0)
        Me.Controls.Add(Me.picHeader)
        Me.Controls.Add(Me.picSeparator)
        Me.Controls.Add(Me.picQuit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frm_UIListDialog"
        Me.Text = "frmMenuSetupReadingRecurrance"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picSeparator As System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As System.Windows.Forms.PictureBox
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox
    Friend WithEvents picList2 As System.Windows.Forms.PictureBox
    Friend WithEvents picList1 As System.Windows.Forms.PictureBox
    Friend WithEvents picList0 As System.Windows.Forms.PictureBox
    Friend WithEvents picList3 As System.Windows.Forms.PictureBox
    Friend WithEvents picList4 As System.Windows.Forms.PictureBox
    Friend WithEvents picList5 As System.Windows.Forms.PictureBox
    Friend WithEvents picList6 As System.Windows.Forms.PictureBox
    Friend WithEvents picButUp As System.Windows.Forms.PictureBox
    Friend WithEvents picScrollbar As System.Windows.Forms.PictureBox
    Friend WithEvents picButDown As System.Windows.Forms.PictureBox
    Friend WithEvents picHome As System.Windows.Forms.PictureBox
End Class
