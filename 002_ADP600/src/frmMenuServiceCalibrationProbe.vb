''' <summary>
''' Service screen for the temperature probe that shows live probe and chamber readings, the
''' controller's set-to values and output, and a zoomable, pannable chart of recent temperatures. It
''' also lets the user edit the two input offsets, switch between two probe constant sets and toggle
''' the minitrace setting. timerUpdateData refreshes the labels and redraws the chart on each tick,
''' and timerUpdateHeader redraws the header once a second; Closing stops both timers. ymin and ymax
''' hold the visible chart range, which the chart drawing and every zoom, pan and centre button
''' share. Load seeds that range at setpoint ±1 and applies disablesettings, so the caller must set
''' that field before the form loads.
''' </summary>
Public Class frmMenuServiceCalibrationProbe
    ''' <summary>
    ''' Created in code rather than in the designer; Load sets its 1000 ms interval.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' Bottom of the visible chart range in degrees; the chart maps ymin to the bottom pixel row
    ''' and ymax to the top.
    ''' </summary>
    Private ymin As Single
    Private ymax As Single
    ''' <summary>
    ''' Number of grid intervals: the grid loop draws this many plus one labels, so 8 gives a bottom
    ''' label, a top label and 7 dashed lines between them.
    ''' </summary>
    Private noofmajorgridlines As Integer = 8
    Public disablesettings As Boolean

    Private Sub frmMenuServiceCalibrationProbe_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops both timers so no tick redraws the header or chart while the form closes.
        timerUpdateData.Enabled = False
        timerUpdateHeader.Enabled = False
    End Sub

    Private Sub frmMenuServiceCalibrationProbe_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim changeE As MouseEventArgs
        ' Builds synthetic left-button arguments so the keyboard can reuse the mouse handlers of
        ' the Quit and Home buttons.
        changeE = New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        globals.showcursor = True
        ' Shift+Escape acts as Home and Escape alone acts as Quit; the key-down draws the pressed
        ' button and the key-up closes the form.
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseDown(sender, changeE)
                Else
                    picQuit_MouseDown(sender, changeE)
                End If
        End Select
    End Sub

    Private Sub frmMenuServiceCalibrationProbe_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim changeE As MouseEventArgs
        changeE = New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseUp(sender, changeE)
                Else
                    picQuit_MouseUp(sender, changeE)
                End If
        End Select
    End Sub

    Private Sub frmMenuServiceCalibrationProbe_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = globals.mainbackcolour
        picSeparator.BackColor = globals.separatorcolor
        panelOptions.BackColor = globals.mainbackcolour

        ' Button state 1 draws the normal button; the MouseDown handlers pass 2 for the pressed
        ' look.
        updateQuit(1, Me.picQuit)
        updateHome(1, Me.picHome)
        butChamberOffset.Text = digiTEC.input1offset.ToString("0.00")
        butProbeOffset.Text = digiTEC.input2offset.ToString("0.00")

        checkboxMinitrace.Checked = globals.config.service.tempminitrace

        ' The first view spans two degrees around the setpoint. With setpoint 37 it shows 36 to
        ' 38, and each of the 8 grid steps is 0.25.
        ymin = digiTEC.setpoint - 1
        ymax = digiTEC.setpoint + 1
        ' Enabled only after ymin and ymax are set, because each tick redraws the chart from them.
        timerUpdateData.Enabled = True
        ' The radio choice comes from ptoffset(0): zero selects Experi and any other value selects
        ' Normal. Setting Checked here can raise radbutExperi_CheckedChanged, which rewrites the
        ' constants and saves the service config.
        If digiTEC.ptoffset(0) = 0 Then
            radbutExperi.Checked = True
        Else
            radbutNormal.Checked = True
        End If

        butChamberOffset.Enabled = Not disablesettings
        butProbeOffset.Enabled = Not disablesettings
        radbutNormal.Enabled = Not disablesettings
        radbutExperi.Enabled = Not disablesettings
        checkboxMinitrace.Enabled = Not disablesettings

        ' Draws the header at once instead of waiting one second for the first tick.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        ' Draws into the shared header bitmap and then shows that same bitmap in this form's
        ' header.
        drawHeader(globals.headerbitmap, "Probe", False, False)
        Me.picHeader.Image = globals.headerbitmap

    End Sub
