' Keyboard keys and the on-screen picture buttons share one set of handlers here, and these
' handlers carry out the Read, Menu, Zero and RCP button actions. KeyDown forwards each key to a
' button's MouseDown handler and KeyUp to the matching MouseUp handler, with synthetic mouse
' arguments. The MouseDown handlers mostly draw the button pressed, record keyHeldDown and start
' timerButtonHeld. The MouseUp handlers stop that timer and do the real work: they run a chain of
' checks and dialogs between formLeaving and formReturning, then start a digipolfullread
' measurement or zero, or cancel one already running. Most handlers also restart the screensaver
' timer and stamp lastkeypressdate.
Imports System
Imports System.Math
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports O2S.Components.PDF4NET
Imports ADP600.modpolarimeter
Imports ADP600.modtempcalib
Imports Rebex.Time

Partial Public Class frmMeasurementDisplay
    Inherits System.Windows.Forms.Form

    Private Sub frmMeasurementDisplay_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Every time the form regains focus, the ondisplay state is reset to blank.
        ondisplay = ondisplayopts.blank
    End Sub

    Private Sub frmMeasurementDisplay_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Left button at position 0,0; the handlers reached with this argument do not use its
        ' coordinates.
        Dim evargs As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        kickScreensaverTimer()

        ' KeyUp acts only while this flag is set, so a key released here after being pressed
        ' elsewhere (for example in a dialog) does nothing.
        keypresseddown = True

        Select Case e.KeyCode
            Case Keys.F1, Keys.Space
                picButRead_MouseDown(sender, evargs)
            Case Keys.F2, Keys.Enter
                picButPrint_MouseDown(sender, evargs)
            Case Keys.F3, Keys.Z
                picButZero_MouseDown(sender, evargs)
            Case Keys.F4, Keys.M
                ' When methods are not in use, the same key drives the RCP selector instead of the
                ' method button.
                If methods.usemethods <> 0 Then
                    picButMethod_MouseDown(sender, evargs)
                Else
                    ' Y = 800 picks the last slot: floor((800 - 2) / 31) + 1 = 26, which
                    ' picButRCP_MouseDown clamps to 5.
                    picButRCP_MouseDown(sender, New MouseEventArgs(MouseButtons.Left, 0, 0, 800, 0))
                End If
            Case Keys.F5, Keys.Escape
                picButMenu_MouseDown(sender, evargs)
            Case Keys.F6, Keys.D
                picButData_MouseDown(sender, evargs)
            ' Up and Down are forwarded on both press and release, but Left and Right act only on
            ' release, as a header click.
            Case Keys.Up, Keys.Down
                picButExpand_MouseDown(sender, evargs)
        End Select

    End Sub
    Private Sub frmMeasurementDisplay_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim evargs As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        kickScreensaverTimer()

        If keypresseddown Then

            ' The cursor-hide timer is paused while the action runs. It is restarted below only if
            ' showcursor is still True afterwards.
            timerDisableKeyCursor.Enabled = False
            showcursor = True

            Select Case e.KeyCode
                Case Keys.F1, Keys.Space
                    picButRead_MouseUp(sender, evargs)
                Case Keys.F2, Keys.Enter
                    picButPrint_MouseUp(sender, evargs)
                Case Keys.F3, Keys.Z
                    picButZero_MouseUp(sender, evargs)
                Case Keys.F4, Keys.M
                    If methods.usemethods <> 0 Then
                        picButMethod_MouseUp(sender, evargs)
                    Else
                        picButRCP_MouseUp(sender, New MouseEventArgs(MouseButtons.Left, 0, 0, 800, 0))
                    End If
                Case Keys.F5, Keys.Escape
                    picButMenu_MouseUp(sender, evargs)
                Case Keys.F6, Keys.D
                    picButData_MouseUp(sender, evargs)
                Case Keys.Left, Keys.Right
                    picHeader_Click(sender, evargs)
                Case Keys.Up, Keys.Down
                    picButExpand_MouseUp(sender, evargs)

            End Select

            If showcursor Then
                timerDisableKeyCursor.Enabled = True
            End If

            ' Cleared so that a repeated or stray KeyUp needs a new KeyDown before it acts again.
            keypresseddown = False

        End If

    End Sub

    Private Sub picButRead_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButRead.MouseDown

        ' The hold timer starts only when no full read is busy, but the button is still drawn
        ' pressed either way.
        If digipolfullread.busy = False Then
            keyHeldDown = "READ" 'We keep track of which key is held so we can do the button press the hardware would alow
            timerButtonHeld.Enabled = True
        End If
        kickScreensaverTimer()

        updateReadButton(2)

        lastkeypressdate = Now

    End Sub
    Private Sub picButRead_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButRead.MouseUp

        Dim ok As Boolean = True

        kickScreensaverTimer()

        ' The hold timer is stopped before anything else so that a held-press action cannot fire
        ' after the release.
        timerButtonHeld.Enabled = False

        updateReadButton(1)

        ' With autozero active, a release does nothing except update the timestamp.
        If autozero = 0 Then
            ' An idle stage, or a stage at or past inittemps, counts as free to start a reading.
            ' An open instrument handle is also required. Otherwise the else branch below treats
            ' the release as a cancel.
            If (digipolfullread.stage = classThreadFullRead.stages.idle Or (digipolfullread.stage >= classThreadFullRead.stages.inittemps)) And ftdi_pol_handle <> 0 Then

                formLeaving()

                setupuiheadercolours(COLOUR_HEADER_SUCCESS)

                ' The checks that follow form a chain: each one runs only while ok is still True,
                ' and the first failure ends in result.clear.
                ok = Not (syslog.capacitywarnings)

                If ok Then
                    ' Because VB's And binds tighter than Or, this evaluates as (cfr protection
                    ' and mode2) or mode3.
                    If users.protectionlevel = classusers.protectionlevels.cfr And config.record.mode = classconfigall.modes.mode2 Or config.record.mode = classconfigall.modes.mode3 Then
                        ok = Not (result.capacitywarnings)
                    End If
                End If

                If ok Then
                    ' A True return from backupreminder stops the reading.
                    ok = Not (backupreminder())
                End If

                If ok Then

                    'Always old user:
                    If (config.record.mode <> classconfigall.modes.mode4) Or (config.record.mode = classconfigall.modes.mode4 And statresults.count = 0) Then
                        ' In mode4 the operator is asked for only while statresults is empty.
                        ' Later readings in the series keep the previously stored user.
                        ok = getOperatorData(config.glp.lastuser)
                        If ok Then
                            ' When user logging is off, "-" is stored as the user, so nothing
                            ' about the operator is saved.
                            If config.glp.loguser > 0 Then
                                result.user = config.glp.lastuser
                            Else
                                result.user = "-"
                            End If
                            ' Under cfr protection with operator-and-id logging, the logged-in
                            ' user must also hold the READ right.
                            If users.protectionlevel = classusers.protectionlevels.cfr And config.glp.loguser = classconfigall.loguseroptions.operatorandid Then
                                If (users.loggedinuser.rights And classusers.enumrights.READ) = 0 Then
                                    logininsuffientrights("Read")
                                    ok = False
                                End If
                            End If
                        End If
                    End If
                End If

                If ok Then

                    '"-" is set when the result object is cleared, thus nothing is saved
                    result.batch = "-"

                    If config.glp.batch Then

                        'get the batch for this measurement
                        If (config.record.mode <> classconfigall.modes.mode4) Or (config.record.mode = classconfigall.modes.mode4 And statresults.count = 0) Then
                            ' The batch is asked for under the same mode4 rule as the operator, so
                            ' only the first reading of a series prompts.
                            ok = getBatchData(config.glp.lastbatch)
                            If ok Then
                                result.batch = config.glp.lastbatch
                            End If
                        End If
                    End If

                End If

                If ok Then
                    If config.calib.warningfreq > 0 Then
                        ' The age is the time since the last span at the selected method's
                        ' wavelength. ts.Days truncates, so 6.9 days counts as 6, and with
                        ' warningfreq = 7 no warning appears until 7 full days.
                        Dim ts As TimeSpan = Now.Subtract(newcalib.returncalibwavelen(methods.items(methods.selected).wavelength).lastspanday)
                        If ts.Days >= config.calib.warningfreq Then

                            Dim msg As String = lang.dialogsnext(211, 2)
                            Dim builder As New StringBuilder
                            builder.AppendFormat(msg, ts.Days.ToString("0"))

                            ' Only a dialog result of 1 continues, and the override is logged. Any
                            ' other answer aborts the reading.
                            If msgpopup.showdialog(lang.dialogs(9), builder.ToString(), lang.keyrefsmuli(21), 3, False, False) = 1 Then
                                syslog.add(classsyslog.types.system, "Calibration warning ignored. (" & ts.Days.ToString & " days since last span)")
                            Else
                                ok = False
                            End If
                        End If
                    End If
                End If

                If ok Then
                    ' The scale's equation type decides which scale-specific data entry runs
                    ' before reading. Scales not listed here need no extra input.
                    Dim currentscale As Single = scales.items(scales.findindex(methods.items(methods.selected).scale, True)).equation
                    If currentscale = classscales.type.rotation1 Or currentscale = classscales.type.rotationconc25 Then
                        ok = specificrotationdata()
                    ElseIf currentscale = classscales.type.conc Then
                        ok = concdata()
                    ElseIf currentscale = classscales.type.purity Then
                        ok = puritydata()
                    ElseIf currentscale = classscales.type.percentinvsucrose Then
                        ok = perinvsucrosedata()
                    ElseIf currentscale = classscales.type.percentchange Then
                        ok = percentchangedata()
                    Else
                        ok = True
                    End If
                End If

                ' On success, zero and span modes are cleared before the measurement thread
                ' starts. Leaving span mode also redraws the RCP button.
                If ok Then
                    timerUpdateMeasureDisplay.Enabled = True
                    result.saved = 0
                    If methods.zeromode Then methods.zeromode = False
                    If methods.spanmode Then
                        methods.spanmode = False
                        drawRCPButton(1, 0)
                    End If

                    digipolfullread.Start(classThreadFullRead.readtypes.measurement, True)

                    drawMeasurement()
                Else
                    ' Any failed check or cancelled dialog clears the result.
                    result.clear()
                End If

                updateButtons(1)

                formReturning()

            Else

                ' A reading is already running, so the release acts as a cancel, but only when it
                ' is a measurement; a zero or span is left running.
                If digipolfullread.readtype = classThreadFullRead.readtypes.measurement Then
                    digipolfullread.cancel = True
                End If

            End If
        End If
        lastkeypressdate = Now
    End Sub

    ''' <summary>
    ''' Unlike Read and Zero, Menu starts its hold timer without checking whether a read is busy.
    ''' </summary>
    Private Sub picButMenu_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButMenu.MouseDown

        keyHeldDown = "MENU" 'We keep track of which key is held so we can do the button press the hardware would alow
        updateMenuButton(2)
        kickScreensaverTimer()
        timerButtonHeld.Enabled = True

        lastkeypressdate = Now

    End Sub
    ''' <summary>
    ''' Shows the insufficient-rights dialog and writes a warning to the system log that names the
    ''' area that was refused.
    ''' </summary>
    Private Sub logininsuffientrights(ByVal area As String)
        msgpopup.showdialog(lang.dialogs(9), lang.dialogs(128) & lang.dialogs(129))
        syslog.add(classsyslog.types.warning, "User attempted to log into " & area & " with insufficient rights.")
    End Sub
    Private Sub picButMenu_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButMenu.MouseUp

        Dim ok As Boolean

        timerButtonHeld.Enabled = False

        kickScreensaverTimer()

        updateMenuButton(1)

        formLeaving()
        setupheadercolours(COLOUR_HEADER_DANGER)

        If users.loggedin > 0 Then
            ' The menu opens only if the user's rights have a bit in common with mask 252.
            If users.member(users.loggedin).rights And 252 Then
                updateHeader()
                frmMenu.ShowDialog()
            Else
                logininsuffientrights("Main Menu")
            End If
        Else
            ' Unless the maintenance PIN equals the disabling PIN, the user must log in. Otherwise
            ' the maintenance user is logged in silently for the menu and logged out again once it
            ' closes.
            If users.member(classusers.special.maintenance).pin <> users.disablingpin Then
                ok = users.login(lang.titles(1))
                updateHeader()
                If ok And users.loggedin <> 0 Then
                    If users.member(users.loggedin).rights And 252 Then
                        frmMenu.ShowDialog()
                    Else
                        logininsuffientrights("Main Menu")
                    End If
                End If
            Else
                users.loginuser(classusers.special.maintenance)
                updateHeader()
                frmMenu.ShowDialog()
                users.logoutuser()
            End If
        End If

        ' After the menu closes, the user is logged out when cfr is disabled, or when a user is
        ' logged in and keeploggedin is 0.
        If instrument.cfrenabled = 0 Or (users.loggedin <> 0 And users.keeploggedin = 0) Then
            users.logoutuser()
        End If

        updateHeader()
        ' If a reading is in its running stages once the menu closes, the display timer is
        ' restarted so that progress keeps updating.
        If digipolfullread.stage <> classThreadFullRead.stages.idle And digipolfullread.stage < classThreadFullRead.stages.inittemps Then
            timerUpdateMeasureDisplay_Tick(sender, e)
            timerUpdateMeasureDisplay.Enabled = True
            updateButtons(1)
        End If

        setupheadercolours(COLOUR_HEADER_SUCCESS)

        updateButtons(1)

        formReturning()

        ' A final tick redraws the measurement area now that the form has returned.
        timerUpdateMeasureDisplay_Tick(sender, e)

        lastkeypressdate = Now

    End Sub

    Private Sub picButZero_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButZero.MouseDown

        kickScreensaverTimer()

        ' When no read is running, the hold timer starts. While a zero is running, the button is
        ' only drawn pressed, and the release then cancels it.
        If digipolfullread.stage = classThreadFullRead.stages.idle Or (digipolfullread.stage >= classThreadFullRead.stages.inittemps) Then

            keyHeldDown = "ZERO" 'We keep track of which key is held so we can do the button press the hardware would alow
            timerButtonHeld.Enabled = True
            updateZeroButton(2)

        ElseIf digipolfullread.busy And digipolfullread.readtype = classThreadFullRead.readtypes.zero Then

            updateZeroButton(2)

        End If

        lastkeypressdate = Now

    End Sub
    Private Sub picButZero_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButZero.MouseUp

        ' Guards against re-entry: a second release that arrives while dialogs are still open in
        ' the first call is ignored.
        Static crossinside As Boolean = False

        Dim ok As Boolean = True
        Dim automatic As Boolean = False
        Dim clickalreadyactive As Boolean = False

        updateButtons(1)
        kickScreensaverTimer()

        ' Without an open instrument handle, the handler returns before the re-entry guard is set,
        ' so the guard stays clear.
        If ftdi_pol_handle = 0 Then
            updateButtons(1)
            Exit Sub
        End If

        If crossinside = False Then

            crossinside = True

            ' By VB precedence this reads as idle Or (stage >= inittemps And handle open). The
            ' handle is already known to be open at this point.
            If digipolfullread.stage = classThreadFullRead.stages.idle Or (digipolfullread.stage >= classThreadFullRead.stages.inittemps) And ftdi_pol_handle <> 0 Then

                timerButtonHeld.Enabled = False

                globalheadercolour = COLOUR_HEADER_PURPLE
                globalheadericon = 5
                updateHeader()

                formLeaving()

                setupheadercolours(COLOUR_PALETTE_XYLEMPURPLE)

                If users.loggedin > 0 Then
                    If users.member(users.loggedin).rights And classusers.enumrights.ZERO Then
                        clickalreadyactive = True
                    Else
                        logininsuffientrights("Zero")
                    End If
                Else
                    ' A login is required unless either the maintenance PIN or the span user PIN
                    ' equals the disabling PIN. In that case the special zero user is set directly
                    ' and flagged automatic, so it is logged out again below.
                    If users.member(classusers.special.maintenance).pin <> users.disablingpin And users.member(classusers.special.spanuser).pin <> users.disablingpin Then
                        ok = users.login(lang.names(6))
                        If ok And users.loggedin <> 0 Then
                            updateHeader()
                            If users.member(users.loggedin).rights And classusers.enumrights.ZERO Then
                                clickalreadyactive = True
                            Else
                                logininsuffientrights("Zero")
                            End If
                        End If
                    Else
                        users.loggedin = classusers.special.zerouser
                        automatic = True
                        updateHeader()
                        clickalreadyactive = True
                    End If
                End If

                If clickalreadyactive Then

                    setupheadercolours(COLOUR_HEADER_PURPLE)

                    ' Traceability details are gathered first. If that fails, the zero is not
                    ' started and the result is cleared.
                    If collecttraceabilitydetails(5) Then

                        ' Only a confirmation result of 1 switches to zero mode, redraws the
                        ' mode/method objects and starts the zero read.
                        If msgpopup.showdialogicons(lang.names(6), lang.dialogsnext(274, 2), lang.keyrefs(16), 2, , , , 25) = 1 Then

                            timerUpdateMeasureDisplay.Enabled = True

                            result.saved = 0
                            drawMeasurement()

                            methods.zeromode = True
                            updateModeMethodButton(1, 0)
                            setupModeMethodObjects()

                            digipolfullread.Start(classThreadFullRead.readtypes.zero, True)

                        End If
                    Else
                        result.clear()
                    End If

                    setupheadercolours(COLOUR_HEADER_SUCCESS)

                    If automatic Then users.logoutuser()

                    ' Any user, including one who logged in just for this zero, is logged out
                    ' unless keeploggedin is set.
                    If users.keeploggedin = 0 Then users.logoutuser()

                End If

                formReturning()

            Else

                ' A read is running, so the release cancels it, but only when it is a zero or a
                ' span.
                If digipolfullread.readtype = classThreadFullRead.readtypes.zero Or digipolfullread.readtype = classThreadFullRead.readtypes.span Then
                    digipolfullread.cancel = True
                End If

            End If

            updateButtons(1)

            lastkeypressdate = Now

            ' The guard is cleared only at the end of a full pass, so later releases are handled
            ' again.
            crossinside = False

        End If

    End Sub

    Private Sub picButRCP_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButRCP.MouseDown

        kickScreensaverTimer()

        ' The RCP selector is locked while a saved span result is shown or the span method is
        ' selected.
        If result.saved = 1 Then
            If result.method.name = "span" Then Exit Sub
        End If

        If methods.selected = classmethods.METHODITEM_SPAN Then Exit Sub

        If digipolfullread.stage = classThreadFullRead.stages.idle Or (digipolfullread.stage >= classThreadFullRead.stages.inittemps) Then
            ' Each slot is 31 pixels tall, starting 2 pixels down, and the result is clamped to
            ' 1..5. For example, Y = 40 gives floor(38 / 31) + 1 = 2, and Y = 0 gives floor(-2 /
            ' 31) + 1 = 0, which is clamped to 1.
            Dim selected As Integer = CInt(Math.Floor(((e.Y - 2) / 31)) + 1)
            If selected < 1 Then selected = 1
            If selected > 5 Then selected = 5
            updateModeMethodButton(2, selected)
        End If

        lastkeypressdate = Now

    End Sub
    Private Sub picButRCP_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButRCP.MouseMove

        ' busy skips nested move events, and selected remembers the last slot drawn so that the
        ' button is redrawn only when the slot changes. It starts at -1, so the first move always
        ' draws.
        Static busy As Boolean = False
        Static selected As Integer = -1

        If result.saved = 1 Then
            If result.method.name = "span" Then Exit Sub
        End If

        If methods.selected = classmethods.METHODITEM_SPAN Then Exit Sub

        If busy = False Then
            busy = True
            If digipolfullread.stage = classThreadFullRead.stages.idle Or (digipolfullread.stage >= classThreadFullRead.stages.inittemps) Then
                ' Uses the same Y-to-slot mapping and 1..5 clamp as picButRCP_MouseDown.
                Dim newselected As Integer = CInt(Math.Floor(((e.Y - 2) / 31)) + 1)
                If newselected < 1 Then newselected = 1
                If newselected > 5 Then newselected = 5
                If newselected <> selected Then
                    updateModeMethodButton(2, newselected)
                    selected = newselected
                End If
            End If
            busy = False
        End If

        lastkeypressdate = Now

    End Sub

End Class
