Imports ADP600.classmethods
Imports ADP600.classmenu
Imports ADP600.classusers
Imports ADP600.classalist
Imports ADP600.classalphain
Imports System.Data.SqlServerCe
Public Class frmMenuSetup

    Private presetmenuindex As Integer
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' The action has already run on MouseDown, so the Click that follows must not run it a second
    ''' time.
    ''' </summary>
    Private noclickevent As Boolean 'set to true by pic_mouseDown and checked by mouseup event which then does not trigger the click event or an infinite loop would be created because Action button tab presses do not reset the noclickevent flag (tabs->mousedown-menuactions->click)
    WithEvents timerUpdateHeader As New Timer
    WithEvents timerIdleExit As New Timer
    Dim picMenuItems As New List(Of PictureBox)
    Private backupmenus As New classmenu
    Private headerbitmap As New Bitmap(480, 78)

    Private Sub MenuActions()
        ' Both timers stay off while a modal sub-dialog is open, so neither the header redraw nor
        ' the idle exit can fire behind it.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        '--store menu state so that we can go back to it (see NEW section below)
        menus.backupto(backupmenus)

        '--handle the Action
        If menus.action = menuaction.selected Then

            ' Items are matched by their translated text, so each Case must use the same
            ' lang.names index that SetupMenuItems gives that item.
            Select Case menus.item(menus.curpos).name

                Case lang.names(12) 'Wizard
                    frmMenuSetupWizard.ShowDialog()

                Case lang.names(301) 'Recording
                    frmMenuSetupRecording.ShowDialog()

                Case lang.names(14) 'Methods
                    listMethods()

                Case lang.names(167) 'Users
                    listUsers()

                Case lang.names(17) 'Reading Display
                    frmMenuSetupReading.ShowDialog()

                Case lang.names(18)
                    frmMenuSetupSystem.ShowDialog()

            End Select
            menus.action = 0

        ElseIf menus.action = menuaction.left Or menus.action = menuaction.right Then

            Select Case menus.item(menus.curpos).name

                Case lang.names(50)

            End Select
            menus.action = 0

        End If

        '--handle quit action
        If menus.action = menuaction.quit Or menus.quittomeasurementdisplay Then
            menus.action = menuaction.quit
            Me.DialogResult = DialogResult.OK
        End If

        '--Reload current menu or reset if Action = menuaction.NEW (during selected or quit)
        If Not menus.action = menuaction.quit Then
            menus.action = 0
            menus.restorefrom(backupmenus)
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

