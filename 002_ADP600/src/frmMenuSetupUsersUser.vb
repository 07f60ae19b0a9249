' Lets the operator edit one user record, chosen by userindex, through a touch and keyboard menu:
' rename, change type, change or reset the PIN, open advanced settings and delete. Mouse, key and
' idle-timer events all turn into a menus.action value and then call MenuActions. MenuActions
' carries out the chosen edit and logs it, then either closes the form with DialogResult OK or
' rebuilds and redraws the menu. Load snapshots the member into backupuser, and quitting saves
' only if the member differs from that snapshot. noclickevent stops a Click from repeating an
' action that its MouseDown already ran.
Imports System.Text
Imports System.ComponentModel

Public Class frmMenuSetupUsersUser
    ''' <summary>
    ''' Set only once deletion is confirmed. MenuActions then forces a quit without saving, and Load
    ''' clears it each time the form is shown.
    ''' </summary>
    Public deleteuser As Boolean ' 20121216 Added
    ''' <summary>
    ''' Copy of the member taken on Load. On quit, different() is checked against it so the member
    ''' is saved only when something changed.
    ''' </summary>
    Private backupuser As New classusers.classmember ' Changes for new menu system.
    ''' <summary>
    ''' Index into users.member, set before the form is shown. Indexes 0 to 4 have the name locked
    ''' and the type and item 4 greyed.
    ''' </summary>
    Public userindex As Integer
    ''' <summary>
    ''' Sender of the last KeyDown. It ignores auto-repeat until KeyUp or MenuActions clears it.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing

    ''' <summary>
    ''' True when MouseDown has already run MenuActions because a value area was touched, so the
    ''' Click that follows does not run it again.
    ''' </summary>
    Private noclickevent As Boolean

    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer
    ''' <summary>
    ''' Filled in the same order as menus.item, so row n draws item n.
    ''' </summary>
    Private picMenuItems As New List(Of PictureBox)

    ''' <summary>
    ''' menus is saved here at the start of MenuActions and restored at the end. Anything a dialog
    ''' opened from an action leaves in the shared menus object is undone before this menu is
    ''' rebuilt.
    ''' </summary>
    Private backupmenus As New classmenu

    Private headerbitmap As New Bitmap(480, 78)