#Region "quit/home"
    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim picQuitimage As Bitmap

        ' Each call makes a fresh bitmap sized to the picture box, so the button always fills it.
        picQuitimage = New Bitmap(picQuit.Width, picQuit.Height)

        globals.drawiconbutton(picQuitimage, buttonstate, lang.keyrefs(1), globals.MENUICONS_REDQUIT, True, globals.buttoncolouropt)
        picQuit.Image = picQuitimage

    End Sub
    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim picHomeimage As Bitmap

        picHomeimage = New Bitmap(picHome.Width, picHome.Height)

        globals.drawiconbutton(picHomeimage, buttonstate, lang.keyrefs(35), globals.MENUICONS_HOME, True, globals.buttoncolouropt)
        picHome.Image = picHomeimage

    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2, Me.picQuit)
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        ' Quit only closes with OK; Home closes the same way but also sets
        ' menus.quittomeasurementdisplay, so callers read that flag to tell the two apart.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2, Me.picHome)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        menus.quittomeasurementdisplay = &HFF
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
#End Region

    Private Sub frmMenuServiceCalibrationProbe_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
    End Sub

    Private Sub timerUpdateData_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateData.Tick
        ' Index 0 is the probe and index 1 is the chamber. Set-to and nudge are held in
        ' hundredths, so 3700 shows as 37.00.
        labProbe.Text = digiTEC.tempdegc(0).ToString("0.00")
        labChamber.Text = digiTEC.tempdegc(1).ToString("0.00")
        labSetto.Text = (digiTEC.setto / 100).ToString("0.00")
        labSettonudge.Text = (digiTEC.settonudge / 100).ToString("0.00")
        labSettonudgecount.Text = digiTEC.settonudgecount.ToString
        ' Output percent is shown only when power is 1, and the alarm value is appended when it
        ' tests true.
        If digiTEC.power = 1 Then
            labOutput.Text = digiTEC.output.ToString("0") & "%"
            If digiTEC.alarms Then
                labOutput.Text += " / " & digiTEC.alarms.ToString
            End If
        Else
            labOutput.Text = "Off"
        End If
        updateChartProbe()
    End Sub

