' Shows a touch and keyboard dialog for editing one limit item: which parameter it applies to, its
' lower and upper bound, and an option to delete it. Taps, clicks and key releases set
' menus.curpos and menus.action on the shared menus object, then call MenuActions. MenuActions
' applies the action directly to limittoedit, checks the bounds when quitting and sets
' DialogResult. The outcome is left in limittoedit and limittoeditdelete. One timer redraws the
' header every second; the other is an idle timer that ends the dialog as if Home were pressed.
Imports System.Windows.Forms
Imports System.Data.SqlServerCe


Public Class frmMenuSetupMethodItemAdvancedLimit
    ''' <summary>
    ''' Passed to menus.presetmenu in SetupMenuItems to select the item list this form shows.
    ''' </summary>
    Dim presetmenuindex As Integer = 15
    ''' <summary>
    ''' Edited in place and read by UpdateMenuValues during Load, so it must be assigned before the
    ''' form is shown.
    ''' </summary>
    Public limittoedit As classmethods.classmethod.classlimits.classlimititem
    ''' <summary>
    ''' Set True when the user confirms deletion, or when a limit with lower &gt;= upper is
    ''' discarded on quit; reset to False in Load.
    ''' </summary>
    Public limittoeditdelete As Boolean
    ''' <summary>
    ''' Sender of the last KeyDown; repeated KeyDowns from a held key are ignored until KeyUp clears
    ''' it.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set by MouseDown when a touch on a value was already handled, so the Click that follows does
    ''' not run MenuActions a second time.
    ''' </summary>
    Dim noclickevent As Boolean
    WithEvents timerUpdateHeader As New Timer
    WithEvents timerIdleExit As New Timer
    Dim picMenuItems As New List(Of PictureBox)
    Dim backupmenus As New classmenu
    ''' <summary>
    ''' Reused on every header tick; its size matches picHeader.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)
    ''' <summary>
    ''' Bitmaps currently shown on the quit and home buttons, kept so each can be disposed once it
    ''' is replaced.
    ''' </summary>
    Dim lastquitbitmap As Bitmap = Nothing
    Dim lasthomebitmap As Bitmap = Nothing

    ''' <summary>
    ''' The shared menus state is snapshotted here and restored at the end unless quitting, so the
    ''' dialogs opened below leave this form's menu as it was before the action.
    ''' </summary>
    Private Sub MenuActions()
        Dim backupmenu As New classmenu
        Dim tempstring As String = ""
        Dim result As Byte

        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        menus.backupto(backupmenu)
        ' Rows map as 0 = parameter, 1 = lower bound, 2 = upper bound, 3 = delete; submenu rows
        ' are not handled here.
        If (menus.item(menus.curpos).flags And classmenu.itemflags.flagsubmenu) = 0 Then
            With limittoedit
                If (menus.action And classmenu.menuaction.selected) <> 0 Then
                    Select Case menus.curpos
                        Case 0
                            alist.autolist(.parameter, lang.names(65), 36, 2)
                        Case 1
                            ' Lower and upper are edited within -32000..32000; the prompt is
                            ' titled with the parameter's display name lang.values(36 +
                            ' parameter), the same text UpdateMenuValues shows.
                            numin.showdialoglimitedrange(lang.values(36 + .parameter), lang.names(66) & ":", .lower, 128, "", True, True, False, -32000, 32000, False)
                        Case 2
                            numin.showdialoglimitedrange(lang.values(36 + .parameter), lang.names(67) & ":", .upper, 128, "", True, True, False, -32000, 32000, False)
                        Case 3
                            ' Deletion happens only when the popup returns 1; setting DialogResult
                            ' closes the modal form.
                            If msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(2, 1), lang.keyrefsmuli(New Integer() {18, 19}), classmsgpopup.ipopuptype.typeyesno, False, False, False, False, False, True) = 1 Then
                                limittoeditdelete = True
                                Me.DialogResult = DialogResult.OK
                            End If
                    End Select
                    ' Clearing the action stops the quit handling below from also running for this
                    ' event.
                    menus.action = classmenu.menuaction.none
                ElseIf (menus.action And (classmenu.menuaction.left Or classmenu.menuaction.right)) <> 0 Then
                    Select Case menus.curpos
                        Case 0
                            ' Left/right on row 0 steps .parameter within limitmin..limitmax;
                            ' other rows ignore left/right.
                            menus.togglesetting(.parameter, classmethods.classmethod.classlimits.parameters.limitmin, classmethods.classmethod.classlimits.parameters.limitmax, menus.action)
                    End Select
                    menus.action = classmenu.menuaction.none
                End If
            End With
        End If

        ' An action carrying the dma bit skips the quit handling entirely.
        If (menus.action And classmenu.menuaction.dma) <> 0 Then
            'noop
        ElseIf (menus.action And classmenu.menuaction.quit) <> 0 Or (menus.quittomeasurementdisplay) Then
            ' A limit is valid only if lower is strictly below upper; for example, lower 10 and
            ' upper 10 fails. After a Home press or idle exit (quittomeasurementdisplay nonzero),
            ' the invalid limit is marked for deletion without waiting. Otherwise only popup
            ' result 32 deletes it, and any other result cancels the quit so the form stays open.
            If limittoedit.lower >= limittoedit.upper Then
                result = msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(292, 1), lang.keyrefs(16), classmsgpopup.ipopuptype.typeok, False, False, False, False, False, True)
                If (menus.quittomeasurementdisplay) Or result = 32 Then
                        limittoeditdelete = True
                        Me.DialogResult = DialogResult.OK
                Else
                        menus.action = classmenu.menuaction.none
                End If

            Else
                ' A valid limit closes with Cancel; the edits were already written into
                ' limittoedit, so Cancel does not undo them here.
                Me.DialogResult = DialogResult.Cancel
            End If

        End If

        ' Any non-quit outcome, including a cancelled quit, refreshes the values, redraws and
        ' restarts both timers.
        If menus.action <> classmenu.menuaction.quit Then
            menus.restorefrom(backupmenu)
            UpdateMenuValues()
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        menus.presetmenu(presetmenuindex, init)
        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Copies the limit into the display text of rows 0–2; row 3 (delete) carries no value.
    ''' </summary>
    Public Sub UpdateMenuValues()
        menus.item(0).value = lang.values(36 + limittoedit.parameter)
        menus.item(1).value = limittoedit.lower.ToString
        menus.item(2).value = limittoedit.upper.ToString
    End Sub


    ''' <summary>
    ''' Stops both timers so neither ticks against a closing form.
    ''' </summary>
    Private Sub frmMenuSetupMethodItemAdvancedLimit_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub


    Private Sub frmMenuSetupMethodItemAdvancedLimit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lastkeydownobject = Nothing
        ' Must run before SetupForm, because SetupForm hides rows past menus.count and draws the
        ' buttons from the item list.
        SetupMenuItems(True)
        SetupForm()

        limittoeditdelete = False

        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    ''' <summary>
    ''' Builds a fixed 480-pixel-wide layout: seven 76-pixel rows placed 84 pixels apart from y=94
    ''' (94, 178, … 598), a separator at 696, and quit/home at 708. Tags 0..6, -1 and -2 match the
    ''' ids the event handlers test.
    ''' </summary>
    Public Sub SetupForm()
        Dim index As Integer

        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        picQuit.Tag = -1

        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2

        'Set header size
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

        'Add to form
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

        'List used to run through MenuItems quickly
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)
        ' Only the first menus.count rows are shown; for example, a count of 4 shows picMenu0
        ' through picMenu3.
        For index = 0 To picMenuItems.Count - 1
            picMenuItems.Item(index).Visible = index < menus.count
        Next index

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        ' Draws the header immediately rather than waiting for the timer's first one-second tick.
        timerUpdateHeader_Tick(New Object, New EventArgs())

        'Redraw updated header every few seconds
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    ''' <summary>
    ''' Draws a new bitmap for the button state (2 pressed, 1 released) and disposes the previous
    ''' one only after it has been replaced on the control.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bmpquit As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(bmpquit, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = bmpquit
        If lastquitbitmap IsNot Nothing Then lastquitbitmap.Dispose()
        lastquitbitmap = bmpquit
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bmphome As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(bmphome, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = bmphome
        If lasthomebitmap IsNot Nothing Then lasthomebitmap.Dispose()
        lasthomebitmap = bmphome
    End Sub

    ''' <summary>
    ''' Buttons with id 99 get no handling. A touch that lands on a row's value is applied at once
    ''' and suppresses the following Click; the row is then drawn pressed.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown, picHome.MouseDown, picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown
        Dim buttonid As Integer

        buttonid = menus.buttonid(sender)
        menus.kickIdleExit(timerIdleExit)

        noclickevent = False
        If buttonid >= 0 And buttonid <> 99 Then
            'Handle slider touch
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
    ''' The idle timer is stopped on release and restarted only for menu rows.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQuit.MouseUp, picHome.MouseUp, picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp
        Dim buttonid As Integer

        buttonid = menus.buttonid(sender)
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
    ''' Quit and Home both request quit; Home also sets the homepress flag, which in MenuActions
    ''' makes an invalid limit be deleted without asking. A row tap selects that row. Id 99 resets
    ''' the position to 0 and runs nothing.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHome.Click, picQuit.Click, picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click
        Dim buttonid As Integer

        If (Not noclickevent) Then
            buttonid = menus.buttonid(sender)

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

            If buttonid <> 99 Then
                MenuActions()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redraws the header from menus.title; it runs on a one-second timer.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' KeyDown only previews. Escape draws quit (or home with Shift) as pressed, and digits select
    ''' a row. The real action runs on KeyUp.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If lastkeydownobject Is sender Then
            Exit Sub
        End If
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

            Case Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                ' Digit keys map to rows by key code; for example, D3 is code 51, 51 - 48 = 3 is
                ' checked against count, and curpos becomes 51 - 49 = 2.
                If e.KeyCode - 48 <= menus.count Then
                    menus.curpos = e.KeyCode - 49
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

        End Select
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim mouseargs As New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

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
                ' Enter selects the current row unless it is a submenu.
                If (menus.item(menus.curpos).flags And classmenu.itemflags.flagsubmenu) = 0 Then
                        menus.action = classmenu.menuaction.selected
                        MenuActions()
                End If
            Case Keys.Left
                ' Left and right are sent only for slider rows that are not submenus.
                If (menus.item(menus.curpos).flags And classmenu.itemflags.slider) <> 0 And ((menus.item(menus.curpos).flags And classmenu.itemflags.flagsubmenu) = 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Right
                If (menus.item(menus.curpos).flags And classmenu.itemflags.slider) <> 0 And ((menus.item(menus.curpos).flags And classmenu.itemflags.flagsubmenu) = 0) Then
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
            Case Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                ' Runs the selection KeyDown set, repeating the count check and skipping submenu
                ' rows.
                If e.KeyCode - 48 <= menus.count And ((menus.item(menus.curpos).flags And classmenu.itemflags.flagsubmenu) = 0) Then
                    MenuActions()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Idle timeout behaves like a Home click; noclickevent is cleared first so the Click handler
    ''' is not skipped.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub



End Class
