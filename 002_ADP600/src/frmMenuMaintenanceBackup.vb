' Shows a touch-and-keyboard menu for backup maintenance with four rows: start a backup now, cycle
' the backup frequency, cycle the destination, and show the last backup date. Mouse, key and
' idle-timer events all end in MenuActions, which reads the shared menus object's current position
' and action flags. MenuActions either runs the chosen item or closes the form by setting
' DialogResult to Cancel. Two timers share state with these handlers: one redraws the header every
' second and one closes the form through a simulated Home click after inactivity. Load must
' localize the value names before SetupMenuItems, and SetupMenuItems must run before SetupForm.
Imports System
Imports System.Text
Imports System.Data.Common
Imports System.Drawing
Imports ADP600.colourandconnect

Public Class frmMenuMaintenanceBackup
    Private backupmaint As classconfig.classmaint = New classconfig.classmaint
    ''' <summary>
    ''' Holds the sender of the last KeyDown until KeyUp clears it, so auto-repeated KeyDown events
    ''' for a held key are ignored.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' The default English entries are overwritten with localized text in Load; UpdateMenuValues
    ''' and the destination cycle index this array by config.maint.backupdestination, so that value
    ''' must be 0 or 1.
    ''' </summary>
    Private strDestination() As String = {"usb", "ftp"}
    ''' <summary>
    ''' Indexed by config.maint.backupscheduled, so that value must be 0 to 3; localized in Load
    ''' like strDestination.
    ''' </summary>
    Private strScheduled() As String = {"none", "daily", "weekly", "monthly"}
    ''' <summary>
    ''' Set when MouseDown has already run MenuActions because the value box was touched, so the
    ''' Click that follows the same press does not run it a second time.
    ''' </summary>
    Private noclickevent As Boolean

#Region "Setup Variables"

    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer
    Private picMenuItems As New List(Of PictureBox)

    Private backupmenus As classmenu = New classmenu
    ''' <summary>
    ''' One bitmap sized to match picHeader is redrawn in place by every header timer tick, not
    ''' reallocated.
    ''' </summary>
    Private headerbitmap As Bitmap = New Bitmap(480, 78)
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picQuit As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picHome As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picSeparator As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu0 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu1 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu2 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu3 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu4 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu5 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu6 As System.Windows.Forms.PictureBox = New PictureBox

#End Region


