' Runs a full-screen menu built from picture boxes: a header strip, seven menu rows, and quit and
' home buttons, all driven by the shared globals.menus object. Touch and key handlers set
' menus.action and, for a chosen row, menus.curpos. MenuActions then either closes the form with
' DialogResult OK on quit, or restores the menu snapshot, rebuilds the items and redraws. A
' one-second timer repaints the header; it is paused while MenuActions runs and stopped on
' closing. Keys draw their pressed state on KeyDown and act on KeyUp.
Imports System.Data.SqlServerCe


Public Class frm_UIMenuTemplate
    ''' <summary>
    ''' Passed to menus.presetmenu on every rebuild; nothing here changes it from 0.
    ''' </summary>
    Dim presetmenuindex As Integer = 0
    ''' <summary>
    ''' Sender of the last KeyDown, cleared on KeyUp, so repeated KeyDown events from a held key are
    ''' ignored until release.
    ''' </summary>
    Dim lastkeydownobject = Nothing
    ''' <summary>
    ''' Set by MouseDown when a press was already handled through valuetouched, so the Click that
    ''' follows does nothing.
    ''' </summary>
    Dim noclickevent As Boolean
    Dim WithEvents timerUpdateHeader As New Timer
    Dim picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Filled by backupto at the start of MenuActions and copied back by restorefrom when the form
    ''' stays open.
    ''' </summary>
    Dim backupmenus As New classmenu
    ''' <summary>
    ''' Same 480x78 size as picHeader; drawn into again on every timer tick.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

    Private Sub MenuActions()
        ' Stopped first so a tick cannot repaint the header while the menu is being rebuilt.
        timerUpdateHeader.Enabled = False
        lastkeydownobject = Nothing
        globals.menus.backupto(backupmenus)

        ' Selected and left/right actions are cleared to none here, so they fall through to the
        ' rebuild branch below.
        If globals.menus.action = classmenu.menuaction.selected Then
            Dim selectedname As String = globals.menus.item(globals.menus.curpos).name
            globals.menus.action = classmenu.menuaction.none
        ElseIf globals.menus.action = classmenu.menuaction.left Or globals.menus.action = classmenu.menuaction.right Then
            Dim selectedname As String = globals.menus.item(globals.menus.curpos).name
            globals.menus.action = classmenu.menuaction.none
        End If

        ' The quit flags are also read as a condition, so any nonzero flag such as homepress
        ' forces a quit even when the action is none.
        If globals.menus.action = classmenu.menuaction.quit Or globals.menus.quittomeasurementdisplay Then
            globals.menus.action = classmenu.menuaction.quit
            ' When the form is shown with ShowDialog, setting DialogResult closes it.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
        If globals.menus.action <> classmenu.menuaction.quit Then
            globals.menus.action = classmenu.menuaction.none
            ' The snapshot taken at the top is put back before the items are set up again from the
            ' preset.
            globals.menus.restorefrom(backupmenus)
            SetupMenuItems()
            globals.menus.drawbuttons(Me.picQuit, Me.picHome, picMenuItems, 0)
            ' Repaints the header at once instead of waiting up to a second for the next tick.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' init is True only on the call from Load.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        globals.menus.presetmenu(presetmenuindex, init)
        UpdateMenuValues()


    End Sub

    Public Sub UpdateMenuValues()

    End Sub

    ''' <summary>
    ''' Stops the timer so no tick draws on a closing form.
    ''' </summary>
    Private Sub frm_UIMenuTemplate_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
    End Sub

    Friend WithEvents picHeader As New System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As New System.Windows.Forms.PictureBox
    Friend WithEvents picHome As New System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu0 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu1 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu2 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu3 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu4 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu5 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu6 As New System.Windows.Forms.PictureBox


    ''' <summary>
    ''' Items must be set up before SetupForm, because SetupForm uses menus.count to decide which
    ''' rows are visible.
    ''' </summary>
    Private Sub frm_UIMenuTemplate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lastkeydownobject = Nothing

        SetupMenuItems(True)

        SetupForm()

    End Sub

    Public Sub SetupForm()


        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)

        ' The handlers treat ids -1 and -2 from menus.buttonid as quit and home, and 0 and above,
        ' other than 99, as menu rows.
        picQuit.Tag = -1

        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2


        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)

        ' Rows are 76 pixels high and start 84 apart, just below the 78-pixel header. The last row
        ' starts at 598 and ends at 674, above the separator at 696.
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

        Me.BackColor = mainbackcolour
        picSeparator.BackColor = globals.separatorcolor

        ' The order of this list gives the row index that drawbuttons uses for each box.
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        ' Shows only as many rows as there are items. With 4 items, rows 0 to 3 show and 4 to 6
        ' are hidden.
        For ctr As Integer = 0 To picMenuItems.Count - 1
            picMenuItems(ctr).Visible = ctr < menus.count
        Next

        menus.drawbuttons(Me.picQuit, Me.picHome, picMenuItems, 0)

        ' Draws the header once before the first 1000 ms tick.
        Me.timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    ''' <summary>
    ''' The handlers pass state 2 on press and 1 on release.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim drawbutton As New Bitmap(picQuit.Width, picQuit.Height)
        globals.drawiconbutton(drawbutton, buttonstate, lang.keyrefs(1), globals.MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, drawbutton)
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim drawbutton As New Bitmap(picHome.Width, picHome.Height)
        globals.drawiconbutton(drawbutton, buttonstate, lang.keyrefs(35), globals.MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, drawbutton)
    End Sub

    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        Dim menuid = globals.menus.buttonid(sender)
        noclickevent = False
        ' For menu rows, a press that valuetouched reports as handled runs the action at once and
        ' blocks the later Click.
        If menuid >= 0 And menuid <> 99 Then

            If globals.menus.valuetouched(e.X, e.Y, sender, menuid) Then
                MenuActions()
                noclickevent = True
            End If
            ' Draws the row in its pressed state, state 2, which MouseUp returns to 1.
            globals.menus.picMenuUpDown(sender, 2)

        ElseIf menuid = -1 Then
            Me.updateQuitButton(2, Me.picQuit)

        ElseIf menuid = -2 Then
            Me.updateHomeButton(2, Me.picHome)

        End If
    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim menuid = globals.menus.buttonid(sender)

        If menuid >= 0 And menuid <> 99 Then
            globals.menus.picMenuUpDown(sender, 1)

        ElseIf menuid = -1 Then
            Me.updateQuitButton(1, Me.picQuit)

        ElseIf menuid = -2 Then
            Me.updateHomeButton(1, Me.picHome)

        End If
    End Sub

    ''' <summary>
    ''' Quit and home both set the quit action. Home also adds homepress, which MenuActions reads.
    ''' Id 99 resets the cursor to 0 and runs no action.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        If Not noclickevent Then
            Dim menuid = globals.menus.buttonid(sender)
            If menuid = -1 Then
                globals.menus.action = classmenu.menuaction.quit
            ElseIf menuid = -2 Then
                globals.menus.action = classmenu.menuaction.quit
                globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf menuid <> 99 Then
                ' The row id is used as the zero-based item position.
                globals.menus.curpos = menuid
                globals.menus.action = classmenu.menuaction.selected
            Else
                globals.menus.curpos = 0
                globals.menus.action = classmenu.menuaction.none
            End If

            If Not menuid = 99 Then
                MenuActions()
            End If

        End If
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, "Default Items", False, False)
        picHeader.Image = headerbitmap
    End Sub


    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If lastkeydownobject Is sender Then
            Exit Sub
        Else
            lastkeydownobject = sender
        End If
        'stops the cursor jumping about


        showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    ' Shift+Escape stands for home. Only the pressed look is drawn here; the quit
                    ' happens on KeyUp.
                    updateHomeButton(2, picHome)
                Else
                    updateQuitButton(2, picQuit)

                End If

            ' The digit is a one-based item number. D3 with 5 items passes the test (3 <= 5) and
            ' sets curpos to 2. The action runs on KeyUp.
            Case Keys.D1 To Keys.D9
                If e.KeyCode - Keys.D0 <= menus.count Then
                    globals.menus.curpos = e.KeyCode - Keys.D1
                    globals.menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(Me.picQuit, Me.picHome, picMenuItems, 0)
                End If


        End Select

    End Sub

    ''' <summary>
    ''' Key presses do their work here, after KeyDown has drawn the pressed state or set the cursor.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        Dim downmouse As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        lastkeydownobject = Nothing
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    globals.drawmenuiconquitbutton(Me.picHome, 14, buttoncolouropt, 1, menus.title, globals.ftmenubutton, 20)
                    globals.menus.action = classmenu.menuaction.quit
                    globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
                Else
                    globals.drawmenuiconquitbutton(Me.picQuit, 2, buttoncolouropt, 1, menus.title, globals.ftmenubutton, 20)
                    globals.menus.action = classmenu.menuaction.quit
                End If
                MenuActions()

            Case Keys.Enter
                ' Not binds tighter than And, so this is true only when the flag bit with value 4
                ' is clear.
                If (Not globals.menus.item(menus.curpos).flags And 4) Then
                    globals.menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                ' Left and right need flag bit 2 set and bit 4 clear. Flags 2 passes and runs the
                ' action; flags 6 is ignored.
                If (menus.item(menus.curpos).flags And 2) <> 0 And Not (menus.item(menus.curpos).flags And 4) <> 0 Then
                    globals.menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(Me.picQuit, Me.picHome, picMenuItems, 0)
                End If
            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) <> 0 And Not (menus.item(menus.curpos).flags And 4) <> 0 Then
                    globals.menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(Me.picQuit, Me.picHome, picMenuItems, 0)
                End If

            ' Up and Down only move the cursor and redraw; they do not call MenuActions.
            Case Keys.Down
                If 1 Then
                    menus.Menu_Down()
                    menus.drawbuttons(Me.picQuit, Me.picHome, picMenuItems, 0)
                End If
            Case Keys.Up
                If 1 Then
                    menus.Menu_Up()
                    menus.drawbuttons(Me.picQuit, Me.picHome, picMenuItems, 0)
                End If

            Case Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9

                ' D0 passes the count test, but KeyDown never moves the cursor for it, so it acts
                ' on whatever item is current. It is skipped when that item has flag bit 4 set.
                If e.KeyCode - Keys.D0 <= menus.count And Not (menus.item(menus.curpos).flags And 4) <> 0 Then
                    MenuActions()

                End If

        End Select
    End Sub

End Class
