' Service-calibration menu form that offers three entries: the filter list, the probe dialog and
' the temperature controller PID settings. Clicks, taps and key presses all set an action and
' cursor position on the shared menus object and then go through MenuActions, which runs the
' chosen sub-dialog and redraws. MenuActions backs up menus before any sub-dialog can change it
' and restores it afterwards. Any later redraw also resets the cursor to the first entry. A
' one-second timer redraws the header and is paused while a sub-dialog is open.
Imports ADP600.globals

Public Class frmMenuServiceCalibration

    ''' <summary>
    ''' Holds the sender of the last KeyDown until KeyUp clears it, so auto-repeated KeyDown events
    ''' for a held key are ignored.
    ''' </summary>
    Dim lastkeydownobject = Nothing
    ''' <summary>
    ''' Set by MouseDown when the press already ran MenuActions, so the Click that follows the same
    ''' press does not run it a second time.
    ''' </summary>
    Dim noclickevent As Boolean
    Private WithEvents timerUpdateHeader As New Timer
    Private picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Snapshot of the shared menus state, taken before a sub-dialog runs and restored afterwards.
    ''' </summary>
    Dim backupmenus As New classmenu
    ''' <summary>
    ''' Reused on every header redraw; its 480x78 size matches picHeader.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Central dispatcher: reads menus.action and menus.curpos, runs the matching sub-dialog, then
    ''' either closes the form or rebuilds and redraws the menu.
    ''' </summary>
    Private Sub MenuActions()
        timerUpdateHeader.Enabled = False
        lastkeydownobject = Nothing
        ' Sub-dialogs can reuse the same menus object, so its state is saved before any of them
        ' runs.
        menus.backupto(backupmenus)
        If menus.action = classmenu.menuaction.selected Then

            Select Case menus.curpos
                Case 0
                    listfilters()
                Case 1
                    frmMenuServiceCalibrationProbe.disablesettings = False
                    frmMenuServiceCalibrationProbe.ShowDialog()
                Case 2

                    tecsettings()
            End Select
            menus.action = classmenu.menuaction.none
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            Dim tmpname As String
            tmpname = menus.item(menus.curpos).name
            If tmpname = lang.names(50) Then
            End If
            menus.action = classmenu.menuaction.none
        End If
        ' Home sets quittomeasurementdisplay to a non-zero value, so it turns any action into quit
        ' and closes this dialog with OK.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
        ' Every non-quit path redraws, including when nothing was selected. SetupMenuItems puts
        ' curpos back to 0, so the highlight returns to the first entry.
        If menus.action <> classmenu.menuaction.quit Then
            ' something happend with the menus - redraw
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            SetupMenuItems(False)
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            ' Calling the tick handler directly repaints the header at once instead of waiting up
            ' to 1000 ms for the re-enabled timer.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
        End If

    End Sub


    ''' <summary>
    ''' Loops on a summary popup of the four pidconfig values and the two multipliers. Answer 1
    ''' edits them, answer 2 resets them to defaults, and the loop ends when the popup returns 0 or
    ''' 32.
    ''' </summary>
    Private Sub tecsettings()
        Dim msg As String
        Dim txt As String
        Dim answer As Integer
        Dim i As Integer
        ' Sized from digitec.pidconfig so the snapshot below covers every element, not just the
        ' four that are shown.
        Dim originconfig(UBound(digitec.pidconfig)) As Single
        Dim originheatmulti, origincoolmulti As Single
        Dim change As Boolean
        Dim modified As Boolean

        txt = "Temperature Controller"

        Do

            change = False

            msg = "Current settings are..." & vbCrLf & _
                  "    Proportional: " & digitec.pidconfig(0).ToString & vbCrLf & _
                  "    Integral: " & digitec.pidconfig(1).ToString & vbCrLf & _
                  "    Devivative: " & digitec.pidconfig(2).ToString & vbCrLf & _
                  "    Deadband: " & digitec.pidconfig(3).ToString & vbCrLf & _
                  "    Heatmulti: " & digitec.heatmultiplier.ToString & vbCrLf & _
                  "    Coolmulti: " & digitec.coolmultiplier.ToString & vbCrLf
            ' The code treats the popup's result as the 1-based index of the listed buttons: 1 is
            ' Change and 2 is Default.
            answer = msgpopup.showdialog("Temperature Controller", msg, "Change,Default", 2, False, False, False, False, False, True)
            If answer = 1 Then

                ' copy settings
                originheatmulti = digitec.heatmultiplier
                origincoolmulti = digitec.coolmultiplier
                ' Snapshot taken before editing so the code can tell afterwards whether anything
                ' actually changed.
                For i = 0 To UBound(digitec.pidconfig)
                    originconfig(i) = digitec.pidconfig(i)
                Next

                ' The prompts are chained: each one is shown only if the previous one was entered.
                ' Cancelling partway keeps the values already accepted and leaves the rest
                ' untouched. For example, if Proportional goes from 1 to 1.2 and Integral is
                ' cancelled, only pidconfig(0) differs.
                numin.showdialog(txt, "Proportional:", digitec.pidconfig(0), &H80, "", True, True, True)
                If numin.action = classnumin.actionresults.entered Then
                    digitec.pidconfig(0) = CSng(numin.value)
                    numin.showdialog(txt, "Integral:", digitec.pidconfig(1), &H80, "", True, True, True)
                    If numin.action = classnumin.actionresults.entered Then
                        digitec.pidconfig(1) = CSng(numin.value)
                        numin.showdialog(txt, "Derivative:", digitec.pidconfig(2), &H80, "", True, True, True)
                        If numin.action = classnumin.actionresults.entered Then
                            digitec.pidconfig(2) = CSng(numin.value)
                            numin.showdialog(txt, "Deadband:", digitec.pidconfig(3), &H80, "", True, True, True)
                            If numin.action = classnumin.actionresults.entered Then
                                digitec.pidconfig(3) = CSng(numin.value)
                                numin.showdialog(txt, "Heatmulti:", digitec.heatmultiplier, &H80, "", True, True, True)
                                If numin.action = classnumin.actionresults.entered Then
                                    digitec.heatmultiplier = CSng(numin.value)
                                    numin.showdialog(txt, "Coolmulti:", digitec.coolmultiplier, &H80, "", True, True, True)
                                    If numin.action = classnumin.actionresults.entered Then
                                        digitec.coolmultiplier = CSng(numin.value)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' if changed, update settings 
                modified = False
                ' Any single difference from the snapshot counts as a change. Re-entering the same
                ' numbers sends nothing to the controller.
                For i = 0 To UBound(digitec.pidconfig)
                    If digitec.pidconfig(i) <> originconfig(i) Then modified = True
                Next
                If digitec.heatmultiplier <> originheatmulti Or digitec.coolmultiplier <> origincoolmulti Then modified = True
                If modified Then
                    ' Raising setoffsets asks digiTECCollect to write the new values. This thread
                    ' then polls every 100 ms until the flag is cleared, and there is no timeout.
                    digiTECCollect.setoffsets = True
                    Do While digiTECCollect.setoffsets
                        Threading.Thread.Sleep(100)
                    Loop
                    change = True
                End If

            ElseIf answer = 2 Then
                ' Asks for confirmation first. The defaults are written, and the same setoffsets
                ' handshake used above is performed, only when the first button (Yes) is chosen.
                If msgpopup.showdialog("Temperature Controller", "Are you sure you want to reset the Temperature Controller settings to the default values?", "Yes,No", 6, False, False, False, False, False, True) = 1 Then
                    ' defaults
                    digitec.pidconfig(0) = 1
                    digitec.pidconfig(1) = 0.06
                    digitec.pidconfig(2) = 0.15
                    digitec.pidconfig(3) = 0.1
                    digitec.heatmultiplier = 1
                    digitec.coolmultiplier = 1
                    ' write over digitec
                    change = True
                    digiTECCollect.setoffsets = True
                    Do While digiTECCollect.setoffsets
                        Threading.Thread.Sleep(100)
                    Loop
                End If
            End If

            ' The confirmation popup appears only after a write has finished, then the summary
            ' loop repeats with the new values.
            If change Then
                msgpopup.showdialog("Temperature Controller", "Temperature Controller settings updated.", "OK", 2, False, False, False, False, False, True)
                change = False
            End If

        Loop Until answer = 0 Or answer = 32

    End Sub

    ''' <summary>
    ''' Defines the three fixed entries, with their indices matching the Select Case in MenuActions.
    ''' The init argument is not used.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        With menus
            .title = "Service Calibration"

            menus.item(0).setup("Filters", 0, "", 0)
            menus.item(1).setup("Probe", 0, "", 0)
            menus.item(2).setup("Temperature Controller", 0, "", 0)

            ' With count 3, SetupForm shows only picMenu0 to picMenu2 and hides the other four
            ' boxes.
            menus.count = 3

            .action = classmenu.menuaction.none
            .toppos = 0
            ' Resetting toppos and curpos here is why every redraw from MenuActions puts the
            ' highlight back on the first entry.
            .curpos = 0
        End With
        Call UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()

    End Sub

    ''' <summary>
    ''' Stops the timer so no header redraw fires once the form is closing.
    ''' </summary>
    Private Sub frmMenuServiceCalibration_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
    End Sub

    ''' <summary>
    ''' SetupMenuItems must run before SetupForm, because SetupForm uses menus.count to decide which
    ''' boxes are visible.
    ''' </summary>
    Private Sub frmMenuServiceCalibration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lastkeydownobject = Nothing
        SetupMenuItems(True)
        SetupForm()
    End Sub

    ''' <summary>
    ''' Lays out fixed positions on a 480-pixel-wide surface, adds the controls, and draws the first
    ''' frame before starting the header timer.
    ''' </summary>
    Sub SetupForm()
        Dim i As Integer
        With picSeparator
            .Location = New Point(0, 696)
            .Size = New Size(480, 4)
        End With

        With picQuit
            .Location = New Point(16, 708)
            .Size = New Size(216, 76)
        End With
        ' Tags -1 and -2 are the values the mouse handlers test for Quit and Home. Menu boxes
        ' carry their 0-based entry index.
        picQuit.Tag = -1

        With picHome
            .Location = New Point(248, 708)
            .Size = New Size(216, 76)
        End With
        picHome.Tag = -2

        ' Header
        With picHeader
            .Location = New Point(0, 0)
            .Size = New Size(480, 78)
        End With

        ' Menu
        With picMenu0
            ' Menu rows are 76 pixels high on an 84-pixel pitch: 94, 178, 262 and so on, down to
            ' 598 for the seventh row.
            .Location = New Point(16, 94)
            .Size = New Size(448, 76)
        End With
        picMenu0.Tag = 0

        With picMenu1
            .Location = New Point(16, 178)
            .Size = New Size(448, 76)
        End With
        picMenu1.Tag = 1

        With picMenu2
            .Location = New Point(16, 262)
            .Size = New Size(448, 76)
        End With
        picMenu2.Tag = 2

        With picMenu3
            .Location = New Point(16, 346)
            .Size = New Size(448, 76)
        End With
        picMenu3.Tag = 3

        With picMenu4
            .Location = New Point(16, 430)
            .Size = New Size(448, 76)
        End With
        picMenu4.Tag = 4

        With picMenu5
            .Location = New Point(16, 514)
            .Size = New Size(448, 76)
        End With
        picMenu5.Tag = 5

        With picMenu6
            .Location = New Point(16, 598)
            .Size = New Size(448, 76)
        End With
        picMenu6.Tag = 6


        ' Add the controls:
        Me.Controls.Add(picHeader)
        Me.Controls.Add(picMenu0)
        Me.Controls.Add(picMenu1)
        Me.Controls.Add(picMenu2)
        Me.Controls.Add(picMenu3)
        Me.Controls.Add(picMenu4)
        Me.Controls.Add(picMenu5)
        Me.Controls.Add(picMenu6)
        Me.Controls.Add(picSeparator)
        Me.Controls.Add(picQuit)
        Me.Controls.Add(picHome)

        ' Set the back colours:
        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        ' The list order sets the row index that drawbuttons pairs with each menu entry, so it has
        ' to match the Tag values.
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        For i = 0 To picMenuItems.Count - 1
            picMenuItems(i).Visible = (i < menus.count)
        Next
        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        ' One immediate tick draws the header before the first 1000 ms interval has passed.
        timerUpdateHeader_Tick(New Object, New System.EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim picbitmap As New Bitmap(picQuit.Width, picQuit.Height)

        Call drawiconbutton(picbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, picbitmap)

    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim picbitmap As New Bitmap(picHome.Width, picHome.Height)

        Call drawiconbutton(picbitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, picbitmap)

    End Sub

    ''' <summary>
    ''' Shared press handler for every box and both buttons: it draws the pressed state (2) and may
    ''' run the action at once if menus.valuetouched reports a hit.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu5.MouseDown, picMenu4.MouseDown, _
                                                                                    picMenu3.MouseDown, picMenu2.MouseDown, picMenu1.MouseDown, _
                                                                                    picMenu0.MouseDown, picHome.MouseDown, picQuit.MouseDown, picMenu6.MouseDown
        Dim curindex As Integer

        curindex = menus.buttonid(sender)
        noclickevent = False
        ' Result 99 is excluded from the menu-row branch here and in the Click and MouseUp
        ' handlers.
        If curindex >= 0 And curindex <> 99 Then
            If menus.valuetouched(e.X, e.Y, sender, curindex) Then
                MenuActions()
                noclickevent = True
            End If
            ' Draws the row as pressed; the MouseUp handler redraws it with state 1.
            menus.picMenuUpDown(sender, 2)
        ElseIf curindex = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf curindex = -2 Then
            updateHomeButton(2, picHome)
        End If

    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu5.MouseUp, picMenu4.MouseUp, _
                                                                                    picMenu3.MouseUp, picMenu2.MouseUp, picMenu1.MouseUp, _
                                                                                    picMenu0.MouseUp, picHome.MouseUp, picQuit.MouseUp, picMenu6.MouseUp
        Dim curindex As Integer

        curindex = menus.buttonid(sender)

        If curindex >= 0 And curindex <> 99 Then
            menus.picMenuUpDown(sender, 1)
        ElseIf curindex = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf curindex = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

    ''' <summary>
    ''' Converts a click into a menus action: -1 quits, -2 quits to the measurement display, and
    ''' other indices select that entry.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu5.Click, picMenu4.Click, _
                                                                                    picMenu3.Click, picMenu2.Click, picMenu1.Click, _
                                                                                    picMenu0.Click, picHome.Click, picQuit.Click, picMenu6.Click
        Dim curindex As Integer

        ' Skips a click whose press already ran MenuActions in MouseDown.
        If noclickevent Then Exit Sub
        curindex = menus.buttonid(sender)
        If curindex = -1 Then
            menus.action = classmenu.menuaction.quit
        ElseIf curindex = -2 Then
            menus.action = classmenu.menuaction.quit
            ' This flag is what MenuActions tests to close the form with OK, instead of just
            ' leaving this menu level.
            menus.quittomeasurementdisplay = &HFF
        ElseIf curindex <> 99 Then
            menus.curpos = curindex
            menus.action = classmenu.menuaction.selected
        Else
            ' For result 99, the cursor is reset but MenuActions is not called, as the check below
            ' shows.
            menus.curpos = 0
            menus.action = classmenu.menuaction.none
        End If

        If curindex <> 99 Then
            MenuActions()
        End If


    End Sub


    ''' <summary>
    ''' Redraws the title into the shared bitmap and reassigns it to the header box. It runs from
    ''' the timer and is also called directly after layout and after each action.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick

        ' Update the header:
        Call drawHeader(headerbitmap, menus.title, False, False)

        picHeader.Image = headerbitmap
    End Sub


    ''' <summary>
    ''' Key presses only prepare the state here; the actions run in menu_KeyUp, mirroring the
    ''' MouseDown and Click split.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If sender Is Me.lastkeydownobject Then
            Exit Sub
        End If
        lastkeydownobject = sender
        showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                If (e.Shift) Then
                    picMenuItems_MouseDown(picHome, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If
            ' Digit keys select entries by position. Pressing 3 gives 3 <= 3, so curpos becomes 2
            ' (Temperature Controller). Pressing 4 is ignored because only three entries exist.
            Case Keys.D1 To Keys.D9
                If e.KeyCode - Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Completes the key action begun in KeyDown and clears lastkeydownobject so the next press is
    ''' accepted.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim em As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        lastkeydownobject = Nothing
        Select Case e.KeyCode
            Case Keys.Escape
                If (e.Shift) Then
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If
            Case Keys.Enter
                ' Flag bit 4 on the current entry blocks Enter. The same bit is tested for the
                ' arrow and digit keys below.
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                ' Left and Right act only on entries whose flag bit 2 is set. All three entries
                ' are set up with flags 0, so none qualify.
                If (menus.item(menus.curpos).flags And 2) <> 0 And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) <> 0 And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            ' Runs the selection prepared in KeyDown. The count check repeats the KeyDown test, so
            ' an out-of-range digit does nothing here either.
            Case Keys.D0 To Keys.D9
                If e.KeyCode - Keys.D0 <= menus.count And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    MenuActions()
                End If
        End Select


    End Sub


    ''' <summary>
    ''' Shows one list row per stored filter, opens the filter dialog for the chosen row, saves all
    ''' filters afterwards, and repeats until the list returns quit.
    ''' </summary>
    Private Sub listfilters()

        Dim pos, topitem As Integer

        pos = 0
        topitem = 0
        Do
            alist.curpos = pos
            alist.topitem = topitem
            alist.title = "Filter List"
            alist.showprevcurpos = False
            alist.items.Clear()
            ' The list is rebuilt on every pass so that edits and deletions appear. pos and
            ' topitem bring back the previous scroll position and cursor.
            For i As Integer = 0 To digipol.filters.items.Count - 1
                alist.items.Add(New classalist.classitem(digipol.filters.items(i).wavelength.ToString & " nm", 0, 0))
            Next
            alist.showdialog("", "", False, False)
            pos = alist.curpos
            topitem = alist.topitem
            If alist.action = classalist.actionresult.selected Then
                ' display Filter item
                filtertoedit = digipol.filters.items(alist.curpos)
                frmMenuServiceCalibrationFilter.deletefilter = False
                frmMenuServiceCalibrationFilter.ShowDialog()
                ' The list's action is read again after the filter form closes. A plain quit there
                ' only leaves the filter form, so the list stays open.
                If alist.action = classalist.actionresult.quit Then alist.action = classalist.actionresult.none
                ' A held quit, or a Home request, ends the list loop as well, so control returns
                ' through MenuActions and can close this form.
                If ((alist.action = classalist.actionresult.quitheld) Or (menus.quittomeasurementdisplay)) Then alist.action = classalist.actionresult.quit
                ' Saves after every visit to the filter form, whether or not anything was edited.
                digipol.filters.saveall()
                ' After a deletion the old cursor index may be past the end of the shorter list,
                ' so the list restarts at the top.
                If frmMenuServiceCalibrationFilter.deletefilter Then
                    syslog.add(classsyslog.types.data, "Filter " & filtertoedit.wavelength.ToString & " deleted.")
                    pos = 0
                    topitem = 0
                End If
            End If
        Loop Until (alist.action = classalist.actionresult.quit)


    End Sub

End Class
