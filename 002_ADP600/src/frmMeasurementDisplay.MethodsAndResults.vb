' Lets the measurement screen change or edit the reading method, redraw the result source box,
' save or print a finished result, and send it out in LIMS form. modemethodselected is the entry
' point for a method change. It takes a copy of the selected method and calls formLeaving to stop
' the screen's timers. It then gets a user (one already logged in, an automatic login by disabling
' pin, or a login prompt) and runs methodSelection or the single-method setup dialog. At the end
' it compares against the copy, clears and redraws only if something changed, and calls
' formReturning to restart the timers. methodSelection, methodselectedtoedit and the screen share
' the methods, result, alist, users and menus.quittomeasurementdisplay state. saveorprintresult
' picks its outputs from config.record.mode and finishes with outputlimsresult.
Option Strict Off
Option Explicit On

Imports ADP600.classusers
Imports ADP600.modpolarimeter
Imports ADP600.classalist
Imports ADP600.classmethods
Imports ADP600.outputdevicecode
Imports ADP600.About
Imports ADP600.serial
Imports System.Drawing
Imports System.Drawing.Imaging
Imports ADP600.colourandconnect
Imports ADP600.globals
Imports ADP600.classmenu

Partial Public Class frmMeasurementDisplay
    Inherits System.Windows.Forms.Form


#Region "Method Selection"
    ''' <summary>
    ''' Fills the shared alist with the methods the user may pick and shows either the list dialog
    ''' or the numeric entry dialog. It repeats while the dialog returns held, which is how a
    ''' press-and-hold edit returns to the list. With usemethods at 0 it opens method 0 straight in
    ''' the setup dialog instead.
    ''' </summary>
    Private Sub methodSelection()
        Dim selectionmade As Boolean = True
        Dim originalmodeselection As Single
        Dim currentmethod As Byte
        originalmodeselection = methods.items(methods.selected).settemp
        ' The index from before the dialog is kept so a changed selection can be detected
        ' afterwards and its resolution copied when index 1 is chosen.
        currentmethod = methods.selected
        If methods.usemethods <> 0 Then
            Do
                With alist
                    .title = lang.dialogs(79)
                    .curpos = 0
                    .items.Clear()
                    .action = actionresult.none
                    ' The start index is hidenom times two, so with hidenom at 1 the list starts
                    ' at index 2 and indexes 0 and 1 are never offered.
                    For i = 0 + (methods.hidenom * 2) To methods.items.Count - 1 ' skips the first two methods if hidenom mode is on.
                        ' Inactive methods are listed only for users whose protection level is
                        ' below 4. Everyone else sees active methods only.
                        If methods.items(i).active <> 0 Or users.protectionlevel < 4 Then
                            .items.Add(New classitem(methods.items(i).name, buttoncolouropt, 17))
                            With CType(.items(.items.Count - 1), classitem)
                                .idbitmap = methods.items(i).idbitmap
                                ' curpos is a list position, not a method index, so it is taken
                                ' from the item count just after the add. This opens the dialog on
                                ' the current method even when earlier methods were skipped.
                                If methods.selectedmethod.name = methods.items(i).name Then alist.curpos = alist.items.Count - 1
                            End With
                        End If
                    Next
                End With
                ' A selectmeth of 0 shows the list and any other value shows numeric entry. Both
                ' dialogs report back through alist.action and alist.curpos.
                If methods.selectmeth = 0 Then
                    'List method selection
                    alist.allowhold = 1
                    ' allowhold lets a press-and-hold return actionresult.held. It is reset right
                    ' after the dialog so other users of the shared alist do not accept holds.
                    alist.showprevcurpos = True
                    frm_UIListDialog.ShowDialog()
                    alist.allowhold = 0
                Else
                    'Numerical method selection
                    frm_UIMethodNumEntry.ShowDialog()
                End If
                'Check return result
                If (alist.action <> actionresult.quit) Then
                    If alist.action = actionresult.selected Then 'selected
                        ' The chosen entry is mapped back to a method index by its text, because
                        ' list positions no longer match indexes once hidden or inactive methods
                        ' are skipped.
                        methods.selected = methods.returnmethodindex(alist.items(alist.curpos).ToString)
                        If currentmethod <> methods.selected Then
                            ' Setting saved to False marks the displayed result as not saved once
                            ' the method has changed.
                            result.saved = False 'to get user to re-save measurement
                            ' SELECTED MOD: 01/06/2011
                            If methods.selected = 1 Then ' for span method copy previous resolution selection
                                ' When index 1 becomes selected, resol and resoltemp are copied
                                ' from the method selected before the dialog.
                                methods.selectedmethod.resol = methods.items(currentmethod).resol
                                methods.selectedmethod.resoltemp = methods.items(currentmethod).resoltemp
                            End If
                            ' SELECTED MOD: END
                        End If
                    ElseIf alist.action = actionresult.held Then
                        ' The header shows the danger colour while the edit screen is open and
                        ' returns to warning afterwards, the colour modemethodselected set before
                        ' calling this routine.
                        globalheadercolour = COLOUR_HEADER_DANGER
                        Me.updateHeader()

                        ' With allowlogin False, methodselectedtoedit still prompts when nobody is
                        ' logged in. When it authorises an edit it sets alist.action back to held,
                        ' so Loop Until shows the list again.
                        methodselectedtoedit(alist.items(alist.curpos).ToString, False) ' calls method edit screen with user logged in
                        globalheadercolour = COLOUR_HEADER_WARNING
                    End If
                End If
                ' A quit request raised inside a dialog forces action to quit, which ends the loop
                ' whatever was chosen.
                If menus.quittomeasurementdisplay Then alist.action = actionresult.quit
            Loop Until alist.action <> actionresult.held
        Else
            ' With methods unused there is no list, and the setup dialog works on methodtoedit,
            ' set here from item 0.
            methodtoedit = methods.items(0)
            frmMenuSetupMethodItem.titletype = 0
            frmMenuSetupMethodItem.allowdelete = False
            frmMenuSetupMethodItem.allowadvanced = True
            frmMenuSetupMethodItem.ShowDialog()
        End If
    End Sub
    ''' <summary>
    ''' Index 1 is never offered in the list while hidenom is on (the list starts at 2), so that
    ''' selection is replaced by previousselected. The default method is used if that index fails
    ''' validation. The result is cleared because it belongs to the other method.
    ''' </summary>
    Private Sub autodeselectspanmethod()
        If methods.selected = 1 And methods.hidenom Then
            'If spanmethod is autoselected, ensure we switch back to the previous method selection if hidenom switched mid reading
            methods.selected = methods.previousselected
            If Not validateselectedmethod() Then methods.initselectedmethod() ' initialise to default method if selected is out of range
            result.clear()
        End If
    End Sub
    '
    Private Sub modemethodselected()
        ' If the mode/method Is touched, sort out what happens
        Dim originalmeth As classmethod
        Dim orig As Integer, allowlogin As Boolean
        Dim itemtype(1) As String
        Dim caption As String
        orig = methods.selected
        itemtype(0) = "Mode"
        itemtype(1) = "Method"
        ' usemethods indexes the array, giving "Mode" for 0 and "Method" for 1. The caption is
        ' used only in the insufficient-rights message.
        caption = itemtype(methods.usemethods)
        allowlogin = True
        ' A fresh classmethod receives a copy of the current method further down, so the end of
        ' the routine can tell whether anything was edited.
        originalmeth = New classmethod
        ' no need to login if there are no active methods in method select mode with hidenom on
        If methods.usemethods Then
            If methods.hidenom Then
                ' When methods are in use, hidenom is on and no method is active, allowlogin goes
                ' False and the routine does nothing further.
                If methods.noofactivemethods = 0 Then allowlogin = False
            End If
        End If
        If allowlogin Then
            ' The routine also leaves when a full read has begun but has not yet reached the
            ' zerotubeleft stage. The check compares enum ordinals, so idle or any later stage
            ' carries on. It runs before formLeaving, so no timers are left stopped.
            If digipolfullread.stage <> classThreadFullRead.stages.idle AndAlso digipolfullread.stage < classThreadFullRead.stages.zerotubeleft Then Exit Sub
        End If
        If allowlogin Then ' if valid user then allow to change contents of method
            methods.items(methods.selected).copycontents(originalmeth)
            ' formLeaving stops the screen timers before any dialog opens. formReturning at the
            ' end restarts them.
            formLeaving()
            setupheadercolours(COLOUR_HEADER_WARNING)
            Call autodeselectspanmethod()
            If users.loggedin Then
                ' Rights are a bit mask, and only users whose mask includes CHANGEMETHOD may pick
                ' or edit methods.
                If users.member(users.loggedin).rights And enumrights.CHANGEMETHOD Then ' If valid user and has rights allow to change contents of method
                    If methods.usemethods Then
                        Call Me.methodSelection()
                    Else
                        methods.copycontents(methods.items(0), methodtoedit)
                        frmMenuSetupMethodItem.allowdelete = False
                        frmMenuSetupMethodItem.allowadvanced = True
                        frmMenuSetupMethodItem.titletype = 0
                        frmMenuSetupMethodItem.ShowDialog()
                        If methodtoedit.different(methods.items(methods.findindex(methodtoedit.name)), False, True) = True Then
                            methods.edit(methodtoedit, methods.findindex(methodtoedit.name))
                        End If
                    End If
                Else
                    Call logininsuffientrights(caption)
                End If ' if user and has rights
            Else
                'Log in automatically if the login or high intensity user carries the disabling pin
                If users.member(2).pin = users.disablingpin Or users.member(4).pin = users.disablingpin Then
                    ' If user 2 or user 4 carries the disabling pin, that user is logged in
                    ' without a prompt, with user 2 taking precedence. The user is logged out
                    ' again after the edit.
                    If users.member(2).pin = users.disablingpin Then
                        users.loggedin = 2
                    Else
                        users.loggedin = 4
                    End If

                    Call updateHeader()
                    If methods.usemethods Then
                        Call methodSelection()
                    Else
                        methods.copycontents(methods.items(0), methodtoedit)
                        frmMenuSetupMethodItem.allowdelete = False
                        frmMenuSetupMethodItem.allowadvanced = True
                        frmMenuSetupMethodItem.titletype = 0
                        frmMenuSetupMethodItem.ShowDialog()
                        If methodtoedit.different(methods.items(methods.findindex(methodtoedit.name)), False, True) = True Then
                            methods.edit(methodtoedit, methods.findindex(methodtoedit.name))
                            ' On this path and the login-prompt path, a changed single method is
                            ' also recorded in the syslog.
                            syslog.add(classsyslog.types.ReadingConfiguration, "Reading configuration altered. (" & methodtoedit.summary & ")")
                        End If

                    End If
                    users.logoutuser()
                    updateHeader()
                Else

                    ' The login prompt title depends on whether methods or modes are in use.
                    ' allowlogin now holds the login result.
                    If methods.usemethods Then allowlogin = users.login(lang.names(169)) Else allowlogin = users.login(lang.dialogs(156))
                    If allowlogin And users.loggedin <> 0 Then
                        ' Save users name and display in identification box
                        Call updateHeader()
                        If users.member(users.loggedin).rights And enumrights.CHANGEMETHOD Then
                            If methods.usemethods Then
                                Call Me.methodSelection()
                            Else
                                methods.copycontents(methods.items(0), methodtoedit)
                                frmMenuSetupMethodItem.allowdelete = False
                                frmMenuSetupMethodItem.allowadvanced = True
                                frmMenuSetupMethodItem.titletype = 0
                                frmMenuSetupMethodItem.ShowDialog()
                                If methodtoedit.different(methods.items(methods.findindex(methodtoedit.name)), False, True) = True Then
                                    methods.edit(methodtoedit, methods.findindex(methodtoedit.name))
                                    syslog.add(classsyslog.types.ReadingConfiguration, "Reading configuration altered. (" & methodtoedit.summary & ")")
                                End If
                            End If
                        Else
                            Call logininsuffientrights(caption)
                        End If
                    End If
                End If

            End If

            ' And binds tighter than Or here, so logout happens when cfrenabled is 0, or when
            ' someone is logged in and keeploggedin is 0.
            If instrument.cfrenabled = 0 Or users.loggedin <> 0 And users.keeploggedin = 0 Then users.logoutuser()

            ' An unchanged index with contents equal to the copy jumps to skip, leaving the
            ' result, statistics and drawing untouched. Any other outcome clears and rebuilds
            ' them.
            If methods.selected = orig Then If originalmeth.different(methods.items(methods.selected), False, True) = False Then GoTo skip

            result.clear()
            methods.zeromode = False
            optics.statresults.count = 0
            ' When index 1 ends up selected, its settemp is set to the settemp of the method that
            ' was selected on entry.
            If methods.selected = 1 Then methods.items(1).settemp = originalmeth.settemp
            updateRCPButton(1, 0)
            Call setupModeMethodObjects()
            Call setupheadercolours(COLOUR_HEADER_SUCCESS)
            ' The common measurement items are redrawn onto bmMeasurement through a temporary
            ' Graphics, which is disposed straight after.
            Dim gr As Graphics = Graphics.FromImage(Me.bmMeasurement)
            Call drawMeasDispCommonItems(gr, False)
            gr.Dispose()
skip:

            Call updateHeader()
            formReturning()
        End If ' user returns
    End Sub

    ''' <summary>
    ''' Opens the setup dialog for the named method when the current user may edit it. A user who is
    ''' already logged in with EDITMETHOD rights is authorised at once. Otherwise, when login is
    ''' allowed (always the case with nobody logged in), a disabling pin on user 2 authorises
    ''' directly, and anyone else gets a login prompt. All remaining cases show the rights message.
    ''' </summary>
    Private Sub methodselectedtoedit(ByVal nameofmethodselected As String, ByVal allowlogin As Boolean)
        Dim authorise As Boolean, changed As Boolean
        Dim buttonlogged As Boolean
        changed = True
        authorise = False
        buttonlogged = False
        If users.loggedin = 0 Then allowlogin = True
        If (users.loggedin <> 0 And users.member(users.loggedin).rights And enumrights.EDITMETHOD) Then
            authorise = True
        ElseIf allowlogin Then
            If users.member(2).pin <> users.disablingpin Then
                frm_UIPasswordEntry.buttonheld = True
                Dim loginok As Boolean
                Dim title As String = lang.names(138) & nameofmethodselected
                ' The prompt title is the label followed by the method name, shortened with "..."
                ' by trimstring to fit 250 in the ftmenuvalue font.
                trimstring(gform, ftmenuvalue, title, "...", 250)
                loginok = users.login(title)
                updateHeader()
                If loginok Then
                    If users.member(users.loggedin).rights And enumrights.EDITMETHOD Then
                        authorise = True
                        ' buttonlogged records that the login happened here. The setup dialog is
                        ' then given buttonheld as its inverse.
                        buttonlogged = True
                    Else
                        msgpopup.showdialog(lang.dialogs(9), lang.dialogs(128) & lang.dialogs(129), "", 3, False, False, False, False, False, True)
                    End If
                End If
            Else
                authorise = True
            End If
        Else
            msgpopup.showdialog(lang.dialogs(9), lang.dialogs(128) & lang.dialogs(129), "", 3, False, False, False, False, False, True)
        End If
        If authorise Then
            methods.copycontents(methods.items(methods.findindex(nameofmethodselected)), methodtoedit)
            frmMenuSetupMethodItem.titletype = 2
            frmMenuSetupMethodItem.allowdelete = False
            frmMenuSetupMethodItem.allowadvanced = True
            frmMenuSetupMethodItem.buttonheld = Not buttonlogged
            ' Selection moves to the method being edited before the dialog opens, whether or not
            ' anything is changed.
            methods.selected = methods.findindex(nameofmethodselected)
            frmMenuSetupMethodItem.ShowDialog()
            frmMenuSetupMethodItem.buttonheld = False
            ' The stored method is looked up again by name, and it is overwritten and logged only
            ' when the edited copy differs.
            If methodtoedit.different(methods.items(methods.findindex(methodtoedit.name)), False, True) = True Then
                methods.edit(methodtoedit, methods.findindex(methodtoedit.name))
                syslog.add(classsyslog.types.ReadingConfiguration, "Method " & methodtoedit.name & " altered. (" & methodtoedit.summary & ")")
            End If
            ' Returning held keeps methodSelection's loop showing the list after the edit, unless
            ' a quit to the measurement display was requested.
            If menus.quittomeasurementdisplay = 0 Then alist.action = actionresult.held
            changed = False
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Applies the header colour and picks the matching header icon index. ToArgb compares only the
    ''' colour value, so a colour that matches none of the five constants gets icon 0.
    ''' </summary>
    Private Sub setupheadercolours(ByVal headercolour As Color)
        setupuiheadercolours(headercolour)
        If headercolour.ToArgb = COLOUR_HEADER_DANGER.ToArgb Then
            globalheadericon = 1
        ElseIf headercolour.ToArgb = COLOUR_HEADER_WARNING.ToArgb Then
            globalheadericon = 31
        ElseIf headercolour.ToArgb = COLOUR_HEADER_PURPLE.ToArgb Then
            globalheadericon = 5
        ElseIf headercolour.ToArgb = COLOUR_HEADER_SUCCESS.ToArgb Then
            globalheadericon = 30
        ElseIf headercolour.ToArgb = COLOUR_HEADER_BROWN.ToArgb Then
            globalheadericon = 34
        Else
            globalheadericon = 0
        End If
    End Sub

#Region "Result Picbox Handling"

    ''' <summary>
    ''' Pressing the source box redraws it from the current result state.
    ''' </summary>
    Private Sub picSource_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSource.MouseDown
        UpdateSource()
    End Sub

    Private Sub picSource_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picSource.Paint

    End Sub

    Private Delegate Sub UpdateDelegateSource()

    ''' <summary>
    ''' May be called from another thread. In that case Invoke reruns it on the form's thread before
    ''' any drawing or control access happens.
    ''' </summary>
    Public Sub UpdateSource()
        Dim splitdatenum As String = ""

        If Me.InvokeRequired Then
            Me.Invoke(New UpdateDelegateSource(AddressOf UpdateSource))
        Else
            ' A new bitmap the size of the box is drawn each time and handed to menus.showimage
            ' for display.
            Dim bmp As Image = New Bitmap(picSource.Width, picSource.Height)
            Dim gr As Graphics = Graphics.FromImage(bmp)
            Dim currentdisplay As classresult
            ' A saved result (saved 1 or 2) is shown first. While a measurement status runs from 1
            ' to 5, the in-progress newrip is shown. Otherwise a blank result of seven zeros with
            ' "-" texts is built for the selected method.
            If (result.saved = 1 Or result.saved = 2) Then
                currentdisplay = result
            ElseIf digipolmeasure.status <> 0 And digipolmeasure.status < 6 Then
                currentdisplay = newrip
            Else
                currentdisplay = New classresult(methods.items(methods.selected), New Double() {0, 0, 0, 0, 0, 0, 0}, "-", "-")
            End If
            gr.Clear(settingsareabackcolour)
            drawsourcedata(gr, currentdisplay, 0)
            gr.Dispose()
            menus.showimage(picSource, bmp)
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Outputs the current result according to config.record.mode. Modes 1 and 3 print or write a
    ''' PDF, 2 and 3 save to the database, and 4 opens the statistics screen. Every mode except 4
    ''' and 5 shows the saving popup and writes LIMS output when a format is set.
    ''' </summary>
    Private Sub saveorprintresult()
        Dim cancelled As Boolean
        Dim prnpos As Date
        Dim result_count As Integer
        Dim expl As String
        Dim tempMD5Hash() As Byte

        prnpos = Now()
        cancelled = False
        If config.record.mode = 2 Then
            expl = lang.dialogs(24)
        ElseIf config.record.mode = 3 Then
            expl = lang.dialogs(25)
        Else
            expl = lang.dialogs(23)
        End If
        ' saved is set to 2 before any output, so UpdateSource draws this result from now on.
        result.saved = 2
        If config.record.mode = 2 Or config.record.mode = 3 Then
            result_count = result.noofsavedresults(False, "", "")
            ' Below MAXSAVEDRESULTS the popup text shows the next count, so 41 stored results give
            ' "(42)". At the limit a message is shown and cancelled blocks only the database save,
            ' while printing in mode 3 still goes ahead.
            If result_count < MAXSAVEDRESULTS Then
                expl = expl & " (" & (result_count + 1).ToString & ")"
            Else
                msgpopup.showdialog(lang.dialogs(9), lang.dialogs(493), "", 9, False, False, False, False, False, True)
                cancelled = True
            End If
        End If

        ' Show discreet indication of above on top of sav.. buttons on bottomright of screen.
        If config.record.mode <> 4 And config.record.mode <> 5 Then
            ' The popup stays visible while the outputs run and is hidden at the end of the
            ' routine.
            drawPopupPicBox(picPopup, expl, ftmenubutton)
            picPopup.Visible = True
        End If
        ' If print out or printer then print out result
        If config.record.mode = 1 Or config.record.mode = 3 Then
            ' Printer type 3 writes a PDF named from the result's time and batch. When the MD5 of
            ' the file can be computed and written, the file and hash are logged. Other printer
            ' types print directly.
            If config.record.printer = 3 Then
                If pdfoutput.createsingle(result, "", pdfoutput.createfilename(result.average.datenum, result.batch)) Then
                    ' MD5 digests are 16 bytes, hence the 16-byte buffer.
                    tempMD5Hash = New Byte(15) {}
                    If Md5HashCalcAndWriteFile(pdfoutput.path & pdfoutput.filename, tempMD5Hash) Then
                        syslog.add(classsyslog.types.FileCreated, result.loggedinuser, "Result PDF created (File " & pdfoutput.filename & ", MD5 " & Md5HashFormat(tempMD5Hash) & ")")
                    End If
                End If
            Else
                result.printresult(config.record.printer, config.record.printeripaddress)
            End If
        End If

        ' Store result in measurement log in database
        If (config.record.mode = 2 Or config.record.mode = 3) And cancelled = False Then
            result.savetodatabase()
        End If
        ' Move directly to print statistics screen if config.record.mode set to display stats
        If config.record.mode = 4 Then
            frmPrintStatistics.newresult = True
            frmPrintStatistics.ShowDialog()
            ' If the user asks for the next result from the statistics screen, a new reading
            ' starts through the read button's handler.
            If frmPrintStatistics.nextresult Then Call picButRead_MouseUp(Nothing, Nothing)
        End If
        ' Output/append result to LIMS file in correct format for remote PC software.
        If config.record.mode <> 5 And config.record.mode <> 4 Then
            If config.record.limsformat Then
                Me.outputlimsresult()
            End If
        End If
        ' remove discreet indication on last save button touched
        picPopup.Visible = False
    End Sub

#Region "Timers"

    Private Sub picHeader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picHeader.Click
        ' Allow user to lock instrument by clicking on user name in header.
        If users.loggedin Then
            ' The flag shows the logout message until the 2000 ms timer clears it.
            showuserlogoutmessage = True
            users.logoutuser() ' ensures user is properly logged out and lamp goes out
            ' no need to update lamp status for main screen here as it is handled by timerhalfsec timer
            Call updateHeader()
            ' Display status message for 2 seconds
            timerLogoutMessage.Interval = 2000
            timerLogoutMessage.Enabled = True
        End If
    End Sub

    Private Sub timerLogoutMessage_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerLogoutMessage.Tick
        ' Timer handles display of logout password required message after user pushes lock on screen
        timerLogoutMessage.Enabled = False
        showuserlogoutmessage = False
    End Sub

#End Region

#Region "Home/Away setup"

    ''' <summary>
    ''' Marks the screen as away and stops the half-second and screensaver timers. The measure
    ''' display timer is stopped only if it was running, and that fact is remembered so
    ''' formReturning restarts it only in that case.
    ''' </summary>
    Public Sub formLeaving()
        formAway = True
        formHome = Not formAway
        menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no
        timerHalfSecond.Enabled = False
        timerScreensaver.Enabled = False
        If timerUpdateMeasureDisplay.Enabled = True Then
            timerUpdateMeasureDisplay.Enabled = False
            formAwayRestartUpdateStatusAnim = True
        End If
    End Sub

    ''' <summary>
    ''' Restores the screen after a dialog: it flushes stale RFID input, sets autozero flags when
    ''' temperature or wavelength changed, rebuilds the mode/method objects and header, redraws, and
    ''' runs the update ticks once directly before re-enabling the timers.
    ''' </summary>
    Public Sub formReturning()
        formAway = False
        formHome = Not formAway
        ' Clear any incoming rubbish data after leaving the menu system so no invalid data commands remain if the lamp is turned off in a different menu area
        ftdi.PurgeRFID(ftdi_rfid_handle)
        ' Performs a new autozero if user changes temperature significantly on refreshing this screen (full screen!)
        ' If returning from another method menu or screen, there is no need to rezero lamp when == as nothing has changed.
        If config.service.autocalib Then
            If methods.items(methods.selected).name <> "span" Then ' Handle change in temperature
                ' Both temperatures are compared at two decimals, so 20.004 against a setpoint of
                ' 20.0 rounds to 20.00 on both sides and requests no zero.
                If Math.Round(methods.items(methods.selected).settemp, 2) <> Math.Round(digitec.setpoint, 2) Then
                    ' Clears the value-4 bit and sets the value-2 bit, so an autozero of 4 becomes
                    ' 2 and 0 becomes 2.
                    optics.autozero = (optics.autozero And Not 4) Or 2
                End If

                ' With wavelength homing enabled, a wavelength differing from digipol.lastwavelen
                ' sets the value-4 bit and a matching one clears it. A value-2 bit set just above
                ' is kept, so both changes together give 6.
                If config.service.homeonwavelenchange Then ' If the lamp wavelength has changed just rezero on return
                    If methods.items(methods.selected).wavelength <> digipol.lastwavelen Then
                        optics.autozero = (optics.autozero And Not 4) Or 4
                    Else
                        optics.autozero = (optics.autozero And Not 4)

                    End If
                End If

            End If
        End If
        ' The quit request is cleared again so a request raised inside a dialog does not carry
        ' over to the next one.
        menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no
        Call setupModeMethodObjects()
        Call setupheadercolours(COLOUR_HEADER_SUCCESS)
        drawHeaderPeltierData(headerinfographic)
        timerUpdateHeader_Tick(Nothing, Nothing)
        ' Although lamponwatchdog is started if necessary when leaving this screen in timerhalfsec it needs to be
        ' Re-set to prevent case of lampstatus true but lampsonwatchdog variable = false
        If digipol.lampstatus = 1 Then digipol.lamponwatchdog = Now
        Call drawMeasurement()
        ondisplay = ondisplayopts.blank
        ' Calling the tick directly after setting ondisplay to blank updates the display now
        ' rather than after the timer interval.
        Call timerUpdateMeasureDisplay_Tick(Nothing, Nothing)
        timerHalfSecond.Enabled = True
        If formAwayRestartUpdateStatusAnim Then timerUpdateMeasureDisplay.Enabled = True
        kickScreensaverTimer()
    End Sub
#End Region

#Region "Toolstrip Methods"
    ''' <summary>
    ''' Prompts for eqconsts(3) in the range 0.0001 to 1500, starting from the method's value, and
    ''' stores it in the result. For scale equation 107 it also asks for eqconsts(4) from 0 to
    ''' 99.9999. It returns False when either prompt is not entered, though an entered eqconsts(3)
    ''' stays stored.
    ''' </summary>
    Public Function specificrotationdata() As Boolean
        numin.showdialoglimitedrange(lang.names(190), lang.names(191), methods.items(methods.selected).eqconsts(3), 128, "", True, False, True, 0.0001, 1500, False)
        If numin.action = classnumin.actionresults.entered Then
            result.eqconsts(3) = numin.value
            Select Case methods.items(methods.selected).scaleequation
                Case 107
                    numin.showdialoglimitedrange(lang.names(190), lang.names(309), methods.items(methods.selected).eqconsts(4), 128, "", True, False, True, 0, 99.9999, False)
                    If numin.action = classnumin.actionresults.entered Then
                        result.eqconsts(4) = numin.value
                        specificrotationdata = True
                    Else
                        specificrotationdata = False
                    End If
                Case Else
                    specificrotationdata = True
            End Select
        Else
            specificrotationdata = False
        End If
    End Function

    ''' <summary>
    ''' Same prompt and range as the first specificrotationdata prompt, storing eqconsts(3) and
    ''' returning True only when a value was entered.
    ''' </summary>
    Public Function perinvsucrosedata() As Boolean
        ' Concentration (%w/v)
        numin.showdialoglimitedrange(lang.names(185), lang.names(184) & ":", methods.items(methods.selected).eqconsts(3), 128, "", True, False, True, 0.0001, 1500, False)
        If numin.action = classnumin.actionresults.entered Then
            result.eqconsts(3) = numin.value
            perinvsucrosedata = True
        Else
            perinvsucrosedata = False
        End If
    End Function

    ''' <summary>
    ''' Same pattern as perinvsucrosedata with a different title. eqconsts(3) changes only when a
    ''' value is entered.
    ''' </summary>
    Public Function percentchangedata() As Boolean
        numin.showdialoglimitedrange(lang.names(186), lang.names(184) & ":", methods.items(methods.selected).eqconsts(3), 128, "", True, False, True, 0.0001, 1500, False)
        If numin.action = classnumin.actionresults.entered Then
            result.eqconsts(3) = numin.value
            percentchangedata = True
        Else
            percentchangedata = False
        End If
    End Function

    ''' <summary>
    ''' Prompts for eqconsts(2) from -36000 to 36000, a wider and signed range unlike the other
    ''' prompts, and stores it only when entered.
    ''' </summary>
    Public Function concdata() As Boolean
        numin.showdialoglimitedrange(lang.names(192), lang.names(193), methods.items(methods.selected).eqconsts(2), 128, "", True, False, True, -36000, 36000, True)
        If numin.action = classnumin.actionresults.entered Then
            result.eqconsts(2) = numin.value
            concdata = True
        Else
            concdata = False
        End If
    End Function

    ''' <summary>
    ''' With an RFM port configured, the data comes from frmCollectRFMData and counts only on OK.
    ''' Otherwise eqconsts(3) is prompted for in the range 0.01 to 100.
    ''' </summary>
    Public Function puritydata() As Boolean
        If config.read.rfmport Then
            Return frmCollectRFMData.ShowDialog = DialogResult.OK
        Else
            numin.showdialoglimitedrange(lang.names(194), lang.names(188), methods.items(methods.selected).eqconsts(3), 128, "", True, False, False, 0.01, 100, False)
            If numin.action = classnumin.actionresults.entered Then
                result.eqconsts(3) = numin.value
                puritydata = True
            Else
                puritydata = False
            End If
        End If
    End Function

#End Region

    ''' <summary>
    ''' Builds the result as CSV plus CR/LF (limsformat 1) or XML (limsformat 2), otherwise empty.
    ''' limsdest 0 writes it to ComPort1, 1 broadcasts it by UDP, 2 writes to a USB disk and higher
    ''' values write to the fixed SDMemory path. filename receives the written file path. Serial and
    ''' UDP always return True.
    ''' </summary>
    Public Function outputlimsresult(Optional ByRef filename As String = "") As Boolean
        Dim output As String
        Dim success As Boolean
        Dim reading As String = formatreading(result.average.reading, result.average.numformat)
        output = ""
        success = True
        If config.record.limsformat = 1 Then
            output = result.outputcsv(False, config.record.limsoutputfields)
            output += vbCrLf
        ElseIf config.record.limsformat = 2 Then
            output = result.outputxml()
        End If
        If config.record.limsdest = 0 Then
            ComPort1.Write(output)
        ElseIf config.record.limsdest = 1 Then
            ' Broadcast result over the local network
            Dim broadcastbytes() As Byte = New Byte() {255, 255, 255, 255}
            Dim broadcastaddress As New System.Net.IPAddress(broadcastbytes)
            Dim udp As New System.Net.Sockets.UdpClient()
            ' Connect only sets the default endpoint for Send. ASCII encoding turns any non-ASCII
            ' character into "?".
            udp.Connect(broadcastaddress, 11000)
            Dim sendbytes() As Byte = System.Text.Encoding.ASCII.GetBytes(output)
            udp.Send(sendbytes, sendbytes.Length)
            udp.Close()
        ElseIf config.record.limsdest >= 2 Then
            Dim path As String = ""
            If config.record.limsdest = 2 Then
                ' Retries until exactly one USB disk name is found. Each failed attempt shows a
                ' prompt, and any answer other than 1 stops with success False.
                Do While Not usbdisk.singleusbdiskname(path) And success
                    If msgpopup.showdialog(lang.names(214), lang.dialogsnext(514, 1), lang.keyrefsmuli(New Integer() {24}), 7, False, False, False, False, False, True) <> 1 Then
                        success = False
                    End If
                Loop
                If success Then
                    path &= "\"
                    Try
                        ' Files go into a folder named after the instrument serial number, created
                        ' if missing. Any IO error sets success False.
                        If Not System.IO.Directory.Exists(path & instrument.serialno) Then
                            System.IO.Directory.CreateDirectory(path & instrument.serialno)
                        End If
                        path = path & instrument.serialno & "\"
                    Catch ex As Exception
                        success = False
                    End Try
                End If
            Else
                path = "\SDMemory\ADP600\User\"
            End If
            If success And path <> "" Then
                Dim extension As String = "csv"
                If config.record.limsformat = 2 Then extension = "xml"
                Try
                    If Not System.IO.Directory.Exists(path & "LIMS Data") Then
                        System.IO.Directory.CreateDirectory(path & "LIMS Data")
                    End If
                    ' The file name is the result timestamp as yyyyMMddHHmmss. The writer appends,
                    ' so two results with the same second share one file.
                    path = path & "LIMS Data\" & result.average.datenum.ToString("yyyyMMddHHmmss") & "." & extension
                    filename = path
                    Dim writer As New System.IO.StreamWriter(path, True)
                    writer.Write(output)
                    writer.Close()
                    writer.Dispose()
                Catch ex As Exception
                    success = False
                End Try
                If success Then
                    Dim filehash() As Byte = New Byte(15) {}
                    ' Only a file that was written without error is hashed, and the syslog entry
                    ' is added when the hash file is written.
                    If Md5HashCalcAndWriteFile(path, filehash) Then
                        syslog.add(classsyslog.types.FileCreated, "Result CSV file created (File " & System.IO.Path.GetFileName(path) & ", MD5 " & Md5HashFormat(filehash) & ")")
                    End If
                End If
            End If
        End If
        Return success
    End Function

End Class