#Region "Setup"
    Public Function listMethods() As Boolean

        '--store current menu state so that we can go back to it (see NEW section below)
        Dim currentmethodindex As Integer = 0
        Dim gotopage As Integer = 0
        Dim usemethods As Byte = methods.usemethods
        Dim hidenom As Byte = methods.hidenom
        Dim tempitem As New classmethods.classmethod

        '--store temp item to use if we need to stop a method
        Dim returnvar As Boolean = False
        Dim feedback As String = ""
        Dim addMethod As Boolean = False

        Do
            '--reinitialise returnvar and newmethod
            alist.curpos = currentmethodindex
            alist.topitem = gotopage
            alist.title = lang.names(140)   'title is 'methods'
            alist.showprevcurpos = False
            alist.items.Clear()

            '--setup option buttons
            alist.optAtext = lang.values(35) 'add new method option
            alist.optAicon = 21
            ' Adding methods is disabled once there are 200.
            alist.optAenabled = methods.items.Count < 200
            alist.optAkey = "N"

            alist.optBtext = lang.names(135)    'options
            alist.optBicon = 7
            alist.optBenabled = True
            alist.optBkey = "S"

            ' The options button needs the setup right.
            If (users.loggedinuser.rights And enumrights.setup) = 0 Then alist.optBenabled = False

            '--setup methods in list
            addMethod = False
            For Each tempmethod In methods.items
                alist.items.Add(New classalist.classitem(tempmethod.name, buttoncolouropt, 0))
                Dim idbmp = DirectCast(alist.items(alist.items.Count - 1), classalist.classitem)
                idbmp.idbitmap = tempmethod.idbitmap
            Next

            ' The list is shown only while methods are in use and the user has the edit right. A
            ' user with only the setup right goes straight to the options; any other user leaves.
            If methods.usemethods <> 0 And (users.loggedinuser.rights And enumrights.editmethod) <> 0 Then
                'allow user to edit methods if permission is given
                frm_UIListOptDialog.ShowDialog()
                'record the current method index
                currentmethodindex = alist.curpos 'so we can see when the user is returned back to the method list we choose the selected and last method from.
            ElseIf users.loggedinuser.rights And enumrights.setup Then
                'else exit unless can actually change the options, in which case we let that happen
                alist.action = actionresult.optB
            Else
                alist.action = actionresult.quit
            End If
            ' The scroll position is kept so the list reopens on the same page.
            gotopage = alist.topitem

            '--display setup menus if OptB and permitted
            If alist.action = actionresult.optB Then
                frmMenuSetupMethodSettings.ShowDialog()
                methods.savesettingstodatabase()
                ' Leave when the list would not be shown on the next pass. Otherwise, for a user
                ' with only the setup right, the settings dialog would open again at once.
                If (methods.usemethods = 0) Or menus.quittomeasurementdisplay _
                        Or ((users.loggedinuser.rights And enumrights.editmethod) = 0) Then
                    alist.action = actionresult.quit
                Else
                    alist.action = 0
                End If

                If methods.usemethods <> usemethods Then
                    If methods.usemethods Then
                        feedback = "Methods enabled."
                    Else
                        feedback = "Methods disabled."
                    End If
                    syslog.add(classsyslog.types.methodaddedchangeordeleted, feedback)
                End If

                If methods.hidenom <> hidenom Then
                    syslog.add(classsyslog.types.methodaddedchangeordeleted, "Hide Preset changed to " & lang.valuesinenglish(2 + methods.hidenom, False))
                End If

                ' The baselines move to the new values, so a later change in this same visit is
                ' logged against these and not against the values on entry.
                hidenom = methods.hidenom
                usemethods = methods.usemethods
            ElseIf alist.action = actionresult.selected Or alist.action = actionresult.optA Then

                'if Method list Action, we open the Method buttons array and select the methods edit menu, making the button saves and close return back to the method button menus.

                'but if OptionsA (new method) then we check whether we have enough active channels to create a new method, then if we do we create a new method and display it in the edit methods menu

                'else if selected Method then open selected method in edit menu.

                Dim allowedit As Boolean = True
                'If OptionA selected which is add new method then can we?.

                If alist.action = actionresult.optA Then  'Add method
                    'display method edit setup menu
                    Dim optAtempmethod = New classmethods.classmethod

                    'initialise the new item with the previously selected item because the item that was add new is in this case a wasted classmethod
                    methods.copycontents(methods.items(0), optAtempmethod)
                    allowedit = requestProfileName(optAtempmethod, 0, 0) '1 for edit 0 for new method

                    If allowedit Then
                        ' Read before the add, the count is the index the new method will have
                        ' once it is appended.
                        currentmethodindex = methods.items.Count
                        addMethod = True
                        methods.add(optAtempmethod)
                        methods.copycontents(optAtempmethod, methodtoedit)
                        ' A method that is still being added cannot be deleted from the editor.
                        frmMenuSetupMethodItem.allowdelete = False
                    Else
                        ' Allow quit menu button to pass back thru to here to exit. Sendmessage from main
                        If menus.quittomeasurementdisplay Then alist.action = actionresult.quit
                    End If
                Else
                    methods.copycontents(methods.items(currentmethodindex), methodtoedit)
                    ' The first two methods (indices 0 and 1) can never be deleted.
                    frmMenuSetupMethodItem.allowdelete = currentmethodindex > 1
                End If

                If allowedit Then
                    'copy the precandidate to check if something has changed later once its subject to all the changes through this code
                    methodtoedit.copycontents(tempitem)
                    frmMenuSetupMethodItem.deletemethod = False
                    frmMenuSetupMethodItem.titletype = 1
                    frmMenuSetupMethodItem.deletemethod = False
                    frmMenuSetupMethodItem.ShowDialog() 'once complete save and return back here to list all the methods again in case theres any changes.

                    If alist.action = actionresult.quit Then alist.action = actionresult.none 'for future unwanted quits
                    If alist.action = actionresult.quitheld Or menus.quittomeasurementdisplay Then alist.action = actionresult.quit

                    If frmMenuSetupMethodItem.deletemethod Then
                        syslog.add(classsyslog.types.methodaddedchangeordeleted, "Method " & methodtoedit.name & " deleted. (" & methodtoedit.summary & ")")
                        methods.remove(methodtoedit.name)
                        ' The old index may no longer exist after the removal, so the list
                        ' position goes back to the top.
                        currentmethodindex = 0
                        gotopage = 0
                    Else
                        'if an edit menu then replace the opened method with the edited one.
                        methods.edit(methodtoedit, currentmethodindex)
                        If addMethod Then
                            syslog.add(classsyslog.types.methodaddedchangeordeleted, "Method " & methodtoedit.name & " added. (" & methodtoedit.summary & ")")
                        Else
                            If methodtoedit.different(tempitem, False, True) Then
                                If methodtoedit.different(tempitem, False, False) Then
                                    syslog.add(classsyslog.types.methodaddedchangeordeleted, "Method " & methodtoedit.name & " altered. (" & methodtoedit.summary & ")")
                                End If
                                If methodtoedit.active <> tempitem.active Then
                                    If methodtoedit.active = 1 Then
                                        syslog.add(classsyslog.types.methodaddedchangeordeleted, "Method " & methodtoedit.name & " activated.")
                                    Else
                                        syslog.add(classsyslog.types.methodaddedchangeordeleted, "Method " & methodtoedit.name & " deactivated.")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' After any add, edit or delete the loop ends and control returns to the setup
                    ' menu.
                    alist.action = actionresult.quit
                End If
            End If

        Loop Until alist.action = actionresult.quit

        '--quit
        If methods.validateselectedmethod = False Then methods.initselectedmethod()
        ' This always returns False; MenuActions ignores the result.
        Return Nothing
    End Function

    ''' <summary>
    ''' Asks for a method name. Nonzero mode renames: the field starts with the current name, and a
    ''' match at index ignoreitem is allowed. Mode 0 creates a new method: the field starts empty
    ''' and any existing name is rejected. Returns False if the user quits or the name is taken; a
    ''' taken name also shows a popup. Pressing Enter on an empty field prompts again.
    ''' </summary>
    Public Function requestProfileName(ByRef tempitem As classmethods.classmethod, ByVal mode As Byte, ByVal ignoreitem As Byte) As Byte
        Dim returnvar As Boolean = True

        If mode Then
            alphain.title = lang.names(85)
        Else
            alphain.title = lang.names(86)
        End If
        numin.title = alphain.title
        Do
            alphain.caption = lang.names(76) 'Enter Name
            alphain.maxtextlen = 15
            alphain.allowcase = False
            alphain.lcase = True
            If mode Then
                alphain.text = tempitem.name
            Else
                alphain.text = ""
            End If
            alphain.showdialog()
        Loop While (alphain.action = alphainaction.enter) And (alphain.text = "")
        If alphain.action = alphainaction.quit Then
            returnvar = False
        End If

        If returnvar Then
            'check if Profile name already exists
            For i As Byte = 0 To (methods.items.Count - 1)
                If alphain.text = methods.items(i).name Then
                    If mode = 0 Then
                        returnvar = False 'already exists - not allowed to rename
                    ElseIf (Not i = ignoreitem) And (Not mode = 0) Then
                        returnvar = False 'already exists - not allowed to rename
                    End If
                End If
                If (alphain.text = methods.items(i).name) And (Not (i = ignoreitem)) Then returnvar = False
            Next i
            If returnvar Then
                'Allow edit because name doesnt exist
                tempitem.name = alphain.text
            Else
                'candidateerror
                msgpopup.showdialog(lang.dialogs(9), lang.dialogs(4), lang.keyrefs(1) & ",,,", 2, False, False, False, False, False, True)
            End If
        End If 'Candidate error
        Return returnvar
    End Function

    'For setting up existing users
    Public Sub listUsers()

        '--store current menu state so that we can go back to it (see NEW section below)
        Dim currentuserindex As Integer = 0
        Dim gotopage As Integer = 0
        Dim continueselection As Boolean = True
        Dim returnedvariable As Integer
        Dim newuser As Boolean = True
        Dim outname As String
        Dim g As Graphics = Me.CreateGraphics()
        Dim userindexmap As New List(Of Integer) 'used to map different user ordering from list due to removal of administrator

        Do
            ' Here returnedvariable is a pixel width budget for names. When PINs are shown, the
            ' width of a placeholder suffix is taken off. With pinlength 4 the suffix is " -
            ' 0000", so names get 400 minus the width of that string.
            outname = New String("0"c, CInt(users.pinlength))
            returnedvariable = 400
            '--calculate maximum string length for name
            If globals.users.protectionlevel < 3 Then
                outname = " - " & outname
                returnedvariable = returnedvariable - stringwidth(outname, ftmenuvalue, g)
            Else
                returnedvariable = returnedvariable - stringwidth(".", ftmenuvalue, g) 'leave room for trimdots
            End If

            '--Setup list dialog
            alist.clear(lang.names(167), True)
            userindexmap.Clear()
            ' Members 0 and 1 are never listed. userindexmap records the member index for each
            ' row, because rows also skip the calibrator.
            For i = 2 To (globals.users.member.Count - 1)
                Dim skip As Boolean = False
                outname = (globals.users.member(i).name)
                If globals.users.protectionlevel = protectionlevels.basic Then
                    If outname = "calibrator" Then
                        'skip calibrator in basic security
                        skip = True
                    End If
                End If

                If Not skip Then
                    If globals.users.protectionlevel >= 3 Or globals.users.selectiontype = selectiontypes.networkauthorisation Then
                        ' At protection level 3 or above, or with network authorisation, PINs are
                        ' not shown. A trailing "." marks a name that was cut short to fit.
                        If trimstring(outname, globals.users.member(i).name, returnedvariable, enumtrimside.left, globals.ftmenuvalue, g) Then outname = outname & "." 'names trimmed but no PIN or name/PIN seperation
                    Else
                        If globals.users.member(i).pin = "" Then
                            outname = outname & " - * " & lang.names(401) & " *"
                        Else
                            If trimstring(outname, globals.users.member(i).name, returnedvariable, enumtrimside.left, globals.ftmenuvalue, g) Then
                                outname = outname & ". - " & globals.users.member(i).pin
                            Else
                                outname = outname & " - " & globals.users.member(i).pin
                            End If
                        End If
                    End If
                    alist.items.Add(New classalist.classitem(outname, buttoncolouropt, 0))
                    userindexmap.Add(i)
                End If
            Next

            alist.optAtext = lang.values(35)
            alist.optAkey = "N"
            alist.optAicon = 21
            ' Subtracting 2 leaves out the two hidden members, so at most 200 users can be listed.
            ' Adding users is not offered at basic protection.
            alist.optAenabled = (globals.users.member.Count - 2) < 200 And (globals.users.protectionlevel <> protectionlevels.basic) 'dont allow new user option or settings dialog if basic security instrument.
            alist.optBenabled = True
            alist.optBtext = lang.names(323)
            alist.optBicon = 7
            alist.optBkey = "S"

            alist.curpos = currentuserindex
            alist.topitem = gotopage

            alist.showoptdialog("", "", False, False) 'Display
            If alist.action = actionresult.selected Or alist.action = actionresult.optA Then
                '--get temp vars from previous dialog
                currentuserindex = alist.curpos
                gotopage = alist.topitem
                continueselection = True

                If alist.action = actionresult.optA Then   'Add User
                    'Select new user 'Doesnt need Pin to be unique
                    Dim user As New classusers.classmember
                    continueselection = users.createnewuser(user, True, True, "")
                    If continueselection Then
                        users.add(user)
                        syslog.add(classsyslog.types.userjoinsorleaves, "User " & user.name & " created.")
                        ' The new user is taken to be the last member. From this point
                        ' returnedvariable holds a member index, not a width.
                        returnedvariable = globals.users.member.Count - 1
                        If continueselection And menus.quittomeasurementdisplay = 0 Then
                            frmMenuSetupUsersUser.userindex = returnedvariable
                            frmMenuSetupUsersUser.ShowDialog()
                        End If
                        ' The user is saved even when a home press skipped the editor, so a
                        ' created user is always kept.
                        users.member(returnedvariable).save(False)
                    End If
                Else
                    'Select a user to edit
                    returnedvariable = userindexmap(alist.curpos)
                    frmMenuSetupUsersUser.userindex = returnedvariable
                    frmMenuSetupUsersUser.ShowDialog()
                End If

                '--delete user if selected
                If continueselection Then
                    If frmMenuSetupUsersUser.deleteuser Then
                        ' Deleting the user who is logged in logs them out and sets the home flag,
                        ' so the Users and Setup menus close.
                        If returnedvariable = users.loggedin Then
                            users.logoutuser() 'changed from quittomeasurementdisplay to logged out user
                            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress 'Allow deleted logged out user to leave Users and Setup menus
                        End If
                        users.remove(users.member(returnedvariable).name)
                    End If
                End If

                alist.action = actionresult.none
            ElseIf alist.action = actionresult.optB Then
                'Settings
                frmMenuSetupUsersSettings.ShowDialog()
                alist.action = actionresult.none
            End If

            If menus.quittomeasurementdisplay Then alist.action = actionresult.quit
            If globals.users.member(2).pin = users.disablingpin And users.keeploggedin Then
                users.keeploggedin = 0
                users.savesettingtodatabase()
            End If
        Loop Until alist.action = actionresult.quit Or (config.service.setupwizard = 0 And users.loggedin = 0)
        g.Dispose()

    End Sub

    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        menus.presetmenu(presetmenuindex, init)
        Dim methodsitemenabled As Byte = 4 'disabled
        ' Methods are enabled by rights bit 64, or by the edit right while methods are in use. 4
        ' is the disabled state.
        If (users.loggedinuser.rights And 64) Or ((users.loggedinuser.rights And enumrights.editmethod) <> 0 And methods.usemethods <> 0) Then
            methodsitemenabled = 0
        End If

        Dim setupitemenabled As Byte = 4
        If users.loggedinuser.rights And enumrights.setup Then
            setupitemenabled = 0
        End If

        '--setup the menu items
        menus.item(0).setup(lang.names(12), setupitemenabled, "", 0) 'SETUP Wizard
        menus.item(1).setup(lang.names(14), methodsitemenabled, "", 0) 'Methods
        menus.item(2).setup(lang.names(167), setupitemenabled, "", 0) 'Setup Users
        menus.item(3).setup(lang.names(17), setupitemenabled, "", 0) 'Reading Display
        menus.item(4).setup(lang.names(301), setupitemenabled, "", 0) 'Recording
        menus.item(5).setup(lang.names(18), setupitemenabled, "", 0) 'System
        ' With six items, SetupForm hides picMenu6.
        menus.count = 6
        globalheadericon = 7

        '--update the value texts
        UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()
    End Sub
