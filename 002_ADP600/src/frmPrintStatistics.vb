' Collects up to ten measurement results into a shared statistics set, shows their reading and
' temperature statistics or a list of the stored values, and can send the whole series to a ticket
' printer or a PDF file. Load appends the current result's average when newresult is set, then
' calcstats fills the min, max, mean, spread and stddev arrays that Paint and the print handler
' both read. Each picture button draws its pressed state on MouseDown and acts on MouseUp. The
' keyboard handlers call the same pairs with Nothing arguments. The form closes by setting
' DialogResult, with nextresult, statresults.count and the record flags telling the caller what
' happened.
Option Explicit On

Public Class frmPrintStatistics

    ''' <summary>
    ''' Redraws the header once a second from Load onward; Closing switches it off so it does not
    ''' keep firing.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Running sum and sum of squares, reset at the start of each calcstats pass.
    ''' </summary>
    Private sumx, sumx2 As Double
    ''' <summary>
    ''' Index 0 holds the reading statistics and index 1 the temperature statistics.
    ''' </summary>
    Dim min(2), max(2), mean(2), spread(2), stddev(2) As Double
    ''' <summary>
    ''' Scratch value for calcstats; implicit conversion turns each formatted string back into a
    ''' Double here.
    ''' </summary>
    Dim x As Double
    ''' <summary>
    ''' Set in Load from the record mode and used only to choose how the print button is drawn.
    ''' </summary>
    Dim printenabled As Boolean

    Dim view As Byte
    Const VIEW_DATA As Byte = 0
    Const VIEW_ANALYSIS As Byte = 1
    ''' <summary>
    ''' When True at Load, the current result's average is appended to statresults before the
    ''' statistics are computed.
    ''' </summary>
    Public newresult As Boolean
    ''' <summary>
    ''' Cleared in Load and set only by the Read button, so after the dialog closes it tells whether
    ''' another reading was asked for.
    ''' </summary>
    Public nextresult As Boolean

    Private Sub frmPrintStatistics_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
    End Sub

    ''' <summary>
    ''' Key presses only show the pressed button image; the matching action runs in KeyUp, as with a
    ''' mouse click. Shift+Escape goes home, plain Escape quits.
    ''' </summary>
    Private Sub frmPrintStatistics_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseDown(Nothing, Nothing)
                Else
                    picQuit_MouseDown(Nothing, Nothing)
                End If
            Case Keys.Space
                picRead_MouseDown(Nothing, Nothing)
            Case Keys.Return
                picPrint_MouseDown(Nothing, Nothing)
            Case Keys.Delete
                picClear_MouseDown(Nothing, Nothing)
            Case Keys.I
                picInfo_MouseDown(Nothing, Nothing)
        End Select
    End Sub

    Private Sub frmPrintStatistics_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseUp(Nothing, Nothing)
                Else
                    picQuit_MouseUp(Nothing, Nothing)
                End If
            Case Keys.Space
                picRead_MouseUp(Nothing, Nothing)
            Case Keys.Return
                picPrint_MouseUp(Nothing, Nothing)
            Case Keys.Delete
                picClear_MouseUp(Nothing, Nothing)
            Case Keys.I
                picInfo_MouseUp(Nothing, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Printing is shown enabled for every record mode except 0 and 2.
    ''' </summary>
    Private Sub frmPrintStatistics_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor
        If (config.record.mode <> 2 And config.record.mode <> 0) Then
            printenabled = True
        Else
            printenabled = False
        End If

        ' The series holds at most ten results, so a new result arriving when ten are stored is
        ' not added. Each append replaces statresults.method with a fresh copy of the current
        ' method, so the method stored is always that of the latest result.
        If (newresult And statresults.count < 10) Then
            statresults.measurement(statresults.count) = New classresult.classreading
            statresults.method = New classmethods.classmethod
            statresults.measurement(statresults.count).copycontents(result.average)
            result.method.copycontents(statresults.method)
            statresults.count += 1
            ' Batch and user come from the first result of a series only; later results do not
            ' overwrite them.
            If statresults.count = 1 Then
                statresults.batch = result.batch
                statresults.user = result.user
            End If
        End If

        ' Statistics must be computed before the first Paint, which reads the arrays directly.
        calcstats()
        updateQuit(1, picQuit)
        updateHome(1, picHome)
        updatePrint(1)
        updateRead(1)
        updateInfo(1)
        updateClear(1)

        view = VIEW_ANALYSIS
        nextresult = False

        ' Draws the header at once, so it does not stay blank for the first timer interval.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000 'SPEED FOR HEADER TIMER
        timerUpdateHeader.Enabled = True
    End Sub


    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, lang.names(143), False, False)

        Me.picHeader.Image = headerbitmap
    End Sub

    Private Sub updateInfo(ByVal buttonstate As Integer)
        Dim bitmap As Bitmap

        bitmap = New Bitmap(picInfo.Width, picInfo.Height)

        drawiconbutton(bitmap, buttonstate, lang.keyrefs(39), MENUICONS_INFO, True, buttoncolouropt)
        picInfo.Image = bitmap
    End Sub

    Private Sub updateClear(ByVal buttonstate As Integer)
        Dim bitmap As Bitmap

        bitmap = New Bitmap(picClear.Width, picClear.Height)

        drawiconbutton(bitmap, buttonstate, lang.keyrefs(9), MENUICONS_REDCROSS, True, buttoncolouropt)
        picClear.Image = bitmap

    End Sub


    ''' <summary>
    ''' When printing is disabled the button is always drawn in state 0, whatever state is asked
    ''' for.
    ''' </summary>
    Private Sub updatePrint(ByVal buttonstate As Integer)
        If printenabled = True Then
            drawiconbutton(picPrint, buttonstate, lang.keyrefs(5), MENUICONS_PRINT, True, buttoncolouropt)
        Else
            drawiconbutton(picPrint, 0, lang.keyrefs(5), MENUICONS_PRINT, True, buttoncolouropt)
        End If


    End Sub


    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As System.Windows.Forms.PictureBox)
        Dim bitmap As Bitmap

        bitmap = New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(bitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = bitmap
    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As System.Windows.Forms.PictureBox)
        Dim bitmap As Bitmap

        bitmap = New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(bitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = bitmap
    End Sub

    ''' <summary>
    ''' At ten stored results the Read button is drawn in state 0, matching the ten-entry limit in
    ''' Load and the guard in picRead_MouseUp.
    ''' </summary>
    Private Sub updateRead(ByVal buttonstate As Integer)
        If statresults.count < 10 Then
            drawiconbutton(picRead, buttonstate, lang.keyrefs(4), MENUICONS_GREENREAD, True, BUTTONCOLOUR_GREEN)
        Else
            drawiconbutton(picRead, 0, lang.keyrefs(4), MENUICONS_GREENREAD, True, BUTTONCOLOUR_GREEN)
        End If


    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2, picQuit)
    End Sub

    ''' <summary>
    ''' Marks the record so it is ignored after reading, then closes with OK.
    ''' </summary>
    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        config.record.ignorerecordafterread = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2, picHome)
    End Sub

    ''' <summary>
    ''' Same as quit, but also sets quittomeasurementdisplay to 255; picClear_MouseUp treats any
    ''' nonzero value as a reason to abort.
    ''' </summary>
    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        config.record.ignorerecordafterread = True
        menus.quittomeasurementdisplay = 255
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub


    Private Sub picPrint_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPrint.MouseDown
        updatePrint(2)
    End Sub


    ''' <summary>
    ''' Prints the whole series, then empties it and closes with OK. Nothing happens when
    ''' printerthere reports no printer.
    ''' </summary>
    Private Sub picPrint_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPrint.MouseUp
        Dim k As Integer
        Dim printstring As New System.Text.StringBuilder
        Dim savedresult As New classresult
        Dim x() As Integer
        Dim h() As Byte

        ' Only record mode 0 stops printing here; the button is redrawn released before leaving.
        If config.record.mode = 0 Then
            updatePrint(1)
            Exit Sub
        End If

        If printerthere() = True Then
            Dim g As System.Drawing.Graphics = Me.CreateGraphics()
            DrawPopupMessage(g, lang.dialogsmulti(New Integer() {243, 283}), ftmenubutton, "", True, False, False, True, -1)

            ' The current result is saved and given the series batch and user so that the headers
            ' show the series, then restored after printing.
            savedresult.copycontents(result)
            result.batch = statresults.batch
            result.user = statresults.user

            ' Printer 3 writes a PDF, named from the last measurement's date value and the batch.
            ' Printer 4 opens a network connection to the configured address before the ticket
            ' output. Every other value goes straight to the 24-column ticket routines.
            If config.record.printer = 3 Then
                pdfoutput.filename = pdfoutput.createfilename(statresults.measurement(statresults.count - 1).datenum, statresults.batch)
                pdfoutput.multiheader(result)
                pdfoutput.outputcompactresultheader()
            Else
                If config.record.printer = 4 Then
                    openprinterconnection(config.record.printer, config.record.printeripaddress)
                End If

                print24columnheader(False, result, config.record.printer)
                print24readaddinfo(result, config.record.printer)
                print24specialscaleconsts()
                sendstringtoprinter("Results ----------------\r\n", config.record.printer)
            End If
            ' One compact line per stored measurement, with the reading, its number format and the
            ' first temperature. Ticket lines use the scale id looked up from the method's scale.
            For j As Integer = 0 To statresults.count - 1
                If config.record.printer = 3 Then
                    pdfoutput.outputsingleresultcompact(statresults.measurement(j).time, statresults.measurement(j).vdate, statresults.method.scale, CSng(statresults.measurement(j).reading), _
                        statresults.measurement(j).numformat, statresults.measurement(j).temp(0))
                Else
                    printoutdatacompact(printstring, statresults.measurement(j).time, statresults.measurement(j).vdate, scales.items(scales.findindex(statresults.method.scale, True)).id, _
                    CSng(statresults.measurement(j).reading), _
                    statresults.measurement(j).numformat, statresults.measurement(j).temp(0))
                End If
            Next


            If config.record.printer = 3 Then
                ' Format codes for the PDF analysis: the first reading's format for the reading
                ' column and 19 for temperature, raised to 34 when resoltemp is exactly 1.
                x = New Integer() {statresults.measurement(0).numformat, 19}
                If statresults.method.resoltemp = 1 Then
                    x(1) = 34
                End If
                pdfoutput.outputanalysis(statresults.count, x, mean, min, max, spread, stddev)
                pdfoutput.outputfooter()

                pdfoutput.outputfinished()
                ' Sized to 16 bytes for the MD5 digest of the finished PDF. The log entry is
                ' written only when hashing and writing the hash file report success.
                ReDim h(15)
                If Md5HashCalcAndWriteFile(pdfoutput.path & pdfoutput.filename, h) Then
                    syslog.add(7, result.loggedinuser, "Statistics result PDF created (File " & pdfoutput.filename & ", MD5 " & Md5HashFormat(h) & ")")
                End If
            Else

                ' Pass 0 prints the reading analysis and pass 1 the temperature analysis, using
                ' the same array index as calcstats.
                For j As Integer = 0 To 1
                    If j = 0 Then
                        printstring.AppendFormat("Analysis ({0}) ----------\r\n", scales.items(scales.findindex(statresults.method.scale, True)).id)
                        k = statresults.measurement(0).numformat
                    Else
                        printstring.AppendFormat("Analysis ('C) ----------\r\n")
                        ' Temperature uses format 19, or 35 when resoltemp is nonzero. The extra
                        ' 16 matches the offset Paint adds for the standard deviation.
                        k = 19
                        If statresults.method.resoltemp <> 0 Then
                            k += 16
                        End If
                    End If
                    printanalysisdata(config.record.printer, printstring, statresults.count, printstring.ToString, k, CSng(mean(j)), CSng(min(j)), CSng(max(j)), CSng(spread(j)), CSng(stddev(j)))
                Next

                ' The closing blank lines, the form feed and the closing of a network connection
                ' run only when usezebraprinter is 0.
                If config.service.usezebraprinter = 0 Then
                    sendstringtoprinter("\r\n\r\n", config.record.printer)
                    sendformfeedtoprinter(config.record.printer)
                    If config.record.printer = 4 Then
                        colourandconnect.closenetworkprinterconnection()
                    End If
                End If
            End If

            result.copycontents(savedresult)
            ' The series is emptied after any successful print, so the next Load starts a new one.
            statresults.count = 0
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub


    ''' <summary>
    ''' Layout uses fixed pixel positions; the values in the analysis view start at x=135 and x=371.
    ''' </summary>
    Private Sub frmPrintStatistics_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim g As Graphics = e.Graphics

        Dim x1, x2, x3, x4 As Integer

        x1 = 27
        x2 = 135
        x3 = 266
        x4 = 371


        g.Clear(mainbackcolour)
        g.DrawString(lang.names(70), ftmenubutton, stdbrushblack, 13, 95)
        ' The batch is shown only when GLP batch recording is on.
        If config.glp.batch <> 0 Then
            g.DrawString(statresults.batch, ftmenubutton, stdbrushblack, 114, 95) 'Batch
        Else
            g.DrawString("-", ftmenubutton, stdbrushblack, 114, 95) 'Batch
        End If

        g.DrawString(lang.dialogs(133), ftmenuvalue, stdbrushblack, 27, 121) 'No Measurements
        g.DrawString(statresults.count.ToString, ftmenuvalue, stdbrushblack, 197, 121) 'No Measurements

        If view = VIEW_ANALYSIS Then
            g.DrawString(lang.names(144) & statresults.method.scale, ftmenubutton, stdbrushblack, 13, 168)  'Analysis
            g.DrawString(lang.names(117), ftmenuvalue, stdbrushblack, 27, 195) 'Mean
            g.DrawString(lang.names(115), ftmenuvalue, stdbrushblack, 27, 222) 'Min=
            g.DrawString(lang.names(124), ftmenuvalue, stdbrushblack, 27, 249) 'Spread=
            g.DrawString(lang.names(118), ftmenuvalue, stdbrushblack, 236, 195) 'StdDev
            g.DrawString(lang.names(116), ftmenuvalue, stdbrushblack, 236, 222) 'Max
            ' All reading statistics use the number format of the first stored measurement, even
            ' if later ones differ.
            g.DrawString(formatreading(mean(0), statresults.measurement(0).numformat), ftmenuvalue, stdbrushblack, 135, 195)
            g.DrawString(formatreading(min(0), statresults.measurement(0).numformat), ftmenuvalue, stdbrushblack, 135, 222)
            g.DrawString(formatreading(spread(0), statresults.measurement(0).numformat), ftmenuvalue, stdbrushblack, 135, 249)
            ' A standard deviation needs at least two values, so one result shows a dash; with a
            ' single result stddev is not recomputed by calcstats.
            If statresults.count > 1 Then
                g.DrawString(formatreading(stddev(0), statresults.measurement(0).numformat + 16), ftmenuvalue, stdbrushblack, 371, 195)
            Else
                g.DrawString("-", ftmenuvalue, stdbrushblack, 371, 195)
            End If
            g.DrawString(formatreading(max(0), statresults.measurement(0).numformat), ftmenuvalue, stdbrushblack, 371, 222)
            g.DrawString(lang.names(144) & "°C", ftmenubutton, stdbrushblack, 13, 296)  'Temp
            g.DrawString(lang.names(117), ftmenuvalue, stdbrushblack, 27, 323) 'Mean
            g.DrawString(lang.names(115), ftmenuvalue, stdbrushblack, 27, 350) 'Min=
            g.DrawString(lang.names(124), ftmenuvalue, stdbrushblack, 27, 377) 'Spread=
            g.DrawString(lang.names(118), ftmenuvalue, stdbrushblack, 236, 323) 'StdDev
            g.DrawString(lang.names(116), ftmenuvalue, stdbrushblack, 236, 350) 'Max
            g.DrawString(mean(1).ToString(statresults.method.resoltempstring), ftmenuvalue, stdbrushblack, 135, 323)
            g.DrawString(min(1).ToString(statresults.method.resoltempstring), ftmenuvalue, stdbrushblack, 135, 350)
            g.DrawString(spread(1).ToString(statresults.method.resoltempstring), ftmenuvalue, stdbrushblack, 135, 377)
            If statresults.count > 1 Then
                ' Appending "0" to the temperature format adds one more decimal place for the
                ' standard deviation than for the other temperature values.
                g.DrawString(stddev(1).ToString(statresults.method.resoltempstring & "0"), ftmenuvalue, stdbrushblack, 371, 323)
            Else
                g.DrawString("-", ftmenuvalue, stdbrushblack, 371, 323)
            End If
            g.DrawString(max(1).ToString(statresults.method.resoltempstring), ftmenuvalue, stdbrushblack, 371, 350)
        Else
            ' Data view: a column header row, a rule, then one 27-pixel row per stored result with
            ' time, reading and first temperature.
            g.DrawString("Results", ftmenubutton, stdbrushblack, 13, 168)

            Dim y0 As Integer = 27
            Dim y1 As Integer = 168 + y0
            'Column Headers
            g.DrawString(lang.names(89).Substring(0, lang.names(89).Length - 1), ftmenuvalue, sbtextonform, x1, y1)
            Dim s As String = lang.names(17)
            ' trimstring shortens the label with "..." so it fits the column width, here the gap
            ' to the next column less 4 pixels.
            trimstring(g, ftmenuvalue, s, "...", x3 - x2 - 4)
            g.DrawString(s, ftmenuvalue, sbtextonform, x2, y1)
            s = lang.names(91).Substring(0, lang.names(91).Length - 1)
            trimstring(g, ftmenuvalue, s, "...", 464 - x3)
            g.DrawString(s, ftmenuvalue, sbtextonform, x3, y1)

            ' y1 is an Integer, so 1.5 rows are rounded. Example: 195 + 40.5 = 235.5, stored as
            ' 236, and the rule is drawn at CInt(236 - 13.5) = 222, halfway between the header and
            ' the first row.
            y1 += y0 * 1.5
            g.DrawLine(New Pen(Color.Black), x1, CInt(y1 - y0 / 2), x4, CInt(y1 - y0 / 2))
            For j As Integer = 0 To statresults.count - 1
                s = statresults.measurement(j).time
                g.DrawString(s, ftmenuvalue, sbtextonform, x1, y1)
                s = statresults.measurement(j).reading.ToString(dformToStringFormat(statresults.measurement(j).numformat))
                g.DrawString(s, ftmenuvalue, sbtextonform, x2, y1)
                s = statresults.measurement(j).temp(0).ToString(statresults.method.resoltempstring)
                g.DrawString(s, ftmenuvalue, sbtextonform, x3, y1)

                y1 += y0
            Next
        End If

    End Sub

    Private Sub picClear_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picClear.MouseDown
        updateClear(2)
    End Sub

    ''' <summary>
    ''' The confirmation popup returning 1 empties the series and closes with Abort; any other
    ''' answer only redraws the button.
    ''' </summary>
    Private Sub picClear_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picClear.MouseUp
        If msgpopup.showdialog(lang.dialogs(9), lang.dialogs(134), _
            lang.keyrefsmuli(New Integer() {18, 19}), _
            4, False, False, False, False, False, True) = 1 Then
            statresults.count = 0
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        Else
            updateClear(1)
        End If
        ' Any nonzero quittomeasurementdisplay forces Abort, even when the user declined to clear.
        If menus.quittomeasurementdisplay <> 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        End If
    End Sub

    ''' <summary>
    ''' Works on the values as displayed: each reading is formatted with its own number format and
    ''' each temperature with the method's temperature format, then converted back. The statistics
    ''' therefore match the rounded figures on screen and on the printout.
    ''' </summary>
    Private Sub calcstats()
        For j As Integer = 0 To 1
            sumx = 0
            sumx2 = 0
            For i As Integer = 0 To statresults.count - 1
                If j = 0 Then
                    x = statresults.measurement(i).reading.ToString(dformToStringFormat(statresults.measurement(i).numformat))
                Else
                    x = statresults.measurement(i).temp(0).ToString(statresults.method.resoltempstring)
                End If
                sumx += x
                sumx2 += (x) ^ 2

                ' The first value seeds both max and min, so values left from an earlier series
                ' never leak in.
                If i = 0 Or x > max(j) Then
                    max(j) = x
                End If
                If i = 0 Or x < min(j) Then
                    min(j) = x
                End If
            Next
            ' With no stored results this divides zero by zero, and the mean becomes NaN rather
            ' than raising an error.
            mean(j) = sumx / statresults.count
            spread(j) = max(j) - min(j)
            If statresults.count > 1 Then
                ' Sample standard deviation from the two sums: sqrt((n*Σx² − (Σx)²)/(n(n−1))).
                ' Example: readings 1, 2, 3 give n=3, Σx=6, Σx²=14, so (42 − 36)/6 = 1 and stddev
                ' = 1, with mean 2 and spread 2.
                stddev(j) = System.Math.Sqrt((statresults.count * sumx2 - (sumx) ^ 2) / (statresults.count * (statresults.count - 1)))
                ' When all values are equal, rounding can make the numerator slightly negative;
                ' Sqrt then returns NaN, which is shown as 0.
                If System.Double.IsNaN(stddev(j)) Then
                    stddev(j) = 0
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Sends extra lines for scale equations 102 to 107 to the ticket printer, taking constants
    ''' from the current result. Each line is built, sent and cleared by setting Length to 0, so the
    ''' builder never holds more than one line. Any other equation of 102 or above prints only the
    ''' closing blank line.
    ''' </summary>
    Public Sub print24specialscaleconsts()
        Dim equdetails As New Text.StringBuilder
        If statresults.method.scaleequation() >= 102 Then
            Select Case statresults.method.scaleequation()
                Case 102
                    equdetails.AppendFormat("Conc.: (g/100cm3){0,7:0.0000}\r\n", result.eqconsts(3))
                    sendstringtoprinter(equdetails.ToString, config.record.printer)
                    equdetails.Length = 0 'Clear
                    equdetails.AppendFormat("Tube Len: (dm)   {0,6:0.000}\r\n", result.method.tubelength)
                    sendstringtoprinter(equdetails.ToString, config.record.printer)
                    equdetails.Length = 0 'Clear
                Case 107
                    equdetails.AppendFormat("Conc.: (g/100cm3){0,7:0.0000}\r\n", result.eqconsts(3))
                    sendstringtoprinter(equdetails.ToString, config.record.printer)
                    equdetails.Length = 0 'Clear
                    equdetails.AppendFormat("Moisture %:      {0,7:0.0000}\r\n", result.eqconsts(4))
                    sendstringtoprinter(equdetails.ToString, config.record.printer)
                    equdetails.Length = 0 'Clear
                    equdetails.AppendFormat("Tube Len: (dm)   {0,6:0.000}\r\n", result.method.tubelength)
                    sendstringtoprinter(equdetails.ToString, config.record.printer)
                    equdetails.Length = 0 'Clear
                Case 103
                    equdetails.AppendFormat("Spec. rot:       {0,6:0.00}\r\n", result.eqconsts(2))
                    sendstringtoprinter(equdetails.ToString, config.record.printer)
                    equdetails.Length = 0 'Clear
                    equdetails.AppendFormat("Tube Len: (dm)   {0,6:0.000}\r\n", result.method.tubelength)
                    sendstringtoprinter(equdetails.ToString, config.record.printer)
                    equdetails.Length = 0 'Clear
                Case 104 'Sugar
                    equdetails.AppendFormat("Brix:            {0,6:0.00}\r\n", result.eqconsts(3))
                    sendstringtoprinter(equdetails.ToString, config.record.printer)
                    equdetails.Length = 0 'Clear
                    equdetails.AppendFormat("Tube Len: (dm)   {0,6:0.000}\r\n", result.method.tubelength)
                    sendstringtoprinter(equdetails.ToString, config.record.printer)
                    equdetails.Length = 0 'Clear

                    ' The sucrose line depends on the currently selected method's scale, not the
                    ' series method, and needs purity setting 2. It reads the value from
                    ' result.average rather than result.
                    If scales.items(scales.findindex(methods.items(methods.selected).scale, True)).equation = 104 And config.service.purityequ = 2 Then 'sucrose purity
                        equdetails.AppendFormat("Sucrose:        {0,7:0.000}\r\n", result.average.eqconsts(5))
                        sendstringtoprinter(equdetails.ToString, config.record.printer)
                        equdetails.Length = 0 'Clear
                    End If
                Case 105
                    equdetails.AppendFormat("Conc. (g/l):     {0,7:0.000}\r\n", result.eqconsts(3))
                    sendstringtoprinter(equdetails.ToString, config.record.printer)
                    equdetails.Length = 0 'Clear
                    equdetails.AppendFormat("Tube Len: (dm)   {0,6:0.000}\r\n", result.method.tubelength)
                    sendstringtoprinter(equdetails.ToString, config.record.printer)
                    equdetails.Length = 0 'Clear
                Case 106
                    equdetails.AppendFormat("Conc. (g/l):     {0,7:0.000}\r\n", result.eqconsts(3))
                    sendstringtoprinter(equdetails.ToString, config.record.printer)
                    equdetails.Length = 0 'Clear
            End Select
            sendstringtoprinter("\r\n", config.record.printer)
        End If
    End Sub


    Private Sub picRead_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRead.MouseDown
        updateRead(2)
    End Sub


    ''' <summary>
    ''' Reading is refused once ten results are stored. Otherwise the form closes with nextresult
    ''' set so the caller can take another reading.
    ''' </summary>
    Private Sub picRead_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRead.MouseUp
        If statresults.count < 10 Then
            nextresult = True
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

    Private Sub picInfo_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picInfo.MouseDown
        updateInfo(2)
    End Sub


    ''' <summary>
    ''' Switches between the analysis and data views. Refresh forces an immediate Paint with the new
    ''' view.
    ''' </summary>
    Private Sub picInfo_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picInfo.MouseUp
        view += 1
        If view > VIEW_ANALYSIS Then
            view = VIEW_DATA
        End If
        Refresh()
        updateInfo(1)
    End Sub

End Class