#Region "chart"
    ''' <summary>
    ''' Flips the enabled state of the input panel on each call.
    ''' </summary>
    Private Sub butKeypad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If InputPanel1.Enabled Then
            InputPanel1.Enabled = False
        Else
            InputPanel1.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Draws a white bitmap with a green tolerance band around the setpoint, a labelled dashed grid
    ''' and three traces taken from digiTEC.previoustemps, then passes the bitmap to
    ''' menus.showimage.
    ''' </summary>
    Private Sub updateChartProbe()

        Dim chartimage As Bitmap
        Dim gframe As Graphics
        Dim i As Integer = 0
        Dim ypixel(4) As Integer
        Dim ypixelprev(3) As Single
        Dim ypixelsngl(4) As Single
        Dim p, pgo, pstop As Pen
        Dim stringy As String = "0.0"
        Dim sizer As SizeF
        Dim font As Font

        ' Switches the labels to two decimals below a one-degree range so they stay distinct. For
        ' example, a 0.5 range gives steps of 0.0625.
        If ymax - ymin < 1.0! Then
            stringy = "0.00"
        End If

        Dim ymajorgridinc As Single = (ymax - ymin) / noofmajorgridlines


        chartimage = New Bitmap(picChartProbe.Width, picChartProbe.Height)
        gframe = Graphics.FromImage(chartimage)

        p = New Pen(Color.Blue)
        pstop = New Pen(Color.Red)
        pgo = New Pen(Color.Green)
        font = globals.CreateFont("Tahoma", 7, Microsoft.WindowsCE.Forms.LogFontWeight.FW_BOLD, Microsoft.WindowsCE.Forms.LogFontQuality.ClearType)

        gframe.Clear(Color.White)


        ' The band covers setpoint ± ticktol. With a height of 160, range 36 to 38, setpoint 37
        ' and ticktol 0.1, bandtop = 160 − (1.1/2)·160 = 72 and bandheight = 0.2/2·160 = 16.
        Dim bandtop As Single = digiTEC.setpoint + digiTEC.ticktol
        bandtop = picChartProbe.Height - ((bandtop - ymin) / (ymax - ymin)) * picChartProbe.Height
        Dim bandheight As Single = digiTEC.ticktol * 2 / (ymax - ymin) * picChartProbe.Height
        Using bandbrush As New SolidBrush(Color.LightGreen)
            gframe.FillRectangle(bandbrush, 0, CInt(bandtop), chartimage.Width, CInt(bandheight))
        End Using


        Dim grid As String
        For i = 0 To noofmajorgridlines
            grid = (ymin + ymajorgridinc * i).ToString(stringy)
            sizer = gframe.MeasureString(grid, font)
            ' The bottom label sits on the bottom edge and the top label on the top edge; the
            ' labels between them are centred on their dashed lines.
            If i = 0 Then
                gframe.DrawString(grid, font, sbtextonform, 0.0!, picChartProbe.Height - sizer.Height)
            ElseIf i = noofmajorgridlines Then
                gframe.DrawString(grid, font, sbtextonform, 0.0!, 0.0!)
            Else
                ' The lines are spaced evenly in pixels: with a height of 160 and 8 intervals,
                ' line i sits at 160 − 20·i.
                Dim yn As Integer = CInt(picChartProbe.Height - (picChartProbe.Height / noofmajorgridlines) * i)
                Dim lppen As Pen
                ' Compared in hundredths so that a grid value equal to the setpoint, such as 37.00
                ' against 37, draws in black instead of gray.
                If CLng((ymin + ymajorgridinc * i) * 100) = CLng(digiTEC.setpoint * 100) Then
                    lppen = New Pen(Color.Black)
                Else
                    lppen = New Pen(Color.Gray)
                End If
                ' Draws 4-pixel dashes every 10 pixels, starting 6 pixels to the right of the
                ' label.
                For j = sizer.Width + 6 To picChartProbe.Width Step 10
                    gframe.DrawLine(lppen, CInt(j), yn, CInt(j + 4), yn)
                Next j
                lppen.Dispose()
                gframe.DrawString(grid, font, sbtextonform, 0.0!, yn - sizer.Height / 2)
            End If

        Next

        ' Each sample advances x by 2 pixels. Row 0 (probe) is drawn in red, row 1 (chamber) in
        ' blue and row 2 (set-to) in green.
        For i = 0 To digiTEC.noofprevioustemps
            For j = 0 To 2
                ypixelsngl(j) = picChartProbe.Height - ((digiTEC.previoustemps(j, i) - ymin) / (ymax - ymin)) * picChartProbe.Height
                ' Converting a far off-range value to Integer can overflow; the catch then puts
                ' the point on the top edge.
                Try
                    ypixel(j) = ypixelsngl(j)
                Catch ex As Exception
                    ypixel(j) = 0
                End Try

            Next

            ' The first sample has no earlier point, so lines start from the second sample.
            If i <> 0 Then
                gframe.DrawLine(p, (i - 1) * 2, CInt(ypixelprev(1)), i * 2, ypixel(1))
                gframe.DrawLine(pstop, (i - 1) * 2, CInt(ypixelprev(0)), i * 2, ypixel(0))
                gframe.DrawLine(pgo, (i - 1) * 2, CInt(ypixelprev(2)), i * 2, ypixel(2))

            End If
            For j = 0 To 2
                ypixelprev(j) = ypixel(j)
            Next


        Next

        ' Only the drawing objects are disposed here; chartimage is handed to menus.showimage.
        menus.showimage(picChartProbe, chartimage)
        gframe.Dispose()
        p.Dispose()
        pstop.Dispose()
        pgo.Dispose()
        font.Dispose()

    End Sub

    Private Sub butZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butZoomIn.Click
        Dim range As Single = ymax - ymin
        ' Zoom-in halves the range, for example 2 → 1, and stops once the range is 0.08 or less.
        ' Zoom-out multiplies it by 1.5, so the two are not exact inverses.
        If range > 0.08 Then
            ymin = ymin + range / 4
            ymax = ymax - range / 4
            updateChartProbe()
        End If
    End Sub

    Private Sub butZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butZoomOut.Click
        Dim range As Single = ymax - ymin
        ymin = ymin - range / 4
        ymax = ymax + range / 4
        updateChartProbe()
    End Sub

    Private Sub butMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butMoveUp.Click
        Dim range As Single = ymax - ymin
        ' Panning moves the view by one eighth of the range, which is one grid step.
        ymin = ymin + range / 8
        ymax = ymax + range / 8
        updateChartProbe()
    End Sub

    Private Sub butMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butMoveDown.Click
        Dim range As Single = ymax - ymin
        ymin = ymin - range / 8
        ymax = ymax - range / 8
        updateChartProbe()
    End Sub

    Private Sub butChamber_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butChamber.Click
        Dim range As Single = ymax - ymin
        Dim value As Single
        Dim ymajorgridinc As Single = range / noofmajorgridlines
        ' Centres the view on the newest chamber sample rounded to the nearest grid step. With
        ' range 2 and step 0.25, a sample of 37.13 gives 37.13·4 = 148.52, which rounds to 149 and
        ' so to 37.25; the view becomes 36.25 to 38.25. Keeping the centre on a step keeps the
        ' grid labels on round values.
        value = CLng(digiTEC.previoustemps(1, 0) * (1 / ymajorgridinc)) / (1 / ymajorgridinc)
        ymin = value - range / 2
        ymax = value + range / 2
        updateChartProbe()


    End Sub

    Private Sub butProbe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butProbe.Click
        Dim range As Single = ymax - ymin
        Dim value As Single
        Dim ymajorgridinc As Single = range / noofmajorgridlines
        ' Same centring as the chamber button, using the newest probe sample in row 0.
        value = CLng(digiTEC.previoustemps(0, 0) * (1 / ymajorgridinc)) / (1 / ymajorgridinc)
        ymin = value - range / 2
        ymax = value + range / 2
        updateChartProbe()

    End Sub

    Private Sub butSetto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butSetto.Click
        Dim range As Single = ymax - ymin
        Dim value As Single
        Dim ymajorgridinc As Single = range / noofmajorgridlines
        ' Same centring, using the newest set-to sample in row 2.
        value = CLng(digiTEC.previoustemps(2, 0) * (1 / ymajorgridinc)) / (1 / ymajorgridinc)
        ymin = value - range / 2
        ymax = value + range / 2
        updateChartProbe()


    End Sub
