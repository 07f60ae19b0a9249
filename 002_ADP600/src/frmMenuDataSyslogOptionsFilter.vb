''' <summary>
''' Presents a touch and keypad menu of six syslog filter settings (filter type, user, start date,
''' end date, exported, comment) and writes each choice straight into
''' globals.config.syslogopts.filter. Mouse clicks, keys and the idle timer set globals.menus.curpos
''' and globals.menus.action and then call MenuActions. MenuActions opens the matching sub-dialog or
''' list, then either ends the form on a quit action or rebuilds the items through SetupMenuItems
''' and UpdateMenuValues and redraws them. The RFID timer skips MenuActions and toggles the user
''' filter directly. Load must run SetupMenuItems(True) before SetupForm, because SetupForm reads
''' globals.menus.count to hide unused picture boxes.
''' </summary>
Public Class frmMenuDataSyslogOptionsFilter

    ''' <summary>
    ''' Holds the sender of the last KeyDown so that repeated KeyDown events are ignored until KeyUp
    ''' or MenuActions clears it.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing
    WithEvents timerRFID As New Timer
    ''' <summary>
    ''' Choices for the exported and comment filters; the stored filter value indexes this array
    ''' directly, so it must stay 0 to 2. Load replaces the English text with language strings.
    ''' </summary>
    Dim strbinaryoption As String() = {"show all", "no", "yes"}

    ''' <summary>
    ''' Runs whatever globals.menus.action asks for on the item at globals.menus.curpos, then either
    ''' quits or redraws the menu.
    ''' </summary>
    Private Sub MenuActions()
        Dim selectedstring As String() = {"", globals.lang.keyrefs(9)}
        Dim selectedindex As Integer = 0
        Dim selecteditem As Boolean = False
        Dim setstartdate As Boolean = False

        ' The header and idle timers are paused while sub-dialogs are open and restarted at the
        ' end, unless the quit path exits first.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False

        ' Clearing this lets the next key press through even if its KeyUp was consumed by a
        ' sub-dialog.
        lastkeydownobject = Nothing
        ' If action is on a button item the button press ends the menu

        globals.menus.backupto(backupmenus)

        ' Do the action
        If globals.menus.action = classmenu.menuaction.selected Then
            ' Items are matched by their displayed name, so these cases must use the same language
            ' names that SetupMenuItems gives items 0 to 5.
            Select Case globals.menus.item(globals.menus.curpos).name
                Case globals.lang.names(199) ' Filter icon
                    ' The filter type is copied to the sub-form before it is shown and read back
                    ' afterwards, so changes made there only take effect here.
                    frmMenuDataSyslogOptionsFilterType.filterpass = globals.config.syslogopts.filter.type
                    frmMenuDataSyslogOptionsFilterType.ShowDialog()
                    globals.config.syslogopts.filter.type = frmMenuDataSyslogOptionsFilterType.filterpass
                Case globals.lang.names(160) ' user
                    ' List position 0 is the "all users" text. Users are added from member index 2
                    ' on, so members 0 and 1 never appear, and the current filter user is
                    ' preselected.
                    Dim userslist As New List(Of String)
                    userslist.Add(globals.lang.values(179))
                    selectedindex = 0
                    For index As Integer = 2 To globals.users.member.Count - 1
                        userslist.Add(globals.users.member(index).name)
                        If globals.users.member(index).name = globals.config.syslogopts.filter.user Then
                            ' For example, with members 2, 3 and 4 and a filter equal to member
                            ' 3's name, the list is [all, m2, m3, m4] and selectedindex becomes 2.
                            selectedindex = userslist.Count - 1
                        End If
                    Next
                    globals.alist.autolistfromarray(selectedindex, globals.lang.names(160), userslist.ToArray, False, True, True)
                    ' After the list call, selectedindex is read as the chosen row. Row 0 clears
                    ' the filter to an empty string, which UpdateMenuValues shows as the "all"
                    ' text.
                    If globals.alist.action = classalist.actionresult.selected Then
                        If selectedindex = 0 Then
                            globals.config.syslogopts.filter.user = ""
                        Else
                            globals.config.syslogopts.filter.user = userslist(selectedindex)
                        End If
                    End If
                Case globals.lang.names(374) ' Start date
                    ' With no start date set, it is seeded with Now and goes straight to the date
                    ' editor. setstartdate marks that a cancel should undo the seed.
                    If Not globals.config.syslogopts.filter.startdate_isset Then
                        selecteditem = True
                        setstartdate = True
                        globals.config.syslogopts.filter.startdate = Now
                    Else
                        ' With a date already set, a two-row list is offered: row 0 shows the
                        ' current date for editing, and row 1 (the keyrefs(9) text) clears the
                        ' date.
                        selectedstring(0) = globals.lang.keyrefs(27) & " " & _
                            globals.config.syslogopts.filter.startdate.ToString(globals.config.datetime.dateformatstring(0))
                        globals.alist.autolistfromarray(selectedindex, globals.lang.names(374), selectedstring, False, False, False)
                        If globals.alist.action = classalist.actionresult.selected Then
                            If selectedindex = 0 Then
                                selecteditem = True
                            Else
                                globals.config.syslogopts.filter.startdate = globals.config.syslogopts.filter.filterdate_clear
                            End If
                        End If
                    End If
                    If selecteditem Then
                        ' On Cancel, only a freshly seeded date is reset to filterdate_clear. An
                        ' existing date chosen for editing is left as it is.
                        If globals.datetimein.showdialog(globals.menus.title, globals.lang.names(374), globals.config.syslogopts.filter.startdate, "", True) = Windows.Forms.DialogResult.Cancel Then
                            If setstartdate Then globals.config.syslogopts.filter.startdate = globals.config.syslogopts.filter.filterdate_clear
                        End If
                    End If
                Case globals.lang.names(375) ' end date
                    ' Same flow as the start date, applied to enddate. setstartdate is reused here
                    ' as the "freshly seeded" flag.
                    If Not globals.config.syslogopts.filter.enddate_isset Then
                        globals.config.syslogopts.filter.enddate = Now
                        selecteditem = True
                        setstartdate = True
                    Else
                        selectedstring(0) = globals.lang.keyrefs(27) & " " & _
                            globals.config.syslogopts.filter.enddate.ToString(globals.config.datetime.dateformatstring(0))
                        globals.alist.autolistfromarray(selectedindex, globals.lang.names(375), selectedstring, False, False, False)
                        If globals.alist.action = classalist.actionresult.selected Then
                            If selectedindex = 0 Then
                                selecteditem = True
                            Else
                                globals.config.syslogopts.filter.enddate = globals.config.syslogopts.filter.filterdate_clear
                            End If
                        End If
                    End If
                    If selecteditem Then
                        If globals.datetimein.showdialog(globals.menus.title, globals.lang.names(375), globals.config.syslogopts.filter.enddate, "", True) = Windows.Forms.DialogResult.Cancel Then
                            If setstartdate Then globals.config.syslogopts.filter.enddate = globals.config.syslogopts.filter.filterdate_clear
                        End If
                    End If
                Case globals.lang.names(376) ' exported
                    ' The current exported value is passed as the list's starting index into
                    ' strbinaryoption.
                    globals.alist.autolistfromarray(globals.config.syslogopts.filter.exported, globals.lang.names(376), strbinaryoption, False, True)
                Case globals.lang.names(379) ' comment
                    globals.alist.autolistfromarray(globals.config.syslogopts.filter.comment, globals.lang.names(379), strbinaryoption, False, True)
            End Select
            ' Reset the menu action - the software is in control by doing an action/
            globals.menus.action = classmenu.menuaction.none
        ElseIf globals.menus.action = classmenu.menuaction.left Or _
            globals.menus.action = classmenu.menuaction.right Then
            ' Do the action
            Select Case globals.menus.item(globals.menus.curpos).name

            End Select

            ' Reset the menu action - the software is in control by doing an action/
            globals.menus.action = classmenu.menuaction.none
        End If

        ' Is a quit action required
        If globals.menus.action = classmenu.menuaction.quit Or _
            globals.menus.quittomeasurementdisplay Then
            ' A home press counts as a quit. Forcing the action to quit tells the menu code the
            ' form is ending, and setting DialogResult ends a form shown as a dialog.
            globals.menus.action = classmenu.menuaction.quit
            ' Yes
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Exit Sub
        End If

        ' Continue menu
        globals.menus.action = classmenu.menuaction.none

        ' Restore menus if required
        globals.menus.restorefrom(backupmenus)

        ' Setup the menu given the user actions.  
        SetupMenuItems(False)

        ' redraw all buttons and the menu
        globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        ' The header is redrawn immediately rather than waiting up to a second for the next timer
        ' tick.
        timerUpdateHeader_Tick(Nothing, Nothing)
        ' Re-enable the timer as the background has been written into the header.
        timerUpdateHeader.Enabled = True

        ' Kick idle exit
        globals.menus.kickIdleExit(timerIdleExit)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Fills globals.menus with the title and the six items. Passing init True clears the menu
    ''' first, which only the Load handler does.
    ''' </summary>
    Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        If init Then
            globals.menus.clear()
        End If

        ' Array of menu items
        globals.menus.title = globals.lang.names(196) & " " & globals.lang.names(378)
        ' Item order 0 to 5 must match the picMenu tags, the item indices in UpdateMenuValues and
        ' the number keys 1 to 6.
        globals.menus.item(0).setup(globals.lang.names(199), 1, "", 0)
        globals.menus.item(1).setup(globals.lang.names(160), 1, "", 0)
        globals.menus.item(2).setup(globals.lang.names(374), 1, "", 0)
        globals.menus.item(3).setup(globals.lang.names(375), 1, "", 0)
        globals.menus.item(4).setup(globals.lang.names(376), 1, "", 0)
        globals.menus.item(5).setup(globals.lang.names(379), 1, "", 0)

        ' Total number of menu items - must be less than 100 - numbered from 0.
        globals.menus.count = 6

        ' Update values, may have been changed elsewhere
        UpdateMenuValues()

    End Sub

    ''' <summary>
    ''' Recomputes each item's displayed value from the current filter config, so it must run after
    ''' any change to the filter made outside MenuActions, such as by the RFID handler.
    ''' </summary>
    Sub UpdateMenuValues()
        ' When the low eight bits of the filter type are all set, the same text as the first
        ' binary option is shown; any other value shows the alternative text.
        If (globals.config.syslogopts.filter.type And &HFF) = 255 Then
            globals.menus.item(0).value = globals.lang.values(179)
        Else
            globals.menus.item(0).value = globals.lang.values(180)
        End If
        If globals.config.syslogopts.filter.user = "" Then
            globals.menus.item(1).value = globals.lang.values(179)
        Else
            globals.menus.item(1).value = globals.config.syslogopts.filter.user
        End If
        ' An unset date shows a placeholder text. A set date is formatted with the current date
        ' format, while the edit list in MenuActions uses dateformatstring(0).
        If Not globals.config.syslogopts.filter.startdate_isset Then
            globals.menus.item(2).value = globals.lang.values(79)
        Else
            globals.menus.item(2).value = globals.config.syslogopts.filter.startdate.ToString(globals.config.datetime.currentdateformat)
        End If
        If Not globals.config.syslogopts.filter.enddate_isset Then
            globals.menus.item(3).value = globals.lang.values(79)
        Else
            globals.menus.item(3).value = globals.config.syslogopts.filter.enddate.ToString(globals.config.datetime.currentdateformat)
        End If

        ' This indexes the array directly, so an exported or comment value outside 0 to 2 would
        ' raise an index error here.
        globals.menus.item(4).value = strbinaryoption(globals.config.syslogopts.filter.exported)
        globals.menus.item(5).value = strbinaryoption(globals.config.syslogopts.filter.comment)

    End Sub

#Region "Timers"
    ' Supporting classes/variables for managing the menu and timers
    Dim backupmenus As New classmenu       ' temp menu for use by ifs etc
    ''' <summary>
    ''' Same 480 by 78 size as picHeader. It is reused by every header redraw.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)
    WithEvents timerUpdateHeader As New Timer    ' update header timer
    WithEvents timerIdleExit As New Timer  ' idle user off
#End Region

    ''' <summary>
    ''' All three timers are stopped so that none of their ticks run against the closing form.
    ''' </summary>
    Private Sub frmMenuDataSyslogOptionsFilter_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerRFID.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

#Region "Buttons and data"
    ''' <summary>
    ''' Filled by SetupForm in tag order, so position n is picMenu n. drawbuttons uses it to draw
    ''' each menu item.
    ''' </summary>
    Dim picMenuItems As New List(Of PictureBox)

#End Region

#Region "Form Setup and Draw"

    Private Sub frmMenuDataSyslogOptionsFilter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Last keydown object
        lastkeydownobject = Nothing

        ' Setup binary option text
        strbinaryoption(0) = globals.lang.values(179)
        ' Entries 1 and 2 are replaced with the language's own words; entry 0 reuses the text the
        ' user list and filter type show for "all".
        strbinaryoption(1) = globals.lang.values(2)
        strbinaryoption(2) = globals.lang.values(3)

        ' Setup menu items.  
        SetupMenuItems(True)

        ' Setup the form
        SetupForm()

        ' Flush the ftdi rfid 
        modpolarimeter.ftdi.PurgeRFID(modpolarimeter.ftdi_rfid_handle)
        ' Setup RFID timer
        timerRFID.Interval = 250
        ' Polls the RFID reader every 250 ms after its buffer has been purged, so tags read before
        ' the form opened are ignored.
        timerRFID.Enabled = True

        ' Setup idle exit
        globals.menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    Sub SetupForm()
        Dim index As Integer
        ' The fixed layout assumes a 480 pixel wide screen: the header at the top, menu rows every
        ' 84 pixels from y 94, and the quit and home buttons below a separator at y 696.
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        ' The negative tags mark the quit and home buttons, matching the -1 and -2 cases in the
        ' mouse, click and key handlers.
        picQuit.Tag = -1


        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2

        ' Draw  header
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
        ' A seventh row is created even though only six items exist; the visibility loop below
        ' hides it because its index 6 is not less than globals.menus.count.
        picMenu6.Location = New Point(16, 598)
        picMenu6.Size = New Size(448, 76)
        picMenu6.Tag = 6

        ' Add controls to form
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

        ' Set the colours
        Me.BackColor = globals.mainbackcolour
        picSeparator.BackColor = globals.separatorcolor


        'Put menu items into a list
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)


        ' Set menu visibility
        For index = 0 To picMenuItems.Count - 1
            ' Rows are shown only up to globals.menus.count, which is why SetupMenuItems must
            ' already have run.
            picMenuItems(index).Visible = (index < globals.menus.count)
        Next

        ' Draw buttons
        globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)


        ' Draw header - use the timer - it will get the name - to speed this up
        timerUpdateHeader_Tick(New Object, New EventArgs)

        ' Redraws the header once a second after the first immediate draw.
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        ' Each call draws into a new bitmap of the button's size. buttonstate 2 is used on press
        ' and 1 on release by the callers.
        Dim offbmp As New Bitmap(picQuit.Width, picQuit.Height)
        globals.drawiconbutton(offbmp, buttonstate, globals.lang.keyrefs(1), globals.MENUICONS_REDQUIT, True, globals.buttoncolouropt)
        globals.menus.showimage(picQuit, offbmp)
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim offbmp As New Bitmap(picHome.Width, picHome.Height)
        globals.drawiconbutton(offbmp, buttonstate, globals.lang.keyrefs(35), globals.MENUICONS_HOME, True, globals.buttoncolouropt)
        globals.menus.showimage(picHome, offbmp)
    End Sub


