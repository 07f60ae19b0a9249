' Shows a three-entry service menu (tools, calibration, settings) drawn onto picture boxes, and
' routes touch, click and key input through the shared globals.menus object into MenuActions.
' MenuActions opens the chosen sub-dialog modally, then either closes this form or restores the
' menu state and redraws it. On load the form makes the polarimeter handle non-zero by copying the
' backup handle, and remembers whether it did so. On quit it puts the handle back to zero only in
' that case. A one-second timer repaints the header. A two-second hold timer turns long presses
' into digits of a hidden code that opens a numeric entry dialog for the distributor language
' setting.
Imports System.Drawing
Imports System.Collections.Generic

Public Class frmMenuService
    Const HIDDENMENUPASSWORD As String = "2132"
    ''' <summary>
    ''' Rolling buffer of at most four digits built by timerButtonHeld_Tick and compared with
    ''' HIDDENMENUPASSWORD. It is cleared on load, after a menu selection, after any handled click,
    ''' when a non-item button is held, and after a match.
    ''' </summary>
    Dim hiddenmenuentered As String = ""
    ''' <summary>
    ''' Sender of the key being held. Form KeyDown always passes the form as sender, so every
    ''' auto-repeat is ignored until menu_KeyUp or MenuActions sets this back to Nothing.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' True only when Load had to copy the backup handle into ftdi_pol_handle. MenuActions then
    ''' zeroes the handle on quit, so the form leaves it as it found it.
    ''' </summary>
    Dim ftdi_pol_reenabled As Boolean = False

    ''' <summary>
    ''' Started on every MouseDown and stopped on MouseUp or Click, so it ticks only when a press
    ''' lasts the full interval set in Load.
    ''' </summary>
    Dim WithEvents timerButtonHeld As New Timer
    ''' <summary>
    ''' The picture box under the current press, read by timerButtonHeld_Tick.
    ''' </summary>
    Dim buttonheldobject As Object
    ''' <summary>
    ''' Set when MouseDown already acted on a value touch, or when the hold timer fired. The Click
    ''' that follows the release is then ignored.
    ''' </summary>
    Dim noclickevent As Boolean

    ''' <summary>
    ''' Carries out whatever globals.menus.action holds. The menu structure is backed up first
    ''' because the sub-dialogs reuse the shared globals.menus object. The header timer is paused so
    ''' it does not redraw while a modal dialog is open.
    ''' </summary>
    Sub MenuActions()
        timerUpdateHeader.Enabled = False

        lastkeydownobject = Nothing
        globals.menus.backupto(backupmenus)

        If globals.menus.action = classmenu.menuaction.selected Then
            ' Positions 0 to 2 match the three items set in SetupMenuItems. Any other position
            ' opens nothing.
            Select Case globals.menus.curpos
                Case 0 : frmMenuServiceTools.ShowDialog()
                Case 1 : frmMenuServiceCalibration.ShowDialog()
                Case 2 : frmMenuServiceSettings.ShowDialog()
            End Select
            hiddenmenuentered = ""

            globals.menus.action = classmenu.menuaction.none
        ElseIf globals.menus.action = classmenu.menuaction.left Or globals.menus.action = classmenu.menuaction.right Then
            Dim curitemname As String = globals.menus.item(globals.menus.curpos).name

            If curitemname = globals.lang.names(50) Then
            End If

            ' if there was a left/right key pressed, then clear the action
            globals.menus.action = classmenu.menuaction.none
        End If

        ' Quit is taken either on an explicit quit action or when quittomeasurementdisplay is
        ' non-zero, for example after a home press inside a sub-dialog. This lets the whole menu
        ' chain close in one step.
        If globals.menus.action = classmenu.menuaction.quit Or globals.menus.quittomeasurementdisplay Then
            If ftdi_pol_reenabled = True Then
                modpolarimeter.ftdi_pol_handle = 0
            End If

            ' Forcing the action to quit skips the refresh block below and leaves the quit visible
            ' to the form that opened this one.
            globals.menus.action = classmenu.menuaction.quit

            'changed to quit from modal form
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

        ' only refresh menu if we are staying in this screen
        If globals.menus.action <> classmenu.menuaction.quit Then
            ' The backup is restored and then SetupMenuItems rewrites the items. As a result the
            ' cursor returns to the first item after every action.
            globals.menus.action = classmenu.menuaction.none

            ' restore menu item structure from backup
            globals.menus.restorefrom(backupmenus)

            SetupMenuItems()
            globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            ' Called directly so the header is repainted at once, before the restarted timer's
            ' first tick.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Fills the first three item slots, sets the count and resets the cursor, scroll position and
    ''' header colour. SetupForm and the number keys both depend on the count set here.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        globals.menus.title = "Service Menu"

        ' menu items
        globals.menus.item(0).setup("Tools", 0, "", 0)
        globals.menus.item(1).setup("Calibrate", 0, "", 0)
        globals.menus.item(2).setup("Settings", 0, "", 0)
        globals.menus.count = 3

        globals.menus.action = classmenu.menuaction.none
        globals.menus.toppos = 0
        globals.menus.curpos = 0

        globals.globalheadericon = 0
        globals.globalheadercolour = COLOUR_HEADER_SERVICE

        UpdateMenuValues()
    End Sub
    Public Sub UpdateMenuValues()
    End Sub

#Region " Menu Items "

    Dim WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' The seven item picture boxes in order. Each index equals the box's Tag, and the list is
    ''' passed to drawbuttons.
    ''' </summary>
    Dim picMenuItems As New List(Of PictureBox)

    ''' <summary>
    ''' Snapshot of globals.menus taken by MenuActions before each action and restored afterwards
    ''' when the form stays open.
    ''' </summary>
    Dim backupmenus As New classmenu

    ''' <summary>
    ''' Reused by every header tick. Its size matches picHeader.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Stops the header timer so it does not draw into the form after it closes.
    ''' </summary>
    Private Sub frmMenuService_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
    End Sub
    ''' <summary>
    ''' SetupMenuItems must run before SetupForm, because SetupForm reads menus.count to decide
    ''' which item boxes are visible and then draws the buttons.
    ''' </summary>
    Private Sub frmMenuService_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' init the menu items
        SetupMenuItems(True)
        SetupForm()

        hiddenmenuentered = ""

        ' set the header
        globals.globalheadercolour = COLOUR_HEADER_SERVICE
        globals.globalheadericon = 0

        lastkeydownobject = Nothing
        ' set the resolution of the timer event
        timerButtonHeld.Interval = 2000
        ' A zero handle is replaced by ftdi_pol_backup_handle, and the flag records this so
        ' MenuActions can undo it on quit.
        If modpolarimeter.ftdi_pol_handle = 0 Then
            ftdi_pol_reenabled = True
            modpolarimeter.ftdi_pol_handle = ftdi_pol_backup_handle
        Else
            ftdi_pol_reenabled = False
        End If

        ' so illumination is turned on
        digipol.LampOffOn(1)

    End Sub
    ''' <summary>
    ''' Lays out a 480-pixel-wide screen. Item boxes are spaced at an 84-pixel pitch from y = 94, so
    ''' item 6 sits at 94 + 6 × 84 = 598. The tags -1 for quit and -2 for home match the ids the
    ''' mouse and click handlers test for.
    ''' </summary>
    Sub SetupForm()

        ' separator
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        ' quit
        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        picQuit.Tag = -1

        ' home
        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2

        ' main header
        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)

        ' menu items
        picMenu0.Location = New Point(16, 94)
        picMenu0.Size = New Size(448, 76) '+8 floating island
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

        ' put the controls on the page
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

        ' set controls colour
        Me.BackColor = globals.mainbackcolour
        picSeparator.BackColor = globals.separatorcolor

        ' add all menu pictures to list of menu pictures
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        ' set menu items to visible if we need them
        Dim i As Integer
        ' With count 3, boxes 0 to 2 are shown and boxes 3 to 6 are hidden.
        For i = 0 To picMenuItems.Count - 1
            picMenuItems(i).Visible = i < globals.menus.count
        Next i

        globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        ' start out with a refresh of the menu header values
        ' and we need to give it a value    
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub
    ''' <summary>
    ''' The previous button bitmaps are kept so each can be disposed only after its replacement is
    ''' assigned to the picture box.
    ''' </summary>
    Dim lastquitbitmap As Bitmap = Nothing
    Dim lasthomebitmap As Bitmap = Nothing
    ''' <summary>
    ''' buttonstate 2 draws the pressed look and 1 the released look, as passed by the mouse
    ''' handlers.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim buttonbitmap As New Bitmap(picQuit.Width, picQuit.Height)
        ' draw background
        drawiconbutton(buttonbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = buttonbitmap
        If lastquitbitmap IsNot Nothing Then lastquitbitmap.Dispose()
        lastquitbitmap = buttonbitmap
    End Sub
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim buttonbitmap As New Bitmap(picHome.Width, picHome.Height)

        ' draw background
        drawiconbutton(buttonbitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = buttonbitmap
        If lasthomebitmap IsNot Nothing Then lasthomebitmap.Dispose()
        lasthomebitmap = buttonbitmap
    End Sub

    ''' <summary>
    ''' Starts the hold timer for every button. For a menu item, a press that valuetouched reports
    ''' as handled runs MenuActions at once and suppresses the later Click. Quit and home only
    ''' change their pressed appearance here.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        Dim buttonid As Integer = globals.menus.buttonid(sender)

        buttonheldobject = sender
        timerButtonHeld.Enabled = True

        noclickevent = False

        If buttonid >= 0 And buttonid <> 99 Then
            If globals.menus.valuetouched(e.X, e.Y, sender, buttonid) = True Then
                MenuActions()
                noclickevent = True
            End If

            ' make it look pressed
            globals.menus.picMenuUpDown(sender, 2)
        ElseIf buttonid = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(2, picHome)
        End If
    End Sub
    ''' <summary>
    ''' Stops the hold timer and redraws the button released. The timer tick also calls this to end
    ''' a long press.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim buttonid As Integer = globals.menus.buttonid(sender)

        timerButtonHeld.Enabled = False
        If buttonid >= 0 And buttonid <> 99 Then
            ' make it revert back to not pressed
            globals.menus.picMenuUpDown(sender, 1)
        ElseIf buttonid = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub
    ''' <summary>
    ''' Does nothing when MouseDown or the hold timer already acted. Quit and home both set the quit
    ''' action. Home also ORs in the homepress flag, which MenuActions checks through
    ''' quittomeasurementdisplay. A menu item makes its id the cursor position and marks it
    ''' selected.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        If noclickevent = False Then
            timerButtonHeld.Enabled = False

            Dim buttonid As Integer = globals.menus.buttonid(sender)

            If buttonid = -1 Then
                globals.menus.action = classmenu.menuaction.quit
            ElseIf buttonid = -2 Then
                globals.menus.action = classmenu.menuaction.quit
                globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf buttonid <> 99 Then
                globals.menus.curpos = buttonid
                globals.menus.action = classmenu.menuaction.selected
            Else
                ' we're selecting this button...so default that it's the only one that can be selected
                ' so Menu_Select() will step to the next one 
                ' this is an attempt to bounce past floating islands.
                globals.menus.curpos = 0
                globals.menus.action = classmenu.menuaction.none
            End If

            ' Id 99 only resets the cursor and runs no action.
            If buttonid <> 99 Then
                MenuActions()
            End If
            ' Any handled click resets the hidden code. This means the code can only be built from
            ' consecutive holds, since a hold sets noclickevent and skips this line.
            hiddenmenuentered = ""
        End If
    End Sub
    ''' <summary>
    ''' Redraws the title into the shared header bitmap once a second and reassigns it to picHeader.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, globals.menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub
    ''' <summary>
    ''' Key presses only show the pressed state or move the highlight. The action itself runs in
    ''' menu_KeyUp.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If lastkeydownobject Is sender Then
            Exit Sub
        Else
            lastkeydownobject = sender
        End If

        globals.showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift = True Then
                    ' Shift+Escape imitates pressing home and plain Escape imitates pressing quit.
                    ' The matching Click is sent from menu_KeyUp.
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                ' if the key is valid, within the select menu menu rang
                ' then select that item, and take the action
                If e.KeyCode - Keys.D0 <= globals.menus.count Then
                    ' Key 3 gives 3 − 0 = 3, which passes 3 ≤ count 3, so curpos becomes 3 − 1 = 2
                    ' (Settings). Key 4 gives 4 > 3 and is ignored.
                    globals.menus.curpos = e.KeyCode - Keys.D1
                    globals.menus.action = classmenu.menuaction.selected
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Clearing lastkeydownobject lets the next KeyDown through. Flag bit 4 marks an item that
    ''' cannot be selected. Left and right also need flag bit 2 to be set.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim mouseeventarg As New MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        lastkeydownobject = Nothing

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift = True Then
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If
            Case Keys.Enter
                ' if it's not excluded from selection then perform the action
                If (globals.menus.item(globals.menus.curpos).flags And 4) = 0 Then
                    globals.menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                ' not sure if we should raise an event and check for the true, or cleanly get it from the object 
                If (globals.menus.item(globals.menus.curpos).flags And 2) <> 0 And (globals.menus.item(globals.menus.curpos).flags And 4) = 0 Then
                    globals.menus.action = classmenu.menuaction.left
                    MenuActions()

                    ' refresh the display if we have changed state
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Right
                ' not sure if we should raise an event and check for the true, or cleanly get it from the object
                If (globals.menus.item(globals.menus.curpos).flags And 2) <> 0 And (globals.menus.item(globals.menus.curpos).flags And 4) = 0 Then
                    globals.menus.action = classmenu.menuaction.right
                    MenuActions()

                    ' refresh the display if we have changed state
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Down
                globals.menus.Menu_Down()
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case Keys.Up
                globals.menus.Menu_Up()
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            ' Runs the selection that KeyDown stored. D0 passes the range check but is not handled
            ' in KeyDown, so it only triggers MenuActions with whatever action is already set.
            Case Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                ' if it's within allowable range and selectable
                If e.KeyCode - Keys.D0 <= globals.menus.count And (globals.menus.item(globals.menus.curpos).flags And 4) = 0 Then
                    MenuActions()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Calls MouseUp, which stops the timer, so each hold produces one tick. noclickevent stops the
    ''' release from also counting as a click. Holding item n appends the digit n + 1, for items 0
    ''' to 4 only.
    ''' </summary>
    Private Sub timerButtonHeld_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerButtonHeld.Tick
        Dim menuitem As Integer
        ' always pass it to the MouseUp event.
        ' picMenuItems_MouseUp snaps picMenu objectes back, whilst the buttons are already updated.
        picMenuItems_MouseUp(buttonheldobject, e)
        noclickevent = True

        menuitem = globals.menus.buttonid(buttonheldobject)
        If menuitem >= 0 And menuitem <= 4 Then
            hiddenmenuentered &= (menuitem + 1).ToString

            ' Keeps the last four digits. For example, "1234" followed by a hold on item 4 becomes
            ' "12345" and is trimmed to "2345".
            If hiddenmenuentered.Length > 4 Then
                hiddenmenuentered = hiddenmenuentered.Substring(1)
            End If

            If hiddenmenuentered = HIDDENMENUPASSWORD Then
                ' get the country code
                globals.numin.showdialog("Distributors Menu", "Language Code:", config.service.distriblang, 128, "", False, False, False)
                ' The language code is saved only when the dialog reports an entered value.
                ' Cancelling leaves the configuration unchanged.
                If globals.numin.action = classnumin.actionresults.entered Then
                    config.service.distriblang = globals.numin.value
                    config.service.save()
                End If

                'finished with this
                hiddenmenuentered = ""
            End If
        Else
            ' Holding quit, home or items 5 to 6 clears the code.
            hiddenmenuentered = ""
        End If
    End Sub


#End Region

End Class
