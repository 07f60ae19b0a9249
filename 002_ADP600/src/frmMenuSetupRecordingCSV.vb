' Lets the user choose which fields go into the recorded CSV output, where each field is one bit
' of config.record.limsoutputfields. A main page leads to four field pages. SetupMenuItems fills
' the shared menus object for the current page, and UpdateMenuValues shows each bit as yes/no, or
' each group as all/set/none on the main page. The mouse, click, key and idle-timer handlers turn
' input into a menus.action and then call MenuActions, which edits the mask, switches page or
' closes the modal form, and otherwise rebuilds and redraws the menu. Both timers are stopped
' while MenuActions runs, restarted at its end when the form stays open, and stopped on Closing.
Imports System.Windows.Forms.Form
Imports System.Math

Public Class frmMenuSetupRecordingCSV
    ''' <summary>
    ''' Set to the sender by KeyDown and cleared by KeyUp and MenuActions, so repeated KeyDown
    ''' events from a held key are ignored until the key is released.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Page numbers stored in page; they decide which items SetupMenuItems builds and how
    ''' MenuActions maps a selected item name to a field bit.
    ''' </summary>
    Private PAGE_MAIN As Byte = 0
    Private PAGE_INSTR As Byte = 1
    Private PAGE_CALIB As Byte = 2
    Private PAGE_TRACE As Byte = 3
    Private PAGE_READ As Byte = 4
    Private page As Byte = PAGE_MAIN

    ''' <summary>
    ''' Set when MouseDown has already run MenuActions for a value touch, so the Click raised by the
    ''' same press does nothing.
    ''' </summary>
    Private noclickevent As Boolean
    ''' <summary>
    ''' Redraws the header once per second after SetupForm enables it.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer()
    ''' <summary>
    ''' When it fires, timerIdleExit_Tick acts as a Home press, which closes the form from any page.
    ''' </summary>
    Private WithEvents timerIdleExit As New Timer()
    ''' <summary>
    ''' The seven row boxes in display order, so entry i draws menus.item(i); SetupForm refills it.
    ''' </summary>
    Dim picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Snapshot of menus taken at the start of MenuActions and restored before the redraw when the
    ''' form stays open.
    ''' </summary>
    Dim backupmenus As New classmenu
    ''' <summary>
    ''' Reused on every header tick; its size matches the 480 by 78 header box laid out in
    ''' SetupForm.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Stops both timers so neither tick handler runs while the form closes.
    ''' </summary>
    Private Sub frmMenuSetupRecordingCSV_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' Starts on the main page with a cleared menu (init True), lays out the controls and arms the
    ''' idle timer.
    ''' </summary>
    Private Sub frmMenuSetupRecordingCSV_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lastkeydownobject = Nothing
        page = 0
        SetupMenuItems(True)
        SetupForm()
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    ''' <summary>
    ''' Consumes menus.action. Selected on the main page switches page, selected on a field page
    ''' opens menufieldsetting for that item's bit, and left/right flips the bit. Quit steps back to
    ''' the main page or closes the form. Items are matched by their displayed name, not by
    ''' position.
    ''' </summary>
    Private Sub MenuActions()
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing
        ' Taken before any page change so the state can be reinstated before redrawing.
        menus.backupto(backupmenus)
        If menus.action = classmenu.menuaction.selected Then
            If page = PAGE_MAIN Then
                ' Each Case string must equal exactly what SetupMenuItems passed to setup for that
                ' page, including the "..." suffix or trimendofstring; if they differ, the
                ' selection does nothing.
                Select Case menus.item(menus.curpos).name
                    Case lang.names(405) & "..." : page = PAGE_INSTR
                    Case lang.names(1) & "..." : page = PAGE_CALIB
                    Case lang.names(34) & "..." : page = PAGE_TRACE
                    Case lang.names(17) & "..." : page = PAGE_READ
                End Select
            ElseIf page = PAGE_INSTR Then
                Select Case menus.item(menus.curpos).name
                    ' Each field item maps to one bit; the instrument page uses 2, 4, 8 and 16.
                    Case lang.names(388) : menufieldsetting(2)
                    Case trimendofstring(lang.dialogs(352), 1) : menufieldsetting(4)
                    Case lang.names(389) : menufieldsetting(8)
                    Case lang.names(406) : menufieldsetting(16)
                End Select
            ElseIf page = PAGE_CALIB Then
                Select Case menus.item(menus.curpos).name
                    Case trimendofstring(lang.dialogs(97), 1) : menufieldsetting(32)
                    Case trimendofstring(lang.dialogs(98), 1) : menufieldsetting(64)
                End Select
            ElseIf page = PAGE_TRACE Then
                Select Case menus.item(menus.curpos).name
                    ' The trace page uses 128, 256, 1024, 2048 and 4096; bit 512 is used by no
                    ' page.
                    Case trimendofstring(lang.names(136), 1) : menufieldsetting(128)
                    Case trimendofstring(lang.names(89), 1) : menufieldsetting(256)
                    Case trimendofstring(lang.names(70), 1) : menufieldsetting(1024)
                    Case trimendofstring(lang.names(71), 1) : menufieldsetting(2048)
                    Case lang.names(395) : menufieldsetting(4096)
                End Select
            ElseIf page = PAGE_READ Then
                Select Case menus.item(menus.curpos).name
                    Case lang.names(17) : menufieldsetting(8192)
                    Case lang.names(22) : menufieldsetting(16384)
                    Case lang.names(25) : menufieldsetting(32768)
                    Case lang.names(54) : menufieldsetting(65536)
                    Case lang.names(277) : menufieldsetting(131072)
                End Select
            End If
            menus.action = classmenu.menuaction.none
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            If page = PAGE_INSTR Then
                Select Case menus.item(menus.curpos).name
                    Case lang.names(388) : togglefieldsetting(2)
                    Case trimendofstring(lang.dialogs(352), 1) : togglefieldsetting(4)
                    Case lang.names(389) : togglefieldsetting(8)
                    Case lang.names(406) : togglefieldsetting(16)
                End Select
            ElseIf page = PAGE_CALIB Then
                Select Case menus.item(menus.curpos).name
                    Case trimendofstring(lang.dialogs(97), 1) : togglefieldsetting(32)
                    Case trimendofstring(lang.dialogs(98), 1) : togglefieldsetting(64)
                End Select
            ElseIf page = PAGE_TRACE Then
                Select Case menus.item(menus.curpos).name
                    Case trimendofstring(lang.names(136), 1) : togglefieldsetting(128)
                    Case trimendofstring(lang.names(89), 1) : togglefieldsetting(256)
                    Case trimendofstring(lang.names(70), 1) : togglefieldsetting(1024)
                    Case trimendofstring(lang.names(71), 1) : togglefieldsetting(2048)
                    Case lang.names(395) : togglefieldsetting(4096)
                End Select
            ElseIf page = PAGE_READ Then
                Select Case menus.item(menus.curpos).name
                    Case lang.names(17) : togglefieldsetting(8192)
                    Case lang.names(22) : togglefieldsetting(16384)
                    Case lang.names(25) : togglefieldsetting(32768)
                    Case lang.names(54) : togglefieldsetting(65536)
                    Case lang.names(277) : togglefieldsetting(131072)
                End Select
            End If
            menus.action = classmenu.menuaction.none
        End If

        ' CShort(True) is -1, so the Or is nonzero whenever quit was requested or any
        ' quit-to-display flag is set, such as homepress from the Home button or the idle timer.
        If (CShort(menus.action = classmenu.menuaction.quit) Or CByte(menus.quittomeasurementdisplay)) Then
            If page = PAGE_MAIN Then
                menus.action = classmenu.menuaction.quit
                Me.DialogResult = DialogResult.OK 'This closes the menu form as modal.
            Else
                ' Quit on a field page without a Home flag returns to the main page; with the
                ' flag, the form closes from any page.
                If menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no Then
                    page = PAGE_MAIN
                    SetupMenuItems()
                    SetupForm()
                    menus.action = classmenu.menuaction.none
                Else
                    menus.action = classmenu.menuaction.quit
                    Me.DialogResult = DialogResult.OK 'This closes the menu form as modal.
                End If
            End If
        End If
        ' On every path that keeps the form open, the snapshot is restored and the items are
        ' rebuilt so their values show the updated mask. The menu is then redrawn and both timers
        ' are re-armed.
        If menus.action <> classmenu.menuaction.quit Then
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            SetupMenuItems()
            SetupForm()
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' Builds the title and items for the current page; only Load passes init True to clear menus
    ''' first. Main entries carry a "..." suffix and pass 1 as the second setup argument, field
    ''' entries pass 3. count decides how many rows are shown.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        If init Then menus.clear()
        If page = PAGE_MAIN Then
            menus.title = "Output Fields"
            menus.item(0).setup(lang.names(405) & "...", 1, "", 0)
            menus.item(1).setup(lang.names(1) & "...", 1, "", 0)
            menus.item(2).setup(lang.names(34) & "...", 1, "", 0)
            menus.item(3).setup(lang.names(17) & "...", 1, "", 0)
            menus.count = 4
        ElseIf page = PAGE_INSTR Then
            menus.title = lang.names(405) & " " & lang.names(407)
            menus.item(0).setup(lang.names(388), 3, "", 0)
            menus.item(1).setup(trimendofstring(lang.dialogs(352), 1), 3, "", 0)
            menus.item(2).setup(lang.names(389), 3, "", 0)
            menus.item(3).setup(lang.names(406), 3, "", 0)
            menus.count = 4
        ElseIf page = PAGE_CALIB Then
            menus.title = lang.names(1) & " " & lang.names(407)
            menus.item(0).setup(trimendofstring(lang.dialogs(97), 1), 3, "", 0)
            menus.item(1).setup(trimendofstring(lang.dialogs(98), 1), 3, "", 0)
            menus.count = 2
        ElseIf page = PAGE_TRACE Then
            menus.title = lang.names(34) & " " & lang.names(407)
            menus.item(0).setup(trimendofstring(lang.names(136), 1), 3, "", 0)
            menus.item(1).setup(trimendofstring(lang.names(89), 1), 3, "", 0)
            menus.item(2).setup(trimendofstring(lang.names(70), 1), 3, "", 0)
            menus.item(3).setup(trimendofstring(lang.names(71), 1), 3, "", 0)
            menus.item(4).setup(lang.names(395), 3, "", 0)
            menus.count = 5
        ElseIf page = PAGE_READ Then
            menus.title = lang.names(17) & " " & lang.names(407)
            menus.item(0).setup(lang.names(17), 3, "", 0)
            menus.item(1).setup(lang.names(22), 3, "", 0)
            menus.item(2).setup(lang.names(25), 3, "", 0)
            menus.item(3).setup(lang.names(54), 3, "", 0)
            menus.item(4).setup(lang.names(277), 3, "", 0)
            menus.count = 5
        End If
        ' Values are filled after the names so each row shows the current state of its bit.
        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' On the main page each group shows the OR of its page's bits: 30 = 2+4+8+16, 96 = 32+64, 7552
    ''' = 128+256+1024+2048+4096, 253952 = 8192+16384+32768+65536+131072.
    ''' </summary>
    Public Sub UpdateMenuValues()
        If page = PAGE_MAIN Then
            menuvaluesset(0, 30)
            menuvaluesset(1, 96)
            menuvaluesset(2, 7552)
            menuvaluesset(3, 253952)
            menuvaluesset(4, 1835008)
        ElseIf page = PAGE_INSTR Then
            menuvalues(0, 2)
            menuvalues(1, 4)
            menuvalues(2, 8)
            menuvalues(3, 16)
        ElseIf page = PAGE_CALIB Then
            menuvalues(0, 32)
            menuvalues(1, 64)
        ElseIf page = PAGE_TRACE Then
            menuvalues(0, 128)
            menuvalues(1, 256)
            menuvalues(2, 1024)
            menuvalues(3, 2048)
            menuvalues(4, 4096)
        ElseIf page = PAGE_READ Then
            menuvalues(0, 8192)
            menuvalues(1, 16384)
            menuvalues(2, 32768)
            menuvalues(3, 65536)
            menuvalues(4, 131072)
        End If
    End Sub

#Region " Form Design Code "
    'See Form Designer for Design Elements

    Public Sub SetupForm()
        ' Rows sit at y = 94 + 84*i, so row 0 starts at 94 and row 6 spans 598 to 674, above the
        ' separator at 696 and the buttons at 708.
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)
        ' Quit at x 16 and Home at x 248, each 216 wide, leave 16-pixel margins and a 16-pixel gap
        ' across the 480-pixel width.
        picQuit.Location = New Point(56 - 40, 708)
        picQuit.Size = New System.Drawing.Size(216, 76)
        ' Tags -1 and -2 match the ids the handlers test for Quit and Home; rows are tagged 0 to 6
        ' to match the item index.
        picQuit.Tag = -1
        picHome.Location = New Point(248, 708)
        picHome.Size = New System.Drawing.Size(216, 76)
        picHome.Tag = -2

        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)
        picMenu0.Location = New Point(56 - 40, 78 + 16 + (0 * 84))
        picMenu0.Size = New System.Drawing.Size(448, 76)
        picMenu0.Tag = 0
        picMenu1.Location = New Point(56 - 40, 78 + 16 + (1 * 84))
        picMenu1.Size = New System.Drawing.Size(448, 76)
        picMenu1.Tag = 1
        picMenu2.Location = New Point(56 - 40, 78 + 16 + (2 * 84))
        picMenu2.Size = New System.Drawing.Size(448, 76)
        picMenu2.Tag = 2
        picMenu3.Location = New Point(56 - 40, 78 + 16 + (3 * 84))
        picMenu3.Size = New System.Drawing.Size(448, 76)
        picMenu3.Tag = 3
        picMenu4.Location = New Point(56 - 40, 78 + 16 + (4 * 84))
        picMenu4.Size = New System.Drawing.Size(448, 76)
        picMenu4.Tag = 4
        picMenu5.Location = New Point(56 - 40, 78 + 16 + (5 * 84))
        picMenu5.Size = New System.Drawing.Size(448, 76)
        picMenu5.Tag = 5
        picMenu6.Location = New Point(56 - 40, 78 + 16 + (6 * 84))
        picMenu6.Size = New System.Drawing.Size(448, 76)
        picMenu6.Tag = 6

        ' SetupForm runs again after every action, not only on Load.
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
        picSeparator.BackColor = globals.separatorcolor
        ' Cleared first because SetupForm runs repeatedly; otherwise the list would gather
        ' duplicates and the indices would stop matching items.
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)
        ' Rows at or beyond menus.count are hidden; for example, the calibration page (count 2)
        ' shows only rows 0 and 1.
        For i As Integer = 0 To picMenuItems.Count - 1
            picMenuItems(i).Visible = (i < menus.count)
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        ' Draws the header at once rather than waiting for the first tick.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    ''' <summary>
    ''' buttonstate is 2 when called from MouseDown (pressed) and 1 when called from MouseUp
    ''' (released).
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bitmap As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(bitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        'draws an icon vector on bitmap.
        menus.showimage(picQuit, bitmap)
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bitmap As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(bitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        'draws an icon vector on bitmap.
        menus.showimage(picHome, bitmap)
    End Sub

    ''' <summary>
    ''' Restarts the idle timer. For a row, a touch on its value area runs MenuActions immediately
    ''' and suppresses the coming Click. Id 99 is ignored, and Quit and Home only get their pressed
    ''' look here.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
        picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picHome.MouseDown, picQuit.MouseDown

        Dim buttonid As Integer = menus.buttonid(sender)
        menus.kickIdleExit(timerIdleExit)
        noclickevent = False
        If buttonid >= 0 And buttonid <> 99 Then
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

    ''' <summary>
    ''' The idle timer is re-armed only for rows. For Quit and Home it stays off, and MenuActions
    ''' re-arms it after the Click if the form stays open.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picHome.MouseUp, picQuit.MouseUp
        Dim buttonid As Integer = menus.buttonid(sender)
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

    ''' <summary>
    ''' Turns the released button into an action. Home adds the homepress flag, so MenuActions
    ''' closes the form from any page instead of returning to the main page. Id 99 resets the cursor
    ''' to item 0 and skips MenuActions.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picHome.Click, picQuit.Click
        If Not noclickevent Then
            Dim buttonid As Integer = menus.buttonid(sender)
            If buttonid = -1 Then
                menus.action = classmenu.menuaction.quit
            ElseIf buttonid = -2 Then
                menus.action = classmenu.menuaction.quit
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf buttonid <> 99 Then
                menus.curpos = buttonid
                menus.action = classmenu.menuaction.selected
            Else
                menus.curpos = 0
                menus.action = classmenu.menuaction.none
            End If
            If buttonid <> 99 Then MenuActions()
        End If
    End Sub

    ''' <summary>
    ''' Also called directly by SetupForm and MenuActions to draw the header without waiting for a
    ''' tick.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' Only previews the key: Escape shows Quit or Home as pressed, and a digit moves the cursor
    ''' and marks it selected. The action runs on KeyUp.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If lastkeydownobject Is sender Then Return
        lastkeydownobject = sender

        timerIdleExit.Enabled = False
        showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case Else
                ' Keys.D1 is 49, so '1' selects item 0. The check against D0 rejects digits past
                ' the last item: with count 5, '5' selects item 4 and '6' is ignored.
                If e.KeyCode >= Keys.D1 And e.KeyCode <= Keys.D9 Then
                    If CInt(e.KeyCode) - Keys.D0 <= menus.count Then
                        menus.curpos = CInt(e.KeyCode) - 49
                        menus.action = classmenu.menuaction.selected
                        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                    End If
                End If
        End Select
        ' Not re-armed when quitting, since the form is about to close.
        If menus.action <> classmenu.menuaction.quit Then menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Does the work the KeyDown preview prepared; Escape goes through the same Click path as the
    ''' on-screen buttons.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim mea As New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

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
                ' An item whose flags include 4 ignores Enter, Left, Right and digits; Left and
                ' Right also need flag 2.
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
                ' Up and Down only move the cursor and redraw, without calling MenuActions.
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case Else
                ' Relies on KeyDown having already set curpos and the selected action for this
                ' digit.
                If e.KeyCode >= Keys.D0 And e.KeyCode <= Keys.D9 Then
                    If CInt(e.KeyCode) - Keys.D0 <= menus.count Then
                        If (menus.item(menus.curpos).flags And 4) = 0 Then MenuActions()
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' noclickevent is cleared so an earlier value touch cannot block this simulated Home click,
    ''' which closes the form.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub


#End Region

    ''' <summary>
    ''' Shows "yes" when the single bit field is set in the mask, otherwise "no".
    ''' </summary>
    Sub menuvalues(ByVal menuitem As Integer, ByVal field As Integer)
        If (config.record.limsoutputfields And field) <> 0 Then
            menus.item(menuitem).value = "yes"
        Else
            menus.item(menuitem).value = "no"
        End If
    End Sub

    ''' <summary>
    ''' Example with fields 30: a mask holding 30 shows "all", a mask of 26 shows "set", and a mask
    ''' of 0 shows "none".
    ''' </summary>
    Sub menuvaluesset(ByVal menuitem As Integer, ByVal fields As Integer)
        If (config.record.limsoutputfields And fields) = fields Then
            menus.item(menuitem).value = "all"
        ElseIf (config.record.limsoutputfields And fields) <> 0 Then
            menus.item(menuitem).value = "set"
        Else
            menus.item(menuitem).value = "none"
        End If
    End Sub

    Sub menufieldsetting(ByVal field As Integer)
        ' field is a single bit, so this is 0 or 1; for example, mask 26 and field 8 give 8/8 = 1.
        ' The / gives a Double that is converted back to Integer.
        Dim tempsetting As Integer = (config.record.limsoutputfields And field) / field
        ' The current 0 or 1 setting is passed with the item's name, and the value tempsetting
        ' holds after the call is written back.
        alist.autolist(tempsetting, menus.item(menus.curpos).name, 2, 2)
        ' - binds tighter than And, so the mask is ANDed with &H7FFFFFFF minus field, which clears
        ' that bit, and field is added back when the setting is 1. Example: mask 26, field 4,
        ' setting 1 gives 26 + 4 = 30.
        config.record.limsoutputfields = (config.record.limsoutputfields And &H7FFFFFFF - field) + (tempsetting * field)
    End Sub

    ''' <summary>
    ''' Flips one bit in the same way; for example, mask 30 with field 8 turns the setting from 1 to
    ''' 0 and leaves 30 And not 8 = 22.
    ''' </summary>
    Sub togglefieldsetting(ByVal field As Integer)
        Dim tempsetting As Integer = (config.record.limsoutputfields And field) / field
        If tempsetting = 0 Then
            tempsetting = 1
        Else
            tempsetting = 0
        End If
        config.record.limsoutputfields = (config.record.limsoutputfields And &H7FFFFFFF - field) + (tempsetting * field)
    End Sub

End Class
