' Builds a touch-and-keyboard menu screen for editing the saved-results filter: start date, end
' date, user, batch, method, approval state and export state. SetupMenuItems fills the shared
' globals.menus with seven named items, and UpdateMenuValues copies the current filter settings
' from globals.config.savedresultsopts.filter into their displayed values. Mouse, keyboard, RFID
' and idle-timer events set globals.menus.action and curpos, then call MenuActions. MenuActions
' dispatches on the selected item's name, runs the matching list, date or text dialog and writes
' the result back into the filter. Afterwards it either closes the form with OK or restores the
' menu, rebuilds it and redraws it.
Imports ADP600.classmenu
Imports ADP600.colourandconnect
Imports System.ComponentModel

Public Class frmMenuDataSavedOptionsFilter
    ''' <summary>
    ''' Holds the sender of the last KeyDown that acted. Held keys repeat KeyDown, so only the first
    ''' one is handled until KeyUp clears this field.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing

    ''' <summary>
    ''' Polls the RFID reader every 250 ms once the form has loaded, so a scanned tag can switch the
    ''' user filter.
    ''' </summary>
    Private WithEvents timerRFID As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Working copy of whichever approval filter (submitter, reviewer or approver) matches the
    ''' logged-in user's approval level. UpdateMenuValues loads it and the approved item writes it
    ''' back.
    ''' </summary>
    Private signed As classconfig.classlogoptions.classfilteroptions.binaryoption = classconfig.classlogoptions.classfilteroptions.binaryoption.ALL
    ''' <summary>
    ''' Display strings for the three-way options. The code indexes this array directly with the
    ''' binaryoption enum, so the enum values must stay within 0 to 2. The form's Load handler
    ''' replaces the texts with language strings.
    ''' </summary>
    Dim strbinaryoption() As String = {"show all", "no", "yes"}
    ''' <summary>
    ''' Item names for the method and batch rows. Load replaces them with language-derived text
    ''' before the items are built, and MenuActions matches on the same strings.
    ''' </summary>
    Dim strmethod As String = "Method"
    Dim strbatch As String = "Batch"
    ''' <summary>
    ''' Set when MouseDown has already run MenuActions through a touch on the value area, so the
    ''' Click that follows the same press does nothing.
    ''' </summary>
    Dim noclickevent As Boolean


    ''' <summary>
    ''' Central handler run after every selection, arrow, digit or quit event. It acts on
    ''' globals.menus.action and then either closes the form or rebuilds and redraws the menu.
    ''' </summary>
    Private Sub MenuActions()
        'give timer updateheader an interval to update the title *used when return to empty menu after something is done e.g. display)
        'timer disabled here to prevent unwanted kicking of idle exit
        'global menus contains all information on the menu, the action taking place, the type of action, current position and flags
        'use a case statement to do different actions depending on name (text) of menu item that is selected and pressed
        Dim item() As String = {"", lang.keyrefs(9)} 'empty initialise to avoid error
        Dim i As Integer = 0
        Dim datevalidchanged As Boolean = False
        Dim showeditdate As Boolean = False

        ' Both timers are stopped while dialogs run, so the header is not redrawn and idle exit
        ' cannot fire in the middle of an edit. The end of this method restarts them.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing
        ' globals.menus is shared with other screens and dialogs. It is copied here and restored
        ' before redrawing, so this form's items, position and title come back intact whatever the
        ' dialogs change.
        globals.menus.backupto(backupmenus)
        If (globals.menus.action = classmenu.menuaction.selected) Then
            Select Case (globals.menus.item(globals.menus.curpos).name)

                ' User filter: list entry 0 means all users, and the rest are users from member
                ' index 2 upward. i is preset to the entry of the currently filtered user so the
                ' list opens on it.
                Case globals.lang.names(160) 'user
                    Dim userlist As New List(Of String)
                    userlist.Add(globals.lang.values(179)) 'set 'all' option
                    i = 0
                    ' Members 0 and 1 are not offered, so list entry k corresponds to a user found
                    ' by name, not to member k.
                    For j As Integer = 2 To globals.users.member.Count - 1
                        userlist.Add(globals.users.member(j).name)
                        If globals.users.member(j).actualname = globals.config.savedresultsopts.filter.user Then
                            i = userlist.Count - 1
                        End If
                    Next
                    ' The list leaves the chosen index in i, which the code reads only when the
                    ' outcome was a selection. Any other outcome leaves the filter unchanged.
                    globals.alist.autolistfromarray(i, globals.lang.names(160), userlist.ToArray, False, True, True)
                    If globals.alist.action = classalist.actionresult.selected Then
                        If i = 0 Then
                            globals.config.savedresultsopts.filter.user = ""
                        Else
                            ' The list shows display names, but the filter stores actualname.
                            ' findname maps the chosen name back to its member so that actualname
                            ' can be stored.
                            globals.config.savedresultsopts.filter.user = globals.users.member(globals.users.findname(userlist(i), True)).actualname
                        End If
                    End If
                ' Start date: when no start date is set, the date is preset to now and the date
                ' dialog opens straight away. datevalidchanged records this, so cancelling the
                ' dialog clears the date again instead of leaving it at now.
                Case globals.lang.names(374) 'start date
                    If globals.config.savedresultsopts.filter.startdate_isset = False Then showeditdate = True : datevalidchanged = True : globals.config.savedresultsopts.filter.startdate = Now
                    If showeditdate = False Then
                        ' Entry 0 shows the current start date, and picking it opens the date
                        ' editor. Picking entry 1 clears the date instead.
                        item(0) = globals.lang.keyrefs(27) & " " & globals.config.savedresultsopts.filter.startdate.ToString(globals.config.datetime.dateformatstring(0)) 'add day name to list
                        globals.alist.autolistfromarray(i, globals.lang.names(374), item, False, False, False)
                        If globals.alist.action = classalist.actionresult.selected Then
                            If i = 0 Then showeditdate = True Else globals.config.savedresultsopts.filter.startdate = globals.config.savedresultsopts.filter.filterdate_clear
                        End If
                    End If
                    If showeditdate Then
                        ' The date dialog edits the start date in place. Cancel reverts it only
                        ' when this pass created the value; a date that already existed keeps
                        ' whatever the dialog left.
                        If globals.datetimein.showdialog(globals.menus.title, globals.lang.names(374), globals.config.savedresultsopts.filter.startdate, "", True) = Windows.Forms.DialogResult.Cancel Then
                            If datevalidchanged Then
                                globals.config.savedresultsopts.filter.startdate = globals.config.savedresultsopts.filter.filterdate_clear
                            End If
                        End If
                    End If

                ' End date is handled the same way as start date: preset to now with the editor
                ' opened directly when unset, and cleared again if that first edit is cancelled.
                Case globals.lang.names(375) 'end date
                    If globals.config.savedresultsopts.filter.enddate_isset = False Then globals.config.savedresultsopts.filter.enddate = Now : showeditdate = True : datevalidchanged = True
                    If showeditdate = False Then
                        item(0) = globals.lang.keyrefs(27) & " " & globals.config.savedresultsopts.filter.enddate.ToString(globals.config.datetime.dateformatstring(0)) 'add day name to list
                        globals.alist.autolistfromarray(i, globals.lang.names(375), item, False, False, False)
                        If globals.alist.action = classalist.actionresult.selected Then
                            If i = 0 Then showeditdate = True Else globals.config.savedresultsopts.filter.enddate = globals.config.savedresultsopts.filter.filterdate_clear
                        End If
                    End If
                    If showeditdate Then
                        If globals.datetimein.showdialog(globals.menus.title, globals.lang.names(375), globals.config.savedresultsopts.filter.enddate, "", True) = Windows.Forms.DialogResult.Cancel Then
                            If datevalidchanged Then
                                globals.config.savedresultsopts.filter.enddate = globals.config.savedresultsopts.filter.filterdate_clear()
                            End If
                        End If
                    End If
                ' Method filter: entry 0 means all methods, and entries 1 onward follow
                ' globals.methods.items in order. For example, if the stored method matches
                ' items(2), the list opens on entry 3.
                Case strmethod
                    Dim methodlist As New List(Of String)
                    methodlist.Add(globals.lang.values(179)) 'set all option
                    i = 0
                    For j As Integer = 0 To globals.methods.items.Count - 1
                        methodlist.Add(globals.methods.items(j).name)
                        If globals.methods.items(j).name = globals.config.savedresultsopts.filter.method Then
                            i = methodlist.Count - 1
                        End If
                    Next
                    globals.alist.autolistfromarray(i, strmethod, methodlist.ToArray, False, True, True)
                    If globals.alist.action = classalist.actionresult.selected Then
                        If i = 0 Then
                            ' An empty method string means no method filter, and UpdateMenuValues
                            ' shows it as all.
                            globals.config.savedresultsopts.filter.method = ""
                        Else
                            globals.config.savedresultsopts.filter.method = methodlist(i)
                        End If
                    End If
                ' Batch filter is free text of up to 25 characters. allownull is switched on so an
                ' empty entry can be accepted (empty means all), then switched back off because
                ' alphain is shared with other screens.
                Case strbatch
                    globals.alphain.title = globals.menus.title
                    globals.alphain.caption = globals.menus.item(globals.menus.curpos).name & ":"
                    globals.alphain.maxtextlen = 25
                    globals.alphain.allownull = True
                    globals.alphain.text = globals.config.savedresultsopts.filter.batch
                    globals.alphain.showdialog()
                    ' The batch changes only when the text dialog ends with enter, so any other
                    ' exit keeps the previous batch.
                    If globals.alphain.action = classalphain.alphainaction.enter Then
                        globals.config.savedresultsopts.filter.batch = globals.alphain.text
                    End If
                    globals.alphain.allownull = False
                Case globals.lang.names(376) 'exported
                    ' The list writes the chosen three-way option straight into the exported
                    ' filter field, using the field's current value as the starting selection.
                    globals.alist.autolistfromarray(globals.config.savedresultsopts.filter.exported, globals.lang.names(376), strbinaryoption, False, True)
                Case globals.lang.names(377) 'approved
                    ' Only the approval filter for the logged-in user's own level receives the
                    ' choice, and the other two are reset to show all. For example, a reviewer
                    ' picking yes sets signedreviewer to that option and both others to ALL. For
                    ' any other level none of the three fields change, but the config is still
                    ' saved.
                    globals.alist.autolistfromarray(signed, globals.lang.names(377), strbinaryoption, False, True)
                    If globals.users.member(globals.users.loggedin).returnApprovalLevel = classusers.enumapprovals.APPROVER Then
                        globals.config.savedresultsopts.filter.signedsubmitter = classconfig.classlogoptions.classfilteroptions.binaryoption.ALL
                        globals.config.savedresultsopts.filter.signedreviewer = classconfig.classlogoptions.classfilteroptions.binaryoption.ALL
                        globals.config.savedresultsopts.filter.signedapprover = signed
                    ElseIf globals.users.member(globals.users.loggedin).returnApprovalLevel = classusers.enumapprovals.REVIEWER Then
                        globals.config.savedresultsopts.filter.signedsubmitter = classconfig.classlogoptions.classfilteroptions.binaryoption.ALL
                        globals.config.savedresultsopts.filter.signedreviewer = signed
                        globals.config.savedresultsopts.filter.signedapprover = classconfig.classlogoptions.classfilteroptions.binaryoption.ALL
                    ElseIf globals.users.member(globals.users.loggedin).returnApprovalLevel = classusers.enumapprovals.SUBMITTER Then
                        globals.config.savedresultsopts.filter.signedsubmitter = signed
                        globals.config.savedresultsopts.filter.signedreviewer = classconfig.classlogoptions.classfilteroptions.binaryoption.ALL
                        globals.config.savedresultsopts.filter.signedapprover = classconfig.classlogoptions.classfilteroptions.binaryoption.ALL
                    End If
                    globals.config.record.save()
                Case Else
            End Select
            ' Clears the selected action so the quit test below does not mistake this pass for a
            ' quit.
            globals.menus.action = classmenu.menuaction.none
        ElseIf (globals.menus.action = classmenu.menuaction.left) Or (globals.menus.action = classmenu.menuaction.right) Then
            'if enter pressed and the menu item is altered by doing action; do them here (typical alter action)
            'check that this menu item is in fact able to be up/down arrow' d
            'have to use select case as flags aren't valid for tests in certain case statements
            Select Case (globals.menus.item(globals.menus.curpos).name)
                ' No item on this menu takes left or right changes, so those actions only reset
                ' the action.
                Case Else
            End Select

            globals.menus.action = classmenu.menuaction.none
        End If
        'put commands here that apply to all while loop passes e.g. leave menu, move up or down, move left or right, update value
        If (globals.menus.action = classmenu.menuaction.quit) Or globals.menus.quittomeasurementdisplay Then 'exit menu
            globals.menus.action = classmenu.menuaction.quit
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

        ' Any pass that does not quit restores the menu, rebuilds the items from the filter so new
        ' values show, redraws, and restarts the header and idle timers stopped at the top.
        If (globals.menus.action <> classmenu.menuaction.quit) Then
            globals.menus.action = classmenu.menuaction.none
            'if going back to only display menu option*
            globals.menus.restorefrom(backupmenus)
            SetupMenuItems()
            globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            ' The tick handler is called directly so the header is redrawn at once instead of
            ' waiting for the next one-second tick.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            globals.menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' Defines the seven rows in display order; row n is drawn on picMenun, whose Tag is n.
    ''' MenuActions dispatches on these names, not on positions. The menus are cleared only on first
    ''' setup from Load; later rebuilds overwrite the items in place.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        If init Then globals.menus.clear()
        globals.menus.title = globals.lang.names(13) & " " & globals.lang.names(378) 'internal signature
        globals.menus.item(0).setup(globals.lang.names(374), 1, "", 0) 'start date
        globals.menus.item(1).setup(globals.lang.names(375), 1, "", 0) 'end date
        globals.menus.item(2).setup(globals.lang.names(160), 1, "", 0) 'user
        globals.menus.item(3).setup(strbatch, 1, "", 0)
        globals.menus.item(4).setup(strmethod, 1, "", 0) 'methodname
        globals.menus.item(5).setup(globals.lang.names(377), 1, "", 0)
        globals.menus.item(6).setup(globals.lang.names(376), 1, "", 0)
        ' Must match the number of rows set up above, because SetupForm hides picture boxes at or
        ' beyond this count and digit keys are checked against it.
        globals.menus.count = 7 'main menu item count
        ' The user row stays enabled when the logged-in user holds the DATA right or has an
        ' approval level above 1. Otherwise flag bit 4 is added, which the enter, arrow and digit
        ' key handlers test to block the item.
        If (globals.users.member(globals.users.loggedin).rights And classusers.enumrights.DATA) Or globals.users.loggedinuser.returnApprovalLevel > 1 Then
            'ok
        Else 'no data right, disable user option
            globals.menus.item(2).flags = globals.menus.item(2).flags + 4
        End If
        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Copies every filter setting into the matching row's displayed value and reloads signed from
    ''' the filter field for the user's approval level. It must run after any filter change for the
    ''' screen to show it.
    ''' </summary>
    Public Sub UpdateMenuValues()
        If globals.config.savedresultsopts.filter.startdate_isset Then
            globals.menus.item(0).value = globals.config.savedresultsopts.filter.startdate.ToString(globals.config.datetime.currentdateformat)
        Else
            globals.menus.item(0).value = globals.lang.values(79) 'all
        End If
        If globals.config.savedresultsopts.filter.enddate_isset Then
            globals.menus.item(1).value = globals.config.savedresultsopts.filter.enddate.ToString(globals.config.datetime.currentdateformat)
        Else
            globals.menus.item(1).value = globals.lang.values(79) 'all
        End If
        If globals.config.savedresultsopts.filter.user = "" Then
            globals.menus.item(2).value = globals.lang.values(179) 'all
        Else
            ' The filter stores a user's actualname. If that user can no longer be found, the
            ' filter is reset to all and saved so the stale name is not kept.
            Dim i As Integer = globals.users.findactual(globals.config.savedresultsopts.filter.user, True)
            If i >= 0 Then globals.menus.item(2).value = globals.users.member(i).name Else globals.config.savedresultsopts.filter.user = "" : globals.config.record.save() : globals.menus.item(2).value = globals.lang.values(179) 'All 'internal technician'
        End If
        If globals.config.savedresultsopts.filter.batch = "" Then
            globals.menus.item(3).value = globals.lang.values(179) 'all
        Else
            globals.menus.item(3).value = globals.config.savedresultsopts.filter.batch
        End If
        If globals.config.savedresultsopts.filter.method = "" Then
            globals.menus.item(4).value = globals.lang.values(179) 'all
        Else
            globals.menus.item(4).value = globals.config.savedresultsopts.filter.method
        End If
        ' Chooses the approval filter by the same level test MenuActions uses, so the row shows
        ' and edits the field for the user's own role. Levels other than approver and reviewer
        ' fall back to the submitter field.
        If globals.users.member(globals.users.loggedin).returnApprovalLevel = classusers.enumapprovals.APPROVER Then
            signed = globals.config.savedresultsopts.filter.signedapprover
        ElseIf globals.users.member(globals.users.loggedin).returnApprovalLevel = classusers.enumapprovals.REVIEWER Then
            signed = globals.config.savedresultsopts.filter.signedreviewer
        Else
            signed = globals.config.savedresultsopts.filter.signedsubmitter
        End If
        ' The enum value indexes the display array directly. For example, ALL shows the first
        ' entry, the language text set for show all at load.
        globals.menus.item(5).value = strbinaryoption(signed)
        globals.menus.item(6).value = strbinaryoption(globals.config.savedresultsopts.filter.exported)
    End Sub
    Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
    Private WithEvents timerIdleExit As New System.Windows.Forms.Timer

    '========================================================================================
    '   ADD ANY OBJECTS MADE WITH VISUAL STUDIO (including pictures from IMG directory here
    '========================================================================================
    Private picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Snapshot of globals.menus taken at the start of MenuActions and restored before redrawing.
    ''' </summary>
    Private backupmenus As New classmenu
    ''' <summary>
    ''' A single header bitmap is reused and redrawn on every header tick.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)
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
    '========================================================================================
    '    
    '              DO NOT CHANGE ANYTHING BELOW THIS LINE UNLESS YOU KNOW WHAT YOU ARE DOING
    '
    '
    '========================================================================================
    '========================================================================================
    '    AUTOMATIC MENU STUFF FOLLOWS... 
    '========================================================================================
    Private Sub frmMenuDataSavedOptionsFilter_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Stops all three timers so none of them ticks against a form that is closing.
        timerUpdateHeader.Enabled = False
        timerRFID.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuDataSavedOptionsFilter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lastkeydownobject = Nothing
        ' The three-way option texts are replaced with language strings before any row value is
        ' built from them.
        strbinaryoption(0) = lang.values(179)
        strbinaryoption(1) = lang.values(2)
        strbinaryoption(2) = lang.values(3)
        ' The method and batch row names come from language names passed through trimendofstring.
        ' They must be set before SetupMenuItems, because the rows are named with them and
        ' MenuActions matches against them.
        strmethod = trimendofstring(globals.lang.names(138), 2)
        strbatch = trimendofstring(globals.lang.names(70), 1)
        SetupMenuItems(True)
        SetupForm()
        ' Buffered RFID data is purged before polling starts, so only tags read while this screen
        ' is open act on the filter.
        ftdi.PurgeRFID(ftdi_rfid_handle)
        timerRFID.Interval = 250
        timerRFID.Enabled = True ' after device update, restart timer

        ' Arms the idle-exit timer; its tick simulates a Home press.
        globals.menus.setupIdleExit(timerIdleExit, 0)
    End Sub
    ''' <summary>
    ''' Creates the fixed 480-wide layout: the header at the top, seven 76-high rows spaced 84
    ''' pixels apart from y 94, and quit and home buttons below a separator at y 696.
    ''' </summary>
    Public Sub SetupForm()

        'put additional setup items here (after form setup called

        picSeparator.Location = New System.Drawing.Point(0, 696)
        picSeparator.Size = New System.Drawing.Size(480, 4)

        picQuit.Location = New System.Drawing.Point(16, 708)
        picQuit.Size = New System.Drawing.Size(216, 76)
        ' The tags identify buttons to globals.menus.buttonid: -1 is quit, -2 is home, and 0 to 6
        ' are rows. The mouse and click handlers branch on these values.
        picQuit.Tag = -1
        picHome.Location = New System.Drawing.Point(248, 708)
        picHome.Size = New System.Drawing.Size(216, 76)
        picHome.Tag = -2

        '   Header starts here....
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
        ' Row spacing is 84 pixels, so row 6 sits at 94 + 6 × 84 = 598.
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

        '   keep this menu lot as it is the same in all *tab* pages
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)
        ' Rows at or beyond globals.menus.count are hidden; with count 7 all seven picture boxes
        ' are shown.
        For i As Integer = 0 To picMenuItems.Count - 1
            If i < globals.menus.count Then picMenuItems(i).Visible = True Else picMenuItems(i).Visible = False
        Next

        globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        '   header setup functions (required, as Me.BackColor update during initialisation becomes too early!
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    ''' <summary>
    ''' Redraws the quit button in the given state. The mouse handlers pass 2 on press and 1 on
    ''' release, and a fresh bitmap sized to the box is drawn each time.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim tempbitmap As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(tempbitmap, buttonstate, globals.lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = tempbitmap
    End Sub
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim tempbitmap As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(tempbitmap, buttonstate, globals.lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = tempbitmap
    End Sub
    ''' <summary>
    ''' On press, a touch on a row's value area runs MenuActions immediately and sets noclickevent,
    ''' so the Click that follows the same press does nothing. Otherwise only the pressed look is
    ''' drawn, and selection waits for Click. ID 99 is excluded from row handling.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown, picHome.MouseDown, picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown 'check buttonid here for general case
        'ok for most menus
        Dim buttonid As Integer = globals.menus.buttonid(sender)
        globals.menus.kickIdleExit(timerIdleExit)
        noclickevent = False
        If (buttonid >= 0) And (buttonid <> 99) Then
            If globals.menus.valuetouched(e.X, e.Y, sender, buttonid) Then MenuActions() : noclickevent = True
            globals.menus.picMenuUpDown(sender, 2)
        ElseIf (buttonid = -1) Then
            updateQuitButton(2, picQuit)
        ElseIf (buttonid = -2) Then
            updateHomeButton(2, picHome)
        End If
    End Sub
    ''' <summary>
    ''' The idle timer is stopped on every release but restarted only for rows, so releasing quit or
    ''' home does not re-arm it.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQuit.MouseUp, picHome.MouseUp, picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp    'check buttonid here for general case
        'ok for most menus
        Dim buttonid As Integer = globals.menus.buttonid(sender)
        timerIdleExit.Enabled = False
        If (buttonid >= 0) And (buttonid <> 99) Then
            globals.menus.picMenuUpDown(sender, 1)
            globals.menus.kickIdleExit(timerIdleExit)
        ElseIf (buttonid = -1) Then
            updateQuitButton(1, picQuit)
        ElseIf (buttonid = -2) Then
            updateHomeButton(1, picHome)
        End If
    End Sub
    ''' <summary>
    ''' Click turns the button ID into an action. Quit sets quit, home sets quit plus the homepress
    ''' flag, ID 99 only resets position and action, and a row selects that row. Every case except
    ''' 99 then runs MenuActions.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQuit.Click, picHome.Click, picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click
        'ok for all menus!!!!!
        If (noclickevent = False) Then
            Dim buttonid As Integer = globals.menus.buttonid(sender)
            If (buttonid = -1) Then
                'button is tagged -1 for quit (top left debut
                globals.menus.action = classmenu.menuaction.quit
            ElseIf (buttonid = -2) Then
                globals.menus.action = classmenu.menuaction.quit
                globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf (buttonid = 99) Then
                'everything is disabled, just clicks and updates the header time. do nothing else
                globals.menus.curpos = 0
                globals.menus.action = classmenu.menuaction.none
            Else
                globals.menus.curpos = buttonid
                globals.menus.action = classmenu.menuaction.selected
            End If
            If buttonid <> 99 Then MenuActions()
        End If
    End Sub
    ''' <summary>
    ''' Runs every second, so the header's time stays current; it draws only the title and time.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        'define which header text gets displayed here *make changes to packaged update into global modules if possible
        'For header, only title and time are displayed for any menu
        drawHeader(headerbitmap, globals.menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub
    ''' <summary>
    ''' Polls once per tick with the timer stopped, so a slow read cannot overlap the next tick.
    ''' </summary>
    Private Sub timerRFID_Tick() Handles timerRFID.Tick
        ' Reading is one-shot per tick; polling restarts at the end.
        timerRFID.Enabled = False
        Dim tagid As String = ""
        If ftdi.ReadRFID(ftdi_rfid_handle, tagid) Then
            Dim i As Integer = 0
            If globals.users.findtagid(tagid, i) Then
                ' The index from findtagid is reduced by one before use. Only results above 1 act,
                ' which matches the user list that starts at member 2.
                i = i - 1
                If i > 1 Then
                    ' Scanning the tag of the user already in the filter toggles the filter back
                    ' to all; any other valid tag selects that user.
                    If globals.config.savedresultsopts.filter.user = globals.users.member(i).actualname Then
                        globals.config.savedresultsopts.filter.user = "" 'toggle back to all
                    Else
                        globals.config.savedresultsopts.filter.user = globals.users.member(i).actualname
                    End If
                    UpdateMenuValues() 'UPDATES INBUILT VARIABLES AND MENU ITEM VALUES!!!!!!
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            End If
        End If
        timerRFID.Enabled = True
    End Sub
    ''' <summary>
    ''' Acts only on the first KeyDown per key press; repeats from a held key share the sender and
    ''' are ignored until KeyUp. Escape only draws the pressed quit or home button here, and the
    ''' quit itself happens on KeyUp.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'flashes on parent nad child down press
        If sender IsNot lastkeydownobject Then ' do actions
            lastkeydownobject = sender
            timerIdleExit.Enabled = False
            globals.showcursor = True
            Select Case e.KeyCode
                Case 27 'escape key
                    If e.Shift = True Then 'home
                        updateHomeButton(2, picHome)
                    Else
                        updateQuitButton(2, picQuit)
                    End If
                Case 49 To 57 '1 to 9
                    ' Digit keys select a row by number, so key 1 (code 49) gives curpos 0. With
                    ' count 7, keys 1 to 7 pass the check and key 8 is ignored; the action runs on
                    ' KeyUp.
                    If e.KeyCode - 48 <= globals.menus.count Then
                        globals.menus.curpos = e.KeyCode - 49
                        globals.menus.action = classmenu.menuaction.selected
                        globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                    End If
                Case Else
            End Select
            ' The idle timer is re-armed unless a quit is already pending.
            If globals.menus.action <> classmenu.menuaction.quit Then globals.menus.kickIdleExit(timerIdleExit)
        End If
    End Sub
    ''' <summary>
    ''' Handles the completing half of each key press: arrows move the highlight or change values,
    ''' escape quits, and enter or a digit runs the action for the current row.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim me2 As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        lastkeydownobject = Nothing
        globals.menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case 38 ' up pressed
                globals.menus.Menu_Up()
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case 40 'down pressed
                globals.menus.Menu_Down()
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case 27 'escape key
                If e.Shift = True Then
                    drawmenuiconquitbutton(picHome, 14, buttoncolouropt, 1, globals.menus.title, ftmenubutton, 20)
                    ' Shift+Escape also sets homepress, like the Home button; plain Escape only
                    ' sets quit.
                    globals.menus.action = classmenu.menuaction.quit
                    globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
                Else
                    drawmenuiconquitbutton(picQuit, 2, buttoncolouropt, 1, globals.menus.title, ftmenubutton, 20)
                    globals.menus.action = classmenu.menuaction.quit
                End If
                MenuActions()
            Case 13 ' enter key
                ' Flag bit 4 marks a disabled row, for example the user row without data rights,
                ' so enter does nothing on it.
                If (globals.menus.item(globals.menus.curpos).flags And 4) = 0 Then
                    globals.menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case 37 'left arrow pressed
                ' Left and right act only on rows with flag bit 2 and without bit 4. No row on
                ' this menu sets bit 2 in the code here.
                If (globals.menus.item(globals.menus.curpos).flags And 2) <> 0 And ((globals.menus.item(globals.menus.curpos).flags And 4) = 0) Then
                    globals.menus.action = classmenu.menuaction.left
                    MenuActions()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case 39 'right arrow pressed
                If (globals.menus.item(globals.menus.curpos).flags And 2) <> 0 And ((globals.menus.item(globals.menus.curpos).flags And 4) = 0) Then
                    globals.menus.action = classmenu.menuaction.right
                    MenuActions()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case 48 To 57 '0 to 9
                ' KeyDown has already set curpos and the selected action for digits 1 to 9, so
                ' this runs that action when the current row is not disabled. Key 0 passes the
                ' range check, but KeyDown set no row for it.
                If ((e.KeyCode - 48) <= globals.menus.count) And ((globals.menus.item(globals.menus.curpos).flags And 4) = 0) Then
                    MenuActions()
                End If
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Once idle exit has been handled, a Home click is simulated. noclickevent is cleared first so
    ''' the Click handler is not skipped.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        globals.menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub
End Class
