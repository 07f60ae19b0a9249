' Edits the serial port baud rate and data bits in config.serial through a touch, mouse and
' keyboard menu. Load copies config.serial into backupserial, builds the items from preset menu
' 13, lays out fixed picture boxes and starts the header and idle-exit timers. The input handlers
' turn events into menus.curpos and menus.action, then call MenuActions. MenuActions applies a
' selection or a left/right toggle, and then either saves and closes on quit or restores the menu
' state and redraws. Baud is held twice: as baudratei, an index into lang.values 29..32, and as
' the integer in config.serial.baud, and UpdateMenuValues re-derives the index from the integer on
' every setup.
Partial Class frmMenuSetupRecordingPortsSerial

    ''' <summary>
    ''' Passed to menus.presetmenu on every SetupMenuItems call, so it decides which item set this
    ''' form rebuilds.
    ''' </summary>
    Private presetmenuindex As Int32 = 13 ' Serial port record menu

    Private Sub MenuActions()
        ' Both timers are stopped so no header redraw or idle exit fires while an action is
        ' serviced; the quit path returns with them still off.
        timerUpdateHeader.Enabled = False

        timerIdleExit.Enabled = False

        lastkeydownobject = Nothing

        ' The snapshot taken here is restored on the non-quit path before SetupMenuItems refreshes
        ' the values.
        menus.backupto(backupmenus)

        'This section for actions that don't change menus
        If menus.action = classmenu.menuaction.selected Then
            'This section for normal selection of an item
            Select Case menus.item(menus.curpos).name
                Case lang.names(41) 'baud
                    ' Chooses among the four baud entries starting at lang.values(29).
                    alist.autolist(baudratei, menus.item(menus.curpos).name, 29, 4)
                    ' The index is turned back into the stored integer, e.g. baudratei 2 parses
                    ' lang.values(31), so baudratei must stay within 0..3.
                    config.serial.baud = System.Convert.ToInt32(lang.values(29 + baudratei))
                Case lang.names(42) 'data bits
                    ' Data bits are stored as the index itself (0 or 1), and lang.values 33 and 34
                    ' supply its labels.
                    alist.autolist(config.serial.wordlen, menus.item(menus.curpos).name, 33, 2)
            End Select
            ' Cleared so the quit check below does not act on a stale selection.
            menus.action = classmenu.menuaction.none

        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            Select Case menus.item(menus.curpos).name
                Case lang.names(41) 'baud
                    ' The bounds 0..3 match the four baud strings read by UpdateMenuValues.
                    menus.togglesetting(baudratei, 0, 3, menus.action)
                    config.serial.baud = System.Convert.ToInt32(lang.values(29 + baudratei))
                Case lang.names(42) 'datbits
                    menus.togglesetting(config.serial.wordlen, 0, 1, menus.action)
            End Select
            menus.action = classmenu.menuaction.none
        End If

        ' Reached by Quit, or by Home, which also sets quittomeasurementdisplay.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then

            ' Saves only when the values differ from the copy taken at load, so an unchanged exit
            ' writes nothing.
            If config.serial.different(backupserial) Then
                config.serial.save()
                syslog.add(classsyslog.types.info, "Serial port configuration changed.")
            End If

            ' Applied on every exit, whether or not anything changed.
            setSerialPorts()

            'Set standardised quit action for use in calling form
            menus.action = classmenu.menuaction.quit

            ' Setting DialogResult on a modal form closes it.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK

            Exit Sub

        End If

        If menus.action <> classmenu.menuaction.quit Then

            ' Reset action after it was serviced, so next pass is not influenced by it!
            menus.action = classmenu.menuaction.none

            menus.restorefrom(backupmenus)

            ' Re-presets the items and re-derives baudratei from config.serial.baud, so the shown
            ' values follow any change just made.
            SetupMenuItems()

            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            'Force immediate update of the header
            timerUpdateHeader_Tick(Nothing, Nothing)

            timerUpdateHeader.Enabled = True

            ' Re-arms idle exit, which was stopped at the top.
            menus.kickIdleExit(timerIdleExit)

        End If
    End Sub

    ''' <summary>
    ''' Copy of config.serial taken at load, compared on quit to decide whether to save.
    ''' </summary>
    Dim backupserial As New classconfig.classserial
    ''' <summary>
    ''' Index 0..3 into the four baud strings; it is -1 only while UpdateMenuValues searches.
    ''' </summary>
    Dim baudratei As Int32

    ''' <summary>
    ''' init is True only from Load and is handed to menus.presetmenu.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        ' set up menu contents
        menus.presetmenu(presetmenuindex, init)

        'Get the required values into a local var for displaying menu values
        UpdateMenuValues()

    End Sub

    Public Sub UpdateMenuValues()

        ' Value integer variables
        Dim valuelist(3) As String
        Dim i As Byte

        valuelist(0) = lang.values(29)
        valuelist(1) = lang.values(30)
        valuelist(2) = lang.values(31)
        valuelist(3) = lang.values(32)

        Dim speeds() As String = valuelist
        baudratei = -1
        ' Finds which of the four strings equals the configured baud, e.g. if it matches
        ' lang.values(31), baudratei becomes 2 and item 0 shows that string.
        For i = 0 To UBound(speeds)
            ' Convert.ToInt32 throws if any of the four strings is not an integer.
            If System.Convert.ToInt32(speeds(i)) = config.serial.baud Then
                baudratei = i
            End If
        Next
        ' An unmatched baud falls back to the first entry on screen, but config.serial.baud stays
        ' as it is until the user changes it.
        If baudratei = -1 Then baudratei = 0

        menus.item(0).value = lang.values(29 + baudratei)
        ' wordlen is used as an offset, so it is expected to be 0 or 1.
        menus.item(1).value = lang.values(33 + config.serial.wordlen)

    End Sub

    WithEvents timerUpdateHeader As New Timer
    WithEvents timerIdleExit As New Timer

    ''' <summary>
    ''' List order gives the button index, which drawbuttons and the visibility loop rely on.
    ''' </summary>
    Dim picMenuItems As New List(Of PictureBox)

    Dim backupmenus As New classmenu

    ''' <summary>
    ''' Reused on every header tick; it matches picHeader's 480x78 size.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

    Private Sub frmMenuSetupRecordingPortsSerial_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The backup is taken before any edit, so the quit comparison sees the values as they
        ' stood on entry.
        config.serial.copycontents(backupserial)
        lastkeydownobject = Nothing

        ' Runs before SetupForm, which reads menus.count to hide unused boxes.
        SetupMenuItems(True)

        Me.SetupForm()

        menus.setupIdleExit(timerIdleExit, 0)

    End Sub

    ''' <summary>
    ''' Places seven 76-pixel menu boxes at an 84-pixel pitch from y=94, with Quit and Home below
    ''' the separator at y=708.
    ''' </summary>
    Sub SetupForm()
        Dim i As Int32

        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        ' Quit and Home carry the Tags -1 and -2, and the menu boxes carry their item index, the
        ' values the handlers compare with menus.buttonid.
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

        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        ' Only boxes with an index below menus.count are shown, e.g. with two items only picMenu0
        ' and picMenu1.
        For i = 0 To picMenuItems.Count - 1
            picMenuItems(i).Visible = i < menus.count
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        ' Draws the header at once instead of waiting for the first 1000 ms tick.
        timerUpdateHeader_Tick(New System.Object, New System.EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    Private Sub updateQuitButton(ByVal buttonstate As Int32, ByVal picQuit As PictureBox)
        ' buttonstate is 2 on press and 1 on release; a new bitmap is drawn on each call.
        Dim bitmap As New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(bitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        menus.showimage(picQuit, bitmap)

    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Int32, ByVal picHome As PictureBox)
        Dim bitmap As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(bitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt) 'home menu (35)

        menus.showimage(picHome, bitmap)

    End Sub


    ''' <summary>
    ''' Set when MouseDown has already run MenuActions for a touch on a value, so the Click that
    ''' follows is ignored.
    ''' </summary>
    Dim noclickevent As Boolean
    ''' <summary>
    ''' Guards against key auto-repeat: KeyDown does nothing while the same sender repeats, until
    ''' KeyUp clears it.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing

    Private Sub picMenuItems_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        Dim buttonid As Int32

        buttonid = menus.buttonid(sender)

        menus.kickIdleExit(timerIdleExit)

        noclickevent = False

        ' Id 99 is left out here; Click treats it as "no action" and resets curpos to 0.
        If buttonid >= 0 And buttonid <> 99 Then

            ' A press on the value area is acted on right away, without waiting for Click.
            If menus.valuetouched(e.X, e.Y, sender, buttonid) Then
                MenuActions()

                noclickevent = True
            End If

            menus.picMenuUpDown(sender, 2)

        ElseIf buttonid = -1 Then

            updateQuitButton(2, picQuit)

        ElseIf buttonid = -2 Then

            updateHomeButton(2, picHome)

        End If
    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim buttonid As Int32

        buttonid = menus.buttonid(sender)

        ' For Quit and Home the idle timer is left stopped, because their Click runs the quit.
        timerIdleExit.Enabled = False


        If buttonid >= 0 And buttonid <> 99 Then

            menus.picMenuUpDown(sender, 1)

            menus.kickIdleExit(timerIdleExit)

        ElseIf buttonid = -1 Then

            updateQuitButton(1, picQuit)

        ElseIf buttonid = -2 Then

            updateHomeButton(1, picHome)

        End If

    End Sub

    Private Sub picMenuItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        Dim buttonid As Int32

        ' Skips the second handling of a press already serviced in MouseDown.
        If noclickevent Then Exit Sub

        buttonid = menus.buttonid(sender)

        If buttonid = -1 Then

            menus.action = classmenu.menuaction.quit

        ElseIf buttonid = -2 Then

            menus.action = classmenu.menuaction.quit
            ' ORs in the home flag without clearing other quittomeasurementdisplay bits, so
            ' MenuActions quits and the caller can see Home was pressed.
            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress

        ElseIf buttonid = 99 Then
            '   nothing action

            menus.curpos = 0
            menus.action = classmenu.menuaction.none
        Else

            menus.curpos = buttonid
            menus.action = classmenu.menuaction.selected

        End If

        If buttonid <> 99 Then MenuActions()

    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick

        drawHeader(headerbitmap, menus.title, False, False)

        picHeader.Image = headerbitmap

    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Ignore repeats of a key still held down.
        If lastkeydownobject Is sender Then

            Exit Sub

        End If

        lastkeydownobject = sender

        timerIdleExit.Enabled = False

        showcursor = True

        Select Case e.KeyCode


            ' Escape only shows the pressed state here; the quit itself runs from KeyUp through
            ' the Click handler.
            Case Keys.Escape

                If e.Shift Then

                    picMenuItems_MouseDown(picHome, New MouseEventArgs(MouseButtons.XButton1, 0, 0, 0, 0))

                Else

                    'simulate mouse down on quit button
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(MouseButtons.XButton1, 0, 0, 0, 0))

                End If

            Case Keys.D1 To Keys.D9

                ' Digit keys pick items by number, e.g. D3 sets curpos 2, but only if 3 <=
                ' menus.count.
                If (e.KeyCode - Keys.D0) <= menus.count Then

                    menus.curpos = e.KeyCode - Keys.D1

                    menus.action = classmenu.menuaction.selected

                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

                End If

        End Select

        ' Idle exit is re-armed unless a quit is pending.
        If menus.action <> classmenu.menuaction.quit Then

            menus.kickIdleExit(timerIdleExit)

        End If

    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim dummy As MouseEventArgs

        dummy = New MouseEventArgs(MouseButtons.XButton1, 0, 0, 0, 0)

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

                ' Enter acts only when the item's selectable flag is clear.
                If (menus.item(menus.curpos).flags And classmenu.enummenuitemflags.selectable) = 0 Then

                    menus.action = classmenu.menuaction.selected

                    MenuActions()

                End If

            Case Keys.Left

                ' Left/Right adjust only items flagged adjustable and not selectable.
                If CBool(menus.item(menus.curpos).flags And classmenu.enummenuitemflags.adjustable) And Not CBool(menus.item(menus.curpos).flags And classmenu.enummenuitemflags.selectable) Then

                    'Set the action to adjust left
                    menus.action = classmenu.menuaction.left

                    'Perform the toggle action and restore the primarymenu state
                    MenuActions()

                    'Redraw the buttons and redisplay
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

                End If

            Case Keys.Right

                If CBool(menus.item(menus.curpos).flags And classmenu.enummenuitemflags.adjustable) And Not CBool(menus.item(menus.curpos).flags And classmenu.enummenuitemflags.selectable) Then

                    'Set the action to adjust right
                    menus.action = classmenu.menuaction.right

                    'Perform the toggle action and restore the primarymenu state
                    MenuActions()

                    'Redraw the buttons and redisplay
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

                End If

            Case Keys.Down

                menus.Menu_Down()

                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.Up

                menus.Menu_Up()

                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.D0 To Keys.D9

                ' On release, runs the selection set by KeyDown; D0, which KeyDown ignores, runs
                ' MenuActions with whatever action is pending.
                If (e.KeyCode - Keys.D0) <= menus.count And Not CBool(menus.item(menus.curpos).flags And classmenu.enummenuitemflags.selectable) Then 'disregard menu item key selection if item is selectable

                    MenuActions()

                End If
        End Select

    End Sub


    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick

        menus.actionIdleExit(timerIdleExit)

        ' Cleared so the simulated Home click is not skipped by a pending MouseDown flag.
        noclickevent = False

        picMenuItems_Click(picHome, Nothing)

    End Sub

    Private Sub frmMenuSetupRecordingPortsSerial_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' Stops the ticks so neither timer draws or exits while the form closes.
        timerUpdateHeader.Enabled = False

        timerIdleExit.Enabled = False

    End Sub
End Class
