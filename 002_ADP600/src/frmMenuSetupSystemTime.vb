' A touch-and-keyboard settings menu for the system date format, local (summer) time, a time
' server name, and either setting the clock or a local time offset, built on the shared
' globals.menus object. Load fills four menu rows, lays out fixed picture boxes, starts a
' one-second header redraw, arms the idle-exit timer and snapshots the date/time settings. Mouse,
' key and idle events all turn into a button id, a cursor position (curpos) and an action on
' globals.menus, then call MenuActions. MenuActions either opens an input dialog or steps a value
' and then rebuilds the menu, or, on quit or home, saves the settings only if they differ from the
' snapshot and closes with OK.
Imports O2S.Components.PDF4NET

Public Class frmMenuSetupSystemTime

    'button states for drawing
    Dim presetmenuindex As Integer = 9

    ''' <summary>
    ''' Copy of the date/time settings taken at load; MenuActions compares against it so the save
    ''' runs only when something changed.
    ''' </summary>
    Dim backupdatetime As New classconfig.classdatetime
    ''' <summary>
    ''' Key auto-repeat latch: the first KeyDown stores its sender and repeated KeyDowns from the
    ''' same sender return at once until KeyUp or MenuActions clears it.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set when MouseDown already ran MenuActions for a touch in the value area, so the Click that
    ''' follows on the same press does nothing.
    ''' </summary>
    Dim noclickevent As Boolean

    ''' <summary>
    ''' Redraws the title header once a second while the menu is idle; stopped during MenuActions
    ''' and on closing.
    ''' </summary>
    Dim WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' When it fires, the menu leaves as if Home were pressed.
    ''' </summary>
    Dim WithEvents timerIdleExit As New Timer
    ''' <summary>
    ''' The seven row boxes in tag order 0 to 6, passed to drawbuttons and used to hide rows beyond
    ''' the menu count.
    ''' </summary>
    Dim picMenuItems As New List(Of PictureBox)

    'backup of configuration before clicking "configure array"
    Dim backupmenus As New classmenu

    ''' <summary>
    ''' One bitmap reused by every header redraw.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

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
    ''' Load calls this with init True to clear the shared menu first; MenuActions calls it without
    ''' init after restoring the menu, so the labels and values are refreshed in place.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        If init Then globals.menus.clear()

        globals.menus.title = globals.lang.titles(24)

        'setup each menu item
        globals.menus.item(0).setup(globals.lang.names(36), 3)     'Date format
        globals.menus.item(1).setup(globals.lang.names(37), 1)     'Use local time
        globals.menus.item(2).setup(globals.lang.names(410), 1)     'Set time from time server

        ' With no time server, row 3 sets the clock directly; with a server, it edits the local
        ' time offset.
        If globals.config.datetime.timeserver = "" Then
            globals.menus.item(3).setup(globals.lang.names(38), 0)     'Set date and time
        Else
            globals.menus.item(3).setup(globals.lang.names(411), 1)     'Local time offset
        End If


        ' Only rows 0 to 3 exist, so SetupForm hides picMenu4 to picMenu6.
        globals.menus.count = 4

        'setup values for each item
        UpdateMenuValues()

    End Sub

    Public Sub UpdateMenuValues()

        ' The format setting indexes language values from 27, the same base autolist uses, so
        ' format 0 shows values(27) and format 1 shows values(28).
        globals.menus.item(0).value = globals.lang.values(27 + globals.config.datetime.format)
        ' Summer time indexes from base 2, so 0 shows values(2) and 1 shows values(3).
        globals.menus.item(1).value = globals.lang.values(2 + globals.config.datetime.summertime)
        ' With no server, row 3 (set date and time) gets no value text here.
        If globals.config.datetime.timeserver = "" Then
            globals.menus.item(2).value = globals.lang.values(171)
        Else
            globals.menus.item(2).value = globals.config.datetime.timeserver
            ' The hours keep their sign and the minutes are made positive, so an offset of -5:30
            ' (Hours -5, Minutes -30) shows as "-05:30".
            globals.menus.item(3).value = globals.config.datetime.localtimeoffset.Hours.ToString("00") & ":" & Math.Abs(globals.config.datetime.localtimeoffset.Minutes).ToString("00")
        End If

    End Sub

    ''' <summary>
    ''' Stops both timers so no header redraw or idle exit runs after the form closes.
    ''' </summary>
    Private Sub frmMenuSetupSystemTime_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' The menu is set up before the form because SetupForm reads the menu count and draws the
    ''' buttons from it.
    ''' </summary>
    Private Sub frmMenuSetupSystemTime_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lastkeydownobject = Nothing

        ' setup the menu
        SetupMenuItems(True)

        'setup the form
        SetupForm()

        picPleasewait.Visible = False

        'configure the idle exittimeout
        globals.menus.setupIdleExit(timerIdleExit, 0)

        'backup config, so we don't needlessly write back the config 
        globals.config.datetime.copycontents(backupdatetime)

    End Sub

    ''' <summary>
    ''' Places all boxes at fixed pixel positions; rows are 84 px apart from y 94 to 598. Tags 0 to
    ''' 6 mark menu rows and -1 and -2 mark Quit and Home, the ids the event handlers act on.
    ''' </summary>
    Public Sub SetupForm()

        'Form format
        picSeparator.Location = New System.Drawing.Point(0, 696)
        picSeparator.Size = New System.Drawing.Size(480, 4)

        picQuit.Location = New System.Drawing.Point(16, 708)
        picQuit.Size = New System.Drawing.Size(216, 76)
        picQuit.Tag = -1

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

        Me.BackColor = globals.mainbackcolour
        Me.picSeparator.BackColor = globals.separatorcolor

        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        ' With a count of 4, rows 0 to 3 are visible and rows 4 to 6 are hidden.
        For mypictureindex As Integer = 0 To picMenuItems.Count - 1
            picMenuItems.Item(mypictureindex).Visible = (mypictureindex < globals.menus.count)
        Next

        globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        ' Draws the header once immediately instead of waiting one interval for the first tick.
        timerUpdateHeader_Tick(New System.Object, New System.EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    ''' <summary>
    ''' Redraws Quit in a button state: the mouse handlers pass 2 on press and 1 on release, and the
    ''' image is sized to the box.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim iconbmp As Bitmap
        Dim icongraphics As System.Drawing.Graphics

        iconbmp = New Bitmap(picQuit.Width, picQuit.Height)
        icongraphics = System.Drawing.Graphics.FromImage(iconbmp)

        globals.drawiconbutton(iconbmp, buttonstate, globals.lang.keyrefs(1), globals.MENUICONS_REDQUIT, True, globals.buttoncolouropt)
        icongraphics.Dispose()

        globals.menus.showimage(picQuit, iconbmp)

    End Sub

    ''' <summary>
    ''' Same as the Quit button, with the Home key text and icon.
    ''' </summary>
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim iconbmp As Bitmap
        Dim icongraphics As System.Drawing.Graphics

        iconbmp = New Bitmap(picHome.Width, picHome.Height)
        icongraphics = System.Drawing.Graphics.FromImage(iconbmp)

        globals.drawiconbutton(iconbmp, buttonstate, globals.lang.keyrefs(35), globals.MENUICONS_HOME, True, globals.buttoncolouropt)
        icongraphics.Dispose()

        globals.menus.showimage(picHome, iconbmp)

    End Sub

    ''' <summary>
    ''' Press handler shared by all rows and both bottom buttons; it gives pressed feedback, and a
    ''' touch in a row's value area acts at once.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
            picMenu0.MouseDown, _
            picMenu1.MouseDown, _
            picMenu2.MouseDown, _
            picMenu3.MouseDown, _
            picMenu4.MouseDown, _
            picMenu5.MouseDown, _
            picMenu6.MouseDown, _
            picQuit.MouseDown, _
            picHome.MouseDown

        Dim buttonid As Integer

        buttonid = globals.menus.buttonid(sender)

        'reset the idle exit timer
        globals.menus.kickIdleExit(timerIdleExit)
        noclickevent = False

        ' An id of 99 marks a disabled row, which gets no feedback here.
        If (buttonid >= 0) And (buttonid <> 99) Then
            'falls cleanly on a menu item
            If globals.menus.valuetouched(e.X, e.Y, sender, buttonid) Then
                'clicked within the value area, do menuaction here, so no click event raised
                MenuActions()
                ' MenuActions has already handled this press, so the Click raised after release
                ' must be ignored.
                noclickevent = True
            End If

            ' Draws the row in its pressed state (2); MouseUp restores state 1.
            globals.menus.picMenuUpDown(sender, 2)

        ElseIf buttonid = -1 Then
            updateQuitButton(2, picQuit)

        ElseIf buttonid = -2 Then
            updateHomeButton(2, picHome)
        End If

    End Sub

    ''' <summary>
    ''' The idle timer is stopped and restarted only for menu rows, so after a Quit or Home release
    ''' it stays off while Click ends the menu.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            picMenu0.MouseUp, _
            picMenu1.MouseUp, _
            picMenu2.MouseUp, _
            picMenu3.MouseUp, _
            picMenu4.MouseUp, _
            picMenu5.MouseUp, _
            picMenu6.MouseUp, _
            picQuit.MouseUp, _
            picHome.MouseUp

        Dim buttonid As Integer

        buttonid = globals.menus.buttonid(sender)

        'reset the wakeup timer
        timerIdleExit.Enabled = False

        If (buttonid >= 0) And (buttonid <> 99) Then
            globals.menus.picMenuUpDown(sender, 1)
            globals.menus.kickIdleExit(timerIdleExit)

        ElseIf buttonid = -1 Then
            updateQuitButton(1, picQuit)

        ElseIf buttonid = -2 Then
            updateHomeButton(1, picHome)
        End If

    End Sub

    ''' <summary>
    ''' Turns the clicked button into a menu action and runs it; keyboard and idle-exit code also
    ''' call this directly with Nothing as the event data.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            picMenu0.Click, _
            picMenu1.Click, _
            picMenu2.Click, _
            picMenu3.Click, _
            picMenu4.Click, _
            picMenu5.Click, _
            picMenu6.Click, _
            picQuit.Click, _
            picHome.Click

        Dim buttonid As Integer

        ' Skipped when MouseDown already ran the action for this press.
        If noclickevent Then Exit Sub
        ' get the sender's buttonid
        buttonid = globals.menus.buttonid(sender)

        If buttonid = -1 Then
            globals.menus.action = classmenu.menuaction.quit


        ElseIf buttonid = -2 Then
            ' Home quits like Quit but also adds the homepress flag, which MenuActions treats as a
            ' quit request.
            globals.menus.action = classmenu.menuaction.quit
            globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress

        ElseIf buttonid <> 99 Then
            ' Row tags equal menu item indexes, so the clicked row becomes the cursor position.
            globals.menus.curpos = buttonid
            globals.menus.action = classmenu.menuaction.selected

        Else
            'disabled item clicked.
            globals.menus.curpos = 0
            globals.menus.action = classmenu.menuaction.none

        End If

        ' Disabled rows only reset the cursor to row 0; nothing runs.
        If buttonid <> 99 Then
            MenuActions()
        End If

    End Sub

    ''' <summary>
    ''' Also called directly with dummy or Nothing arguments to redraw the header at once.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(headerbitmap, globals.menus.title)
        picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' Key presses only prepare state (pressed buttons, cursor); the matching KeyUp carries out the
    ''' action.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If lastkeydownobject Is sender Then
            Exit Sub
        Else
            lastkeydownobject = sender
        End If

        'reset the wakeup timer
        timerIdleExit.Enabled = False
        showcursor = True

        Select Case e.KeyCode

            Case Keys.Escape
                If e.Shift Then
                    ' Shift+Escape shows Home as pressed and plain Escape shows Quit; KeyUp then
                    ' sends the click.
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If

            Case Keys.D1 To Keys.D9
                ' KeyCode minus 48 is the digit, so '3' (51) passes when the count is at least 3
                ' and sets curpos to 2, then redraws to highlight it.
                If (e.KeyCode - 48) <= menus.count Then
                    menus.curpos = e.KeyCode - 49
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

        End Select

        ' The idle timer restarts unless a quit is already pending.
        If globals.menus.action <> classmenu.menuaction.quit Then
            globals.menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim clickevent As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        ' Releasing any key re-arms KeyDown handling.
        lastkeydownobject = Nothing

        'reset the wakeup timer
        globals.menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode

            Case Keys.Escape
                If e.Shift Then
                    ' Completes the Escape press drawn in KeyDown by clicking Home or Quit.
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If

            Case Keys.Enter
                'only do the action if it can be pressed.
                If (globals.menus.item(globals.menus.curpos).flags And classmenu.structuremenuflags.disabled) = 0 Then
                    globals.menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                ' Left and right step a value only on rows flagged as settable and not disabled;
                ' MenuActions reacts only on row 0.
                If ((globals.menus.item(globals.menus.curpos).flags And classmenu.structuremenuflags.issettable) <> 0) And ((globals.menus.item(globals.menus.curpos).flags And classmenu.structuremenuflags.disabled) = 0) Then

                    globals.menus.action = classmenu.menuaction.left
                    MenuActions()

                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Right
                If ((globals.menus.item(globals.menus.curpos).flags And classmenu.structuremenuflags.issettable) <> 0) And ((globals.menus.item(globals.menus.curpos).flags And classmenu.structuremenuflags.disabled) = 0) Then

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

            ' Uses the same digit test as KeyDown; MenuActions then acts on the curpos and
            ' selected action KeyDown stored.
            Case Keys.D0 To Keys.D9
                'only do the action if it can be pressed.
                If ((e.KeyCode - 48) <= menus.count) And ((globals.menus.item(globals.menus.curpos).flags And classmenu.structuremenuflags.disabled) = 0) Then
                    MenuActions()
                End If

        End Select

    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick

        ' Lets the menu object handle the timeout, then leaves through the Home path; noclickevent
        ' is cleared so the Click is not skipped.
        globals.menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)

    End Sub


    ''' <summary>
    ''' Select: the date format and local (summer) time from lists, the time server name typed in,
    ''' and row 3 sets the clock when there is no time server or else takes the local time offset
    ''' in hours. Left and right step the date format. Leaving saves the settings only if they
    ''' changed from the copy taken on load.
    ''' </summary>
    Private Sub MenuActions()
        ' Timers and the key latch are cleared first because the dialogs opened below take over
        ' input while they are shown.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing
        ' The shared menu state is saved here and restored before the menu is rebuilt on return.
        globals.menus.backupto(backupmenus)

        If globals.menus.action = classmenu.menuaction.selected Then
            Select Case globals.menus.curpos
                Case 0
                    ' Lists the date formats as two entries starting at language value 27,
                    ' matching UpdateMenuValues.
                    globals.alist.autolist(globals.config.datetime.format, globals.menus.item(0).name, 27, 2)
                Case 1
                    globals.alist.autolist(globals.config.datetime.summertime, globals.menus.item(1).name, 2, 2)
                Case 2
                    globals.alphain.title = globals.menus.title
                    globals.alphain.caption = globals.menus.item(2).name
                    globals.alphain.note = ""
                    ' Empty text is accepted so the server can be cleared, which switches row 3
                    ' back to setting the clock; the flag is reset after the dialog.
                    globals.alphain.allownull = True
                    globals.alphain.maxtextlen = 50
                    globals.alphain.text = globals.config.datetime.timeserver
                    globals.alphain.showdialog()
                    globals.alphain.allownull = False
                    If globals.alphain.action = classalphain.alphainaction.enter Then
                        ' Trimming makes a blank entry count as no server.
                        globals.config.datetime.timeserver = globals.alphain.text.Trim
                    End If
                Case 3
                    If globals.config.datetime.timeserver = "" Then
                        globals.datetimein.setinstrumenttimedate()
                    Else
                        ' The offset is edited in hours, within -12 to 14.
                        Dim hours As Double = globals.config.datetime.localtimeoffset.TotalHours
                        globals.numin.showdialoglimitedrange(globals.menus.title, globals.menus.item(3).name, hours, &H23, "", True, True, False, -12, 14)
                        If globals.numin.action = classnumin.actionresults.entered Then
                            ' Hours are rounded to whole minutes: 5.75 becomes 345 minutes (05:45)
                            ' and -3.5 becomes -210 minutes (-03:30).
                            globals.config.datetime.localtimeoffset = TimeSpan.FromMinutes(Math.Round(hours * 60))
                        End If
                    End If
            End Select
            ' Clearing the action sends control to the rebuild branch below unless Home set the
            ' quit flag.
            globals.menus.action = classmenu.menuaction.none

        ElseIf globals.menus.action = classmenu.menuaction.left Or globals.menus.action = classmenu.menuaction.right Then
            If globals.menus.curpos = 0 Then
                ' Steps the date format between 0 and 1 in the direction of the key.
                globals.menus.togglesetting(globals.config.datetime.format, 0, 1, globals.menus.action)
            End If
            globals.menus.action = classmenu.menuaction.none
        End If

        ' Quit, or a pending Home request, ends the menu; the settings are saved only if they
        ' differ from the load-time copy, and the OK result closes the dialog.
        If globals.menus.action = classmenu.menuaction.quit Or globals.menus.quittomeasurementdisplay Then
            globals.menus.action = classmenu.menuaction.quit
            If globals.config.datetime.different(backupdatetime) Then globals.config.datetime.save()
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            globals.menus.action = classmenu.menuaction.none
            ' Restores the menu and runs SetupMenuItems again, because the row 3 label depends on
            ' the time server; then redraws and restarts both timers.
            globals.menus.restorefrom(backupmenus)
            ' Run again because the label of row 3 depends on the time server.
            SetupMenuItems()
            globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            globals.menus.kickIdleExit(timerIdleExit)
        End If
    End Sub
End Class
