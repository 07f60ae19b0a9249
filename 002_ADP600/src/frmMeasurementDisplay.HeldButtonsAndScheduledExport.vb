' Handles the measurement display's long-press buttons, screensaver, backup reminder and scheduled
' exports. A MouseDown handler stores the held key in keyHeldDown and starts timerButtonHeld. If
' the timer ticks before release, the long-press action runs; MouseUp handlers stop the timer and
' run the short-press action. Each menu action wraps a modal dialog in formLeaving and
' formReturning, sets the shared header colour and icon, checks user rights first, and logs the
' user out afterwards when the CFR and keep-logged-in settings call for it. scheduledexport swaps
' the log options for defaults that match only unexported entries, runs the export functions, then
' restores the user's options and stamps the run time on success, while button presses restart the
' screensaver countdown through kickScreensaverTimer.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Threading
Imports Microsoft.WindowsCE.Forms

Partial Public Class frmMeasurementDisplay
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the long-press action for whichever button set keyHeldDown. Rights are tested by
    ''' masking the member's rights with a flag, and any nonzero result counts as True, so a rights
    ''' value that includes CALIBRATION passes the calibration check. When no user is logged in and
    ''' user index 2's PIN equals the disabling PIN, that user is logged in without a prompt. A flag
    ''' is then set so the user is logged out again after the menu closes.
    ''' </summary>
    Private Sub timerButtonHeld_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerButtonHeld.Tick
        ' The timer is stopped before anything else, so the modal dialogs below cannot cause a
        ' second tick for the same press.
        timerButtonHeld.Enabled = False
        If keyHeldDown = "MENU" Then
            Const iconpowerinstrumentpad As Integer = 18
            Const iconpowerinstrumentkey As Integer = 19
            Const iconbackpad As Integer = 25
            Const iconbackkey As Integer = 26
            formLeaving()
            globalheadercolour = COLOUR_HEADER_DANGER
            ' A return value of 1 means the power-off was confirmed. Any other answer restores the
            ' display through formReturning.
            If msgpopup.showdialogicons(lang.dialogs(10), lang.dialogsnext(31, 1), lang.keyrefsmuli(New Integer() {iconpowerinstrumentpad, iconpowerinstrumentkey}), 5, True, False, False, iconbackpad, iconbackkey, 0, 0) = 1 Then
                ' Timers are stopped first so no header or half-second updates run while the
                ' instrument powers down.
                timerHalfSecond.Enabled = False
                timerUpdateHeader.Enabled = False
                syslog.add(classsyslog.types.SYSTEM, "Instrument switched OFF.")
                ' A background full read must finish before power is removed. The cancel flag is
                ' set and the loop polls every 100 ms until busy clears.
                If digipolfullread.busy Then
                    digipolfullread.cancel = True
                    Do
                        Thread.Sleep(100) 'allow background thread to stop
                    Loop While digipolfullread.busy
                End If
                ' The instrument and fans are switched off, then setting DialogResult closes this
                ' modal form.
                digitec.SetPOWERONOFF(0)
                digipol.FansOffOn(0)
                Me.DialogResult = DialogResult.OK
            Else
                formReturning()
            End If
        ElseIf keyHeldDown = "ZERO" Then
            Dim bok As Boolean = False
            Dim user5added As Boolean = False
            globalheadercolour = COLOUR_HEADER_PURPLE
            globalheadericon = 5
            updateHeader()
            formLeaving()
            ' Access is decided in one of three ways. An existing user needs the CALIBRATION
            ' right. Otherwise, if user index 2 has a PIN other than the disabling PIN, a login
            ' prompt is shown and the new user's rights are checked. Otherwise user index 2 is
            ' logged in silently.
            If users.loggedin > 0 Then
                If users.member(users.loggedin).rights And classusers.enumrights.CALIBRATION Then
                    bok = True
                Else
                    logininsuffientrights(lang.titles(2))
                    bok = False
                End If
            ElseIf users.member(2).pin <> users.disablingpin Then
                bok = users.login(lang.titles(2))
                If bok And users.loggedin <> 0 Then
                    updateHeader()
                    If users.member(users.loggedin).rights And classusers.enumrights.CALIBRATION Then
                        bok = True
                    Else
                        logininsuffientrights(lang.titles(2))
                        bok = False
                    End If
                End If
            Else
                ' Silent login of user index 2; user5added forces a logout once the menu closes.
                users.loggedin = 2
                bok = True
                user5added = True
            End If
            If bok Then
                frmMenuCalibration.ShowDialog()
                ' Logs out when CFR mode is off, when the user did not choose to stay logged in,
                ' or when the login was automatic.
                If Not CBool(instrument.cfrenabled) Or (users.loggedin <> 0 And users.keeploggedin = 0) Or user5added Then users.logoutuser()
            End If
            ' Buttons are redrawn and the idle reference time is reset before the normal header
            ' colour and icon are restored.
            updateButtons(1)
            lastkeypressdate = Now
            globalheadercolour = COLOUR_HEADER_SUCCESS
            globalheadericon = 30
            formReturning()
        ElseIf keyHeldDown = "METHOD" Then
            globalheadercolour = COLOUR_HEADER_DANGER
            globalheadericon = 31
            updateHeader()
            formLeaving()
            ' Opens the editor for the currently selected method. This branch makes no login or
            ' rights check.
            methodselectedtoedit(methods.items(methods.selected).name, False)
            globalheadercolour = COLOUR_HEADER_SUCCESS
            globalheadericon = 30
            updateButtons(1)
            formReturning()
        ElseIf keyHeldDown = "RECORD" Then
            Dim bok As Boolean = False
            Dim adduser5 As Boolean = False
            globalheadercolour = COLOUR_HEADER_DANGER
            globalheadericon = 7
            updateHeader()
            formLeaving()
            If users.loggedin > 0 Then
                ' The recording setup needs the SETUP right, checked in the same three ways as the
                ' calibration branch.
                If users.member(users.loggedin).rights And classusers.enumrights.SETUP Then
                    bok = True
                Else
                    logininsuffientrights("Recording Menu")
                    bok = False
                End If
            ElseIf users.member(2).pin <> users.disablingpin Then
                bok = users.login(lang.titles(51))
                If bok And users.loggedin <> 0 Then
                    updateHeader()
                    If users.member(users.loggedin).rights And classusers.enumrights.SETUP Then
                        bok = True
                    Else
                        logininsuffientrights("Recording Menu")
                        bok = False
                    End If
                End If
            Else
                users.loggedin = 2
                bok = True
                adduser5 = True
            End If
            If bok Then
                frmMenuSetupRecording.ShowDialog()
                If adduser5 Then
                    users.logoutuser()
                End If
                If Not CBool(instrument.cfrenabled) Or (users.loggedin <> 0 And users.keeploggedin = 0) Or adduser5 Then users.logoutuser()
            End If
            updateButtons(1)
            lastkeypressdate = Now
            globalheadercolour = COLOUR_HEADER_SUCCESS
            globalheadericon = 30
            formReturning()
        ElseIf keyHeldDown = "READ" Then
            Dim bok As Boolean = False
            Dim adduser5 As Boolean = False
            globalheadercolour = COLOUR_HEADER_DANGER
            globalheadericon = 7
            updateHeader()
            formLeaving()
            If users.loggedin > 0 Then
                ' The reading setup also needs the SETUP right, checked the same way.
                If users.member(users.loggedin).rights And classusers.enumrights.SETUP Then
                    bok = True
                Else
                    logininsuffientrights("Reading Menu")
                    bok = False
                End If
            ElseIf users.member(2).pin <> users.disablingpin Then
                bok = users.login(lang.titles(18))
                If bok And users.loggedin <> 0 Then
                    updateHeader()
                    If users.member(users.loggedin).rights And classusers.enumrights.SETUP Then
                        bok = True
                    Else
                        logininsuffientrights("Reading Menu")
                        bok = False
                    End If
                End If
            Else
                users.loggedin = 2
                bok = True
                adduser5 = True
            End If
            If bok Then
                frmMenuSetupReading.ShowDialog()
                If Not CBool(instrument.cfrenabled) Or (users.loggedin <> 0 And users.keeploggedin = 0) Or adduser5 Then users.logoutuser()
            End If
            updateButtons(1)
            lastkeypressdate = Now
            globalheadercolour = COLOUR_HEADER_SUCCESS
            globalheadericon = 30
            formReturning()
        ElseIf keyHeldDown = "DATA" Then
            Dim bok As Boolean = False
            Dim user5added As Boolean = False
            globalheadercolour = COLOUR_HEADER_BROWN
            globalheadericon = 34
            updateHeader()
            formLeaving()
            If users.loggedin > 0 Then
                ' The long-press data branch needs the DATA right. It opens the saved-results list
                ' directly, without the restricted filter that the short press applies.
                If users.member(users.loggedin).rights And classusers.enumrights.DATA Then
                    bok = True
                Else
                    logininsuffientrights("Saved Results")
                    bok = False
                End If
            ElseIf users.member(2).pin <> users.disablingpin Then
                bok = users.login(lang.names(13))
                If bok And users.loggedin <> 0 Then
                    updateHeader()
                    If users.member(users.loggedin).rights And classusers.enumrights.DATA Then
                        bok = True
                    Else
                        logininsuffientrights("Saved Results")
                        bok = False
                    End If
                End If
            Else
                users.loggedin = 2
                bok = True
                user5added = True
            End If
            If bok Then
                frmMenuDataSaved.ShowDialog()
                If Not CBool(instrument.cfrenabled) Or (users.loggedin <> 0 And users.keeploggedin = 0) Or user5added Then users.logoutuser()
            End If
            updateButtons(1)
            lastkeypressdate = Now
            globalheadercolour = COLOUR_HEADER_SUCCESS
            globalheadericon = 30
            formReturning()
        End If
        ' This check runs after every branch, and also when keyHeldDown matched none of them, so a
        ' user who should not stay logged in is logged out.
        If Not CBool(instrument.cfrenabled) Or (users.loggedin <> 0 And users.keeploggedin = 0) Then users.logoutuser()
        updateHeader()
        updateButtons(1)
    End Sub

    ''' <summary>
    ''' Repaints the info strip under the measurement. It clears a 480 by 99 pixel band starting at
    ''' y 160 and draws four labels in two columns, each followed by the current result's date,
    ''' time, batch or user. Labels sit at x 16 and x 163, values at x 78 and x 248, on rows at y
    ''' 178 and y 209. Date and time appear only when result.saved is 1 or 2. forcebatchopupdate
    ''' shows the batch and user for an unsaved result while date and time stay as dashes.
    ''' </summary>
    Private Sub drawMeasDispCommonItems(ByRef gb As Graphics, Optional ByVal forcebatchopupdate As Boolean = False)
        Dim black As New SolidBrush(Color.Black)
        Dim BackColour As Color = settingsareabackcolour()
        Const xLabelLeftAlign As Integer = 16
        Const xLabelClockAlign As Integer = 16 + 62
        Const xLabelBatchAlign As Integer = 16 + 147
        Const xLabelJobAlign As Integer = 16 + 232
        Const yRow1 As Integer = 160 + 18
        Const yRow2 As Integer = 160 + 49

        Using backbrush As New SolidBrush(BackColour)
            gb.FillRectangle(backbrush, 0, 160, 480, 99)
        End Using
        gb.DrawString(lang.names(136), ftmenuvalue, black, xLabelLeftAlign, yRow1)
        gb.DrawString(lang.names(89), ftmenuvalue, black, xLabelLeftAlign, yRow2)
        gb.DrawString(lang.names(70), ftmenuvalue, black, xLabelBatchAlign, yRow1)
        gb.DrawString(lang.names(242), ftmenuvalue, black, xLabelBatchAlign, yRow2)  'User 
        If result.saved = 1 Or result.saved = 2 Or forcebatchopupdate = True Then
            Dim tempstring As String = result.batch
            ' The batch text is passed to trimstring with an ellipsis marker and a width limit
            ' ending 8 pixels left of picButExpand. If that button's left edge were at 440, the
            ' limit would be 440 - 248 - 8 = 184 pixels.
            trimstring(gb, ftmenuwesternvalue, tempstring, "...", picButExpand.Left - xLabelJobAlign - 8)
            gb.DrawString(tempstring, ftmenuwesternvalue, black, xLabelJobAlign, yRow1)
            tempstring = result.user
            trimstring(gb, ftmenuwesternvalue, tempstring, "...", picButExpand.Left - xLabelJobAlign - 8)
            gb.DrawString(tempstring, ftmenuwesternvalue, black, xLabelJobAlign, yRow2)  'User 
            If result.saved = 1 Or result.saved = 2 Then
                gb.DrawString(config.datetime.datestrformat(result.average.vdate), ftmenuwesternvalue, black, xLabelClockAlign, yRow1)
                gb.DrawString(result.average.time, ftmenuwesternvalue, black, xLabelClockAlign, yRow2)
            Else
                gb.DrawString("-", ftmenuwesternvalue, black, xLabelClockAlign, yRow1)
                gb.DrawString("-", ftmenuwesternvalue, black, xLabelClockAlign, yRow2)
            End If

        Else
            gb.DrawString("-", ftmenuwesternvalue, black, xLabelClockAlign, yRow1)
            gb.DrawString("-", ftmenuwesternvalue, black, xLabelClockAlign, yRow2)
            gb.DrawString("-", ftmenuwesternvalue, black, xLabelJobAlign, yRow1)
            gb.DrawString("-", ftmenuwesternvalue, black, xLabelJobAlign, yRow2)
        End If
        ' The black brush is not in a Using block, so it is disposed explicitly here.
        black.Dispose()

    End Sub

    ''' <summary>
    ''' Long-press timing starts only when no full read is running, so the method editor cannot be
    ''' opened mid-read. The short-press action on release still runs.
    ''' </summary>
    Private Sub picButMethod_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButMethod.MouseDown
        keyHeldDown = "METHOD"
        updateMethodButton(2)
        kickScreensaverTimer()
        If digipolfullread.busy = False Then timerButtonHeld.Enabled = True
        lastkeypressdate = Now
    End Sub

    ''' <summary>
    ''' Runs on every release, including after timerButtonHeld has already fired, and performs the
    ''' short-press method selection.
    ''' </summary>
    Private Sub picButMethod_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButMethod.MouseUp
        timerButtonHeld.Enabled = False
        kickScreensaverTimer()
        updateMethodButton(1)
        modemethodselected()
        lastkeypressdate = Now
    End Sub

    Private Sub picButData_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButData.MouseDown
        keyHeldDown = "DATA"
        updateDataButton(2)
        kickScreensaverTimer()
        ' Unlike the method button, the held timer starts here even while a full read is running.
        timerButtonHeld.Enabled = True
        lastkeypressdate = Now
    End Sub

    ''' <summary>
    ''' Short press of the data button. bok is False only when a login prompt is declined, and
    ''' allowed records whether the user holds the DATA right. A logged-in user without that right
    ''' still gets a restricted view of the saved results.
    ''' </summary>
    Private Sub picButData_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButData.MouseUp
        Const iconpad = 34
        Dim bok As Boolean = True
        Dim allowed As Boolean = False
        Dim adduser5 As Boolean = False
        timerButtonHeld.Enabled = False
        kickScreensaverTimer()
        globalheadercolour = COLOUR_HEADER_BROWN
        globalheadericon = iconpad
        formLeaving()
        If users.loggedin > 0 Then
            'user is alreay logged in
            If users.member(users.loggedin).rights And classusers.enumrights.DATA Then
                updateHeader()
                allowed = True
                bok = True
            Else
                allowed = False
                bok = True
            End If
        ElseIf users.member(2).pin <> users.disablingpin Then
            'if the pin for user5 is disabled quietly login user5 without asking for the pin, otherwise show dialog asking for pin
            bok = users.login(lang.titles(55))
            updateHeader()
            If bok And users.loggedin <> 0 Then
                'check if they are allowed access
                If users.member(users.loggedin).rights And classusers.enumrights.DATA Then
                    allowed = True
                Else
                    allowed = False
                End If
            Else
                bok = False
            End If
        Else
            'login user5
            users.loginuser(2, "")
            ' loginuser is used here, whereas the held-button branches set loggedin directly;
            ' adduser5 forces a logout at the end.
            allowed = True
            adduser5 = True
        End If
        updateHeader()
        If bok Then
            If allowed Then
                'allowed to access actual saved results record
                frmMenuData.ShowDialog()
            Else
                'auto filter because not allowed to access actual saved results record
                Dim tmpfilter As New classconfig.classlogoptions.classfilteroptions
                ' The current filter is copied aside and replaced by a fresh one. The fresh filter
                ' keeps only the old sort order, is limited to this user's name, and sets the
                ' submitter, reviewer and approver signature options to no.
                config.savedresultsopts.filter.copycontents(tmpfilter)
                config.savedresultsopts.filter = New classconfig.classlogoptions.classfilteroptions()
                config.savedresultsopts.filter.order = tmpfilter.order
                config.savedresultsopts.filter.user = users.member(users.loggedin).actualname
                config.savedresultsopts.filter.signedsubmitter = classconfig.classlogoptions.classfilteroptions.binaryoption.no
                config.savedresultsopts.filter.signedreviewer = classconfig.classlogoptions.classfilteroptions.binaryoption.no
                config.savedresultsopts.filter.signedapprover = classconfig.classlogoptions.classfilteroptions.binaryoption.no
                frmMenuDataSaved.ShowDialog()
                'reload result filter so if user5 gets disabled the settings don't get mixed up
                tmpfilter.copycontents(config.savedresultsopts.filter)
            End If
        End If
        ' Adds an idle-exit case to the usual logout rule. If the idleexit bit of
        ' menus.quittomeasurementdisplay is set, the user is logged out on return.
        If Not CBool(instrument.cfrenabled) Or (users.loggedin <> 0 And users.keeploggedin = 0) Or ((menus.quittomeasurementdisplay And classmenu.enumquittomeasdisplay.idleexit) <> 0) Or adduser5 Then users.logoutuser()
        globalheadercolour = COLOUR_HEADER_SUCCESS
        globalheadericon = 30
        updateHeader()
        formReturning()
        updateDataButton(1)
        lastkeypressdate = Now
    End Sub

    ''' <summary>
    ''' When the timeout expires, the current user is logged out before the screensaver is shown.
    ''' While a full read is busy, the countdown is restarted instead, which postpones the
    ''' screensaver by another full interval.
    ''' </summary>
    Private Sub timerScreensaver_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerScreensaver.Tick
        If digipolfullread.busy = False Then
            formLeaving()
            users.logoutuser()
            frmScreensaver.ShowDialog()
            formReturning()
        Else
            kickScreensaverTimer()      'restart timer to show screensave only after inactivity
        End If
    End Sub

    ''' <summary>
    ''' Runs the requested exports with temporary options. The configured saved-results and syslog
    ''' options are copied into locals. config then gets fresh option objects that keep only
    ''' autoclear and format, so the exports use default filters plus exported = no.
    ''' </summary>
    Private Sub scheduledexport(ByVal exportsyslog As Boolean, ByVal exportsavedresults As Boolean, ByVal exportbackup As Boolean)
        Dim proceed As Boolean = True
        Dim bintime As Boolean = True
        Dim syslogok As Boolean = False
        Dim savedresultsok As Boolean = False
        Dim savedresultslastscheduled As DateTime = config.savedresultsopts.lastscheduled
        Dim syslogtime As DateTime = config.syslogopts.lastscheduled
        Dim savedresultsopts As New classconfig.classlogoptions("savedresults")
        Dim syslogopts As New classconfig.classlogoptions("syslog")

        config.savedresultsopts.copycontents(savedresultsopts)
        config.syslogopts.copycontents(syslogopts)
        config.savedresultsopts = New classconfig.classlogoptions("savedresults")
        config.syslogopts = New classconfig.classlogoptions("syslog")

        'these shouldn't get reset
        config.savedresultsopts.autoclear = savedresultsopts.autoclear
        config.savedresultsopts.format = savedresultsopts.format

        config.syslogopts.autoclear = syslogopts.autoclear
        config.syslogopts.format = syslogopts.format

        'make sure things don't get exported multiple times when options are exported and clear
        config.savedresultsopts.filter.exported = classconfig.classlogoptions.classfilteroptions.binaryoption.no
        config.syslogopts.filter.exported = classconfig.classlogoptions.classfilteroptions.binaryoption.no

        ' The progress picture stays visible for the duration of the exports. The backup runs
        ' first, then the system log, then the saved results.
        If bintime AndAlso (exportsyslog Or exportsavedresults Or exportbackup) Then
            Me.picExporting.Visible = True
            drawprogress(picExporting, PictureBoxWait, lang.names(120), lang.names(303), lang.names(130))
            If exportbackup Then perform_backupftp(config.maint.backuplastscheduled)      'schedule time is only updated if the backup succeeded
            If exportsyslog Then syslogok = perform_exportsyslog(syslogtime)    'schedule time is only updated if the export succeeded
            If exportsavedresults Then savedresultsok = perform_exportsavedresults(savedresultslastscheduled)  'schedule time is only updated if the export succeeded
            Me.picExporting.Visible = False
        End If

        ' The original options, including any user-set filters, are copied back over the temporary
        ' ones before the timestamps are written. This way the saved configuration keeps the
        ' user's filters.
        syslogopts.copycontents(config.syslogopts)
        savedresultsopts.copycontents(config.savedresultsopts)

        If Not syslogok Then
            'leave variable same as the config will have the last time in there
        Else
            ' Only a successful export stamps lastscheduled and lastexported and saves the
            ' options. On failure the stored times are left unchanged.
            config.syslogopts.lastscheduled = Now
            config.syslogopts.lastexported = Now
            config.syslogopts.save(True)
        End If
        If Not savedresultsok Then
            'leave variable same as the config will have the last time in there
        Else
            config.savedresultsopts.lastscheduled = Now
            config.savedresultsopts.lastexported = Now
            config.savedresultsopts.save(True)
        End If


    End Sub

    ''' <summary>
    ''' Exports saved results matching the current filter to a PDF or CSV file, named from the
    ''' instrument serial number and yesterday's date and stored in a year and month folder. Returns
    ''' True when nothing matched or every step succeeded, and in that case sets lastscheduled to
    ''' now.
    ''' </summary>
    Function perform_exportsavedresults(ByRef lastscheduled As DateTime) As Boolean
        Dim proceed As Boolean = True
        Dim thisexportcount As Long = result.count(config.savedresultsopts.filter, False)
        If thisexportcount > 0 Then
            Dim filename As String
            Dim directory As String
            ' Yesterday's date picks the folder. A run on the first of a month writes into the
            ' previous month's folder, and a run on the first of January into the previous year's
            ' folder.
            Dim yesterday As Date = Now.AddDays(-1)
            Dim yearofyesterday As Integer = yesterday.Year
            Dim monthofyesterday As Integer = yesterday.Month
            directory = "\SDMemory\ADP600\User\Exported\" & yearofyesterday.ToString("0000") & "\" & monthofyesterday.ToString("00") & "\"

            ' The yyMMdd format gives a six-digit date. The name is the serial number, an
            ' underscore, those six digits, then _scheduled_savedresults and the extension.
            filename = instrument.serialno & "_" & yesterday.ToString("yyMMdd") & "_scheduled_savedresults"
            If config.savedresultsopts.format = classconfig.classlogoptions.enumfileformats.PDF Then
                filename &= ".pdf"
                proceed = pdfoutput.outputsavedresultlist(filename, directory, picExporting, PictureBoxWait, config.savedresultsopts.filter)
            Else
                filename &= ".csv"
                proceed = result.exporttocsv(picExporting, PictureBoxWait, filename, directory, config.savedresultsopts.filter)
            End If
            'update exported results
            If proceed Then
                ' Matching results are marked exported so the exported = no filter skips them next
                ' time. With autoclear they are then cleared, and proceed takes the result of that
                ' last step.
                proceed = result.markasexported(picExporting, PictureBoxWait, config.savedresultsopts.filter)
                If config.savedresultsopts.autoclear Then
                    proceed = result.clearfiltered(picExporting, PictureBoxWait, config.savedresultsopts.filter)
                End If
            End If
            If proceed Then
                ' MD5 produces 16 bytes, hence indices 0 to 15. The log entry is added only when
                ' the hash is calculated and written; a hash failure does not change the return
                ' value.
                Dim hash(15) As Byte
                If Md5HashCalcAndWriteFile(directory & filename, hash) Then syslog.add(classsyslog.types.AUTOEXPORT, "Saved Results schedule exported (File " & filename & ", MD5 " & Md5HashFormat(hash) & ")")
            End If
        End If

        'update last scheduled time
        If proceed Then lastscheduled = Now      'stop shedule being rerun every day
        Return proceed
    End Function

    ''' <summary>
    ''' Follows the same flow as the saved-results export, with four differences. The folder and
    ''' file name use the current date rather than yesterday's, and autoclear is passed to the
    ''' export call itself. There is no separate mark-as-exported step, and the log entry uses the
    ''' EXPORT type.
    ''' </summary>
    Function perform_exportsyslog(ByRef lastscheduled As DateTime) As Boolean
        Dim proceed As Boolean = True
        Dim thisexportcount As Long = syslog.count(config.syslogopts.filter, False)
        If thisexportcount > 0 Then
            Dim filename As String
            Dim directory As String
            Dim enddate As Date = Now
            Dim yearofyesterday As Integer = enddate.Year
            Dim monthofyesterday As Integer = enddate.Month

            directory = "\SDMemory\ADP600\User\Exported\" & yearofyesterday.ToString("0000") & "\" & monthofyesterday.ToString("00") & "\"

            filename = instrument.serialno & "_" & enddate.ToString("yyMMdd") & "_scheduled_syslog"
            If config.syslogopts.format = classconfig.classlogoptions.enumfileformats.PDF Then
                filename &= ".pdf"
                proceed = pdfoutput.outputsyslog(filename, directory, picExporting, PictureBoxWait, CBool(config.syslogopts.autoclear), config.syslogopts.filter)
            Else
                filename &= ".csv"
                proceed = syslog.exporttocsv(picExporting, PictureBoxWait, filename, directory, CBool(config.syslogopts.autoclear), config.syslogopts.filter)
            End If
            If proceed Then
                Dim hash(15) As Byte
                If Md5HashCalcAndWriteFile(directory & filename, hash) Then syslog.add(classsyslog.types.EXPORT, "System Log schedule exported (File " & filename & ", MD5 " & Md5HashFormat(hash) & ")")
            End If
        End If

        'update last scheduled time
        If proceed Then lastscheduled = Now      'stop shedule being rerun every day

        Return proceed
    End Function

    ''' <summary>
    ''' Sends the configuration backup by FTP. The time captured before the transfer is stored as
    ''' both backuplast and backuplastscheduled, and the maintenance settings are saved, but only on
    ''' success.
    ''' </summary>
    Function perform_backupftp(ByRef lastscheduled As DateTime) As Boolean
        Dim proceed As Boolean = True
        Dim systemtime As DateTime = Now
        proceed = config.maint.backuptoftp(True, picExporting, PictureBoxWait)
        If proceed Then
            config.maint.backuplast = systemtime
            config.maint.backuplastscheduled = systemtime
            config.maint.save(False)
        End If
        If proceed Then lastscheduled = Now      'stop shedule being rerun every day
        Return proceed
    End Function

    ''' <summary>
    ''' Restarts the countdown by disabling and re-enabling the timer. The setting is in minutes, so
    ''' 5 gives 5 * 60 * 1000 = 300000 ms; a value of 0 or less leaves the screensaver off.
    ''' </summary>
    Private Sub kickScreensaverTimer()
        timerScreensaver.Enabled = False
        If config.disp.screensaver > 0 Then
            timerScreensaver.Interval = config.disp.screensaver * 60 * 1000
            timerScreensaver.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Touching the header counts as activity and restarts the screensaver countdown.
    ''' </summary>
    Private Sub picHeader_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHeader.MouseDown
        kickScreensaverTimer()
    End Sub
    Private Sub picHeader_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHeader.MouseUp
        kickScreensaverTimer()
    End Sub

    ''' <summary>
    ''' Returns True when the reminder is dismissed with an exit, when access to the backup is
    ''' refused, or when the backup fails. Returns False when no reminder is due or when the backup
    ''' destination is FTP.
    ''' </summary>
    Function backupreminder() As Boolean
        Dim cancel As Boolean = False
        Dim showreminder As Boolean = False
        Dim olduser As Integer = users.loggedin
        If config.maint.backupdestination = classconfig.classmaint.enumbackupdestination.ftp Then Return cancel  'when backupdestination is ftp the scheduled ftp handles backupreminder also so this would simply duplicate it
        ' A reminder is due only when scheduled backups are on and the reminder time has passed.
        If config.maint.backupscheduled > 0 AndAlso Now > config.maint.backupreminder Then
            showreminder = True
        End If

        If showreminder Then
            formLeaving()
            Dim msg As String = lang.dialogsnext(600, 1) & vbCrLf & vbCrLf & lang.dialogsnext(602, 2)
            Dim button As Byte
            Dim userhasbackuprights As Boolean
            Dim loggedin As Boolean
            Dim val As New System.Text.StringBuilder
            ' The message text is a format string; its placeholder receives the last backup date
            ' in the configured date format.
            val.AppendFormat(msg, config.maint.backuplast.ToString(config.datetime.currentdateformat))
            ' Button 1 starts a backup now, button 2 postpones the reminder, and any other result
            ' cancels.
            button = msgpopup.showdialog(lang.names(290), val.ToString, lang.names(218) & "," & lang.keyrefs(21), 7, False, False, False, False, False, True)
            If button = 1 Then
                userhasbackuprights = False     'check user has rights
                If users.loggedin > 0 Then
                    If users.member(users.loggedin).rights And classusers.enumrights.MAINTENANCE Then
                        userhasbackuprights = False
                    Else
                        userhasbackuprights = True
                    End If
                ElseIf users.member(2).pin <> users.disablingpin Then
                    userhasbackuprights = True
                Else
                    userhasbackuprights = False
                End If
                If userhasbackuprights Then  'ask for pin if necessary
                    loggedin = users.login(lang.names(290))
                    If loggedin Then
                        updateHeader()
                        If users.member(users.loggedin).rights And classusers.enumrights.MAINTENANCE Then
                            'allow anyway
                        Else
                            'if logged in but no rights show dialog (this only happens if pin disabling is enabled and user5 has been logged in for some reason)
                            cancel = True
                            logininsuffientrights(lang.names(290))
                        End If
                    Else
                        cancel = True
                    End If
                End If
                ' A backup that does not succeed is reported as cancel = True.
                If Not cancel Then cancel = Not config.maint.backupnow(picPopup)
            ElseIf button = 2 Then
                'when ignored remind again after 3 hours
                config.maint.backupreminder = Now.AddHours(3)
                syslog.add(classsyslog.types.AUTOEXPORT, "Backup filter reminder ignored.")
            Else
                'cancel backup if exiting immediately and not waiting for backupnow
                cancel = True
            End If
            formReturning()
        End If
        'restore user
        users.loginuser(olduser, "")
        Return cancel
    End Function

    ''' <summary>
    ''' Numbered display states, 0 to 7, for what the measurement area is showing.
    ''' </summary>
    Private Enum ondisplayopts As Integer
        blank = 0
        filter = 1
        stabilising = 2
        searching = 3
        collecting = 4
        homing = 5
        result = 6
        lightsourceon = 7
    End Enum
End Class
