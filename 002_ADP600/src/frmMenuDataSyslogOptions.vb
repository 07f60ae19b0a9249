Imports System.ComponentModel

Public Class frmMenuDataSyslogOptions
    Private Const ORDEROLDFIRST As Boolean = False
    Private Const ORDERNEWFIRST As Boolean = True
    ''' <summary>
    ''' Two entries indexed by filter.order: 0 shows lang.values(111), 1 shows lang.values(110).
    ''' </summary>
    Private ordertext(1) As String

    ''' <summary>
    ''' Results of this screen, set before it closes with DialogResult OK.
    ''' </summary>
    Public exportdata As Boolean
    Public cleardata As Boolean
    Public repopulatelist As Boolean = False
    ''' <summary>
    ''' Snapshot of the log options taken on load; compared on exit to decide whether to save.
    ''' </summary>
    Private backupsyslogopt As New classconfig.classlogoptions(config.syslogopts.name)


    Dim lastkeydownobject As Object = Nothing


    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer

    Private picMenuItems As New List(Of PictureBox)

    Private backupmenus As New classmenu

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
    
    Private Sub MenuActions()

        'Disable any timer functions while we are processing button press
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        ' The menu state is snapshotted before the action and restored below when not quitting, so
        ' anything changed while the action ran is undone before the items are rebuilt and
        ' redrawn.
        menus.backupto(backupmenus)

        'Initialise the Action that we wish to carry out
        If menus.action = classmenu.menuaction.selected Then
            Select Case menus.item(menus.curpos).name
                Case lang.names(203)    'Sort Order
                    'Sort the list into order
                    alist.autolistfromarray(config.syslogopts.filter.order, menus.item(menus.curpos).name, ordertext)
                    'Reset value
                    menus.action = classmenu.menuaction.none

                Case lang.names(204)    'Filter
                    Dim backupsyslogfilter As New classconfig.classlogoptions.classfilteroptions
                    config.syslogopts.filter.copycontents(backupsyslogfilter)

                    frmMenuDataSyslogOptionsFilter.ShowDialog()

                    'Reset value
                    menus.action = classmenu.menuaction.none

                Case lang.names(367)    'Export All Data
                    ' Only a return of 1 confirms. Any other result keeps the screen open with no
                    ' action.
                    If msgpopup.showdialogicons(menus.item(menus.curpos).name, lang.dialogsnext(605, 2), lang.keyrefsmuli(18, 19), 4) = 1 Then
                        exportdata = True

                        'Set quit
                        menus.action = classmenu.menuaction.quit
                    Else
                        'Reset value
                        menus.action = classmenu.menuaction.none
                    End If

                Case lang.names(368)    'Export Custom Data
                    frmMenuDataSavedOptionsExport.title = lang.names(368)
                    frmMenuDataSavedOptionsExport.exportoptions = config.syslogopts
                    frmMenuDataSavedOptionsExport.ShowDialog()

                    'Reset value
                    menus.action = classmenu.menuaction.none

                    'No need to quit from this menu!
                Case lang.keyrefs(9)    'Clear Recorded Data
                    If msgpopup.showdialogicons(menus.item(menus.curpos).name, lang.dialogsnext(608, 2), lang.keyrefsmuli(18, 19), 4) = 1 Then
                        cleardata = True
                        'Set quit
                        menus.action = classmenu.menuaction.quit
                    Else
                        'Reset value
                        menus.action = classmenu.menuaction.none
                    End If
            End Select

        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            'GoTo submenu
            Select Case menus.item(menus.curpos).name
                Case lang.names(203)    'Sort Order
                    ' The sort order only toggles between 0 and 1, which keeps it a valid index
                    ' into ordertext.
                    menus.togglesetting(config.syslogopts.filter.order, CByte(0), CByte(1), menus.action)
            End Select
            'Reset action
            menus.action = classmenu.menuaction.none
        End If

        'Action on current selection
        'To quit Press Key (ESC) selection to quit
        If menus.action = classmenu.menuaction.quit Or _
           menus.quittomeasurementdisplay <> classmenu.enumquittomeasdisplay.none Or _
           exportdata = True Or cleardata = True Then


            ' Saving only when the options differ from the load-time snapshot avoids a write on
            ' every exit; repopulatelist is raised only in that case.
            If config.syslogopts.different(backupsyslogopt) Then
                'Save changes
                config.syslogopts.save()

                'ReGenerate list
                repopulatelist = True
            End If

            ' Forcing quit here also covers the Home, export and clear paths, so the restore block
            ' below is skipped and the form closes with DialogResult OK.
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = Windows.Forms.DialogResult.OK

        End If

        'Reset the action
        'if user has cancelled the quit then we don't want to quit so start from the beginning with a fresh signal.
        If Not menus.action = classmenu.menuaction.quit Then
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems)

            'Enable any timer functions
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True

            'Set new Idletimer function
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        If init Then
            menus.clear()
        End If

        'Setup menu
        menus.item(0).setup(lang.names(203), 3, "", 0)    'Sort Order
        menus.item(1).setup(lang.names(204), 1, "", 0)    'Filter
        menus.item(2).setup(lang.names(367), 1, "", 0)    'Export All Data
        menus.item(3).setup(lang.names(368), 0, "", 0)    'Export Custom Data
        menus.item(4).setup(lang.keyrefs(9), 0, "", 0)    'Clear Recorded Data
        ' With 5 items, picMenu5 and picMenu6 are hidden in SetupForm and digit keys above 5 are
        ' ignored.
        menus.count = 5

        ordertext(0) = lang.values(111)
        ordertext(1) = lang.values(110)


        ' SetupMenuItems runs after every action that does not quit, so repopulatelist and
        ' exportdata stay set only when the screen is closing. cleardata is reset only on load.
        repopulatelist = False
        exportdata = False


        UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()
        'Place the syslog options into the menu value fields
        menus.item(0).value = (ordertext(config.syslogopts.filter.order))
            If config.syslogopts.filter.isfiltered Then
                menus.item(1).value = lang.values(3)
            Else
                menus.item(1).value = lang.values(2)
            End If

            menus.item(2).value = config.syslogopts.outputstr()
       

    End Sub

    Private Sub frmMenuDataSyslogOptions_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        'Disable any timer functions while we are exiting
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuDataSyslogOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        lastkeydownobject = Nothing

        'Reset values
        exportdata = False
        cleardata = False
        repopulatelist = False

        'Save backup of Syslogoptions, in case we quit without changing
        config.syslogopts.copycontents(backupsyslogopt)


        'Setup Menu items
        SetupMenuItems(True)

        'Setup controls on form
        SetupForm()

        'Setup the idle exit procedure
        menus.setupIdleExit(timerIdleExit, 0)

    End Sub

    Public Sub SetupForm()
        'Add dynamic controls to screen
        With picSeparator
            ' Layout on the 480x800 client: menu row n starts at y = 94 + 84n, so row 6 spans 598
            ' to 674, above the separator at 696. Quit and Home span 708 to 784.
            .Location = New System.Drawing.Point(0, 696)
            .Size = New System.Drawing.Size(480, 4)
        End With
        With picQuit
            .Location = New Point(16, 708)
            .Size = New Size(216, 76)
            ' Tags follow the ids the handlers branch on: -1 is Quit, -2 is Home and 0 to 6 are
            ' menu rows.
            .Tag = -1
        End With
        With picHome
            .Location = New Point(248, 708)
            .Size = New Size(216, 76)
            .Tag = -2
        End With
        With picHeader
            .Location = New Point(0, 0)
            .Size = New Size(480, 78)
        End With
        With picMenu0
            .Location = New Point(16, 94)
            .Size = New Size(448, 76)
            .Tag = 0
        End With
        With picMenu1
            .Location = New Point(16, 94 + ((76 + 8) * 1))
            .Size = New Size(448, 76)
            .Tag = 1
        End With
        With picMenu2
            .Location = New Point(16, 94 + ((76 + 8) * 2))
            .Size = New Size(448, 76)
            .Tag = 2
        End With
        With picMenu3
            .Location = New Point(16, 94 + ((76 + 8) * 3))
            .Size = New Size(448, 76)
            .Tag = 3
        End With
        With picMenu4
            .Location = New Point(16, 94 + ((76 + 8) * 4))
            .Size = New Size(448, 76)
            .Tag = 4
        End With
        With picMenu5
            .Location = New Point(16, 94 + ((76 + 8) * 5))
            .Size = New Size(448, 76)
            .Tag = 5
        End With
        With picMenu6
            .Location = New Point(16, 94 + ((76 + 8) * 6))
            .Size = New Size(448, 76)
            .Tag = 6
        End With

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

        Dim c As Integer
        For c = 0 To picMenuItems.Count - 1
            ' Only the first menus.count rows are shown.
            picMenuItems.Item(c).Visible = (c < menus.count)
        Next


        'Draw buttons
        menus.drawbuttons(picQuit, picHome, picMenuItems)


        ' Draws the header at once instead of waiting for the first 1000 ms tick.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub


    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        'Read the BitMap image
        Dim quitBitmap As New System.Drawing.Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(quitBitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        'Convert it to an icon
        menus.showimage(picQuit, quitBitmap)

    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        'Read the BitMap image
        Dim homeBitmap As New System.Drawing.Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(homeBitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        'Convert it to an icon
        menus.showimage(picHome, homeBitmap)

    End Sub

    Dim noclickevent As Boolean
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu6.MouseDown, picMenu5.MouseDown, picMenu4.MouseDown, picMenu3.MouseDown, picMenu2.MouseDown, picMenu1.MouseDown, picMenu0.MouseDown, picQuit.MouseDown, picHome.MouseDown

        Dim index As Integer
        index = menus.buttonid(sender)

        'Set/Reset the timer value
        menus.kickIdleExit(timerIdleExit)

        ' A tap handled here by valuetouched sets noclickevent so the Click that follows does not
        ' run MenuActions a second time.
        noclickevent = False

        'Shaded buttons (<0) Or Quit button - Empty space
        If index >= 0 And index <> 99 Then

            If menus.valuetouched(e.X, e.Y, sender, index) Then
                MenuActions()
                noclickevent = True
            End If
            ' State 2 draws the pressed look and MouseUp restores state 1.
            menus.picMenuUpDown(sender, 2)
        ElseIf index = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf index = -2 Then
            updateHomeButton(2, picHome)
        End If
    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu6.MouseUp, picMenu5.MouseUp, picMenu4.MouseUp, picMenu3.MouseUp, picMenu2.MouseUp, picMenu1.MouseUp, picMenu0.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim index As Integer
        index = menus.buttonid(sender)

        'Disable any timer functions
        timerIdleExit.Enabled = False

        'Shaded buttons (<0) Or Quit button - Empty space
        If index >= 0 And index <> 99 Then
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(timerIdleExit)       'Set/Reset the timer value
        ElseIf index = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf index = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu6.Click, picMenu5.Click, picMenu4.Click, picMenu3.Click, picMenu2.Click, picMenu1.Click, picMenu0.Click, picQuit.Click, picHome.Click

        ' Skips the Click that follows a MouseDown that already ran the action.
        If noclickevent = True Then Return

        Dim index As Integer
        index = menus.buttonid(sender)

        'Quit Button
        If index = -1 Then
            menus.action = classmenu.menuaction.quit
        ElseIf index = -2 Then
            menus.action = classmenu.menuaction.quit
            ' Adding homepress to quittomeasurementdisplay makes MenuActions quit even if the
            ' action is later changed.
            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        ElseIf index = 99 Then
            ' Id 99 moves the cursor to the first row and runs no action.
            menus.curpos = 0
            menus.action = classmenu.menuaction.none
        Else
            'Set the Current menu position
            menus.curpos = index
            'Change menu options, enter a new menu or increment current menu option
            menus.action = classmenu.menuaction.selected
        End If

        If Not index = 99 Then
            MenuActions()
        End If

    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(headerbitmap, lang.names(202))
        picHeader.Image = headerbitmap
    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Auto-repeat sends KeyDown again for the same key. Only the first one is handled until
        ' KeyUp clears lastkeydownobject.
        If lastkeydownobject Is sender Then Exit Sub

        lastkeydownobject = sender


        'Disable any timer functions while we are processing button press
        timerIdleExit.Enabled = False

        showcursor = True

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    'Fake click on home button
                    picMenuItems_MouseDown(picHome, Nothing)
                Else
                    'Fake click on Quit button
                    picMenuItems_MouseDown(picQuit, Nothing)
                End If
            Case System.Windows.Forms.Keys.D1 To System.Windows.Forms.Keys.D9
                'Takes into account that the "." key is also KeyD1 value. These next two lines have been "protected" accordingly.
                If e.KeyCode - Keys.D0 <= menus.count Then
                    'Setup Current Position
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If
        End Select

        'Setup the idle timer
        If Not menus.action = classmenu.menuaction.quit Then menus.kickIdleExit(timerIdleExit)


    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        Dim dummyMouseClick As New MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        lastkeydownobject = Nothing

        'Setup the idle timer
        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    'Fake click on home button
                    picMenuItems_Click(picHome, Nothing)
                Else
                    'Fake click on Quit button
                    picMenuItems_Click(picQuit, Nothing)
                End If
            Case Keys.Enter

                ' Enter runs the current item unless its flag 4 is set.
                If Not (menus.item(menus.curpos).flags And 4) <> 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                'Decrements any commands - Changes a value instantly
                If (menus.item(menus.curpos).flags And 2) <> 0 And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If
            Case Keys.Right
                'Change any commands - Changes a value instantly
                If (menus.item(menus.curpos).flags And 2) <> 0 And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If
            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems)
            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems)
            Case System.Windows.Forms.Keys.D0 To System.Windows.Forms.Keys.D9
                'Select menu Shortcut key
                'Only perform a shortcut operations if not in editable text mode
                If e.KeyCode - Keys.D0 <= menus.count And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then
                    'Takes into account that the "." key is also KeyD1 value. These next two lines have been "protected" accordingly.
                    MenuActions()
                End If

        End Select
    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick

        menus.actionIdleExit(timerIdleExit)
        ' A pending touch could leave noclickevent set, which would swallow the simulated Home
        ' click that closes the screen.
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub


End Class
