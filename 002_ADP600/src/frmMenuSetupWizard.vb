''' <summary>
''' Runs a setup wizard screen with six setup steps: language, copying user guides and PC software
''' to a USB disk, clock, reading method, recording and users. Each step is opened from a
''' picture-box button or a number key from 1 to 6. An integer of bit flags records which steps have
''' been visited, and each step's update routine draws its button with a different icon once that
''' step's bit is set. Buttons are drawn in state 2 while pressed and state 1 after release. Each
''' step opens another modal form and then clears the shared quit-to-measurement flag, so only the
''' quit and home buttons close the wizard, and a one-second timer redraws the header until the form
''' closes.
''' </summary>
Public Class frmMenuSetupWizard

    ''' <summary>
    ''' Each value is a single bit, so progress can hold any mix of visited steps; the setters below
    ''' clear a step's bit with a byte mask before adding it, so a repeated visit never carries into
    ''' the next bit.
    ''' </summary>
    Private Enum progresses
        none = 0
        copytousb = 1
        language = 2
        clock = 4
        reading = 8
        record = 16
        user = 32
    End Enum

    Private progress As progresses

    Private Sub frmMenuSetupWizard_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops the header timer so no further tick redraws the header once closing begins.
        timerUpdateHeader.Enabled = False
    End Sub

    Private Sub frmMenuSetupWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor
        picProgress.Visible = False

        ' Set before the language dialog opens, so the language button already shows its visited
        ' icon when it is first drawn below.
        progress = progresses.language
        frmMenuSetupWizardLang.ShowDialog()

        ' draw buttons and title bar
        updateQuit(1)
        updateHome(1)
        updateLang(1)
        updateCopytoUSB(1)
        updateClock(1)
        updateNormal(1)
        updateUser(1)
        updateRecord(1)
        labInstructions.Font = ftmenubutton
        ' The instruction text comes from lang and is set again after a language change, together
        ' with its font.
        labInstructions.Text = lang.dialogsnext(289, 2)

        ' set up the bitmap object and display title bar
        timerUpdateHeader_Tick(sender, e)

        ' set up the timer ticker so
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    Private Sub frmMenuSetupWizard_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A left-button event with no position is built for the quit and home handlers, whose
        ' bodies do not read it; the number-key handlers are passed Nothing because none of them
        ' use their arguments.
        Dim pe As New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        showcursor = True

        ' A key press only draws the pressed button, and the matching release in KeyUp performs
        ' the action, as a mouse click would. Shift+Escape maps to home and plain Escape maps to
        ' quit.
        Select Case e.KeyCode
            Case Keys.Escape
                If (e.Shift = True) Then
                    picHome_MouseDown(sender, pe)
                Else
                    picQuit_MouseDown(sender, pe)
                End If
            Case Keys.D1
                picLang_MouseDown(Nothing, Nothing)
            Case Keys.D2
                picCopyToUSB_MouseDown(Nothing, Nothing)
            Case Keys.D3
                picClock_MouseDown(Nothing, Nothing)
            Case Keys.D4
                picNormal_MouseDown(Nothing, Nothing)
            Case Keys.D5
                picRecord_MouseDown(Nothing, Nothing)
            Case Keys.D6
                picRFID_MouseDown(Nothing, Nothing)
        End Select

    End Sub

    Private Sub frmMenuSetupWizard_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim pe As New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        ' Releases call the same handlers as a mouse button release, so each step's dialog opens
        ' on key up, not key down.
        Select Case e.KeyCode
            Case Keys.Escape
                If (e.Shift = True) Then
                    picHome_MouseUp(sender, pe)
                Else
                    picQuit_MouseUp(sender, pe)
                End If
            Case Keys.D1
                picLang_MouseUp(Nothing, Nothing)
            Case Keys.D2
                picCopyToUSB_MouseUp(Nothing, Nothing)
            Case Keys.D3
                picClock_MouseUp(Nothing, Nothing)
            Case Keys.D4
                picNormal_MouseUp(Nothing, Nothing)
            Case Keys.D5
                picRecord_MouseUp(Nothing, Nothing)
            Case Keys.D6
                picRFID_MouseUp(Nothing, Nothing)
        End Select
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick

        ' Redraws into the shared headerbitmap and reassigns it to picHeader; Load and the
        ' language step also call this directly so the header uses the current texts at once.
        drawHeader(headerbitmap, lang.names(12), False, False)

        picHeader.Image = headerbitmap

    End Sub

    Private Sub updateQuit(ByVal buttonstate As Integer)
        Dim b As New Bitmap(picQuit.Width, picQuit.Height)

        ' The bitmap is sized to the control and handed to menus.showimage, with buttonstate 2
        ' while pressed and 1 otherwise; every update routine below follows this pattern.
        drawiconbutton(b, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        menus.showimage(picQuit, b)
    End Sub
    Private Sub updateHome(ByVal buttonstate As Integer)
        Dim b As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(b, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        menus.showimage(picHome, b)
    End Sub

    Private Sub updateLang(ByVal buttonstate As Integer)
        Dim b As New Bitmap(picLang.Width, picLang.Height)

        Dim icon As Integer = 17
        ' The step's bit in progress selects icon 25 over the default 17; each step button below
        ' repeats this with its own bit and its own position number (1 to 6).
        If ((progress And progresses.language) <> 0) Then
            icon = 25
        End If
        drawmenuiconbutton(b, icon, buttoncolouropt, buttonstate, lang.dialogs(284), 1, ftmenubutton, 20, Nothing)

        menus.showimage(picLang, b)

    End Sub

    Private Sub updateCopytoUSB(ByVal buttonstate As Integer)
        Dim b As New Bitmap(picCopyToUSB.Width, picCopyToUSB.Height)

        Dim icon As Integer = 17
        If ((progress And progresses.copytousb) <> 0) Then
            icon = 25
        End If
        drawmenuiconbutton(b, icon, buttoncolouropt, buttonstate, lang.dialogsnext(475, 1), 2, ftmenubutton, 20, Nothing)

        menus.showimage(picCopyToUSB, b)
    End Sub
    Private Sub updateClock(ByVal buttonstate As Integer)
        Dim b As New Bitmap(picClock.Width, picClock.Height)

        Dim icon As Integer = 17
        If ((progress And progresses.clock) <> 0) Then
            icon = 25
        End If
        drawmenuiconbutton(b, icon, buttoncolouropt, buttonstate, lang.dialogs(285), 3, ftmenubutton, 20, Nothing)

        menus.showimage(picClock, b)
    End Sub

    Private Sub updateNormal(ByVal buttonstate As Integer)
        Dim b As New Bitmap(picNormal.Width, picNormal.Height)

        Dim icon As Integer = 17
        If ((progress And progresses.reading) <> 0) Then
            icon = 25
        End If
        ' Forces state 0 when the setupwizard config value is 0 and the logged-in user lacks
        ' EDITMETHOD. picNormal_MouseUp tests the identical condition and then does nothing, so
        ' the two checks must change together.
        If ((config.service.setupwizard = 0) AndAlso ((users.loggedinuser.rights And classusers.enumRights.EDITMETHOD) = 0)) Then
            buttonstate = 0
        End If
        drawmenuiconbutton(b, icon, buttoncolouropt, buttonstate, lang.dialogs(286), 4, ftmenubutton, 20, Nothing)

        menus.showimage(picNormal, b)

    End Sub

    Private Sub updateRecord(ByVal buttonstate As Integer)
        Dim b As New Bitmap(picRecord.Width, picRecord.Height)

        Dim icon As Integer = 17
        If ((progress And progresses.record) <> 0) Then
            icon = 25
        End If
        drawmenuiconbutton(b, icon, buttoncolouropt, buttonstate, lang.dialogs(287), 5, ftmenubutton, 20, Nothing)

        menus.showimage(picRecord, b)
    End Sub

    Private Sub updateUser(ByVal buttonstate As Integer)
        Dim b As New Bitmap(picUser.Width, picUser.Height)

        Dim icon As Integer = 17
        If ((progress And progresses.user) <> 0) Then
            icon = 25
        End If
        drawmenuiconbutton(b, icon, buttoncolouropt, buttonstate, lang.dialogs(465), 6, ftmenubutton, 20, Nothing)

        menus.showimage(picUser, b)
    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2)
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        ' Setting DialogResult on a modal form closes it and returns OK from ShowDialog.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        ' ORs in homepress and keeps any flags already set, so the caller can tell a home press
        ' from a plain quit.
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumQuitToMeasDisplay.homepress
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picLang_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLang.MouseDown
        updateLang(2)
    End Sub

    Private Sub picLang_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLang.MouseUp
        frmMenuSetupWizardLang.ShowDialog()
        ' Overwrites whatever the language dialog left in quittomeasurementdisplay, so the wizard
        ' stays open afterwards.
        menus.quittomeasurementdisplay = classmenu.enumQuitToMeasDisplay.no

        ' Masking with &HFD clears bit 2 before it is added, which avoids a carry. With progress
        ' 7, 7 And &HFD is 5, and adding 2 gives 7 again rather than 9, which would wrongly set
        ' the reading bit.
        progress = (progress And &HFD) + progresses.language
        ' Every button, the instructions and the header are redrawn because their texts come from
        ' lang, which the dialog may have switched.
        updateLang(1)
        updateCopytoUSB(1)
        updateClock(1)
        updateNormal(1)
        updateRecord(1)
        updateUser(1)

        updateQuit(1)
        updateHome(1)

        labInstructions.Font = ftmenubutton
        labInstructions.Text = lang.dialogsnext(289, 2)

        ' update the title bar for the units on the instrument
        timerUpdateHeader_Tick(Nothing, Nothing)

    End Sub
    Private Sub picClock_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picClock.MouseDown
        updateClock(2)
    End Sub

    Private Sub picClock_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picClock.MouseUp
        frmMenuSetupSystemTime.ShowDialog()
        menus.quittomeasurementdisplay = classmenu.enumQuitToMeasDisplay.no

        ' &HFB clears the clock bit (4) before adding it; the other steps use &HF7, &HEF, &HDF and
        ' &HFE in the same way for bits 8, 16, 32 and 1.
        progress = (progress And &HFB) + progresses.clock
        updateClock(1)
    End Sub

    Private Sub picNormal_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picNormal.MouseDown
        updateNormal(2)
    End Sub

    Private Sub picNormal_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picNormal.MouseUp
        ' method setup

        Dim originalmethod As New classmethods.classmethod

        ' This is the same permission check as in updateNormal; when it holds, the button does
        ' nothing and progress is left unchanged.
        If ((config.service.setupwizard = 0) AndAlso ((users.loggedinuser.rights And classusers.enumRights.EDITMETHOD) = 0)) Then
            Exit Sub
        End If

        methods.savesettingstodatabase()
        ' Method slot 0 is copied twice: originalmethod stays as a snapshot, and methodtoedit is
        ' what the editor form changes.
        methods.items(0).copycontents(originalmethod)
        methods.items(0).copycontents(methodtoedit)

        If (methods.usemethods <> 0) Then
            ' method list will show the start/stop/clock settings from the method
            frmMenuSetupMethodItem.titletype = 1
        Else
            frmMenuSetupMethodItem.titletype = 0
        End If

        frmMenuSetupMethodItem.allowadvanced = True
        ' Delete is turned off only while the wizard uses the shared editor form, and turned back
        ' on after the form closes so that later users of the form get it enabled.
        frmMenuSetupMethodItem.allowdelete = False

        frmMenuSetupMethodItem.ShowDialog()

        frmMenuSetupMethodItem.allowdelete = True

        ' Only a changed method is written back to slot 0 and logged. The log text names the
        ' method when methods are in use and otherwise calls it the reading configuration.
        If (methodtoedit.different(originalmethod, False, True) = True) Then
            ' something has been changed
            methods.edit(methodtoedit, 0)

            If (methods.usemethods <> 0) Then
                syslog.add(classsyslog.types.alterredmethod, "Method " + methodtoedit.name + " altered. (" + methodtoedit.summary + ")")
            Else
                syslog.add(classsyslog.types.alterredmethod, "Reading configuration altered. (" + methodtoedit.summary + ")")
            End If
        End If

        menus.quittomeasurementdisplay = classmenu.enumQuitToMeasDisplay.no

        progress = (progress And &HF7) + progresses.reading
        updateNormal(1)
    End Sub

    Private Sub picRecord_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRecord.MouseDown
        updateRecord(2)
    End Sub

    Private Sub picRecord_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRecord.MouseUp
        frmMenuSetupRecording.ShowDialog()
        menus.quittomeasurementdisplay = classmenu.enumQuitToMeasDisplay.no

        progress = (progress And &HEF) + progresses.record
        updateRecord(1)
    End Sub

    Private Sub picRFID_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picUser.MouseDown
        updateUser(2)
    End Sub

    Private Sub picRFID_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picUser.MouseUp
        frmMenuSetup.listUsers()
        menus.quittomeasurementdisplay = classmenu.enumQuitToMeasDisplay.no

        progress = (progress And &HDF) + progresses.user
        updateUser(1)
    End Sub

    Private Sub picCopyToUSB_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picCopyToUSB.MouseDown
        updateCopytoUSB(2)
    End Sub

    Private Sub picCopyToUSB_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picCopyToUSB.MouseUp
        Dim okay As Boolean = True
        Dim guidestocopy As New List(Of System.IO.FileInfo)
        Dim softwarestocopy As New List(Of System.IO.FileInfo)
        Dim usbdiskname As String = ""

        ' singleusbdiskname returns the disk name through usbdiskname. When it returns False,
        ' message 218 is shown, nothing is copied and the step stays unmarked.
        If (usbdisk.singleusbdiskname(usbdiskname) = True) Then

            ' find the files to be copied and verified from the SDMemory
            If (System.IO.Directory.Exists("\SDMemory\ADP600\User Guides") = True) Then
                ' make a list of all pdfs in the ADP600\User Guides\ADP60 etc.. etc..
                Dim instdirs As System.IO.DirectoryInfo = New System.IO.DirectoryInfo("\SDMemory\ADP600\User Guides")
                ' Only subdirectories whose names start with the first three characters of the
                ' instrument model are searched.
                Dim instdir() As System.IO.DirectoryInfo = instdirs.GetDirectories(instrument.model.Substring(0, 3) + "*")
                Dim guides() As System.IO.FileInfo

                If (okay = True) Then
                    For n As Integer = 0 To (instdir.Length - 1)
                        guides = instdir(n).GetFiles("*.pdf")

                        ' A directory contributes its PDF only when it holds exactly one; with
                        ' none or several it is skipped without a message.
                        If (guides.Length = 1) Then
                            guidestocopy.Add(guides(0))
                        End If
                    Next
                End If
            End If

            If (System.IO.Directory.Exists("\SDMemory\ADP600\User Software") = True) Then
                ' make a list of all software
                Dim softwaredir() As System.IO.DirectoryInfo
                Dim softwaredirs As New System.IO.DirectoryInfo("\SDMemory\ADP600\User Software")
                Dim softwares() As System.IO.FileInfo

                softwaredir = softwaredirs.GetDirectories()

                For n As Integer = 0 To (softwaredir.Length - 1)
                    softwares = softwaredir(n).GetFiles("*.*")

                    ' Each software directory must hold exactly two files. Index 1 is taken when
                    ' index 0 is named filedetails.dat in any letter case; otherwise index 0 is
                    ' taken. For example, [FileDetails.dat, setup.exe] copies setup.exe.
                    If (softwares.Length = 2) Then
                        If (softwares(0).Name.ToLower = "filedetails.dat") Then
                            softwarestocopy.Add(softwares(1))
                        Else
                            softwarestocopy.Add(softwares(0))
                        End If
                    End If
                Next
            End If


            ' now begin the copy
            picProgress.Visible = True

            ' create the directories if necessary
            Try
                ' Creates the disk's serial-number folder and its User Guides folder; a failure
                ' here skips all copying and the backup and shows the failure message.
                If (System.IO.Directory.Exists(usbdiskname + "\" + instrument.serialno) = False) Then
                    System.IO.Directory.CreateDirectory(usbdiskname + "\" + instrument.serialno)
                End If
                If (System.IO.Directory.Exists(usbdiskname + "\" + instrument.serialno + "\User Guides") = False) Then
                    System.IO.Directory.CreateDirectory(usbdiskname + "\" + instrument.serialno + "\User Guides")
                End If
            Catch ex As Exception
                okay = False
            End Try

            ' copy the guides
            If (okay = True) Then
                ' A failed guide copy sets okay to False, but the loop carries on with the
                ' remaining guides.
                For n As Integer = 0 To (guidestocopy.Count - 1)
                    Try
                        ' Guides are numbered 1 to G out of the combined total of guides and
                        ' software files.
                        updateProgressCopying(guidestocopy.Item(n).Name, n + 1, guidestocopy.Count + softwarestocopy.Count)
                        System.IO.File.Copy(guidestocopy.Item(n).FullName, usbdiskname + "\" + instrument.serialno + "\User Guides\" + guidestocopy.Item(n).Name, True)
                    Catch ex As Exception
                        okay = False
                    End Try
                Next
            End If

            If (okay = True) Then

                ' now create PC Software directory if necessary
                Try
                    ' The serial-number folder check is repeated here before the PC Software
                    ' folder is created.
                    If (System.IO.Directory.Exists(usbdiskname + "\" + instrument.serialno) = False) Then
                        System.IO.Directory.CreateDirectory(usbdiskname + "\" + instrument.serialno)
                    End If
                    If (System.IO.Directory.Exists(usbdiskname + "\" + instrument.serialno + "\PC Software") = False) Then
                        System.IO.Directory.CreateDirectory(usbdiskname + "\" + instrument.serialno + "\PC Software")
                    End If
                Catch ex As Exception
                    okay = False
                End Try

                ' Unlike the guide loop, this loop stops at the first failed software copy, and
                ' the backup below still runs afterwards.
                For n As Integer = 0 To (softwarestocopy.Count - 1)
                    Try
                        ' Software files are numbered after the guides. With 2 guides and 3
                        ' programs, the second program shows as 4 of 5.
                        updateProgressCopying(softwarestocopy.Item(n).Name, guidestocopy.Count + n + 1, guidestocopy.Count + softwarestocopy.Count)
                        System.IO.File.Copy(softwarestocopy.Item(n).FullName, usbdiskname + "\" + instrument.serialno + "\PC Software\" + softwarestocopy.Item(n).Name, True)
                    Catch ex As Exception
                        okay = False
                        Exit For
                    End Try
                Next

                updateProgressBackingup()

                ' The backup runs whenever okay was still True after the guide copies, whatever
                ' the software copies did.
                usbdisk.backup(False)
            End If

            picProgress.Visible = False

            ' Success lists both target folders and sets the copy step's bit with Or. A failure
            ' shows message 227 and leaves the bit clear, so the step can be retried.
            If (okay = True) Then
                Dim msg As String = "   " + usbdiskname + "\" + instrument.serialno + "\PC Software" & vbCrLf & "   " + usbdiskname + "\" + instrument.serialno + "\User Guides"

                msgpopup.showdialog(lang.names(311), lang.dialogs(422) & vbCrLf & vbCrLf & msg, "", 2, False, False, False, False, False, True)

                progress = (progress And &HFE) Or progresses.copytousb
            Else
                msgpopup.showdialog(lang.names(311), lang.dialogsnext(227, 1), "", 7, False, False, False, False, False, True)
            End If
        Else
            msgpopup.showdialog(lang.names(311), lang.dialogsnext(218, 1), "", 1, False, False, False, False, False, True)
        End If

        ' Redrawn on every outcome so the button leaves its pressed state and shows the current
        ' bit.
        updateCopytoUSB(1)

        ' Clears whatever the popups left in quittomeasurementdisplay, so the wizard stays open.
        menus.quittomeasurementdisplay = classmenu.enumQuitToMeasDisplay.no
    End Sub

    Private Sub updateProgressCopying(ByVal filename As String, ByVal fileno As Integer, ByVal nooffiles As Integer)
        ' Draws straight onto the control with CreateGraphics instead of assigning an image, so
        ' each update appears at once between file copies.
        Dim g As Graphics = picProgress.CreateGraphics
        Dim s As New System.Text.StringBuilder

        g.Clear(mainbackcolour)

        Dim p As New Pen(Color.Black)
        g.DrawRectangle(p, 0, 0, picProgress.Width - 1, picProgress.Height - 1)
        p.Dispose()

        ' lang.dialogs(477) is used as a format string taking the file number and total as its two
        ' arguments.
        s.AppendFormat(lang.dialogs(477), fileno.ToString, nooffiles.ToString)
        g.DrawString(s.ToString, ftmenubutton, sbtextonform, 16, 10)

        ' Allows picProgress.Width minus 40 pixels for the name. Because the name is drawn at x
        ' 32, a 300-pixel box gives 260 pixels, ending 8 pixels short of the right edge.
        trimstring(g, ftmenuvalue, filename, "...", picProgress.Width - (2 * 16) - 8)
        g.DrawString(filename, ftmenuvalue, sbtextonform, 32, 42)
        g.Dispose()
    End Sub

    Private Sub updateProgressBackingup()
        Dim g As Graphics = picProgress.CreateGraphics

        g.Clear(mainbackcolour)

        Dim p As New Pen(Color.Black)
        g.DrawRectangle(p, 0, 0, picProgress.Width - 1, picProgress.Height - 1)
        p.Dispose()
        ' Shown after the copy loops and just before usbdisk.backup; the caller hides the box once
        ' the backup returns.
        g.DrawString(lang.dialogs(234), ftmenubutton, sbtextonform, 16, 10)
        g.Dispose()

    End Sub
End Class