#End Region

    ''' <summary>
    ''' Writes the same pair of constants to both channels for the chosen mode and saves the service
    ''' config on every change.
    ''' </summary>
    Private Sub radbutExperi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radbutExperi.CheckedChanged
        If radbutExperi.Checked Then
            digiTEC.ptoffset(0) = 0
            digiTEC.ptoffset(1) = 0
            digiTEC.ptaggr(0) = 10
            digiTEC.ptaggr(1) = 10
        Else
            digiTEC.ptoffset(0) = -165
            digiTEC.ptoffset(1) = -165
            digiTEC.ptaggr(0) = 192
            digiTEC.ptaggr(1) = 192
        End If
        config.service.save()

    End Sub

    ''' <summary>
    ''' Writes the Normal constants without saving; the save comes from radbutExperi_CheckedChanged
    ''' when the selection changes.
    ''' </summary>
    Private Sub radbutNormal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radbutNormal.Click
        digiTEC.ptoffset(0) = -165
        digiTEC.ptoffset(1) = -165
        digiTEC.ptaggr(0) = 192
        digiTEC.ptaggr(1) = 192

    End Sub

    Private Sub radbutExperi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radbutExperi.Click
        digiTEC.ptoffset(0) = 0
        digiTEC.ptoffset(1) = 0
        digiTEC.ptaggr(0) = 10
        digiTEC.ptaggr(1) = 10

    End Sub


    Private Sub checkboxMinitrace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkboxMinitrace.Click
        ' Stored as 1 or 0 and saved to the service config at once.
        If checkboxMinitrace.Checked Then
            globals.config.service.tempminitrace = 1
        Else
            globals.config.service.tempminitrace = 0
        End If
        config.service.save()
    End Sub

    Private Sub butChamberOffset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butChamberOffset.Click
        ' The new offset is applied only when the user confirms; it is rounded to two decimals and
        ' then sent through updateConstants.
        numin.showdialog("Chamber Offset", "Value", digiTEC.input1offset, 128, "", True, True, False)
        If numin.action = classnumin.actionresults.entered Then
            digiTEC.input1offset = CSng(Math.Round(numin.value, 2))
            updateConstants()
        End If

    End Sub

    Private Sub butProbeOffset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butProbeOffset.Click
        numin.showdialog("Probe Offset", "Value", digiTEC.input2offset, 128, "", True, True, False)
        If numin.action = classnumin.actionresults.entered Then
            digiTEC.input2offset = CSng(Math.Round(numin.value, 2))
            updateConstants()
        End If

    End Sub
    'update output constants to digiTEC box
    Public Sub updateConstants()
        'Update constants in digiTEC
        Me.butProbeOffset.Enabled = False
        Me.butChamberOffset.Enabled = False
        ' Raises the request flag and blocks the UI thread, polling every 100 ms until
        ' digiTECCollect clears it. The offset buttons stay disabled until then, so no second edit
        ' can start during the send.
        digiTECCollect.setoffsets = True
        While digiTECCollect.setoffsets
            Threading.Thread.Sleep(100)
        End While
        ' Shows the offsets held in digiTEC once the send has finished.
        butChamberOffset.Text = digiTEC.input1offset.ToString("0.00")
        butProbeOffset.Text = digiTEC.input2offset.ToString("0.00")

        butProbeOffset.Enabled = True
        butChamberOffset.Enabled = True
    End Sub


End Class
