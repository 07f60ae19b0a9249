' Lets the user edit the six constants A to F of either a scale or a tc object, plus the offset
' when a scale is being edited, through the shared menus list. The caller sets mode and the
' matching alteredscale or alteredtc before the form loads, and the edits are written straight
' into that object. Keys, clicks and the idle timer all end in MenuActions. MenuActions either
' opens the numin entry dialog for the current item or, on Quit or Home, sets DialogResult. After
' a value changes, the list is rebuilt from the object, so the rows always show what is stored.
Imports ADP600.globals
Imports ADP600.classmenu
Imports ADP600.classnumin
Imports ADP600.colourandconnect

''' <summary>
''' Menu rows 0 to 5 map to consts(0) to consts(5), and row 6 to the scale offset.
''' </summary>
Public Class frmMenuSetupReadingScaleAlterConstants
    ''' <summary>
    ''' Selects which object the menu edits; only scale mode has the seventh (offset) row.
    ''' </summary>
    Public Enum enumAlterConstants
        scale = 0
        tc = 1
    End Enum

    ''' <summary>
    ''' Holds the sender of the last KeyDown until KeyUp clears it, so held-key repeats are handled
    ''' once.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Must be set before Load when mode is scale; SetupMenuItems reads its name, constants and
    ''' offset.
    ''' </summary>
    Public alteredscale As classscales.classscale
    Public alteredtc As classtcs.classtc
    Public mode As enumAlterConstants
    ''' <summary>
    ''' Set when MouseDown has already run MenuActions, so the Click that follows the same press
    ''' does nothing.
    ''' </summary>
    Dim noclickevent As Boolean
    '''''''''''''''''''''''''''''''
    'Menu actions
    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer
    Dim picMenuItems As New List(Of PictureBox)
    Dim backupmenus As New classmenu

    ''' <summary>
    ''' One bitmap reused by every header redraw rather than allocating one per tick.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

    Private Sub frmMenuSetupReadingScaleAlterConstants_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'Release the windows timers
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuSetupReadingScaleAlterConstants_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lastkeydownobject = Nothing
        ' SetupMenuItems runs first because SetupForm hides rows by menus.count, which is 6 in tc
        ' mode and 7 in scale mode.
        SetupMenuItems(True)
        SetupForm()
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'Ignore key repeat rates
        If sender Is lastkeydownobject Then Exit Sub
        lastkeydownobject = sender

        ' Stops the idle countdown while a key is down; the restart below only happens if the key
        ' did not quit.
        timerIdleExit.Enabled = False
        showcursor = True

        'Get the key that has been pressed
        Select Case (e.KeyCode)
            Case Keys.Escape
                If e.Shift Then
                    ' Shift+Escape is Home and plain Escape is Quit; this only draws the pressed
                    ' button, and the action itself happens in KeyUp through the Click handler.
                    picMenuItems_MouseDown(picHome, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9 'Selected key
                ' Digit keys only move the cursor here. For example, D3 gives 3 <= count, so
                ' curpos = 2 (row C). KeyUp then opens the row.
                If e.KeyCode - Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select
        If menus.action <> menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim pressed As Boolean
        Dim shifted As Boolean
        Dim temp As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        ' Clearing this lets the next KeyDown from the same sender through.
        lastkeydownobject = Nothing
        'Get the key that has been pressed
        pressed = True
        shifted = False
        menus.kickIdleExit(timerIdleExit)

        Select Case (e.KeyCode)
            'Pass these through to the base
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If
            Case Keys.Enter 'Selected key
                ' Flag bit 4 on an item blocks Enter, Left, Right and digit selection.
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                ' Left and Right only act on items with flag bit 2 set and bit 4 clear.
                If (menus.item(menus.curpos).flags And 2) <> 0 And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) <> 0 And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Down 'Move down the menu
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case Keys.Up 'Move up the menu
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9 'Selected key
                ' MenuActions sees the selected action and the cursor that the matching KeyDown
                ' set.
                If ((e.KeyCode - Keys.D0) <= menus.count) And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then
                    MenuActions()
                End If
        End Select
    End Sub
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        ' An idle timeout behaves like a Home press; noclickevent is cleared so the Click call is
        ' not swallowed.
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub

    Private Sub MenuActions()
        'Temporarily stop the timers
        timerUpdateHeader.Enabled = False
        ' Timers are stopped so neither fires while the modal entry dialogs are open; both are
        ' restarted at the end unless the form is quitting.
        timerIdleExit.Enabled = False

        lastkeydownobject = Nothing

        'Back everything up
        menus.backupto(backupmenus)

        If menus.action = menuaction.selected Then
            ' Rows 0 to 5 edit a constant and row 6, which exists only in scale mode, edits the
            ' offset.
            If menus.curpos < 6 Then
                'Select from the list of modes
                With numin
                    .title = menus.title
                    ' Constants are entered in exponent form, matching the E06 text shown on the
                    ' rows.
                    .dform = classnumin.displayformatEnum.showexp6
                    .allowdecimal = True
                    .allowexponent = True
                    .allowpolarity = True
                    If mode = enumAlterConstants.scale Then
                        .value = alteredscale.consts(menus.curpos)
                    Else
                        .value = alteredtc.consts(menus.curpos)
                    End If
                    ' Appends the row letter to the caption, e.g. curpos 2 gives "C:".
                    .caption = lang.names(77) & Chr(Asc("A") + menus.curpos) & ":"
                    .showdialog()
                    If (.action = classnumin.actionresults.entered) Then
                        ' An infinite entry is discarded, so the constant keeps its old value.
                        If Not System.Single.IsInfinity(.value) Then
                            If mode = enumAlterConstants.scale Then
                                alteredscale.consts(menus.curpos) = numin.value
                            Else
                                alteredtc.consts(menus.curpos) = numin.value
                            End If
                        End If
                    End If
                End With
            Else
                ' The entry dialog reopens for as long as the user enters an infinite value;
                ' quitting or a finite value ends the loop.
                Do
                    'Select from the list of modes
                    With numin
                        .title = menus.title
                        .dform = classnumin.displayformatEnum.displaydecimal
                        .allowdecimal = True
                        .allowexponent = True
                        .allowpolarity = True
                        .value = alteredscale.offset
                        .caption = lang.names(78)
                        .showdialog()
                    End With
                Loop While (numin.action = classnumin.actionresults.entered) And System.Single.IsInfinity(numin.value)
                'Cancel or 0, quit
                If Not ((numin.action = classnumin.actionresults.quit) Or (numin.value = 0)) Then
                    If msgpopup.showdialog(lang.dialogs(9),
                                            lang.dialogs(134) & vbCrLf & lang.names(128) & "=" & numin.value.ToString,
                                            lang.keyrefsmuli(18, 19),
                                            5, False, False, False, False, False, True) = 2 Then
                        numin.value = 0
                    End If
                End If
                ' Stores the offset whatever the dialog result, as long as it is finite; after the
                ' confirmation step it can be 0.
                If Not System.Single.IsInfinity(numin.value) Then alteredscale.offset = numin.value
            End If
            menus.action = menuaction.none
        End If

        ' Quit, or any flag in quittomeasurementdisplay such as the Home press, ends the form with
        ' DialogResult OK.
        If menus.action = menuaction.quit Or menus.quittomeasurementdisplay Then
            menus.action = menuaction.quit
            Me.DialogResult = DialogResult.OK
        End If
        If (Not menus.action = menuaction.quit) Then
            'Reset mesaction for keys that persist and restore everything
            menus.action = menuaction.none
            ' Puts back the menu state saved on entry; SetupMenuItems then rebuilds the rows so
            ' they show the updated constants.
            menus.restorefrom(backupmenus)
            'Redraw the menu and the header

            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            ' Draws the header at once instead of waiting up to a second for the timer.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True

            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' The init argument is not read here; every call rebuilds the list the same way.
    ''' </summary>
    Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        Dim i As Integer

        'Clear the current titles
        menus.clear()

        'Set the title to the current reading method type
        If mode = enumAlterConstants.scale Then
            menus.title = lang.names(103) & ": " & alteredscale.name
        Else
            menus.title = lang.names(103) & ": " & alteredtc.name
        End If

        For i = 0 To 5
            menus.item(i).setup(Chr(Asc("A") + i), 1, "", 0)
        Next
        ' After For i = 0 To 5 ends, i is 6, so the count is six constant rows before the optional
        ' offset row.
        menus.count = i
        If (mode = enumAlterConstants.scale) Then
            ' The offset row's label is the offset prompt text after trimendofstring, and its
            ' value is filled by UpdateMenuValues.
            menus.item(6).setup(trimendofstring(lang.names(78), 1), 1, "", 0)
            menus.count += 1
        End If
        UpdateMenuValues()

    End Sub
    Sub UpdateMenuValues()
        Dim i As Integer
        For i = 0 To 5
            If mode = enumAlterConstants.scale Then
                ' E06 gives six decimals with a signed three-digit exponent, e.g. 1234.5 shows as
                ' 1.234500E+003.
                menus.item(i).value = alteredscale.consts(i).ToString("E06")
            Else
                menus.item(i).value = alteredtc.consts(i).ToString("E06")
            End If
        Next
        If mode = enumAlterConstants.scale Then
            ' The offset uses the default number format, unlike the constants.
            menus.item(6).value = alteredscale.offset.ToString
        End If
    End Sub

    Sub SetupForm()
        Dim i As Integer

        ' The layout targets a 480 by 800 form: the separator sits at y 696 and the two buttons at
        ' y 708 along the bottom.
        picSeparator.Location = New System.Drawing.Point(0, 800 - 104)
        picSeparator.Size = New System.Drawing.Size(480, 4)

        '''''''''''''''''''''''''''''''''''
        'Setup the quit button
        picQuit.Location = New System.Drawing.Point(16, 800 - 92)
        picQuit.Size = New System.Drawing.Size(216, 76)
        ' The Tag values -1 and -2 match the ids the handlers treat as Quit and Home; rows carry
        ' their index 0 to 6.
        picQuit.Tag = -1

        'Setup the home button
        picHome.Location = New System.Drawing.Point(248, 800 - 92)
        picHome.Size = New System.Drawing.Size(216, 76)
        picHome.Tag = -2

        picHeader.Location = New System.Drawing.Point(0, 0)
        picHeader.Size = New System.Drawing.Size(480, 78)

        '''''''''''''''''''''''''''''''''''
        'First menu item
        picMenu0.Location = New System.Drawing.Point(16, 94)
        picMenu0.Size = New System.Drawing.Size(448, 76)
        picMenu0.Tag = 0
        '''''''''''''''''''''''''''''''''''
        'Second menu item
        picMenu1.Location = New System.Drawing.Point(16, 94 + (84 * 1))
        picMenu1.Size = New System.Drawing.Size(448, 76)
        picMenu1.Tag = 1
        '''''''''''''''''''''''''''''''''''
        'Third menu item
        picMenu2.Location = New System.Drawing.Point(16, 94 + (84 * 2))
        picMenu2.Size = New System.Drawing.Size(448, 76)
        picMenu2.Tag = 2
        '''''''''''''''''''''''''''''''''''
        'Fourth menu item
        picMenu3.Location = New System.Drawing.Point(16, 94 + (84 * 3))
        picMenu3.Size = New System.Drawing.Size(448, 76)
        picMenu3.Tag = 3
        '''''''''''''''''''''''''''''''''''
        'Fifth menu item
        picMenu4.Location = New System.Drawing.Point(16, 94 + (84 * 4))
        picMenu4.Size = New System.Drawing.Size(448, 76)
        picMenu4.Tag = 4
        '''''''''''''''''''''''''''''''''''
        'Sixth menu item
        picMenu5.Location = New System.Drawing.Point(16, 94 + (84 * 5))
        picMenu5.Size = New System.Drawing.Size(448, 76)
        picMenu5.Tag = 5
        '''''''''''''''''''''''''''''''''''
        'Seventh menu item
        picMenu6.Location = New System.Drawing.Point(16, 94 + (84 * 6))
        picMenu6.Size = New System.Drawing.Size(448, 76)
        picMenu6.Tag = 6

        '''''''''''''''''''''''''''''''''''
        'Draw it
        'Add the menu header, the menu items, the separator and the two buttons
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

        'Background and separator colours
        Me.BackColor = MAINBACKCOLOUR
        picSeparator.BackColor = SEPARATORCOLOR
        '''''''''''''''''''''''''''''''''
        'Clear the list of picMenuItems
        picMenuItems.Clear()
        ' The list order must match the row index, because curpos and the Tag values index into
        ' it.
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        For i = 0 To picMenuItems.Count - 1
            ' Rows past menus.count are hidden, e.g. row 6 in tc mode.
            picMenuItems(i).Visible = (i < menus.count)
        Next
        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        ' The header is drawn once now, then refreshed every 1000 ms by the timer.
        timerUpdateHeader_Tick(New Object(), New System.EventArgs())
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub


    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        ' Button state 2 is drawn on MouseDown and state 1 on MouseUp.
        Dim iconstring As Bitmap = New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(iconstring, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, iconstring)
    End Sub
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim iconstring As Bitmap = New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(iconstring, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, iconstring)
    End Sub

    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picHome.MouseDown, picQuit.MouseDown
        ' The id 99 is excluded from the row actions in every mouse handler.
        Dim button As Integer = menus.buttonid(sender)
        menus.kickIdleExit(timerIdleExit)
        noclickevent = False

        If button >= 0 And button <> 99 Then
            ' A press on a row's value area opens its editor immediately, and noclickevent keeps
            ' the Click from this same press from running MenuActions again.
            If menus.valuetouched(e.X, e.Y, sender, button) Then
                MenuActions()
                noclickevent = True
            End If
            'Update the menu button
            menus.picMenuUpDown(sender, 2)
        ElseIf button = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf button = -2 Then
            updateHomeButton(2, picHome)
        End If
    End Sub
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picHome.MouseUp, picQuit.MouseUp
        Dim button As Integer = menus.buttonid(sender)
        ' Stops the idle countdown; only the row branch restarts it here, while Quit and Home go
        ' on to their Click.
        timerIdleExit.Enabled = False
        If button >= 0 And button <> 99 Then
            'Update the menu button
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(timerIdleExit)
        ElseIf button = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf button = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        If noclickevent = False Then
            Dim button As Integer = menus.buttonid(sender)
            If button = -1 Then 'Quit
                menus.action = menuaction.quit
            ElseIf button = -2 Then 'Home
                menus.action = menuaction.quit
                ' Home is Quit plus the homepress flag, which MenuActions checks through
                ' quittomeasurementdisplay.
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf button <> 99 Then
                menus.curpos = button

                menus.action = menuaction.selected
            Else
                ' For id 99 the cursor returns to the first row and MenuActions is not called.
                menus.curpos = 0
                menus.action = menuaction.none
            End If

            If button <> 99 Then
                MenuActions()
            End If
        End If
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        'Update the header
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub
End Class
