' Provides a touch-screen menu for editing one user type, chosen by usertypeindex: renaming it,
' opening its rights editor, setting its approval level, or marking it for deletion. Load takes a
' snapshot of the user type, builds the menu items and lays out the picture-box buttons. Mouse,
' keyboard and idle-timer events all set menus.action and menus.curpos on the shared menus object
' and then hand control to MenuActions. MenuActions either exits, saving the user type if it
' differs from the snapshot, or restores the menu state and redraws. Deletion only sets the public
' deleteusertype flag and closes the form with OK; nothing is removed here.
#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing

#End Region

Public Class frmMenuSetupUsersSettingsUsertypes

#Region " Codes_Begin "

    ' Modifications:	Date Starts	Date Completed	Symbol	Description
    '				18 Feb 2006	[ ]
    ' Notes:
#End Region

#Region " Windows Form Designer generated code "


#End Region

    ''' <summary>
    ''' Set to True only after the delete confirmation. It forces a quit, skips the save on exit,
    ''' and stops MouseUp from redrawing the released button.
    ''' </summary>
    Public deleteusertype As Boolean
    ''' <summary>
    ''' Snapshot taken in Load and compared in MenuActions on quit to decide whether to save and
    ''' log.
    ''' </summary>
    Dim backupusertype As New classusers.classusertype
    ''' <summary>
    ''' Index into users.usertype that must be set before the form is shown, because Load reads it
    ''' at once. Indices 0 to 4 and 2 get overridden item flags in SetupMenuItems.
    ''' </summary>
    Public usertypeindex As Integer
    ''' <summary>
    ''' Remembers the sender of the last KeyDown so that repeated KeyDowns are ignored until KeyUp
    ''' or MenuActions clears it.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Lower-case localized names for approval levels. Approval value n is shown as element n-1.
    ''' </summary>
    Dim approvallevels() As String

    ''' <summary>
    ''' Redraws the header every 1000 ms once SetupForm starts it, and is stopped while MenuActions
    ''' runs.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' Configured by menus.setupIdleExit and restarted through kickIdleExit after input. Its tick
    ''' acts like a Home press.
    ''' </summary>
    Private WithEvents timerIdleExit As New Timer

    ''' <summary>
    ''' Holds picMenu0 to picMenu6 in order, so a list index matches both the button Tag and the
    ''' menus item index.
    ''' </summary>
    Private picMenuItems As New List(Of PictureBox) 'populate this list with menu buttons
    Private backupmenus As New classmenu

#Region " Form Level Variables "
    Dim headerbitmap As New Bitmap(480, 78)
    ''' <summary>
    ''' Set when MouseDown has already run MenuActions for a touch on an item's value, so the Click
    ''' that follows is skipped and the action does not run twice.
    ''' </summary>
    Dim noclickevent As Boolean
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

#Region " Menu Actions "

    ''' <summary>
    ''' Acts on the pending menus.action for the item at menus.curpos, matching the item by its
    ''' localized name rather than its position. Timers stop first so no tick fires while a modal
    ''' dialog is open. The menus state is backed up so that restorefrom can undo whatever the
    ''' opened dialogs leave in the shared object when this form stays open.
    ''' </summary>
    Private Sub MenuActions()
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing
        menus.backupto(backupmenus)

        If menus.action = classmenu.menuaction.selected Then

            Select Case menus.item(menus.curpos).name
                ' Item 0 was set up with lang.names(76) minus its last character, so the same
                ' trimmed text is matched here.
                Case trimendofstring(lang.names(76), 1)
                    alphain.title = menus.title
                    alphain.caption = lang.names(76)
                    alphain.allowcase = False
                    alphain.lcase = True
                    ' Input is forced to lower case and capped at 14 characters.
                    alphain.maxtextlen = 14
                    alphain.text = users.usertype(usertypeindex).name
                    alphain.showdialog()
                    If alphain.action = classalphain.alphainaction.enter Then
                        ' The rename goes ahead only if duplicateusertypename returns False.
                        ' Otherwise an error popup is shown and the name stays unchanged.
                        If users.duplicateusertypename(alphain.text, usertypeindex) = False Then
                            Dim oldusertypename As String = users.usertype(usertypeindex).name
                            syslog.add(classsyslog.types.RecordChanged, "User type " & oldusertypename & " renamed to " & alphain.text & ".")
                            users.usertype(usertypeindex).name = alphain.text
                            ' Members refer to their type by name, so every member with the old
                            ' name is switched to the new one and saved immediately. The user type
                            ' record itself is saved on quit, because it now differs from the
                            ' snapshot.
                            For count As Integer = 0 To users.member.Count - 1
                                If users.member(count).usertype = oldusertypename Then
                                    users.member(count).usertype = alphain.text
                                    users.member(count).save()
                                End If
                            Next
                        Else
                            msgpopup.showdialog(lang.names(160), lang.dialogs(4), lang.keyrefs(16), classmsgpopup.msgicon.error)
                        End If
                    End If
                Case lang.names(162)
                    frmMenuSetupUsersRights.usertypeindex = usertypeindex
                    frmMenuSetupUsersRights.ShowDialog()
                    ' The rights change is logged whenever the rights dialog closes, whether or
                    ' not anything was changed in it.
                    syslog.add(classsyslog.types.RecordChanged, "User type " & users.usertype(usertypeindex).name & " rights changed.")
                Case lang.names(402)
                    ' Approval is stored as 1 to 3 while the list is 0-based, so 1 is subtracted
                    ' here and added back when the value is stored. For example, approval 2
                    ' preselects approvallevels(1).
                    Dim selected As Integer = users.usertype(usertypeindex).approval - 1
                    alist.autolistfromarray(selected, menus.item(menus.curpos).name, approvallevels, False)
                    If alist.action = classalist.actionresult.selected Then
                        users.usertype(usertypeindex).approval = selected + 1
                        users.usertype(usertypeindex).save()
                    End If
                Case lang.names(61) '"Delete User Type"
                    ' Uses the same protectionlevel test that decides in SetupMenuItems whether
                    ' the delete item exists.
                    If users.protectionlevel < 4 Then
                        ' On OK, only the flag is set and the deletion logged. The flag becomes a
                        ' quit further down.
                        If msgpopup.showdialog(lang.names(61), lang.dialogs(2) & lang.dialogs(3), lang.keyrefs(18) & "," & lang.keyrefs(19), classmsgpopup.msgicon.question) = Windows.Forms.DialogResult.OK Then
                            deleteusertype = True
                            syslog.add(classsyslog.types.RecordChanged, "User type " & users.usertype(usertypeindex).name & " deleted.")
                        End If
                    End If
            End Select

            menus.action = classmenu.menuaction.none

        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            Select Case menus.item(menus.curpos).name
                Case lang.names(402) '"Approval Level"
                With users.usertype(usertypeindex)
                    ' Left and right step the approval value within 1 to 3 through togglesetting.
                    ' Only the approval item reacts to arrows.
                    menus.togglesetting(.approval, 1, 3, menus.action)
                End With
            End Select
            menus.action = classmenu.menuaction.none

        End If

        '=================== pick up resulting actions ===================

        If deleteusertype = True Then menus.action = classmenu.menuaction.quit

        ' quittomeasurementdisplay counts as true when it is nonzero, for example after a Home
        ' press sets its homepress bit, so that also takes the exit path.
        If menus.action = classmenu.menuaction.quit Or CShort(menus.quittomeasurementdisplay) Then

            ' Saves only when the type changed and was not marked for deletion. The second
            ' comparison, with True, decides only whether a SettingsChanged entry is written; the
            ' save happens either way.
            If users.usertype(usertypeindex).different(backupusertype) And Not deleteusertype Then
                If users.usertype(usertypeindex).different(backupusertype, True) Then
                    syslog.add(classsyslog.types.SettingsChanged, "User type " & users.usertype(usertypeindex).name & " changed.")
                End If
                users.usertype(usertypeindex).save()
            End If

            ' Normalises the action to quit, even when arriving through quittomeasurementdisplay.
            ' DialogResult OK then closes the modal form.
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = Windows.Forms.DialogResult.OK

        End If

        ' To stay open, the backed-up menus state is restored and the items are rebuilt so a new
        ' name or approval text shows. The buttons and header are then redrawn, and both timers
        ' are restarted.
        If Not menus.action = classmenu.menuaction.quit Then
            'stay in menu
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            Call SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems)
            Call timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the items from scratch: 0 rename, 1 rights, 2 approval, and 3 delete only when
    ''' protectionlevel is below 4, so menus.count ends as 3 or 4.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        menus.clear()
        menus.title = lang.names(395) & " - "
        menus.item(0).setup(trimendofstring(lang.names(76), 1), 1)
        menus.item(1).setup(lang.names(162))
        menus.item(2).setup(lang.names(402), 3)
        menus.count = 3

        If users.protectionlevel < 4 Then
            menus.item(menus.count).setup(lang.names(61))
            menus.count += 1
        End If

        'disallow changing usertype and delete for first five - not changeable!
        If usertypeindex <= 4 Then
            ' Flags are assigned, not combined, so they replace whatever setup gave these items.
            menus.item(0).flags = 5
            menus.item(3).flags = 4
        End If

        'DISALLOW admin approval.change
        If usertypeindex = 2 Then
            menus.item(1).flags = 4
            menus.item(2).flags = 5
        End If

        ' The title is rebuilt on every call, so after a rename it ends with the new name.
        menus.title &= users.usertype(usertypeindex).name
        Call UpdateMenuValues()

    End Sub

    ''' <summary>
    ''' Approval must be in 1 to 3 or the array index fails. For example, approval 3 shows
    ''' approvallevels(2).
    ''' </summary>
    Sub UpdateMenuValues()
        menus.item(0).value = users.usertype(usertypeindex).name
        menus.item(2).value = approvallevels(users.usertype(usertypeindex).approval - 1)
    End Sub

