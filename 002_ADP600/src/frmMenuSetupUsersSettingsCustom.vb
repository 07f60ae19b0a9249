' Edits the user-protection settings held in globals.users (selection type, PIN length, login and
' password timing, lockout and the network-authentication server details) through a touch and
' keyboard menu of seven picture-box rows with a scrollbar. Load snapshots the settings into
' originaluser. SetupMenuItems and UpdateMenuValues build the rows from globals.users, and
' SetupForm lays out and draws the controls. Row presses, Enter, arrows, digits, quit and home all
' end in MenuActions. It either edits one setting through a shared input dialog or, on leaving,
' checks the whole set: a changed PIN length or selection type can reset all users, and a failed
' check reverts to originaluser.
Imports System.Drawing
Imports System.Windows.Forms


''' <summary>
''' All settings live in the shared globals.users and the row list in the shared globals.menus. The
''' form itself holds only the originaluser snapshot, a menus backup and its drawing surfaces.
''' </summary>
Public Class frmMenuSetupUsersSettingsCustom

    Private presetmenuindex As Integer = 29 ' program specific menus

    ''' <summary>
    ''' Sender of the last KeyDown not yet released. menu_KeyDown returns early while it matches, so
    ''' an auto-repeating key acts only once; KeyUp and MenuActions clear it.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing

    ''' <summary>
    ''' Five labels filled in Load from lang.values. They are indexed directly by
    ''' users.selectiontype when the Selection row is shown and chosen, so selectiontype is expected
    ''' to stay within 0 to 4.
    ''' </summary>
    Private userselectionoptions() As String = {"", "", "", "", ""}

    ''' <summary>
    ''' Snapshot of the protection settings taken in Load before any edit. MenuActions compares
    ''' against it to detect a PIN length or selection change and to write log entries, and copies
    ''' it back to revert.
    ''' </summary>
    Dim originaluser As New classusers

    ''' <summary>
    ''' Set by MouseDown when a touch on a row's value has already run MenuActions, so the Click
    ''' that follows the same press does not run it a second time.
    ''' </summary>
    Private noclickevent As Boolean


    ''' <summary>
    ''' Redraws the header once a second, with the interval set in SetupForm. It is stopped while
    ''' MenuActions runs and when the form closes.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer

    ''' <summary>
    ''' The seven row boxes in top-to-bottom order, filled in SetupForm and passed to drawbuttons so
    ''' the rows are painted from menus.toppos down.
    ''' </summary>
    Private picMenuItems As New List(Of PictureBox)

    ''' <summary>
    ''' Receives globals.menus.backupto at the start of each MenuActions call and is handed to
    ''' restorefrom only on the path where the form stays open.
    ''' </summary>
    Private backupmenus As New classmenu

    ''' <summary>
    ''' Same 480 by 78 size as picHeader; the one bitmap is redrawn in place on every timer tick.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Central handler: acts on globals.menus.action (selected, left, right or quit) for the row at
    ''' menus.curpos, then either handles leaving the form or rebuilds the display to stay. Callers
    ''' set action and curpos before calling.
    ''' </summary>
    Private Sub MenuActions()
        Dim macstring As String
        Dim skipsavesettings As Boolean = False
        Dim restoresettings As Boolean

        ' if in here, user has pressed enter or quit
        timerUpdateHeader.Enabled = False
        lastkeydownobject = Nothing

        ' Snapshot of the menu state taken before any input dialog opens; the end of this method
        ' restores it only when the form stays open.
        globals.menus.backupto(backupmenus)


        ' Rows are matched by their translated caption rather than by index, because the two
        ' layouts from SetupMenuItems put the same setting at different rows; for example, keep
        ' logged in is row 1 or row 2.
        If globals.menus.action = classmenu.menuaction.selected Then
            Select Case globals.menus.item(globals.menus.curpos).name

                Case globals.lang.names(151) '"Selection"
                    globals.alist.autolistfromarray(globals.users.selectiontype, globals.menus.item(globals.menus.curpos).name, userselectionoptions, False, True)
                    ' The PIN length is pulled into the range the new type allows: types up to
                    ' pinandmachinecode use 3 to 8, later types 8 to 24, the same ranges the
                    ' dialogs and arrows use. Example: length 12 with a switch to a PIN type gives
                    ' 8. Network authorisation is tested before the minimum check, so it only
                    ' clears the lockout count and leaves the length unchanged.
                    If (globals.users.selectiontype <= classusers.selectiontypes.pinandmachinecode) And (globals.users.pinlength > 8) Then
                        globals.users.pinlength = 8
                    ElseIf (globals.users.selectiontype = classusers.selectiontypes.networkauthorisation) Then
                        globals.users.userlockout = 0
                    ElseIf (globals.users.selectiontype > classusers.selectiontypes.pinandmachinecode) And (globals.users.pinlength < 8) Then
                        globals.users.pinlength = 8
                    End If

                Case globals.lang.names(152) '"PIN length"
                    ' Dialog bounds follow the selection type: 3 to 8 up to pinandmachinecode and
                    ' 8 to 24 for later types, matching the left/right bounds further down.
                    If globals.users.selectiontype <= classusers.selectiontypes.pinandmachinecode Then
                        globals.numin.showdialoglimitedrange(globals.menus.item(globals.menus.curpos).name, globals.lang.names(101), _
                                                             globals.users.pinlength, 12, "", False, False, False, 3, 8, False)
                    Else
                        globals.numin.showdialoglimitedrange(globals.menus.item(globals.menus.curpos).name, globals.lang.names(101), _
                                                             globals.users.pinlength, 12, "", False, False, False, 8, 24, False)
                    End If

                Case globals.lang.names(166) 'keep logged in

                    ' Keep logged in uses the property-style dialog call, so the value is copied
                    ' back only when the dialog ends with entered; any other exit leaves
                    ' keeploggedin untouched. The entry range is 10 to 300, so zero is reachable
                    ' only with the left arrow.
                    globals.numin.title = globals.menus.item(globals.menus.curpos).name
                    globals.numin.caption = globals.lang.names(101)
                    globals.numin.dform = 12
                    globals.numin.allowdecimal = False
                    globals.numin.allowexponent = False
                    globals.numin.allowpolarity = False
                    globals.numin.value = globals.users.keeploggedin
                    globals.numin.showdialoglimitedrange(10, 300, False, True)
                    If globals.numin.action = classnumin.actionresults.entered Then globals.users.keeploggedin = globals.numin.value

                ' Range 0 to 366. UpdateMenuValues shows 0 as lang.values(0) and other counts with
                ' a unit suffix.
                Case globals.lang.names(153) '"Change each"
                    globals.numin.showdialoglimitedrange(globals.menus.item(globals.menus.curpos).name, globals.lang.names(101), _
                                                         globals.users.maxage, 12, globals.lang.dialogs(665), False, False, False, 0, 366, False)

                ' Range 0 to 720 for remember last user, the same bounds togglesetting uses for
                ' the arrows below.
                Case globals.lang.names(154)
                    globals.numin.showdialoglimitedrange(globals.menus.item(globals.menus.curpos).name, globals.lang.names(101), _
                                                         globals.users.rememberlastuser, 12, globals.lang.dialogs(665), False, False, False, 0, 720, False) '2 years

                ' Two-entry list for a 0/1 setting, which UpdateMenuValues shows as lang.values(2
                ' + value).
                Case globals.lang.names(155)
                    globals.alist.autolist(globals.users.pinresetonly, globals.menus.item(globals.menus.curpos).name, 2, 2)

                Case globals.lang.names(156)
                    globals.numin.showdialoglimitedrange(globals.menus.item(globals.menus.curpos).name, globals.lang.names(101), _
                                                         globals.users.prohibitrecycling, 12, globals.lang.dialogs(665), False, False, False, 0, 15, False)

                ' Lockout range is 0 to 10; a pin-only selection forces it back to 0 after this
                ' Select.
                Case globals.lang.names(157)
                    globals.numin.showdialoglimitedrange(globals.menus.item(globals.menus.curpos).name, globals.lang.names(101), _
                                                         globals.users.userlockout, 12, globals.lang.dialogs(665), False, False, False, 0, 10, False)

                Case globals.lang.names(158)
                    globals.alist.autolist(globals.users.fastchange, globals.menus.item(globals.menus.curpos).name, 2, 2)

                Case globals.lang.names(429)
                    ' alphain is a shared dialog object, so every property it reads is set here
                    ' before showdialog, and the text is copied back only on enter.
                    globals.alphain.title = globals.menus.selecteditem.name
                    globals.alphain.caption = globals.lang.names(101)
                    globals.alphain.maxtextlen = 20
                    globals.alphain.allowcase = True
                    globals.alphain.text = globals.users.netauthserverdomain
                    globals.alphain.showdialog()
                    If globals.alphain.action = classalphain.alphainaction.enter Then
                        globals.users.netauthserverdomain = globals.alphain.text
                    End If
                    ' allowcase is set back to False so the next user of the shared alphain does
                    ' not inherit case entry.
                    globals.alphain.allowcase = False

                Case globals.lang.names(430)
                    ' The address is stored only when the IP dialog ends with enter.
                    globals.ipaddressin.title = globals.menus.selecteditem.name
                    globals.ipaddressin.caption = globals.lang.names(101)
                    globals.ipaddressin.address = globals.users.netauthserverip
                    globals.ipaddressin.showdialog()
                    If globals.ipaddressin.action = classipaddressin.ipaddressinaction.enter Then
                        globals.users.netauthserverip = globals.ipaddressin.address
                    End If

                Case globals.lang.names(431)
                    globals.alphain.title = globals.menus.selecteditem.name
                    globals.alphain.caption = globals.lang.names(101)
                    globals.alphain.text = globals.users.netauthsharedpass
                    globals.alphain.maxtextlen = 20
                    globals.alphain.allowcase = True

                    globals.alphain.showdialog()
                    If globals.alphain.action = classalphain.alphainaction.enter Then
                        globals.users.netauthsharedpass = globals.alphain.text
                    End If
                    globals.alphain.allowcase = False
            End Select

            ' Cleared so the quit handling below does not treat this pass as a quit, and the form
            ' stays open with redrawn rows.
            globals.menus.action = classmenu.menuaction.none

        ElseIf (globals.menus.action = classmenu.menuaction.left) Or (globals.menus.action = classmenu.menuaction.right) Then

            ' Left/right arrows change the value in place without a dialog. The same ranges as the
            ' dialogs are passed, so both paths keep values within the same bounds.
            Select Case globals.menus.item(globals.menus.curpos).name
                Case globals.lang.names(152) 'pin required length
                    If (globals.users.selectiontype <= classusers.selectiontypes.pinandmachinecode) Then
                        globals.menus.incrementsetting(globals.users.pinlength, 3, 8, 1, globals.menus.action)
                    Else
                        globals.menus.incrementsetting(globals.users.pinlength, 8, 24, 1, globals.menus.action)
                    End If

                Case globals.lang.names(166)
                    ' Zero and 10 are handled before incrementsetting, whose lower bound here is
                    ' 10: left at 10 drops to 0, and left at 0 stays 0. All other cases step by 10
                    ' within 10 to 300; for example, right at 30 gives 40.
                    If (globals.users.keeploggedin = 0) And (globals.menus.action = classmenu.menuaction.left) Then
                        globals.users.keeploggedin = 0
                    ElseIf (globals.users.keeploggedin = 10) And (globals.menus.action = classmenu.menuaction.left) Then
                        globals.users.keeploggedin = 0
                    Else
                        globals.menus.incrementsetting(globals.users.keeploggedin, 10, 300, 10, globals.menus.action)
                    End If

                Case globals.lang.names(153) 'change each password
                    ' togglesetting receives each setting with its allowed range. The 0/1 settings
                    ' (PIN reset only and fast change) use the same call with range 0 to 1.
                    globals.menus.togglesetting(globals.users.maxage, 0, 366, globals.menus.action)

                Case globals.lang.names(154) 'remember last user
                    globals.menus.togglesetting(globals.users.rememberlastuser, 0, 720, globals.menus.action)

                Case globals.lang.names(155) 'PIN reset only
                    globals.menus.togglesetting(globals.users.pinresetonly, 0, 1, globals.menus.action)

                Case globals.lang.names(156) 'recycling
                    globals.menus.togglesetting(globals.users.prohibitrecycling, 0, 15, globals.menus.action)

                Case globals.lang.names(157) 'fail count
                    globals.menus.togglesetting(globals.users.userlockout, 0, 10, globals.menus.action)

                Case globals.lang.names(158)
                    globals.menus.togglesetting(globals.users.fastchange, 0, 1, globals.menus.action)
            End Select

            ' Same reset as after a selection, so a left/right press never falls into the quit
            ' handling.
            globals.menus.action = classmenu.menuaction.none
        End If
        ' A pin-only selection cannot use remember-last-user, PIN-reset-only or lockout, so they
        ' are zeroed here after every action. UpdateMenuValues marks those rows with flag &H4 so
        ' the keyboard handlers skip them.
        If globals.users.selectiontype = classusers.selectiontypes.pinonly Then
            globals.users.rememberlastuser = 0
            globals.users.pinresetonly = 0
            globals.users.userlockout = 0
        End If

        ' Leaving via quit or home. restoresettings starts True, so unless a branch below accepts
        ' the edits, originaluser is copied back and the changes are discarded.
        If (globals.menus.action = classmenu.menuaction.quit) Or globals.menus.quittomeasurementdisplay Then
            restoresettings = True
            ' With network authorisation, the server is probed with the literal strings "username"
            ' and "password". A pass and a fail both count as a working server; only other results
            ' stop the save.
            If globals.users.selectiontype = classusers.selectiontypes.networkauthorisation Then
                ' picTesting shows progress while waittoauthenticate blocks and is hidden again
                ' once a result exists.
                picTesting.Visible = True
                globals.drawprogress(picTesting, PictureBoxWait, globals.lang.names(120), globals.lang.dialogs(624).TrimEnd("."c), "")
                globals.userauthenticator.authenticate("username", "password")
                globals.userauthenticator.waittoauthenticate()
                picTesting.Visible = False
                If (globals.userauthenticator.result = classUserAuthenticator.enumUserAuthenticateResult.testedandpassed) _
                Or (globals.userauthenticator.result = classUserAuthenticator.enumUserAuthenticateResult.testedandfailed) Then
                    ' valid test, ie passed or failed.
                    If (globals.msgpopup.showdialog(globals.menus.title, globals.lang.dialogsnext(627, 1), globals.lang.keyrefsmuli(16), 2, False, False, False, False, False, True) <> 1) Then
                        'user clicked NO, doesn't want to set network options, continue in this menu
                        skipsavesettings = True
                        ' Any answer other than 1 means stay in the menu without saving.
                        ' restoresettings is cleared only when no home press is pending, so the
                        ' edits stay on screen; after a home press they are reverted and the form
                        ' still closes through the check further down.
                        globals.menus.action = classmenu.menuaction.none
                        If globals.menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no Then restoresettings = False
                    End If
                ElseIf (globals.userauthenticator.result = classUserAuthenticator.enumUserAuthenticateResult.servernotoperational) Then
                    ' user wanted to test, server not operational
                    globals.msgpopup.showdialog(globals.menus.title, globals.lang.dialogsnext(625, 1) & " " & globals.lang.dialogsnext(676, 1), globals.lang.keyrefsmuli(16), 9, False, False, False, False, False, True)
                    ' Server not operational: nothing is saved, and restoresettings stays True, so
                    ' the settings are reverted to originaluser below. The form stays open unless
                    ' a home press forces it shut.
                    skipsavesettings = True
                    globals.menus.action = classmenu.menuaction.none
                Else ' server did not respond
                    ' No response at all is handled in the same way as a non-operational server.
                    globals.msgpopup.showdialog(globals.menus.title, globals.lang.dialogsnext(678, 2), globals.lang.keyrefsmuli(16), 9, False, False, False, False, False, True)
                    skipsavesettings = True
                    globals.menus.action = classmenu.menuaction.none
                End If
            End If
            ' Reached when no network check failed or was declined. A change of PIN length or
            ' selection type needs confirmation and leads to a users reset; otherwise the edits
            ' are accepted as they are.
            If skipsavesettings = False Then

                macstring = "" 'for copy of password when changing pin length
                ' check if changing pin length
                If (globals.users.pinlength <> originaluser.pinlength) Or (globals.users.selectiontype <> originaluser.selectiontype) Then
                    ' The user must answer 1 to go on. Any other answer leaves restoresettings
                    ' True, so the edits are reverted and the form stays open.
                    If globals.msgpopup.showdialogicons(globals.menus.title, globals.lang.dialogsnext(595, 4), globals.lang.keyrefsmuli(16, 17), 6, True, False, False, 0, 0, 0, 0) = 1 Then
                        ' newuser and reset matter only when switching into network authorisation
                        ' or changing its domain. reset tells the save step to add newuser after
                        ' the members are reinitialised.
                        Dim newuser As New classusers.classmember
                        Dim reset As Boolean = False

                        ' check if changing password system
                        If ((globals.users.selectiontype = classusers.selectiontypes.networkauthorisation) And (originaluser.selectiontype <> classusers.selectiontypes.networkauthorisation)) _
                        Or (globals.users.netauthserverdomain <> originaluser.netauthserverdomain) Then
                            ' Switching into network authorisation, or changing its domain,
                            ' requires a first user proven against the server. Refusing this
                            ' prompt skips saving and reverts the edits.
                            If globals.msgpopup.showdialog(globals.menus.title, globals.lang.dialogsnext(668, 2), globals.lang.keyrefsmuli(16), 1, False, False, False, False, False, True) = 1 Then

                                ' createnewuser collects a user of usertype(2); a False return
                                ' skips saving.
                                If globals.users.createnewuser(newuser, False, False, globals.users.usertype(2).name) Then
                                    ' The new name or actual name may not equal those of members
                                    ' 2, 3 or 4. A clash shows a message and keeps the form open,
                                    ' with restoresettings still True, so the edits are reverted.
                                    If (newuser.name = globals.users.member(2).name) Or (newuser.actualname = globals.users.member(2).actualname) Or _
                                       (newuser.name = globals.users.member(3).name) Or (newuser.actualname = globals.users.member(3).actualname) Or _
                                       (newuser.name = globals.users.member(4).name) Or (newuser.actualname = globals.users.member(4).actualname) Then
                                        globals.msgpopup.showdialog(globals.menus.title, globals.lang.dialogsnext(671, 1), globals.lang.keyrefsmuli(16), 9, False, False, False, False, False, True)
                                        skipsavesettings = True 'opens in this menu
                                    End If
                                    If Not skipsavesettings Then
                                        ' passwordEntry fills macstring with the typed password,
                                        ' with pinlength passed as the length. Any result other
                                        ' than ENTER leaves both flags unchanged, so
                                        ' restoresettings stays True and the edits are reverted.
                                        Select Case globals.passwordEntry(macstring, newuser.name, globals.lang.dialogs(1), globals.users.pinlength, False, True)
                                            Case classusers.enumpasswordentryresult.ENTER ' user pressed enter
                                                ' newuser gets the PIN "-"; the server check below
                                                ' uses macstring instead.
                                                newuser.pin = "-"
                                                globals.userauthenticator.authenticate(newuser.name, macstring)
                                                globals.userauthenticator.waittoauthenticate()
                                                ' Only a passed server check with the new
                                                ' credentials lets the reset go ahead. After a
                                                ' further confirmation, reset is set,
                                                ' restoresettings is cleared and maxage is forced to
                                                ' 0.
                                                If globals.userauthenticator.result = classUserAuthenticator.enumUserAuthenticateResult.testedandpassed Then
                                                    If globals.msgpopup.showdialog(globals.menus.title, globals.lang.dialogsnext(674, 1), globals.lang.keyrefsmuli(16), 2, False, False, False, False, False, True) = 1 Then
                                                        reset = True
                                                        restoresettings = False
                                                        globals.users.maxage = 0
                                                    Else
                                                        skipsavesettings = True
                                                    End If
                                                Else ' user failed to set shared password or timed out
                                                    ' A failed or timed-out check shows a message,
                                                    ' clears alist.action and saves nothing.
                                                    globals.msgpopup.showdialog(globals.menus.title, globals.lang.dialogs(673), globals.lang.keyrefsmuli(16), 9, False, False, False, False, False, True)
                                                    globals.alist.action = classalist.actionresult.none
                                                    skipsavesettings = True
                                                End If

                                        End Select
                                    End If
                                Else
                                    skipsavesettings = True
                                End If
                            Else
                                skipsavesettings = True
                            End If
                        Else
                            ' PIN length or selection changed without entering network
                            ' authorisation or changing the domain: the edits are accepted, and
                            ' users are reset without adding a new user.
                            restoresettings = False
                        End If

                        ' Users reset: every member is reinitialised, and when reset is set the
                        ' proven network user is added and its password cached. If users.loggedin
                        ' is above 2, loginuser(2, "") is called. Setting DialogResult to OK
                        ' closes a form shown modally.
                        If Not skipsavesettings And Not restoresettings Then
                            globals.users.initialisemembers()
                            If reset Then
                                globals.users.add(newuser)
                                globals.userauthenticator.updatecachedpassword(newuser.name, macstring)
                            End If
                            If globals.users.loggedin > 2 Then globals.users.loginuser(2, "")
                            restoresettings = False
                            globals.syslog.add(classsyslog.types.users, "Pin length changed.  Users reset.")
                            Me.DialogResult = Windows.Forms.DialogResult.OK
                        End If

                    End If
                Else ' pin length and selection unchanged
                    ' PIN length and selection are unchanged, so all other edits are kept without
                    ' any reset.
                    restoresettings = False
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                End If
            End If
            ' Revert: the protection settings are copied back from originaluser and action is
            ' cleared, so the form stays open unless a home press forces quit below.
            If restoresettings Then
                originaluser.copyprotectionsettings(globals.users) 'restore protection settings
                globals.menus.action = classmenu.menuaction.none
            End If

            ' Log entries are written only when leaving. Each protectionsettingsdifferent call
            ' compares one group of settings with originaluser, chosen by which flag argument is
            ' True.
            If (globals.menus.action = classmenu.menuaction.quit) Or globals.menus.quittomeasurementdisplay Then
                If globals.users.protectionsettingsdifferent(originaluser, True, False, False, False) Then globals.syslog.add(classsyslog.types.users, "User protection settings changed.")
                If globals.users.protectionsettingsdifferent(originaluser, False, True, False, False) Then globals.syslog.add(classsyslog.types.users, "User network authentication domain changed to '" & globals.users.netauthserverdomain & "'.")
                If globals.users.protectionsettingsdifferent(originaluser, False, False, False, True) Then globals.syslog.add(classsyslog.types.users, "User network authentication password changed.")
                If globals.users.protectionsettingsdifferent(originaluser, False, False, True, False) Then globals.syslog.add(classsyslog.types.users, "User network authentication server IP changed to '" & globals.users.netauthserverip.ToString & "'.")
            End If
        End If

        ' Any pending quit-to-measurement-display flag, such as the one the home button sets,
        ' overrides the outcome above, and the form is closed with OK.
        If globals.menus.quittomeasurementdisplay <> classmenu.enumquittomeasdisplay.no Then
            globals.menus.action = classmenu.menuaction.quit
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
        ' Staying open: restorefrom gets the snapshot taken on entry, and the rows are rebuilt
        ' because a new selection type changes the row count between 6 and 9. The scrollbar,
        ' buttons and header are then redrawn and the timer restarted.
        If globals.menus.action <> classmenu.menuaction.quit Then
            'if in here, action <> quit, therefore measurements not discarded
            'calibration object still contains current measurements
            globals.menus.action = classmenu.menuaction.none
            globals.menus.restorefrom(backupmenus)
            SetupMenuItems(False)
            arrangeMenuObjects()
            updateScrollbar(1)
            globals.menus.drawbuttons(picQuit, picHome, picMenuItems, globals.menus.toppos)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Builds the row captions for the current selection type: 6 rows for network authorisation and
    ''' 9 otherwise, so only the second layout needs the scrollbar (more than 7 rows). init clears
    ''' the list first; MenuActions rebuilds with init False.
    ''' </summary>
    Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        If init Then globals.menus.clear()

        globals.menus.item(0).setup(globals.lang.names(151), 3, "", 0) 'selection
        If globals.users.selectiontype = classusers.selectiontypes.networkauthorisation Then
            globals.menus.item(1).setup(globals.lang.names(166), 3, "", 0) 'keep logged in
            globals.menus.item(2).setup(globals.lang.names(154), 3, "", 0) 'remember last user
            globals.menus.item(3).setup(globals.lang.names(429), 1, "", 0) 'network auth server domain
            globals.menus.item(4).setup(globals.lang.names(430), 1, "", 0) 'auth server ip address
            globals.menus.item(5).setup(globals.lang.names(431), 1, "", 0) 'auth shared password
            ' menus.count, not the number of items set, decides how many rows arrangeMenuObjects
            ' shows and what the scrollbar maths divides by.
            globals.menus.count = 6
        Else
            globals.menus.item(1).setup(globals.lang.names(152), 3, "", 0) 'pin length
            globals.menus.item(2).setup(globals.lang.names(166), 3, "", 0) 'keep logged in
            globals.menus.item(3).setup(globals.lang.names(153), 3, "", 0) 'change each password
            globals.menus.item(4).setup(globals.lang.names(154), 3, "", 0) 'remember last user
            globals.menus.item(5).setup(globals.lang.names(155), 3, "", 0) 'PIN reset only
            globals.menus.item(6).setup(globals.lang.names(156), 3, "", 0) 'recycling
            globals.menus.item(7).setup(globals.lang.names(157), 3, "", 0) 'failed attempts
            globals.menus.item(8).setup(globals.lang.names(158), 3, "", 0) 'fast change
            globals.menus.count = 9
        End If


        ' Values are filled right after the captions, so both always come from the same selection
        ' type.
        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Fills the value text and flags of each row. i and j hold the rows of keep logged in and
    ''' remember last user: 2 and 4 in the PIN layout, and 1 and 2 in the network layout.
    ''' </summary>
    Sub UpdateMenuValues()
        Dim i As Integer
        Dim j As Integer
        i = 2
        j = 4
        ' Flags 1 on the Selection row lacks bit &H2, so the keyboard left/right handlers ignore
        ' it and it changes only through its list.
        globals.menus.item(0).flags = 1
        globals.menus.item(0).value = userselectionoptions(globals.users.selectiontype)
        If globals.users.selectiontype = classusers.selectiontypes.networkauthorisation Then
            ' Runs while i is still 2, before i and j are switched to the network rows.
            globals.menus.item(i).flags = 3 'not applicable
            i = 1
            j = 2
            ' Domain, server IP and shared password appear as text in rows 3 to 5 of the network
            ' layout.
            globals.menus.item(3).value = globals.users.netauthserverdomain.ToString
            globals.menus.item(4).value = globals.users.netauthserverip.ToString
            globals.menus.item(5).value = globals.users.netauthsharedpass
        Else
            globals.menus.item(1).value = globals.users.pinlength.ToString
            ' Example: maxage 0 shows lang.values(0), 1 shows "1" with lang.names(197), and 30
            ' shows "30" with lang.names(198).
            If globals.users.maxage = 0 Then
                globals.menus.item(3).value = globals.lang.values(0)
            ElseIf globals.users.maxage = 1 Then
                globals.menus.item(3).value = "1" & globals.lang.names(197)
            Else
                globals.menus.item(3).value = globals.users.maxage.ToString & globals.lang.names(198)
            End If
            ' pinresetonly is 0 or 1 and selects lang.values(2) or lang.values(3); fast change
            ' uses the same pair.
            globals.menus.item(5).value = globals.lang.values(2 + globals.users.pinresetonly)

            If globals.users.prohibitrecycling = 0 Then
                globals.menus.item(6).value = globals.lang.values(0)
            Else
                globals.menus.item(6).value = globals.users.prohibitrecycling.ToString
            End If

            globals.menus.item(8).value = globals.lang.values(2 + globals.users.fastchange)

            ' Rows 4, 5 and 7 hold the settings MenuActions zeroes for pin-only. Bit &H4 makes the
            ' Enter, arrow and digit handlers skip them.
            If globals.users.selectiontype = classusers.selectiontypes.pinonly Then
                globals.menus.item(4).flags = globals.menus.item(4).flags Or &H4
                globals.menus.item(5).flags = globals.menus.item(5).flags Or &H4
                globals.menus.item(7).flags = globals.menus.item(7).flags Or &H4
            End If

            If globals.users.userlockout = 0 Then
                globals.menus.item(7).value = globals.lang.values(0)
            Else
                globals.menus.item(7).value = globals.users.userlockout.ToString
            End If
        End If

        ' A non-zero value is shown with the lang.names(205) suffix; for example, 60 gives "60"
        ' plus that text. When it is zero, the selection is not network and member 2's PIN equals
        ' disablingpin, the row shows "30" with the suffix and is blocked with &H4. Otherwise it
        ' shows lang.values(0).
        If (globals.users.keeploggedin <> 0) Then
            globals.menus.item(i).value = globals.users.keeploggedin.ToString & globals.lang.names(205)
        ElseIf (globals.users.selectiontype <> classusers.selectiontypes.networkauthorisation) And _
            (globals.users.member(2).pin = globals.users.disablingpin) Then
            globals.menus.item(i).value = "30" & globals.lang.names(205)
            globals.menus.item(i).flags = globals.menus.item(i).flags Or &H4
        Else
            globals.menus.item(i).value = globals.lang.values(0)
        End If

        ' Remember last user follows the same pattern with the lang.names(206) suffix, and 0 shows
        ' lang.values(0).
        If globals.users.rememberlastuser <> 0 Then
            globals.menus.item(j).value = globals.users.rememberlastuser.ToString & globals.lang.names(206)
        Else
            globals.menus.item(j).value = globals.lang.values(0)
        End If

    End Sub

    ''' <summary>
    ''' The picture boxes are created in code; SetupForm positions them, sets their tags and adds
    ''' them to Controls.
    ''' </summary>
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
    Friend WithEvents picButUp As New PictureBox
    Friend WithEvents picButDown As New PictureBox
    Friend WithEvents picScrollbar As New PictureBox
    ''' <summary>
    ''' Drawing surface for the scrollbar, created in SetupForm at picScrollbar's size and redrawn
    ''' in place by updateScrollbar.
    ''' </summary>
    Private bmscrollbar As Bitmap
    Private scrolldrag As Boolean = False 'stores if mouse down on the scroll button
    Private scrolldragholdpos As Integer 'stores position of the mouse down on the scroll button so that the button remains where touched when dragged

    Private Sub frmMenuSetupUsersSettingsCustom_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops the header timer so no tick draws onto the form while it closes.
        timerUpdateHeader.Enabled = False
    End Sub

    Private Sub frmMenuSetupUsersSettingsCustom_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lastkeydownobject = Nothing

        ' The five selection labels must exist before SetupMenuItems runs, because
        ' UpdateMenuValues indexes them by selectiontype.
        globals.stringarrayload(userselectionoptions, globals.lang.values(77), globals.lang.values(78), globals.lang.values(184), globals.lang.values(185), globals.lang.values(186))
        ' Snapshot taken before any edit; all change detection and reverts in MenuActions compare
        ' against this copy.
        globals.users.copyprotectionsettings(originaluser)

        SetupMenuItems(True)
        SetupForm()

        ' picTesting stays hidden except while MenuActions probes the network server.
        picTesting.Visible = False


    End Sub
    ''' <summary>
    ''' Fixed layout 480 pixels wide: seven rows 76 high starting at y 94 and spaced every 84
    ''' pixels, quit and home at the bottom below a separator, and the up/down buttons and scrollbar
    ''' over the right end of the rows. Tags 0 to 6 mark the rows, and -1 to -5 mark quit, home, up,
    ''' down and the scrollbar; these are the numbers the handlers compare buttonid against.
    ''' </summary>
    Sub SetupForm()
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        picQuit.Tag = -1
        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2
        Me.picHeader.Location = New System.Drawing.Point(0, 0)
        Me.picHeader.Size = New System.Drawing.Size(480, 78)
        Me.picMenu0.Location = New System.Drawing.Point(16, 94)
        Me.picMenu0.Size = New System.Drawing.Size(448, 76)
        Me.picMenu0.Tag = 0
        Me.picMenu1.Location = New System.Drawing.Point(16, 178)
        Me.picMenu1.Size = New System.Drawing.Size(448, 76)
        Me.picMenu1.Tag = 1
        Me.picMenu2.Location = New System.Drawing.Point(16, 262)
        Me.picMenu2.Size = New System.Drawing.Size(448, 76)
        Me.picMenu2.Tag = 2
        Me.picMenu3.Location = New System.Drawing.Point(16, 346)
        Me.picMenu3.Size = New System.Drawing.Size(448, 76)
        Me.picMenu3.Tag = 3
        Me.picMenu4.Location = New System.Drawing.Point(16, 430)
        Me.picMenu4.Size = New System.Drawing.Size(448, 76)
        Me.picMenu4.Tag = 4
        Me.picMenu5.Location = New System.Drawing.Point(16, 514)
        Me.picMenu5.Size = New System.Drawing.Size(448, 76)
        Me.picMenu5.Tag = 5
        Me.picMenu6.Location = New System.Drawing.Point(16, 598)
        Me.picMenu6.Size = New System.Drawing.Size(448, 76)
        Me.picMenu6.Tag = 6
        Me.picButUp.Location = New System.Drawing.Point(389, 94)
        Me.picButUp.Size = New System.Drawing.Size(76, 76)
        Me.picButUp.Tag = -3
        Me.picScrollbar.Location = New System.Drawing.Point(388, 176)
        Me.picScrollbar.Size = New System.Drawing.Size(75, 414)
        Me.picScrollbar.Tag = -5
        ' bmscrollbar is sized from picScrollbar after its size is set, so the scroll maths
        ' (height minus 4) works on the 414-pixel height.
        bmscrollbar = New Bitmap(picScrollbar.Width, picScrollbar.Height)
        Me.picButDown.Location = New System.Drawing.Point(389, 598)
        Me.picButDown.Size = New System.Drawing.Size(76, 76)
        Me.picButDown.Tag = -4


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
        Controls.Add(Me.picButUp)
        Controls.Add(Me.picButDown)
        Controls.Add(Me.picScrollbar)

        BackColor = globals.mainbackcolour
        picSeparator.BackColor = globals.separatorcolor

        ' Cleared before filling, so the list holds exactly the seven rows in order.
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)


        arrangeMenuObjects()

        ' The first draw starts at item 0.
        globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        updateUp(1)
        updateDown(1)
        updateScrollbar(1)

        ' Called directly so the header appears at once instead of after the first 1000 ms tick.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    ''' <summary>
    ''' Maps a row number to its picture box. Any value outside 0 to 5, including 7 and above,
    ''' returns picMenu6.
    ''' </summary>
    Private Function returnpicMenu(ByVal index As Integer) As PictureBox
        Select Case index
            Case 0 : Return picMenu0
            Case 1 : Return picMenu1
            Case 2 : Return picMenu2
            Case 3 : Return picMenu3
            Case 4 : Return picMenu4
            Case 5 : Return picMenu5
            Case Else : Return picMenu6
        End Select
    End Function

    ''' <summary>
    ''' Shows as many rows as there are items, up to seven. With more than seven items, the up/down
    ''' buttons and scrollbar appear, and the rows narrow from 448 to 366 so they end at x 382, left
    ''' of the scroll controls at 388. Example: 6 network items show rows 0 to 5 at full width and
    ''' hide row 6; 9 items show all seven rows narrowed.
    ''' </summary>
    Sub arrangeMenuObjects()
        Dim scrollrequired As Boolean
        Dim i As Integer

        scrollrequired = globals.menus.count > 7

        Dim last As Integer
        last = globals.menus.count - 1
        If last > 6 Then last = 6

        picButUp.Visible = scrollrequired
        picButDown.Visible = scrollrequired
        picScrollbar.Visible = scrollrequired

        For i = 0 To last
            returnpicMenu(i).Visible = True
            If scrollrequired Then
                returnpicMenu(i).Width = 366
            Else
                returnpicMenu(i).Width = 448
            End If
        Next

        ' Hides unused rows; with seven or more items the loop starts past 6 and does not run.
        For i = globals.menus.count To 6
            returnpicMenu(i).Visible = False
        Next

    End Sub


    ''' <summary>
    ''' Last images given to the quit and home boxes, kept so each can be disposed when it is
    ''' replaced.
    ''' </summary>
    Private quitbuttonbitmap As Bitmap
    Private homebuttonbitmap As Bitmap

    ''' <summary>
    ''' Draws a new quit image in buttonstate, 2 while pressed and 1 on release in the mouse
    ''' handlers. The old bitmap is disposed only after the box holds the new one, so the box never
    ''' shows a disposed image. The parameter shadows the field of the same name.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bmtemp1 As New Bitmap(picQuit.Width, picQuit.Height)

        globals.drawiconbutton(bmtemp1, buttonstate, globals.lang.keyrefs(1), globals.MENUICONS_REDQUIT, True, globals.buttoncolouropt)
        picQuit.Image = bmtemp1
        If quitbuttonbitmap IsNot Nothing Then quitbuttonbitmap.Dispose()
        quitbuttonbitmap = bmtemp1
    End Sub
    ''' <summary>
    ''' Same pattern as updateQuitButton, for the home button.
    ''' </summary>
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bmtemp1 As New Bitmap(picHome.Width, picHome.Height)

        globals.drawiconbutton(bmtemp1, buttonstate, globals.lang.keyrefs(35), globals.MENUICONS_HOME, True, globals.buttoncolouropt)
        picHome.Image = bmtemp1
        If homebuttonbitmap IsNot Nothing Then homebuttonbitmap.Dispose()
        homebuttonbitmap = bmtemp1
    End Sub

    ''' <summary>
    ''' For quit and home, this only gives pressed feedback, and their actions wait for Click. A
    ''' touch on a row's value area acts at once instead.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown, picHome.MouseDown, picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown
        ' do action, but don't alter button until sure whether button release is carried out in button area

        Dim buttonid As Integer
        buttonid = globals.menus.buttonid(sender)

        ' Reset on every press, so only a press that ran MenuActions here blocks the Click that
        ' follows.
        noclickevent = False
        ' check button clicked:
        ' menu button?

        If (buttonid >= 0) And (buttonid <> 99) Then

            ' Touching the value part of a row runs the action immediately on press, and
            ' noclickevent stops Click from repeating it.
            If globals.menus.valuetouched(e.X, e.Y, sender, buttonid) Then
                MenuActions()
                noclickevent = True
            End If
            globals.menus.picMenuUpDown(sender, 2)
            ' home/exit/scroll button?
        ElseIf (buttonid = -1) Then
            updateQuitButton(2, picQuit)

        ElseIf (buttonid = -2) Then
            updateHomeButton(2, picHome)

        End If
    End Sub


    ''' <summary>
    ''' Restores the released look; no action runs here.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQuit.MouseUp, picHome.MouseUp, picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp
        Dim buttonid As Integer
        buttonid = globals.menus.buttonid(sender)

        ' check button clicked:
        ' menu button?
        If (buttonid >= 0) And (buttonid <> 99) Then
            globals.menus.picMenuUpDown(sender, 1)

            ' home/exit/scroll buton?
        ElseIf (buttonid = -1) Then
            updateQuitButton(1, picQuit)

        ElseIf (buttonid = -2) Then
            updateHomeButton(1, picHome)

        End If
    End Sub

    ''' <summary>
    ''' Performs the action of a completed press on a row, quit or home, unless MouseDown already
    ''' handled it.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQuit.Click, picHome.Click, picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click
        ' do events which need only to carry out the action once,
        ' put in leave event so that action is carried out if user slides away from button after pressing down

        Dim buttonid As Integer

        If Not noclickevent Then
            buttonid = globals.menus.buttonid(sender)
            ' menu button

            If buttonid = -1 Then
                globals.menus.action = classmenu.menuaction.quit
            ElseIf buttonid = -2 Then
                globals.menus.action = classmenu.menuaction.quit
                ' The homepress bit makes MenuActions end with quit and DialogResult OK even where
                ' a plain quit would keep the form open.
                globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf buttonid <> 99 Then
                ' curpos takes buttonid directly, and selected makes MenuActions act on that item.
                globals.menus.curpos = buttonid
                globals.menus.action = classmenu.menuaction.selected
            Else
                ' buttonid 99 resets the position to 0 with no action, and MenuActions is not
                ' called.
                globals.menus.curpos = 0
                globals.menus.action = classmenu.menuaction.none
            End If
            If buttonid <> 99 Then MenuActions()
        End If

    End Sub
    ''' <summary>
    ''' Redraws the menu title into headerbitmap and reassigns it to picHeader. SetupForm and
    ''' MenuActions also call it directly.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(headerbitmap, globals.menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Ignores auto-repeat until KeyUp clears lastkeydownobject.
        If lastkeydownobject Is sender Then Exit Sub
        lastkeydownobject = sender

        globals.showcursor = True

        Select Case e.KeyCode
            ' Escape only gives pressed feedback here: Shift+Escape for home and Escape for quit.
            ' The action runs at KeyUp through Click. The simulated MouseDown also resets
            ' noclickevent, so that Click is not blocked.
            Case Windows.Forms.Keys.Escape
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If

            ' Digits 1 to 9 pick an item if it exists, and the item acts at KeyUp. Example: with 9
            ' items, key 3 passes 3 <= 9 and sets curpos 2; with 6 items, key 7 fails and is
            ' ignored.
            Case Windows.Forms.Keys.D1 To Windows.Forms.Keys.D9
                If (e.KeyCode - Windows.Forms.Keys.D0) <= globals.menus.count Then
                    globals.menus.curpos = e.KeyCode - Windows.Forms.Keys.D1
                    globals.menus.action = classmenu.menuaction.selected
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Performs key actions on release, pairing with the feedback and selection done in KeyDown.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim keymouseargs As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        lastkeydownobject = Nothing

        Select Case e.KeyCode
            Case Windows.Forms.Keys.Escape
                If e.Shift Then
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If

            Case Windows.Forms.Keys.Enter
                ' Enter acts only when the current item lacks &H4, which UpdateMenuValues sets on
                ' blocked rows.
                If ((globals.menus.item(globals.menus.curpos).flags And &H4) = 0) Then
                    globals.menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Windows.Forms.Keys.Left
                ' Left/right need bit &H2 and no &H4. MenuActions redraws only when it keeps the
                ' form open, and the buttons are redrawn here again after it.
                If ((globals.menus.item(globals.menus.curpos).flags And &H2) <> 0) And Not ((globals.menus.item(globals.menus.curpos).flags And &H4) <> 0) Then
                    globals.menus.action = classmenu.menuaction.left
                    MenuActions()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, globals.menus.toppos)
                End If

            Case Windows.Forms.Keys.Right
                If ((globals.menus.item(globals.menus.curpos).flags And &H2) <> 0) And Not ((globals.menus.item(globals.menus.curpos).flags And &H4) <> 0) Then
                    globals.menus.action = classmenu.menuaction.right
                    MenuActions()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, globals.menus.toppos)
                End If

            Case Windows.Forms.Keys.Down
                ' Menu_Down and Menu_Up move the position; the buttons and scrollbar are then
                ' redrawn from menus.toppos.
                globals.menus.Menu_Down()
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, globals.menus.toppos)
                updateScrollbar(1)

            Case Windows.Forms.Keys.Up
                globals.menus.Menu_Up()
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, globals.menus.toppos)
                updateScrollbar(1)

            Case Windows.Forms.Keys.D0, Windows.Forms.Keys.D1, Windows.Forms.Keys.D2, Windows.Forms.Keys.D3, Windows.Forms.Keys.D4, Windows.Forms.Keys.D5, Windows.Forms.Keys.D6, Windows.Forms.Keys.D7, Windows.Forms.Keys.D8, Windows.Forms.Keys.D9
                ' Runs the action KeyDown prepared for the digit, which set selected and curpos.
                ' D0 has no KeyDown case, so it runs with whatever action is current.
                If ((e.KeyCode - Windows.Forms.Keys.D0) <= globals.menus.count) And Not ((globals.menus.item(globals.menus.curpos).flags And &H4) <> 0) Then
                    MenuActions()
                End If

        End Select


    End Sub


#Region "Scrollbar Functions"

    ''' <summary>
    ''' Hit test for the scrollbar handle. The handle's top and size are the fractions toppos/count
    ''' and 7/count of the height less 4. Example: height 414, count 9, toppos 2: the top, 2/9 of
    ''' 410, rounds to 91, and the size, 7/9 of 410, rounds to 319, so Y from 91 to 410 counts as
    ''' the handle.
    ''' </summary>
    Private Function touchedScrollHandle(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean

        Dim barysize As Integer
        Dim barypos As Integer

        Dim MaxLines As Single

        MaxLines = 7 / globals.menus.count

        barypos = globals.menus.toppos / globals.menus.count * (bmscrollbar.Height - 4)
        Dim barymax As Integer = barypos + 2
        barysize = MaxLines * (bmscrollbar.Height - 4)
        If (e.Y >= barypos) And (e.Y <= barypos + barysize) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns the offset of the touch inside the handle, kept in scrolldragholdpos so the handle
    ''' does not jump under the finger. Outside the handle it returns the Integer default 0; it is
    ''' only called after touchedScrollHandle returned True.
    ''' </summary>
    Private Function touchedScrollHoldPos(ByVal e As System.Windows.Forms.MouseEventArgs) As Integer

        Dim barysize As Integer
        Dim barypos As Integer

        Dim MaxLines As Single

        MaxLines = 7 / globals.menus.count

        barypos = globals.menus.toppos / globals.menus.count * (bmscrollbar.Height - 4)
        Dim barymax As Integer = barypos + 2
        barysize = MaxLines * (bmscrollbar.Height - 4)
        If (e.Y >= barypos) And (e.Y <= barypos + barysize) Then
            Return e.Y - barypos
        End If

    End Function

    ''' <summary>
    ''' Returns -1 for a touch above the handle and 0 otherwise. The caller tests the result as a
    ''' Boolean, where -1 is True.
    ''' </summary>
    Private Function touchedScrollHanderAbove(ByVal e As System.Windows.Forms.MouseEventArgs) As Integer

        Dim barysize As Integer
        Dim barypos As Integer

        Dim MaxLines As Single
        MaxLines = 7 / globals.menus.count

        barypos = globals.menus.toppos / globals.menus.count * (bmscrollbar.Height - 4)
        Dim barymax As Integer = barypos + 2
        barysize = MaxLines * (bmscrollbar.Height - 4)
        If (e.Y < barypos) Then
            Return -1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Same convention, for a touch below the handle's bottom edge.
    ''' </summary>
    Private Function touchedScrollHanderBelow(ByVal e As System.Windows.Forms.MouseEventArgs) As Integer

        Dim barysize As Integer
        Dim barypos As Integer

        Dim MaxLines As Single

        MaxLines = 7 / globals.menus.count

        barypos = globals.menus.toppos / globals.menus.count * (bmscrollbar.Height - 4)
        Dim barymax As Integer = barypos + 2
        barysize = MaxLines * (bmscrollbar.Height - 4)

        If (e.Y > barypos + barysize) Then Return -1

        Return 0
    End Function


    ''' <summary>
    ''' A touch on the handle starts dragging and draws the handle pressed; a touch above or below
    ''' it pages by 7 rows.
    ''' </summary>
    Private Sub picScrollbar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseDown

        If touchedScrollHandle(e) Then
            updateScrollbar(2)
            scrolldrag = True
            scrolldragholdpos = touchedScrollHoldPos(e)
        ElseIf touchedScrollHanderAbove(e) Then
            globals.menus.toppos -= 7
            ' Page up is clamped at the first row.
            If globals.menus.toppos < 0 Then globals.menus.toppos = 0
            updateScrollbar(1)
            globals.menus.drawbuttons(picQuit, picHome, picMenuItems, globals.menus.toppos)

        ElseIf touchedScrollHanderBelow(e) Then
            globals.menus.toppos += 7
            ' Page down is clamped so the last page is full. Example: 9 items, toppos 0: 0 + 7 =
            ' 7, and 7 + 7 > 9, so toppos becomes 2.
            If globals.menus.toppos + 7 > globals.menus.count Then globals.menus.toppos = globals.menus.count - 7
            updateScrollbar(1)
            globals.menus.drawbuttons(picQuit, picHome, picMenuItems, globals.menus.toppos)

        End If

    End Sub

    ''' <summary>
    ''' While dragging, the handle top is the pointer Y minus the grab offset, clamped between 2 and
    ''' the height minus the handle size minus 2, then scaled back to a row. Example: height 414, 9
    ''' items, size 319: the top is at most 93, and 93/410 of 9 rounds to row 2. Rows are redrawn
    ''' only when toppos changes.
    ''' </summary>
    Private Sub picScrollbar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseMove
        Dim barysize As Integer
        Dim newpos As Integer
        Dim templasttopos As Integer

        If scrolldrag Then
            newpos = e.Y - scrolldragholdpos
            If newpos < 2 Then newpos = 2
            Dim MaxLines As Single

            MaxLines = 7 / globals.menus.count
            barysize = MaxLines * (bmscrollbar.Height - 4)
            If newpos + barysize > picScrollbar.Height - 4 Then newpos = picScrollbar.Height - barysize - 2

            templasttopos = globals.menus.toppos

            globals.menus.toppos = newpos / (picScrollbar.Height - 4) * globals.menus.count

            If templasttopos <> globals.menus.toppos Then
                If scrolldrag Then
                    updateScrollbar(2)
                Else
                    updateScrollbar(1)
                End If
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, globals.menus.toppos)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Ends any drag and draws the handle released.
    ''' </summary>
    Private Sub picScrollbar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseUp
        updateScrollbar(1)
        scrolldrag = False
    End Sub


    ''' <summary>
    ''' Steps one row down while rows remain below the visible seven, keeping toppos at most count -
    ''' 7.
    ''' </summary>
    Private Sub picButDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButDown.MouseDown
        updateDown(2)
        If (globals.menus.count > 7) Then
            If (globals.menus.toppos < (globals.menus.count - 7)) Then ' safety
                globals.menus.toppos += 1
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, globals.menus.toppos)
                updateScrollbar(1)
            End If
        End If

    End Sub

    Private Sub picButDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButDown.MouseUp
        updateDown(1)
    End Sub

    ''' <summary>
    ''' Steps one row up, stopping at 0.
    ''' </summary>
    Private Sub picButUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButUp.MouseDown
        updateUp(2)
        If (globals.menus.count > 7) Then
            If (globals.menus.toppos > 0) Then ' safety
                globals.menus.toppos -= 1
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, globals.menus.toppos)
                updateScrollbar(1)
            End If
        End If
    End Sub

    Private Sub picButUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButUp.MouseUp
        updateUp(1)
    End Sub
#End Region


    ''' <summary>
    ''' Draws a new up-button image in buttonstate, 2 while pressed and 1 otherwise. updateDown does
    ''' the same for the down button.
    ''' </summary>
    Private Sub updateUp(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picButUp.Width, picButUp.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_UP, True, buttoncolouropt)
        picButUp.Image = bm
    End Sub

    Private Sub updateDown(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picButDown.Width, picButDown.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_DOWN, True, buttoncolouropt)
        picButDown.Image = bm
    End Sub

    ''' <summary>
    ''' Seven rows show at a time.
    ''' </summary>
    Private Sub updateScrollbar(ByVal buttonstate As Integer)
        ' Draws the handle from toppos and count into the shared bmscrollbar; buttonstate 2 is
        ' passed while dragging.
        drawscrollbar(bmscrollbar, buttonstate, menus.toppos, menus.count, 7)
        picScrollbar.Image = bmscrollbar
    End Sub
End Class
