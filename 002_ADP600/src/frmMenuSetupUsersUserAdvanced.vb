''' <summary>
''' Shows a four-item settings menu for the user at users.member(userindex), built on the shared
''' menus object: signature text, active state, RFID tag pairing and an info screen. Load builds the
''' items with SetupMenuItems, lays out the picture boxes with SetupForm and starts the idle-exit
''' timer. Mouse and keyboard handlers turn input into menus.curpos and menus.action and then call
''' MenuActions. MenuActions runs the chosen item's dialog, writes changes back to the user and logs
''' them to syslog, then either closes the form with DialogResult OK or rebuilds and redraws the
''' menu. A one-second timer repaints the header, and the idle-exit timer acts as a Home press;
''' userindex must be set before the form is shown, because Load reads it at once.
''' </summary>
Public Class frmMenuSetupUsersUserAdvanced

    ''' <summary>
    ''' Public flag for the caller; Load sets it to False each time the form opens.
    ''' </summary>
    Public deleteuser As Boolean
    ''' <summary>
    ''' Index into users.member of the user being edited, set by the caller before the dialog is
    ''' shown. UpdateMenuValues disables some items for low indices.
    ''' </summary>
    Public userindex As Integer

    ''' <summary>
    ''' Sender of the last KeyDown. A repeated KeyDown from the same sender is ignored until KeyUp
    ''' or MenuActions clears this.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing

    ''' <summary>
    ''' Set when MouseDown has already run MenuActions because a value area was touched, so the
    ''' Click that follows does not run it a second time.
    ''' </summary>
    Private noclickevent As Boolean

    ''' <summary>
    ''' The seven item picture boxes in display order, filled by SetupForm. List position, Tag and
    ''' menu item index agree, and only the first menus.count of them are visible.
    ''' </summary>
    Dim picMenuItems As New Generic.List(Of PictureBox)

    ''' <summary>
    ''' Snapshot of the shared menus state, taken at the start of MenuActions and restored before
    ''' the menu is rebuilt. This puts menus back to its earlier state however the dialogs opened in
    ''' between leave it.
    ''' </summary>
    Dim backupmenus As New classmenu

    ''' <summary>
    ''' Same 480x78 size as picHeader in SetupForm; each header tick redraws this one bitmap in
    ''' place.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Runs whatever menus.action and menus.curpos hold. Both timers are stopped so neither fires
    ''' while a modal dialog is open. They are started again at the end only if the form stays open.
    ''' </summary>
    Private Sub MenuActions()
        'this is when a menu item has been selected and needs to be acted upon

        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        ' Taken before any dialog runs and restored in the rebuild step near the end.
        menus.backupto(backupmenus)

        If menus.action = classmenu.menuaction.selected Then
            'item selected

            Select Case menus.item(menus.curpos).name

                ' Each case matches an item because SetupMenuItems names the item with the same
                ' lang.names entry: 396 is item 0, 391 item 1, 168 item 2 and 4 item 3. Changing
                ' one side without the other makes the case unreachable.
                Case lang.names(396)
                    'user signature

                    alphain.title = menus.title
                    alphain.caption = lang.names(396) & ":"
                    ' Accepts 5 to 24 characters, with mixed case allowed and the current
                    ' signature as the starting text.
                    alphain.maxtextlen = 24
                    alphain.mintextlen = 5
                    alphain.allowcase = True
                    alphain.lcase = True
                    alphain.text = users.member(userindex).actualname

                    alphain.showdialog()

                    ' Puts alphain's case and length settings back after the dialog, so later
                    ' users of alphain do not inherit this dialog's limits.
                    alphain.allowcase = False
                    alphain.lcase = True
                    alphain.mintextlen = -1

                    If alphain.action = classalphain.alphainaction.enter Then
                        ' The new signature is stored and logged only when duplicateactualname
                        ' returns 0. Otherwise a popup is shown and the old signature stays.
                        If users.duplicateactualname(alphain.text, userindex) = 0 Then
                            'send sysLog event
                            syslog.add(classsyslog.types.info, "User " & users.member(userindex).name & " signature changed to " & alphain.text & ".")

                            users.member(userindex).actualname = alphain.text
                        Else
                            msgpopup.showdialog(lang.names(161), lang.dialogs(4), lang.keyrefs(16), 2, False, False, False, False, False, True)
                        End If
                    End If

                Case lang.names(391)

                    ' prv keeps the value from before alist.autolist, so a log entry is written
                    ' only if the value ends up different.
                    Dim prv As Integer

                    prv = users.member(userindex).active

                    alist.autolist(users.member(userindex).active, menus.item(menus.curpos).name, 2, 2)

                    Dim newval As String

                    newval = "deactivated"

                    ' The failed-login count is cleared whenever the user is active after the
                    ' list, even if the value did not change.
                    If users.member(userindex).active Then
                        users.member(userindex).failedlogin = 0
                        newval = "activated"
                    End If

                    If users.member(userindex).active <> prv Then
                        'send sysLog event
                        syslog.add(classsyslog.types.info, "User " & users.member(userindex).name & " " & newval & ".")
                    End If

                Case lang.names(168)

                    frmMenuSetupUsersUserPairRFID.userindex = userindex
                    frmMenuSetupUsersUserPairRFID.ShowDialog()

                    ' Only the pairsuccessful and notunique results show a popup; any other result
                    ' returns quietly.
                    If frmMenuSetupUsersUserPairRFID.result = frmMenuSetupUsersUserPairRFID.results.pairsuccessful Then
                        msgpopup.showdialog(lang.names(168), lang.dialogs(164), "", 2, False, False, False, False, False, True)
                    ElseIf frmMenuSetupUsersUserPairRFID.result = frmMenuSetupUsersUserPairRFID.results.notunique Then
                        msgpopup.showdialog(lang.names(168), lang.dialogs(165), "", 3, False, False, False, False, False, True)
                    End If


                Case lang.names(4)

                    ' Nothing is written back to the user from this form here; the rebuild below
                    ' shows any changes it made.
                    frmMenuSetupUsersUserInfo.userindex = userindex
                    frmMenuSetupUsersUserInfo.ShowDialog()

            End Select

            ' Clearing the action means the quit test below can only fire through
            ' quittomeasurementdisplay.
            menus.action = classmenu.menuaction.none


        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then

            'item changes selection

            Dim ind As String

            ' Left and right only clear the action here; the menu is then rebuilt with the current
            ' user values.
            ind = menus.item(menus.curpos).name

            menus.action = classmenu.menuaction.none

        End If


        ' A set quittomeasurementdisplay forces a quit even when the action was just cleared.
        ' Setting DialogResult closes this modal form.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            'quit selected / home selected

            menus.action = classmenu.menuaction.quit

            Me.DialogResult = Windows.Forms.DialogResult.OK

        End If

        If menus.action <> classmenu.menuaction.quit Then
            'redraw menu with new details (e.g. stays within same menu)


            menus.action = classmenu.menuaction.none

            ' The form stays open, so the snapshot is restored, the items are rebuilt from the
            ' user's current data, the buttons and header are redrawn at once, and the timers
            ' start again.
            menus.restorefrom(backupmenus)

            SetupMenuItems()

            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            timerUpdateHeader_Tick(Nothing, Nothing)

            timerUpdateHeader.Enabled = True

            menus.kickIdleExit(timerIdleExit)

        End If

    End Sub

    ''' <summary>
    ''' init is True only from Load, where menus is cleared first. Calls from MenuActions rebuild
    ''' the items over the restored state.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        If init = True Then
            'init

            menus.clear()

        End If



        menus.title = trimendofstring(lang.names(170), 3) & ": "

        With menus.item(0)
            .setup(lang.names(396), 1, "", 0)
        End With

        With menus.item(1)
            .setup(lang.names(391), 1, 1, 0)
        End With

        With menus.item(2)
            .setup(lang.names(168), 1, "", 0)
        End With

        With menus.item(3)
            .setup(lang.names(4), 0, "", 0)
        End With

        ' Four items, so SetupForm shows picMenu0 to picMenu3 and hides the rest.
        menus.count = 4

        ' The title ends with the user's login name, so the header names the user being edited.
        menus.title = menus.title & users.member(userindex).name

        UpdateMenuValues()

    End Sub

    ''' <summary>
    ''' Fills the value text of each item from users.member(userindex) and sets the disabled flags
    ''' that KeyUp and the menu drawing check.
    ''' </summary>
    Public Sub UpdateMenuValues()

        menus.item(0).value = users.member(userindex).actualname


        ' The text is lang.values at offset 2 plus the user's active value.
        menus.item(1).value = lang.values(2 + users.member(userindex).active)


        ' Empty tagid: the test is True, Not gives False, CInt gives 0, so values(79). Non-empty:
        ' Not gives True, CInt gives -1, Abs gives 1, so values(80).
        menus.item(2).value = lang.values(79 + Math.Abs(CInt(Not (users.member(userindex).tagid = ""))))


        ' Users 0 to 4 cannot have their signature changed here, and user 2 also cannot have the
        ' active item changed.
        If userindex <= 4 Then
            menus.item(0).flags = menus.item(0).flags Or classmenu.enumitemflags.disabled
        End If
        If userindex = 2 Then
            menus.item(1).flags = menus.item(1).flags Or classmenu.enumitemflags.disabled
        End If

        ' Under network authorisation this counts active admin users from index 5 upward. If the
        ' edited user is the only one counted, the active item is disabled. For example, with one
        ' active admin at index 7 and userindex 7, actives is 1 and item 1 is disabled.
        If users.selectiontype = classusers.selectiontypes.networkauthorisation Then

            Dim actives As Integer = 0
            Dim i As Integer

            For i = 5 To users.member.Count - 1
                If users.member(i).usertype = users.usertype(classusers.enumusertype.admin).name And users.member(i).active Then
                    actives += 1
                End If
            Next

            If actives = 1 And users.member(userindex).usertype = users.usertype(classusers.enumusertype.admin).name And users.member(userindex).active Then
                menus.item(1).flags = menus.item(1).flags Or classmenu.enumitemflags.disabled
            End If

        End If

    End Sub

    ''' <summary>
    ''' Stops both timers so neither tick runs against the form after it closes.
    ''' </summary>
    Private Sub frmMenuSetupUsersUserAdvanced_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' SetupMenuItems must run before SetupForm, because SetupForm reads menus.count for visibility
    ''' and draws the buttons.
    ''' </summary>
    Private Sub frmMenuSetupUsersUserAdvanced_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        deleteuser = False


        lastkeydownobject = Nothing

        SetupMenuItems(True)

        SetupForm()

        menus.setupIdleExit(timerIdleExit, 0)

    End Sub

    ''' <summary>
    ''' Fixed layout for a 480-pixel-wide screen: the header at the top, then seven 76-pixel rows 84
    ''' pixels apart from y 94, the separator at 696 and Quit/Home at 708. Tags match the ids the
    ''' handlers compare against: -1 quit, -2 home, 0 to 6 items.
    ''' </summary>
    Public Sub SetupForm()


        picSeparator.Location = New System.Drawing.Point(0, 696)
        picSeparator.Size = New System.Drawing.Size(480, 4)

        picQuit.Location = New System.Drawing.Point(16, 708)
        picQuit.Size = New System.Drawing.Size(216, 76)
        picQuit.Tag = -1 'handled

        picHome.Location = New System.Drawing.Point(248, 708)
        picHome.Size = New System.Drawing.Size(216, 76)
        picHome.Tag = -2

        picHeader.Location = New System.Drawing.Point(0, 0)
        picHeader.Size = New System.Drawing.Size(480, 78)

        picMenu0.Location = New System.Drawing.Point(16, 94)
        picMenu0.Size = New System.Drawing.Size(448, 76)
        picMenu0.Tag = 0

        picMenu1.Location = New System.Drawing.Point(16, 178)
        picMenu1.Size = New System.Drawing.Size(448, 76)
        picMenu1.Tag = 1

        picMenu2.Location = New System.Drawing.Point(16, 262)
        picMenu2.Size = New System.Drawing.Size(448, 76)
        picMenu2.Tag = 2

        picMenu3.Location = New System.Drawing.Point(16, 346)
        picMenu3.Size = New System.Drawing.Size(448, 76)
        picMenu3.Tag = 3

        picMenu4.Location = New System.Drawing.Point(16, 430)
        picMenu4.Size = New System.Drawing.Size(448, 76)
        picMenu4.Tag = 4

        picMenu5.Location = New System.Drawing.Point(16, 514)
        picMenu5.Size = New System.Drawing.Size(448, 76)
        picMenu5.Tag = 5

        picMenu6.Location = New System.Drawing.Point(16, 598)
        picMenu6.Size = New System.Drawing.Size(448, 76)
        picMenu6.Tag = 6

        Controls.Add(picHeader)
        Controls.Add(picMenu0)
        Controls.Add(picMenu1)
        Controls.Add(picMenu2)
        Controls.Add(picMenu3)
        Controls.Add(picMenu4)
        Controls.Add(picMenu5)
        Controls.Add(picMenu6)


        Controls.Add(picSeparator)
        Controls.Add(picQuit)
        Controls.Add(picHome)

        BackColor = mainbackcolour

        picSeparator.BackColor = separatorcolor

        picMenuItems.Clear()

        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)


        Dim ind As Integer

        ' Rows at or past menus.count are hidden; with 4 items, picMenu4 to picMenu6 are not
        ' shown.
        For ind = 0 To picMenuItems.Count - 1
            picMenuItems(ind).Visible = ind < menus.count
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)


        ' Draws the header once at once, then every 1000 ms by timer.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    ''' <summary>
    ''' Builds a new bitmap at the button's size for each state change and draws the Quit icon and
    ''' label into it.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)

        Dim quitbitmap As New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(quitbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        picQuit.Image = quitbitmap

    End Sub

    ''' <summary>
    ''' Same as updateQuitButton, but draws the Home icon and label.
    ''' </summary>
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)

        Dim homebitmap As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(homebitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        picHome.Image = homebitmap

    End Sub

    ''' <summary>
    ''' Id 99 is neither an item nor Quit/Home and is ignored. A press on an item's value area runs
    ''' the action at once and sets noclickevent, so the Click that follows is skipped. Otherwise
    ''' only the pressed look is drawn.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        'alter picture box in the menu items
        Dim ind As Integer

        ind = menus.buttonid(sender)

        menus.kickIdleExit(timerIdleExit)

        noclickevent = False

        If ind >= 0 And ind <> 99 Then

            If menus.valuetouched(e.X, e.Y, sender, ind) Then

                MenuActions()

                noclickevent = True

            End If

            menus.picMenuUpDown(sender, classmenu.buttonstates.downsel)

        ElseIf ind = -1 Then

            updateQuitButton(classmenu.buttonstates.downsel, picQuit)

        ElseIf ind = -2 Then

            updateHomeButton(classmenu.buttonstates.downsel, picHome)

        End If

    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim ind As Integer

        ind = menus.buttonid(sender)

        ' The idle timer is started again only for item rows. For Quit and Home it stays stopped,
        ' since their Click leads to closing.
        timerIdleExit.Enabled = False

        If ind >= 0 And ind <> 99 Then
            menus.picMenuUpDown(sender, classmenu.buttonstates.upnotsel)

            menus.kickIdleExit(timerIdleExit)

        ElseIf ind = -1 Then

            updateQuitButton(classmenu.buttonstates.upnotsel, picQuit)

        ElseIf ind = -2 Then

            updateHomeButton(classmenu.buttonstates.upnotsel, picHome)

        End If

    End Sub

    ''' <summary>
    ''' Quit and Home both set a quit action; Home also adds homepress to quittomeasurementdisplay.
    ''' Item ids select that item. Id 99 resets curpos to 0 and does not call MenuActions.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        'menu item has been clicked

        If noclickevent = False Then

            Dim ind As Integer

            ind = menus.buttonid(sender)

            If ind = -1 Then
                'quit
                'handled

                menus.action = classmenu.menuaction.quit


            ElseIf ind = -2 Then
                'home
                'handled

                menus.action = classmenu.menuaction.quit

                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress

            ElseIf ind <> 99 Then

                menus.curpos = ind
                'item has been pressed

                menus.action = classmenu.menuaction.selected

            Else
                'none of the above

                menus.curpos = 0
                'do nothing

                menus.action = classmenu.menuaction.none

            End If

            If ind <> 99 Then

                MenuActions()

            End If

        End If

    End Sub


    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick


        ' Redrawn on each tick from menus.title, which SetupMenuItems rebuilds.
        drawHeader(headerbitmap, menus.title, False, False)

        picHeader.Image = headerbitmap

    End Sub

#Region "Keyboard keypress method"

    ''' <summary>
    ''' Escape only draws the Quit or Home button as pressed, with Shift choosing Home; KeyUp then
    ''' performs the click. Digit n selects item n-1 when n is no more than menus.count. For
    ''' example, key 3 with 4 items gives curpos 2, and KeyUp runs it.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'keydown event is repeating on the controls on some computers
        If lastkeydownobject Is sender Then
            Exit Sub
        End If

        lastkeydownobject = sender

        timerIdleExit.Enabled = False

        showcursor = True

        Select Case e.KeyCode

            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If

            Case Keys.D1 To Keys.D9

                If e.KeyCode - Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected

                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If


            Case Else

        End Select

        ' The idle timer is left stopped once a quit is pending.
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    ''' <summary>
    ''' KeyUp performs what KeyDown prepared: Escape clicks Quit or Home, Enter runs the current
    ''' item unless it is disabled, and Left/Right act only on items with the value flag that are
    ''' not disabled.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim ex As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        lastkeydownobject = Nothing

        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode

            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If

            Case Keys.Enter
                If (menus.item(menus.curpos).flags And classmenu.enumitemflags.disabled) = 0 Then
                    'item not disabled

                    menus.action = classmenu.menuaction.selected
                    MenuActions()

                End If

            Case Keys.Left
                If (menus.item(menus.curpos).flags And classmenu.enumitemflags.value) <> 0 And (menus.item(menus.curpos).flags And classmenu.enumitemflags.disabled) = 0 Then

                    menus.action = classmenu.menuaction.left
                    MenuActions()

                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Right
                If (menus.item(menus.curpos).flags And classmenu.enumitemflags.value) <> 0 And (menus.item(menus.curpos).flags And classmenu.enumitemflags.disabled) = 0 Then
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

            ' A digit within menus.count runs the item KeyDown made current, unless that item is
            ' disabled.
            Case Keys.D0 To Keys.D9

                If e.KeyCode - Keys.D0 <= menus.count Then

                    If (menus.item(menus.curpos).flags And classmenu.enumitemflags.disabled) = 0 Then
                        MenuActions()
                    End If

                End If

            Case Else


        End Select


    End Sub


#End Region

    ''' <summary>
    ''' On idle timeout noclickevent is cleared so the simulated Home click is not skipped, and the
    ''' form then quits as if Home were pressed.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick

        menus.actionIdleExit(timerIdleExit)

        noclickevent = False

        picMenuItems_Click(picHome, Nothing)

    End Sub

End Class