#End Region

#Region "Form setup"

    Private Sub frmMenuSetup_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops both timers so neither the header redraw nor the idle exit fires after the form
        ' has closed.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuSetup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If instrument.cfrenabled Then
            ' presetmenuindex must be set before SetupMenuItems, which passes it to
            ' menus.presetmenu.
            presetmenuindex = 30
        Else
            presetmenuindex = 3
        End If

        lastkeydownobject = Nothing
        SetupMenuItems(True)
        ' Runs after SetupMenuItems because row visibility depends on menus.count.
        SetupForm()
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    Public Sub SetupForm()

        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Drawing.Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Drawing.Size(216, 76)
        ' Tags -1 and -2 mark quit and home; the button handlers compare menus.buttonid against
        ' these values and 99.
        picQuit.Tag = -1

        picHome.Location = New Point(248, 708)
        picHome.Size = New Drawing.Size(216, 76)
        picHome.Tag = -2

        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Drawing.Size(480, 78)

        ' Rows start at y = 94 and step by 84 pixels. With a height of 76 this leaves an 8 pixel
        ' gap; the last row ends at 674, above the separator at 696.
        picMenu0.Location = New Point(16, 94)
        picMenu0.Size = New Drawing.Size(448, 76)
        picMenu0.Tag = 0

        picMenu1.Location = New Point(16, 178)
        picMenu1.Size = New Drawing.Size(448, 76)
        picMenu1.Tag = 1

        picMenu2.Location = New Point(16, 262)
        picMenu2.Size = New Drawing.Size(448, 76)
        picMenu2.Tag = 2

        picMenu3.Location = New Point(16, 346)
        picMenu3.Size = New Drawing.Size(448, 76)
        picMenu3.Tag = 3

        picMenu4.Location = New Point(16, 430)
        picMenu4.Size = New Drawing.Size(448, 76)
        picMenu4.Tag = 4

        picMenu5.Location = New Point(16, 514)
        picMenu5.Size = New Drawing.Size(448, 76)
        picMenu5.Tag = 5

        picMenu6.Location = New Point(16, 598)
        picMenu6.Size = New Drawing.Size(448, 76)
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

        Me.BackColor = globals.mainbackcolour
        picSeparator.BackColor = globals.separatorcolor

        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        For i = 0 To picMenuItems.Count - 1
            picMenuItems(i).Visible = i < menus.count
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        ' Called directly so the header is painted at once, without waiting the first 1000 ms
        ' tick.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