#Region "menuaction"

    ''' <summary>
    ''' Runs the item at menus.curpos when the action flags include selected, clears the action,
    ''' then either closes the form or redraws it. Both timers are stopped first so no tick fires
    ''' while an action or popup is in progress, and the redraw path restarts them.
    ''' </summary>
    Private Sub MenuActions()
        'Perform the action associated with the menu item selected and or actuated
        'This sub is also used to update the screen object and values based
        'On the current menu action returned from keypresses in the current
        'Menu.

        Dim oldsetting As Byte
        ' Snapshot of the shared menus table taken before the action runs; it is restored before
        ' redrawing, so whatever the action changed in menus is rolled back.
        Dim backup2menu As New classmenu
        ' These local English names are used only for the syslog text; they shadow the localized
        ' field of the same name, so log entries stay in English while the screen shows translated
        ' values.
        Dim strOnoff() As String = New String() {"none", "daily", "weekly", "monthly"}
        Dim strDestination() As String = New String() {"usb", "ftp"}
        Dim tempstring As String = ""

        'This is a base menu system can contain both a base of values and subtables of values
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        'Backup menu to return from sub menu
        menus.backupto(backup2menu)

        ' When flag bit 4 is set on the current item, both selection and left/right handling are
        ' skipped; the form is still redrawn below.
        If (menus.item(menus.curpos).flags And 4) = 0 Then
            'select - perform the action
            If menus.action And classmenu.menuaction.selected Then
                ' Item 3 (last backup date) has no case here, so selecting it only redraws the
                ' menu.
                Select Case menus.curpos

#Region "Take Reading"

                    Case 0
                        config.maint.backupnow(picPopup)

#End Region

#Region "Tank Backup Frequency"

                    Case 1
                        'cycle validated value
                        oldsetting = config.maint.backupscheduled
                        alist.autolistfromarray(config.maint.backupscheduled, menus.item(menus.curpos).name, strScheduled, False, True)

                        ' Saving and logging happen only when the value changed. The reminder is
                        ' recalculated from the last backup date and the new frequency before
                        ' save, so the saved reminder always matches the saved frequency.
                        If (config.maint.backupscheduled <> oldsetting) Then
                            'save settings changes if value is updated
                            config.calc_filterreminder(config.maint.backupreminder, config.maint.backuplast, config.maint.backupscheduled)
                            config.maint.save(False)
                            ' strOnoff is the local English list, so a new frequency of 2 logs
                            ' "weekly" whatever language the screen shows.
                            syslog.add(classsyslog.types.sys_ui, "Backup Frequency changed to " & strOnoff(config.maint.backupscheduled))
                        End If

#End Region

#Region "backupdestination"

                    Case 2
                        'cycle validated value
                        oldsetting = config.maint.backupdestination
                        ' Me.strDestination is the field holding the localized names set in
                        ' frmMenuMaintenanceBackup_Load, so the user cycles through translated text.
                        alist.autolistfromarray(config.maint.backupdestination, menus.item(menus.curpos).name, Me.strDestination, False, True)

                        If (config.maint.backupdestination <> oldsetting) Then
                            'save settings changes if value is updated
                            config.maint.save(False)
                            ' strDestination here is the local English array, not
                            ' Me.strDestination, so 1 logs "ftp".
                            syslog.add(classsyslog.types.sys_ui, "Backup Destination changed to " & strDestination(config.maint.backupdestination))
                        End If

#End Region

                End Select

                'return to main menu and reset state
                menus.action = classmenu.menuaction.none

                'Process actions to be taken - this is action on selecting an item, not action within a menu
            ElseIf menus.action And (classmenu.menuaction.right + classmenu.menuaction.left) Then
                Dim tempposition As Integer = menus.curpos
                '...this is action on moving between menu items

                'reset the action
                menus.action = classmenu.menuaction.none

            End If

        End If

        'quit the menu system
        If (menus.action And classmenu.menuaction.dma) Then
            'DMA connected - quit
        ElseIf CBool(menus.action And classmenu.menuaction.quit) Or menus.quittomeasurementdisplay Then
            'back to the previous menu level
            Me.DialogResult = DialogResult.Cancel
        End If

        'update controls to be displayed if quit to previous menu
        If Not (menus.action = classmenu.menuaction.quit) Then
            'revert back to the menu table data
            menus.restorefrom(backup2menu)

            'Update the values to be displayed
            UpdateMenuValues()

            'Draw the menu with values - on the form
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            ' Called directly so the header is current at once instead of up to a second later;
            ' the handler ignores its arguments.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True

            ' Restarts the idle countdown, which was stopped at the top of this method.
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

#End Region

#Region "setupmenuitems"

    ''' <summary>
    ''' Fills four rows from language table entries; menus.count of 4 decides how many picture boxes
    ''' SetupForm leaves visible.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        menus.title = lang.names(432)

        menus.item(0).setup(lang.names(433), 0, "", 0)
        menus.item(1).setup(lang.names(434), 1, "", 0)
        menus.item(2).setup(lang.names(370), 1, "", 0)
        menus.item(3).setup(lang.names(425), 5, "", 0)

        menus.count = 4
        UpdateMenuValues()

    End Sub


#End Region

