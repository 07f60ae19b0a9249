' Shows the power-up splash while a background thread loads the program, then closes the form with
' OK once loading is finished. On load, the form shows the assembly name and version, picks the
' logo image and starts two timers. The progress timer starts the load thread on its first tick.
' It then polls the shared progress counter that the thread advances until the counter reaches
' PROGRESS_FINISHED. Holding the logo or the hidden picture sets flags that the thread reads once
' each. When a flag is set, the thread runs the default or restore menus on the UI thread through
' Invoke.
Imports System.Reflection

Public Class frmPowerUpLoading

    ''' <summary>
    ''' Assembly name and version text, shown in labSoftwareData and put back there when a held
    ''' press is released.
    ''' </summary>
    Dim appinfo As String = ""

    ''' <summary>
    ''' Written only by the load thread (2 to 12) and by the first progress tick (0 to 1); both
    ''' timers read it, and 0 means the thread has not been started yet.
    ''' </summary>
    Dim progress As Integer = 0
    Const PROGRESS_FINISHED As Integer = 12

    Dim logodown As Boolean = False

    ''' <summary>
    ''' 0 means not held and 1 means held. The thread sets it to 2 after its one check, so a new
    ''' press is ignored until a MouseUp puts it back to 0.
    ''' </summary>
    Dim backuprestordown As Byte = 0

    Dim bmcustom As Bitmap
    ''' <summary>
    ''' True only when bmcustom passed the size check and is the image shown in PictureBox1.
    ''' </summary>
    Dim custombitmap As Boolean

    ''' <summary>
    ''' Created when the form is constructed and used by the spinner to paint straight onto the form
    ''' surface at a fixed position.
    ''' </summary>
    Dim gfrm As Graphics = Me.CreateGraphics

    ''' <summary>
    ''' Moves the progress bar to the thread's step and draws the next spinner frame. For example,
    ''' progress 6 gives 6 / 11 * 100, about 54.5, and progress 11 gives 100.
    ''' </summary>
    Private Sub timerSpinner_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerSpinner.Tick
        ' Static, so the frame index survives between ticks and cycles through 0 to 7.
        Static injindex As Integer = 0

        bsprogressbarLoading.value = ((progress / (PROGRESS_FINISHED - 1)) * 100)

        Using bmspinner As Bitmap = My.Resources.bm_smallspinnerblack
            ' The source rectangle picks one 16-pixel-wide frame from a horizontal strip; frame 3,
            ' for example, is taken from x 48 to 63.
            gfrm.DrawImage(bmspinner, New Rectangle(56, 147, 16, 16), New Rectangle(injindex * 16, 0, 16, 16), GraphicsUnit.Pixel)
        End Using

        injindex = injindex + 1
        ' Wraps after index 7, so the strip is treated as eight frames.
        If injindex > 7 Then
            injindex = 0
        End If

    End Sub

    Private Sub frmPowerUpLoading_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The cursor is hidden for the whole splash; nothing in this form shows it again.
        Cursor.Hide()

        'Application=MyApplication, Version=1.1.1.0, Culture=neutral, PublicKeyToken=null 
        Dim words() As String
        Dim fullname As String = (System.Reflection.Assembly.GetExecutingAssembly.GetName.FullName)
        words = fullname.ToString.Split(","c)
        ' words(1) keeps the space that followed the comma, so the text reads "name, Version=…".
        ' The culture and key parts are dropped.
        appinfo = "Application=" & words(0) & ", " & words(1)

        'Application=MyApplication 
        'Version=1.1.1.0 

        labSoftwareData.Text = appinfo
        labSoftwareData.Font = ftmenuvalue
        labStatus.Font = ftmenubutton
        labCopyright.Font = ftmenuvalue

        'logo
        custombitmap = False
        ' A custom logo on the SD card replaces the built-in one only if its width and height
        ' match exactly; otherwise it is disposed and the built-in logo is used.
        Const pathname As String = "\SDMemory\ADP600\Pictures\poweruplogo.png"
        If System.IO.File.Exists(pathname) = True Then

            bmcustom = New Bitmap(pathname)
            If (bmcustom.Width = My.Resources.bm_poweruplogo.Width) And (bmcustom.Height = My.Resources.bm_poweruplogo.Height) Then
                custombitmap = True
            Else
                bmcustom.Dispose()
            End If
        End If
        If custombitmap = True Then
            PictureBox1.Image = bmcustom
        Else
            PictureBox1.Image = My.Resources.bm_poweruplogo
        End If

        ' Called once by hand so the bar and first spinner frame appear at once, before the
        ' progress timer is enabled and loading begins.
        timerSpinner_Tick(sender, e)
        timerProgress.Enabled = True

    End Sub

    ''' <summary>
    ''' Turns itself off on entry so a tick's work cannot overlap the next tick, and turns back on
    ''' in every branch except the finished one.
    ''' </summary>
    Private Sub timerProgress_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerProgress.Tick
        timerProgress.Enabled = False

        Select Case progress
            Case 0
                ' Set to 1 before the thread starts so the next tick falls into Case Else and a
                ' second thread is never started.
                progress = 1

                startLoad()

                timerProgress.Enabled = True
            Case PROGRESS_FINISHED

                ' start tcp server
                If config.service.networkcomms Then
                    If EthernetConnected() Then
                        TCPServerStart()
                    End If
                End If

                timerSpinner.Enabled = False

                ' Setting DialogResult closes the form when it was shown modally.
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Case Else
                timerProgress.Enabled = True
        End Select

    End Sub

    Private Sub startLoad()
        Dim tloadprocess As New System.Threading.Thread(AddressOf threadTaskLoad)
        ' A background thread does not keep the process alive if the application exits during
        ' loading.
        tloadprocess.IsBackground = True
        tloadprocess.Start()
    End Sub

    ''' <summary>
    ''' Runs off the UI thread and steps progress from 2 up to 12 in a fixed order. Any work that
    ''' shows dialogs is passed to the UI thread with Me.Invoke, which blocks here until that work
    ''' returns.
    ''' </summary>
    Private Sub threadTaskLoad()

        'wait for powerup loading mainform to complete callback
        System.Threading.Thread.Sleep(1000)

        progress = 2

        ' The shared flag makes the button, icon and seven-segment bitmaps get built only once,
        ' even if this form is shown again.
        If uiobjectsloaded = False Then

            'buttons
            setupbmbuttonsblank()

            'icons
            Dim gr As Graphics = Me.CreateGraphics
            setupmenuicons(gr)

            init7segbitmaps()

            createpeltiericons()

            uiobjectsloaded = True

        End If

        progress = 3

        'language
        lang.loadavailable(False)
        ' The list of available languages is loaded first, then English is selected as the
        ' starting language.
        lang.loadlanguage("ENGLISH")

        progress = 4

        ' The hidden area must still be held when loading reaches this point, about a second in.
        ' The restore runs before the databases below are loaded.
        ' The dialogs below run on the splash's own thread: a modal dialog disables and redraws every
        ' open form, and this thread drawing the splash beside its timers can crash the program.
        If backuprestordown = 1 Then
            Me.Invoke(New MethodInvoker(AddressOf backuprestoresettings))
        End If
        ' Whatever the hidden area's state was, it is now set to 2, so a press that starts after
        ' this point is ignored.
        backuprestordown = 2

        instrument.load("\SDMemory\ADP600\Databases\instrument.sdf", False)
        maintenance.load(0, False)
        maintenance.serviceinspection.load_recommendedfrequency()

        digipol.load()

        progress = 5

        newcalib.load()
        digipol.filters.load()
        linearisation.load()

        progress = 6

        methods.loadfromdatabase()

        progress = 7

        scales.loadfromdatabase()
        progress = 8

        tcs.loadfromdatabase()

        progress = 9


        ' Config is loaded here because setupregistry and the finished branch of the progress
        ' timer both read config.service later.
        config.loadfromdatabase()

        result.updatedatabaseifrequired()

        progress = 10

        users.loadfromdatabase()
        ' Users are loaded before the password cache is built, and before setupregistry reads
        ' users.member(2).
        userauthenticator.createpasswordcache()

        progress = 11

        methods.initselectedmethod()

        setupzerospanmethods()
        setupregistry()

        syslog.add(classsyslog.types.PROGRAMPOWERUP, "Instrument powered ON.")

        ' The logo must still be held when the thread reaches this late point. Invoke waits for
        ' the startup menu to close, so progress stays at 11 and the splash stays up meanwhile.
        If logodown = True Then
            Me.Invoke(New MethodInvoker(AddressOf startupmenu))
        End If

        ' The progress timer sees this value on its next tick and finishes the power-up.
        progress = PROGRESS_FINISHED

    End Sub

    ''' <summary>
    ''' Forces fixed values for the FTP server, input panel, keyboard repeat, clock, network boot
    ''' and backlight. Each value is read with "" as its default, so a missing value counts as
    ''' different and gets written. Only the FTP keys set customereditions, which triggers the
    ''' account refresh further down.
    ''' </summary>
    Private Sub setupregistry()
        Dim customereditions As Boolean = False

        Dim reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Comm\FTPD", True)

        ' A DWord value converts to its decimal text here, so a stored 1 compares equal to "1".
        Dim ftpauthentication As String = reg.GetValue("UseAuthentication", "")
        If ftpauthentication <> "1" Then
            reg.SetValue("UseAuthentication", 1, Microsoft.Win32.RegistryValueKind.DWord)
            customereditions = True
        End If

        Dim ftpanonymous As String = reg.GetValue("AllowAnonymous", "")
        If ftpanonymous <> "0" Then
            reg.SetValue("AllowAnonymous", 0, Microsoft.Win32.RegistryValueKind.DWord)
            customereditions = True
        End If

        Dim ftpanonymousupload As String = reg.GetValue("AllowAnonymousUpload", "")
        If ftpanonymousupload <> "0" Then
            reg.SetValue("AllowAnonymousUpload", 0, Microsoft.Win32.RegistryValueKind.DWord)
            customereditions = True
        End If

        Dim ftpbasedir As String = reg.GetValue("BaseDir", "")
        ' A trailing backslash is appended before comparing, so a stored "\SDMemory\ADP600"
        ' matches. Substring writes the target without its last backslash.
        If (ftpbasedir & "\") <> "\SDMemory\ADP600\" Then
            reg.SetValue("BaseDir", "\SDMemory\ADP600\".Substring(0, "\SDMemory\ADP600\".Length - 1))
            customereditions = True
        End If
        Dim ftpcurdir As String = reg.GetValue("DefaultDir", "")
        If (ftpcurdir & "\") <> "\SDMemory\ADP600\User\" Then
            reg.SetValue("DefaultDir", "\SDMemory\ADP600\User\".Substring(0, "\SDMemory\ADP600\User\".Length - 1))
            customereditions = True
        End If

        reg.Close()

        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("ControlPanel\SIP", True)

        Dim turnoffautodeploy As String = reg.GetValue("TurnOffAutoDeploy", "")
        If turnoffautodeploy <> "1" Then
            reg.SetValue("TurnOffAutoDeploy", 1, Microsoft.Win32.RegistryValueKind.DWord)
        End If

        Dim siptrayicon As String = reg.GetValue("Disabled", "")
        If siptrayicon <> "0" Then
            reg.SetValue("Disabled", 0, Microsoft.Win32.RegistryValueKind.DWord)
        End If

        reg.Close()

        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("ControlPanel\Keybd", True)
        Dim keyboardautorepeat As String = reg.GetValue("RepeatRate", "")
        If keyboardautorepeat <> "0" Then
            reg.SetValue("RepeatRate", 0, Microsoft.Win32.RegistryValueKind.DWord)
        End If

        reg.Close()

        reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Clock", True)
        Dim autodst As String = reg.GetValue("AutoDST", "")
        If autodst <> "0" Then
            reg.SetValue("AutoDST", 0, Microsoft.Win32.RegistryValueKind.DWord)
        End If
        reg.Close()

        reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Comm\FEC1\Parms\TcpIp", True) 'dont zero fec6!, this is the usb<->ethernet
        Dim usebootipconfig As String = reg.GetValue("UseBootIpConfig", "")
        If usebootipconfig <> "0" Then
            reg.SetValue("UseBootIpConfig", 0, Microsoft.Win32.RegistryValueKind.DWord)
        End If

        ' The user at index 2 of users.member supplies the pin that becomes the administrator
        ' password.
        If customereditions = True Then 'major changes made (instrument was reset), reset is retained after power off
            Dim username As String = "administrator"

            NTLMSetUserInfo(username, users.member(2).pin)


            users.refreshftpservice()

            config.service.activesyncenabled = 1
            config.service.activesyncenableupdateregistry()

        End If
        reg.Close()

        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("ControlPanel\Backlight", True)
        ' The backlight range is forced to 10 through 255.
        Dim backlightpwmminvalue As String = reg.GetValue("BacklightPwmMinValue", "")
        If backlightpwmminvalue <> "10" Then
            reg.SetValue("BacklightPwmMinValue", 10, Microsoft.Win32.RegistryValueKind.DWord)
        End If
        Dim backlightpwmmaxvalue As String = reg.GetValue("BacklightPwmMaxValue", "")
        If backlightpwmmaxvalue <> "255" Then
            reg.SetValue("BacklightPwmMaxValue", 255, Microsoft.Win32.RegistryValueKind.DWord)
        End If
        reg.Close()

    End Sub

    ''' <summary>
    ''' Holding the logo asks for the startup menu; releasing it cancels the request.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        logodown = True
        labSoftwareData.Text = "Default Request - " & appinfo
    End Sub
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        logodown = False
        labSoftwareData.Text = appinfo
    End Sub

    ''' <summary>
    ''' The outer loop repeats only when the user accepts the retry offered after a failure. Inside
    ''' it, the user first picks an instrument folder on the USB disk, then one of its backups.
    ''' </summary>
    Private Sub restorememoryfromusb()
        Dim success As Boolean = True
        Dim done As Boolean = False
        Dim fromusb As Boolean = False
        Dim repeat As Boolean = False
        Dim pos2 As Integer
        Dim pos As Integer
        Dim incompatible As Boolean = False

        Dim foldernames(0) As String
        Dim usblist() As String
        foldernames(0) = ""

        Do

            'reset flag
            incompatible = False

            usblist = usbdisk.restoreoptionsinstr()
            If usblist.Length > 0 Then
                pos = 0
                Do
                    pos2 = 0
                    alist.autolistfromarray(pos, lang.dialogs(491), usblist, False, True, False) 'select instrument to restore from usb (instr #1) ?
                    If alist.action = classalist.actionresult.selected Then

                        If usbdisk.restoreoptionsbackup(usblist(pos), foldernames) = True Then
                            ' Grows the array by one slot and puts the cancel text last; three
                            ' backup names become four entries, with cancel at index 3.
                            ReDim Preserve foldernames(foldernames.Length)
                            foldernames(foldernames.Length - 1) = lang.keyrefs(26)


                            alist.autolistfromarray(pos2, usblist(pos), foldernames, False, True, False)
                            If alist.action = classalist.actionresult.selected Then
                                ' Cancel is recognised by its display text. Choosing it leaves
                                ' done False, so the instrument list is shown again.
                                If alist.items(pos2).ToString = lang.keyrefs(26) Then 'cancel
                                    done = False
                                Else
                                    done = True
                                End If
                            End If
                        End If
                    End If
                Loop Until (done = True) Or (alist.action = classalist.actionresult.quit)

                ' Restores only when a backup, not cancel, was chosen. A backup that fails the
                ' compatibility check is flagged, so it gets its own failure message.
                If alist.action = classalist.actionresult.selected And (alist.items(pos2).ToString <> lang.keyrefs(26)) Then
                    Dim curusbdisk As String = ""
                    usbdisk.singleusbdiskname(curusbdisk)
                    If usbdisk.clonefoldercompatible(curusbdisk & "\" & usblist(pos) & "\Backups\" & foldernames(pos2) & "\", True) Then
                        success = usbdisk.restorefromfolder(curusbdisk & "\" & usblist(pos) & "\Backups\" & foldernames(pos2))
                    Else
                        success = False
                        incompatible = True
                    End If
                Else
                    ' Quitting the list sets fromusb, which skips every message and ends the loop.
                    fromusb = True
                End If

            Else
                ' No instrument folders on the disk counts as a failed restore, so the failure
                ' dialog with its retry choice appears.
                success = False
            End If

            repeat = False
            If fromusb = False Then
                If success = True Then
                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(523), "", 2, False, False, False, False, False, True) 'restore to memory completed successfully

                    'show in status
                    syslog.add(classsyslog.types.RestoreMemory, "Memory restored from backup. (" & foldernames(pos2) & ")")

                Else
                    If incompatible = True Then
                        ' A result of 1 from either failure dialog logs the failure and runs the
                        ' whole selection again.
                        If msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(524, 1), lang.keyrefs(24), 7, False, False, False, False, False, True) = 1 Then
                            syslog.add(classsyslog.types.RestoreMemory, "Memory restored failed. (not compatible, " & foldernames(pos2) & ")")
                            repeat = True
                        End If
                    Else
                        If msgpopup.showdialog(lang.dialogs(9), lang.dialogs(526), lang.keyrefs(24), 7, False, False, False, False, False, True) = 1 Then
                            syslog.add(classsyslog.types.RestoreMemory, "Memory restored failed. (" & foldernames(pos2) & ")")
                            repeat = True
                        End If
                    End If

                End If
            End If

        Loop While repeat = True

    End Sub

    ''' <summary>
    ''' Lists the subfolders of \SDMemory\ADP600\User\Backups, under the User folder that
    ''' setupregistry makes the FTP default directory. The chosen one is restored, with the same
    ''' messages and retry as the USB restore.
    ''' </summary>
    Private Sub restorememoryfromftp()

        Dim pos As Integer
        Dim backupfolder As String
        Dim backuplist() As String
        Dim d As System.IO.DirectoryInfo
        Dim directoryInfo As System.IO.DirectoryInfo
        Dim success As Boolean = True
        Dim fromcancel As Boolean = False
        Dim repeat As Boolean = False
        Dim incompatible As Boolean = False

        Do

        success = True
        fromcancel = False
        repeat = False
        incompatible = False
        backupfolder = ""
        ' Starts from an empty array; each backup folder found adds one slot at the end.
        ReDim backuplist(-1)

        'build list of available memory backups
        incompatible = False
        d = New System.IO.DirectoryInfo("\SDMemory\ADP600\User\Backups")
        If d.Exists = True Then
            For Each directoryInfo In d.GetDirectories()
                ReDim Preserve backuplist(backuplist.Count)
                backuplist(backuplist.Count - 1) = directoryInfo.Name
            Next directoryInfo
        Else
            success = False
        End If

        If success = True Then

            alist.autolistfromarray(pos, "Restore from FTP...", backuplist, False, True, False)

            If alist.action = classalist.actionresult.selected Then
                backupfolder = "\SDMemory\ADP600\User\Backups\" & backuplist(pos)
            Else
                fromcancel = True
            End If

        End If


        ' A missing Backups folder or a cancelled list both end up here as fromcancel, so the
        ' routine ends without a message.
        If (success = True) And (fromcancel = False) And (alist.action = classalist.actionresult.selected) Then
            ' Both the check and the restore get the path with a trailing backslash.
            If usbdisk.clonefoldercompatible(backupfolder & "\", True) Then
                success = usbdisk.restorefromfolder(backupfolder & "\")
            Else
                success = False
                incompatible = True
            End If
        Else
            fromcancel = True
        End If

        If fromcancel = False Then
            If success = True Then
                msgpopup.showdialog(lang.dialogs(9), lang.dialogs(523), "", 2, False, False, False, False, False, True) 'restore to memory completed successfully

                'show in status
                syslog.add(classsyslog.types.RestoreMemory, "Memory restored from backup. (" & backupfolder & ")")

            Else
                If incompatible = True Then

                    If msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(524, 1), lang.keyrefs(24), 7, False, False, False, False, False, True) = 1 Then
                        syslog.add(classsyslog.types.RestoreMemory, "Memory restored failed. (not compatible, " & backupfolder & ")")
                        repeat = True
                    End If
                Else
                    If msgpopup.showdialog(lang.dialogs(9), lang.dialogs(526), lang.keyrefs(24), 7, False, False, False, False, False, True) = 1 Then
                        syslog.add(classsyslog.types.RestoreMemory, "Memory restored failed. (" & backupfolder & ")")
                        repeat = True
                    End If
                End If
            End If
        End If

        Loop While repeat = True

    End Sub

    Private Sub restorememory()

        Dim catlist() As String = {"usb", "ftp"}
        Dim catpos As Integer = 0
        ' Offers USB or FTP as the source of the restore; the choice is read back from
        ' alist.curpos.
        alist.autolistfromarray(catpos, "Restore from...", catlist, False, True, False)
        If alist.action = classalist.actionresult.selected Then
            If alist.curpos = 0 Then ' usb
                restorememoryfromusb()
            Else 'ftp
                restorememoryfromftp()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke from the load thread. It paints the header in the
    ''' success colour before the popup asks what to do.
    ''' </summary>
    Private Sub startupmenu()

        headerinfographic.Clear(Color.Black)
        headerinfographic.FillRectangle(New SolidBrush(COLOUR_HEADER_SUCCESS), 0, 0, headerinfobitmap.Width, 74)
        drawHeaderTime(headerinfographic, COLOUR_HEADER_SUCCESS, True)

        ' Result 1 opens restore and result 2 opens the default settings. Any other result just continues
        ' power-up.
        Dim result As Integer = msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(481, 5), lang.keyrefsmuli({42, 43}), 9, True, False, False, False, False, True)
        If result = 1 Then
            restorememory()
        ElseIf result = 2 Then
            ' Clears the header drawing before the default settings form opens.
            headergraphic.Clear(Color.Black)
            frmMenuServiceToolsDefault.ShowDialog()
        End If

    End Sub

    Private Sub picHiddenService_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHiddenService.MouseDown
        ' Only a fresh press from state 0 counts, so once the thread has set 2 a press does
        ' nothing until it is released.
        If backuprestordown = 0 Then
            backuprestordown = 1
            labSoftwareData.Text = "Backup/Restore Request - " & appinfo
        End If
    End Sub

    Private Sub picHiddenService_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHiddenService.MouseUp
        ' Release always returns to 0, even after the thread's check. A later press changes the
        ' label again, but the thread no longer reads the flag.
        backuprestordown = 0
        labSoftwareData.Text = appinfo
    End Sub

End Class
