' A touch-driven settings menu for user security: it sets the protection level, manages user
' types, and prints the user list and the user type list. The four menu entries live in the shared
' menus object and are drawn into seven picture-box slots plus Quit and Home buttons. Mouse, key
' and idle-timer events all set menus.action and menus.curpos and then call MenuActions.
' MenuActions picks the handler by comparing the selected item's label text, then restores the
' saved menu state and redraws. A one-second timer keeps the header current, and an idle timer
' behaves like a Home press.
Imports System.ComponentModel
Imports System.Threading


Public Class frmMenuSetupUsersSettings

#Region "Variables"
    ''' <summary>
    ''' Set to the sender on KeyDown and cleared on KeyUp, in Load and in MenuActions. A second
    ''' KeyDown from the same sender before its KeyUp is ignored, so key auto-repeat does not act
    ''' again.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing

    ''' <summary>
    ''' Localised display names indexed directly by users.protectionlevel, filled in Load. They are
    ''' used for item 0's value, the level picker and the syslog text.
    ''' </summary>
    Dim protectionlevels As String()
    ''' <summary>
    ''' Set True by MouseDown when a press on a value area has already run MenuActions, so the Click
    ''' that follows does not run it a second time. It is reset on every MouseDown and on the idle
    ''' tick.
    ''' </summary>
    Dim noclickevent As Boolean
    ''' <summary>
    ''' Interval is set to 1000 ms in SetupForm; each tick redraws the header bitmap.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Windows.Forms.Timer
    ''' <summary>
    ''' Configured by menus.setupIdleExit in Load and rearmed by menus.kickIdleExit after user
    ''' input. When it fires, the form acts as if Home was pressed.
    ''' </summary>
    Private WithEvents timerIdleExit As New Windows.Forms.Timer

    ''' <summary>
    ''' Slot order matches the Tag values 0..6 and the menu item indices; the list is passed to
    ''' menus.drawbuttons.
    ''' </summary>
    Dim picMenuItems As New List(Of Windows.Forms.PictureBox)

    ''' <summary>
    ''' Snapshot of the shared menus state, taken at the start of MenuActions and restored before
    ''' redrawing. The nested dialogs opened by an action may rebuild the shared menus object for
    ''' their own use.
    ''' </summary>
    Dim backupmenus As New classmenu
    ''' <summary>
    ''' Reused on every header tick; its size matches picHeader, 480x78.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)
#End Region