#Region "Menu Actions"

    ''' <summary>
    ''' Acts on menus.action for the item at menus.curpos. Timers stop while a sub-dialog is open
    ''' and restart only if the form stays open.
    ''' </summary>
    Private Sub MenuActions()
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing
        menus.backupto(backupmenus)
        If menus.action = classmenu.menuaction.selected Then
            ' Items are matched by their displayed name, not their position. Item 2 can be
            ' labelled with names 59, 414 or 159, depending on the settings read in
            ' SetupMenuItems.
            Select Case menus.item(menus.curpos).name
                Case lang.names(160)
                    alphain.title = menus.title
                    alphain.caption = lang.names(160) + ":"
                    alphain.allowcase = False
                    alphain.lcase = True
                    alphain.mintextlen = 5 ' Must be at least 5 characters (Changes for new menu system).
                    alphain.maxtextlen = 14 ' Changes for new menu system.
                    alphain.text = users.member(userindex).name
                    alphain.showdialog()
                    ' Resets the minimum length so later uses of alphain are not held to 5
                    ' characters.
                    alphain.mintextlen = -1
                    If alphain.action = classalphain.alphainaction.enter Then
                        ' A nonzero result means the name clashes, so a popup is shown and the old
                        ' name is kept. The rename itself is saved only at quit, through the
                        ' backup comparison.
                        If users.duplicatename(alphain.text, userindex) = 0 Then
                            syslog.add(classsyslog.types.menu, "User " & users.member(userindex).name & " renamed to " & alphain.text & ".")
                            users.member(userindex).name = alphain.text ' Changes for new menu system.
                        Else
                            msgpopup.showdialog(lang.names(160), lang.dialogs(4), lang.keyrefs(16), 2)
                        End If
                    End If
                Case lang.names(395)
                    ' Changes for new menu system.
                    Dim lastusertype As String = users.member(userindex).usertype
                    ' A log entry is written only if selectusertype actually changed the type.
                    users.selectusertype(users.member(userindex))
                    If users.member(userindex).usertype <> lastusertype Then
                        syslog.add(classsyslog.types.menu, "User " & users.member(userindex).name & " type changed to " & users.member(userindex).usertype & ".")
                    End If
                Case lang.names(59)
                    ' Both labels lead to the same PIN change, and it is saved at once rather than
                    ' waiting for quit.
                    users.changepin(userindex)
                    users.member(userindex).save() ' Changes for new menu system.
                Case lang.names(414)
                    users.changepin(userindex)
                    users.member(userindex).save() ' Changes for new menu system.
                Case lang.names(170)
                    frmMenuSetupUsersUserAdvanced.userindex = userindex ' Changes for new menu system.
                    frmMenuSetupUsersUserAdvanced.ShowDialog() ' Changes for new menu system.
                Case lang.names(159)
                    ' Changes for new menu system.
                    Dim txt As New StringBuilder
                    txt.AppendFormat(lang.dialogs(154), users.member(userindex).name)
                    If msgpopup.showdialog(lang.names(159), txt.ToString, lang.keyrefsmuli(New Integer() {18, 19}), 6, , , , , , True) = MsgBoxResult.Ok Then
                        Dim x As Integer
                        ' Shifts the history down one slot from the end: x=1 copies slot 13 into
                        ' 14, and x=14 copies slot 0 into 1. The oldest entry in slot 14 is lost,
                        ' and prevpins needs at least 15 slots.
                        For x = 1 To 14
                            users.member(userindex).prevpins(15 - x) = users.member(userindex).prevpins(14 - x)
                        Next
                        users.member(userindex).prevpins(0) = users.member(userindex).pin
                        users.member(userindex).pin = ""
                        ' Empties the builder so it can be reused for the log text.
                        txt.Length = 0
                        txt.AppendFormat("User {0} pin reset.", users.member(userindex).name)
                        syslog.add(classsyslog.types.menu, txt.ToString)
                    End If
                Case lang.names(61)
                    If msgpopup.showdialog(lang.names(61) & " " & users.member(userindex).name, lang.dialogs(2) & lang.dialogs(3), lang.keyrefs(18) & "," & lang.keyrefs(19), 6) = MsgBoxResult.Ok Then
                        ' The member is not removed here; only the flag is set and the deletion
                        ' logged.
                        deleteuser = True
                        syslog.add(classsyslog.types.menu, "User " & users.member(userindex).name & " deleted.")
                    End If
            End Select
            menus.action = classmenu.menuaction.none
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            Select Case menus.item(menus.curpos).name
            End Select
            menus.action = classmenu.menuaction.none
        End If

        ' A confirmed deletion ends the dialog at once.
        If deleteuser Then
            menus.action = classmenu.menuaction.quit
        End If
        ' A pending home press in quittomeasurementdisplay closes the form just like a quit.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            ' Saves only a changed member that is not being deleted.
            If users.member(userindex).different(backupuser) And Not deleteuser Then ' 20121216 Fixed.
                users.member(userindex).save()
            End If
            menus.action = classmenu.menuaction.quit
            DialogResult = Windows.Forms.DialogResult.OK
        End If

        ' Staying open: restore the menu state, rebuild the items because names and values may
        ' have changed, redraw, paint the header now, then restart both timers.
        If menus.action <> classmenu.menuaction.quit Then
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

#End Region

