''' <summary>
''' Shows the top-level menu as a column of up to seven picture-box item buttons plus quit and home
''' buttons, with the item list, icons, labels and access flags held in the shared globals.menus
''' object. Touches, arrow keys and digit keys set globals.menus.curpos and globals.menus.action,
''' and MenuActions then reads that action, opens the chosen submenu dialog, and either closes this
''' form with OK on quit or restores the backed-up menu and redraws it. Four timers work alongside
''' the input handlers: a one-second header redraw, a two-second long-press timer that feeds a
''' hidden code, an idle timer that behaves like a home press, and a half-second RFID poll that can
''' open the service menu. Paths that open a modal dialog stop timers first and re-arm them
''' afterwards unless the form is closing.
''' </summary>
Public Class frmMenu

    ''' <summary>
    ''' Passed to globals.menus.presetmenu by SetupMenuItems to choose the preset layout; nothing in
    ''' this class changes it.
    ''' </summary>
    Dim presetmenuindex As Integer = 0 '0 = main menu.

    ''' <summary>
    ''' Compared against the last four digits produced by long presses on the first five item
    ''' buttons in timerButtonHeld_Tick.
    ''' </summary>
    Const HIDDENMENUPASSWORD As String = "2514"
    ''' <summary>
    ''' Rolling buffer of at most four digit characters, shared by the long-press path and the
    ''' keyboard path; it is cleared on load, after a click, and whenever an entry stops matching.
    ''' </summary>
    Dim hiddenmenuentered As String = ""
    ''' <summary>
    ''' Becomes True once key 9 is pressed, after which digit keys feed hiddenmenuentered instead of
    ''' selecting items.
    ''' </summary>
    Dim hiddenmenuswitch As Boolean = False

    ''' <summary>
    ''' Because sender is this form for every key, any further KeyDown is ignored until a KeyUp or
    ''' MenuActions clears this, which stops auto-repeat from firing actions several times.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing

    ''' <summary>
    ''' Fires 2000 ms after a press unless a release stops it first, turning the press into a long
    ''' press.
    ''' </summary>
    Private WithEvents timerButtonHeld As New Timer

    ''' <summary>
    ''' The picture box that the long-press tick releases and decodes; set by MouseDown and by digit
    ''' keys.
    ''' </summary>
    Private buttonheldobject As Object

    ''' <summary>
    ''' Set when a press has already been acted on, or is part of a hidden code, so the following
    ''' Click or digit KeyUp does not run MenuActions a second time.
    ''' </summary>
    Dim noclickevent As Boolean

    Private WithEvents timerUpdateHeader As New Timer 'Used to update the header.
    Private WithEvents timerIdleExit As New Timer 'Used to return when system has been left idle

    Private WithEvents timerRFID As New Timer 'Used to scan for rfid tags

    ''' <summary>
    ''' The seven item boxes in tag order, handed to drawbuttons and used to hide boxes beyond
    ''' globals.menus.count.
    ''' </summary>
    Dim picMenuItems As New List(Of PictureBox)

    ''' <summary>
    ''' Snapshot taken before a submenu runs, so the menu position and items can be put back when
    ''' the submenu returns.
    ''' </summary>
    Dim backupmenus As New classmenu

    ''' <summary>
    ''' One bitmap at the header box size, redrawn in place on every header tick.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)


    ''' <summary>
    ''' Acts on globals.menus.action: a selected item opens one submenu dialog modally, left or
    ''' right is matched but does nothing, and afterwards the form either closes for a quit or has
    ''' its menu state restored, rebuilt and redrawn.
    ''' </summary>
    Private Sub MenuActions()
        '--------------------------------------------------------------------------
        'Disable timers while we pass control flow to the selected menu function.
        '--------------------------------------------------------------------------
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        timerRFID.Enabled = False

        ' Clears the KeyDown guard so the first key pressed after the dialog is handled.
        lastkeydownobject = Nothing

        'back up the current menu settings so that we can try to restore them afterwards.
        globals.menus.backupto(backupmenus)

        If globals.menus.action = classmenu.menuaction.selected Then

            ' Items are matched by their displayed language string rather than by position, so an
            ' item whose name matches none of these cases opens nothing.
            Select Case globals.menus.item(globals.menus.curpos).name
                Case globals.lang.names(1)
                    frmMenuCalibration.ShowDialog()
                Case globals.lang.names(278)
                    frmMenuData.ShowDialog()
                Case globals.lang.names(3)
                    frmMenuSetup.ShowDialog()
                Case globals.lang.names(279)
                    frmMenuMaintenance.ShowDialog()
                Case globals.lang.names(5)
                    frmMenuHelp.ShowDialog()
                Case globals.lang.names(280)
                    frmMenuService.ShowDialog()
            End Select

            globals.menus.action = classmenu.menuaction.none

        ElseIf globals.menus.action = classmenu.menuaction.left Or globals.menus.action = classmenu.menuaction.right Then

            Select Case globals.menus.item(globals.menus.curpos).name

                Case globals.lang.names(50) 'calibration pin

            End Select

            globals.menus.action = classmenu.menuaction.none

        End If

        ' quittomeasurementdisplay is a set of flags tested as a Boolean, so any set bit, such as
        ' homepress from a submenu, forces a quit even when this menu's own action was not quit.
        If globals.menus.action = classmenu.menuaction.quit Or globals.menus.quittomeasurementdisplay Then
            globals.menus.action = classmenu.menuaction.quit
            ' Setting DialogResult on a form shown modally closes it and returns OK to the caller.
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            globals.menus.action = classmenu.menuaction.none
            '-------------------------------------------------------
            'Restore the menu settings to the way they where before
            'we executed a menu action.
            '-------------------------------------------------------    
            globals.menus.restorefrom(backupmenus)
            ' Items are rebuilt so their disabled flags follow the current user rights and reading
            ' stage before the buttons are redrawn.
            SetupMenuItems()
            globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            ' Calling the tick handler directly redraws the header at once instead of waiting up
            ' to a second for the timer.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            timerRFID.Enabled = True
            globals.menus.kickIdleExit(timerIdleExit)
        End If
    End Sub


    ''' <summary>
    ''' Loads the preset layout, then overrides icons and some labels, adds a sixth service item
    ''' only when the engineer user is logged in, and sets the disabled flag on items whose rights
    ''' bits are all missing; init is passed straight to presetmenu.
    ''' </summary>
    Sub SetupMenuItems(Optional ByVal init As Boolean = False)


        ' choose the menu configuration
        ' 0 is the main menu
        globals.menus.presetmenu(presetmenuindex, init)

        globals.globalheadericon = globals.MENUICONS_NONE

        globals.menus.item(0).icon = globals.MENUICONS_CALIB ' calibration icon

        globals.menus.item(1).setup(globals.lang.names(278), , , globals.MENUICONS_DATA) 'data icon

        globals.menus.item(2).icon = globals.MENUICONS_SETUP  'setup icon

        globals.menus.item(3).setup(globals.lang.names(279), , , globals.MENUICONS_TOOLS) 'maintenance icon

        globals.menus.item(4).icon = globals.MENUICONS_HELP 'help icon

        ' For any other user, count stays at whatever the preset set.
        If globals.users.loggedin = globals.USER_ENGINEER Then


            globals.menus.item(5).setup(globals.lang.names(280), , , globals.MENUICONS_TOOLONORANGE)  'service icon

            globals.menus.count = 6
        End If

        'Then disable items if we dont have access to them

        'Disable editing of calibrations if we don't have cal rights
        If (globals.users.member(globals.users.loggedin).rights And (classusers.enumrights.calibration Or _
            classusers.enumrights.factorycalibration)) = 0 Then
            'disable editing of calibrations
            globals.menus.item(0).flags = globals.menus.item(0).flags Or classmenu.enummenuitemflags.menuitem_disabled
        End If

        ' Example: a user whose rights hold only the maintenance bit gives (rights And (cfg Or
        ' data)) = 0, so item 2 is disabled while item 3 stays enabled.
        If (globals.users.member(globals.users.loggedin).rights And (classusers.enumrights.digipolcfgfunctions Or _
            classusers.enumrights.digipoldatafunctions)) = 0 Then
            globals.menus.item(2).flags = globals.menus.item(2).flags Or classmenu.enummenuitemflags.menuitem_disabled
        End If

        If (globals.users.member(globals.users.loggedin).rights And classusers.enumrights.maintenance) = 0 Then
            globals.menus.item(3).flags = globals.menus.item(3).flags Or classmenu.enummenuitemflags.menuitem_disabled
        End If


        'Disable the instrument configuration menu if we are in the process of reading data.
        If globals.config.service.disablesetupwhenreading Then
            ' Stages 1 to 6 count as a read in progress; stage 0, or 7 and above, leaves the
            ' item's flags as they were.
            If modpolarimeter.digipolfullread.stage > 0 And _
                modpolarimeter.digipolfullread.stage < 7 Then
                globals.menus.item(2).flags = classmenu.enummenuitemflags.menuitem_disabled
            End If
        End If

        globals.globalheadercolour = colourandconnect.COLOUR_HEADER_DANGER

        UpdateMenuValues()
    End Sub

    Sub UpdateMenuValues()

    End Sub


    ''' <summary>
    ''' Stops the three periodic timers so no tick redraws, polls or exits while the form is
    ''' closing.
    ''' </summary>
    Private Sub frmMenu_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        timerRFID.Enabled = False
    End Sub

    ''' <summary>
    ''' Order matters: the items must exist before SetupForm uses globals.menus.count to hide boxes
    ''' and draw the buttons.
    ''' </summary>
    Private Sub frmMenu_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SetupMenuItems(True)

        SetupForm()

        lastkeydownobject = Nothing
        hiddenmenuswitch = False
        hiddenmenuentered = ""

        ' Two seconds of holding counts as a long press.
        timerButtonHeld.Interval = 2000

        timerRFID.Interval = 500
        timerRFID.Enabled = True

        globals.menus.setupIdleExit(timerIdleExit, 0)

    End Sub

    ''' <summary>
    ''' Lays out a column 480 pixels wide: the header at the top, seven item boxes 76 high starting
    ''' at y 94 and spaced 84 apart, the separator at 696, and quit and home side by side at 708.
    ''' </summary>
    Sub SetupForm()

        Dim i As Integer

        '-----------------------------
        'Position all the picture boxes
        '-----------------------------

        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        ' The tags -1 and -2 match the ids the handlers treat as quit and home, and the item tags
        ' 0 to 6 are the indexes the digit-key lookup compares against.
        picQuit.Tag = -1

        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2

        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)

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


        'Set the background colour
        Me.BackColor = globals.mainbackcolour
        picSeparator.BackColor = globals.separatorcolor

        picMenuItems.Clear()


        ' This picMenuItem List is just for event handling
        ' It does not matter if objects are added to it in any order
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        'Make the invalid ones invisible
        For i = 0 To picMenuItems.Count - 1
            ' Example: with count 5, boxes 0 to 4 show and boxes 5 and 6 are hidden; visibility is
            ' set only here, at load.
            picMenuItems(i).Visible = (i < globals.menus.count)
        Next

        globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)


        'Do first tick to instantly refresh the date
        timerUpdateHeader_Tick(New Object, New System.EventArgs)
        ' After the immediate first draw, the header refreshes once a second.
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True


    End Sub

    ''' <summary>
    ''' Builds a fresh bitmap at the box size on each call; the mouse handlers pass 2 on press and 1
    ''' on release.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)

        'Quit Button ----------------------------------

        Dim quitmenubutton As New Bitmap(picQuit.Width, picQuit.Height)
        globals.drawiconbutton(quitmenubutton, buttonstate, globals.lang.keyrefs(1), globals.MENUICONS_REDQUIT, True, globals.buttoncolouropt)
        picQuit.Image = quitmenubutton
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)

        'HOME Button -----------------------------------
        Dim homemenubutton As New Bitmap(picHome.Width, picHome.Height)
        globals.drawiconbutton(homemenubutton, buttonstate, globals.lang.keyrefs(35), globals.MENUICONS_HOME, True, globals.buttoncolouropt)
        picHome.Image = homemenubutton
    End Sub

    ''' <summary>
    ''' Starts the long-press timer for any button; an item either acts at once when valuetouched
    ''' reports a hit, marking the click as handled, or is simply drawn pressed, while quit and home
    ''' are only drawn pressed here and act on Click. The Escape key handler calls this with e set
    ''' to Nothing, which works only because the quit and home branches never read e.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown, picHome.MouseDown, _
                        picMenu6.MouseDown, picMenu5.MouseDown, picMenu4.MouseDown, picMenu3.MouseDown, _
                        picMenu2.MouseDown, picMenu1.MouseDown, picMenu0.MouseDown

        Dim buttonid As Integer = globals.menus.buttonid(sender)

        'show manually pressed infront of press() action:
        buttonheldobject = sender

        timerButtonHeld.Enabled = True
        globals.menus.kickIdleExit(timerIdleExit)
        noclickevent = False

        ' Id 99 falls outside the item, quit and home branches, so a press on it only starts the
        ' timers.
        If buttonid >= 0 And Not buttonid = 99 Then

            'press and draw as down
            If globals.menus.valuetouched(e.X, e.Y, sender, buttonid) Then
                MenuActions()
                noclickevent = True
            End If

            ' The item is drawn pressed even after MenuActions has already run for it.
            globals.menus.picMenuUpDown(sender, 2)
        ElseIf buttonid = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(2, picHome)
        End If

    End Sub


    ''' <summary>
    ''' Cancels the long press and draws the released look; the idle timer is stopped here and
    ''' re-armed only for item buttons.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQuit.MouseUp, picHome.MouseUp, _
        picMenu6.MouseUp, picMenu5.MouseUp, picMenu4.MouseUp, picMenu3.MouseUp, _
        picMenu2.MouseUp, picMenu1.MouseUp, picMenu0.MouseUp

        Dim buttonid As Integer = globals.menus.buttonid(sender)

        timerButtonHeld.Enabled = False
        timerIdleExit.Enabled = False

        If buttonid >= 0 And Not buttonid = 99 Then
            globals.menus.picMenuUpDown(sender, 1)
            globals.menus.kickIdleExit(timerIdleExit)
        ElseIf buttonid = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(1, picHome)
        End If


    End Sub

    ''' <summary>
    ''' Turns a click into an action on globals.menus: quit for -1, quit plus the homepress flag for
    ''' -2, select for an item id, and for 99 it resets curpos to 0 without acting. Nothing happens
    ''' when MouseDown, a hidden-code digit or the long-press tick has already handled the press.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQuit.Click, picHome.Click, _
                                                    picMenu6.Click, picMenu5.Click, picMenu4.Click, picMenu3.Click, _
                                                    picMenu2.Click, picMenu1.Click, picMenu0.Click


        If Not noclickevent Then

            timerButtonHeld.Enabled = False

            Dim buttonid As Integer = globals.menus.buttonid(sender)

            'set action status - if something is selected 
            'menus_menu flag wll become user selected 
            'menus_class  action now invoked

            If buttonid = -1 Then
                globals.menus.action = classmenu.menuaction.quit
            ElseIf buttonid = -2 Then
                globals.menus.action = classmenu.menuaction.quit
                globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf Not buttonid = 99 Then
                globals.menus.curpos = buttonid
                globals.menus.action = classmenu.menuaction.selected
            Else
                globals.menus.curpos = 0
                globals.menus.action = classmenu.menuaction.none
            End If

            If Not buttonid = 99 Then
                MenuActions()
            End If
            ' Any click breaks off a partly entered hidden code.
            hiddenmenuentered = ""

        End If

    End Sub

    ''' <summary>
    ''' Draws the header with the current menu title and puts the same bitmap object back into the
    ''' header box.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick

        colourandconnect.drawHeader(headerbitmap, globals.menus.title, False, False)

        'Assign the header to the picHeader
        picHeader.Image = headerbitmap

    End Sub

    ''' <summary>
    ''' Escape simulates a press on quit, or on home with Shift; digit keys 1 to 9 either preselect
    ''' an item for KeyUp to act on or, after a 9, collect the keyboard code. The actions themselves
    ''' run in menu_KeyUp.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown


        'prevents methods from accumulating (i.e. fire together several times)
        'Disable key event if the same key was pressed down the last time.
        If Not lastkeydownobject Is sender Then
            lastkeydownobject = sender 'Setup the next disable state, which disables until the same key is pressed

            timerIdleExit.Enabled = False

            '--------------------------------------------------------
            'No menu action taken apart from scrolling the menu needs to be completed
            'by the user.
            'Setup the exit menu item to take effect when the ON/MODE key is released,
            'i.e. we take action when the ON/MODE key is released.
            '--------------------------------------------------------
            globals.showcursor = True

            Select Case e.KeyCode
                Case Keys.Escape
                    If e.Shift Then
                        'In a cascade of menus, SHIFT-ESC should skip 
                        'all of them in one sweep and return directly to measurement display
                        picMenuItems_MouseDown(picHome, Nothing)
                    Else
                        'ESC button does not select but prepares to exit the menu
                        picMenuItems_MouseDown(picQuit, Nothing)
                    End If

                Case Keys.D1 To Keys.D9 '49 - 57
                    Dim p As PictureBox

                    If Not hiddenmenuswitch Then
                        ' When count is below 9, the selection branch below is skipped for key 9,
                        ' so it only starts the code and noclickevent stays True, which stops
                        ' KeyUp from acting.
                        If e.KeyCode = Keys.D9 Then
                            hiddenmenuswitch = True
                            hiddenmenuentered = "9"
                            noclickevent = True
                        End If

                        ' Example: key 3 gives 51 - 48 = 3; with count 5 this passes, curpos
                        ' becomes 3 - 1 = 2, and the box tagged 2 becomes buttonheldobject.
                        If (e.KeyCode - Keys.D0) <= globals.menus.count Then
                            timerButtonHeld.Enabled = True
                            noclickevent = False

                            ' we need to find the corresponding picture box for
                            ' the menu item
                            ' match to the menu item
                            '  this is necessary as not all keys are menu ones
                            ' sets buttonheldobject to appropriate picmenu in turn related to menu item
                            For Each p In picMenuItems
                                If p.Tag.ToString = (e.KeyCode - Keys.D1).ToString Then
                                    buttonheldobject = p
                                End If
                            Next

                            ' Digit n selects index n - 1, so key 1 selects the first item.
                            globals.menus.curpos = e.KeyCode - Keys.D1

                            globals.menus.action = classmenu.menuaction.selected  ' this allows the key up to action the menu item

                            ' Redraws so the newly selected item shows as current.
                            globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                        End If

                        'Type down the rest of the hidden menu code
                    Else
                        ' Chr of a D-key code is its digit character; for example, Keys.D2 is 50
                        ' and Chr(50) is "2".
                        hiddenmenuentered = hiddenmenuentered & Chr(e.KeyCode)
                        ' Keeps only the last four characters.
                        If hiddenmenuentered.Length > 4 Then hiddenmenuentered = hiddenmenuentered.Substring(1)

                        ' Each new digit must keep the buffer a prefix of the four-character
                        ' literal; any other digit ends code entry and clears the buffer, while a
                        ' prefix match suppresses the KeyUp action.
                        If Not hiddenmenuentered = "9129".Substring(0, hiddenmenuentered.Length) Then
                            hiddenmenuswitch = False
                            hiddenmenuentered = ""
                        Else
                            noclickevent = True
                        End If

                        ' A full match opens the service dialog directly, then either closes this
                        ' form if a quit flag was set or rebuilds and redraws the menu.
                        If hiddenmenuentered = "9129" Then
                            timerIdleExit.Enabled = False

                            frmMenuService.ShowDialog()

                            globals.menus.kickIdleExit(timerIdleExit)

                            If globals.menus.quittomeasurementdisplay Then
                                globals.menus.action = classmenu.menuaction.quit
                                DialogResult = Windows.Forms.DialogResult.OK
                            Else
                                SetupMenuItems()
                                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                                timerUpdateHeader_Tick(Nothing, Nothing)
                            End If
                            hiddenmenuentered = ""
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Carries out what KeyDown prepared, clears the repeat guard and re-arms the idle timer.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim lb As New MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        lastkeydownobject = Nothing
        globals.menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode

            Case Keys.Escape

                If e.Shift Then
                    ' Draws the home or quit button in its released look before acting; with Shift
                    ' the homepress flag is also set, as a home-button click does.
                    globals.drawmenuiconquitbutton(picHome, 14, globals.buttoncolouropt, 1, globals.menus.title, globals.ftmenubutton, 20)
                    globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
                Else
                    globals.drawmenuiconquitbutton(picQuit, 2, globals.buttoncolouropt, 1, globals.menus.title, globals.ftmenubutton, 20)
                End If

                globals.menus.action = classmenu.menuaction.quit

                MenuActions() 'one press releases the menu

            Case Keys.Enter


                ' Enter acts on the current item only when it is not disabled.
                If (globals.menus.item(globals.menus.curpos).flags And classmenu.enummenuitemflags.menuitem_disabled) = 0 Then
                    globals.menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left

                ' Left and right act only on items flagged as controls that are not disabled; the
                ' redraw afterwards shows the restored menu.
                If (globals.menus.item(globals.menus.curpos).flags And classmenu.enummenuitemflags.menuitem_control) <> 0 And _
                    Not ((globals.menus.item(globals.menus.curpos).flags And classmenu.enummenuitemflags.menuitem_disabled) <> 0) Then
                    globals.menus.action = classmenu.menuaction.left
                    MenuActions()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Right
                If (globals.menus.item(globals.menus.curpos).flags And classmenu.enummenuitemflags.menuitem_control) <> 0 And _
                    Not ((globals.menus.item(globals.menus.curpos).flags And classmenu.enummenuitemflags.menuitem_disabled) <> 0) Then
                    globals.menus.action = classmenu.menuaction.right
                    MenuActions()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Down
                globals.menus.Menu_Down()
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.Up
                globals.menus.Menu_Up()
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            ' This range includes D0, unlike KeyDown, and 0 always passes the count check;
            ' MenuActions then acts on whatever action and curpos KeyDown left, unless
            ' noclickevent marks the key as a hidden-code digit.
            Case Keys.D0 To Keys.D9
                If (e.KeyCode - Keys.D0) <= globals.menus.count And _
                    Not ((globals.menus.item(globals.menus.curpos).flags And classmenu.enummenuitemflags.menuitem_disabled) <> 0) Then
                    If Not noclickevent Then
                        timerButtonHeld.Enabled = False
                        MenuActions()
                    End If
                End If

        End Select
    End Sub


    ''' <summary>
    ''' A press held for two seconds is released in code and marked handled so its Click does not
    ''' act; item buttons 0 to 4 then append digits 1 to 5 to the code buffer, and any other button
    ''' clears it. Example: holding the second item appends "2".
    ''' </summary>
    Private Sub timerButtonHeld_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerButtonHeld.Tick
        Dim buttonidheld As Integer

        timerButtonHeld.Enabled = False
        timerIdleExit.Enabled = False

        'Simulate the mouse-up event
        picMenuItems_MouseUp(buttonheldobject, e)

        ' Keeps the Click that follows the real release from selecting the held item.
        noclickevent = True

        timerButtonHeld.Enabled = False

        buttonidheld = globals.menus.buttonid(buttonheldobject)

        If buttonidheld >= 0 And buttonidheld <= 4 Then
            hiddenmenuentered = hiddenmenuentered & (buttonidheld + 1).ToString

            If hiddenmenuentered.Length > 4 Then hiddenmenuentered = hiddenmenuentered.Substring(1)

            If hiddenmenuentered = HIDDENMENUPASSWORD Then
                timerUpdateHeader.Enabled = False
                timerIdleExit.Enabled = False

                frmMenuService.ShowDialog()

                If globals.menus.quittomeasurementdisplay Then
                    globals.menus.action = classmenu.menuaction.quit
                    DialogResult = Windows.Forms.DialogResult.OK
                Else
                    SetupMenuItems()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                    ' Restarts the header timer that was stopped before the dialog.
                    timerUpdateHeader.Enabled = True
                End If

                hiddenmenuentered = ""
            End If
        Else
            hiddenmenuentered = ""
        End If

        globals.menus.kickIdleExit(timerIdleExit)

    End Sub

    ''' <summary>
    ''' After globals.menus.actionIdleExit, simulates a home click; noclickevent is cleared first so
    ''' the click is not suppressed, and the home branch sets quit with the homepress flag.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick

        globals.menus.actionIdleExit(timerIdleExit)

        noclickevent = False
        picMenuItems_Click(picHome, Nothing)

    End Sub

    ''' <summary>
    ''' Every 500 ms reads a tag; when the tag's looked-up id minus one equals USER_ENGINEER, the
    ''' service menu opens, and afterwards this form either closes for a quit or rebuilds and
    ''' re-arms its timers.
    ''' </summary>
    Private Sub timerRFID_Tick() Handles timerRFID.Tick

        Dim tag As String = ""
        Dim id As Integer = 0

        If ftdi.ReadRFID(ftdi_rfid_handle, tag) Then

            globals.users.findtagid(tag, id)

            If id - 1 = globals.USER_ENGINEER Then 'Access level 2 logout

                Dim oldlog As Integer = globals.users.loggedin

                ' Forms timers keep firing while a modal dialog runs its message loop, so they are
                ' stopped to keep another tag read from opening a second dialog and to keep the
                ' idle exit from firing behind it.
                timerRFID.Enabled = False
                timerIdleExit.Enabled = False
                timerUpdateHeader.Enabled = False

                frmMenuService.ShowDialog()

                ' Whoever the service dialog left logged in is replaced by the user logged in
                ' before it opened, so the menu is rebuilt with that user's rights.
                globals.users.loggedin = oldlog


                If globals.menus.quittomeasurementdisplay Then
                    globals.menus.action = classmenu.menuaction.quit
                    DialogResult = Windows.Forms.DialogResult.OK
                Else
                    SetupMenuItems()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

                    timerUpdateHeader.Enabled = True
                    timerRFID.Enabled = True
                    globals.menus.kickIdleExit(timerIdleExit)
                End If
            End If
        End If
    End Sub
End Class