#End Region

#Region "button handling"
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim img1 As Drawing.Bitmap
        img1 = New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(img1, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt) 'Quit
        menus.showimage(picQuit, img1)
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim img1 As Drawing.Bitmap
        img1 = New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(img1, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt) 'Home
        menus.showimage(picHome, img1)
    End Sub

    Private Sub picMenuItems_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        Dim returnvar As Integer = menus.buttonid(sender)
        menus.kickIdleExit(timerIdleExit)
        noclickevent = False
        If (returnvar >= 0) And Not (returnvar = 99) Then
            If menus.valuetouched(e.X, e.Y, sender, returnvar) Then
                ' A touch on an item's value area acts at once on press. Setting noclickevent
                ' afterwards stops the following Click from repeating the action.
                MenuActions()
                noclickevent = True
            End If
            menus.picMenuUpDown(sender, 2)
        ElseIf returnvar = -1 Then
            ' State 2 draws the pressed button and state 1 the released one, so a press and its
            ' release match.
            updateQuitButton(2, picQuit)
        ElseIf returnvar = -2 Then
            updateHomeButton(2, picHome)
        End If
    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim returnvar As Integer = menus.buttonid(sender)
        timerIdleExit.Enabled = False
        If (returnvar >= 0) And Not (returnvar = 99) Then
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(timerIdleExit)
        ElseIf returnvar = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf returnvar = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

    Private Sub picMenuItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        If Not noclickevent Then
            Dim returnvar As Integer = menus.buttonid(sender)
            If returnvar = -1 Then
                'quit button
                menus.action = menuaction.quit
            ElseIf returnvar = -2 Then
                'home button
                menus.action = menuaction.quit
                ' OR keeps any quit reason that is already set.
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf Not returnvar = 99 Then
                menus.curpos = returnvar
                menus.action = menuaction.selected
            Else
                menus.curpos = 0
                menus.action = menuaction.none
            End If
            If Not returnvar = 99 Then MenuActions()
        End If
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Auto-repeat KeyDown events are ignored until KeyUp clears lastkeydownobject.
        If lastkeydownobject Is sender Then Exit Sub
        lastkeydownobject = sender
        timerIdleExit.Enabled = False
        showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                ' Escape goes through the same press and release handlers as touch: it sends
                ' MouseDown here and Click on KeyUp. With Shift it acts as home.
                If e.Shift Then 'home button permissions are honored too
                    picMenuItems_MouseDown(picHome, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case Keys.D1 To Keys.D9
                ' Keys.D1 is 49, so pressing "3" (51) gives 51 - 48 = 3. The key is used only if
                ' it is at most menus.count, and then curpos = 51 - 49 = 2.
                If (e.KeyCode - 48) <= menus.count Then
                    menus.curpos = e.KeyCode - 49
                    menus.action = menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select
        If Not menus.action = menuaction.quit Then menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim dummy As New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        lastkeydownobject = Nothing
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then 'home button permissions are honored too
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If

            Case Keys.Enter
                ' Enter acts only when bit 4 of the item's flags is clear.
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                'if value selected then set action 
                If (menus.item(menus.curpos).flags And 2) <> 0 And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then '2 - value can be increased, 4 - Enter to open, 8 - hexadecimal
                    menus.action = menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) <> 0 And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then '2 - value can be decreased, 4 - Enter to open, 8 - hexadecimal
                    menus.action = menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            ' For digits 1 to 9, KeyDown has already set curpos and action; releasing the key
            ' carries it out.
            Case Keys.D0 To Keys.D9
                'allow all of these keys for a variety of uses
                If (e.KeyCode - 48) <= menus.count And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then
                    MenuActions()
                End If
        End Select

    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        ' Cleared so the simulated home click below is not suppressed by an earlier value press.
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub
#End Region
End Class