#Region "controls"
    ''' <summary>
    ''' The controls are created in code and placed and added to the form in SetupForm. SetupForm
    ''' tags Quit as -1, Home as -2 and the menu slots as 0..6, and the handlers branch on these
    ''' ids.
    ''' </summary>
    Friend WithEvents picHeader As New System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As New System.Windows.Forms.PictureBox
    Friend WithEvents picHome As New System.Windows.Forms.PictureBox

    Friend WithEvents picSeparator As New System.Windows.Forms.PictureBox

    ''' <summary>
    ''' Seven slots exist, but only the first menus.count are shown; with the four items here,
    ''' picMenu4..6 stay hidden.
    ''' </summary>
    Friend WithEvents picMenu0 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu1 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu2 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu3 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu4 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu5 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu6 As New System.Windows.Forms.PictureBox
#End Region

    ''' <summary>
    ''' Both timers are stopped first so no header redraw or idle exit fires while a nested dialog
    ''' is open. Cases match the item's label text, so each Case expression must build exactly the
    ''' same string that SetupMenuItems gives the item. If a quit was requested, DialogResult is set
    ''' to close this modal form. Otherwise the menu is restored, rebuilt and redrawn, and the
    ''' timers restart.
    ''' </summary>
    Private Sub MenuActions()

        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        menus.backupto(backupmenus)

        Dim curprotectionlevel As classusers.protectionlevels
        Dim protectionlevelchanged As Boolean

        If menus.action = classmenu.menuaction.selected Then

            Select Case menus.item(menus.curpos).name

                Case lang.names(421) 'user types
                    listUsersTypes()

                Case lang.names(150) 'protection level
                    ' Keeps the old level so it can be restored on cancel. The picker can change
                    ' users.protectionlevel, which is why the value is compared and reset
                    ' afterwards.
                    curprotectionlevel = users.protectionlevel
                    alist.autolistfromarray(users.protectionlevel, menus.item(menus.curpos).name, protectionlevels, False, True)
                    If alist.action = classalist.actionresult.selected Then
                        protectionlevelchanged = True
                        ' Confirmation is asked only when the chosen level differs from the old
                        ' one. On OK, the presets for the new level are applied and the member
                        ' list is reinitialised.
                        If curprotectionlevel <> users.protectionlevel Then
                            'delete all current users and setup single engineer user
                            If msgpopup.showdialogicons(menus.item(menus.curpos).name, _
                                                        lang.dialogsnext(595, 4), _
                                                        lang.keyrefsmuli(New Integer() {16, 17}), 6, True, False, False, 0, 0, 0, 0) = Windows.Forms.DialogResult.OK Then
                                users.setpresetprotectionlevel()
                                users.initialisemembers()
                                ' After the reset, a session on any member above index 2 is
                                ' switched to member 2 with an empty PIN. Sessions on indices 0..2
                                ' are left as they are.
                                If users.loggedin > 2 Then
                                    users.loginuser(2, "")
                                End If
                                syslog.add(classsyslog.types.operation, "Protection level changed to " & protectionlevels(users.protectionlevel) & ".  Users reset.")
                            Else
                                ' Cancel puts the old level back and clears the flag, so the
                                ' custom settings dialog below is not opened.
                                users.protectionlevel = curprotectionlevel
                                protectionlevelchanged = False
                            End If
                        End If

                        ' The flag stays True when the same level is picked again. For example,
                        ' re-picking medium while already on medium still opens the custom dialog,
                        ' but picking basic never does.
                        If protectionlevelchanged And users.protectionlevel <> classusers.protectionlevels.basic Then
                            frmMenuSetupUsersSettingsCustom.ShowDialog()
                        End If
                    End If
                    ' Runs for every outcome of the picker, including cancel and an unchanged
                    ' level.
                    users.savesettingtodatabase()


                ' Labels are built the same way as items 2 and 3 in SetupMenuItems.
                Case lang.keyrefs(5) & " " & lang.names(167) & "..." 'userlist
                    printuser()

                Case lang.keyrefs(5) & " " & lang.names(421) & "..." 'User Type List
                    printusertypes()

            End Select
            ' Cleared so the quit test below only reacts to menus.quittomeasurementdisplay.
            menus.action = classmenu.menuaction.none

        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then

            Select Case menus.item(menus.curpos).name
                Case lang.names(50) 'instrument location

            End Select

            ' Left and right reach this point only from items flagged as toggle, which KeyUp
            ' checks; the action is then cleared.
            menus.action = classmenu.menuaction.none
        End If

        ' A Quit or Home click, or any quit-to-measurement flag set by a nested dialog, closes
        ' this form with OK.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
        ' VB evaluates this as (menus.action = quit) = False, so the block runs whenever no quit
        ' was requested.
        If menus.action = classmenu.menuaction.quit = False Then
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)

            ' Items are rebuilt after the restore so the protection level value and the disabled
            ' flags reflect any change just made.
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)


            ' Draws the header at once instead of waiting up to a second for the next tick.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If


    End Sub

    ''' <summary>
    ''' Shows the user types from index 2 upward, so indices 0 and 1 are never listed or editable
    ''' here. A list row maps to type index row+2. Option A adds a new type, and selecting a row
    ''' opens that type's settings.
    ''' </summary>
    Sub listUsersTypes()
        Dim usertypename As String
        Dim newusertype As classusers.classusertype
        Dim validusertype As Boolean
        ' The cursor and scroll position are carried across loop passes so the list reopens where
        ' the user left it.
        Dim firstcurpos As Integer
        Dim firsttopitem As Integer
        Dim selectedusertypeindex As Integer

        validusertype = True
        firstcurpos = 0
        firsttopitem = 0
        ' The loop ends on a quit from the list, on a quit-to-measurement request (forced below),
        ' or when the setup wizard is off and no one is logged in.
        Do
            alist.clear(lang.names(421), True)

            For i1 As Integer = 2 To users.usertype.Count - 1
                usertypename = users.usertype(i1).name
                alist.items.Add(New classalist.classitem(usertypename, buttoncolouropt, 0))
            Next
            alist.optAtext = lang.values(35)
            alist.optAkey = "N"
            alist.optAicon = 21
            ' Add is offered while fewer than 50 types are listed: with Count 52 there are 50
            ' listed, so 50 < 50 is False and Add is disabled.
            alist.optAenabled = users.usertype.Count - 2 < 50
            alist.optBtext = ""
            alist.curpos = firstcurpos
            alist.topitem = firsttopitem
            alist.showoptdialog("", "", False, False)

            If alist.action = classalist.actionresult.selected Or _
                    alist.action = classalist.actionresult.optA Then
                firstcurpos = alist.curpos
                firsttopitem = alist.topitem
                validusertype = True

                If alist.action = classalist.actionresult.optA Then
                    'Add a new usertype

                    newusertype = New classusers.classusertype

                    alphain.title = lang.names(422) & " " & lang.names(395) '"New User Type"
                    alphain.caption = lang.names(76) 'type usertype name
                    alphain.lcase = True
                    alphain.allowcase = False
                    ' The name is forced to lower case and limited to 14 characters.
                    alphain.maxtextlen = 14
                    alphain.text = ""

                    alphain.showdialog()
                    If alphain.action = classalphain.alphainaction.quit Then
                        validusertype = False
                    End If

                    If validusertype Then
                        ' A result of 0 means no existing type has this name. Anything else shows
                        ' a message and abandons the new type, and the list is shown again.
                        If users.duplicateusertypename(alphain.text, users.usertype.Count) = 0 Then
                            newusertype.name = alphain.text
                        Else
                            msgpopup.showdialog(lang.dialogs(9), _
                                                lang.dialogs(4), _
                                                lang.keyrefs(1), 8, False, False, False, False, False, True)
                            validusertype = False
                        End If
                    End If
                    If validusertype Then
                        ' The type is appended, so its index is Count-1 right after this call.
                        users.addtype(newusertype)
                        selectedusertypeindex = users.usertype.Count - 1
                        syslog.add(classsyslog.types.setup, "User type " & newusertype.name & " created.")

                        ' Rights are edited first. The type settings dialog is skipped if Home or
                        ' the idle exit was triggered during the rights dialog. The type is saved
                        ' in either case.
                        frmMenuSetupUsersRights.usertypeindex = selectedusertypeindex
                        frmMenuSetupUsersRights.ShowDialog()

                        If menus.quittomeasurementdisplay = 0 Then
                            frmMenuSetupUsersSettingsUsertypes.usertypeindex = selectedusertypeindex
                            frmMenuSetupUsersSettingsUsertypes.ShowDialog()
                        End If

                        users.usertype(selectedusertypeindex).save(False)

                    End If
                Else
                    ' Row 0 of the list is user type 2, hence the offset of 2.
                    selectedusertypeindex = alist.curpos + 2
                    frmMenuSetupUsersSettingsUsertypes.usertypeindex = selectedusertypeindex
                    frmMenuSetupUsersSettingsUsertypes.ShowDialog()
                End If
                ' The deleteusertype flag is read back from the type settings form. If removetype
                ' refuses, a message is shown and the type stays.
                If validusertype = True Then
                    If frmMenuSetupUsersSettingsUsertypes.deleteusertype Then
                        If users.removetype(selectedusertypeindex) = False Then
                            msgpopup.showdialog(lang.names(61) & " " & lang.names(395), _
                                                lang.dialogsnext(658, 2), _
                                                lang.keyrefs(16), 1, False, False, False, False, False, True)
                        End If
                    End If
                End If
                ' Cleared so only a real quit from the list, or the forced quit below, ends the
                ' loop.
                alist.action = classalist.actionresult.none
            End If
            ' Home or the idle exit from any nested form forces the loop to end.
            If menus.quittomeasurementdisplay <> 0 Then
                alist.action = classalist.actionresult.quit
            End If
            ' When member 2's PIN equals users.disablingpin, keeploggedin is turned off and saved,
            ' but only if it was set.
            If users.member(2).pin = users.disablingpin Then
                If users.keeploggedin Then
                    users.keeploggedin = 0
                    users.savesettingtodatabase()
                End If
            End If
        Loop Until alist.action = classalist.actionresult.quit Or _
                 (config.service.setupwizard = 0 And users.loggedin = 0)

    End Sub


    ''' <summary>
    ''' Items 0..3 must keep labels that match the Case strings in MenuActions. Item 0 shows the
    ''' current level's name as its value.
    ''' </summary>
    Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        menus.clear()
        menus.title = lang.names(420)
        menus.item(0).setup(lang.names(150), 1, protectionlevels(users.protectionlevel), 0)
        menus.item(1).setup(lang.names(421), 0, "", 0) 'user types
        menus.item(2).setup(lang.keyrefs(5) & " " & lang.names(167) & "...", 0, "", 0) 'user list
        menus.item(3).setup(lang.keyrefs(5) & " " & lang.names(421) & "...", 0, "", 0) ' user type list
        menus.count = 4

        globalheadericon = 7
        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' At the basic level, items 1..3 are disabled by replacing their flags. Otherwise the two
    ''' print items get the disabled bit ORed in under the same record-mode and printer test that
    ''' makes the print methods return early.
    ''' </summary>
    Public Sub UpdateMenuValues()
        If users.protectionlevel = classusers.protectionlevels.basic Then
            menus.item(1).flags = classmenu.itemflags.disabled
            menus.item(2).flags = classmenu.itemflags.disabled
            menus.item(3).flags = classmenu.itemflags.disabled
        ElseIf config.record.mode = 0 Or config.record.mode = 2 Or config.record.printer = 0 Then
            'disable print out user list and usertype list
            menus.item(2).flags = menus.item(2).flags Or classmenu.itemflags.disabled
            menus.item(3).flags = menus.item(3).flags Or classmenu.itemflags.disabled

        End If
    End Sub

