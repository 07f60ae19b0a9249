''' <summary>
''' Shows a touch and keyboard menu for editing an export options object (format, destination,
''' schedule, auto-clear) and a read-only last-export row, writing choices straight into the public
''' exportoptions. Mouse, key and idle-timer events all set the action and curpos of the shared
''' menus object and then call MenuActions. MenuActions either opens a list picker or steps a value,
''' puts the menu state back from a snapshot and rebuilds and redraws the rows. Callers must set
''' exportoptions (and title) before Load, because Load localizes the choice tables and then fills
''' the rows from exportoptions. The form ends by setting DialogResult to OK once a quit is pending,
''' and Closing stops both timers.
''' </summary>
Public Class frmMenuDataSavedOptionsExport
    ''' <summary>
    ''' Holds the sender of the last KeyDown until KeyUp clears it, so auto-repeated KeyDown events
    ''' from the same sender are ignored.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing

    Public title As String = ""
    Public exportoptions As classconfig.classlogoptions

    ''' <summary>
    ''' Choice tables indexed directly by the integer option values; Load overwrites these
    ''' placeholder strings with localized ones. Their lengths must match the toggle bounds in
    ''' MenuActions: 0..1, 0..1 and 0..3.
    ''' </summary>
    Dim strFormat() As String = {"csv", "pdf"}
    Dim strDestination() As String = {"usb", "ftp"}
    Dim strScheduled() As String = {"none", "daily", "weekly", "monthly"}

    ''' <summary>
    ''' Set by MouseDown when a touch landed on a row's value and MenuActions already ran, so the
    ''' Click that follows does not run the action a second time.
    ''' </summary>
    Dim noclickevent As Boolean

    ''' <summary>
    ''' Redraws the header every 1000 ms once SetupForm sets its interval; the idle timer is
    ''' configured by menus.setupIdleExit and on each tick simulates a Home press.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Windows.Forms.Timer()
    Private WithEvents timerIdleExit As New Windows.Forms.Timer()

    Dim picMenuItems As New List(Of PictureBox)

    ''' <summary>
    ''' Snapshot of the shared menus state taken at the start of MenuActions and restored after a
    ''' non-quitting action, before the rows are rebuilt.
    ''' </summary>
    Dim backupmenus As New classmenu

    ''' <summary>
    ''' One header bitmap reused on every tick instead of allocating a new one each second.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' The images currently shown on Quit and Home, kept so the previous one can be disposed when a
    ''' new state is drawn.
    ''' </summary>
    Dim quitbitmap As Bitmap = Nothing
    Dim homebitmap As Bitmap = Nothing

    ''' <summary>
    ''' Both timers are stopped and the key-repeat guard cleared while the action runs. Row 4 (last
    ''' exported) has no case, so selecting or toggling it changes nothing.
    ''' </summary>
    Private Sub MenuActions()
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        menus.backupto(backupmenus)

        ' Select opens a list picker for the current row, which writes the chosen index back into
        ' the matching exportoptions field.
        If menus.action = classmenu.menuaction.selected Then
            Select Case menus.item(menus.curpos).name
                Case lang.names(369)
                    alist.autolistfromarray(exportoptions.format, menus.selecteditem.name, strFormat, False, True)
                Case lang.names(370)
                    alist.autolistfromarray(exportoptions.destination, menus.selecteditem.name, strDestination, False, True)
                Case lang.names(371)
                    alist.autolistfromarray(exportoptions.scheduled, menus.selecteditem.name, strScheduled, False, True)
                Case lang.names(372)
                    alist.autolist(exportoptions.autoclear, menus.selecteditem.name, 2, 2)
            End Select
            menus.action = classmenu.menuaction.none
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            Select Case menus.item(menus.curpos).name
                Case lang.names(369)
                    ' Left or right steps the field between the given bounds; for example
                    ' scheduled is limited to 0..3, the four entries of strScheduled.
                    menus.togglesetting(exportoptions.format, 0, 1, menus.action)
                Case lang.names(370)
                    menus.togglesetting(exportoptions.destination, 0, 1, menus.action)
                Case lang.names(371)
                    menus.togglesetting(exportoptions.scheduled, 0, 3, menus.action)
                Case lang.names(372)
                    menus.togglesetting(exportoptions.autoclear, 0, 1, menus.action)
            End Select
            menus.action = classmenu.menuaction.none
        End If

        ' quittomeasurementdisplay takes part in a bitwise Or with a Boolean, so any nonzero flag
        ' (such as homepress from Home) forces a quit here. Setting DialogResult closes the modal
        ' form.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

        ' If not quitting, the snapshot is restored, the rows are rebuilt so new values show, and
        ' the header and both timers are restarted.
        If menus.action <> classmenu.menuaction.quit Then
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' Passing True clears menus first; only Load does this, while MenuActions rebuilds over the
    ''' restored state.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        If init Then menus.clear()
        menus.item(0).setup(lang.names(369), 3, "", 0)
        menus.item(1).setup(lang.names(370), 3, "", 0)
        menus.item(2).setup(lang.names(371), 3, "", 0)
        menus.item(3).setup(lang.names(372), 3, "", 0)
        menus.item(4).setup(lang.names(373), 5, "", 0)
        ' The count also decides row visibility in SetupForm: with 5, picMenu5 and picMenu6 stay
        ' hidden.
        menus.count = 5

        UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()
        ' Each stored value is used as an array index, so a value outside its table's range throws
        ' IndexOutOfRangeException.
        menus.item(0).value = strFormat(exportoptions.format)
        menus.item(1).value = strDestination(exportoptions.destination)
        menus.item(2).value = strScheduled(exportoptions.scheduled)
        menus.item(3).value = lang.values(2 + exportoptions.autoclear)
        ' New DateTime() is year 1, so any real export date shows as text, while an unset default
        ' date shows lang.values(7), the same label as schedule "none".
        If exportoptions.lastexported.Year > New DateTime().Year Then
            menus.item(4).value = exportoptions.lastexported.ToString(config.datetime.currentdateformat & " HH:mm:ss")
        Else
            menus.item(4).value = lang.values(7)
        End If
    End Sub

    Private Sub frmMenuDataSavedOptionsExport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' Order matters: the tables must be localized before SetupMenuItems reads them, and SetupForm
    ''' needs menus.count already set to hide unused rows.
    ''' </summary>
    Private Sub frmMenuDataSavedOptionsExport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        lastkeydownobject = Nothing

        strFormat(0) = lang.values(173)
        strFormat(1) = lang.values(118)
        strDestination(0) = lang.values(117)
        strDestination(1) = lang.values(175)
        strScheduled(0) = lang.values(7)
        strScheduled(1) = lang.values(176)
        strScheduled(2) = lang.values(177)
        strScheduled(3) = lang.values(178)

        SetupMenuItems(True)

        SetupForm()
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    ''' <summary>
    ''' Fixed 480-pixel-wide layout with a 78-high header and seven 76-high rows on an 84-pixel
    ''' pitch from y=94 (94, 178 … 598), then the separator at 696 and Quit/Home at 708. Tags hold
    ''' the row index 0..6, with -1 for Quit and -2 for Home, matching the codes the mouse handlers
    ''' compare buttonid results against.
    ''' </summary>
    Public Sub SetupForm()
        Dim i As Integer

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

        For i = 0 To picMenuItems.Count - 1
            picMenuItems(i).Visible = (i < menus.count)
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        ' Draws the header at once so it is not blank until the first tick a second later.
        timerUpdateHeader_Tick(New Object, New System.EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    ''' <summary>
    ''' Draws the given state (2 pressed in MouseDown, 1 normal in MouseUp) into a new bitmap sized
    ''' to the box. The old bitmap is disposed only after the box shows the new one.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bm As Bitmap

        bm = New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(bm, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        picQuit.Image = bm
        If quitbitmap IsNot Nothing Then quitbitmap.Dispose()
        quitbitmap = bm
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bm As Bitmap

        bm = New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(bm, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        picHome.Image = bm
        If homebitmap IsNot Nothing Then homebitmap.Dispose()
        homebitmap = bm
    End Sub

    ''' <summary>
    ''' Ids 0 and up other than 99 are menu rows; a touch on the value area runs the action right
    ''' away. Escape in KeyDown calls this with a Nothing argument, passing only Quit or Home, whose
    ''' branches do not read e.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        Dim i As Integer

        i = menus.buttonid(sender)

        menus.kickIdleExit(timerIdleExit)
        noclickevent = False

        If i >= 0 And i <> 99 Then
            If menus.valuetouched(e.X, e.Y, sender, i) Then
                MenuActions()
                noclickevent = True
            End If

            menus.picMenuUpDown(sender, 2)
        ElseIf i = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf i = -2 Then
            updateHomeButton(2, picHome)
        End If
    End Sub

    ''' <summary>
    ''' Stops the idle timer and returns the button to its normal look; only the row branch restarts
    ''' the timer.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim i As Integer

        i = menus.buttonid(sender)

        timerIdleExit.Enabled = False

        If i >= 0 And i <> 99 Then
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(timerIdleExit)
        ElseIf i = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf i = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

    ''' <summary>
    ''' Skipped when MouseDown already acted. Quit and Home both request a quit, and Home also ORs
    ''' in the homepress flag, which stays on menus. Id 99 resets curpos to 0 and runs no action.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        Dim i As Integer

        If Not noclickevent Then
            i = menus.buttonid(sender)
            If i = -1 Then
                menus.action = classmenu.menuaction.quit
            ElseIf i = -2 Then
                menus.action = classmenu.menuaction.quit
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf i <> 99 Then
                menus.curpos = i
                menus.action = classmenu.menuaction.selected
            Else
                menus.curpos = 0
                menus.action = classmenu.menuaction.none
            End If

            If i <> 99 Then
                MenuActions()
            End If
        End If
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(headerbitmap, title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' Escape only shows Quit (or Home with Shift) pressed; KeyUp performs the click. A digit
    ''' selects a row without acting: D3 gives i = 3, and because 3 &lt;= 5 curpos becomes 2. Keys
    ''' 6–9 are ignored with five rows.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim i As Integer

        If lastkeydownobject Is sender Then
            Exit Sub
        Else
            lastkeydownobject = sender
        End If

        timerIdleExit.Enabled = False
        showcursor = True

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, Nothing)
                Else
                    picMenuItems_MouseDown(picQuit, Nothing)
                End If
            Case Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                i = e.KeyCode - Keys.D0
                If i <= menus.count Then
                    menus.curpos = i - 1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    ''' <summary>
    ''' Clearing lastkeydownobject re-arms KeyDown for the next press.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim i As Integer
        Dim EmptyMouseEventArgs As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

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
                ' Flag bit 4 blocks Enter, Left, Right and digits on the current row, and
                ' Left/Right also need bit 2 set.
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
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
            ' Runs the selection that KeyDown set for the same digit, using the same count check.
            Case Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9, Keys.D0
                i = e.KeyCode - Keys.D0
                If i <= menus.count And (menus.item(menus.curpos).flags And 4) = 0 Then
                    MenuActions()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Clears noclickevent so the simulated Home click is not suppressed; the Home branch then
    ''' quits with the homepress flag set.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub
End Class
