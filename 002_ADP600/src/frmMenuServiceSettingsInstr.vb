' Shows an instrument-details service menu on a 480-pixel-wide touch screen. It uses seven fixed
' picture-box rows, a scrollbar, up and down buttons, and quit and home buttons. Row, quit and
' home touches and key presses set menus.action and menus.curpos, and MenuActions acts on them: it
' backs up the menu, runs the chosen item's edit (serial number, model type or notes), then either
' closes the form or restores the menu and redraws. Taps, keys and the button-held timer share
' noclickevent and lastkeydownobject so that one physical press does not act twice. A hidden digit
' sequence, typed on the keypad or entered by holding rows, opens the model type list without the
' factory engineer login.
Partial Public Class frmMenuServiceSettingsInstr
    ''' <summary>
    ''' Digit sequence that opens the model type list when completed on the keypad or by holding
    ''' rows; menu_KeyDown checks it one prefix at a time, while the held timer checks only for a
    ''' full match.
    ''' </summary>
    Private Const HIDDENMENUPASSWORD As String = "9365"
    ''' <summary>
    ''' Rolling buffer of up to the last four digits entered toward the hidden sequence; when a
    ''' fifth digit is added, the oldest is dropped from the front.
    ''' </summary>
    Private hiddenmenuentered As String = ""
    ''' <summary>
    ''' Set when the starting digit key is pressed in menu_KeyDown; while it is set, later digit
    ''' keys feed the buffer instead of only selecting rows.
    ''' </summary>
    Private hiddenmenuswitch As Boolean = False
    ''' <summary>
    ''' Started on every row, quit or home press and stopped on release; if it ticks first (2000 ms,
    ''' set in Load), the press counts as held rather than clicked.
    ''' </summary>
    Private WithEvents timerButtonHeld As New Timer
    ''' <summary>
    ''' The box under the current press or digit key, which the held timer releases and reads an
    ''' item id from.
    ''' </summary>
    Private buttonheldobject As Object
    ''' <summary>
    ''' Set on KeyDown and cleared on KeyUp; the sender is always the form, so this acts as a flag
    ''' that ignores auto-repeat KeyDowns and drops a KeyUp that had no KeyDown on this form.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' True when a press has already been handled (value area touched, button held, or hidden digit
    ''' matched), so the following Click or digit KeyUp does nothing.
    ''' </summary>
    Private noclickevent As Boolean
    ''' <summary>
    ''' Redraws the header once a second; it is stopped while MenuActions runs and when the form
    ''' closes.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' The seven visible row boxes in slot order (index equals Tag), passed to menus.drawbuttons.
    ''' </summary>
    Private picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Snapshot of menus taken before each action and restored after it on the non-quit path.
    ''' </summary>
    Private backupmenus As New classmenu
    ''' <summary>
    ''' Header image sized to match picHeader; each header tick redraws into this same bitmap.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Central dispatcher that acts on the menus.action and menus.curpos set by the click, key and
    ''' value-touch handlers, then either closes the form or rebuilds and redraws the menu.
    ''' </summary>
    Private Sub MenuActions()
        '**all possible menu actions and variable modifications are done here.

        timerUpdateHeader.Enabled = False
        ' Cleared so that the next KeyDown is not taken as a repeat, and so a key released after
        ' the dialogs close is ignored unless a fresh KeyDown on this form comes first.
        lastkeydownobject = Nothing

        'backup menu in case the menu item action needs to undo action (java style polymorphism would be handy here)
        menus.backupto(backupmenus)

        ' Item actions run only for a selection; curpos picks the item (0 serial, 1 model, 3
        ' notes), and item 2 has no case, so selecting it just refreshes.
        If menus.action = classmenu.menuaction.selected Then
            Select Case menus.curpos
                Case 0
                    alphain.title = menus.title
                    alphain.caption = "Serial No:"
                    alphain.text = instrument.serialno
                    alphain.maxtextlen = 7
                    alphain.lcase = False
                    alphain.allowcase = True
                    ' lcase is forced False before the dialog and set back to True after it, so
                    ' serial entry opens in upper case while other users of the shared alphain get
                    ' lower case.
                    alphain.showdialog()
                    alphain.lcase = True
                    Dim invalidentry As Boolean = False
                    ' A cancelled dialog or empty text changes nothing and shows no error; only a
                    ' non-empty entered value is validated.
                    If alphain.action = classalphain.alphainaction.enter And alphain.text <> "" Then
                        ' Length is compared with a seven-character pattern string, matching
                        ' maxtextlen; for example "PY12345" is saved, while "PY1234" or "AB12345"
                        ' shows the error popup and leaves the stored serial unchanged.
                        If alphain.text.Length = "PPyynnn".Length Then
                            ' Both Substring calls are in range because the length was already
                            ' checked as seven.
                            If alphain.text.Substring(0, 2) = "PY" Or alphain.text.Substring(0, 2) = "PX" Then
                                instrument.serialno = alphain.text
                                instrument.save()
                            Else
                                invalidentry = True
                            End If
                        Else
                            invalidentry = True
                        End If
                    End If
                    If invalidentry Then
                        msgpopup.showdialog(lang.dialogs(9), "Serial number invalid, please check!", "OK", 7, False, False, False, False, False, True)
                    End If
                Case 1 'model type
                    ' The model type can only be changed from this row when a factory engineer is
                    ' logged in; the hidden sequence reaches SetModelType without this check.
                    If users.factoryengineerloggedin Then
                        SetModelType()
                    End If
                Case 3 'notes
                    editStringList("Addition Notes", instrument.modlist, 6, "", True, False, 14)
                    ' An emptied notes list is stored as "none", the marker UpdateMenuValues tests
                    ' so that the row shows none rather than set.
                    If instrument.modlist = "" Then instrument.modlist = "none"
                    instrument.modlist_save()
            End Select

            menus.action = classmenu.menuaction.none
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then

            ' No item handles left or right yet, so the action is only cleared and the menu
            ' refreshed below.
            Select Case menus.curpos
                Case 0

            End Select

            menus.action = classmenu.menuaction.none
        End If

        ' Quit and Home both end here; quittomeasurementdisplay is also honoured if anything else
        ' set it.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            menus.action = classmenu.menuaction.quit
            ' Setting DialogResult closes the modal form; the backup is not restored on this path,
            ' so menus keeps the quit action.
            DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            'normal action- restore menus from the back up after the action
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            ' SetupMenuItems also resets curpos and toppos to 0, so after every non-quit action
            ' the list returns to its first row with fresh values.
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
            ' The header is drawn at once instead of waiting up to a second for the timer.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Defines nine items, four real rows plus placeholders named by their 1-based position, and
    ''' fills in their current values.
    ''' </summary>
    Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        Dim index As Integer

        menus.title = "Instrument Details"
        menus.item(0).setup("Serial No", 1, "", 0)
        menus.item(1).setup("Model Type", 1, "", 0)
        menus.item(2).setup("Max Resolution", 1, "", 0)
        menus.item(3).setup("Additional Notes", 1, "", 0)
        For index = 4 To 8
            ' Example: index 4 gives the label "Item 5", up to "Item 9" for index 8.
            menus.item(index).setup("Item " & (index + 1).ToString, 1, "", 0)
        Next
        ' A count of 9 is more than the seven visible rows, so arrangeMenuObjects shows the
        ' scrollbar and narrows the rows.
        menus.count = 9
        menus.toppos = 0
        menus.curpos = 0

        UpdateMenuValues()
    End Sub

    Sub UpdateMenuValues()
        menus.item(0).value = instrument.serialno
        menus.item(1).value = instrument.model
        ' The resolution text comes from the language value table, offset by instrument.maxresol,
        ' which setupmaxresol derives from the model.
        menus.item(2).value = lang.values(23 + instrument.maxresol)
        ' The notes row shows only "set" or "none", never the note text itself.
        If instrument.modlist <> "none" Then
            menus.item(3).value = "set"
        Else
            menus.item(3).value = "none"
        End If

    End Sub

    ''' <summary>
    ''' Created in SetupForm at picScrollbar's size; drawscrollbar redraws into it in place, and the
    ''' same bitmap is reassigned as the image.
    ''' </summary>
    Private bmscrollbar As Bitmap 'bitmap for the scrollbar that is updated separately

    Private Sub frmMenuServiceSettingsInstr_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops the header timer so it does not keep drawing after the form closes.
        timerUpdateHeader.Enabled = False
    End Sub

    Private Sub frmMenuServiceSettingsInstr_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        timerButtonHeld.Interval = 2000
        lastkeydownobject = Nothing 'make sure first key up event is regocognised

        ' Must run before SetupForm, because arrangeMenuObjects there relies on menus.count to
        ' decide scrollbar and row visibility.
        SetupMenuItems(True)
        SetupForm()

    End Sub

    ''' <summary>
    ''' Lays out every control at fixed pixel positions. Rows are 76 high on an 84-pixel pitch
    ''' starting at y 94 (94, 178 … 598). Tags give ids: 0–6 for row slots, -1 quit, -2 home, -3 up,
    ''' -4 down, -5 scrollbar.
    ''' </summary>
    Public Sub SetupForm()

        'setup X, Ys and width, height of all menu objects
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        picQuit.Tag = -1

        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2

        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)

        'x and y coordinates for all the menu items
        picMenu0.Location = New Point(16, 94)
        picMenu0.Size = New Size(448, 76)
        picMenu0.Tag = 0

        picMenu1.Location = New Point(16, 178)
        picMenu1.Size = New Size(448, 76)
        picMenu1.Tag = 1

        picMenu2.Location = New Point(16, 262)
        picMenu2.Size = New Size(448, 76)
        picMenu2.Tag = 2

        picMenu3.Location = New Point(16, 346)
        picMenu3.Size = New Size(448, 76)
        picMenu3.Tag = 3

        picMenu4.Location = New Point(16, 430)
        picMenu4.Size = New Size(448, 76)
        picMenu4.Tag = 4

        picMenu5.Location = New Point(16, 514)
        picMenu5.Size = New Size(448, 76)
        picMenu5.Tag = 5

        picMenu6.Location = New Point(16, 598)
        picMenu6.Size = New Size(448, 76)
        picMenu6.Tag = 6

        picButUp.Location = New Point(389, 94)
        picButUp.Size = New Size(76, 76)
        picButUp.Tag = -3

        ' The track starts 82 pixels below the up button's top and is 414 high, ending at 590,
        ' just above the down button at 598.
        picScrollbar.Location = New Point(388, 94 + 82)
        picScrollbar.Size = New Size(75, 414)
        picScrollbar.Tag = -5
        ' The bitmap is created after the size is set, so it matches the track exactly.
        bmscrollbar = New Bitmap(picScrollbar.Width, picScrollbar.Height)

        picButDown.Location = New Point(389, 94 + 504)
        picButDown.Size = New Size(76, 76)
        picButDown.Tag = -4

        'Adding controls causes form to resize itself randomly 8-(, so add them as menu items to stop annoying resizing
        Me.Controls.Add(Me.picHeader)
        Me.Controls.Add(Me.picMenu0)
        Me.Controls.Add(Me.picMenu1)
        Me.Controls.Add(Me.picMenu2)
        Me.Controls.Add(Me.picMenu3)
        Me.Controls.Add(Me.picMenu4)
        Me.Controls.Add(Me.picMenu5)
        Me.Controls.Add(Me.picMenu6)
        Me.Controls.Add(Me.picSeparator)

        Me.Controls.Add(Me.picQuit)
        Me.Controls.Add(Me.picHome)

        Me.Controls.Add(Me.picButUp)
        Me.Controls.Add(Me.picButDown)
        Me.Controls.Add(Me.picScrollbar)

        Me.BackColor = mainbackcolour

        'set the colour of the separator
        picSeparator.BackColor = separatorcolor

        'set up menu item array
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        ' Arranged first so that visibility and width are set before the buttons are drawn into
        ' the boxes.
        arrangeMenuObjects()
        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        ' Button state 1 is the released look and 2 the pressed look, as the MouseDown and MouseUp
        ' handlers use them.
        updateUp(1)
        updateDown(1)
        updateScrollbar(1)

        ' Draws the header immediately, then the timer refreshes it every 1000 ms.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    ''' <summary>
    ''' Maps a slot number to its row box; any index other than 0–5, including negative ones,
    ''' returns picMenu6.
    ''' </summary>
    Private Function returnpicMenu(ByVal index As Integer) As PictureBox

        Select Case index
            Case 0
                Return picMenu0
            Case 1
                Return picMenu1
            Case 2
                Return picMenu2
            Case 3
                Return picMenu3
            Case 4
                Return picMenu4
            Case 5
                Return picMenu5
            Case Else
                Return picMenu6
        End Select

    End Function

    ''' <summary>
    ''' Example: with count 9 the scrollbar shows and rows 0–6 are visible at width 366, ending at x
    ''' 382, left of the scrollbar at 388. With count 4 there is no scrollbar, rows 0–3 are 448 wide
    ''' and rows 4–6 are hidden.
    ''' </summary>
    Public Sub arrangeMenuObjects()
        Dim index As Integer
        Dim showscrollbar As Boolean = menus.count > 7
        Dim endindex As Integer = menus.count - 1
        If endindex > 6 Then endindex = 6

        'display scroll bar
        Me.picButUp.Visible = showscrollbar
        Me.picButDown.Visible = showscrollbar
        Me.picScrollbar.Visible = showscrollbar

        'show all valid menu items except for those not to be displayed
        For index = 0 To endindex
            returnpicMenu(index).Visible = True
            If showscrollbar Then
                returnpicMenu(index).Width = 366
            Else
                returnpicMenu(index).Width = 448
            End If
        Next
        'hide those menu items greater than number of menu items
        For index = menus.count To 6
            returnpicMenu(index).Visible = False
        Next

    End Sub

    ''' <summary>
    ''' The current quit and home images are kept so the previous one can be disposed when it is
    ''' replaced.
    ''' </summary>
    Private quitbuttonbm As Bitmap
    Private homebuttonbm As Bitmap

    ''' <summary>
    ''' The parameter shadows the form's picQuit; callers pass that same box. The new image is
    ''' assigned before the old one is disposed, so the box never shows a disposed bitmap.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bm As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(bm, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = bm
        If quitbuttonbm IsNot Nothing Then quitbuttonbm.Dispose()
        quitbuttonbm = bm
    End Sub
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bm As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(bm, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = bm
        If homebuttonbm IsNot Nothing Then homebuttonbm.Dispose()
        homebuttonbm = bm
    End Sub

    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown

        ' Ids 0 and above are rows, -1 quit and -2 home; 99 is excluded from row handling.
        Dim buttonid As Integer = menus.buttonid(sender)

        buttonheldobject = sender
        ' Starts the hold timer; a release before it ticks leaves the press as a normal click.
        timerButtonHeld.Enabled = True
        noclickevent = False

        If buttonid >= 0 And buttonid <> 99 Then
            ' A touch on the item's value area runs the action on press, and noclickevent stops
            ' the following Click from running it again.
            If menus.valuetouched(e.X, e.Y, sender, buttonid) Then
                MenuActions()
                noclickevent = True
            End If
            ' Draws the row in its pressed state; MouseUp draws it released.
            menus.picMenuUpDown(sender, 2)
        ElseIf buttonid = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(2, picHome)
        End If

    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp

        Dim buttonid As Integer = menus.buttonid(sender)

        ' Stopping the timer here means a press shorter than the hold interval never counts as
        ' held.
        timerButtonHeld.Enabled = False

        If buttonid >= 0 And buttonid <> 99 Then
            menus.picMenuUpDown(sender, 1)
        ElseIf buttonid = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(1, picHome)
        End If

    End Sub

    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click

        ' Skipped when the press was already handled by a value touch, a hold or a hidden digit.
        If Not noclickevent Then
            Dim buttonid As Integer = menus.buttonid(sender)

            If buttonid = -1 Then
                menus.action = classmenu.menuaction.quit
            ElseIf buttonid = -2 Then
                menus.action = classmenu.menuaction.quit
                ' Home also sets quittomeasurementdisplay; both Quit and Home close with Cancel in
                ' MenuActions, and the flag stays set for the caller.
                menus.quittomeasurementdisplay = 255
            ElseIf buttonid <> 99 Then
                ' The row's id becomes the cursor position for MenuActions.
                menus.curpos = buttonid
                menus.action = classmenu.menuaction.selected
            Else
                menus.curpos = 0
                menus.action = classmenu.menuaction.none
            End If

            ' Id 99 only resets the cursor and action; nothing runs.
            If buttonid <> 99 Then
                MenuActions()
            End If
        End If

    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        ' Redraws the title into the shared header bitmap and reassigns it.
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim menuitem As PictureBox

        'disable for holding down the button
        If lastkeydownobject Is sender Then Exit Sub
        lastkeydownobject = sender

        showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    ' Escape simulates a press on Home (with Shift) or Quit so the button draws
                    ' pressed; the matching KeyUp performs the click.
                    picMenuItems_MouseDown(Me.picHome, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(Me.picQuit, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If

            ' Keys.D1 has code 49, so KeyCode - 49 gives the 0-based row and KeyCode - 48 the
            ' 1-based number; for example D3 selects curpos 2.
            Case Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                'check for hidden key combination
                If hiddenmenuswitch = False Then
                    ' The starting digit arms the hidden sequence and also goes on to select its
                    ' row below.
                    If e.KeyCode = Keys.D9 Then 'starting button
                        hiddenmenuswitch = True
                        hiddenmenuentered = "9"
                        noclickevent = True
                    End If

                    ' A digit beyond the item count is ignored; with nine items, D9 (number 9) is
                    ' still accepted.
                    If e.KeyCode - 48 <= menus.count Then
                        timerButtonHeld.Enabled = True
                        noclickevent = False
                        For Each menuitem In picMenuItems
                            ' Finds the visible box whose Tag equals the slot, so the hold timer
                            ' can release it.
                            If menuitem.Tag.ToString = (e.KeyCode - 49).ToString Then
                                buttonheldobject = menuitem
                            End If
                        Next

                        ' No action runs here; KeyUp runs MenuActions, unless the key was held
                        ' past the timer, whose tick sets noclickevent.
                        menus.curpos = e.KeyCode - 49
                        menus.action = classmenu.menuaction.selected
                        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                    End If

                Else
                    ' D0–D9 key codes equal the character codes of the digits, so Chr gives the
                    ' digit typed.
                    hiddenmenuentered &= Chr(e.KeyCode)
                    If hiddenmenuentered.Length > 4 Then hiddenmenuentered = hiddenmenuentered.Substring(1)
                    ' Each new digit must extend a correct prefix of the sequence, or the sequence
                    ' is abandoned and must start again with the starting digit.
                    If hiddenmenuentered <> HIDDENMENUPASSWORD.Substring(0, hiddenmenuentered.Length) Then
                        hiddenmenuswitch = False
                        hiddenmenuentered = ""
                    Else
                        noclickevent = True
                    End If
                    ' A full match opens the model list directly, bypassing the login check that
                    ' item 1 applies.
                    If hiddenmenuentered = HIDDENMENUPASSWORD Then
                        SetModelType()
                        ' If a nested dialog asked to return to the measurement display, the form
                        ' closes with OK instead of refreshing.
                        If menus.quittomeasurementdisplay Then
                            menus.action = classmenu.menuaction.quit
                            DialogResult = Windows.Forms.DialogResult.OK
                        Else
                            SetupMenuItems()
                            timerUpdateHeader_Tick(Nothing, Nothing)
                        End If
                        hiddenmenuentered = ""
                        hiddenmenuswitch = False
                    End If
                End If
        End Select
    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim clicke As MouseEventArgs = New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        'disable for holding down the button
        If lastkeydownobject Is Nothing Then Exit Sub
        lastkeydownobject = Nothing

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_Click(Me.picHome, Nothing)
                Else
                    picMenuItems_Click(Me.picQuit, Nothing)
                End If

            Case Keys.Enter
                ' Item flag bit value 4 blocks Enter, Left, Right and digit actions; Left and
                ' Right also need bit value 2 set.
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                End If
            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                End If
            Case Keys.Down
                ' Menu_Down and Menu_Up move the cursor and may change toppos, so the rows and
                ' scrollbar are redrawn with the new top.
                menus.Menu_Down()  'navigation performed using up and down arrows
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
            Case Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                If e.KeyCode - 48 <= menus.count And (menus.item(menus.curpos).flags And 4) = 0 Then
                    ' Runs the selection that KeyDown prepared, unless the hold timer or a hidden
                    ' digit already marked the press as handled.
                    If Not noclickevent Then
                        timerButtonHeld.Enabled = False
                        MenuActions()
                    End If
                End If
        End Select

        ' Releasing any non-digit key abandons a partly entered hidden sequence.
        If e.KeyCode < Keys.D0 Or e.KeyCode > Keys.D9 Then
            hiddenmenuswitch = False
            hiddenmenuentered = ""
        End If

    End Sub

    'scroll bar handling
    Private scrolldrag As Boolean = False
    Private scrolldragholdpos As Integer

    ''' <summary>
    ''' The handle length is 7/count of the track (height minus 4) and its top is toppos/count of
    ''' the track. With count 9 and height 414, the handle is about 319 long, and toppos 2 puts its
    ''' top at 91, so touches from 91 to 410 hit it.
    ''' </summary>
    Private Function touchedScrollHandle(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Dim len As Integer
        Dim y As Integer
        Dim rheight As Single = 7 / menus.count 'size of the scroll bar
        y = menus.toppos / menus.count * (bmscrollbar.Height - 4)
        len = rheight * (bmscrollbar.Height - 4) 'calulate size of the scroll bar
        If e.Y >= y And e.Y <= y + len Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns how far below the handle's top the touch landed, so dragging keeps that point under
    ''' the finger; a touch outside the handle returns the default 0.
    ''' </summary>
    Private Function touchedScrollHoldPos(ByVal e As System.Windows.Forms.MouseEventArgs) As Integer
        Dim len As Integer
        Dim y As Integer
        Dim rheight As Single = 7 / menus.count 'size of the scroll bar
        y = menus.toppos / menus.count * (bmscrollbar.Height - 4)
        len = rheight * (bmscrollbar.Height - 4) 'calulate size of the scroll bar
        If e.Y >= y And e.Y <= y + len Then
            Return (e.Y - y)
        End If
    End Function

    ''' <summary>
    ''' Returns -1, which If treats as True, when the touch is above the handle.
    ''' </summary>
    Private Function touchedScrollHanderAbove(ByVal e As System.Windows.Forms.MouseEventArgs) As Integer
        Dim len As Integer
        Dim y As Integer
        Dim rheight As Single = 7 / menus.count 'size of the scroll bar
        y = menus.toppos / menus.count * (bmscrollbar.Height - 4)
        len = rheight * (bmscrollbar.Height - 4) 'calulate size of the scroll bar
        If e.Y < y Then
            Return -1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns -1 when the touch is below the handle's end, otherwise 0.
    ''' </summary>
    Private Function touchedScrollHanderBelow(ByVal e As System.Windows.Forms.MouseEventArgs) As Integer
        Dim len As Integer
        Dim y As Integer
        Dim rheight As Single = 7 / menus.count 'size of the scroll bar
        y = menus.toppos / menus.count * (bmscrollbar.Height - 4)
        len = rheight * (bmscrollbar.Height - 4) 'calulate size of the scroll bar
        If e.Y > y + len Then
            Return -1
        Else
            Return 0
        End If
    End Function

    Private Sub picScrollbar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseDown
        'mouse down event
        If touchedScrollHandle(e) Then
            updateScrollbar(2)
            scrolldrag = True
            scrolldragholdpos = touchedScrollHoldPos(e)
        Else
            ' A touch on the track outside the handle pages by seven rows, clamped to the list
            ' ends.
            If touchedScrollHanderAbove(e) Then
                menus.toppos -= 7
                If menus.toppos < 0 Then menus.toppos = 0
                updateScrollbar(1)
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
            ElseIf touchedScrollHanderBelow(e) Then
                menus.toppos += 7
                ' Example: with count 9 and toppos 0, paging down gives 7, and because 7 + 7
                ' exceeds 9 it is clamped to 2, the last top that still fills seven rows.
                If menus.toppos + 7 > menus.count Then menus.toppos = menus.count - 7
                updateScrollbar(1)
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
            End If
        End If
    End Sub

    Private Sub picScrollbar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseMove
        Dim oldtop As Integer
        Dim y As Integer
        Dim len As Integer
        Dim rheight As Single
        If scrolldrag Then
            ' The handle top follows the finger minus the grab offset, clamped between 2 and the
            ' track end minus the handle length.
            y = e.Y - scrolldragholdpos 'move bar according to holding point and current position, scrolldragholdpos is relative to the start of the handle movement
            If y < 2 Then y = 2
            rheight = 7 / menus.count 'size of the handle
            len = rheight * (bmscrollbar.Height - 4) 'calulate size of the handle
            If y + len > picScrollbar.Height - 4 Then y = picScrollbar.Height - len - 2
            oldtop = menus.toppos
            ' Converts the handle position back to a row; with height 414, count 9 and y clamped
            ' to 93, toppos becomes 2 (93/410*9 ≈ 2.04).
            menus.toppos = y / (picScrollbar.Height - 4) * menus.count
            ' Rows and scrollbar are redrawn only when the top row actually changes, not on every
            ' mouse move.
            If oldtop <> menus.toppos Then
                If scrolldrag Then
                    updateScrollbar(2)
                Else
                    updateScrollbar(1)
                End If
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
            End If
        End If
    End Sub

    Private Sub picScrollbar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseUp
        'mouse up event
        updateScrollbar(1)
        scrolldrag = False
    End Sub

    Private Sub picButDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButDown.MouseDown
        updateDown(2)
        ' Moves down one row only while toppos is below count - 7, so the last seven items stay
        ' filling the rows.
        If menus.count > 7 Then  'handle bar should no be visible if the end of the list is displayed
            If menus.toppos < menus.count - 7 Then
                menus.toppos += 1
                'END OF MENU LIST
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
            End If
        End If
    End Sub

    Private Sub picButDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButDown.MouseUp
        updateDown(1)
    End Sub

    Private Sub picButUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButUp.MouseDown
        updateUp(2)
        ' Moves up one row until toppos reaches 0.
        If menus.count > 7 Then  'should not see scroll bar if last item in the list is shown
            If menus.toppos > 0 Then
                menus.toppos -= 1
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
            End If
        End If
    End Sub

    Private Sub picButUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButUp.MouseUp
        updateUp(1)
    End Sub

    'menu button held timer
    Private Sub timerButtonHeld_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerButtonHeld.Tick
        Dim key As Integer

        ' Calling MouseUp stops this timer and redraws the button released, so each hold fires the
        ' tick once.
        picMenuItems_MouseUp(buttonheldobject, e)
        noclickevent = True 'makes sure that second click event is suppressed

        'check for hidden menu here
        key = menus.buttonid(buttonheldobject)
        ' Held rows 0–9 add their id plus one as a digit (holding slot 0 adds "1"); holding Quit
        ' or Home clears the buffer.
        If key >= 0 And key <= 9 Then
            hiddenmenuentered &= (key + 1).ToString
            If hiddenmenuentered.Length > 4 Then hiddenmenuentered = hiddenmenuentered.Substring(1)
            ' Only the last four held digits are compared, for a full match, with no prefix reset,
            ' so wrong holds simply roll out of the buffer.
            If hiddenmenuentered = HIDDENMENUPASSWORD Then
                SetModelType()
                SetupMenuItems(True)
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
            End If
        Else
            hiddenmenuentered = ""
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick the model from a fixed list, then resets the polarimeter filters to match
    ''' and saves the instrument.
    ''' </summary>
    Private Sub SetModelType()
        Dim index As Byte
        Dim list As String() = {"ADP610", "ADP620", "ADP622", "ADP640", "ADP650", "ADP660", "ADP663", "ADP690", "ADS610", "ADS620", "ADS622", "ADS640", "ADS690"}
        Dim chandle As Integer

        index = 0
        ' Preselects the current model; if it is not in the list, the first entry is preselected.
        For chandle = 0 To UBound(list)
            If instrument.model = list(chandle) Then
                index = chandle
            End If
        Next
        alist.autolistfromarray(index, "Model Type", list, False, True)
        If alist.action = classalist.actionresult.selected Then
            ' setupmaxresol recomputes the resolution shown on item 2 from the new model.
            instrument.model = list(index)
            instrument.setupmaxresol()

            'if an instrument is a polarimeter only- select digipol filters
            Dim filters As String
            ' The list's own comment marks a fifth character of "9" as polarimeter-only; those
            ' models start from all available filters and let the user narrow them, and the others
            ' clear the filters.
            If instrument.model.Substring(4, 1) = "9" Then
                filters = String.Join(",", modpolarimeter.digipol.filters.available)
                selectfilters(filters)
                modpolarimeter.digipol.filters.initialise(filters)
                ' Linearisation storage is reallocated after each filter change so it matches the
                ' new filter set.
                modpolarimeter.linearisation.reallocate()
            Else
                modpolarimeter.digipol.filters.initialise("")
                modpolarimeter.linearisation.reallocate()
            End If

        End If
        ' The instrument is saved even when the list is cancelled.
        instrument.save()

        ' Rebuilding the items shows the new model and resolution and resets the cursor to the
        ' top.
        SetupMenuItems(True)
        menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
        updateScrollbar(1)
        hiddenmenuentered = ""
    End Sub

    ''' <summary>
    ''' Tick-list editor for a comma-separated wavelength list passed ByRef. For example, "589,633"
    ''' ticks the first and fourth entries; ticking 436 and quitting returns "589,633,436", in array
    ''' order.
    ''' </summary>
    Private Sub selectfilters(ByRef filters As String)
        Const TICKICON As Boolean = True
        Dim wavelengths As Integer() = {589, 882, 880, 633, 546, 436, 405, 365, 325}
        Dim selectedfilters(8) As Boolean
        Dim filterstring As String() = filters.Split(",")
        Dim index As Integer
        For index = 0 To wavelengths.Length - 1
            ' Contains matches whole array elements, so "88" would not match "882".
            selectedfilters(index) = filterstring.Contains(wavelengths(index).ToString)
        Next

        Dim item As classalist.classitem

        alist.clear("", True)
        alist.title = "Select Filters..."
        Do
            alist.items.Clear()
            For index = 0 To wavelengths.Count - 1
                item = New classalist.classitem(wavelengths(index).ToString, 0, 17)
                If selectedfilters(index) Then
                    ' Ticked filters get icon 18, unticked ones keep the icon given to the
                    ' constructor.
                    item.icon = 18
                End If
                alist.items.Add(item)
            Next
            alist.showdialog("", "", False, False)
            If alist.action = classalist.actionresult.selected Then
                ' Xor True flips the chosen filter's tick, and the list is rebuilt and shown
                ' again.
                selectedfilters(alist.curpos) = selectedfilters(alist.curpos) Xor TICKICON
            ElseIf alist.action = classalist.actionresult.quit Then
                ' Quit is accepted only when at least one filter is ticked; otherwise the action
                ' becomes none and the loop shows the list again.
                alist.action = classalist.actionresult.none
                For index = 0 To selectedfilters.Length - 1
                    If selectedfilters(index) Then
                        alist.action = classalist.actionresult.quit
                    End If
                Next
            End If
        Loop Until alist.action = classalist.actionresult.quit

        filters = ""
        For index = 0 To wavelengths.Length - 1
            If selectedfilters(index) Then
                filters &= wavelengths(index).ToString & ","
            End If
        Next
        ' Removes the trailing comma left by the loop; if no filter were ticked the result would
        ' be empty.
        filters = filters.TrimEnd(",")

    End Sub

    Private Sub updateUp(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picButUp.Width, picButUp.Height)
        ' State 2 draws the button pressed on MouseDown and state 1 released on MouseUp.
        drawiconbutton(bm, buttonstate, "", MENUICONS_UP, True, buttoncolouropt)
        picButUp.Image = bm
    End Sub

    Private Sub updateDown(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picButDown.Width, picButDown.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_DOWN, True, buttoncolouropt)
        picButDown.Image = bm
    End Sub

    ''' <summary>
    ''' Seven rows show at a time.
    ''' </summary>
    Private Sub updateScrollbar(ByVal buttonstate As Integer)
        ' toppos and count set the handle's position and length, matching the geometry used by the
        ' touch tests above.
        drawscrollbar(bmscrollbar, buttonstate, menus.toppos, menus.count, 7)
        picScrollbar.Image = bmscrollbar
    End Sub
End Class