#End Region

#Region "Mouse and Event"

    ' Touch event - menu button selection
    Private noclickevent As Boolean    ' used by key events

    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        ' find the index of the caller 
        Dim buttonindex As Integer = globals.menus.buttonid(sender)
        Dim validbutton As Boolean

        ' Kick idle exit
        globals.menus.kickIdleExit(timerIdleExit)

        ' the -ve numbers are menu icons
        noclickevent = False
        If buttonindex >= 0 And buttonindex <> 99 Then
            ' Only a touch that valuetouched accepts for the row runs the action straight away.
            ' noclickevent then makes the following Click event return without acting a second
            ' time.
            validbutton = globals.menus.valuetouched(e.X, e.Y, sender, buttonindex)
            If validbutton Then
                ' If the item was clicked on we are going to automatically to the action.  Clickevent prevents the click event being processed as well
                MenuActions()
                noclickevent = True
            End If

            ' The row is drawn pressed whether or not the touch ran an action; MouseUp draws it
            ' released again.
            globals.menus.picMenuUpDown(sender, 2)
        ElseIf buttonindex = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf buttonindex = -2 Then
            updateHomeButton(2, picHome)
        End If
    End Sub


    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, _
                                                                                                                    picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        ' find the index of the caller 
        Dim buttonindex As Integer = globals.menus.buttonid(sender)
        ' The idle timer is stopped here and restarted only on a menu row, so releasing quit or
        ' home leaves it off while the click is processed.
        timerIdleExit.Enabled = False

        If buttonindex >= 0 And buttonindex <> 99 Then
            globals.menus.picMenuUpDown(sender, 1)
            globals.menus.kickIdleExit(timerIdleExit)
        ElseIf buttonindex = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf buttonindex = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

    ''' <summary>
    ''' Click turns a press into an action: quit on -1, quit plus the home flag on -2, or select the
    ''' touched row. It then runs MenuActions for every id except 99.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, _
                                    picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click

        ' If the mouse is down event has already completed a click event then ignore the click
        If noclickevent Then Exit Sub

        ' find the index of the caller 
        Dim buttonindex As Integer = globals.menus.buttonid(sender)

        If buttonindex = -1 Then
            globals.menus.action = classmenu.menuaction.quit
        ElseIf buttonindex = -2 Then
            globals.menus.action = classmenu.menuaction.quit
            ' The home flag is ORed into quittomeasurementdisplay, so any flags already set are
            ' kept, and MenuActions then treats the press as a quit.
            globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        ElseIf buttonindex <> 99 Then
            globals.menus.curpos = buttonindex
            globals.menus.action = classmenu.menuaction.selected
        Else
            globals.menus.curpos = 0
            globals.menus.action = classmenu.menuaction.none
        End If

        If buttonindex <> 99 Then MenuActions()
    End Sub

#End Region

#Region "Update Header"

    ''' <summary>
    ''' Redraws the title into the shared header bitmap. SetupForm and MenuActions also call this
    ''' directly to force an immediate draw.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, globals.menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

