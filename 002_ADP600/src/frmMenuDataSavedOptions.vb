' Runs a touch and keyboard menu for the saved-results options, with six rows for the list order,
' the filter, a printer, an output setting, export and clearing. Loading the form snapshots
' config.savedresultsopts, builds the menu items and lays out the picture boxes. It then starts a
' one-second header timer and an idle-exit timer. Mouse, key and idle-timer events all set
' menus.action and menus.curpos and then call MenuActions, which does the chosen item's work. On
' quit, MenuActions saves the options if they differ from the snapshot and closes with
' DialogResult OK. Otherwise it rebuilds and redraws the menu.
Imports System.Windows.Forms

Public Class frmMenuDataSavedOptions

#Region "Menu Variables"
    Private Const ORDEROLDFIRST As Boolean = False
    Private Const ORDERNEWFIRST As Boolean = True
    ''' <summary>
    ''' Two labels indexed directly by filter.order, which is 0 or 1. SetupMenuItems fills them from
    ''' lang.values before UpdateMenuValues reads them.
    ''' </summary>
    Private ordertext(1) As String
    ''' <summary>
    ''' Each is set True only when the user answers 1 in the matching confirmation popup, and that
    ''' answer also ends the menu. Load resets both.
    ''' </summary>
    Public exportdata, cleardata As Boolean
    ''' <summary>
    ''' Set only on quit, and only when the options differ from the snapshot taken at load.
    ''' </summary>
    Public repopulatelist As Boolean = False
    ''' <summary>
    ''' Load fills this snapshot with copycontents before any change, so the different() check on
    ''' quit sees every edit made while the form is shown, including edits made in the child
    ''' dialogs.
    ''' </summary>
    Private backupsavedresultsopts As New classconfig.classlogoptions(config.savedresultsopts.name)
    ''' <summary>
    ''' Holds the control whose KeyDown was last handled, so auto-repeated KeyDown events are
    ''' ignored until KeyUp clears it.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set True when MouseDown has already run MenuActions for a touch on a row's value, so the
    ''' Click that follows exits without acting a second time.
    ''' </summary>
    Private noclickevent As Boolean
#End Region
#Region "Init and Closing Events"
    ''' <summary>
    ''' Both timers are stopped so that neither one ticks against a form that is closing.
    ''' </summary>
    Private Sub frmMenuDataSavedOptions_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub
    ''' <summary>
    ''' The public flags are reset on every load so that values from an earlier showing don't carry
    ''' over.
    ''' </summary>
    Private Sub frmMenuDataSavedOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lastkeydownobject = Nothing
        repopulatelist = False
        exportdata = False
        cleardata = False
        config.savedresultsopts.copycontents(backupsavedresultsopts)
        ' True clears the shared menus object before the six items are set up.
        SetupMenuItems(True)

        SetupForm()
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub
    ''' <summary>
    ''' Rows are 76 px high and start 84 px apart from y = 94 (94, 178 … 598), so the seventh row
    ''' ends at 674, above the separator at 696. The handlers treat button id -1 as quit and -2 as
    ''' home.
    ''' </summary>
    Public Sub SetupForm()

        Dim x As Integer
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

        ' The list is cleared first so that a repeated call doesn't add the same boxes twice.
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)
        ' Only the first menus.count rows are shown, so with six items picMenu6 stays hidden.
        For x = 0 To picMenuItems.Count - 1
            picMenuItems(x).Visible = (x < menus.count)
        Next
        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        ' The tick handler is called directly to paint the header at once instead of after the
        ' first one-second interval.
        timerUpdateHeader_Tick(New Object, New System.EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    ''' <summary>
    ''' Redraws the quit button into a new bitmap of the box's size. MouseDown passes state 2 and
    ''' MouseUp passes state 1.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bmp As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(bmp, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, bmp)
    End Sub

    ''' <summary>
    ''' Same as updateQuitButton, but uses the home icon and label.
    ''' </summary>
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bmp As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(bmp, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, bmp)
    End Sub
#End Region
#Region "Menu Actions"
    ''' <summary>
    ''' MenuActions copies the shared menus state here before acting and restores it afterward
    ''' whenever the form stays open.
    ''' </summary>
    Private backupmenus As New classmenu
    Private Sub MenuActions()
        ' Both timers stay off while an action or child dialog runs. The non-quit branch at the
        ' end turns them back on.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        menus.backupto(backupmenus)

        Dim dummyfilter As classconfig.classlogoptions.classfilteroptions
        If menus.action = classmenu.menuaction.selected Then
            Select Case menus.item(menus.curpos).name
                Case lang.names(203)
                    With alist
                        ' Selecting the order row opens a list built from ordertext, which sets
                        ' filter.order.
                        .autolistfromarray(config.savedresultsopts.filter.order, menus.item(menus.curpos).name, ordertext, False, True)
                    End With
                    menus.action = classmenu.menuaction.none
                Case lang.names(204)
                    dummyfilter = New classconfig.classlogoptions.classfilteroptions
                    config.savedresultsopts.filter.copycontents(dummyfilter)
                    frmMenuDataSavedOptionsFilter.ShowDialog()
                    menus.action = classmenu.menuaction.none
                Case lang.names(366)
                    ' The printer choice is saved to config.record straight away, whereas the
                    ' saved-results options are only saved on quit.
                    selectprinter(config.record.logprinter, config.record.logprinteripaddress, lang.names(273))
                    config.record.save()
                    menus.action = classmenu.menuaction.none
                Case lang.names(367)
                    ' A return of 1 confirms. That sets exportdata and ends the menu, and any
                    ' other answer leaves the menu open.
                    If msgpopup.showdialogicons(menus.item(menus.curpos).name, lang.dialogsnext(605, 2), _
                            lang.keyrefsmuli(New Integer() {18, 19}), 4, False, False, False, 25, 26, 0, 0) = 1 Then
                        exportdata = True
                        menus.action = classmenu.menuaction.quit
                    Else
                        menus.action = classmenu.menuaction.none
                    End If
                Case lang.names(368)
                    frmMenuDataSavedOptionsExport.title = lang.names(368)
                    frmMenuDataSavedOptionsExport.exportoptions = config.savedresultsopts
                    frmMenuDataSavedOptionsExport.ShowDialog()
                    menus.action = classmenu.menuaction.none
                Case lang.keyrefs(9)
                    ' Same confirmation pattern as the row above, but this one sets cleardata.
                    If msgpopup.showdialogicons(menus.item(menus.curpos).name, lang.dialogsnext(608, 2), _
                            lang.keyrefsmuli(New Integer() {18, 19}), 4, False, False, False, 25, 26, 0, 0) = 1 Then
                        cleardata = True
                        menus.action = classmenu.menuaction.quit
                    Else
                        menus.action = classmenu.menuaction.none
                    End If
                Case Else
            End Select
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            Select Case menus.item(menus.curpos).name
                Case lang.names(203)
                    menus.togglesetting(config.savedresultsopts.filter.order, 0, 1, menus.action)
            End Select
            menus.action = classmenu.menuaction.none
        End If

        'If it is not yet set then do the quit actions.
        If (menus.action = classmenu.menuaction.quit) Or menus.quittomeasurementdisplay Then
            'We've set one of the items in this menu and we want to recalculate something or do a screen action afterwards,
            'so we quit with this flag
            If config.savedresultsopts.different(backupsavedresultsopts) Then
                'Save variables
                config.savedresultsopts.save(False)
                'Repopulate lists
                repopulatelist = True
            End If
            ' This forces quit even when the block was entered only through
            ' quittomeasurementdisplay, so the redraw branch below is skipped and the form closes.
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
        ' When the menu stays open, the menus state is restored and the items are rebuilt without
        ' clearing, so the values show any change. The buttons and header are then redrawn, and
        ' the timers stopped at the start are restarted.
        If menus.action <> classmenu.menuaction.quit Then
            'If action is completed...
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
    ''' Defines the six rows in display order, so the row indexes here match the picMenu tags.
    ''' Without the DATA right, rows 2 to 5 are disabled, and row 1 is disabled only if the approval
    ''' level is also 1 or lower.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        If init Then menus.clear()
        menus.item(0).setup(lang.names(203), 3, "", 0)
        menus.item(1).setup(lang.names(204), 1, "", 0)
        menus.item(2).setup(lang.names(366), 1, "", 0)
        menus.item(3).setup(lang.names(367), 1, "", 0)
        menus.item(4).setup(lang.names(368), 0, "", 0)
        menus.item(5).setup(lang.keyrefs(9), 0, "", 0)
        menus.count = 6
        If (users.member(users.loggedin).rights And classusers.enumrights.DATA) = 0 Then
            If users.loggedinuser.returnApprovalLevel <= 1 Then
                menus.item(1).flags = menus.item(1).flags + classmenu.menuitemflags.disabled
            End If
            menus.item(2).flags = menus.item(2).flags + classmenu.menuitemflags.disabled
            menus.item(3).flags = menus.item(3).flags + classmenu.menuitemflags.disabled
            menus.item(4).flags = menus.item(4).flags + classmenu.menuitemflags.disabled
            menus.item(5).flags = menus.item(5).flags + classmenu.menuitemflags.disabled
        End If
        ' These labels must be set before UpdateMenuValues, which indexes ordertext with the
        ' current order.
        ordertext(0) = lang.values(111) '"Oldest first"
        ordertext(1) = lang.values(110) '"Newest first"
        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Copies the current settings into each row's displayed value. Row 0 shows ordertext(order),
    ''' row 1 shows lang.values(3) when a filter is active and lang.values(2) otherwise, and row 2
    ''' is offset from 115 by the printer number.
    ''' </summary>
    Public Sub UpdateMenuValues()
        'Filter order
        menus.item(0).value = ordertext(config.savedresultsopts.filter.order)
        'Filtering
        If config.savedresultsopts.filter.isfiltered Then
            menus.item(1).value = lang.values(3)
        Else
            menus.item(1).value = lang.values(2)
        End If

        'Printer selection
        menus.item(2).value = lang.values(CByte(115) + config.record.logprinter)

        ' Row 3 shows the text that outputstr builds from the saved-results options.
        menus.item(3).value = config.savedresultsopts.outputstr()
    End Sub
#End Region
#Region "Screen Button Functions"
    ''' <summary>
    ''' Both timers belong to this form. The header timer runs at 1000 ms once SetupForm has been
    ''' called.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer
    ''' <summary>
    ''' Redraws the shared header bitmap and assigns it to picHeader again so the box repaints.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, lang.names(249), False, False)
        picHeader.Image = headerbitmap
    End Sub
    ''' <summary>
    ''' Id 99 is ignored. On a menu row, a touch that valuetouched accepts runs the action at once
    ''' and marks the Click to be skipped, and the row is then drawn pressed (state 2). Quit and
    ''' home are only drawn pressed, because their action runs on Click.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
            Handles picQuit.MouseDown, picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, _
            picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picHome.MouseDown
        Dim buttonstate As Integer = menus.buttonid(sender)
        menus.kickIdleExit(timerIdleExit)

        noclickevent = False
        'This will set up to blank / tag - kick the flash header / idle exit if it's an action button
        If buttonstate >= 0 And buttonstate <> 99 Then
            'If the touch is on a menu item and it's a valid touch...
            If menus.valuetouched(e.X, e.Y, sender, buttonstate) Then
                MenuActions()
                noclickevent = True
            End If

            menus.picMenuUpDown(sender, 2)
        ElseIf buttonstate = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf buttonstate = -2 Then
            updateHomeButton(2, picHome)
        End If
    End Sub

    ''' <summary>
    ''' The idle timer is stopped and is restarted only for menu rows. After a quit or home press it
    ''' stays off, and the Click that follows ends the menu.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles picQuit.MouseUp, picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, _
            picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picHome.MouseUp
        Dim buttonstate As Integer = menus.buttonid(sender)

        timerIdleExit.Enabled = False

        If buttonstate >= 0 And buttonstate <> 99 Then
            menus.picMenuUpDown(sender, 1)
            'This will clear / kick the flash header / idle exit if it's an action button
            menus.kickIdleExit(timerIdleExit)
        ElseIf buttonstate = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf buttonstate = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub
    ''' <summary>
    ''' Quit and home both request quit, and home also adds homepress to quittomeasurementdisplay. A
    ''' row id selects that row, and id 99 resets the cursor to 0 without calling MenuActions.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles picQuit.Click, picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, _
                    picMenu4.Click, picMenu5.Click, picMenu6.Click, picHome.Click
        If noclickevent Then Exit Sub
        Dim buttonstate As Integer = menus.buttonid(sender)

        If buttonstate = -1 Then
            menus.action = classmenu.menuaction.quit
        ElseIf buttonstate = -2 Then
            menus.action = classmenu.menuaction.quit
            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        ElseIf buttonstate <> 99 Then
            menus.curpos = buttonstate
            menus.action = classmenu.menuaction.selected
        Else
            menus.curpos = 0
            menus.action = classmenu.menuaction.none
        End If
        If buttonstate <> 99 Then
            MenuActions()
        End If
    End Sub

    ''' <summary>
    ''' Sized to match picHeader's 480 x 78 layout.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)

    Private picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' KeyDown only prepares the action, giving pressed visuals or a new cursor position, and KeyUp
    ''' carries it out. Passing Nothing as the mouse arguments works because the quit and home
    ''' branches of MouseDown never read them.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles MyBase.KeyDown

        If lastkeydownobject Is sender Then
            Exit Sub
        Else
            lastkeydownobject = sender
        End If

        timerIdleExit.Enabled = False
        showcursor = True

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                'Quit
                If e.Shift Then
                    Call Me.picMenuItems_MouseDown(picHome, Nothing)
                Else
                    Call Me.picMenuItems_MouseDown(picQuit, Nothing)
                End If
            Case System.Windows.Forms.Keys.D1 To System.Windows.Forms.Keys.D9
                'Menu's up/down
                If e.KeyCode - System.Windows.Forms.Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - System.Windows.Forms.Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Else
                'Invalid choice
        End Select

        ' The idle timer is restarted unless a quit is pending.
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    ''' <summary>
    ''' KeyUp clears the repeat guard and performs what KeyDown set up. Escape clicks home when
    ''' Shift is held and quit otherwise.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles MyBase.KeyUp

        Dim args As New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        lastkeydownobject = Nothing

        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                'Quit
                If e.Shift Then
                    Call Me.picMenuItems_Click(picHome, Nothing)
                Else
                    Call Me.picMenuItems_Click(picQuit, Nothing)
                End If
            Case System.Windows.Forms.Keys.Enter
                'GO menus on next/right ' do the same as arrow right for the enter key...
                If (menus.item(menus.curpos).flags And classmenu.menuitemflags.disabled) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case System.Windows.Forms.Keys.Left
                'Menu's left
                If ((menus.item(menus.curpos).flags And classmenu.menuitemflags.isstep) And _
                        (menus.item(menus.curpos).flags And classmenu.menuitemflags.disabled) = 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case System.Windows.Forms.Keys.Right
                'Menu's next/right
                If ((menus.item(menus.curpos).flags And classmenu.menuitemflags.isstep) And _
                        (menus.item(menus.curpos).flags And classmenu.menuitemflags.disabled) = 0) Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case System.Windows.Forms.Keys.Down
                'Menu's up/down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case System.Windows.Forms.Keys.Up
                'Menu's up/down
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case System.Windows.Forms.Keys.D0 To System.Windows.Forms.Keys.D9
                'Menu's up/down
                If (e.KeyCode - System.Windows.Forms.Keys.D0 <= menus.count) And _
                        ((menus.item(menus.curpos).flags And classmenu.menuitemflags.disabled) = 0) Then
                    MenuActions()
                End If
            Case Else
                'Invalid choice
        End Select

    End Sub
#End Region
    ''' <summary>
    ''' After the idle exit is handled, noclickevent is cleared so that the simulated home click
    ''' isn't skipped. That click requests quit with homepress, which closes this form.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        'to force a child exit
        picMenuItems_Click(picHome, Nothing)
    End Sub
End Class
