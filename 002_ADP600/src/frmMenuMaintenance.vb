''' <summary>
''' Runs the maintenance menu: a header, up to seven menu rows and Quit/Home buttons, all created in
''' code and drawn and hit-tested through the shared menus object. Touch and key handlers turn a
''' press into menus.curpos and menus.action, and MenuActions then sends the chosen row to a dialog,
''' the lamp-change routine, the software update or the file browser. MenuActions backs up the
''' shared menu state first and restores it on return. Three timers share the form's fields: a
''' one-second header clock, an idle timer that acts like a Home press, and a two-second
''' press-and-hold timer. Held rows 1–5, or a digit-key sequence started with 9, build a code that
''' opens the diagnostics dialog. Every action ends in one of two ways: DialogResult is set to close
''' the form, or the menu is rebuilt and redrawn and the timers are re-armed.
''' </summary>
Public Class frmMenuMaintenance
    'the hidden menu password is entered with the buttons (1 - 5)
    Private Const HIDDENMENUPASSWORD As String = "4144"
    ''' <summary>
    ''' Rolling buffer of the latest hidden-menu digits, kept to four characters by dropping the
    ''' oldest. It is cleared by an ordinary click, by a wrong digit, by holding a non-numbered
    ''' button, and after the diagnostics dialog opens.
    ''' </summary>
    Private hiddenmenuentered As String = ""
    ''' <summary>
    ''' Set when the 9 key is pressed. While it is true, digit keys are checked against the keyboard
    ''' sequence instead of selecting menu rows. It is cleared when a digit breaks that sequence.
    ''' </summary>
    Private hiddenmenuswitch As Boolean = False

    'timers
    Private WithEvents timerButtonHeld As New Timer '2 seconds hold - switch to hidden menu

    ''' <summary>
    ''' The control last pressed, by touch or by digit key. timerButtonHeld_Tick uses it to redraw
    ''' the button as released and to choose the digit to append.
    ''' </summary>
    Private buttonheldobject As Object
    ''' <summary>
    ''' Auto-repeat guard: menu_KeyDown ignores further KeyDown events from the same sender until
    ''' menu_KeyUp or MenuActions sets this back to Nothing.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' When True, picMenuItems_Click returns at once. It is set when a touch has already acted
    ''' through valuetouched, when the hold timer fired, or while hidden-sequence keys are typed, so
    ''' that the release does not also select a row.
    ''' </summary>
    Private noclickevent As Boolean

    Private WithEvents timerUpdateHeader As New Timer 'small one second timer to update the clock at the top
    Private WithEvents timerIdleExit As New Timer 'timer to detect when idle for some time.

    'menu backup
    Private picMenuItems As New List(Of PictureBox)  'collection of picture box's for quick menu
    ''' <summary>
    ''' Snapshot of the shared menus state, taken at the start of MenuActions. Dialogs opened from
    ''' here can reuse and overwrite menus, and restorefrom puts it back when this form stays open.
    ''' </summary>
    Private backupmenus As New classmenu

    'header bitmap - need to store so can redraw header if removing press and hold box/displaying alpha control
    Private headerbitmap As Bitmap = New Bitmap(480, 78)

    ''' <summary>
    ''' These controls are placed and added to the form in SetupForm. The Tags set there (-1 Quit,
    ''' -2 Home, 0–6 for the rows) match the ids the event handlers test.
    ''' </summary>
    Friend WithEvents picHeader As New PictureBox
    Friend WithEvents picQuit As New PictureBox
    Friend WithEvents picHome As New PictureBox
    Friend WithEvents picSeparator As New PictureBox
    Friend WithEvents picMenu0 As New PictureBox
    Friend WithEvents picMenu1 As New PictureBox
    Friend WithEvents picMenu2 As New PictureBox
    Friend WithEvents picMenu3 As New PictureBox
    Friend WithEvents picMenu4 As New PictureBox
    Friend WithEvents picMenu5 As New PictureBox
    Friend WithEvents picMenu6 As New PictureBox

    ''' <summary>
    ''' Central dispatcher, run after a handler has set menus.action and menus.curpos. It acts on
    ''' the selected row by its display name, then either closes the form (quit requested) or
    ''' restores, rebuilds and redraws the menu. On the redraw path it also restarts the header and
    ''' idle timers.
    ''' </summary>
    Private Sub MenuActions()

        ' Button result of the lamp-information popup. The lamp loop keeps reshowing the popup
        ' until this equals 32 or a quit to the measurement display is flagged.
        Dim popupresult As Integer

        'Disable the update header and the idle timer temorarily unless we come back to the display.
        'the update header was being called before the form completed closing if the message below replaced the colour selection dialog too quickly
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        ' Cleared so the next KeyDown on this form passes the repeat guard in menu_KeyDown, even
        ' if a dialog opened here received the matching KeyUp.
        lastkeydownobject = Nothing

        'backup the menu's before executing any action
        menus.backupto(backupmenus)

        ' Rows are matched by display name against language strings. The lang.names indices in
        ' these cases must stay the same as those used in SetupMenuItems, or the row does nothing
        ' when chosen.
        If menus.action = classmenu.menuaction.selected Then

            'check which item was selected
            Select Case menus.item(menus.curpos).name

                Case lang.names(289)  'service
                    ' Set before ShowDialog so the service form opens in its non-standby mode.
                    frmMenuMaintenanceService.standbymode = False
                    frmMenuMaintenanceService.ShowDialog()

                Case lang.names(432)  'backup & restore
                    frmMenuMaintenanceBackup.ShowDialog()

                Case lang.names(238)  'clean screen
                    frmMenuMaintenanceCleanscreen.ShowDialog()

                Case lang.names(239)  'replace polarimeter lamp
                    digipol.LampOffOn(1)

                    ' Shows lamp run time and last change details. Pressing button 1 and then
                    ' answering Yes logs the old hours, zeroes the counter and stamps the change
                    ' time. The loop repeats so the updated figures are shown again.
                    Do
                        Dim sb As New Text.StringBuilder
                        ' Format placeholders: {0} gets the stored change details and {1} the
                        ' current lamp hours.
                        sb.AppendFormat(lang.dialogsnext(254, 4), usagetimers.lampchangedetails, usagetimers.lamphours.ToString)
                        popupresult = msgpopup.showdialog(lang.names(239), sb.ToString, lang.names(240), 1, False, False, False, False, False, True)

                        If popupresult = 1 Then
                            If msgpopup.showdialog(lang.names(239), lang.dialogsnext(252, 1), lang.keyrefsmuli(18, 19), classmsgpopup.buttontypes.YesNo, False, False, False, False, False, True) = 1 Then
                                ' The old hours are logged here because lampmins is zeroed on the
                                ' next line.
                                syslog.add(classsyslog.types.servicemaint, "Lamp changed, previous lamp run time of " & usagetimers.lamphours.ToString & " hours.")
                                usagetimers.lampmins = 0
                                Dim setDate As Date = Now
                                ' The stamp is the current date in the configured format followed
                                ' by 24-hour time, for example "<date> 14:05". save() then
                                ' persists it together with the zeroed minutes.
                                usagetimers.lampchangedetails = setDate.ToString(config.datetime.currentdateformat) & " " & setDate.ToString("HH:mm")
                                usagetimers.save()
                                ' Only when automatic calibration is configured (non-zero) is
                                ' autozero given the value 11, which per its comment forces a
                                ' fresh background reading on the next average.
                                If config.service.autocalib <> 0 Then
                                    optics.autozero = 11 'set this flag to take a new background reading on next average as a status check
                                End If
                            End If
                        End If
                    Loop Until popupresult = 32 Or menus.quittomeasurementdisplay

                Case lang.names(220)  'Software Update
                    updatesoftware()

                ' Matched by a literal English name, not a lang entry.
                Case "File Explorer"  'file explorer
                    FileExplorer()
            End Select

            'reset on selection
            menus.action = classmenu.menuaction.none

        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            ' left/right action
            Dim item As String = menus.item(menus.curpos).name

            'reset the buttons
            menus.action = classmenu.menuaction.none
        End If

        'if quit from any actions then close down the form - if called from main display, til shutdow
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            ' Forces the quit action even when only quittomeasurementdisplay was set, so callers
            ' see a quit. Setting DialogResult closes this modal form.
            menus.action = classmenu.menuaction.quit
            DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            ' setup and redraw the headers and buttons.
            'reset the menu items to the backup if not quitting out.
            menus.action = classmenu.menuaction.none
            ' Undoes any changes nested dialogs made to the shared menus. SetupMenuItems then
            ' reloads this form's items, which also puts the cursor back on the first row.
            menus.restorefrom(backupmenus)

            Me.SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            ' Called directly so the header is repainted at once rather than on the next
            ' one-second tick.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            ' Restarts the idle countdown that was disabled at the top of this method.
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' Loads the five rows in a fixed order. That order is also the digit-key mapping: key 1 is row
    ''' 0 (service), key 5 is row 4 (software update). The init argument is not read. Resetting
    ''' toppos and curpos means every return from an action starts back on the first row.
    ''' </summary>
    Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        menus.title = lang.titles(56)
        menus.item(0).setup(lang.names(289), 0, "", 0)
        menus.item(1).setup(lang.names(239), 0, "", 0)
        menus.item(2).setup(lang.names(432), 0, "", 0)
        menus.item(3).setup(lang.names(238), 0, "", 0)
        menus.item(4).setup(lang.names(220), 0, "", 0)
        ' With five items, SetupForm hides rows 5 and 6, and only digit keys 1–5 select anything.
        menus.count = 5
        menus.action = classmenu.menuaction.none
        menus.toppos = 0
        menus.curpos = 0
        globalheadericon = 6
        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Greys the software-update row unless usbdisk reports an available update. This is re-checked
    ''' on load and after every action, because SetupMenuItems calls it each time.
    ''' </summary>
    Sub UpdateMenuValues()

        If Not usbdisk.updateavailable Then
            menus.item(4).flags = classmenu.itemflags.greyed
        Else
            menus.item(4).flags = 0
        End If
    End Sub

    ''' <summary>
    ''' Stops both timers so their Tick handlers do not redraw the header or fire an idle Home press
    ''' while the form is closing.
    ''' </summary>
    Private Sub frmMenuMaintenance_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' Order matters: SetupMenuItems must run before SetupForm, because SetupForm uses menus.count
    ''' to hide rows and draws the buttons from the items. Clearing the hidden-menu state here means
    ''' every opening starts a fresh code entry.
    ''' </summary>
    Private Sub frmMenuMaintenance_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        picPopup.Visible = False
        Me.SetupMenuItems(True)
        Me.SetupForm()
        lastkeydownobject = Nothing
        hiddenmenuswitch = False
        hiddenmenuentered = ""
        'sets the time an item needs to be held for before switching to the hidden menu.
        timerButtonHeld.Interval = 2000
        ' Arms the idle timer through the shared menus helper; timerIdleExit_Tick handles the
        ' timeout.
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub


    ''' <summary>
    ''' Fixed layout for a 480-pixel-wide screen. The rows are 76 high with an 84-pixel pitch from
    ''' y=94 (94, 178, ... 598). The separator sits at y=696, and Quit and Home are 216 wide at
    ''' y=708.
    ''' </summary>
    Sub SetupForm()
        'setup the form

        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        ' The negative Tags mark Quit (-1) and Home (-2). The handlers branch on these ids, while
        ' rows use 0 and up.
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


        ' The header is added first and the buttons last; the positions do not overlap.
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


        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        'addto the collection of pictureboxs
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        'make non visible if they are
        For c As Integer = 0 To picMenuItems.Count - 1
            ' Example: with menus.count = 5, indices 0–4 become visible and 5–6 hidden.
            picMenuItems(c).Visible = c < menus.count
        Next

        'draw menu button and header
        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        ' Called directly to paint the header before the first tick. The handler ignores its
        ' arguments, so any values work; the timer then repeats every 1000 ms.
        timerUpdateHeader_Tick(New Object(), New EventArgs())
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    ''' <summary>
    ''' Draws the Quit button into a fresh bitmap the size of the control and passes it to
    ''' menus.showimage. buttonstate 2 is used from MouseDown (pressed) and 1 from MouseUp
    ''' (released).
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)

        'make bitmap same size as control
        Dim bitmapButton As Bitmap = New Bitmap(picQuit.Width, picQuit.Height)
        Dim graphics As Graphics = graphics.FromImage(bitmapButton)

        drawiconbutton(bitmapButton, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        graphics.Dispose()

        menus.showimage(picQuit, bitmapButton)
    End Sub

    ''' <summary>
    ''' Same as updateQuitButton but with the Home label and icon; states 2 and 1 again mean pressed
    ''' and released.
    ''' </summary>
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)

        'make bitmap same size as control
        Dim bitmapButton As Bitmap = New Bitmap(picHome.Width, picHome.Height)
        Dim graphics As Graphics = graphics.FromImage(bitmapButton)

        drawiconbutton(bitmapButton, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        graphics.Dispose()

        menus.showimage(picHome, bitmapButton)
    End Sub

    ''' <summary>
    ''' Every press, including Quit and Home, starts the two-second hold timer and restarts the idle
    ''' countdown. For a row, valuetouched may act straight away (drag/value touch), in which case
    ''' MenuActions runs now and the later Click is suppressed. The row is then drawn pressed.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, _
                                                                                                                      picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, _
                                                                                                                      picMenu6.MouseDown, _
                                                                                                                      picHome.MouseDown, picQuit.MouseDown

        Dim buttonid As Integer
        ' Ids 0 and up, except 99, are menu rows; -1 and -2 are Quit and Home.
        buttonid = menus.buttonid(sender)

        buttonheldobject = sender
        ' If the press lasts 2000 ms, timerButtonHeld_Tick fires. A Click within that time
        ' disables the timer, so a short press counts as a selection rather than a hold.
        timerButtonHeld.Enabled = True
        menus.kickIdleExit(timerIdleExit)
        'allow click events
        noclickevent = False

        If buttonid >= 0 And buttonid <> 99 Then
            'alow drag action
            If menus.valuetouched(e.X, e.Y, sender, buttonid) Then
                Me.MenuActions()
                noclickevent = True
            End If

            menus.picMenuUpDown(CType(sender, PictureBox), 2) 'down

        ElseIf buttonid = -1 Then
            'quit
            updateQuitButton(2, picQuit)
        ElseIf buttonid = -2 Then
            'home
            updateHomeButton(2, picHome)
        End If

    End Sub


    ''' <summary>
    ''' Only redraws the released state and restarts the idle countdown for rows. Selection itself
    ''' happens in picMenuItems_Click, which the control raises after the button is released.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, _
                                                                                                                picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, _
                                                                                                                picMenu6.MouseUp, _
                                                                                                                picHome.MouseUp, picQuit.MouseUp

        Dim buttonid As Integer
        buttonid = menus.buttonid(sender)

        ' The idle timer is disabled for every release but restarted only for rows. For Quit/Home,
        ' the following Click either closes the form or MenuActions re-arms it.
        timerIdleExit.Enabled = False

        If buttonid >= 0 And buttonid <> 99 Then
            'select action
            menus.picMenuUpDown(CType(sender, PictureBox), 1) 'up
            menus.kickIdleExit(timerIdleExit)
        ElseIf buttonid = -1 Then
            'quit
            updateQuitButton(1, picQuit)
        ElseIf buttonid = -2 Then
            'home
            updateHomeButton(1, picHome)
        End If
    End Sub


    ''' <summary>
    ''' Turns a finished press into a menu action. Quit sets the quit action. Home also ORs the
    ''' homepress bit into quittomeasurementdisplay, keeping any bits already set. A row sets curpos
    ''' and the selected action. MenuActions then runs, except for id 99.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, _
                                                                                                picMenu3.Click, picMenu4.Click, picMenu5.Click, _
                                                                                                picMenu6.Click, _
                                                                                                picHome.Click, picQuit.Click


        ' Skips the click after a hold timeout, a value touch or hidden-sequence key entry, so one
        ' press never both holds and selects.
        If noclickevent Then Exit Sub


        ' Stopping the hold timer here is what makes a short press a click instead of a hold.
        timerButtonHeld.Enabled = False


        Dim buttonid As Integer
        buttonid = menus.buttonid(sender)

        'quit
        If buttonid = -1 Then
            menus.action = classmenu.menuaction.quit
        ElseIf buttonid = -2 Then
            'home - exit to home screen
            menus.action = classmenu.menuaction.quit
            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        ElseIf buttonid <> 99 Then
            menus.curpos = buttonid
            menus.action = classmenu.menuaction.selected
        Else
            ' Id 99 resets the cursor with no action, and MenuActions is skipped below.
            menus.curpos = 0
            menus.action = classmenu.menuaction.none
        End If

        If buttonid <> 99 Then
            MenuActions()
        End If

        ' Any ordinary click breaks a hold sequence, so the code must be entered with holds only.
        hiddenmenuentered = ""

    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        'draw the header logo and text
        'redraws the header, clears the alpha from the title if used &  removes press and hold boxex

        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap

    End Sub

    ''' <summary>
    ''' Keyboard emulation of the touch buttons. KeyDown only prepares: it draws a press, selects a
    ''' row or collects hidden-sequence digits. menu_KeyUp performs the action. Keys 1–9 select row
    ''' key-1 when that is within menus.count, and 9 enters hidden-sequence mode.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Auto-repeat produces repeated KeyDown events from the same sender. Only the first one is
        ' handled until KeyUp clears lastkeydownobject.
        If lastkeydownobject Is sender Then Exit Sub

        lastkeydownobject = sender
        timerIdleExit.Enabled = False

        showcursor = True

        ' called whever the keyboard is used. (mostly for windows pocket pc and testing pourposes
        Select Case e.KeyCode

            'exit esc, quit shift, home
            Case Keys.Escape
                ' Shift+Escape presses Home and Escape alone presses Quit. The click itself comes
                ' from menu_KeyUp.
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                Else
                    'This is the fault as clicking and holding is propagating onto the buttonheld timer.
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))

                End If

            Case Keys.D1 To Keys.D9

                If Not hiddenmenuswitch Then

                    ' With five rows, 9 never selects a row (9 > 5), so it only starts sequence
                    ' mode. Its click is suppressed.
                    If e.KeyCode = Keys.D9 Then
                        'hidden menu
                        hiddenmenuswitch = True
                        hiddenmenuentered = "9"

                        'stop menu action
                        noclickevent = True
                    End If

                    ' Subtracting Keys.D0 gives the digit, for example D3 gives 3. Since 3 <= 5,
                    ' row index 2 is selected.
                    If e.KeyCode - Keys.D0 <= menus.count Then


                        'if press and hold then connected to the timer
                        timerButtonHeld.Enabled = True
                        noclickevent = False

                        'get the item that is selected.
                        For Each PictureBox As PictureBox In picMenuItems
                            ' Tags are compared as strings: for D3, (D3 - D1) is 2, matching
                            ' picMenu2's Tag "2", and that box becomes the held object.
                            If PictureBox.Tag.ToString = (e.KeyCode - Keys.D1).ToString Then
                                buttonheldobject = PictureBox
                            End If

                        Next
                        ' Zero-based cursor: key 1 gives curpos 0. The selected action is set now
                        ' but MenuActions runs on KeyUp.
                        menus.curpos = e.KeyCode - Keys.D1
                        menus.action = classmenu.menuaction.selected
                        ' Redrawn so the highlighted row follows the key before the action runs.
                        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

                    End If

                Else

                    'entering password for hidden menu
                    hiddenmenuentered = hiddenmenuentered & Chr(e.KeyCode)

                    'make sure only four characters
                    If hiddenmenuentered.Length > 4 Then hiddenmenuentered = hiddenmenuentered.Substring(1, 4)

                    ' Keys.D0–D9 have the same codes as the characters "0"–"9", so Chr gives the
                    ' typed digit. The buffer must stay a prefix of the fixed sequence: any wrong
                    ' digit leaves sequence mode and clears it, while a correct one suppresses the
                    ' row click.
                    If hiddenmenuentered <> "9414".Substring(0, hiddenmenuentered.Length) Then
                        hiddenmenuswitch = False
                        hiddenmenuentered = ""
                    Else
                        'stop menu action
                        noclickevent = True
                    End If

                    ' The full sequence opens diagnostics. Afterwards the form closes if a quit
                    ' was flagged, otherwise the menu is rebuilt and redrawn.
                    If hiddenmenuentered = "9414" Then

                        'show the hidden menu.

                        'show diag
                        frmMenuMaintenanceDiagnostics.ShowDialog()

                        'check for quit
                        If menus.quittomeasurementdisplay Then
                            menus.action = classmenu.menuaction.quit
                            DialogResult = System.Windows.Forms.DialogResult.OK
                        Else
                            ' The diagnostics form may reuse menus, so this form's items are
                            ' reloaded before redrawing.
                            SetupMenuItems(False)
                            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                            timerUpdateHeader_Tick(Nothing, Nothing)
                        End If
                        hiddenmenuentered = ""

                    End If

                End If
        End Select

    End Sub

    ''' <summary>
    ''' Performs keyboard actions on release. Escape clicks Quit or Home. Enter runs the current row
    ''' unless it is greyed. Left/Right run only for rows flagged valueadjust and not greyed.
    ''' Up/Down move the cursor. Digits run MenuActions with the cursor and action KeyDown set.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim me_MouseEventArgs As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        ' called when the keyboard is released. (mostly for windows ppc and testing
        lastkeydownobject = Nothing

        ' Restarts the idle countdown that menu_KeyDown disabled.
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode

            'exit esc, quit shift, home
            Case Keys.Escape
                If e.Shift Then
                    ' picMenuItems_Click ignores its EventArgs, so Nothing is passed.
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If


            Case Keys.Enter
                'if not greyed
                If (menus.item(menus.curpos).flags And classmenu.itemflags.greyed) = 0 Then
                    'action it with the menuaction.selected since it's just a simple button.
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                'if it allows value/actuion enabled and not greyed
                If (menus.item(menus.curpos).flags And classmenu.itemflags.valueadjust) <> 0 And (menus.item(menus.curpos).flags And classmenu.itemflags.greyed) = 0 Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Right
                'if not greyed/value
                If (menus.item(menus.curpos).flags And classmenu.itemflags.valueadjust) <> 0 And (menus.item(menus.curpos).flags And classmenu.itemflags.greyed) = 0 Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Down
                ' Menu_Down moves the cursor; the buttons are redrawn to show it.
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            ' The greyed test uses menus.curpos as KeyDown set it. For example, key 5 selects the
            ' software-update row, and nothing runs if no update is available.
            Case Keys.D0 To Keys.D9
                'f not greyed
                If e.KeyCode - Keys.D0 <= menus.count And (menus.item(menus.curpos).flags And classmenu.itemflags.greyed) = 0 Then
                    MenuActions()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' On idle timeout, menus.actionIdleExit handles the timer and the form then behaves as if Home
    ''' were clicked. noclickevent is cleared first so that Click is not skipped.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)

        noclickevent = False
        ' Home sets quit and the homepress bit, so MenuActions closes the form.
        picMenuItems_Click(picHome, Nothing)

    End Sub


    ''' <summary>
    ''' Fires when a press lasts 2000 ms. It releases the button visually, suppresses the Click, and
    ''' records a digit for rows 0–4 (row index + 1): holding row 0 appends "1", holding row 3
    ''' appends "4".
    ''' </summary>
    Private Sub timerButtonHeld_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerButtonHeld.Tick
        'disable the press and hold timer
        Me.timerButtonHeld.Enabled = False
        ' If checking for buttonheld and not hold then we need to disable timer too
        Me.picMenuItems_MouseUp(buttonheldobject, e)

        'stop menu action
        noclickevent = True

        ' buttonheldobject is the last control pressed by touch or digit key.
        Dim buttonid As Integer = menus.buttonid(buttonheldobject)

        'buttonid is only within 0 and 4 to allow the buttons 1-5 to be used to access the hidden menu
        If buttonid >= 0 And buttonid <= 4 Then
            'hidden menu
            hiddenmenuentered &= (buttonid + 1).ToString
            'make sure only four characters
            If hiddenmenuentered.Length > 4 Then hiddenmenuentered = hiddenmenuentered.Substring(1, 4)

            ' The buffer keeps only the last four held digits. Extra holds before a correct run of
            ' four therefore do not matter, since the oldest digits are dropped.
            If hiddenmenuentered = HIDDENMENUPASSWORD Then

                'show the hidden menu.
                Me.timerUpdateHeader.Enabled = False
                ' Both timers are stopped while the modal diagnostics dialog is open.
                Me.timerIdleExit.Enabled = False

                'show diag
                frmMenuMaintenanceDiagnostics.ShowDialog()

                'check for quit
                If menus.quittomeasurementdisplay Then
                    menus.action = classmenu.menuaction.quit
                    DialogResult = System.Windows.Forms.DialogResult.OK
                Else
                    SetupMenuItems(False)
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                    ' The header timer is re-enabled only when this form stays open. The header is
                    ' then repainted on the next tick.
                    timerUpdateHeader.Enabled = True
                End If
                hiddenmenuentered = ""
            End If
        Else
            ' Holding Quit, Home or any other control resets the code.
            hiddenmenuentered = ""
        End If

        ' The idle countdown is restarted in every branch, including after a quit.
        menus.kickIdleExit(timerIdleExit)
    End Sub

    'function to update software
    Private Function updatesoftware() As Boolean

        ' Returns False when no single USB disk is found, when the user declines, or when the copy
        ' fails. On the success path the application exits, so MenuActions ignores the result.
        Dim usbdiskpath As String = ""
        Dim fileaddress As String
        Dim dialogstring As String
        updatesoftware = True

        'check if usb disk connected & available with an update
        If usbdisk.singleusbdiskname(usbdiskpath) Then
            ' Reads the update description from the Update folder on the detected drive. Only its
            ' first line is shown and logged.
            Dim myfile As New System.IO.StreamReader(usbdiskpath & "\Update\_description.dat")
            fileaddress = myfile.ReadToEnd
            myfile.Close()
            ' Split(vbCr)(0) keeps the text before the first carriage return, or the whole text if
            ' there is none.
            dialogstring = lang.dialogsnext(239, 1) & vbCr & vbCr & fileaddress.Split(vbCr)(0)

            ' A result of 1 is treated as the Yes answer; anything else takes the decline branch.
            If msgpopup.showdialog(lang.names(220), dialogstring, lang.keyrefsmuli(18, 19), 9, False, False, False, False, False, True) = 1 Then

                syslog.add(classsyslog.types.servicemaint, "Software update started (" & fileaddress.Split(vbCr)(0) & ").")

                picPopup.Visible = True
                ' The popup stays visible while the folder is copied and is hidden again only on
                ' failure.
                drawPopupPicBox(picPopup, lang.dialogs(242), ftmenubutton)

                'copy the files from the usb disk
                If Not usbdisk.updatesoftwarecopyfolder(New System.IO.DirectoryInfo(usbdiskpath & "\Update")) Then
                    ' A failed copy hides the progress popup, shows an error and leaves the
                    ' program running.
                    picPopup.Visible = False
                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(282), "", 9, False, False, False, False, False, True)
                    Return False
                End If

                'run the software update programme
                Process.Start("\SDMemory\Tools\Software Update.exe", "")

                'quickly end the remote control
                If Not process_remotedisp Is Nothing Then
                    ' The remote display process is killed and waited for, then the reference is
                    ' cleared so nothing uses the old process object.
                    If Not process_remotedisp.HasExited Then
                        process_remotedisp.Kill()
                        process_remotedisp.WaitForExit()
                    End If
                    process_remotedisp = Nothing
                End If

                'shut this program down.
                menus.quittomeasurementdisplay = 255
                ' quittomeasurementdisplay was set to 255 just above, so every check on it reads
                ' as a quit, and dontshutdown is set before Application.Exit ends the program.
                dontshutdown = True
                Application.Exit()
            Else
                'user declined to update
                updatesoftware = False
            End If
        Else
            'no usb storage detected
            updatesoftware = False
        End If
    End Function

    ''' <summary>
    ''' A loop-driven file browser built on the shared alist dialog. Each pass rebuilds the list for
    ''' the current state, shows it, acts on the result and repeats until alist reports quit. State
    ''' kept between passes is the current folder, its depth, whether it is internal storage, and a
    ''' pending copy or move.
    ''' </summary>
    Private Sub FileExplorer()

        'file browser logic
        Dim UsbstorageAvailible As Boolean = (usbdisk.noofusbdisks(True) = 1)

        ' Nothing while at the root list (pathdepth 0); it is set when a storage entry is chosen.
        Dim CurDir As System.IO.DirectoryInfo = Nothing
        Dim subdirs As System.IO.DirectoryInfo() = Nothing
        Dim curfiles As System.IO.FileInfo() = Nothing

        Dim foldertocopy As String = ""

        Dim usbfolder As String = ""
        ' 0 is the root list, 1 a storage root, and higher values are subfolders. The Parent row
        ' decrements it, so Parent at depth 1 returns to the root list.
        Dim pathdepth As Integer = 0
        Dim inmyinstruments As Boolean = False
        ' Pending paste operation: 0 none, 1 copy, 2 move. moveitem holds the file.
        Dim listitemtomove As Byte = 0
        Dim moveitem As System.IO.FileInfo = Nothing

        ' Errors from any operation in a pass are shown once, at the end of that pass.
        Dim ErrorMessage As String = ""

        Do

            ' The shared list is reset each pass, because a file's submenu reuses the same alist.
            alist.items.Clear()
            alist.curpos = 0
            alist.action = classalist.actionresult.none
            ' allowhold is set before the browse dialog and set to 0 right after it, so it applies
            ' only to the browse list. There a held row comes back as actionresult.held, which
            ' deletes a folder.
            alist.allowhold = 255

            ' Option A is always New Folder. Option B offers Paste only while a copy or move is
            ' pending.
            alist.optAsetup("New Folder", 0, "N", True)

            If listitemtomove <> 0 Then
                alist.optBsetup("Paste " & moveitem.Name, 0, "P", True)
            Else
                alist.optBsetup("", 0, "", False)
            End If

            If pathdepth = 0 Then
                'top level
                alist.title = "My Instrument"

                ' At the root both options are blanked, so no folder can be created or file pasted
                ' there.
                alist.optAsetup("", 0, "", False)
                alist.optBsetup("", 0, "", False)

                alist.items.Add(New classalist.classitem("<Internal Storage>", buttoncolouropt, 0))
                ' singleusbdiskname fills usbfolder with the drive path, which is used when the
                ' USB entry is picked.
                If UsbstorageAvailible Then
                    Call usbdisk.singleusbdiskname(usbfolder)
                    alist.items.Add(New classalist.classitem("<USB Storage>", buttoncolouropt, 0))
                End If

            Else

                If pathdepth = 1 Then
                    If inmyinstruments Then
                        alist.title = "Internal Storage"
                    Else
                        alist.title = "USB Storage"
                    End If
                Else
                    ' Below a storage root the title is the current folder's name.
                    alist.title = CurDir.Name
                End If

                'get subdirectories
                subdirs = CurDir.GetDirectories()

                'and the files
                curfiles = CurDir.GetFiles()

                ' List layout: index 0 is Parent, 1..n the subfolders, then the files. For
                ' example, with 2 subfolders, index 3 is the first file (3 - 2 - 1 = 0).
                alist.items.Add(New classalist.classitem("[..] Parent", buttoncolouropt, 0))

                For c As Integer = 0 To subdirs.Length - 1
                    alist.items.Add(New classalist.classitem("[" & subdirs(c).ToString & "]", buttoncolouropt, 0))
                Next

                ' Files are left out while a paste is pending, so only folders can be browsed as
                ' targets.
                If listitemtomove = 0 Then
                    For c As Integer = 0 To curfiles.Length - 1
                        alist.items.Add(New classalist.classitem(curfiles(c).ToString, buttoncolouropt, 0))
                    Next
                End If

            End If

            'show the dialog
            alist.showoptdialog("", "", False, False)

            ' Reset straight after the browse dialog so the file submenu shown later in this pass
            ' does not allow holds.
            alist.allowhold = 0

            'actions
            If alist.action = classalist.actionresult.selected Or alist.action = classalist.actionresult.optA Or alist.action = classalist.actionresult.optB Or alist.action = classalist.actionresult.held Then

                'new dir
                If pathdepth = 0 Then
                    ' At the root, row 0 is internal storage and any other row is the USB drive.
                    If alist.curpos = 0 Then
                        CurDir = New System.IO.DirectoryInfo("\SDMemory\ADP600\User\")
                        inmyinstruments = True
                    Else
                        CurDir = New System.IO.DirectoryInfo(usbfolder)
                        inmyinstruments = False
                    End If
                    pathdepth = 1
                ElseIf alist.action = classalist.actionresult.optA Then
                    'create new directory

                    'enter the details
                    alphain.title = "New Folder"
                    alphain.text = "New Folder"
                    alphain.caption = "Name:"
                    alphain.allownull = False
                    alphain.allowrfid = False
                    alphain.allowfilerestricted = False
                    alphain.maxtextlen = 64
                    alphain.note = ""
                    alphain.showdialog()
                    ' allowfilerestricted is disabled only for this dialog and set back to True
                    ' afterwards.
                    alphain.allowfilerestricted = True

                    If alphain.action = classalphain.alphainaction.enter Then
                        System.IO.Directory.CreateDirectory(CurDir.FullName & "\" & alphain.text)
                    End If


                ElseIf alist.action = classalist.actionresult.optB Then
                    'paste to current location
                    Try
                        ' The file is copied or moved into the current folder under its own name.
                        If listitemtomove = 1 Then
                            moveitem.CopyTo(CurDir.FullName & "\" & moveitem.Name)
                        ElseIf listitemtomove = 2 Then
                            moveitem.MoveTo(CurDir.FullName & "\" & moveitem.Name)
                        End If
                    Catch ex As Exception
                        ErrorMessage = "An error occured whilst pasting the file."
                    End Try
                    ' Cleared even when the paste failed, so a failed item is not offered again.
                    listitemtomove = 0


                ElseIf alist.action = classalist.actionresult.held Then
                    'delete dir
                    If alist.curpos >= 1 And alist.curpos - 1 < subdirs.Length Then
                        ' A row index minus 1 gives the subfolder index, so only subfolder rows
                        ' can be deleted. Folders are deleted recursively after a Yes answer.
                        If msgpopup.showdialogicons("File Explorer", "Are you sure you want to delete the folder " & subdirs(alist.curpos - 1).Name & "?", lang.keyrefsmuli(18, 19), classmsgpopup.buttontypes.YesNo, True, False, False, 25, 26, 0, 0) = 1 Then
                            subdirs(alist.curpos - 1).Delete(True)
                        End If
                    End If

                Else
                    'action selected
                    If alist.curpos = 0 Then
                        'parent
                        CurDir = CurDir.Parent
                        ' Parent goes up one level; at depth 1 this returns to the root list.
                        pathdepth -= 1
                    ElseIf alist.curpos - 1 < subdirs.Length Then
                        'directory
                        CurDir = New System.IO.DirectoryInfo(CurDir.FullName & "\" & subdirs(alist.curpos - 1).ToString)
                        ' The new folder path is built from the current path and the chosen
                        ' subfolder name.
                        pathdepth += 1
                    Else
                        'file - options to copy/move somewhere.
                        Dim file As Integer = alist.curpos - subdirs.Length - 1

                        ' The file index is the row index minus the subfolder count minus 1 for
                        ' the Parent row. The list is then reused as a submenu with Copy...,
                        ' Move..., Rename and Delete at indices 0–3; index 4 and up depend on the
                        ' storage type.
                        alist.clear(curfiles(file).Name, False)
                        alist.items.Add(New classalist.classitem("Copy...", buttoncolouropt, 0))
                        alist.items.Add(New classalist.classitem("Move...", buttoncolouropt, 0))
                        alist.items.Add(New classalist.classitem("Rename", buttoncolouropt, 0))
                        alist.items.Add(New classalist.classitem("Delete", buttoncolouropt, 0))

                        ' On internal storage, indices 4 and 5 are Copy To USB and Move To USB. On
                        ' USB, index 4 is whichever picture install entry applies.
                        If inmyinstruments Then
                            'only allow cope to usb when in My Instruments.
                            alist.items.Add(New classalist.classitem("Copy To USB", buttoncolouropt, 0))
                            alist.items.Add(New classalist.classitem("Move To USB", buttoncolouropt, 0))

                        Else
                            'if method picture filename then install.
                            If curfiles(file).Name.Length > 8 AndAlso _
                                  (curfiles(file).Name.Substring(0, 6).ToLower = "method" And _
                                  "-_".Contains(curfiles(file).Name.Substring(6, 1)) And _
                                  (curfiles(file).Extension.ToLower = ".png" Or curfiles(file).Extension.ToLower = ".jpg")) Then
                                ' Matches names longer than 8 characters that start with "method"
                                ' (any case), then "-" or "_", with a .png or .jpg extension.
                                ' "Method_12.png" qualifies.
                                alist.items.Add(New classalist.classitem("Install method picture", buttoncolouropt, 0))
                            End If

                            If curfiles(file).Name.Length > 6 AndAlso _
                                  (curfiles(file).Name.Substring(0, 4).ToLower = "user" And _
                                  "-_".Contains(curfiles(file).Name.Substring(4, 1)) And _
                                  (curfiles(file).Extension.ToLower = ".png" Or curfiles(file).Extension.ToLower = ".jpg")) Then
                                ' The same test with the "user" prefix: longer than 6 characters,
                                ' "-" or "_" as the fifth character, and .png or .jpg.
                                alist.items.Add(New classalist.classitem("Install user picture", buttoncolouropt, 0))

                            End If
                        End If


                        'show the dialog
                        alist.showdialog("", "", False, False)

                        ' Only a selection acts. Any other result returns to the browse list on
                        ' the next pass, apart from the quit handling below.
                        If alist.action = classalist.actionresult.selected Then

                            If alist.curpos = 0 Then
                                ' Copy and Move only remember the file. The actual operation
                                ' happens when Paste (option B) is chosen in a target folder.
                                moveitem = curfiles(file)
                                listitemtomove = 1
                            ElseIf alist.curpos = 1 Then
                                moveitem = curfiles(file)
                                listitemtomove = 2
                            ElseIf alist.curpos = 2 Then
                                'rename
                                alphain.title = "Rename " & curfiles(file).Name
                                alphain.text = curfiles(file).Name
                                alphain.caption = "File name:"
                                alphain.allownull = False
                                alphain.allowrfid = False
                                alphain.allowfilerestricted = False
                                alphain.maxtextlen = 64
                                alphain.note = ""
                                alphain.showdialog()
                                alphain.allowfilerestricted = True

                                If alphain.action = classalphain.alphainaction.enter Then
                                    Try
                                        ' Renaming is a move within the current folder to the
                                        ' entered name.
                                        System.IO.File.Move(curfiles(file).FullName, CurDir.FullName & "\" & alphain.text)

                                    Catch ex As Exception
                                        ErrorMessage = "An error occured whilst renaming file."
                                    End Try
                                End If
                            ElseIf alist.curpos = 3 Then
                                'delete
                                If msgpopup.showdialogicons("File Explorer", "Are you sure you want to this file?", lang.keyrefsmuli(18, 19), classmsgpopup.buttontypes.YesNo, True, False, False, 25, 26, 0, 0) = 1 Then
                                    Try
                                        curfiles(file).Delete()
                                    Catch ex As Exception
                                        ErrorMessage = "An error occured whilst deleting the file."
                                    End Try

                                End If
                            ElseIf alist.curpos = 4 Then
                                'copy
                                If inmyinstruments Then
                                    Try
                                        ' Copies to the root of the USB drive and overwrites any
                                        ' file of the same name.
                                        System.IO.File.Copy(curfiles(file).FullName, System.IO.Path.Combine(usbfolder, curfiles(file).Name), True)
                                    Catch ex As Exception
                                        ErrorMessage = "An error occured whilst copying the file."
                                    End Try
                                Else

                                    'check sub silder "pictures"
                                    If Not System.IO.Directory.Exists("\SDMemory\ADP600\User\pictures") Then
                                        Try
                                            System.IO.Directory.CreateDirectory("\SDMemory\ADP600\User\pictures")

                                        Catch ex As Exception
                                            ErrorMessage = "An error occured whilst creating the Pictures folder."
                                        End Try
                                    End If

                                    'copy the file if not alread in the folder.
                                    Dim copy As Boolean = True
                                    ' Overwriting an existing picture requires a Yes answer;
                                    ' otherwise the copy is skipped.
                                    If System.IO.File.Exists("\SDMemory\ADP600\User\pictures\" & curfiles(file).Name) Then
                                        'ask if the user wants to overwrite the file
                                        If msgpopup.showdialogicons("File Explorer", "File already exists, do you want to overwrite this file?" & vbCrLf & "   " & curfiles(file).Name, lang.keyrefsmuli(18, 19), classmsgpopup.buttontypes.YesNo, True, False, False, 25, 26, 0, 0) <> 1 Then
                                            copy = False
                                        End If
                                    End If

                                    If copy Then
                                        Try
                                            System.IO.File.Copy(curfiles(file).FullName, "\SDMemory\ADP600\User\pictures\" & curfiles(file).Name, True)
                                        Catch ex As Exception
                                            ErrorMessage = "An error occured whilst copying the file into the Pictures folder."
                                        End Try

                                        'add to method picture list if method picture
                                        If alist.items(alist.curpos).ToString = "Install method picture" Then
                                            'method picture files are called i.e "method4444-_IBUPROFEN.tif"
                                            'this will become
                                            '4444-_IBUPROFEN.tif
                                            '4444-_IBUPROFEN
                                            foldertocopy = curfiles(file).Name.Substring(7)
                                            ' Drops the 7-character prefix ("method" plus
                                            ' separator) and the last 4 characters (the
                                            ' extension). For example, "method_1234.png" becomes
                                            ' "1234.png" and then "1234", which is looked up in
                                            ' methods.
                                            foldertocopy = foldertocopy.Substring(0, foldertocopy.Length - 4)

                                            If methods.findindex(foldertocopy) >= 0 Then
                                                ' A method with that name is told to reload its
                                                ' picture now, so the newly copied file is used.
                                                methods.items(methods.findindex(foldertocopy)).loadpicture(True)   'set to true to force reload of the picture
                                            End If
                                        End If
                                    End If
                                End If
                            ElseIf alist.curpos = 5 Then
                                'move to usb
                                Try
                                    ' Moves the file to the root of the USB drive.
                                    System.IO.File.Move(curfiles(file).FullName, System.IO.Path.Combine(usbfolder, curfiles(file).Name))
                                Catch ex As Exception
                                    ErrorMessage = "An error message occured whilst moving the file."
                                End Try
                            End If
                        ElseIf alist.action = classalist.actionresult.quit Then
                            ' Quitting the file submenu returns to the browse list by clearing the
                            ' action. Only when a quit to the measurement display is flagged does
                            ' the quit remain and end the outer loop.
                            If menus.quittomeasurementdisplay = 0 Then
                                alist.action = classalist.actionresult.none
                            End If
                        End If
                    End If
                End If
            End If

            ' Shows the error collected during this pass, then clears it so it is not shown again.
            If ErrorMessage <> "" Then
                Call msgpopup.showdialog("File Explorer", ErrorMessage, "", 9, False, False, False, False, False, True)
                ErrorMessage = ""
            End If
        Loop Until alist.action = classalist.actionresult.quit
    End Sub

End Class