#End Region

#Region "RFID Timer"

    Private Sub timerRFID_Tick() Handles timerRFID.Tick
        Dim rfidtag As String = ""
        Dim index As Integer

        ' The timer is stopped while the reader is polled so that a slow read cannot overlap the
        ' next tick, and it is restarted at the end.
        timerRFID.Enabled = False

        ' Has a RFID been delected
        If ftdi.ReadRFID(modpolarimeter.ftdi_rfid_handle, rfidtag) Then
            ' row 0 is a "" entry
            If globals.users.findtagid(rfidtag, index) Then
                ' The tag index is shifted down by one because of the blank row 0, and only
                ' results above 1 are used, which skips the same first two members the user list
                ' skips.
                index = index - 1
                If index > 1 Then
                    ' Scanning the tag of the user already being filtered clears the filter; any
                    ' other valid user replaces it. The items are then refreshed and redrawn
                    ' without going through MenuActions.
                    If globals.config.syslogopts.filter.user = globals.users.member(index).name Then
                        globals.config.syslogopts.filter.user = ""
                    Else
                        globals.config.syslogopts.filter.user = globals.users.member(index).name
                    End If
                    ' Update values
                    UpdateMenuValues()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            End If
        End If

        ' Re-enable the timer
        timerRFID.Enabled = True
    End Sub