#Region "Form"
    ''' <summary>
    ''' Stops both timers so neither ticks against a closing form.
    ''' </summary>
    Private Sub frmMenuSetup_Closing(ByVal sender As Object, _
                                        ByVal e As System.ComponentModel.CancelEventArgs) _
                                        Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuSetupUsersSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lastkeydownobject = Nothing
        ' The split only sizes the array to five slots, whose text is then replaced by localised
        ' names. The slot order must match the numeric protection level values, because the array
        ' is indexed by users.protectionlevel.
        protectionlevels = "basic,low,medium,high,cfr".Split(",")
        protectionlevels(0) = lang.values(182)
        protectionlevels(1) = lang.values(23)
        protectionlevels(2) = lang.values(24)
        protectionlevels(3) = lang.values(25)
        protectionlevels(4) = lang.values(183)

        ' Items are built before SetupForm because SetupForm uses menus.count to decide which
        ' slots are visible.
        SetupMenuItems(True)
        SetupForm()

        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    ''' <summary>
    ''' Lays out a 480-wide screen. Menu rows are 76 tall with a pitch of 84 starting at y=94, so
    ''' row 3 sits at 94+3*84=346. The button row sits below the separator at y=696.
    ''' </summary>
    Sub SetupForm()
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

        ' With menus.count = 4, picMenu0..3 are visible and picMenu4..6 are hidden.
        For i = 0 To picMenuItems.Count - 1
            picMenuItems(i).Visible = i < menus.count
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        ' Paints the header immediately and then starts the one-second refresh.
        timerUpdateHeader_Tick(New System.Object, New System.EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    ''' <summary>
    ''' Callers pass state 2 on press and 1 on release.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As Windows.Forms.PictureBox)
        Dim imbbmp As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(imbbmp, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, imbbmp)
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As Windows.Forms.PictureBox)
        Dim imbbmp As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(imbbmp, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, imbbmp)
    End Sub

#End Region

#Region "picMenuItems"
    ''' <summary>
    ''' Any press restarts the idle timer. For a menu slot, a press on its value area
    ''' (menus.valuetouched) runs MenuActions at once and marks the Click to be skipped; the slot is
    ''' then drawn pressed. Quit and Home are only redrawn pressed here, and their action happens in
    ''' Click. An id of 99 is ignored.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As System.Object, _
                                        ByVal e As System.Windows.Forms.MouseEventArgs) _
                                        Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, _
                                                picMenu3.MouseDown, picMenu4.MouseDown, _
                                                picMenu5.MouseDown, picMenu6.MouseDown, _
                                                picQuit.MouseDown, picHome.MouseDown
        Dim buttonid As Integer
        buttonid = menus.buttonid(sender)
        menus.kickIdleExit(timerIdleExit)
        noclickevent = False
        If buttonid >= 0 And buttonid <> 99 Then
            If menus.valuetouched(e.X, e.Y, sender, buttonid) Then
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

    ''' <summary>
    ''' The idle timer is stopped and rearmed only for menu slots. After a Quit or Home release it
    ''' stays off, since the Click that follows quits.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, _
                                                    picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, _
                                                    picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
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
    ''' Quit (-1) requests a plain quit. Home (-2) also ORs homepress into quittomeasurementdisplay,
    ''' so MenuActions and listUsersTypes see it. A slot id becomes the cursor and a selection. Id
    ''' 99 only resets the cursor to 0 and does not call MenuActions.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, _
                                       ByVal e As System.EventArgs) _
                                       Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, _
                                               picMenu4.Click, picMenu5.Click, picMenu6.Click, _
                                               picQuit.Click, picHome.Click
        Dim buttonid As Integer

        If Not noclickevent Then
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
#End Region

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' KeyDown only prepares: Escape draws Quit or Home pressed, and a digit moves the cursor and
    ''' marks a selection. The action itself runs on KeyUp. The idle timer is rearmed unless a quit
    ''' is already pending.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If lastkeydownobject Is sender Then
            Exit Sub
        Else
            lastkeydownobject = sender
        End If

        timerIdleExit.Enabled = False
        showcursor = True

        'goto the index of a menu item by pressing 1, 2, 3, 4....
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case Keys.D1 To Keys.D9
                ' The key code minus D0 gives the digit: key 4 gives 4, which is allowed because 4
                ' <= 4 items, and sets curpos to 3.
                If e.KeyCode - Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Else

        End Select
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    ''' <summary>
    ''' KeyUp carries out the key's action. Escape, with Shift for Home, goes through the Click
    ''' handler. Enter runs the current item unless it is disabled. Left and Right act only on
    ''' enabled toggle items. Up and Down move the cursor. A digit runs MenuActions with the
    ''' selection set on KeyDown.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        Dim e2 As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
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
                If (menus.item(menus.curpos).flags And classmenu.itemflags.disabled) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                If (menus.item(menus.curpos).flags And classmenu.itemflags.toggle) <> 0 And (menus.item(menus.curpos).flags And classmenu.itemflags.disabled) = 0 Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Right
                If (menus.item(menus.curpos).flags And classmenu.itemflags.toggle) <> 0 And (menus.item(menus.curpos).flags And classmenu.itemflags.disabled) = 0 Then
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

            Case Keys.D0 To Keys.D9
                If e.KeyCode - Keys.D0 <= menus.count Then
                    ' The disabled check applies to the item the cursor was moved to on KeyDown.
                    If (menus.item(menus.curpos).flags And classmenu.itemflags.disabled) = 0 Then
                        MenuActions()

                    End If
                End If

        End Select
    End Sub


    ''' <summary>
    ''' noclickevent is cleared so the simulated Home click below is not swallowed by an earlier
    ''' value-area press.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False

        'treat this as home press
        picMenuItems_Click(picHome, Nothing)
    End Sub

    ''' <summary>
    ''' Does nothing under the same record-mode and printer test that disables the menu item.
    ''' Printer 3 writes a PDF named serial_yyMMdd_HHmmss_UserList.pdf and logs its MD5. Any other
    ''' printer gets plain text lines per member from index 2. The done popup appears only when no
    ''' error was reported.
    ''' </summary>
    Private Sub printuser()

        Dim printdate As String
        Dim instr As New Text.StringBuilder
        Dim filename As String

        Dim dt As DateTime = Now
        Dim noerror As Boolean = True

        If config.record.mode = 0 Or config.record.mode = 2 Or config.record.printer = 0 Then
            Exit Sub 'not for datacard, instrument or for laser disabled
        End If


        If config.record.printer = 3 Then

            filename = instrument.serialno & "_" & Now.ToString("yyMMdd_HHmmss") & "_UserList.pdf"
            noerror = pdfoutput.outputuserlist(filename)
            If noerror Then
                ' 16 bytes, the length of an MD5 digest; the entry is logged only when the hash
                ' calculation and file write succeed.
                Dim MD5Calculated(15) As Byte
                If Md5HashCalcAndWriteFile(colourandconnect.pdfoutput.path & filename, MD5Calculated) Then
                    syslog.add(classsyslog.types.print, "User List created (File " & filename & ", MD5 " & Md5HashFormat(MD5Calculated) & ")")
                End If
            End If

        Else
            noerror = openprinterconnection(0, Nothing)
            If noerror Then

                sendstringtoprinter(" \r\n", config.record.printer)
                sendstringtoprinter("User List\r\n", config.record.printer)
                sendstringtoprinter("------------------\r\n", config.record.printer)
                ' Drops the first three characters of the model and prefixes "RFM"; Substring(3)
                ' throws if the model is shorter than three characters.
                instr.AppendFormat("RFM{0} Serial {1}\r\n", _
                                    instrument.model.Substring(3), instrument.serialno)
                sendstringtoprinter(instr.ToString, config.record.printer)
                ' Setting Length to 0 empties the builder so it can be reused for the next line.
                instr.Length = 0

                ' The location line is printed only when the location is set and is not "-".
                If config.glp.instrlocation <> "-" And config.glp.instrlocation <> "" Then
                    sendstringtoprinter(format24coldata("Location:", config.glp.instrlocation, 0, 10), config.record.printer)
                End If

                printdate = dt.ToString(config.datetime.currentdateformat) & " " & dt.ToString("HH:mm")
                instr.AppendFormat("Printed {0}\r\n\r\n", printdate)

                sendstringtoprinter(instr.ToString, config.record.printer)
                instr.Length = 0


                For i1 As Integer = 2 To users.member.Count - 1
                    sendstringtoprinter(format24coldata("User Name:", users.member(i1).name, 0, 10), config.record.printer)
                    sendstringtoprinter(format24coldata("Signature:", users.member(i1).actualname, 0, 10), config.record.printer)
                    sendstringtoprinter(format24coldata("User Type:", users.member(i1).usertype, 0, 10), config.record.printer)
                    ' At the CFR level PINs are never printed. Otherwise an empty PIN prints as
                    ' reset and any other PIN prints as stored.
                    If users.protectionlevel = classusers.protectionlevels.cfr Then
                        sendstringtoprinter(format24coldata("PIN:", "* PIN hidden *", 0, 10), config.record.printer)
                    ElseIf users.member(i1).pin = "" Then
                        sendstringtoprinter(format24coldata("PIN:", "* PIN reset *", 0, 10), config.record.printer)
                    Else
                        sendstringtoprinter(format24coldata("PIN:", users.member(i1).pin, 0, 10), config.record.printer)
                    End If

                    ' filename is reused as scratch text holding the tag status, "none" or "set".
                    filename = "none"
                    If users.member(i1).tagid <> "" Then
                        filename = "set"
                    End If


                    sendstringtoprinter(format24coldata("ID Tag:", filename, 0, 10), config.record.printer)


                    ' Active 0 selects English value 2 and active 1 selects value 3.
                    sendstringtoprinter(format24coldata("Active:", lang.valuesinenglish(2 + users.member(i1).active, False), 0, 10), config.record.printer)
                    sendstringtoprinter(format24coldata("Created:", users.member(i1).dob.ToString(config.datetime.currentdateformat & " HH:mm:ss"), 0, 10), config.record.printer)

                    sendstringtoprinter(format24coldata("PIN Last Changed:", users.member(i1).lastpinchange.ToString(config.datetime.currentdateformat & " HH:mm:ss"), 0, 10), config.record.printer)

                    ' The lockout line is printed only when lockout is enabled (above 0) and the
                    ' member has reached it: with userlockout 3, failedlogin 3 prints and 2 does
                    ' not.
                    If users.userlockout > 0 And users.member(i1).failedlogin >= users.userlockout Then
                        sendstringtoprinter(format24coldata("User Locked Out:", users.member(i1).lockedoutinfo, 0, 10), config.record.printer)
                    End If

                    sendstringtoprinter("\r\n", config.record.printer)
                Next

                sendstringtoprinter("\r\n", config.record.printer)

                sendformfeedtoprinter(config.record.printer)

                ' Only the network printer connection is closed here.
                If config.record.printer = 4 Then 'network file
                    closenetworkprinterconnection()
                End If
            End If

        End If

        If noerror = True Then
            msgpopup.showdialog(lang.names(390), lang.dialogs(431), lang.keyrefs(16), 2, False, False, False, False, False, True)
        End If

        menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Follows the same structure as printuser, but lists types from index 2 and prints one line
    ''' per rights bit from 1 to 128.
    ''' </summary>
    Private Sub printusertypes()

        Dim printdate As String
        Dim instr As New Text.StringBuilder
        Dim dt As DateTime = Now
        Dim filename As String
        Dim noerror As Boolean = True

        If config.record.mode = 0 Or config.record.mode = 2 Or config.record.printer = 0 Then
            Exit Sub 'not for datacard or  instrument or laser disabled
        End If


        If config.record.printer = 3 Then

            filename = instrument.serialno & "_" & Now.ToString("yyMMdd_HHmmss") & "_UserTypeList.pdf"
            noerror = pdfoutput.outputusertypelist(filename)
            If noerror Then
                Dim MD5Calculated(15) As Byte
                If Md5HashCalcAndWriteFile(colourandconnect.pdfoutput.path & filename, MD5Calculated) Then
                    syslog.add(classsyslog.types.print, "User Type List created (File " & filename & ", MD5 " & Md5HashFormat(MD5Calculated) & ")")
                End If
            End If

        Else

            noerror = openprinterconnection(0, Nothing)
            If noerror Then

                sendstringtoprinter(" \r\n", config.record.printer)
                sendstringtoprinter("User Type List\r\n", config.record.printer)
                sendstringtoprinter("------------------\r\n", config.record.printer)
                instr.AppendFormat("RFM{0} Serial {1}\r\n", _
                                    instrument.model.Substring(3), instrument.serialno)
                sendstringtoprinter(instr.ToString, config.record.printer)
                instr.Length = 0

                If config.glp.instrlocation <> "-" And config.glp.instrlocation <> "" Then
                    sendstringtoprinter(format24coldata("Location:", config.glp.instrlocation, 0, 10), config.record.printer)
                End If

                printdate = dt.ToString(config.datetime.currentdateformat) & " " & dt.ToString("HH:mm")
                instr.AppendFormat("Printed {0}\r\n\r\n", printdate)

                sendstringtoprinter(instr.ToString, config.record.printer)
                instr.Length = 0


                For i1 As Integer = 2 To users.usertype.Count - 1
                    sendstringtoprinter(format24coldata("Type Name:", users.usertype(i1).name, 0, 10), config.record.printer)
                    sendstringtoprinter(format24coldata("Approval:", users.usertype(i1).approvalstring, 0, 10), config.record.printer)
                    ' Each bit is masked and divided by itself to give 0 or 1, which selects
                    ' English value 2 or 3. For example, with rights 6, Read gives 6 And 1 = 0, so
                    ' value 2, and Mthd Slct gives (6 And 2)/2 = 1, so value 3.
                    sendstringtoprinter(format24coldata("Read:", lang.valuesinenglish(2 + (users.usertype(i1).rights And 1) / 1, False), 0, 10), config.record.printer)
                    sendstringtoprinter(format24coldata("Mthd Slct:", lang.valuesinenglish(2 + (users.usertype(i1).rights And 2) / 2, False), 0, 10), config.record.printer)
                    sendstringtoprinter(format24coldata("Mthd Edit:", lang.valuesinenglish(2 + (users.usertype(i1).rights And 4) / 4, False), 0, 10), config.record.printer)
                    sendstringtoprinter(format24coldata("Zero", lang.valuesinenglish(2 + (users.usertype(i1).rights And 8) / 8, False), 0, 10), config.record.printer)
                    sendstringtoprinter(format24coldata("Span:", lang.valuesinenglish(2 + (users.usertype(i1).rights And 16) / 16, False), 0, 10), config.record.printer)
                    sendstringtoprinter(format24coldata("Data:", lang.valuesinenglish(2 + (users.usertype(i1).rights And 32) / 32, False), 0, 10), config.record.printer)
                    sendstringtoprinter(format24coldata("Setup:", lang.valuesinenglish(2 + (users.usertype(i1).rights And 64) / 64, False), 0, 10), config.record.printer)
                    sendstringtoprinter(format24coldata("Maint.:", lang.valuesinenglish(2 + (users.usertype(i1).rights And 128) / 128, False), 0, 10), config.record.printer)


                    sendstringtoprinter("\r\n", config.record.printer)
                Next

                sendstringtoprinter("\r\n", config.record.printer)

                sendformfeedtoprinter(config.record.printer)

                If config.record.printer = 4 Then 'network file
                    closenetworkprinterconnection()
                End If
            End If
        End If

        ' The popup is skipped when the PDF output or the printer connection failed.
        If noerror = True Then
            msgpopup.showdialog(lang.names(399), lang.dialogs(431), lang.keyrefs(16), 2, False, False, False, False, False, True)
        End If


        ' Rearms the idle timer after the time spent printing.
        menus.kickIdleExit(timerIdleExit)

    End Sub


End Class