#Region "Menu Items Setup / Update"

    ''' <summary>
    ''' Builds 4 items, or 5 when protectionlevel is below 4 and Delete is added as item 4. Flag
    ''' bits as this form uses them: 1 is locked, 2 allows left and right, and 4 greys the item and
    ''' blocks Enter, digits and arrows. init clears menus first, as Load does.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        If init Then menus.clear()

        ' The title is reset on every call, so the name appended at the end does not pile up.
        menus.title = lang.titles(38)

        menus.item(0).setup(lang.names(160), 1)
        menus.item(1).setup(lang.names(395), 1)
        menus.item(2).setup(lang.names(59), 1)
        menus.item(3).setup(lang.names(170), 0)
        menus.count = 4
        If users.protectionlevel < 4 Then
            menus.item(menus.count).setup(lang.names(61), 0)
            menus.count += 1
        End If
        If userindex <= 4 Then ' ID no. 0-4 are the default users and are always enabled - cannot change name.
            menus.item(0).flags = 1 Or 4 ' Locked + greyed
        End If
        ' Relabels item 2. pinresetonly is checked afterwards, so its label wins over this one.
        If users.selectiontype >= classusers.selectiontypes.measurementusers Then ' Do not show associated otherwise just show pin. ( 20121223 Changed from networkauthorisation )
            menus.item(2).name = lang.names(414)
        End If
        If users.pinresetonly Then
            menus.item(2).name = lang.names(159)
        End If

        ' Under network authorisation the name is greyed, and active members of usertype(2) are
        ' counted from index 5 upward. If there is exactly one such member and it is this user,
        ' the type and item 4 are also greyed. For example, if members 5 to 9 include only this
        ' user as an active member of that type, the counter is 1 and both items grey out.
        If users.selectiontype = classusers.selectiontypes.networkauthorisation Then
            menus.item(0).flags = menus.item(0).flags Or 4
            Dim x As Integer = 0, counter As Integer = 0
            For x = 5 To users.member.Count - 1
                If users.member(x).usertype = users.usertype(2).name And users.member(x).active Then
                    counter += 1
                End If
            Next
            If counter = 1 And users.member(userindex).usertype = users.usertype(2).name And users.member(userindex).active Then
                menus.item(1).flags = menus.item(1).flags Or 4
                menus.item(4).flags = menus.item(4).flags Or 4
            End If
        End If

        menus.title &= users.member(userindex).name

        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Fills the displayed values. It is called from SetupMenuItems, so it runs again after every
    ''' action.
    ''' </summary>
    Public Sub UpdateMenuValues()
        menus.item(0).value = users.member(userindex).name ' Changes for new menu system.
        menus.item(1).value = users.member(userindex).usertype
        menus.item(2).value = users.member(userindex).pin
        ' Below protection level 3 the PIN item is marked locked and an empty PIN shows a
        ' placeholder. Otherwise all of item 2's flags are set back to 0.
        If users.protectionlevel < 3 Then
            menus.item(2).flags = menus.item(2).flags Or 1
            If users.member(userindex).pin = "" Then
                menus.item(2).value = "* " & lang.names(401) & " *"
            Else
                menus.item(2).value = users.member(userindex).pin
            End If
        Else
            menus.item(2).flags = 0
        End If

        ' Applied last, so it overrides the PIN value and flags set above.
        If users.selectiontype = classusers.selectiontypes.networkauthorisation Then ' Not sure if 20121229 wanted but it seems like a good idea.
            menus.item(2).value = "* network password *"
            menus.item(2).flags = 1 Or 4
        End If

        If userindex <= 4 Then ' ID no. 0-4 are the default users and are always enabled - cannot change active state.
            menus.item(1).flags = menus.item(1).flags Or 4 ' Greyed
            menus.item(4).flags = menus.item(4).flags Or 4
        End If
    End Sub

#End Region