#End Region

#Region "Key Events"

    Private Sub menu_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Since the menu is only one keydown event (windows doesn't auto key repeat) key down repeats are from polling
        If lastkeydownobject Is sender Then
            Exit Sub
        End If
        lastkeydownobject = sender

        ' Stop idle exit
        timerIdleExit.Enabled = False

        ' Kick the cursor to be shown - if required and set the cursor timer to hide it
        globals.showcursor = True

        ' Yes, so process the key
        Select Case e.KeyCode
            ' KeyDown only draws the pressed look; the quit or home action itself happens on
            ' KeyUp.
            Case Keys.Escape
                If e.Shift Then
                    updateHomeButton(2, picHome)
                Else
                    updateQuitButton(2, picQuit)
                End If
            Case Keys.D1 To Keys.D9
                ' For digit keys, KeyCode minus 48 is the digit and curpos is one less. For
                ' example, key 3 (code 51) passes 3 ≤ 6 and selects item 2 (start date), while key
                ' 7 fails 7 ≤ 6 and is ignored.
                If e.KeyCode - 48 <= globals.menus.count Then
                    globals.menus.curpos = e.KeyCode - 49
                    globals.menus.action = classmenu.menuaction.selected
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select

        ' Kick idle exit
        If globals.menus.action <> classmenu.menuaction.quit Then globals.menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub menu_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' A synthetic mouse event built from fixed values.
        Dim fakeclick As New MouseEventArgs(&H100000, 0, 0, 0, 0)

        lastkeydownobject = Nothing

        ' Kick idle exit
        globals.menus.kickIdleExit(timerIdleExit)

        ' Process keys
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    ' Shift+Escape acts as the home button and plain Escape as quit; both set a
                    ' quit action and then run MenuActions, which ends the form.
                    drawmenuiconquitbutton(picHome, 14, globals.buttoncolouropt, 1, globals.menus.title, globals.ftmenubutton, 20)
                    globals.menus.action = classmenu.menuaction.quit
                    globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
                Else
                    drawmenuiconquitbutton(picQuit, 2, globals.buttoncolouropt, 1, globals.menus.title, globals.ftmenubutton, 20)
                    globals.menus.action = classmenu.menuaction.quit
                End If
                MenuActions()
            Case Keys.Enter
                ' Enter runs the current item only when its disable flag is clear.
                If ((globals.menus.item(globals.menus.curpos).flags And classmenu.flags.disable) = 0) Then
                    globals.menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                ' Left and right only act on items with the cursorleftright flag. None of the six
                ' items set up here pass that flag in their setup calls.
                If ((globals.menus.item(globals.menus.curpos).flags And classmenu.flags.cursorleftright) <> 0) And _
                    ((globals.menus.item(globals.menus.curpos).flags And classmenu.flags.disable) = 0) Then
                    globals.menus.action = classmenu.menuaction.left
                    MenuActions()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Right
                If ((globals.menus.item(globals.menus.curpos).flags And classmenu.flags.cursorleftright) <> 0) And _
                  ((globals.menus.item(globals.menus.curpos).flags And classmenu.flags.disable) = 0) Then
                    globals.menus.action = classmenu.menuaction.right
                    MenuActions()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Down
                ' Moving the focus only changes which row is highlighted; nothing runs until Enter
                ' or a digit key.
                globals.menus.Menu_Down()  ' Move focus to next button
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case Keys.Up
                globals.menus.Menu_Up()
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case Keys.D0 To Keys.D9
                ' Digit keys 1 to 9 get curpos and the selected action from KeyDown, so releasing
                ' the key runs that item. D0 gives 0 here and always passes the count test,
                ' running whatever action is pending.
                If e.KeyCode - 48 <= globals.menus.count And ((globals.menus.item(globals.menus.curpos).flags And classmenu.flags.disable) = 0) Then
                    MenuActions()
                End If
        End Select
    End Sub

#End Region

#Region "Idle Timer - Wait for press home button"

    ''' <summary>
    ''' When the idle timeout fires, the menu's idle handling runs first, then a home-button click
    ''' is simulated.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        globals.menus.actionIdleExit(timerIdleExit)

        ' noclickevent is reset so that the simulated click is not swallowed by a flag left over
        ' from an earlier touch.
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub

#End Region

End Class
