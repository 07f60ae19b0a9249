Imports System.Text

Partial Public Class frmMenuCalibration

    ''' <summary>
    ''' Calibration menu: zero, span, undo, report and reminder frequency. Items are locked by user
    ''' rights, the read stage, the instrument handle and the method settings.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Presets the index for the menus.
    ''' </summary>
    Private presetmenuindex As Integer = 1


    ''' <summary>
    ''' The timer that controls updating the header when the timezone changes
    ''' </summary>
    Dim WithEvents timerUpdateHeader As New System.Windows.Forms.Timer

    ''' <summary>
    ''' No interaction with the menus will cause and automatic return to the start screen which will
    ''' wipe out the sample. Global.
    ''' </summary>
    Dim WithEvents timerIdleExit As New System.Windows.Forms.Timer

    ''' <summary>
    ''' List of the picureboxes containing the menu items.
    ''' </summary>
    Dim picMenuItems As New List(Of PictureBox)

    ''' <summary>
    ''' Backup of the menu selection
    ''' </summary>
    Dim backupmenus As New classmenu

    ''' <summary>
    ''' The wavelength for which the calibration will be done
    ''' </summary>
    Dim selectedwavelength As Integer

    ''' <summary>
    ''' The filterindex for the selectedwavelength. This remains static in this app.
    ''' This index points to the filter list of the dloaded settings and the corresponding
    ''' calib constants.
    ''' </summary>
    Dim filterindex As Integer

    ''' <summary>
    ''' The bitmap of the header.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Backups the values that can be affected by this program to see if anything changed
    ''' when exiting.
    ''' </summary>
    Dim backupconfigcalib As New classconfig.classcalibconfig

    ''' <summary>
    ''' Set when a reminder frequency has been entered in this menu.
    ''' </summary>
    Dim warningfreqentered As Boolean

    ''' <summary>
    ''' Use to prevent multiple keydown events when pressing too long
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing

    ''' <summary>
    ''' The timers are stopped so no tick runs while the form is closing.
    ''' </summary>
    Private Sub frmMenuCalibration_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuCalibration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The wavelength and its filter index are fixed once at load. A later change of the
        ' selected method does not update them.
        selectedwavelength = methods.items(methods.selected).wavelength
        filterindex = digipol.filters.returnwavelengthindex(selectedwavelength)

        ' This snapshot is compared at exit to decide whether the calibration settings are saved.
        config.calib.copycontents(backupconfigcalib)
        warningfreqentered = False
        lastkeydownobject = Nothing
        Me.SetupMenuItems(True)
        Me.SetupForm()
        'Initialise the idle exit
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub
#Region "setup"

    Public Sub SetupForm()

        ''Place the form items
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)
        ''Place the back and home icon
        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        picQuit.Tag = -1

        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2


        ''The header
        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)



        ''The menus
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
        'colouring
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
        For ctr As Integer = 0 To picMenuItems.Count - 1
            ' Only the first menus.count of the seven boxes are shown, so at most seven items can
            ' be displayed.
            picMenuItems.Item(ctr).Visible = (ctr < menus.count)
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        'Display and start the timers
        timerUpdateHeader_Tick(New Object, New System.EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bitmap As Bitmap
        'Back button creation
        bitmap = New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(bitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, bitmap)
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bitmap As Bitmap
        'Home button creation
        bitmap = New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(bitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, bitmap)
    End Sub

#End Region

#Region "interaction"

    'The event held until the mouseup event. the outcome is the same whether this happens before the picbox is updated
    ''' <summary>
    ''' Prevents that this menuaction is run twice on picbox down and click events
    ''' </summary>
    Dim noclickevent As Boolean

    ''' <summary>
    ''' Some menuactions are carried out here. Depending on the user entered settings
    ''' and on the quit action, the selected reading type might be started here.
    ''' </summary>
    Private Sub MenuActions()

        Dim numstring As String
        Dim numtrackbardouble As Double
        Dim numdform As Integer
        Dim message As StringBuilder
        Dim menuitemid As String

        ' Both timers are stopped while dialogs are open. They are restarted further down only
        ' when the menu stays open.
        timerUpdateHeader.Enabled = False
        'temporarily disable exit idle when acting on a menu
        timerIdleExit.Enabled = False

        lastkeydownobject = Nothing


        'backup the picboxes
        menus.backupto(backupmenus)

        If menus.action = classmenu.menuaction.selected Then
            menuitemid = menus.item(menus.curpos).name
            Select Case menuitemid
                Case lang.names(6) 'Zero procedure
                    ' Zero and span run only after traceability details have been collected. If
                    ' that fails, nothing is started.
                    If collecttraceabilitydetails(5) Then
                        If msgpopup.showdialogicons(lang.names(6), lang.dialogsnext(274, 2), lang.keyrefs(16), 2, False, False, False, 25, 0, 0, 0) = DialogResult.OK Then
                            'read preset wavelength with autozero and autofilter
                            digipolfullread.Start(classThreadFullRead.readtypes.zero, True)
                            ' A non-zero quittomeasurementdisplay forces the exit branch below
                            ' after the zero read starts.
                            menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.all
                        End If
                    End If
                Case lang.names(7) 'Span recalibration procedure
                    If collecttraceabilitydetails(5) Then
                        'take over settings
                        methods.previousselected = methods.selected
                        ' When methods are used, method 1 is the working method for span. It gets
                        ' the selected method's temperature and resolution settings, and selection
                        ' switches to it. previousselected lets every cancel path switch back.
                        If methods.usemethods Then
                            methods.items(1).settemp = methods.items(methods.selected).settemp
                            methods.items(1).resol = methods.items(methods.selected).resol
                            methods.items(1).resoltemp = methods.items(methods.selected).resoltemp
                            methods.selected = 1
                        End If

                        ' The stored span aim is converted by the scale's consts(1) to give the
                        ' starting value offered to the operator.
                        numtrackbardouble = newcalib.returncalibwavelen(methods.items(methods.selected).wavelength).current_span_aim * scales.items(scales.findindex(methods.items(methods.selected).scale, True)).consts(1)
                        numdform = calcnumformat( _
                            scales.items(scales.findindex(methods.items(methods.selected).scale, True)).dform, _
                            methods.items(methods.selected).resol, _
                            1.33, _
                            1.58 _
                            )

                        numstring = lang.names(102) + " " + scales.items(scales.findindex(methods.items(methods.selected).scale, True)).id + " " + lang.names(90) + " " + tcs.items(tcs.findindex(methods.items(methods.selected).tc)).id

                        ' The entry is limited to -1040 to 1040.
                        numin.showdialoglimitedrange(lang.names(7), lang.dialogs(12), numtrackbardouble, numdform, numstring, True, True, True, -1040, 1040, True)

                        numin.note = ""

                        ' Only an entered value goes on. Any other outcome of either dialog puts
                        ' methods.selected back to previousselected.
                        If numin.action = classnumin.actionresults.entered Then
                            numstring = numin.value.ToString(dformToStringFormat(numin.dform))
                            numstring = LTrim(numstring)
                            message = New StringBuilder
                            message.AppendFormat(lang.dialogs(43), numstring, scales.items(scales.findindex(methods.items(methods.selected).scale, True)).id)
                            numstring = message.ToString
                            ' lang.dialogs(43) must contain "(". InStr is 1-based, so subtracting
                            ' 1 gives the 0-based index, and the line break goes just before the
                            ' first parenthesis. Without a "(", Substring(0, -1) throws.
                            numstring = (numstring.Substring(0, InStr(numstring, "(") - 1) + vbCrLf + numstring.Substring(InStr(numstring, "(") - 1))
                            If msgpopup.showdialog(lang.names(7), numstring, lang.keyrefs(16), 2, False, False, False, False, False, True) = DialogResult.OK Then
                                newcalib.returncalibwavelen(methods.items(methods.selected).wavelength).current_span_aim = numin.value
                                'save it
                                newcalib.returncalibwavelen(methods.items(methods.selected).wavelength).save(SQL.SQL_Connection, SQL.SQL_Command)
                                'setting measured readings
                                methods.zeromode = False
                                methods.spanmode = True
                                ' The stability, scans, resolution and wavelength of the
                                ' previously selected method are copied back into method 1 before
                                ' the span read starts.
                                If methods.usemethods Then
                                    'restore settings
                                    methods.items(1).stability.copy(methods.items(methods.previousselected).stability)
                                    methods.items(1).scans = methods.items(methods.previousselected).scans
                                    methods.items(1).resol = methods.items(methods.previousselected).resol
                                    methods.items(1).resoltemp = methods.items(methods.previousselected).resoltemp
                                    methods.items(1).wavelength = methods.items(methods.previousselected).wavelength
                                End If
                                'perform span measurement
                                digipolfullread.Start( _
                                    classThreadFullRead.readtypes.span, _
                                    True _
                                    )
                                menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.all
                            Else
                                'retore settings
                                methods.selected = methods.previousselected
                            End If
                        Else
                            'retore settings
                            methods.selected = methods.previousselected
                        End If

                    End If
                Case lang.names(8)
                    message = New StringBuilder
                    message.AppendFormat(lang.dialogsnext(277, 2), selectedwavelength.ToString)
                    If msgpopup.showdialogicons(lang.names(8), message.ToString(), lang.keyrefsmuli(New Integer() {18, 19}), 5, False, False, False, 25, 26, 0, 0) = DialogResult.OK Then
                        'RESTORES THE MOST RECENT CHANGES   
                        newcalib.returncalibwavelen(methods.items(methods.selected).wavelength).undo()
                        syslog.add(classsyslog.types.normal, "Calibration Undo performed.")
                    End If
                Case lang.names(9)
                    frmMenuCalibrationReport.ShowDialog()
                Case lang.names(187)
                    ' The frequency is limited to 0 to 255. It is written to storage only on
                    ' leaving the menu.
                    numin.showdialoglimitedrange(lang.names(187), lang.names(101), config.calib.warningfreq, 128, "", False, False, False, 0, 255, False)
                    If numin.action = classnumin.actionresults.entered Then warningfreqentered = True
            End Select
            menus.action = classmenu.menuaction.none
        ElseIf (menus.action = classmenu.menuaction.left) Or (menus.action = classmenu.menuaction.right) Then
            Select Case menus.item(menus.curpos).name
                Case lang.names(50)

            End Select
            menus.action = classmenu.menuaction.none
        End If


        ''Exit menu back to  a reading screen
        If (menus.action = classmenu.menuaction.quit) Or (menus.quittomeasurementdisplay <> 0) Then
            ' warningfreqentered records whether a reminder frequency was entered in this menu,
            ' whatever numeric dialog came last. The different() test against the
            ' backup taken at load decides whether anything is saved.
            If warningfreqentered Then
                If config.calib.different(backupconfigcalib) Then
                    config.calib.save(True)
                    syslog.add(classsyslog.types.normal, "Calibration warning frequency changed to " + config.calib.warningfreq.ToString + ".")
                End If
            End If
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If


        ''Default action: go back to the menu since no valid outputs were selected
        If menus.action <> classmenu.menuaction.quit Then
            ' When the menu stays open, the menu state backed up at the start of this routine is
            ' restored and redrawn.
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            Me.SetupMenuItems()

            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            'Display and start the timers
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            'restart exit idle
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' Update the display of the menu and quit buttons after the items are set
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        ' Item 4 is added after presetmenu, so it must stay after that call. count is then raised
        ' so the extra item is drawn and reachable by number keys.
        menus.presetmenu(presetmenuindex, init)
        menus.item(4).setup(lang.names(187), 1, "", 0)
        menus.count += 1
        globalheadericon = 11
        UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()

        ' While digipolfullread.stage is 1 to 6, zero and span are locked. Stage 0 and 7 or above
        ' leave them open.
        If (digipolfullread.stage > 0) And (digipolfullread.stage < 7) Then
            menus.item(0).flags = classmenu.flagreadonly
        Else
            menus.item(0).flags = 0
        End If

        ' Span copies zero's stage lock before the rights checks, so a missing ZERO right does not
        ' lock span. This copy must stay above the rights checks.
        menus.item(1).flags = menus.item(0).flags

        If (users.member(users.loggedin).rights And classusers.enumrights.ZERO) = 0 Then
            menus.item(0).flags = classmenu.flagreadonly
        End If

        If (users.member(users.loggedin).rights And classusers.enumrights.SPAN) = 0 Then
            menus.item(1).flags = classmenu.flagreadonly
        End If

        If autozero Then
            menus.item(1).flags = classmenu.flagreadonly
        End If

        Dim methodsetting As Integer
        ' The lock test reads method 1 when methods are used, the same method the span procedure
        ' switches to. Otherwise it reads method 0.
        If methods.usemethods Then
            methodsetting = 1
        Else
            methodsetting = 0
        End If
        ' Span is only offered for scale index 0 or 1, range 3, multi 1 and temperature
        ' compensation index 0 to 2. Any other setting locks it.
        If scales.findindex(methods.items(methodsetting).scale, True) > 1 Or _
            methods.items(methodsetting).range <> 3 Or _
            methods.items(methodsetting).multi <> 1 Or _
            tcs.findindex(methods.items(methodsetting).tc) > 2 Then
            menus.item(1).flags = classmenu.flagreadonly
        End If

        ' With no instrument handle, zero and span are locked whatever the rights are.
        If ftdi_pol_handle = 0 Then
            menus.item(0).flags = classmenu.flagreadonly
            menus.item(1).flags = classmenu.flagreadonly
        End If

        ' Undo is enabled only when the calibration of the wavelength chosen at load has an undo
        ' step.
        If newcalib.returncalibwavelen(selectedwavelength).undoavailable Then
            menus.item(2).flags = 0
        Else
            menus.item(2).flags = classmenu.flagreadonly
        End If

        ' A frequency of 0 shows lang.values(7). A frequency of 1 gets the lang.names(197) suffix,
        ' and 2 to 255 get lang.names(198). For example, 3 shows as "3" followed by
        ' lang.names(198).
        If config.calib.warningfreq = 0 Then
            menus.item(4).value = lang.values(7)
        ElseIf config.calib.warningfreq = 1 Then
            menus.item(4).value = config.calib.warningfreq.ToString + lang.names(197)
        Else
            menus.item(4).value = config.calib.warningfreq.ToString + lang.names(198)
        End If
        ' The SPAN right also controls the reminder frequency item: flags 1 with the right, 5
        ' without it.
        If (users.member(users.loggedin).rights And classusers.enumrights.SPAN) Then
            menus.item(4).flags = 1
        Else
            menus.item(4).flags = 5
        End If

    End Sub

    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        Dim buttonid As Integer = menus.buttonid(sender)

        menus.kickIdleExit(timerIdleExit)
        noclickevent = False

        If (buttonid >= 0) And (buttonid <> 99) Then
            ' A touch on the value area acts at once on mouse down, and noclickevent then
            ' suppresses the Click.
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

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim buttonid As Integer = menus.buttonid(sender)
        ' The idle timer is restarted only for menu items. Quit and home leave it stopped.
        timerIdleExit.Enabled = False

        If (buttonid >= 0) And (buttonid <> 99) Then
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(timerIdleExit)
        ElseIf buttonid = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

    ''' <summary>
    '''  picbox is released after if is touched or if it is clicked or use the keyboard
    ''' At the release of the mouse button, the picture box is restaured to its origianl (up) look.
    ''' Depending on what was selected, different actions happen here, in MenuActions
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        ' When MouseDown already ran MenuActions because the value area was touched, the Click
        ' that follows is ignored so the action does not run twice.
        If noclickevent Then Exit Sub
        Dim buttonid As Integer = menus.buttonid(sender)

        If buttonid = -1 Then
            menus.action = classmenu.menuaction.quit
        ElseIf buttonid = -2 Then 'Main screen button -> Home -> go to start screen
            menus.action = classmenu.menuaction.quit
            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        ElseIf buttonid = 99 Then
            menus.curpos = 0
            menus.action = classmenu.menuaction.none
        Else  'A menu item gets selected
            menus.curpos = buttonid
            menus.action = classmenu.menuaction.selected
        End If

        If Not buttonid = 99 Then MenuActions()

    End Sub


    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap

    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyDown is raised by the form, so the sender is the same on every auto-repeat. Repeats
        ' are dropped until KeyUp clears lastkeydownobject.
        If lastkeydownobject Is sender Then
            'get outta here
            Exit Sub
        Else
            lastkeydownobject = sender
        End If


        timerIdleExit.Enabled = False
        showcursor = True


        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    ' Escape only gives Home or Quit its pressed look here. The matching KeyUp
                    ' performs the click. Shift selects Home.
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case Keys.D1 To Keys.D9
                ' D1 to D9 map to positions 0 to 8. For example, with 5 items, D3 passes (3 <= 5)
                ' and selects position 2. KeyDown only highlights the item; KeyUp runs it.
                If (e.KeyCode - Keys.D0) <= menus.count Then
                    menus.curpos = CInt(e.KeyCode - Keys.D1)
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select
    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim event_mousedown As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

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
                ' Enter runs the current item only when it is not read-only.
                If (menus.item(menus.curpos).flags And classmenu.flagreadonly) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                ' Left and right act only on items with flag bit 2 set that are not read-only.
                If ((menus.item(menus.curpos).flags And 2) <> 0) And Not ((menus.item(menus.curpos).flags And classmenu.flagreadonly) <> 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Right
                If ((menus.item(menus.curpos).flags And 2) <> 0) And Not ((menus.item(menus.curpos).flags And classmenu.flagreadonly) <> 0) Then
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

                ''Checks if  a number has been pressed for directly selecting the position
            Case Keys.D0 To Keys.D9
                If (e.KeyCode - Keys.D0 <= menus.count) And Not ((menus.item(menus.curpos).flags And classmenu.flagreadonly) <> 0) Then
                    MenuActions()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' An idle timeout behaves like a Home press. noclickevent is cleared so the simulated click is
    ''' not skipped.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub


#End Region


End Class