#Region "Form"

    ''' <summary>
    ''' Stops both timers so no header redraw or idle exit fires while the form closes.
    ''' </summary>
    Private Sub frmMenuSetupUsersUser_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' Order matters. The snapshot is taken before any edit, the items are built before SetupForm
    ''' uses menus.count to choose visible rows, and the idle exit is set up last.
    ''' </summary>
    Private Sub frmMenuSetupUsersUser_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        deleteuser = False ' 20121216 Added
        lastkeydownobject = Nothing
        users.member(userindex).copycontents(backupuser)
        SetupMenuItems(True)
        SetupForm()
        menus.setupIdleExit(timerIdleExit)
    End Sub

#Region "Add Resources"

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
    ''' Lays out a 480-wide screen: header at the top, seven rows 84 pixels apart starting at y=94,
    ''' and Quit and Home at the bottom. The Tag values match the ids the handlers compare: -1 Quit,
    ''' -2 Home, 0 to 6 rows.
    ''' </summary>
    Public Sub SetupForm()
        Dim x As Integer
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

        Controls.Add(picHeader)
        Controls.Add(picMenu0)
        Controls.Add(picMenu1)
        Controls.Add(picMenu2)
        Controls.Add(picMenu3)
        Controls.Add(picMenu4)
        Controls.Add(picMenu5)
        Controls.Add(picMenu6)
        Controls.Add(picSeparator)
        Controls.Add(picQuit)
        Controls.Add(picHome)

        BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)
        ' Hides rows beyond the item count. With 5 items, picMenu5 and picMenu6 are hidden.
        For x = 0 To picMenuItems.Count - 1
            picMenuItems(x).Visible = x < menus.count
        Next
        menus.drawbuttons(picQuit, picHome, picMenuItems)

        ' Paints the header at once, then redraws it every second.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

#End Region

#Region "Button Action Handlers"

    ''' <summary>
    ''' buttonstate is 2 while pressed and 1 when released, as the mouse handlers pass it. A fresh
    ''' bitmap is drawn each time.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim newimage As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(newimage, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, newimage)
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim newimage As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(newimage, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, newimage)
    End Sub

    ''' <summary>
    ''' Id 99 counts as no button. Touching a row's value area runs the action immediately and
    ''' suppresses the later Click; Quit and Home only redraw as pressed here.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        Dim buttonid As Integer
        buttonid = menus.buttonid(sender)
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
    ''' Restores a row's released look. After a deletion the row is skipped because the form is
    ''' already closing.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim buttonid As Integer
        buttonid = menus.buttonid(sender)
        timerIdleExit.Enabled = False
        If buttonid >= 0 And buttonid <> 99 And Not deleteuser Then
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(timerIdleExit)
        ElseIf buttonid = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

    ''' <summary>
    ''' Turns the released button into an action: Quit quits, Home quits and sets the homepress
    ''' flag, and a row selects itself. Id 99 only clears the highlight and skips MenuActions.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        If Not noclickevent Then
            Dim buttonid As Integer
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
                menus.curpos = 0 ' Clears highlighted button.
                menus.action = classmenu.menuaction.none
            End If
            If buttonid <> 99 Then ' Mouse Up selection handled.
                MenuActions()
            End If
        End If
    End Sub

#End Region

#Region "Timers"

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, menus.title)
        picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' Esc draws Quit as pressed, and Shift+Esc draws Home. A digit key minus 48 gives the digit:
    ''' pressing 3 is accepted when there are at least 3 items and sets curpos to 2. The selection
    ''' is only marked here; KeyUp runs it.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If lastkeydownobject Is sender Then Exit Sub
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
                If e.KeyCode - 48 <= menus.count Then
                    menus.curpos = e.KeyCode - 49
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If
        End Select
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' Completes each key press. Esc goes through the Click path, and Enter and digits run
    ''' MenuActions unless the current item is greyed. Left and right also need flag 2.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyUp
        Dim buttonevent As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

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
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If
            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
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
            Case Keys.D0 To Keys.D9
                If e.KeyCode - 48 <= menus.count And (menus.item(menus.curpos).flags And 4) = 0 Then
                    MenuActions()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' After the idle period it acts as a Home press. noclickevent is cleared first so the
    ''' simulated Click is not ignored.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing) ' 20121218 Changed from = picQuit.... - Exit Menu = display Home PAGE.
    End Sub

#End Region

End Class
