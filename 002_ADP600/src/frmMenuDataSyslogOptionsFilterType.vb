''' <summary>
''' Lets the user choose which of seven syslog types pass a filter, kept as bits 0–6 of a Long. The
''' caller sets filterpass before showing the form, and Load copies it into the working mask filter.
''' The edited mask is written back to filterpass only when a quit is committed, together with
''' DialogResult OK. Mouse, key and idle-timer handlers all set curpos and action on the shared
''' menus object and then call MenuActions. MenuActions changes the bit for the current row, then
''' either closes the form or rebuilds and redraws the seven rows. One timer redraws the header
''' every second, and a second timer drives an idle exit that acts like a home press.
''' </summary>
Public Class frmMenuDataSyslogOptionsFilterType

    ''' <summary>
    ''' Filter mask passed in by the caller and read back after the form closes. Bit n set means row
    ''' n, which shows syslog type n+1, is selected.
    ''' </summary>
    Public filterpass As Long
    ''' <summary>
    ''' filter is the working copy the rows edit, so a quit refused by the empty-selection warning
    ''' leaves filterpass unchanged. lastkeydownobject holds the sender of the last handled KeyDown
    ''' until KeyUp clears it.
    ''' </summary>
    Private filter As Long, lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set by MouseDown when a press has already run MenuActions, so the Click from that same press
    ''' does not act a second time.
    ''' </summary>
    Private noclickevent As Boolean
    ''' <summary>
    ''' timerUpdateHeader redraws the header once a second. timerIdleExit is armed through
    ''' menus.kickIdleExit, and its tick closes the form by simulating a home click.
    ''' </summary>
    Dim WithEvents timerUpdateHeader As New Timer, timerIdleExit As New Timer

    'object lists
    Dim picMenuItems As New List(Of PictureBox)

    'temp menu backup
    Private backupmenus As New classmenu

    'header bitmap
    Dim headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Runs after an input handler has set menus.curpos and menus.action. It edits the bit for the
    ''' current row, then either commits and closes the form or restores, rebuilds and redraws the
    ''' menu.
    ''' </summary>
    Private Sub MenuActions()

        Dim temp As Integer

        timerUpdateHeader.Enabled = False    'get rid of spurious events
        timerIdleExit.Enabled = False        'get rid of spurious events

        lastkeydownobject = Nothing

        menus.backupto(backupmenus) 'in case a sub menu is involved

        ' Reads the current row's bit as 0 or 1 by masking and then dividing by the same power of
        ' two. For example, with filter 5 (binary 101), curpos 2 gives (5 And 4)/4 = 1 and curpos
        ' 1 gives (5 And 2)/2 = 0.
        temp = CInt((filter And (2 ^ menus.curpos)) / (2 ^ menus.curpos))

        ' A selection opens the popup list with the bit value and the row name, while Left and
        ' Right toggle the value between 0 and 1. Both branches reset the action, so the quit test
        ' below cannot fire.
        If menus.action = classmenu.menuaction.selected Then
            'call popup list
            alist.autolist(temp, menus.item(menus.curpos).name, 0, 2)
            menus.action = classmenu.menuaction.none
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            menus.togglesetting(temp, 0, 1, menus.action)
            menus.action = classmenu.menuaction.none
        End If

        ' Writes temp back by clearing the row's bit and adding temp at that position. For
        ' example, filter 5, curpos 2 and temp toggled to 0 give 5 And 251 = 1, plus 0 = 1. The
        ' 255 mask keeps only the low eight bits.
        filter = filter And (255 - 2 ^ menus.curpos)
        filter = filter + temp * 2 ^ menus.curpos

        ' A quit comes from the quit or home button, Escape or the idle timer. A non-zero
        ' quittomeasurementdisplay counts as a quit as well.
        If (menus.action = classmenu.menuaction.quit) Or (menus.quittomeasurementdisplay) Then
            ' A plain quit is refused when none of the seven type bits (mask 127) is set: the
            ' warning is shown, the action is reset and the form stays open. A home press or idle
            ' exit sets quittomeasurementdisplay, skips this check and commits even an empty mask.
            If ((filter And 127) = 0) And (menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no) Then
                msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(214, 1), "", 7, False, False, False, False, False, True)
                If menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no Then
                    menus.action = classmenu.menuaction.none
                Else
                    menus.action = classmenu.menuaction.quit
                    Me.DialogResult = DialogResult.OK
                End If
            Else
                ' Commits the working mask. Setting DialogResult closes the modal form, which
                ' raises Closing and stops both timers.
                filterpass = filter
                menus.action = classmenu.menuaction.quit
                Me.DialogResult = DialogResult.OK
            End If
        End If

        ' Whenever the form stays open, the menu state saved before the action is restored and the
        ' rows are rebuilt, so their value text matches the new filter before the redraw.
        If menus.action <> classmenu.menuaction.quit Then

            menus.action = classmenu.menuaction.none

            'restore from menu backup
            menus.restorefrom(backupmenus)
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Call timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)

        End If


    End Sub

    ''' <summary>
    ''' Sets up the menu items
    ''' </summary>
    Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        ' Row n is labelled with syslog type n+1. There are always seven rows, matching bits 0–6
        ' of filter and the seven picMenu boxes.
        For n As Integer = 0 To 6
            With menus.item(n)
                .setup(syslog.typetext(n + 1, False), 3, "", 0)
            End With
        Next

        menus.count = 7

        UpdateMenuValues()

    End Sub

    ''' <summary>
    ''' Quick menu setup after a change of state
    ''' </summary>
    Sub UpdateMenuValues()
        For n As Integer = 0 To 6
            ' Chooses lang.values(0) or lang.values(1) from bit n of filter. With filter 5, rows 0
            ' and 2 get values(1) and the other rows get values(0).
            menus.item(n).value = lang.values(0 + CInt(((filter And (2 ^ n)) / (2 ^ n))))
        Next
    End Sub

#Region "Form controls"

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

#End Region

    ''' <summary>
    ''' Stops both timers so that neither tick runs while the form is closing.
    ''' </summary>
    Private Sub frmMenuDataSyslogOptionsFilterType_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuDataSyslogOptionsFilterType_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lastkeydownobject = Nothing

        'make local copy
        filter = filterpass

        ' The rows must be set up before SetupForm, which uses menus.count for row visibility and
        ' draws the buttons.
        SetupMenuItems(True)

        SetupForm()

        menus.setupIdleExit(timerIdleExit, 0)

    End Sub

    ''' <summary>
    ''' Lays out the 480-pixel-wide screen in code: header at the top, seven 76-pixel rows every 84
    ''' pixels from y=94 (row 6 at 598), a separator at 696, and quit and home below it. Row Tags
    ''' are the row indices and quit/home use -1 and -2, the same ids the mouse handlers test.
    ''' </summary>
    Sub SetupForm()

        ' set up page items
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        'set up additional controls - screen buttons

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        picQuit.Tag = -1

        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2

        'set up menu and header pictureboxes
        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)

        'set up menu pictureboxes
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


        'setup menu pictureboxes
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        ' Only rows below menus.count are shown; since SetupMenuItems sets the count to seven, all
        ' rows are visible.
        For n As Integer = 0 To (picMenuItems.Count - 1)
            picMenuItems(n).Visible = n < menus.count
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        'update header (& layout)
        Call timerUpdateHeader_Tick(New Object, New EventArgs)
        ' The header has just been drawn once so it appears at once, and from here the timer
        ' redraws it every second.
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

#Region "Button updates (home and quit)"

    ''' <summary>
    ''' Draws the quit button into a new bitmap of its size; state 2 is used on press and 1 on
    ''' release. The picQuit parameter hides the field of the same name.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)

        Dim tempbmp As New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(tempbmp, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        menus.showimage(picQuit, tempbmp)

    End Sub

    ''' <summary>
    ''' Does the same as updateQuitButton for the home button, with its own label and icon.
    ''' </summary>
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)

        Dim tempbmp As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(tempbmp, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        menus.showimage(picHome, tempbmp)

    End Sub

#End Region

#Region "Mouse events"

    ''' <summary>
    ''' For a row, a press that menus.valuetouched accepts runs MenuActions at once and suppresses
    ''' the following Click. Quit and home only show their pressed image here and act on Click. Key
    ''' handlers call this with no mouse data only for quit and home, and those branches never read
    ''' e.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picHome.MouseDown, picQuit.MouseDown

        Dim tempint4 As Integer = menus.buttonid(sender)

        menus.kickIdleExit(timerIdleExit)

        noclickevent = False

        If tempint4 >= 0 And tempint4 <> 99 Then
            If menus.valuetouched(e.X, e.Y, sender, tempint4) Then
                MenuActions()
                noclickevent = True
            End If
            menus.picMenuUpDown(CType(sender, PictureBox), 2)

        ElseIf tempint4 = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf tempint4 = -2 Then
            updateHomeButton(2, picHome)
        End If

    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picHome.MouseUp, picQuit.MouseUp

        Dim tempint4 As Integer = menus.buttonid(sender)

        ' The idle timer stops on release and restarts here only for rows. For quit and home it is
        ' restarted by MenuActions only if the form stays open.
        timerIdleExit.Enabled = False

        If tempint4 >= 0 And tempint4 <> 99 Then

            menus.picMenuUpDown(CType(sender, PictureBox), 1)
            menus.kickIdleExit(timerIdleExit)

        ElseIf tempint4 = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf tempint4 = -2 Then
            updateHomeButton(1, picHome)
        End If

    End Sub

    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picHome.Click, picQuit.Click

        ' Skips the Click belonging to a press that MouseDown has already handled.
        If noclickevent Then Exit Sub

        Dim tempint4 As Integer = menus.buttonid(sender)

        If tempint4 = -1 Then
            menus.action = classmenu.menuaction.quit
        ElseIf tempint4 = -2 Then
            menus.action = classmenu.menuaction.quit
            ' Home quits and also adds the homepress flag, which lets MenuActions close the form
            ' even when no type is selected.
            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        ElseIf tempint4 <> 99 Then
            menus.curpos = tempint4
            menus.action = classmenu.menuaction.selected
        Else
            ' Id 99 puts the cursor back on the first row and runs no action.
            menus.curpos = 0
            menus.action = classmenu.menuaction.none
        End If
        If tempint4 <> 99 Then MenuActions()

    End Sub

#End Region

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick

        ' Redraws into the one shared headerbitmap on each tick instead of making a new bitmap.
        drawHeader(headerbitmap, lang.names(202), False, False)

        picHeader.Image = headerbitmap

    End Sub

#Region "Key events"

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Held keys repeat KeyDown with the same sender, so only the first is handled until KeyUp
        ' clears lastkeydownobject.
        If lastkeydownobject Is sender Then Exit Sub

        lastkeydownobject = sender

        timerIdleExit.Enabled = False
        showcursor = True

        Select Case e.KeyCode

            ' Escape only shows the pressed quit button here, or the home button with Shift; the
            ' quit itself happens on KeyUp.
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, Nothing)
                Else
                    picMenuItems_MouseDown(picQuit, Nothing)
                End If

            ' The key code minus 48 is the digit, so D3 (51) gives 3, which is within the seven
            ' rows, and curpos becomes 2. D8 and D9 exceed menus.count and are ignored. The
            ' selection is only stored here; KeyUp runs it.
            Case Keys.D1 To Keys.D9
                If ((CInt(e.KeyCode) - 48) <= menus.count) Then
                    menus.curpos = CInt(e.KeyCode) - 49
                    menus.action = classmenu.menuaction.selected
                    'paint screen
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

        End Select

        ' Re-arms the idle timer unless a quit is pending.
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        lastkeydownobject = Nothing

        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode

            ' Clicks quit or home, which runs MenuActions and closes the form unless the
            ' empty-selection warning stops a plain quit.
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If

            Case Keys.Enter
                ' Enter acts only when the row's flags have the 4 bit clear; Left and Right also
                ' need the 2 bit set.
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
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

            Case Keys.Down
                menus.Menu_Down()
                'paint screen
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.Up
                menus.Menu_Up()
                'paint screen
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            ' Finishes a digit selection: KeyDown stored curpos and the selected action, and
            ' MenuActions now opens the popup for that row, using the same digit bound.
            Case Keys.D0 To Keys.D9
                If ((CInt(e.KeyCode) - 48) <= menus.count) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    MenuActions()
                End If

        End Select

    End Sub

#End Region

    ''' <summary>
    ''' An idle timeout is treated as a home press. noclickevent is cleared so the simulated Click
    ''' is not skipped, and the homepress path commits the current mask and closes the form.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick

        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)

    End Sub

End Class