#End Region

#Region " Sub-Routines used by Menu Actions "
#End Region

    ''' <summary>
    ''' Stops both timers so no tick redraws or fires an idle exit while the form closes.
    ''' </summary>
    Private Sub frmMenuSetupUsersSettingsUsertypes_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub


    Private Sub frmMenuSetupUsersSettingsUsertypes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        deleteusertype = False
        lastkeydownobject = Nothing
        ' Split only creates a three-element array. Its contents are replaced by localized text on
        ' the next lines.
        approvallevels = "submitter,reviewer,approver".Split(",")

        approvallevels(0) = lang.names(381).ToLower '"Submitter"
        approvallevels(1) = lang.names(382).ToLower '"Reviewer"
        approvallevels(2) = lang.names(383).ToLower '"Approver"

        ' The snapshot is taken before any edit, so later comparisons see every change made in
        ' this session.
        users.usertype(usertypeindex).copycontents(backupusertype)

        ' SetupMenuItems must run before SetupForm, which uses menus.count to hide unused buttons.
        SetupMenuItems(True)
        SetupForm()

        menus.setupIdleExit(timerIdleExit)

    End Sub

    Sub SetupForm()

        'CREATE MENU PANELS and quit buttons
        'if a menu does not exist, make sure we hide the button...

            '======================= construct form graphics =================================
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        ' Tags -1 and -2 match the quit and home ids tested in the mouse and click handlers. Menu
        ' buttons carry their item index.
        picQuit.Tag = -1

        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2

        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)

        ' Menu buttons are 76 pixels high at 84-pixel steps from y=94, so picMenu6 ends at 674,
        ' above the separator at 696.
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

        ' With 4 items, for example, picMenu4 to picMenu6 are hidden.
        For count As Integer = 0 To picMenuItems.Count - 1
            picMenuItems(count).Visible = (count < menus.count)
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems)

        ' Draws the header straight away instead of waiting for the first tick.
        Call timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    ' Buttons ==================================================================

    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        ' A fresh bitmap is drawn on each call. buttonstate is 2 from MouseDown and 1 from
        ' MouseUp.
        Dim quitbuttonbitmap As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(quitbuttonbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = quitbuttonbitmap
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim quitbuttonbitmap As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(quitbuttonbitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = quitbuttonbitmap
    End Sub

    ' Menus ======================================================================

    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picMenu6.MouseDown, picMenu5.MouseDown, picMenu4.MouseDown, picMenu3.MouseDown, picMenu2.MouseDown, picMenu1.MouseDown, picMenu0.MouseDown, picQuit.MouseDown, picHome.MouseDown
        ' A touch on a menu item's value runs the action at once and suppresses the following
        ' Click. Other touches only draw the pressed state, and id 99 is ignored.
        Dim buttonid As Integer
        buttonid = menus.buttonid(sender)
        menus.kickIdleExit(timerIdleExit)
        noclickevent = False
        If buttonid >= 0 And buttonid <> 99 Then
            If menus.valuetouched(e.X, e.Y, sender, buttonid) = True Then 'false if clicked on image, label or too far left for arrows...
                Call MenuActions()
                noclickevent = True
            End If
            menus.picMenuUpDown(sender, 2)
        ElseIf buttonid = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(2, picHome)
        End If
    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu6.MouseUp, picMenu5.MouseUp, picMenu4.MouseUp, picMenu3.MouseUp, picMenu2.MouseUp, picMenu1.MouseUp, picMenu0.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim buttonid As Integer
        buttonid = menus.buttonid(sender)
        timerIdleExit.Enabled = False
        ' While deleteusertype is set, the released state is not redrawn because the form is
        ' closing.
        If buttonid >= 0 And buttonid <> 99 And Not deleteusertype Then
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(timerIdleExit)
        ElseIf buttonid = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

#Region " Menu Item Touched  "

    ''' <summary>
    ''' Turns a completed press into an action. Quit and Home both quit, and Home also ORs in
    ''' homepress, which stays set on the shared menus object after this form closes.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu6.Click, picMenu5.Click, picMenu4.Click, picMenu3.Click, picMenu2.Click, picMenu1.Click, picMenu0.Click, picQuit.Click, picHome.Click
        Dim buttonid As Integer
        If noclickevent = True Then Exit Sub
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
            ' Id 99 resets the position and skips MenuActions.
            menus.curpos = 0
            menus.action = classmenu.menuaction.none
        End If

        If buttonid <> 99 Then Call MenuActions()
    End Sub