#Region "updatemenuvalues"

    ''' <summary>
    ''' Formats the stored settings into the displayed values of rows 1 to 3; row 0 has no value.
    ''' Throws if a stored index is outside its array.
    ''' </summary>
    Public Sub UpdateMenuValues()
        Dim sb As New StringBuilder()

        'Update the values to be displayed
        menus.item(1).value = strScheduled(config.maint.backupscheduled)             'Backup Frequency
        menus.item(2).value = strDestination(config.maint.backupdestination)        'Backup Location
        ' The last backup time is shown using the date format from
        ' config.datetime.currentdateformat.
        menus.item(3).value = config.maint.backuplast.ToString(config.datetime.currentdateformat) 'Last Backup

    End Sub

#End Region

#Region "events"

    ''' <summary>
    ''' Stops both timers so neither ticks after the form begins closing.
    ''' </summary>
    Private Sub frmMenuMaintenanceBackup_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False           'Title Bar Timer
        timerIdleExit.Enabled = False               'Idle-Exit Timer
    End Sub

    Private Sub frmMenuMaintenanceBackup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' Clears any key held over from a previous form so the first KeyDown here is not ignored.
        lastkeydownobject = Nothing

        'Reset strings
        strDestination(0) = lang.values(117)
        strDestination(1) = lang.values(175)

        strScheduled(0) = lang.values(7)
        strScheduled(1) = lang.values(176)
        strScheduled(2) = lang.values(177)
        strScheduled(3) = lang.values(178)

        ' Must run after the strings above, because UpdateMenuValues reads the localized arrays,
        ' and before SetupForm, which uses menus.count.
        SetupMenuItems(True)

        'Screen Layout
        SetupForm()

        'Hide the overlapping popup window for values
        picPopup.Visible = False

        'set the menu idle expiry and interval nd enable the idle countdown
        menus.setupIdleExit(timerIdleExit, 0)

    End Sub

    ''' <summary>
    ''' Lays out a 480-wide screen: header at the top, seven rows spaced 84 pixels apart (76 high
    ''' plus an 8 gap), then a separator and the Quit and Home buttons. Row n sits at y = 94 + 84n,
    ''' so picMenu3 is at 94 + 252 = 346.
    ''' </summary>
    Public Sub SetupForm()

        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        ' The tags -1 and -2 are the ids the mouse handlers test for Quit and Home; row tags 0 to
        ' 6 match menu positions.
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

        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        'setup the menu items list for easy iteration
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        'show only the items that are in use
        For cnt As Integer = 0 To picMenuItems.Count - 1
            ' With menus.count at 4, rows 0 to 3 are shown and picMenu4 to picMenu6 are hidden.
            picMenuItems(cnt).Visible = cnt < menus.count
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        timerUpdateHeader_Tick(New Object(), New EventArgs())
        ' The header is redrawn once a second after the immediate draw above.
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

#End Region

#Region "Draw Quit Button"


    ''' <summary>
    ''' Draws the Quit button in the given state (2 while pressed, 1 when released) into a new
    ''' bitmap; the parameter hides the field of the same name.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim canvas As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(canvas, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, canvas)
    End Sub

    ''' <summary>
    ''' Same as updateQuitButton, for the Home key with its own label and icon.
    ''' </summary>
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim canvas As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(canvas, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, canvas)
    End Sub

#End Region


#Region "Menu Items Events"

