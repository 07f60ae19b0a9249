''' <summary>
''' Shows a settings menu for the display options held in config.disp, driven by touch on
''' picture-box buttons and by the keyboard. Mouse, click and key handlers turn input into a
''' menus.action and menus.curpos. MenuActions then either opens an autolist for the chosen setting
''' or steps it left or right, and it rebuilds and redraws the menu. The form shares the global
''' menus object with those calls. A timer redraws the header once a second. Two fields carry state
''' between event pairs: noclickevent links MouseDown to Click, and lastkeydownobject links KeyDown
''' to KeyUp.
''' </summary>
Public Class frmMenuSetupDisplay
    ''' <summary>
    ''' Passed to menus.presetmenu to pick which menu layout SetupMenuItems builds.
    ''' </summary>
    Private presetmenuindex As Integer = 42

    ''' <summary>
    ''' Holds the sender of the last KeyDown so that repeated KeyDowns are ignored until KeyUp, Load
    ''' or MenuActions clears it.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set by MouseDown when a touch on the value area has already run the action, so the Click
    ''' that follows exits and the action does not run twice.
    ''' </summary>
    Private noclickevent As Boolean
    Private WithEvents timerUpdateHeader As New Timer
    Private picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Holds a snapshot of menus taken before an action, so the form's own menu state comes back
    ''' after autolist or togglesetting has used menus.
    ''' </summary>
    Private backupmenus As New classmenu
    ''' <summary>
    ''' Sized to match picHeader and reused on every timer tick.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)
    Private Sub MenuActions()
        ' Header redraws stop while the action runs, and restart only if the form is not quitting.
        timerUpdateHeader.Enabled = False
        lastkeydownobject = Nothing
        ' The backup must come before the dispatch, because the sub-list may rebuild menus.
        menus.backupto(backupmenus)
        If menus.action = classmenu.menuaction.selected Then

            ' Items are matched by their localised name, so the cases must use the same lang.names
            ' entries as the preset menu.
            Select Case menus.item(menus.curpos).name
                Case lang.names(21)
                    ' The base 84 (85 for reading) matches the lang.values offset used in
                    ' UpdateMenuValues, so the list shows the same text as the menu row.
                    alist.autolist(config.disp.header, menus.item(menus.curpos).name, 84, 2)
                Case lang.names(22)
                    alist.autolist(config.disp.temp, menus.item(menus.curpos).name, 84, 2)
                Case lang.names(212)
                    alist.autolist(config.disp.od, menus.item(menus.curpos).name, 84, 2)
                Case lang.names(25)
                    alist.autolist(config.disp.config, menus.item(menus.curpos).name, 84, 2)
                Case lang.names(17)
                    alist.autolist(config.disp.reading, menus.item(menus.curpos).name, 85, 2)
            End Select
            menus.action = classmenu.menuaction.none

        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then

            Select Case menus.item(menus.curpos).name
                Case lang.names(21)
                    ' Steps the setting by 1 in the direction held in menus.action.
                    menus.togglesetting(config.disp.header, , 1, menus.action)
                Case lang.names(22)
                    menus.togglesetting(config.disp.temp, , 1, menus.action)
                Case lang.names(212)
                    menus.togglesetting(config.disp.od, , 1, menus.action)
                Case lang.names(25)
                    menus.togglesetting(config.disp.config, , 1, menus.action)
                Case lang.names(17)
                    menus.togglesetting(config.disp.reading, , 1, menus.action)
            End Select
            menus.action = classmenu.menuaction.none
        End If

        ' A home press sets quittomeasurementdisplay, so it is treated as a quit here. Setting
        ' DialogResult ends the form when it is shown modally.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            menus.action = classmenu.menuaction.quit
            DialogResult = Windows.Forms.DialogResult.OK
        End If
        If menus.action <> classmenu.menuaction.quit Then


            menus.action = classmenu.menuaction.none
            ' The restore must come before SetupMenuItems, which rebuilds the rows and reloads
            ' their values from config.disp.
            menus.restorefrom(backupmenus)
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems)
            ' Calling the tick handler directly repaints the header at once instead of up to a
            ' second later.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' With init True the preset menu is built for the first time; later calls rebuild it after an
    ''' action.
    ''' </summary>
    Sub SetupMenuItems(Optional init As Boolean = False)
        menus.presetmenu(presetmenuindex, init)

        UpdateMenuValues()
    End Sub
    ''' <summary>
    ''' Each row shows lang.values at base + setting. For example, config.disp.temp = 1 gives
    ''' lang.values(85), and config.disp.reading = 1 gives lang.values(86). Rows 0 to 4 must stay in
    ''' the same order as the preset menu's items.
    ''' </summary>
    Sub UpdateMenuValues()
        menus.item(0).value = lang.values(84 + config.disp.header)
        menus.item(1).value = lang.values(84 + config.disp.temp)
        menus.item(2).value = lang.values(84 + config.disp.od)
        menus.item(3).value = lang.values(84 + config.disp.config)
        menus.item(4).value = lang.values(85 + config.disp.reading)
    End Sub

    Private Sub frmMenuSetupDisplay_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops ticks from drawing into picHeader after the form closes.
        timerUpdateHeader.Enabled = False
    End Sub

    Private Sub frmMenuSetupDisplay_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        lastkeydownobject = Nothing
        ' The menu must exist before SetupForm, which reads menus.count to hide unused rows.
        SetupMenuItems(True)

        SetupForm()

    End Sub
    ''' <summary>
    ''' Lays out a fixed 480-wide screen. Menu rows are 76 tall and 84 apart, from y=94 to row 6
    ''' ending at 674, above the separator at 696. Tags feed menus.buttonid: -1 is quit, -2 is home,
    ''' and 0 to 6 are rows.
    ''' </summary>
    Public Sub SetupForm()
        Dim i As Integer
        picSeparator.Location = New Point(0, 696) : picSeparator.Size = New Size(480, 4)
        picQuit.Location = New Point(16, 708) : picQuit.Size = New Size(216, 76) : picQuit.Tag = -1
        picHome.Location = New Point(248, 708) : picHome.Size = New Size(216, 76) : picHome.Tag = -2

        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)

        picMenu0.Location = New Point(16, 94) : picMenu0.Size = New Size(448, 76) : picMenu0.Tag = 0
        picMenu1.Location = New Point(16, 178) : picMenu1.Size = New Size(448, 76) : picMenu1.Tag = 1
        picMenu2.Location = New Point(16, 262) : picMenu2.Size = New Size(448, 76) : picMenu2.Tag = 2
        picMenu3.Location = New Point(16, 346) : picMenu3.Size = New Size(448, 76) : picMenu3.Tag = 3
        picMenu4.Location = New Point(16, 430) : picMenu4.Size = New Size(448, 76) : picMenu4.Tag = 4
        picMenu5.Location = New Point(16, 514) : picMenu5.Size = New Size(448, 76) : picMenu5.Tag = 5
        picMenu6.Location = New Point(16, 598) : picMenu6.Size = New Size(448, 76) : picMenu6.Tag = 6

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

        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0) : picMenuItems.Add(picMenu1) : picMenuItems.Add(picMenu2) : picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4) : picMenuItems.Add(picMenu5) : picMenuItems.Add(picMenu6)

        ' Hides rows past the menu length. For example, a count of 5 hides picMenu5 and picMenu6.
        For i = 0 To picMenuItems.Count - 1
            picMenuItems(i).Visible = i < menus.count
        Next
        menus.drawbuttons(picQuit, picHome, picMenuItems)

        ' Draws the header at once, then every 1000 ms.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    ''' <summary>
    ''' buttonstate is 2 while pressed and 1 when released, as the mouse handlers pass it.
    ''' </summary>
    Private Sub updateQuitButton(buttonstate As Integer, picQuit As PictureBox)
        Dim pic As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(pic, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, pic)
    End Sub
    Private Sub updateHomeButton(buttonstate As Integer, picHome As PictureBox)
        Dim pic As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(pic, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, pic)
    End Sub

    Private Sub picMenuItems_MouseDown(ByVal sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown,
       picMenu5.MouseDown, picMenu6.MouseDown, picHome.MouseDown, picQuit.MouseDown

        ' N is a row index from 0 up, -1 for quit, -2 for home, or 99, which none of the press
        ' handling acts on.
        Dim N As Integer = menus.buttonid(sender)

        noclickevent = False
        If N >= 0 And N <> 99 Then


            ' Touching the value area acts on press, and noclickevent makes the later Click do
            ' nothing.
            If menus.valuetouched(e.X, e.Y, sender, N) Then
                Call MenuActions()
                noclickevent = True
            End If
            ' Draws the row in its pressed state; MouseUp draws state 1 again.
            menus.picMenuUpDown(sender, 2)
        ElseIf N = -1 Then ' quit
            updateQuitButton(2, picQuit)
        ElseIf N = -2 Then
            updateHomeButton(2, picHome)
        End If

    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As System.Object, e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp,
       picMenu5.MouseUp, picMenu6.MouseUp, picHome.MouseUp, picQuit.MouseUp

        Dim N As Integer = menus.buttonid(sender)
        If N >= 0 And N <> 99 Then
            menus.picMenuUpDown(sender, 1)
        ElseIf N = -1 Then ' quit
            updateQuitButton(1, picQuit)
        ElseIf N = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub
    Private Sub picMenuItems_Click(ByVal sender As System.Object, e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        ' A press that already acted in MouseDown must not act again here.
        If noclickevent Then Exit Sub

        Dim N As Integer = menus.buttonid(sender)
        If N = -1 Then
            menus.action = classmenu.menuaction.quit
        ElseIf N = -2 Then
            menus.action = classmenu.menuaction.quit
            ' This flag makes MenuActions take the quit branch and also marks the quit as a home
            ' press.
            menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.homepress
        ElseIf N <> 99 Then
            menus.curpos = N
            menus.action = classmenu.menuaction.selected
        Else
            ' A 99 button resets the cursor without running MenuActions.
            menus.curpos = 0
            menus.action = classmenu.menuaction.none
        End If

        If N <> 99 Then
            MenuActions()
        End If


    End Sub
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        ' Redraws with the current menus.title each second.
        colourandconnect.drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' All key events come from the form, so any KeyDown before the next KeyUp is dropped,
        ' which filters auto-repeat.
        If lastkeydownobject Is sender Then
            Exit Sub
        Else
            lastkeydownobject = sender
        End If


        showcursor = True

        Select Case e.KeyCode

            Case Keys.Escape
                If e.Shift Then
                    ' Shift+Escape shows home as pressed and plain Escape shows quit; KeyUp then
                    ' performs the click.
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case Keys.D1 To Keys.D9
                ' Digit n selects row n-1 only if n is no greater than the count. With 5 rows, D3
                ' sets curpos 2 and D7 is ignored. The action itself runs on KeyUp.
                If e.KeyCode - Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If

        End Select
    End Sub
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim msevent As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)


        lastkeydownobject = Nothing

        Select Case e.KeyCode

            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If

            Case Keys.Enter 'ok
                ' Items with flag 4 set are not acted on by keys.
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                ' Left and right need flag 2 set and flag 4 clear.
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If

            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If

            Case Keys.Down
                ' Moves the cursor only; the buttons are redrawn to show it.
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems)
            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems)

            Case Keys.D0 To Keys.D9
                ' This runs the selection that KeyDown set for the digit, checked against the row
                ' that KeyDown moved the cursor to.
                If e.KeyCode - Keys.D0 <= menus.count And (menus.item(menus.curpos).flags And 4) = 0 Then
                    MenuActions()
                End If
        End Select
    End Sub
End Class
