''' <summary>
''' Displays the saved result held in frmMenuDataSaved.loadeditem as a read-only page, with buttons
''' to quit, go home, print or export it, and open its signatures. Load draws the buttons in their
''' normal state, paints the header at once, then starts a one-second header timer and the idle-exit
''' timer. Paint lays the whole page out from one running y coordinate, in two label/value column
''' pairs, and places a per-scan readings table in the right-hand column when there are several
''' scans. Keyboard keys call the same MouseDown and MouseUp handlers as touch, so a button shows
''' pressed on key-down and acts on key-up. Both exits close the form with DialogResult OK; the home
''' exit also sets the home-press flag in menus.quittomeasurementdisplay so the caller can tell the
''' two apart.
''' </summary>
Public Class frmMenuDataSavedResult
    ''' <summary>
    ''' Redraws the shared header bitmap every 1000 ms once Load has enabled it, which keeps the
    ''' header content current.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Set up by menus.setupIdleExit; when it fires, the form leaves through the home path.
    ''' Handlers disable it while a key is held or a dialog is open and restart it through
    ''' menus.kickIdleExit afterwards.
    ''' </summary>
    Private WithEvents timerIdleExit As New System.Windows.Forms.Timer

    Private Sub frmMenuDataSavedResult_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Both timers are stopped here so neither can tick and touch the header or the menus state
        ' after the form has gone.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuDataSavedResult_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = mainbackcolour
        Me.picSeparator.BackColor = separatorcolor

        ' Button state 1 is the normal look and state 2 is the pressed look; the MouseDown
        ' handlers pass 2 and the release paths pass 1 again.
        Call updateQuit(1, picQuit)
        Call updateHome(1, picHome)
        Call updatePrint(1, picPrint)
        Call updateSignatures(1)

        ' Calling the tick handler directly paints the header straight away instead of leaving it
        ' blank until the first 1000 ms interval ends.
        Call timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        Call menus.setupIdleExit(timerIdleExit, 0)

    End Sub

    Private Sub frmMenuDataSavedResult_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim rowtext As String = ""
        ' Layout constants in pixels: rowstart is the y of the next row, and every drawn row
        ' advances it by lineheight (22), or by lineheightextra (34) between sections. Columns are
        ' label 24 with value 115, then label 248 with value 339.
        Dim rowstart As Integer = 94
        Dim labelmarginleft As Integer = 24
        Dim valuemarginleft As Integer = 115
        Dim labelmarginleft2 As Integer = 248
        Dim valuemarginleft2 As Integer = 339
        Dim lineheight As Integer = 22
        Dim lineheightextra As Integer = 34
        ' These fonts are created on every paint and disposed at the end of this handler, so no
        ' font outlives one repaint.
        Dim ftnormaltext As System.Drawing.Font = CreateFont(ftmenuvalue.Name, 12, Microsoft.WindowsCE.Forms.LogFontWeight.Normal, Microsoft.WindowsCE.Forms.LogFontQuality.ClearType)
        Dim ftboldtext As System.Drawing.Font = CreateFont(ftmenuvalue.Name, 12, Microsoft.WindowsCE.Forms.LogFontWeight.Bold, Microsoft.WindowsCE.Forms.LogFontQuality.ClearType)
        Dim ftnormalwestern As System.Drawing.Font = CreateFont(ftmenuwesternvalue.Name, 12, Microsoft.WindowsCE.Forms.LogFontWeight.Normal, Microsoft.WindowsCE.Forms.LogFontQuality.ClearType)

        ' The result comes from state shared with frmMenuDataSaved, so that form must have set
        ' loadeditem before this one is shown or repainted.
        Dim res As modpolarimeter.classresult = frmMenuDataSaved.loadeditem
        Dim j As Integer
        Dim temp() As String
        Dim k As Integer
        Dim l As Integer

        e.Graphics.DrawString(lang.dialogs(351), ftboldtext, stdbrushblack, labelmarginleft, rowstart) : rowstart += lineheight

        'reading info
        e.Graphics.DrawString(lang.dialogs(352), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
        ' Serial number and software values use the western font, while labels use the normal text
        ' font; the same split holds for every label/value pair below.
        e.Graphics.DrawString(res.serialno, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
        e.Graphics.DrawString(lang.names(406) & ":", ftnormaltext, stdbrushblack, labelmarginleft2, rowstart)
        e.Graphics.DrawString(res.software, ftnormalwestern, stdbrushblack, valuemarginleft2, rowstart) : rowstart += lineheight

        ' The match is case-insensitive, and the text after the first comma is shown as a bold
        ' warning. For example, "ok,Overdue 2 days" is drawn as "*** Overdue 2 days ***" after an
        ' extra 34-pixel gap.
        If res.servicestatus.ToLower.Contains("overdue") Then
            'servicestatus format "ok,Overdue 2 days"
            rowstart += lineheightextra
            temp = res.servicestatus.Split(","c)
            e.Graphics.DrawString("*** " & temp(1) & " ***", ftboldtext, stdbrushblack, labelmarginleft, rowstart)
        End If
        ' This section gap is added whether or not the overdue warning was drawn, so the warning
        ' pushes the later sections down by one more 34-pixel step.
        rowstart += lineheightextra

        'qc info
        e.Graphics.DrawString(lang.dialogs(354), ftboldtext, stdbrushblack, labelmarginleft, rowstart) : rowstart += lineheight
        e.Graphics.DrawString(lang.dialogs(355), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
        e.Graphics.DrawString(config.datetime.datestrformat(res.lastzero), ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
        e.Graphics.DrawString(lang.dialogs(358), ftnormaltext, stdbrushblack, labelmarginleft2, rowstart)
        e.Graphics.DrawString(config.datetime.datestrformat(res.lastspan), ftnormalwestern, stdbrushblack, valuemarginleft2, rowstart) : rowstart += lineheightextra

        'parameters
        e.Graphics.DrawString(lang.names(25), ftboldtext, stdbrushblack, labelmarginleft, rowstart) : rowstart += lineheight

        'method name
        e.Graphics.DrawString(lang.names(138), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
        ' rowtext is filled with the method name fitted to 100 pixels, trimmed on the right side,
        ' before it is drawn in the value column.
        TrimString(rowtext, res.method.name, 100, enumtrimside.right, ftnormalwestern, e.Graphics)
        e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart) : rowstart += lineheight

        e.Graphics.DrawString(lang.names(50) & ":", ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
        'Shorten scale to just index if it doesn't fit in 100 pixels (eg Ventz)
        If e.Graphics.MeasureString(res.method.scale, ftnormalwestern).Width > 100 Then
            rowtext = scales.returnid(res.method.scale)
        Else
            rowtext = res.method.scale
        End If
        e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)

        e.Graphics.DrawString(lang.names(90), ftnormaltext, stdbrushblack, labelmarginleft2, rowstart)
        'Shorten TC to just index if it doesn't fit in 100 pixels (eg HCl) 
        If e.Graphics.MeasureString(res.method.tc, ftnormalwestern).Width > 100 Then
            rowtext = tcs.returnid(res.method.tc)
        Else
            rowtext = res.method.tc
        End If
        e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft2, rowstart) : rowstart += lineheight
        rowtext = lang.names(52)
        ' The label is trimmed with "..." to the width between the label and value columns (115 −
        ' 24 = 91 pixels) minus the width of the colon appended on the next line, so the colon
        ' still fits before the value.
        TrimString(e.Graphics, ftnormaltext, rowtext, "...", valuemarginleft - labelmarginleft - StringWidth(":", ftnormaltext, e.Graphics))
        e.Graphics.DrawString(rowtext & ":", ftnormaltext, stdbrushblack, labelmarginleft, rowstart)

        ' The set temperature always shows one decimal place, for example 20 becomes "20.0°C".
        e.Graphics.DrawString(res.method.settemp.ToString("0.0") & "°C", ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)


        e.Graphics.DrawString(lang.names(234) & ":", ftnormaltext, stdbrushblack, labelmarginleft2, rowstart)
        e.Graphics.DrawString(res.method.wavelength.ToString & " nm", ftnormalwestern, stdbrushblack, valuemarginleft2, rowstart) : rowstart += lineheight

        'don't show range or multiplier for RI readings 
        If res.method.scaleequation = 100 Then
            j = labelmarginleft
            ' A multiplier counts as non-default only outside 0.99 to 1.01, so 1.005 is treated as
            ' 1 and hidden. A row is added only when a multiplier or a non-3 range will actually
            ' be drawn.
            If (res.method.multi > 1.01) Or (res.method.multi < 0.99) Or (res.method.range <> 3) Then
                rowstart += lineheight
                'multiplier
                If (res.method.multi > 1.01) Or (res.method.multi < 0.99) Then
                    e.Graphics.DrawString(lang.names(175) & ":", ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                    e.Graphics.DrawString(res.method.multi.ToString("0.0#"), ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
                    j = labelmarginleft2
                End If
                'use rowtext as a temp string 
                If res.method.range <> 3 Then
                    rowtext = lang.names(176)
                    TrimString(e.Graphics, ftnormaltext, rowtext, "...", valuemarginleft - labelmarginleft - StringWidth(":", ftnormaltext, e.Graphics))
                    e.Graphics.DrawString(rowtext & ":", ftnormaltext, stdbrushblack, j, rowstart)

                    ' The value x is j plus the label-to-value gap of 91, so it lands at 115 or
                    ' 339. The range text is looked up at index 90 + range; for example, range 1
                    ' reads lang.values(91).
                    e.Graphics.DrawString(lang.values(90 + res.method.range), ftnormalwestern, stdbrushblack, j + valuemarginleft - labelmarginleft, rowstart)
                End If
            End If
        End If

        'if app uses extra method parameter line (water VAP conc/temp) for processing, then display it
        If Not res.method.scaleequation >= 102 Then GoTo remappresult
        rowstart += lineheight

        ' 102 and 105 draw the same pair (eqconsts(3) and tube length). 107 adds a second row with
        ' eqconsts(4), 103 uses eqconsts(2), 104 shows eqconsts(3) to two decimals, and 106 omits
        ' the tube length.
        Select Case res.method.scaleequation
            Case 102
                e.Graphics.DrawString(lang.names(191), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(res.eqconsts(3).ToString("0.0000"), ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
                e.Graphics.DrawString(lang.names(275), ftnormaltext, stdbrushblack, labelmarginleft2, rowstart)
                e.Graphics.DrawString(res.method.tubelength.ToString("0.000"), ftnormalwestern, stdbrushblack, valuemarginleft2, rowstart)
            Case 107
                e.Graphics.DrawString(lang.names(191), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(res.eqconsts(3).ToString("0.0000"), ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
                e.Graphics.DrawString(lang.names(275), ftnormaltext, stdbrushblack, labelmarginleft2, rowstart)
                e.Graphics.DrawString(res.method.tubelength.ToString("0.000"), ftnormalwestern, stdbrushblack, valuemarginleft2, rowstart)
                rowstart += lineheight
                e.Graphics.DrawString(lang.names(309), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(res.eqconsts(4).ToString("0.0000"), ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)

            Case 103
                e.Graphics.DrawString(lang.names(193), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(res.eqconsts(2).ToString("0.0000"), ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
                e.Graphics.DrawString(lang.names(275), ftnormaltext, stdbrushblack, labelmarginleft2, rowstart)
                e.Graphics.DrawString(res.method.tubelength.ToString("0.000"), ftnormalwestern, stdbrushblack, valuemarginleft2, rowstart)
            Case 104
                e.Graphics.DrawString(lang.names(188), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(res.eqconsts(3).ToString("0.00"), ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
                e.Graphics.DrawString(lang.names(275), ftnormaltext, stdbrushblack, labelmarginleft2, rowstart)
                e.Graphics.DrawString(res.method.tubelength.ToString("0.000"), ftnormalwestern, stdbrushblack, valuemarginleft2, rowstart)
            Case 105
                e.Graphics.DrawString(lang.names(191), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(res.eqconsts(3).ToString("0.0000"), ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
                e.Graphics.DrawString(lang.names(275), ftnormaltext, stdbrushblack, labelmarginleft2, rowstart)
                e.Graphics.DrawString(res.method.tubelength.ToString("0.000"), ftnormalwestern, stdbrushblack, valuemarginleft2, rowstart)
            Case 106
                e.Graphics.DrawString(lang.names(191), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(res.eqconsts(3).ToString("0.0000"), ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
        End Select

' Jump target for the GoTo above; the stability and limits lines follow for every scale equation.
remappresult:


        'stability
        If res.method.stability.mode <> 0 Then
            rowstart += lineheight
            e.Graphics.DrawString(lang.names(53) & ":", ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
            rowtext = res.method.stabilitysummary
            TrimString(e.Graphics, ftnormalwestern, rowtext, "...", screenwidth - valuemarginleft - 16)
            e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
        End If

        'table info - only display if more than 0 limits and it is from a measurement
        If res.method.limits.items.Count > 0 And res.readtype = resultreadtypes.measurement Then
            rowstart += lineheight
            e.Graphics.DrawString(lang.names(54) & ":", ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
            rowtext = res.method.limitssummary
            TrimString(e.Graphics, ftnormalwestern, rowtext, "...", screenwidth - valuemarginleft - 16)
            e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
        End If

        'results
        rowstart += lineheightextra
        'zero or span results have a subhead
        If res.readtype = resultreadtypes.zero Then
            ' Zero and span readings get a suffix on the results heading; measurements get none.
            rowtext = " - " & lang.names(6)
        ElseIf res.readtype = resultreadtypes.span Then
            rowtext = " - " & lang.names(247)
        Else
            rowtext = ""
        End If
        e.Graphics.DrawString(lang.dialogs(359) & rowtext, ftboldtext, stdbrushblack, labelmarginleft, rowstart)

        'reset to base line for all three columns - label, value, label, value etc
        k = rowstart
        rowstart += lineheight

        e.Graphics.DrawString(lang.names(136), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
        e.Graphics.DrawString(res.average.rdate, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart) : rowstart += lineheight

        e.Graphics.DrawString(lang.names(89), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
        e.Graphics.DrawString(res.average.time, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart) : rowstart += lineheight

        e.Graphics.DrawString(lang.names(70), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
        rowtext = res.batch
        TrimString(e.Graphics, ftnormalwestern, rowtext, "...", 100)
        e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart) : rowstart += lineheight

        e.Graphics.DrawString(lang.names(200) & ":", ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
        rowtext = res.user
        TrimString(e.Graphics, ftnormalwestern, rowtext, "...", 100)
        e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)

        ' These extra rows sit under the user row and read misc values from the averaged reading,
        ' formatted with its numformat. 104 draws two of them, labelled °Z and POL.
        Select Case res.method.scaleequation
            Case 102, 107
                rowstart += lineheight
                variabledisplay(res.average.misc(0), res.average.numformat, rowtext)
                e.Graphics.DrawString(lang.names(274), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
            Case 103
                rowstart += lineheight
                variabledisplay(res.average.misc(0), res.average.numformat, rowtext)
                e.Graphics.DrawString(lang.names(274), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
            Case 104
                rowstart += lineheight
                variabledisplay(res.average.misc(0), res.average.numformat, rowtext)
                e.Graphics.DrawString("°Z:", ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
                rowstart += lineheight
                variabledisplay(res.average.misc(1), res.average.numformat, rowtext)
                e.Graphics.DrawString("POL:", ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)

                ' The purity constant row (average eqconsts(5), three decimals) appears only when
                ' config.service.purityequ is 2.
                If res.method.scaleequation = 104 And config.service.purityequ = 2 Then
                    rowstart += lineheight
                    e.Graphics.DrawString(lang.names(276), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                    e.Graphics.DrawString(res.average.eqconsts(5).ToString("0.000"), ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
                End If

            Case 105
                rowstart += lineheight
                variabledisplay(res.average.misc(0), res.average.numformat, rowtext)
                e.Graphics.DrawString(lang.names(274), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
            Case 106
                rowstart += lineheight
                variabledisplay(res.average.misc(0), res.average.numformat, rowtext)
                e.Graphics.DrawString(lang.names(274), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
                e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)
        End Select

        'display reading and temp
        rowstart += lineheight

        e.Graphics.DrawString(lang.names(17) & ":", ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
        variabledisplay(res.average.reading, res.average.numformat, rowtext)
        ' " (*)" marks a reading that failed its limit, and only for measurements, which matches
        ' the footnote condition further down.
        If res.average.limitfailed(classmethods.classmethod.classlimits.parameters.reading) And res.readtype = resultreadtypes.measurement Then
            rowtext = rowtext & " (*)"
        End If
        e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)

        rowstart += lineheight
        e.Graphics.DrawString(lang.names(91), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
        ' Temperature uses the method's resolution format string, and its limit flag follows the
        ' same rule as the reading's.
        rowtext = res.average.temp(0).ToString(res.method.resoltempstring) & "°C"
        If res.average.limitfailed(classmethods.classmethod.classlimits.parameters.temp) And res.readtype = resultreadtypes.measurement Then
            rowtext = rowtext & " (*)"
        End If
        e.Graphics.DrawString(rowtext, ftnormalwestern, stdbrushblack, valuemarginleft, rowstart)

        rowstart += lineheightextra

        'comment if applic
        If (res.average.limhi > 0 Or res.average.limlo > 0) And res.readtype = resultreadtypes.measurement Then
            e.Graphics.DrawString("(*) " & lang.dialogs(360), ftnormaltext, stdbrushblack, labelmarginleft, rowstart)
        End If

        'readings table if applic
        If res.method.scans > 1 Then
            rowstart = k
            e.Graphics.DrawString(lang.names(277) & " (" & res.method.scans.ToString & ") " & lang.names(235).ToLower, ftboldtext, stdbrushblack, labelmarginleft2, rowstart) 'reading table label

            rowstart += lineheight

            ' The time and temperature headers drop the last character of their shared labels
            ' before use.
            e.Graphics.DrawString(lang.names(89).Substring(0, lang.names(89).Length - 1), ftnormaltext, sbtextonform, labelmarginleft2, rowstart)
            e.Graphics.DrawString(lang.names(17), ftnormaltext, sbtextonform, labelmarginleft2 + 80, rowstart)
            e.Graphics.DrawString(lang.names(91).Substring(0, lang.names(91).Length - 1) & " °C", ftnormaltext, sbtextonform, labelmarginleft2 + 167, rowstart)

            rowstart += lineheight

            'main table
            For l = 0 To (res.method.scans - 1)
                'time
                e.Graphics.DrawString(res.source(l).time, ftnormalwestern, sbtextonform, labelmarginleft2, rowstart)
                'reading
                variabledisplay(res.source(l).reading, res.source(l).numformat, rowtext)
                ' Each row uses its own scan's numformat, so res.source must hold at least
                ' res.method.scans entries.
                e.Graphics.DrawString(rowtext, ftnormalwestern, sbtextonform, labelmarginleft2 + 80, rowstart)
                'temp
                e.Graphics.DrawString(res.source(l).temp(0).ToString(res.method.resoltempstring), ftnormalwestern, sbtextonform, labelmarginleft2 + 167, rowstart)
                rowstart += lineheight
            Next l
            ' The summary row shows standard deviations: the reading uses the average's format
            ' with an extra decimal place, and the temperature appends "0" to the resolution
            ' format for one more digit. Both are shifted 3 pixels right of their columns.
            e.Graphics.DrawString(trimendofstring(lang.names(118), 1), ftnormaltext, sbtextonform, labelmarginleft2, rowstart)
            variabledisplay(res.stats(0).stddev, res.average.numformatextradp(), rowtext)
            e.Graphics.DrawString("±" & rowtext, ftnormalwestern, sbtextonform, labelmarginleft2 + 83, rowstart)
            e.Graphics.DrawString("±" & res.stats(1).stddev.ToString(res.method.resoltempstring & "0"), ftnormalwestern, sbtextonform, labelmarginleft2 + 170, rowstart)
        End If

        ' This clears only the local reference; loadeditem on frmMenuDataSaved is left untouched.
        res = Nothing
        ftnormaltext.Dispose()
        ftboldtext.Dispose()
        ftnormalwestern.Dispose()
    End Sub

    Private Sub frmMenuDataSavedResult_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Key presses mirror the touch buttons: Escape is quit, Shift+Escape is home, Enter is
        ' print and Space is signatures. The idle timer is paused while the key is down.
        showcursor = True
        timerIdleExit.Enabled = False

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    Call picHome_MouseDown(Nothing, Nothing)
                Else
                    Call picQuit_MouseDown(Nothing, Nothing)
                End If
            Case Keys.Enter
                Call picPrint_MouseDown(Nothing, Nothing)
            Case Keys.Space
                Call picSign_MouseDown(Nothing, Nothing)
        End Select

        ' The idle timer restarts unless the current menu action is quit.
        If menus.action <> classmenu.menuaction.quit Then Call menus.kickIdleExit(timerIdleExit)

    End Sub

    Private Sub frmMenuDataSavedResult_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        ' The idle timer is restarted before the action; the print and signature handlers reached
        ' below disable it again while they run.
        Call menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    Call picHome_MouseUp(Nothing, Nothing)
                Else
                    Call picQuit_MouseUp(Nothing, Nothing)
                End If
            Case Keys.Enter
                Call picPrint_MouseUp(Nothing, Nothing)
            Case Keys.Space
                Call picSign_MouseUp(Nothing, Nothing)
        End Select

    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerUpdateHeader.Tick
        ' The header is drawn into the shared headerbitmap and reassigned to picHeader, so the
        ' picture box shows the latest drawing.
        Call drawHeader(headerbitmap, lang.names(13), False, False)
        picHeader.Image = headerbitmap
    End Sub
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerIdleExit.Tick
        ' After menus.actionIdleExit handles the timeout, the home path sets the home-press flag
        ' and closes the form.
        Call menus.actionIdleExit(timerIdleExit)
        Call picHome_MouseUp(picHome, Nothing)
    End Sub

    ''' <summary>
    ''' The picQuit parameter shadows the form's control of the same name. A fresh bitmap sized to
    ''' the box is drawn for the given state and passed to menus.showimage.
    ''' </summary>
    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim b As Bitmap

        b = New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(b, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, b)
    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim b As Bitmap

        b = New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(b, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, b)
    End Sub

    Private Sub picPrint_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPrint.MouseDown
        Call updatePrint(2, picPrint)
    End Sub
    ''' <summary>
    ''' The idle timer stays off during any printer prompt or output so the form cannot close in the
    ''' middle of a print.
    ''' </summary>
    Private Sub picPrint_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPrint.MouseUp
        Dim successful As Boolean = True
        timerIdleExit.Enabled = False

        ' With no printer configured (0), the user is asked first. If the popup returns 1, the
        ' chosen printer is stored and config.record is saved so later prints skip the prompt.
        If config.record.logprinter = 0 Then
            If msgpopup.showdialog(lang.dialogs(9), lang.dialogs(381), lang.names(273), 1, False, False, False, False, False, True) = 1 Then
                Call selectprinter(config.record.logprinter, config.record.logprinteripaddress, lang.names(273))
                config.record.save()
            End If
        End If


        If config.record.logprinter > 0 Then
            ' Printer setting 3 writes a PDF named from the result's date number and batch. Any
            ' other positive value sends the result to the configured printer and IP address.
            If config.record.logprinter = 3 Then
                'pdf5cmp, pdf4ds
                successful = pdfoutput.createsingle(frmMenuDataSaved.loadeditem, "", pdfoutput.createfilename(frmMenuDataSaved.loadeditem.average.datenum, frmMenuDataSaved.loadeditem.batch))
                If successful Then
                    ' Sixteen bytes (indices 0 to 15) hold the MD5 digest of the written PDF. The
                    ' log entry records the file name and hash only when the hash step reports
                    ' success.
                    Dim pdfchecksum(15) As Byte
                    If Md5HashCalcAndWriteFile(pdfoutput.path & pdfoutput.filename, pdfchecksum) Then
                        syslog.add(classsyslog.types.resultprinted, result.loggedinuser, "Result PDF created (File " & pdfoutput.filename & ", MD5 " & Md5HashFormat(pdfchecksum) & ")")
                    End If
                End If
            Else
                'gv printer
                successful = frmMenuDataSaved.loadeditem.printresult(config.record.logprinter, config.record.logprinteripaddress)
            End If

            ' successful starts as True and changes only through the PDF or print call, so the
            ' confirmation popup depends on those results alone.
            If successful Then msgpopup.showdialog(lang.dialogs(9), lang.dialogs(23), lang.keyrefs(16), 2, False, False, False, False, False, True)
        End If

        Call updatePrint(1, picPrint)
        ' After the button is restored, a pending quit-to-measurement-display request takes the
        ' home path instead of restarting the idle timer.
        If menus.quittomeasurementdisplay Then Call picHome_MouseUp(Nothing, Nothing)
        Call menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picSign_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSignatures.MouseDown
        Call menus.kickIdleExit(timerIdleExit)
        Call updateSignatures(2)
    End Sub
    ''' <summary>
    ''' The signatures form is modal. On return, a pending quit-to-measurement-display request sends
    ''' the user home; otherwise the button and the idle timer are restored.
    ''' </summary>
    Private Sub picSign_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSignatures.MouseUp
        timerIdleExit.Enabled = False
        frmMenuDataSavedResultSignatures.ShowDialog()
        If menus.quittomeasurementdisplay Then
            Call picHome_MouseUp(Nothing, Nothing)
        Else
            Call updateSignatures(1)
            Call menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        Call updateQuit(2, picQuit)
    End Sub
    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        ' Setting DialogResult closes this modally shown form and returns OK to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        Call updateHome(2, picHome)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        ' The home-press bit is OR-ed into the existing flags so other pending reasons are kept.
        ' It is what tells the caller that home, rather than quit, was pressed.
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub drawSignatureStatusIcon(ByRef g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal signature As modpolarimeter.classresult.classsignature, ByVal caption As String, ByVal ft As System.Drawing.Font)
        Dim imgoffset As Integer

        imgoffset = 0
        ' The 15-pixel-wide cell taken from bm_signatureindicators is chosen by result: offset 0
        ' by default, 15 for fail and 30 for pass. The icon is drawn 1 pixel lower than y, with
        ' the caption 22 pixels to its right.
        If signature.result = modpolarimeter.classresult.classsignature.signresult.fail Then
            imgoffset = 15
        ElseIf signature.result = modpolarimeter.classresult.classsignature.signresult.pass Then
            imgoffset = 30
        End If

        g.DrawImage(My.Resources.bm_signatureindicators, New Rectangle(x, y + 1, 15, 15), New Rectangle(imgoffset, 0, 15, 15), GraphicsUnit.Pixel)

        g.DrawString(caption, ft, sbtextonform, x + 22, y)
    End Sub

    Private Sub updatePrint(ByVal buttonstate As Integer, ByVal picPrint As PictureBox)
        ' Unlike updateQuit and updateHome, this draws straight into the picture box rather than
        ' building a bitmap for menus.showimage.
        drawiconbutton(picPrint, buttonstate, lang.keyrefs(5), MENUICONS_PRINT, True, buttoncolouropt)
    End Sub

    ''' <summary>
    ''' Opens the result's signatures.
    ''' </summary>
    Private Sub updateSignatures(ByVal buttonstate As Integer)
        ' The signatures button is drawn in the given state with an empty caption string and only
        ' the sign icon.
        drawiconbutton(picSignatures, buttonstate, "", MENUICONS_SIGN, True, buttoncolouropt)
    End Sub
End Class