#End Region

#Region " Timers "

    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, menus.title)
        picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' Escape simulates pressing Quit, or Home with Shift, so the pressed image appears. A digit
    ''' selects an item, and the action runs on KeyUp.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If sender Is lastkeydownobject Then Exit Sub
        lastkeydownobject = sender
        timerIdleExit.Enabled = False
        showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case Keys.D1 To Keys.D9
                ' With 3 items, for example, D4 gives 4 > 3 and is ignored, while D3 sets curpos
                ' 2.
                If e.KeyCode - Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If
        End Select

        If Not menus.action = classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    ''' <summary>
    ''' Completes what KeyDown started: Escape clicks Quit or Home, and Enter, arrows and digits run
    ''' MenuActions unless the current item is being edited.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim e2 As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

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
                ' Enter acts only when the current item's editing flag is clear.
                If (menus.item(menus.curpos).flags And classmenu.enumitemflags.editing) = 0 Then
                    menus.action = classmenu.menuaction.selected : MenuActions()
                End If

            Case Keys.Left
                ' Arrows act only on items with the leftright flag and no editing flag. The
                ' buttons are redrawn afterwards so the new value shows.
                If (menus.item(menus.curpos).flags And classmenu.enumitemflags.leftright) <> 0 And Not ((menus.item(menus.curpos).flags And classmenu.enumitemflags.editing) <> 0) Then
                    menus.action = classmenu.menuaction.left : MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If
            Case Keys.Right
                If (menus.item(menus.curpos).flags And classmenu.enumitemflags.leftright) <> 0 And Not ((menus.item(menus.curpos).flags And classmenu.enumitemflags.editing) <> 0) Then
                    menus.action = classmenu.menuaction.right : MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If
            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems)
            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems)

            Case Keys.D0 To Keys.D9
                ' Runs the selection that KeyDown prepared, using the same count check.
                If CInt(e.KeyCode - Keys.D0) <= menus.count And Not ((menus.item(menus.curpos).flags And classmenu.enumitemflags.editing) <> 0) Then
                    MenuActions()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' On idle timeout, actionIdleExit runs and then a Home click follows. noclickevent is cleared
    ''' first so that click is not skipped.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub


#End Region

End Class
