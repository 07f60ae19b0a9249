<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenuServiceCalibrationProbe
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
        Me.components = New System.ComponentModel.Container
        Me.picHome = New System.Windows.Forms.PictureBox
        Me.picSeparator = New System.Windows.Forms.PictureBox
        Me.picQuit = New System.Windows.Forms.PictureBox
        Me.picHeader = New System.Windows.Forms.PictureBox
        Me.labProbe = New System.Windows.Forms.Label
        Me.labChamber = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.labSetto = New System.Windows.Forms.Label
        Me.labSettonudge = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.labSettonudgecount = New System.Windows.Forms.Label
        Me.timerUpdateData = New System.Windows.Forms.Timer
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel(Me.components)
        Me.Label5 = New System.Windows.Forms.Label
        Me.picChartProbe = New System.Windows.Forms.PictureBox
        Me.butZoomIn = New System.Windows.Forms.Button
        Me.butZoomOut = New System.Windows.Forms.Button
        Me.butMoveUp = New System.Windows.Forms.Button
        Me.butMoveDown = New System.Windows.Forms.Button
        Me.butChamber = New System.Windows.Forms.Button
        Me.butProbe = New System.Windows.Forms.Button
        Me.butSetto = New System.Windows.Forms.Button
        Me.radbutNormal = New System.Windows.Forms.RadioButton
        Me.radbutExperi = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.panelOptions = New System.Windows.Forms.Panel
        Me.checkboxMinitrace = New System.Windows.Forms.CheckBox
        Me.labOutput = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.butChamberOffset = New System.Windows.Forms.Button
        Me.butProbeOffset = New System.Windows.Forms.Button
        Me.panelOptions.SuspendLayout()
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
        'labProbe
        '
        Me.labProbe.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.labProbe.ForeColor = System.Drawing.Color.Red
        Me.labProbe.Location = New System.Drawing.Point(123, 140)
        Me.labProbe.Name = "labProbe"
        Me.labProbe.Size = New System.Drawing.Size(54, 20)
        Me.labProbe.Text = "-"
        '
        'labChamber
        '
        Me.labChamber.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.labChamber.ForeColor = System.Drawing.Color.Blue
        Me.labChamber.Location = New System.Drawing.Point(124, 94)
        Me.labChamber.Name = "labChamber"
        Me.labChamber.Size = New System.Drawing.Size(54, 20)
        Me.labChamber.Text = "-"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 228)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(79, 40)
        Me.Label3.Text = "settonudge"
        '
        'labSetto
        '
        Me.labSetto.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.labSetto.ForeColor = System.Drawing.Color.Green
        Me.labSetto.Location = New System.Drawing.Point(123, 189)
        Me.labSetto.Name = "labSetto"
        Me.labSetto.Size = New System.Drawing.Size(54, 20)
        Me.labSetto.Text = "-"
        '
        'labSettonudge
        '
        Me.labSettonudge.Location = New System.Drawing.Point(123, 228)
        Me.labSettonudge.Name = "labSettonudge"
        Me.labSettonudge.Size = New System.Drawing.Size(54, 20)
        Me.labSettonudge.Text = "-"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 257)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(111, 20)
        Me.Label4.Text = "settonudgecount"
        '
        'labSettonudgecount
        '
        Me.labSettonudgecount.Location = New System.Drawing.Point(123, 257)
        Me.labSettonudgecount.Name = "labSettonudgecount"
        Me.labSettonudgecount.Size = New System.Drawing.Size(54, 20)
        Me.labSettonudgecount.Text = "-"
        '
        'timerUpdateData
        '
        Me.timerUpdateData.Interval = 1000
        '
        'InputPanel1
        '
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(199, 188)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(93, 21)
        Me.Label5.Text = "Offsets"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'picChartProbe
        '
        Me.picChartProbe.Location = New System.Drawing.Point(0, 319)
        Me.picChartProbe.Name = "picChartProbe"
        Me.picChartProbe.Size = New System.Drawing.Size(480, 215)
        '
        'butZoomIn
        '
        Me.butZoomIn.Location = New System.Drawing.Point(16, 540)
        Me.butZoomIn.Name = "butZoomIn"
        Me.butZoomIn.Size = New System.Drawing.Size(102, 40)
        Me.butZoomIn.TabIndex = 70
        Me.butZoomIn.Text = "Zoom In"
        '
        'butZoomOut
        '
        Me.butZoomOut.Location = New System.Drawing.Point(130, 540)
        Me.butZoomOut.Name = "butZoomOut"
        Me.butZoomOut.Size = New System.Drawing.Size(102, 40)
        Me.butZoomOut.TabIndex = 72
        Me.butZoomOut.Text = "Zoom Out"
        '
        'butMoveUp
        '
        Me.butMoveUp.Location = New System.Drawing.Point(248, 540)
        Me.butMoveUp.Name = "butMoveUp"
        Me.butMoveUp.Size = New System.Drawing.Size(102, 40)
        Me.butMoveUp.TabIndex = 73
        Me.butMoveUp.Text = "Move Up"
        '
        'butMoveDown
        '
        Me.butMoveDown.Location = New System.Drawing.Point(362, 540)
        Me.butMoveDown.Name = "butMoveDown"
        Me.butMoveDown.Size = New System.Drawing.Size(102, 40)
        Me.butMoveDown.TabIndex = 74
        Me.butMoveDown.Text = "Move Down"
        '
        'butChamber
        '
        Me.butChamber.Location = New System.Drawing.Point(8, 84)
        Me.butChamber.Name = "butChamber"
        Me.butChamber.Size = New System.Drawing.Size(102, 40)
        Me.butChamber.TabIndex = 91
        Me.butChamber.Text = "Chamber"
        '
        'butProbe
        '
        Me.butProbe.Location = New System.Drawing.Point(8, 130)
        Me.butProbe.Name = "butProbe"
        Me.butProbe.Size = New System.Drawing.Size(102, 40)
        Me.butProbe.TabIndex = 92
        Me.butProbe.Text = "Probe"
        '
        'butSetto
        '
        Me.butSetto.Location = New System.Drawing.Point(8, 176)
        Me.butSetto.Name = "butSetto"
        Me.butSetto.Size = New System.Drawing.Size(102, 40)
        Me.butSetto.TabIndex = 93
        Me.butSetto.Text = "Set To"
        '
        'radbutNormal
        '
        Me.radbutNormal.Location = New System.Drawing.Point(18, 23)
        Me.radbutNormal.Name = "radbutNormal"
        Me.radbutNormal.Size = New System.Drawing.Size(90, 20)
        Me.radbutNormal.TabIndex = 107
        Me.radbutNormal.Text = "Normal"
        '
        'radbutExperi
        '
        Me.radbutExperi.Location = New System.Drawing.Point(18, 52)
        Me.radbutExperi.Name = "radbutExperi"
        Me.radbutExperi.Size = New System.Drawing.Size(115, 20)
        Me.radbutExperi.TabIndex = 108
        Me.radbutExperi.Text = "Experimental"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(129, 20)
        Me.Label1.Text = "Temp. Control"
        '
        'panelOptions
        '
        Me.panelOptions.Controls.Add(Me.checkboxMinitrace)
        Me.panelOptions.Controls.Add(Me.radbutExperi)
        Me.panelOptions.Controls.Add(Me.radbutNormal)
        Me.panelOptions.Controls.Add(Me.Label1)
        Me.panelOptions.Location = New System.Drawing.Point(323, 84)
        Me.panelOptions.Name = "panelOptions"
        Me.panelOptions.Size = New System.Drawing.Size(141, 109)
        '
        'checkboxMinitrace
        '
        Me.checkboxMinitrace.Location = New System.Drawing.Point(16, 78)
        Me.checkboxMinitrace.Name = "checkboxMinitrace"
        Me.checkboxMinitrace.Size = New System.Drawing.Size(113, 23)
        Me.checkboxMinitrace.TabIndex = 123
        Me.checkboxMinitrace.Text = "Mini Trace"
        '
        'labOutput
        '
        Me.labOutput.Location = New System.Drawing.Point(123, 286)
        Me.labOutput.Name = "labOutput"
        Me.labOutput.Size = New System.Drawing.Size(92, 17)
        Me.labOutput.Text = "-"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 286)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(111, 20)
        Me.Label2.Text = "TEC Power Outp:"
        '
        'butChamberOffset
        '
        Me.butChamberOffset.Location = New System.Drawing.Point(199, 84)
        Me.butChamberOffset.Name = "butChamberOffset"
        Me.butChamberOffset.Size = New System.Drawing.Size(102, 40)
        Me.butChamberOffset.TabIndex = 107
        Me.butChamberOffset.Text = "Chamber"
        '
        'butProbeOffset
        '
        Me.butProbeOffset.Location = New System.Drawing.Point(199, 130)
        Me.butProbeOffset.Name = "butProbeOffset"
        Me.butProbeOffset.Size = New System.Drawing.Size(102, 40)
        Me.butProbeOffset.TabIndex = 108
        Me.butProbeOffset.Text = "Chamber"
        '
        'frmMenuServiceCalibrationProbe
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 800)
        Me.ControlBox = False
        Me.Controls.Add(Me.butProbeOffset)
        Me.Controls.Add(Me.butChamberOffset)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.labOutput)
        Me.Controls.Add(Me.panelOptions)
        Me.Controls.Add(Me.butSetto)
        Me.Controls.Add(Me.butProbe)
        Me.Controls.Add(Me.butChamber)
        Me.Controls.Add(Me.butMoveDown)
        Me.Controls.Add(Me.butMoveUp)
        Me.Controls.Add(Me.butZoomOut)
        Me.Controls.Add(Me.butZoomIn)
        Me.Controls.Add(Me.picChartProbe)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.labSettonudgecount)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.labSetto)
        Me.Controls.Add(Me.labSettonudge)
        Me.Controls.Add(Me.labProbe)
        Me.Controls.Add(Me.labChamber)
        Me.Controls.Add(Me.picHome)
        Me.Controls.Add(Me.picSeparator)
        Me.Controls.Add(Me.picQuit)
        Me.Controls.Add(Me.picHeader)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMenuServiceCalibrationProbe"
        Me.Text = "frmMenuServiceToolsTEC"
        Me.panelOptions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picHome As System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator As System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As System.Windows.Forms.PictureBox
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox
    Friend WithEvents labProbe As System.Windows.Forms.Label
    Friend WithEvents labChamber As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents labSetto As System.Windows.Forms.Label
    Friend WithEvents labSettonudge As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents labSettonudgecount As System.Windows.Forms.Label
    Friend WithEvents timerUpdateData As System.Windows.Forms.Timer
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents picChartProbe As System.Windows.Forms.PictureBox
    Friend WithEvents butZoomIn As System.Windows.Forms.Button
    Friend WithEvents butZoomOut As System.Windows.Forms.Button
    Friend WithEvents butMoveUp As System.Windows.Forms.Button
    Friend WithEvents butMoveDown As System.Windows.Forms.Button
    Friend WithEvents butChamber As System.Windows.Forms.Button
    Friend WithEvents butProbe As System.Windows.Forms.Button
    Friend WithEvents butSetto As System.Windows.Forms.Button
    Friend WithEvents radbutNormal As System.Windows.Forms.RadioButton
    Friend WithEvents radbutExperi As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents panelOptions As System.Windows.Forms.Panel
    Friend WithEvents checkboxMinitrace As System.Windows.Forms.CheckBox
    Friend WithEvents labOutput As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents butChamberOffset As System.Windows.Forms.Button
    Friend WithEvents butProbeOffset As System.Windows.Forms.Button
End Class
