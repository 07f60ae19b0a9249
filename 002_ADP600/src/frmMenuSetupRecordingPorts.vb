' A menu screen with two entries that open the serial or network recording port setup dialogs,
' driven by touch and by keys. Mouse-down and mouse-up only redraw button states, while clicks and
' key releases set menus.action and menus.curpos and then call MenuActions. MenuActions either
' closes the form with OK on quit or home, or dispatches the selection and then restores and
' redraws the shared menus object. The header timer repaints the title every second, and the
' idle-exit timer acts like a Home press when it fires.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports System.Windows.Forms
Imports System.Collections.Generic

Imports connector

Partial Public Class frmMenuSetupRecordingPorts

    Private presetmenuindex As Integer = 60

    ''' <summary>
    ''' Holds the sender of the last KeyDown, so auto-repeated KeyDown events are ignored until
    ''' KeyUp clears it.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set when MouseDown has already acted on a touch through valuetouched, so the Click that
    ''' follows does not run MenuActions a second time.
    ''' </summary>
    Private noclickevent As Boolean

    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer

    Private picMenuItems As New List(Of PictureBox)

    ''' <summary>
    ''' Snapshot of the shared menus object, taken in MenuActions before a child dialog can open and
    ''' restored afterwards.
    ''' </summary>
    Private backupmenus As New classmenu

    ''' <summary>
    ''' Same size as picHeader and reused on every header tick.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Stops both timers first, so neither can fire while a modal child dialog is open; they are
    ''' restarted at the end unless the form is quitting.
    ''' </summary>
    Private Sub MenuActions()
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        menus.backupto(backupmenus)

        ' Selection is matched by item name against the language strings, so the names set in
        ' SetupMenuItems must match these exactly.
        If menus.action = classmenu.menuaction.selected Then
            Select Case menus.item(menus.curpos).name
                Case lang.names(222)
                    My.Forms.frmMenuSetupRecordingPortsSerial.ShowDialog()
                Case lang.names(223)
                    My.Forms.frmMenuSetupRecordingPortsNetwork.ShowDialog()
            End Select
            menus.action = classmenu.menuaction.none
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            Select Case menus.item(menus.curpos).name
            End Select
            menus.action = classmenu.menuaction.none
        End If

        ' A set quittomeasurementdisplay flag (for example homepress from the Home button) forces
        ' a quit, and setting DialogResult closes this modal form.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If

        ' When not quitting, puts back this screen's title, items and cursor from the backup, then
        ' redraws and restarts the timers.
        If menus.action <> classmenu.menuaction.quit Then
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            SetupMenuItems(False)
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' With count set to 2, SetupForm shows only picMenu0 and picMenu1 and hides picMenu2 to
    ''' picMenu6.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        menus.title = lang.names(302)
        menus.item(0).setup(lang.names(222), 0, "", 0)
        menus.item(1).setup(lang.names(223), 0, "", 0)
        menus.count = 2
        UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Stops the timers so that no tick runs while the form is closing.
    ''' </summary>
    Private Sub frmMenuSetupRecordingPorts_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuSetupRecordingPorts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lastkeydownobject = Nothing

        SetupMenuItems(True)

        SetupForm()

        ' The idle-exit timer starts only after the menu and the layout are ready.
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub
    ''' <summary>
    ''' Buttons are 448 by 76 and spaced 84 pixels apart starting at y = 94 (94, 178 … 598). Their
    ''' Tags hold ids 0 to 6, with -1 for Quit and -2 for Home, matching the values the mouse
    ''' handlers test.
    ''' </summary>
    Sub SetupForm()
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

        'set background colours etc
        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        'Find all menu buttons that have been added to screens
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        'write visible-ity for menu items
        Dim cnt As Integer
        ' Only the first menus.count buttons are visible; for example, a count of 2 makes indexes
        ' 0 and 1 visible.
        For cnt = 0 To picMenuItems.Count - 1
            picMenuItems(cnt).Visible = cnt < menus.count
        Next

        'draw buttons
        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        ' Draws the header once right away, then every 1000 ms.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    ''' <summary>
    ''' buttonstate is 2 for pressed and 1 for released, as the mouse handlers pass it.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)

        Dim tmpBitMap As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(tmpBitMap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, tmpBitMap)

    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)

        Dim tmpBitMap As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(tmpBitMap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, tmpBitMap)

    End Sub


    ''' <summary>
    ''' Only draws the pressed state and restarts the idle timer, except when valuetouched reports
    ''' an immediate hit; then MenuActions runs here and the following Click is suppressed.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        'show down button
        Dim i As Integer = menus.buttonid(sender)


        menus.kickIdleExit(timerIdleExit)

        noclickevent = False

        ' Id 99 is left out here and in Click, where it means no action.
        If i >= 0 And i <> 99 Then 'menu button
            'show selection
            If menus.valuetouched(e.X, e.Y, sender, i) Then
                MenuActions()
                noclickevent = True
            End If
            menus.picMenuUpDown(sender, 2)
        ElseIf i = -1 Then 'Quit button
            'show quit pressed
            updateQuitButton(2, picQuit)
        ElseIf i = -2 Then 'Home button
            'show home pressed
            updateHomeButton(2, picHome)
        End If
    End Sub



    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        'show up button
        Dim i As Integer = menus.buttonid(sender)
        ' The idle timer is restarted below only for menu buttons; after Quit or Home the Click
        ' handler leads MenuActions to close the form.
        timerIdleExit.Enabled = False

        If i >= 0 And i <> 99 Then 'menu button
            'show selection
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(timerIdleExit)
        ElseIf i = -1 Then 'Quit button
            'show quit unpressed
            updateQuitButton(1, picQuit)
        ElseIf i = -2 Then 'Home button
            'show home unpressed
            updateHomeButton(1, picHome)
        End If
    End Sub

    Private Sub picMenuItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click

        ' The touch was already handled in MouseDown.
        If noclickevent Then
            Exit Sub
        End If

        Dim i As Integer = menus.buttonid(sender)

        If i = -1 Then 'quit button pressed
            menus.action = classmenu.menuaction.quit
        ElseIf i = -2 Then
            menus.action = classmenu.menuaction.quit
            ' Adds homepress to quit, so that Home can be told apart from a plain Quit.
            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        ElseIf i <> 99 Then 'menu button pressed
            menus.curpos = i
            menus.action = classmenu.menuaction.selected
        Else
            ' For id 99 the cursor resets to the first item and MenuActions is not called.
            menus.curpos = 0
            menus.action = classmenu.menuaction.none
        End If


        If i <> 99 Then
            MenuActions()

        End If

    End Sub
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Ignores key auto-repeat until KeyUp resets lastkeydownobject.
        If lastkeydownobject Is sender Then
            Exit Sub
        End If

        lastkeydownobject = sender

        timerIdleExit.Enabled = False

        showcursor = True

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    ' Shift+Escape shows Home as pressed and plain Escape shows Quit; the action
                    ' itself happens on KeyUp.
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If

            Case Keys.D1 To Keys.D9
                ' Digit keys pick items from 1. For example, pressing 2 with count 2 gives 2 <= 2
                ' and curpos = 1, while pressing 3 is ignored. The item is only marked here and is
                ' run on release.
                If e.KeyCode - Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select

        ' The idle timer is not restarted once a quit has been requested.
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' Performs the key actions on release, which pairs with KeyDown showing only the pressed
    ''' state.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim mevent As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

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
                ' Flag bit 4 on an item blocks Enter, Left, Right and digit activation.
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                ' Left and right need flag bit 2 set and bit 4 clear.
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

            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)


            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            ' Runs the selection that KeyDown marked for a digit key, still subject to the count
            ' and flag-4 checks.
            Case Keys.D0 To Keys.D9
                If e.KeyCode - Keys.D0 <= menus.count And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then
                    MenuActions()
                End If
        End Select

    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        ' Clears noclickevent so the simulated Home click below is not skipped because of an
        ' earlier touch.
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub

End Class