#Region "picMenuItems_MouseDown"

    ''' <summary>
    ''' Handles the press half of a touch. A press on a row's value box runs MenuActions at once,
    ''' without waiting for Click. Every press draws the pressed look.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles picQuit.MouseDown, picHome.MouseDown, picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown

        Dim buttonid As Integer = menus.buttonid(sender)

        menus.kickIdleExit(timerIdleExit)
        ' Cleared on every press so that a plain press on a row still reaches picMenuItems_Click.
        noclickevent = False

        ' Id 99 is excluded with the menu rows; Click also skips MenuActions for it.
        If (buttonid >= 0) And (buttonid <> 99) Then
            'click on a menu item
            If menus.valuetouched(e.X, e.Y, sender, buttonid) Then
                MenuActions()
                noclickevent = True
            End If
            menus.picMenuUpDown(sender, 2)
        ElseIf buttonid = -1 Then
            'click on the quit button
            updateQuitButton(2, picQuit)
        ElseIf buttonid = -2 Then
            'click on the Home button
            updateHomeButton(2, picHome)
        End If

    End Sub

#End Region

#Region "picMenuItems_MouseUp"

    ''' <summary>
    ''' Draws the released look. The idle timer is stopped here and restarted only for menu rows.
    ''' For Quit and Home it stays off, and Click then closes the form.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As EventArgs) Handles picQuit.MouseUp, picHome.MouseUp, picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp

        Dim buttonid As Integer = menus.buttonid(sender)            'find the menu id of the menu object that was clicked on
        timerIdleExit.Enabled = False

        If (buttonid >= 0) And (buttonid <> 99) Then
            'mouse up on a menu item - highlight the label and value box
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(timerIdleExit)

        ElseIf buttonid = -1 Then
            'click on the quit button
            updateQuitButton(1, picQuit)

        ElseIf buttonid = -2 Then
            'click on the Home button
            updateHomeButton(1, picHome)

        End If

    End Sub


#End Region

#Region "picMenuItems_Click"

    ''' <summary>
    ''' Turns a completed press into an action: Quit and Home both set quit, Home also ORs homepress
    ''' into quittomeasurementdisplay, and a row becomes the selected current position. MenuActions
    ''' then closes or redraws.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picQuit.Click, picHome.Click, picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click

        If noclickevent Then
            Exit Sub
        End If

        Dim buttonid As Integer = menus.buttonid(sender)

        If buttonid = -1 Then
            'click on the quit button
            menus.action = classmenu.menuaction.quit
        ElseIf buttonid = -2 Then
            'click on the Home button
            menus.action = classmenu.menuaction.quit
            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        ElseIf buttonid <> 99 Then
            menus.curpos = buttonid
            menus.action = classmenu.menuaction.selected
        Else
            ' Id 99 resets the position to the first row and runs no action.
            menus.curpos = 0
            menus.action = classmenu.menuaction.none
        End If

        If (buttonid <> 99) Then
            MenuActions()
        End If
    End Sub

#End Region

#End Region

#Region "timers"

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, menus.title, False, False)
        Me.picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' Handles the press half of a key. Escape only draws the pressed Quit button, or the Home
    ''' button with Shift; the matching KeyUp performs the click.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If lastkeydownobject Is sender Then
            Exit Sub
        End If
        lastkeydownobject = sender
        menus.kickIdleExit(timerIdleExit)
        showcursor = True

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case Keys.D1 To Keys.D9
                ' Digit n is accepted when n is at most menus.count. With 4 rows, key 3 gives
                ' curpos 2 (destination) and keys 5 to 9 are ignored. The action is only marked
                ' and highlighted here; KeyUp runs it.
                If (e.KeyCode - Keys.D0) <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Handles the release half of a key. The digit branch runs MenuActions with the selected
    ''' action left by KeyDown.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim mevent As MouseEventArgs = New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        ' Clearing this lets the next KeyDown through, including a repeat of the same key.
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
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                ' Left and right need flag bit 2 set and bit 4 clear on the current item.
                If ((menus.item(menus.curpos).flags And 2) <> 0) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Right
                If ((menus.item(menus.curpos).flags And 2) <> 0) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            ' Up and down only move the highlight and redraw; no action runs until Enter or a
            ' click.
            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.D0 To Keys.D9
                If ((e.KeyCode - Keys.D0) <= menus.count) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    MenuActions()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' When the idle countdown expires, the form closes through a simulated Home click, after
    ''' menus.actionIdleExit has run.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick

        'flick the touch state so that we disallow any clicks but still do a delayed clicks cleanup
        menus.actionIdleExit(timerIdleExit)
        ' Cleared so that the simulated click is not skipped by a press that was in progress.
        noclickevent = False

        picMenuItems_Click(picHome, Nothing)

    End Sub

#End Region

End Class
