' Lets the user edit a date, or a time and date, one digit at a time on an on-screen keypad, with
' matching keyboard shortcuts. On load, setupcurrenttime builds a label row (dateformat) and a
' digit string (currenttime) from datetimein.value, and updatetimedate draws both with a box
' around the digit at curpos. Digit, arrow and backspace handlers change currenttime or curpos and
' then redraw. Select parses currenttime back into datetimein.value and closes with OK, while
' quit, home and the idle timer close with Cancel. Every input calls menus.kickIdleExit so the
' idle timer sees the activity.
Option Strict On
Option Explicit On

Imports System.ComponentModel

Partial Public Class frm_UIDateTimeEntry
    ''' <summary>
    ''' Redraws the shared header every 1000 ms once the form has loaded.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Set up by menus.setupIdleExit on load; when it fires, the form leaves as if Home were
    ''' pressed.
    ''' </summary>
    Private WithEvents timerIdleExit As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Indexed by each keypad box's Tag value, so tags must stay within 0 to 12.
    ''' </summary>
    Dim bmnumbuttons(0 To 12) As Bitmap
    Dim ftnum As Font = ftboldarial
    Dim bmquit, bmleft, bmright, bmbackspace, bmselect As Bitmap

    ''' <summary>
    ''' Both strings are indexed by the same character column: dateformat holds the label above each
    ''' column and currenttime the editable digits and separators.
    ''' </summary>
    Dim dateformat, currenttime As String
    ''' <summary>
    ''' Column index into currenttime of the digit being edited; the cursor methods keep it off the
    ''' separator columns.
    ''' </summary>
    Dim curpos As Integer

    Public Sub New()
        InitializeComponent()

        ' The ten keypad boxes are wired in code to two shared handlers, which find the pressed
        ' key from the sender's Tag.
        AddHandler Me.Load, AddressOf frmNumericEntry_Load
        AddHandler picNum1B.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum1B.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum1A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum1A.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum1C.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum1C.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum2C.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum2C.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum2A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum2A.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum2B.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum2B.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum3C.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum3C.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum3A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum3A.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum3B.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum3B.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum4A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum4A.MouseDown, AddressOf picNum_MouseDown
    End Sub

    ''' <summary>
    ''' Stops both timers so neither header redraws nor the idle exit runs while the form is
    ''' closing.
    ''' </summary>
    Private Sub frm_UIDateTimeEntry_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' Key-down only shows the pressed look of the matching button; the action runs on key-up, as
    ''' with the mouse.
    ''' </summary>
    Private Sub frm_UIDateTimeEntry_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim me1 As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseDown(sender, me1)
                Else
                    picQuit_MouseDown(sender, me1)
                End If
            Case Keys.Enter
                picSelect_MouseDown(sender, me1)
            Case Keys.Back
                picBackspace_MouseDown(sender, me1)
        End Select
    End Sub

    Private Sub frm_UIDateTimeEntry_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim me1 As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseUp(sender, me1)
                Else
                    picQuit_MouseUp(sender, me1)
                End If
            Case Keys.Enter
                picSelect_MouseUp(sender, me1)
            Case Keys.Back
                picBackspace_MouseUp(sender, me1)
            ' Digit keys are mapped to their keypad box, so the keyboard and the mouse share one
            ' edit path.
            Case Keys.D0 To Keys.D9
                picNum_MouseUp(keytopic(e), New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            Case Keys.Left
                picLeft_MouseUp(sender, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            Case Keys.Right
                picRight_MouseUp(sender, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds both strings from datetimein.value and drops any edits; it must run before
    ''' updatetimedate, which reads both strings.
    ''' </summary>
    Private Sub setupcurrenttime()
        dateformat = lang.values(27 + config.datetime.format)
        ' A five-character pattern becomes eight characters: its first, third and fifth characters
        ' are doubled, so each two-digit field gets a label over both of its columns.
        If dateformat.Length = 5 Then
            dateformat = dateformat.Substring(0, 1) & dateformat.Substring(0, 1) & _
            dateformat.Substring(1, 1) & dateformat.Substring(2, 1) & _
            dateformat.Substring(2, 1) & dateformat.Substring(3, 1) & _
            dateformat.Substring(4, 1) & dateformat.Substring(4, 1)
        End If

        ' With a time shown, the label prefix lines up with the digits only if it is six
        ' characters long, the same as "HH:MM ".
        If datetimein.dateonly = False Then
            dateformat = lang.values(159) & " " & dateformat
        End If

        If datetimein.dateonly Then
            currenttime = ""
        Else
            currenttime = datetimein.value.Hour.ToString("00") & ":" & datetimein.value.Minute.ToString("00") & " "
        End If

        ' Format 0 puts the day first and any other format puts the month first. For example,
        ' 14:05 on 3 July 2024 gives "14:05 03/07/24" under format 0.
        If config.datetime.format = 0 Then
            currenttime &= datetimein.value.Day.ToString("00") & "/" & datetimein.value.Month.ToString("00")
        Else
            currenttime &= datetimein.value.Month.ToString("00") & "/" & datetimein.value.Day.ToString("00")
        End If

        ' Mid from position 3 keeps the last two year digits, so 2024 becomes "24".
        currenttime &= "/" & Mid(datetimein.value.Year.ToString("0000"), 3)

    End Sub


    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2)
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub picSelect_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSelect.MouseDown
        updateSelect(2)
    End Sub

    ''' <summary>
    ''' Restores the select button's normal look after updateandclose, which also runs when a date
    ''' is rejected and the form stays open.
    ''' </summary>
    Private Sub picSelect_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSelect.MouseUp
        updateandclose()
        updateSelect(1)
    End Sub

    ''' <summary>
    ''' The last argument is true when frmBlankScreen's info header timer is off.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        Call drawHeader(headerbitmap, datetimein.title, False, Not My.Forms.frmBlankScreen.timerDrawInfoHeader.Enabled)
        picHeader.Image = headerbitmap
    End Sub


    Private Sub picBackspace_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackspace.MouseDown
        updateBackspace(2)
        menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Backspace throws away every digit typed so far by reloading the value that was passed in,
    ''' and puts the cursor back on the first column.
    ''' </summary>
    Private Sub picBackspace_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackspace.MouseUp
        updateBackspace(1)
        setupcurrenttime()
        curpos = 0
        updatetimedate()
        menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Draws into a new bitmap and hands it to menus.showimage. The loop indexes dateformat by
    ''' currenttime's length, so dateformat must be at least that long.
    ''' </summary>
    Sub updatetimedate()
        Dim x As Integer
        Dim tempbmp As New Bitmap(picData.Width, picData.Height)
        Dim tg As Graphics = Graphics.FromImage(tempbmp)

        tg.Clear(COLOUR_GOOSEGREY)

        tg.DrawString(datetimein.caption, ftmenubutton, sbtextonform, New RectangleF(32, 0, 416, 100))

        Dim ty, th, ts, tx, offset As Integer
        ty = 69
        th = 30
        ts = 35
        tx = 32
        offset = 30
        ' Shifts the shorter, eight-column date-only row 95 px to the right.
        If datetimein.dateonly Then
            tx = tx + 95
        End If
        ' Columns are 30 px apart, with labels at y 69 and digits 35 px lower at y 104.
        For x = 0 To currenttime.Length - 1
            tg.DrawString(dateformat.Substring(x, 1), ftmenuvalue, sbtextonform, tx + (x * offset), ty)
            tg.DrawString(currenttime.Substring(x, 1), ftmenuvalue, sbtextonform, tx + (x * offset), ty + ts)
            ' For example, curpos 6 with a time shown puts the box at x 207 (32 + 6×30 − 5) and y
            ' 99, 25 px wide and 35 px tall.
            If x = curpos Then
                Using cursorpen As New Pen(Color.Black, 2)
                    tg.DrawRectangle(cursorpen, tx + (x * offset) - 5, ty + ts - 5, offset - 5, th + 5)
                End Using
            End If
        Next

        tg.Dispose()
        menus.showimage(picData, tempbmp)
    End Sub

    Private Sub picLeft_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLeft.MouseDown
        updateLeftButton(2)
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLeft.MouseUp
        updateLeftButton(1)
        movecursorleft()
        updatetimedate()
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picRight_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRight.MouseDown
        updateRightButton(2)
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picRight_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRight.MouseUp
        updateRightButton(1)
        movecursorright()
        updatetimedate()
        menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Steps back one column, wraps from the first column to the last, and skips a separator at 2,
    ''' 5, 8 or 11. For example, 3 goes to 2, which is a separator, so it lands on 1.
    ''' </summary>
    Private Sub movecursorleft()
        curpos = curpos - 1
        If curpos < 0 Then
            curpos = dateformat.Length - 1
        ElseIf curpos = 2 Or curpos = 5 Or curpos = 8 Or curpos = 11 Then
            curpos = curpos - 1
        End If
        ' Ensures curpos never ends up negative.
        If curpos < 0 Then
            curpos = 0
        End If
    End Sub

    ''' <summary>
    ''' Moves forward one column, skips the separator columns and wraps past the end back to 0. For
    ''' example, 1 goes to 2 and then to 3.
    ''' </summary>
    Private Sub movecursorright()
        curpos = curpos + 1
        If curpos > dateformat.Length - 1 Then
            curpos = 0
        ElseIf curpos = 2 Or curpos = 5 Or curpos = 8 Or curpos = 11 Then
            curpos = curpos + 1
        End If
    End Sub

    ''' <summary>
    ''' Follows the keypad layout: 7-8-9 on the top row, then 4-5-6, then 1-2-3, with 0 alone on the
    ''' last row.
    ''' </summary>
    Private Function keytopic(ByVal e As System.Windows.Forms.KeyEventArgs) As PictureBox
        Select Case e.KeyCode
            Case Keys.D0
                Return picNum4A
            Case Keys.D1
                Return picNum3A
            Case Keys.D2
                Return picNum3B
            Case Keys.D3
                Return picNum3C
            Case Keys.D4
                Return picNum2A
            Case Keys.D5
                Return picNum2B
            Case Keys.D6
                Return picNum2C
            Case Keys.D7
                Return picNum1A
            Case Keys.D8
                Return picNum1B
            ' Only D9 reaches this case, because the caller passes only the keys D0 to D9.
            Case Else
                Return picNum1C
        End Select
    End Function

    ''' <summary>
    ''' Reads fixed two-digit fields from currenttime. The date starts at column 0 for a date-only
    ''' value and at column 6 when a time is shown, with day and month order set by
    ''' config.datetime.format.
    ''' </summary>
    Private Sub updateandclose()
        Dim iday, imonth, iyear As Integer
        Dim ihour, iminute As Integer
        Dim newdatetime As DateTime

        ihour = 0
        iminute = 0

        If datetimein.dateonly Then
            If config.datetime.format = 0 Then
                iday = Convert.ToByte(currenttime.Substring(0, 2))
                imonth = Convert.ToByte(currenttime.Substring(3, 2))
            Else
                iday = Convert.ToByte(currenttime.Substring(3, 2))
                imonth = Convert.ToByte(currenttime.Substring(0, 2))
            End If
            ' Two-digit years always map into 2000 to 2099.
            iyear = 2000 + Convert.ToByte(currenttime.Substring(6, 2))
        Else
            If config.datetime.format = 0 Then
                iday = Convert.ToByte(currenttime.Substring(6, 2))
                imonth = Convert.ToByte(currenttime.Substring(9, 2))
            Else
                iday = Convert.ToByte(currenttime.Substring(9, 2))
                imonth = Convert.ToByte(currenttime.Substring(6, 2))
            End If
            iyear = 2000 + Convert.ToByte(currenttime.Substring(12, 2))

            ihour = Convert.ToByte(currenttime.Substring(0, 2))
            iminute = Convert.ToByte(currenttime.Substring(3, 2))
        End If

        ' The DateTime constructor rejects impossible values such as month 13, 31 April or hour
        ' 24, so a bad entry ends in the catch block.
        Try
            newdatetime = New DateTime(iyear, imonth, iday, ihour, iminute, 0)

            datetimein.value = newdatetime
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            ' DialogResult stays unset after the error popup, so the form stays open with the
            ' user's digits intact for correction.
            msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(568, 1), lang.keyrefsmuli(New Integer() {1, 0, 0, 0}), 7, False, False, False, False, False, True)
        End Try
    End Sub

    Private Sub updateQuit(ByVal buttonstate As Integer)
        Dim tempbmp As New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(tempbmp, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, tempbmp)
    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer)
        Dim tempbmp As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(tempbmp, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, tempbmp)
    End Sub

    ''' <summary>
    ''' Draws into the bitmap created on load and reuses it on each state change, as updateBackspace
    ''' and the arrow buttons also do.
    ''' </summary>
    Private Sub updateSelect(ByVal buttonstate As Integer)
        drawbuttonwithimageright(bmselect, lang.keyrefs(16), 25, buttonstate, True)
        picSelect.Image = bmselect
    End Sub

    Private Sub updateBackspace(ByVal buttonstate As Integer)
        drawbuttonwithimageright(bmbackspace, lang.keyrefs(9), 27, buttonstate, True)
        picBackspace.Image = bmbackspace
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2)
    End Sub

    ''' <summary>
    ''' Also marks the action as quit and adds the home-press flag to menus.quittomeasurementdisplay
    ''' before cancelling. The idle timer calls this with Nothing arguments, which the handler never
    ''' reads.
    ''' </summary>
    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        numin.action = classnumin.actionresults.quit
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Hands the idle timer to menus.actionIdleExit first, then leaves through the same path as a
    ''' Home press.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        picHome_MouseUp(Nothing, Nothing)
    End Sub


    Private Sub frmNumericEntry_Load(ByVal sender As Object, ByVal e As EventArgs)
        Me.BackColor = mainbackcolour
        picSeparator0.BackColor = separatorcolor
        picSeparator1.BackColor = separatorcolor
        picSeparator2.BackColor = separatorcolor

        ' These bitmaps must exist before the update calls below draw into them.
        bmquit = New Bitmap(picQuit.Width, picQuit.Height)
        bmleft = New Bitmap(picLeft.Width, picLeft.Height)
        bmright = New Bitmap(picRight.Width, picRight.Height)
        bmbackspace = New Bitmap(picBackspace.Width, picBackspace.Height)
        bmselect = New Bitmap(picSelect.Width, picSelect.Height)
        updateQuit(1)
        updateHome(1)
        updateSelect(1)
        updateBackspace(1)
        updateLeftButton(1)
        updateRightButton(1)
        For Each picKey As PictureBox In New PictureBox() {picNum1A, picNum1B, picNum1C, picNum2A, picNum2B, picNum2C, picNum3A, picNum3B, picNum3C, picNum4A}
            updateNumButton(picKey, 1)
        Next

        ' The cursor starts on column 0, which is always a digit column.
        setupcurrenttime()
        curpos = 0
        updatetimedate()

        ' Draws the header once straight away so it does not wait a full interval before first
        ' showing.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    Private Sub picNum_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        updateNumButton(CType(sender, PictureBox), 2)
        menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' The digit overwrites the character under the cursor, which then moves right past the
    ''' separators.
    ''' </summary>
    Private Sub picNum_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim picKey As PictureBox = CType(sender, PictureBox)
        updateNumButton(picKey, 1)
        ' The Tag digit replaces the single character at curpos. For example, with "14:05 ..." and
        ' curpos 1, pressing 2 gives "12:05 ..." and moves the cursor to 3.
        currenttime = currenttime.Substring(0, curpos) & CStr(picKey.Tag) & currenttime.Substring(curpos + 1)
        movecursorright()
        updatetimedate()
        menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Makes a new bitmap on every state change and draws the Tag number on it as the button label.
    ''' </summary>
    Private Sub updateNumButton(ByVal picKey As PictureBox, ByVal buttonstate As Integer)
        Dim key As Integer = CInt(picKey.Tag)
        bmnumbuttons(key) = New Bitmap(picKey.Width, picKey.Height)
        drawbutton(bmnumbuttons(key), bmbuttonsblank(buttoncolouropt, buttonstate), key.ToString, sbenabledtext, ftnum)
        picKey.Image = bmnumbuttons(key)
    End Sub

    ''' <summary>
    ''' Draws an arrow icon with no text; the right arrow button uses the same pattern.
    ''' </summary>
    Private Sub updateLeftButton(ByVal buttonstate As Integer)
        drawiconbutton(bmleft, buttonstate, "", MENUICONS_LEFT, True, buttoncolouropt)
        picLeft.Image = bmleft
    End Sub

    Private Sub updateRightButton(ByVal buttonstate As Integer)
        drawiconbutton(bmright, buttonstate, "", MENUICONS_RIGHT, True, buttoncolouropt)
        picRight.Image = bmright
    End Sub
End Class
