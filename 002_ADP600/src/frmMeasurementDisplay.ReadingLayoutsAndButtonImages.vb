' Draws the measurement screen's reading panels and its touch buttons into bitmaps, and runs the
' half-second housekeeping timer. The drawMeasDisp routines format the averaged result with
' variabledisplay and compressstringvalues and pass the digit string to draw7seg, which lays out
' one bitmap per character centred on a given x. The update*Button routines read shared state
' (result.saved, config.record, digipolfullread busy/stage/readtype/cancel, methods.selected) to
' pick caption, icon and pressed state, redraw into a form-level bitmap and assign it to the
' matching PictureBox. Mouse handlers draw a button pressed (state 2) on MouseDown and released
' (state 1) on MouseUp. The timer polls serial, TCP, USB and RFID input, lamp idling, scheduled
' exports, login timeout and device vital signs, and redraws when a watched state changes.
Imports System.Threading.Thread
Imports System.IO.StringReader
Imports System.Runtime.InteropServices
Imports System.IO.Ports

Partial Public Class frmMeasurementDisplay
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Standard layout: large seven-segment average centred across the width at y 19, then one text
    ''' row at y 120 (4 * 25 + 13 + 7) with two language labels, the standard deviation and the
    ''' averaged temperature with its own spread.
    ''' </summary>
    Public Sub drawMeasDispStd(ByRef g As Graphics, ByVal sevensegbackindex As Integer, ByVal sbsevensegtext As SolidBrush, ByVal sbsevensegback As SolidBrush)
        Dim reading As String = ""

        ' The one reading string carries each value from variabledisplay through
        ' compressstringvalues to its drawing call, and is reused for the deviation below.
        variabledisplay(result.average.reading, result.average.numformat, reading)
        compressstringvalues(reading)
        ' Me.Width / 2 is the centre point; draw7seg itself subtracts half the width of the digit
        ' run, so the caller passes the centre rather than a left edge.
        draw7seg(g, reading, Me.Width / 2, 19, bm7seglarge, sevensegbackindex)

        ' The strike-through is drawn whenever limlo + limhi exceeds zero, e.g. limlo 0 and limhi
        ' 1 sum to 1 and mark the reading; both 0 leave it unmarked.
        If result.average.limlo + result.average.limhi > 0 Then
            ' A new pen is made for each call and disposed right after its one line is drawn.
            Dim pen As New Pen(Color.White, 5)
            ' Runs from (30, 7) to (449, 106), diagonally across the large digit area.
            g.DrawLine(pen, 30, 7, 479 - 30, 106)
            pen.Dispose()
        End If

        variabledisplay(result.stats(0).stddev, result.average.numformatextradp, reading)
        compressstringvalues(reading)
        g.DrawString("±" & reading, ftmenuwesternbutton, sbsevensegtext, 132, 4 * 25 + 13 + 7)

        ' The spread uses the temperature format with one "0" appended, so a format of 0.0 shows
        ' the mean as 0.0 and the spread as 0.00, one decimal place finer.
        g.DrawString(result.average.temp(0).ToString(result.method.resoltempstring) & " °C" & " ±" & result.stats(1).stddev.ToString(result.method.resoltempstring & "0"), ftmenuwesternbutton, sbsevensegtext, 480 - 160, 4 * 25 + 13 + 7)
        g.DrawString(lang.names(118), ftmenubutton, sbsevensegtext, 16, 4 * 25 + 13 + 7)
        g.DrawString(lang.names(91), ftmenubutton, sbsevensegtext, 240 + 8, 4 * 25 + 13 + 7)
    End Sub

    ''' <summary>
    ''' Compact left-hand block shared by the 2, 3 and 4 parameter layouts: scale name at top left,
    ''' small digits centred at a third of the width, deviation row at y 103 and temperature row at
    ''' y 127. The callers add their labels from x 315 to the right.
    ''' </summary>
    Private Sub drawMeasDispParaResult(ByRef g As Graphics, ByVal sevensegbackindex As Integer, ByVal sbsevensegtext As SolidBrush, ByVal sbsevensegback As SolidBrush)
        Dim reading As String = ""

        'digit display
        variabledisplay(result.average.reading, result.average.numformat, reading)
        compressstringvalues(reading)
        ' Centre x is a third of the form width, so the small digits sit left of the extra rows
        ' the callers draw.
        draw7seg(g, reading, Me.Width / 3, 37, bm7segsmall, sevensegbackindex)

        g.DrawString(lang.names(118), ftmenubutton, sbsevensegtext, 16, 103)
        variabledisplay(result.stats(0).stddev, result.average.numformatextradp, reading)
        compressstringvalues(reading)
        g.DrawString("±" & reading, ftmenuwesternbutton, sbsevensegtext, 125, 103)

        g.DrawString(result.method.scale, ftsmallnarrowfont, sbsevensegtext, 16, 5)
        g.DrawString(lang.names(91), ftmenubutton, sbsevensegtext, 16, 127)
        g.DrawString(result.average.temp(0).ToString(result.method.resoltempstring) & " °C" & " ±" & result.stats(1).stddev.ToString(result.method.resoltempstring & "0"), ftmenuwesternbutton, sbsevensegtext, 125, 127)

        '----------------------------------------------------------------------------------------

        If result.average.limlo + result.average.limhi > 0 Then
            ' The strike-through here takes the text brush colour at 3 px, so it follows the
            ' screen's colour scheme rather than a fixed white.
            Dim pen As New Pen(sbsevensegtext.Color, 3)
            ' Runs from (25, 30) to (245, 97), across the small digit area only.
            g.DrawLine(pen, 25, 30, 264 - 19, 97)
            pen.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Adds two right-hand rows only when the scale equation is 106; any other value shows just the
    ''' shared block. This layout asks result.method for the equation, while the 3 and 4 parameter
    ''' layouts ask the currently selected method, so the two sources can differ after the selection
    ''' changes.
    ''' </summary>
    Public Sub drawMeasDisp2Para(ByRef g As Graphics, ByVal sevensegbackindex As Integer, ByVal sbsevensegtext As SolidBrush, ByVal sbsevensegback As SolidBrush)
        Dim row4rect As New RectangleF(370, 53, 91, 30)
        Dim row5rect As New RectangleF(370, 85, 91, 30)
        Dim scaleequation As Integer

        drawMeasDispParaResult(g, sevensegbackindex, sbsevensegtext, sbsevensegback)

        scaleequation = result.method.scaleequation()
        If scaleequation = 106 Then
            ' Each label is drawn 55 px left of its value rectangle, i.e. at x 315, with the value
            ' right-aligned inside the 91 px wide rectangle at x 370.
            g.DrawString("°a:", ftmenuvalue, sbsevensegtext, row4rect.X - 55, row4rect.Y)
            ' misc(0) is formatted by the first scale entry's dform, not by the reading's
            ' numformat.
            DrawStringRightAlign(g, result.average.misc(0).ToString(dformToStringFormat(scales.items(0).dform)), ftmenuwesternvalue, sbsevensegtext, row4rect)
            g.DrawString(lang.names(191), ftmenuvalue, sbsevensegtext, row5rect.X - 55, row5rect.Y)
            DrawStringRightAlign(g, result.eqconsts(3).ToString("0.0000"), ftmenuwesternvalue, sbsevensegtext, row5rect)
        End If
    End Sub

    ''' <summary>
    ''' Three right-hand rows 32 px apart from y 37: the °a value, a constant chosen by scale
    ''' equation, and the tube length.
    ''' </summary>
    Public Sub drawMeasDisp3Para(ByRef g As Graphics, ByVal sevensegbackindex As Integer, ByVal sbsevensegtext As SolidBrush, ByVal sbsevensegback As SolidBrush)
        Dim row4rect As New RectangleF(370, 37, 91, 30)
        Dim row5rect As New RectangleF(370, 69, 91, 30)
        Dim row6rect As New RectangleF(370, 101, 91, 30)

        drawMeasDispParaResult(g, sevensegbackindex, sbsevensegtext, sbsevensegback)

        g.DrawString("°a:", ftmenuvalue, sbsevensegtext, row4rect.X - 55, row4rect.Y)
        DrawStringRightAlign(g, result.average.misc(0).ToString(dformToStringFormat(scales.items(0).dform)), ftmenuwesternvalue, sbsevensegtext, row4rect)

        ' Equations 102 and 105 show eqconsts(3) at four decimals under label 191; every other
        ' value shows eqconsts(2) at two decimals under label 193.
        Select Case methods.items(methods.selected).scaleequation
            Case 102
                g.DrawString(lang.names(191), ftmenuvalue, sbsevensegtext, row5rect.X - 55, row5rect.Y)
                DrawStringRightAlign(g, result.eqconsts(3).ToString("0.0000"), ftmenuwesternvalue, sbsevensegtext, row5rect)
            Case 105
                g.DrawString(lang.names(191), ftmenuvalue, sbsevensegtext, row5rect.X - 55, row5rect.Y)
                DrawStringRightAlign(g, result.eqconsts(3).ToString("0.0000"), ftmenuwesternvalue, sbsevensegtext, row5rect)
            Case Else
                g.DrawString(lang.names(193), ftmenuvalue, sbsevensegtext, row5rect.X - 55, row5rect.Y)
                DrawStringRightAlign(g, result.eqconsts(2).ToString("0.00"), ftmenuwesternvalue, sbsevensegtext, row5rect)
        End Select

        g.DrawString(lang.names(189), ftmenuvalue, sbsevensegtext, row6rect.X - 55, row6rect.Y)
        ' Tube length is fixed at three decimals plus " dm", e.g. 2 shows as 2.000 dm.
        DrawStringRightAlign(g, result.method.tubelength.ToString("0.000") & " dm", ftmenuwesternvalue, sbsevensegtext, row6rect)
    End Sub


    ''' <summary>
    ''' Four right-hand rows 31 px apart from y 33. Rows four to six depend on the selected method's
    ''' scale equation (107 or 104) and stay blank for any other value; the tube length row is drawn
    ''' in every case.
    ''' </summary>
    Public Sub drawMeasDisp4Para(ByRef g As Graphics, ByVal sevensegbackindex As Integer, ByVal sbsevensegtext As SolidBrush, ByVal sbsevensegback As SolidBrush)
        Dim row4rect As New RectangleF(370, 33, 91, 30)
        Dim row5rect As New RectangleF(370, 64, 91, 30)
        Dim row6rect As New RectangleF(370, 95, 91, 30)
        Dim row7rect As New RectangleF(370, 126, 91, 30)
        Dim refadspol As String = ""

        drawMeasDispParaResult(g, sevensegbackindex, sbsevensegtext, sbsevensegback)

        Select Case methods.items(methods.selected).scaleequation
            Case 107
                g.DrawString("°a:", ftmenuvalue, sbsevensegtext, row4rect.X - 55, row4rect.Y)
                ' Here misc values go through variabledisplay with the reading's numformat,
                ' matching the main reading's precision, unlike the dform-based format in the 3
                ' parameter layout.
                variabledisplay(result.average.misc(0), result.average.numformat, refadspol)
                DrawStringRightAlign(g, refadspol, ftmenuwesternvalue, sbsevensegtext, row4rect)
                g.DrawString(lang.names(191), ftmenuvalue, sbsevensegtext, row5rect.X - 55, row5rect.Y)
                DrawStringRightAlign(g, result.eqconsts(3).ToString("0.0000"), ftmenuwesternvalue, sbsevensegtext, row5rect)
                g.DrawString(lang.names(309), ftmenuvalue, sbsevensegtext, row6rect.X - 55, row6rect.Y)
                DrawStringRightAlign(g, result.eqconsts(4).ToString("0.0000"), ftmenuwesternvalue, sbsevensegtext, row6rect)

            ' Equation 104 shows two misc values (°z and POL) and eqconsts(3) at two decimals.
            Case 104
                variabledisplay(result.average.misc(0), result.average.numformat, refadspol)
                g.DrawString("°z:", ftmenuvalue, sbsevensegtext, row4rect.X - 55, row4rect.Y)
                DrawStringRightAlign(g, refadspol, ftmenuwesternvalue, sbsevensegtext, row4rect)

                ' refadspol is overwritten by this second call, so the °z text must already be
                ' drawn before it.
                variabledisplay(result.average.misc(1), result.average.numformat, refadspol)
                g.DrawString("POL:", ftmenuvalue, sbsevensegtext, row5rect.X - 55, row5rect.Y)
                DrawStringRightAlign(g, refadspol, ftmenuwesternvalue, sbsevensegtext, row5rect)

                g.DrawString(lang.names(188), ftmenuvalue, sbsevensegtext, row6rect.X - 55, row6rect.Y)
                DrawStringRightAlign(g, result.eqconsts(3).ToString("0.00"), ftmenuwesternvalue, sbsevensegtext, row6rect)
        End Select

        g.DrawString(lang.names(189), ftmenuvalue, sbsevensegtext, row7rect.X - 55, row7rect.Y)
        DrawStringRightAlign(g, result.method.tubelength.ToString("0.000") & " dm", ftmenuwesternvalue, sbsevensegtext, row7rect)
    End Sub




    ''' <summary>
    ''' bm is indexed (glyph, set): 0 to 9 are the digits, 10 the minus sign, 11 any other
    ''' character, 12 the decimal point; bmoption picks the set (callers pass sevensegbackindex).
    ''' Decimal points take no horizontal space, so digits are drawn in one pass and points in a
    ''' second.
    ''' </summary>
    Public Sub draw7seg(ByRef g As Graphics, ByVal s As String, ByVal x As Integer, ByVal y As Integer, ByRef bm(,) As Bitmap, Optional ByVal bmoption As Integer = 0)
        Dim index, n As Integer
        Dim bmloop As String = ""
        Dim loadedbitmap As Image
        Dim totalwidth, totalcharacterstodraw, totalheight, gapbetweendigits As Integer

        index = 0
        totalcharacterstodraw = 0

        '---- DIGITS ------------------
        'check enough room in x coordinate and if not then try reducing the number of decimal places
        totalwidth = bm(0, bmoption).Width * 1.13
        ' Cell pitch is 1.13 times the glyph width. A point sits 0.88 times the glyph height down
        ' and 0.849 times the width into the cell before it. Integer assignment rounds each
        ' product: a 40 x 60 glyph gives pitch 45 (45.2), point x offset 34 (33.96) and point y
        ' offset 53 (52.8).
        totalheight = bm(0, bmoption).Height * 0.88
        gapbetweendigits = bm(0, bmoption).Width * 0.849

        'count characters the gaps are square
        For n = 1 To s.Length
            'if a digit
            If s.Substring(n - 1, 1) <> "." Then
                ' Every character other than "." counts, spaces and signs included, and each takes
                ' a full cell; a space is drawn with glyph 11.
                totalcharacterstodraw += 1
            End If
        Next

        'calc the x pos to centrally draw the string
        x = x - ((totalcharacterstodraw * totalwidth) / 2)

        ' index counts drawn cells, so a point does not advance the position. For "12.5" with
        ' pitch 45 centred on 240: 3 cells, x = 240 - 67.5 = 172.5, stored as the Integer 172 by
        ' banker's rounding; the digits go at 172, 217 and 262.
        For n = 0 To s.Length - 1
            'if a digit
            If s.Substring(n, 1) <> "." Then
                Select Case s.Substring(n, 1)
                    Case "0"
                        loadedbitmap = bm(0, bmoption)
                    Case "1"
                        loadedbitmap = bm(1, bmoption)
                    Case "2"
                        loadedbitmap = bm(2, bmoption)
                    Case "3"
                        loadedbitmap = bm(3, bmoption)
                    Case "4"
                        loadedbitmap = bm(4, bmoption)
                    Case "5"
                        loadedbitmap = bm(5, bmoption)
                    Case "6"
                        loadedbitmap = bm(6, bmoption)
                    Case "7"
                        loadedbitmap = bm(7, bmoption)
                    Case "8"
                        loadedbitmap = bm(8, bmoption)
                    Case "9"
                        loadedbitmap = bm(9, bmoption)
                    Case "-"
                        loadedbitmap = bm(10, bmoption)
                    Case Else
                        loadedbitmap = bm(11, bmoption)
                End Select
                ' x is already the left edge of the run here, so the cell for index n starts n
                ' pitches to the right of it.
                g.DrawImage(loadedbitmap, x + (totalwidth * index), y)
                index += 1
            End If
        Next

        'draw the full stop
        index = 0
        ' This second pass counts non-point characters before each point, so index - 1 is the cell
        ' just left of the point. For "12.5" that is cell 1, giving x = 172 + 45 + 34 = 251. A
        ' leading point gives index - 1 = -1 and lands one pitch left of the first cell.
        For n = 0 To s.Length - 1
            'if a digit
            If s.Substring(n, 1) = "." Then
                ' Each point is shifted down by totalheight so it sits at the baseline of the
                ' digit it follows.
                g.DrawImage(bm(12, bmoption), x + (totalwidth * (index - 1) + gapbetweendigits), y + totalheight)
            Else
                index += 1
            End If
        Next

    End Sub

    ''The following function are exactly as draw7seg which draws them but don't draw them
    Public Function measure7seg(ByVal s As String, ByRef bm() As Bitmap) As Integer
        ' Returns the width draw7seg would give a string: the count of characters other than "."
        ' and " ", times 1.13 times the width of bm(0). Spaces are skipped here, while draw7seg
        ' gives them a cell. Example: "-3.25" with a 40 px glyph counts 4 characters, 4 x 45 =
        ' 180. bm is one-dimensional here, unlike draw7seg's two-dimensional table.
        Dim n, totalcharacterstodraw As Integer
        Dim bmloop As String = ""
        Dim totalwidth As Integer

        totalcharacterstodraw = 0

        '---- DIGITS ------------------
        'check enough room in x coordinate and if not then try reducing the number of decimal places
        totalwidth = bm(0).Width * 1.13

        'count characters the gaps are square
        For n = 0 To s.Length - 1
            ' And (not AndAlso) evaluates both comparisons; both only read the same character, so
            ' this has no side effect.
            If s.Substring(n, 1) <> "." And s.Substring(n, 1) <> " " Then
                totalcharacterstodraw = totalcharacterstodraw + 1
            End If
        Next

        measure7seg = totalcharacterstodraw * totalwidth

    End Function


    ''' <summary>
    ''' Redraws every button in the same state; the reading configuration button gets selected item
    ''' 0, so none of its rows is drawn pressed.
    ''' </summary>
    Private Sub updateButtons(ByVal buttonstate As Integer)
        updateReadButton(buttonstate)
        updateRecordButton(buttonstate)
        updateZeroButton(buttonstate)
        updateRecordButton(buttonstate)
        updateMenuButton(buttonstate)
        updateDataButton(buttonstate)
        updateRCPButton(buttonstate, 0)
        updateMethodButton(buttonstate)
        updateExpandButton(buttonstate)
    End Sub

    ''' <summary>
    ''' The first two cases force state 0 with the disabled icon: record mode 0, or any mode other
    ''' than 2 with printer and limsformat both 0. Otherwise recordafterread gives caption 37 in the
    ''' requested state. If not set, caption 36 is shown only when result.saved is 2; any other
    ''' value shows caption 33 with the disabled icon but the requested state.
    ''' </summary>
    Private Sub updateRecordButton(ByVal buttonstate As Integer)
        If config.record.mode = 0 Then
            drawiconbutton(bmPrint, 0, lang.keyrefs(33), MENUICONS_RECORDDISABLED, True, BUTTONCOLOUR_BLUE) 'DISABLED
        ElseIf config.record.mode <> 2 And config.record.printer = 0 And config.record.limsformat = 0 Then
            drawiconbutton(bmPrint, 0, lang.keyrefs(33), MENUICONS_RECORDDISABLED, True, BUTTONCOLOUR_BLUE) 'DISABLED
        ElseIf config.record.recordafterread <> 0 Then
            drawiconbutton(bmPrint, buttonstate, lang.keyrefs(37), MENUICONS_RECORDENABLED, True, BUTTONCOLOUR_BLUE) 'Save
        Else
            If result.saved = 2 Then
                drawiconbutton(bmPrint, buttonstate, lang.keyrefs(36), MENUICONS_RECORDENABLED, True, BUTTONCOLOUR_BLUE) 'Print ('transmit')
            Else
                drawiconbutton(bmPrint, buttonstate, lang.keyrefs(33), MENUICONS_RECORDDISABLED, True, BUTTONCOLOUR_BLUE) 'Record DISABLED
            End If
        End If

        'update
        picButPrint.Image = bmPrint
    End Sub

    ''' <summary>
    ''' While a measurement read runs, the caption is prefixed with keyrefs(17). Once cancel is set
    ''' the state is forced to 0, so a second press cannot look active. Other read types (zero,
    ''' span) hold the state at 1 whatever was requested.
    ''' </summary>
    Private Sub updateReadButton(ByVal buttonstate As Integer)
        If digipolfullread.busy = True Then
            If digipolfullread.readtype = classThreadFullRead.readtypes.measurement Then
                If digipolfullread.cancel = False Then
                    drawiconbutton(bmRead, buttonstate, lang.keyrefs(17) & " " & lang.keyrefs(4), MENUICONS_GREENREAD, True, BUTTONCOLOUR_GREEN) 'Halt? Read
                Else
                    drawiconbutton(bmRead, 0, lang.keyrefs(17) & " " & lang.keyrefs(4), MENUICONS_GREENREAD, True, BUTTONCOLOUR_GREEN) 'Halt? Read
                End If
            Else
                drawiconbutton(bmRead, 1, lang.keyrefs(4), MENUICONS_GREENREAD, True, BUTTONCOLOUR_GREEN) 'Measure (ZERO LOCKOUT)
            End If
        Else
            drawiconbutton(bmRead, buttonstate, lang.keyrefs(4), MENUICONS_GREENREAD, True, BUTTONCOLOUR_GREEN) 'Measure
        End If

        'update
        picButRead.Image = bmRead

    End Sub

    Private Sub updateMenuButton(ByVal buttonstate As Integer)
        ' The Graphics object draws into the same bitmap that drawiconbutton has just filled, and
        ' the standby icon is drawn on top of it.
        Dim gr As Graphics = Graphics.FromImage(bmMenu)
        drawiconbutton(bmMenu, buttonstate, lang.keyrefs(2), MENUICONS_MAIN, True, BUTTONCOLOUR_RED) 'menu button text
        Dim extrax As Integer = 0
        If buttonstate = 2 Then
            extrax = 1
        End If
        ' bm_standbyicon holds two 12 x 13 frames side by side: state 2 takes the right one (x
        ' 12), any other state the left (x 0). Either is placed at (6, 57).
        Dim sourcerect As New Rectangle(extrax * 12, 0, 12, 13)
        Dim destrect As New Rectangle(6, 57, 12, 13)
        gr.DrawImage(My.Resources.bm_standbyicon, destrect, sourcerect, GraphicsUnit.Pixel)
        gr.Dispose()

        'update
        picButMenu.Image = bmMenu
    End Sub


    Private Sub updateMethodButton(ByVal buttonstate As Integer)
        Dim line1, line2 As String
        Dim BM As Bitmap = Nothing
        Dim index As Integer

        ' With result.saved 0 or 3 the button shows the currently selected method. Otherwise it
        ' shows the method stored with the result, whose picture is looked up by name.
        If result.saved = 0 Or result.saved = 3 Then
            line2 = methods.items(methods.selected).name
            BM = methods.items(methods.selected).idbitmap
        Else
            line2 = result.method.name
            index = methods.findindex(result.method.name)
            ' findindex gives -1 when no method has that name; BM then stays Nothing, and
            ' drawMethodButton draws no picture frame.
            If index > -1 Then
                BM = methods.items(index).idbitmap
            End If
        End If
        line1 = lang.names(138)
        line1 = line1.Trim
        ' Drops the last character of the trimmed heading, e.g. "Abc:" becomes "Abc". A heading
        ' that is empty after trimming would make Substring throw ArgumentOutOfRangeException.
        line1 = line1.Substring(0, line1.Length - 1)

        'draw the button
        drawMethodButton(bmMethod, 3, buttonstate, line1, line2, BM)

        'update
        picButMethod.Image = bmMethod
    End Sub

    Private Sub updateDataButton(ByVal buttonstate As Integer)
        drawiconbutton(bmData, buttonstate, lang.names(278), MENUICONS_DATA, True, BUTTONCOLOUR_BROWN) 'data

        'update
        picButData.Image = bmData
    End Sub

    ''' <summary>
    ''' Both branches force state 0 whenever a full read is busy, whatever the recurrence setting,
    ''' so during a read the button looks disabled and only selecteditem passes through unchanged.
    ''' </summary>
    Private Sub updateRCPButton(ByVal buttonstate As Integer, ByVal selecteditem As Integer)
        If config.read.recurrence <> 1 And digipolfullread.busy = True Then
            buttonstate = 0
        Else
            If digipolfullread.busy = True Then
                buttonstate = 0
            End If
        End If
        drawRCPButton(buttonstate, selecteditem)

        'update
        picButRCP.Image = bmConfig
    End Sub

    Private Sub updateZeroButton(ByVal buttonstate As Integer)
        ' Zero and span reads in stages 2 to 5 show the halt caption. For span the title is
        ' blanked, so the caption is keyrefs(17) with a trailing space. Once cancel is set the
        ' state is forced to 0.
        If digipolfullread.stage > 1 And digipolfullread.stage <= 5 And (digipolfullread.readtype = classThreadFullRead.readtypes.zero Or digipolfullread.readtype = classThreadFullRead.readtypes.span) Then
            Dim zerotitle As String = lang.names(6)
            If digipolfullread.readtype = classThreadFullRead.readtypes.span Then
                zerotitle = ""
            End If

            If digipolfullread.cancel = False Then
                drawiconbutton(bmZero, buttonstate, lang.keyrefs(17) & " " & zerotitle, MENUICONS_CALIB, True, BUTTONCOLOUR_PURPLE) 'Halt? Zero
            Else
                drawiconbutton(bmZero, 0, lang.keyrefs(17) & " " & zerotitle, MENUICONS_CALIB, True, BUTTONCOLOUR_PURPLE) 'Halt? Zero
            End If
        Else
            drawiconbutton(bmZero, buttonstate, lang.names(6), MENUICONS_CALIB, True, BUTTONCOLOUR_PURPLE) 'zero
        End If

        'update
        picButZero.Image = bmZero
    End Sub

    ''' <summary>
    ''' Same as updateRCPButton, with a row to draw pressed; updateRCPButton already assigns the
    ''' image.
    ''' </summary>
    Private Sub updateModeMethodButton(ByVal buttonstate As Integer, ByVal selecteditem As Integer)
        updateRCPButton(buttonstate, selecteditem)
        picButRCP.Image = bmConfig
    End Sub

    Private Sub picButPrint_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButPrint.MouseDown
        ' The pressed look is drawn only once the read has finished, but the held-key timer starts
        ' regardless, with keyHeldDown set to RECORD; MouseUp stops it.
        If digipolfullread.stage = classThreadFullRead.stages.finished Then
            updateRecordButton(2)
        End If
        Me.keyHeldDown = "RECORD"
        Me.timerButtonHeld.Enabled = True

        kickScreensaverTimer()
        ' lastkeypressdate feeds the login timeout check in TimerHalfSecond_Tick.
        lastkeypressdate = Now

    End Sub

    Private Sub picButPrint_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButPrint.MouseUp
        Me.timerButtonHeld.Enabled = False
        kickScreensaverTimer()

        ' In record mode 4, a release while the last read type is not a measurement just restores
        ' the button and does nothing else.
        If digipolfullread.readtype <> classThreadFullRead.readtypes.measurement And config.record.mode = 4 Then 'measured result
            updateRecordButton(1)
            Exit Sub
        End If

        ' result.saved 1 saves or prints the result. formLeaving and formReturning wrap it so this
        ' form steps aside while the other screen runs.
        If result.saved = 1 Then
            formLeaving()
            setupuiheadercolours(COLOUR_BUTTON_BLUE)
            saveorprintresult()
            formReturning()
        ElseIf config.record.mode = 4 And result.saved = 2 AndAlso optics.statresults.count > 0 Then
            formLeaving()
            setupuiheadercolours(COLOUR_BUTTON_BLUE)
            frmPrintStatistics.newresult = False
            frmPrintStatistics.ShowDialog()
            formReturning()
            ' When the statistics dialog asks for the next result, a new read starts by calling
            ' the Read button's MouseUp handler directly with Nothing arguments.
            If frmPrintStatistics.nextresult Then
                picButRead_MouseUp(Nothing, Nothing)
            End If
        End If

        ' The user is logged out after recording when member 2's pin equals disablingpin.
        If users.member(2).pin = users.disablingpin Then
            users.logoutuser()
        End If

        updateRecordButton(1)

        lastkeypressdate = Now
    End Sub

    Private Sub timerDisableKeyCursor_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerDisableKeyCursor.Tick
        ' One-shot: the timer switches itself off on its first tick and clears the global cursor
        ' flag.
        Me.timerDisableKeyCursor.Enabled = False
        globals.showcursor = False
    End Sub



    Private Sub setupModeMethodObjects()
        ' While collapsed, only one of the method button and the reading configuration button is
        ' visible, chosen by methods.usemethods. The separator and the source panel swap with
        ' readingexpanded.
        If readingexpanded = False Then
            If methods.usemethods Then
                updateMethodButton(1)
                picButMethod.Visible = True
                picButRCP.Visible = False
            Else
                updateRCPButton(1, 0)
                picButMethod.Visible = False
                picButRCP.Visible = True
            End If
        End If

        picSeparator0.Visible = Not readingexpanded
        picSource.Visible = readingexpanded
    End Sub

    Private Sub expandreading()
        ' Visibility is set from the old flag before it is flipped: expanding (old False) hides
        ' both buttons and the separator and shows the source. setupModeMethodObjects, run
        ' afterwards by the caller, then hides whichever button does not apply.
        picButRCP.Visible = readingexpanded
        picButMethod.Visible = readingexpanded
        picSeparator0.Visible = readingexpanded
        ' Parsed as picSource.Visible = (readingexpanded = False); the second "=" is a comparison,
        ' not an assignment.
        picSource.Visible = readingexpanded = False
        If readingexpanded Then
            readingexpanded = False
        Else
            readingexpanded = True
            ' The source panel is refreshed only when expanding.
            UpdateSource()
        End If
    End Sub

    Private Function settingsareabackcolour() As Color
        ' Neutral grey unless a saved result (saved 1 or 2) has limits. Then any positive limlo +
        ' limhi gives the danger colour, otherwise the success colour. The choice is then blended
        ' with mainbackcolour.
        Dim tempresult As Color = Color.FromArgb(218, 216, 214)
        If (result.saved = 1 Or result.saved = 2) AndAlso result.average.limitcount > 0 Then
            If result.average.limlo + result.average.limhi > 0 Then
                tempresult = COLOUR_HEADER_DANGER
            Else
                tempresult = COLOUR_HEADER_SUCCESS
            End If
        End If
        Return colourblend(tempresult, mainbackcolour)
    End Function

    Private Sub picButExpand_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButExpand.MouseDown
        updateExpandButton(2)
        lastkeypressdate = Now
    End Sub


    Private Sub picButExpand_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButExpand.MouseUp
        ' The expand flag is toggled first so setupModeMethodObjects and the button icon both see
        ' the new state.
        expandreading()
        setupModeMethodObjects()
        Me.Refresh()
        updateExpandButton(1)
        lastkeypressdate = Now
    End Sub

    'COMMS Process regular serial comms events
    Private Sub TimerHalfSecond_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerHalfSecond.Tick
        ' The three flags are gathered first so that one formLeaving and formReturning pair covers
        ' any mix of scheduled exports.
        Dim exportsyslogspe, exportsavedresultsspe, exportcalspe As Boolean

        exportsyslogspe = False
        exportsavedresultsspe = False
        exportcalspe = False

        '------------------------------------------------------------------------------------------------------
        'serial interface
        If ComPort1.BytesToRead > 0 Then
            ' Each input source (serial port, TCP, USB) is serviced on any tick where it has data
            ' pending, and each of them kicks the screensaver.
            serialinterface(ComPort1)
            kickScreensaverTimer()
        End If

        'TCP based server
        If TCPDataAvailable() Then
            serialinterface("TCP")
            kickScreensaverTimer()
        End If

        'USB comms
        If USBCommsDataAvailable() Then
            serialinterface("USB")
            kickScreensaverTimer()
        End If

        'Check if lamp is still on and within the time limit for idling
        If digipol.lampstatus = 1 AndAlso ((digipolfullread.stage = classThreadFullRead.stages.idle Or digipolfullread.stage >= 7) And digipol.status = classDigiPol.statuses.idle) Then
            ' The lamp is switched off when it is on, no full read is active (stage idle or 7 and
            ' above), the device is idle, and more than lampidleoffsecs seconds have passed since
            ' lamponwatchdog. With 600 s set, a watchdog time 601 s ago turns it off on this tick.
            Dim spanidletime As TimeSpan = Now.Subtract(digipol.lamponwatchdog)
            If spanidletime.TotalSeconds > config.service.lampidleoffsecs Then
                digipol.LampOffOn(0)
            End If
        End If

        '------------------------------------------------------------------------------------------------------
        'check tags
        Dim tagid As String = ""

        ' Tag reads act only when keeploggedin is positive. tagindex is treated as one-based with
        ' 0 meaning no match, hence the decrement. Presenting the logged-in user's tag logs out
        ' and shows the message for 2 s through timerLogoutMessage; any other known tag logs that
        ' user in and clears their failed logins.
        If ftdi.ReadRFID(ftdi_rfid_handle, tagid) = True Then
            kickScreensaverTimer()

            If users.keeploggedin > 0 Then
                Dim tagindex As Integer = 0
                users.findtagid(tagid, tagindex)
                If tagindex > 0 Then
                    tagindex -= 1
                    If tagindex = users.loggedin Then
                        showuserlogoutmessage = True
                        timerLogoutMessage.Interval = 2000
                        timerLogoutMessage.Enabled = True 'To turn off

                        'log the user out with a message displayed - use a timer
                        users.logoutuser()
                    Else
                        'log the user in
                        users.loggedin = tagindex
                        users.timeloggedin = Now
                        users.member(users.loggedin).failedlogin = 0
                        users.lastloggedin = users.loggedin
                    End If
                End If
                ' The header is redrawn after any tag read while keeploggedin is set, matched or
                ' not.
                updateHeader()
            End If
        End If


        '------------------------------------------------------------------------------------------------------
        'do auto exports if required
        'export scheduler (handle flagging)
        'syslog export scheduler
        If config.syslogopts.scheduledexportrequired = True Then
            exportsyslogspe = True
        End If
        If config.savedresultsopts.scheduledexportrequired = True Then
            exportsavedresultsspe = True
        End If
        If config.maint.scheduledexportrequired = True Then
            exportcalspe = True
        End If
        If exportsyslogspe = True Or exportsavedresultsspe = True Or exportcalspe = True Then
            formLeaving()
            scheduledexport(exportsyslogspe, exportsavedresultsspe, exportcalspe)
            formReturning()
        End If

        '-----------------------------------------------------------------------------------
        'LOGOUT USER if timeout
        'check if keeploggedin and then check if expired
        If instrument.cfrenabled AndAlso users.loggedin > 0 Then
            Dim timeloggedin As TimeSpan = Now.Subtract(users.timeloggedin)
            ' Logout needs both the last key press and the login time to be older than
            ' keeploggedin seconds. With 300 s, a login 400 s ago but a key press 100 s ago keeps
            ' the user in. User index 0 is never timed out by this check.
            If Now > lastkeypressdate.AddSeconds(users.keeploggedin) And Now > users.timeloggedin.AddSeconds(users.keeploggedin) Then
                'do the logout user function
                users.logoutuser()
                updateHeader()
            End If
        End If

        '------------------------------------------------------------------------------------------------------
        'update interface based on state changes
        Static oldautozerostate As Integer = 0
        ' The Static value survives between ticks, so an autozero change redraws the reading and
        ' buttons once, not on every tick.
        If oldautozerostate <> optics.autozero Then
            drawMeasurement()
            updateButtons(1) '1 for not active button state
        End If
        oldautozerostate = optics.autozero

        Static clockcounter As Integer = 0
        ' clockcounter goes 0 to 5 over five ticks and the block runs on the sixth, when it is
        ' above 4, then resets; the device check therefore runs on every sixth tick.
        If clockcounter > 4 Then      '2 seconds for updating the screen when in idling mode after 5 * Halfsec
            'CHECK FOR ERRORS & WARNINGS IN SENSORS ETC ARE CHANGED STATES
            Dim olddigipolstatus As Byte = digipol.status
            ' The device is polled only when no read is busy and the polarimeter handle is open,
            ' and vital signs only while the lamp is on. A failure sets the internal comms error;
            ' a later success clears it only if that text is present, returning status to idle.
            If digipolfullread.busy = False And ftdi_pol_handle <> 0 Then
                'only ask the machine if not reading anything the interference of polling to find digipolstatus will corrupt the reading
                If digipol.lampstatus = 1 Then
                    'if vital communication is failing
                    If digipol.CheckVitalSigns = False Then
                        digipol.errors = "Internal comms error"
                        digipol.status = classDigiPol.statuses.error_internalcomms
                    Else
                        'if an internal error has been detected with vital communication then check for it to be fixed
                        'if a hard error has occurred that has been resolved then rectify the error
                        'compare the stored error flags to current, if flag not there then revert all hard erorrs
                        If digipol.errors.Contains("Internal comms error") Then
                            digipol.status = classDigiPol.statuses.idle
                            digipol.errors = ""
                        End If
                    End If
                End If
            End If
            ' The reading is redrawn only when this check changed the device status.
            If digipol.status <> olddigipolstatus Then
                drawMeasurement()
            End If
            clockcounter = 0
        Else
            clockcounter += 1
        End If
    End Sub

    Private Sub updateHeader()
        ' Passes showuserlogoutmessage so the header shows the logout notice set by the tag
        ' handler.
        drawHeader(headerbitmap, lang.titles(13), showuserlogoutmessage, False)
        picHeader.Image = headerbitmap
    End Sub


    ''' <summary>
    ''' Plus while the reading is collapsed, minus while the scan table is shown.
    ''' </summary>
    Private Sub updateExpandButton(ByVal buttonstate As Integer)
        If readingexpanded Then
            drawiconbutton(bmExpand, buttonstate, "", MENUICONS_MINUS, True, buttoncolouropt)
        Else
            drawiconbutton(bmExpand, buttonstate, "", MENUICONS_PLUS, True, buttoncolouropt)
        End If
        picButExpand.Image = bmExpand
    End Sub

    ''' <summary>
    ''' Method button: the heading, the method name below it (wrapped) and the method's picture in
    ''' a frame at the top right when it has one.
    ''' </summary>
    Private Sub drawMethodButton(ByRef bm As Bitmap, ByVal colour As Integer, ByVal buttonstate As Integer, ByVal line1 As String, ByVal line2 As String, ByVal idbitmap As Bitmap)
        Dim textbrush As SolidBrush = sbenabledtext
        Dim facecolour As Color = buttoncolours(colour, buttonstate, globals.buttonpart.face)
        Dim textwidth As Integer = bm.Width - 26
        Dim line2top As Integer = 13 + 34
        ' State 0 uses the disabled text brush; states 1 and 2 keep the enabled brush.
        If buttonstate = 0 Then textbrush = sbdisabledtext
        drawblankbutton(bm, bmbuttonsblank(colour, buttonstate))
        Dim g As Graphics = Graphics.FromImage(bm)
        If idbitmap IsNot Nothing Then
            Dim startx As Integer = bm.Width - 50 - 13
            g.DrawRectangle(New Pen(buttoncolours(colour, buttonstate, globals.buttonpart.bottom)), startx - 1, 12, 51, 51)
            g.DrawImage(idbitmap, startx, 13)
            textwidth -= 50 + 6
            line2top = 13 + 50 + 8
        End If
        trimstring(g, ftmenuvalue, line1, "...", textwidth)
        drawStringGlow(g, line1, ftmenuvalue, textbrush, 13, 13, facecolour)
        drawStringGlow(g, line2, ftmenubutton, textbrush, New RectangleF(13, line2top, bm.Width - 26, bm.Height - line2top - 13), facecolour)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Reading configuration button: one 31 px row from y = 2 for each setting it opens (scale,
    ''' temperature correction, set temperature, filter, mode), level with the labels Paint draws
    ''' to its left. selecteditem (1 to 5) is the row under the finger, drawn pressed; 0 is none.
    ''' </summary>
    Private Sub drawRCPButton(ByVal buttonstate As Integer, ByVal selecteditem As Integer)
        Dim rowtext(4) As String
        Dim rowstate As Integer
        Dim textbrush As SolidBrush = sbenabledtext
        ' Row texts come from the selected method: scale, tc, settemp at one decimal, wavelength
        ' with " nm", and name.
        With methods.items(methods.selected)
            rowtext(0) = .scale
            rowtext(1) = .tc
            rowtext(2) = .settemp.ToString("0.0")
            rowtext(3) = .wavelength.ToString & " nm"
            rowtext(4) = .name
        End With
        ' The button base is drawn in state 0 or 1 only; a pressed state 2 affects just the
        ' selected row.
        If buttonstate = 0 Then
            rowstate = 0
            textbrush = sbdisabledtext
        Else
            rowstate = 1
        End If
        drawblankbutton(bmConfig, bmbuttonsblank(buttoncolouropt, rowstate))
        Dim g As Graphics = Graphics.FromImage(bmConfig)
        For i As Integer = 0 To 4
            Dim facecolour As Color = buttoncolours(buttoncolouropt, rowstate, globals.buttonpart.face)
            ' Row i spans y 2 + 31 * i to 33 + 31 * i; selecteditem 3 fills index 2, from y 64 to
            ' 95. Its text is drawn 5 px below the row top on the pressed face colour.
            If buttonstate = 2 And selecteditem = i + 1 Then
                facecolour = buttoncolours(buttoncolouropt, 2, globals.buttonpart.face)
                g.FillRectangle(New SolidBrush(facecolour), 2, 2 + i * 31, bmConfig.Width - 4, 31)
            End If
            ' Empty method fields become "" so trimstring and drawStringGlow get a string to work
            ' on.
            If rowtext(i) Is Nothing Then rowtext(i) = ""
            trimstring(g, ftmenuvalue, rowtext(i), "...", bmConfig.Width - 26)
            drawStringGlow(g, rowtext(i), ftmenuvalue, textbrush, 13, 2 + i * 31 + 5, facecolour)
        Next
        g.Dispose()
        picButRCP.Image = bmConfig
    End Sub
End Class
