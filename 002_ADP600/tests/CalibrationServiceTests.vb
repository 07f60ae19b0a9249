' Calibration menu (zero, span, undo, calibration report, warning frequency) and the hidden Service menu
' (reached from the main menu by holding items 2-5-1-4 or typing 9-1-2-9). The sample in the cell is the
' device stand-in's ADP600_SAMPLE_ROTATION, here the file RotationFile, read again at each measurement.
Imports System.Reflection
Imports System.Threading

Public Class CalibrationServiceTests

    Private Const RotationFile As String = "/tmp/adp600-rotation"
    Private Const Storage As String = "/SDMemory/ADP600"

#Region "Calibration menu"

    <Fact>
    Public Sub ZeroSpanAndUndoFromTheCalibrationMenuSetTheReadingAndTheWarningFrequencyWarnsOnRead()
        Sample(0)
        FreshStorage()
        PowerOnState()
        RunProgram(Sub()
                       Press(WaitForForm(Of frmMenuSetupWizardLang)(120), "picLang0")
                       Press(WaitForForm(Of frmMenuSetupWizard)(), "picQuit")
                       Dim main As frmMeasurementDisplay = WaitForForm(Of frmMeasurementDisplay)()
                       WaitUntil(Function() digipolstartup.status = classThreadPolStartup.STATUSES.finishedstartup, 120, "the polarimeter start-up")
                       Dim cal As optics.classcalib.classcalibwavelen = optics.newcalib.returncalibwavelen(589)

                       ' zero on the empty cell: the stand-in's null of 0.05° becomes the zero constant
                       Press(CalibrationMenu(main), "picMenu0")
                       Answer(lang.dialogsnext(274, 2), "picOption0")
                       WaitForRead()
                       Assert.True(Math.Abs(cal.current_zero_const + 0.05) < 0.001, "zero " & cal.current_zero_const & " stage " & digipolfullread.stage.ToString() & " errors " & digipolfullread.errors & " status " & digipolfullread.status & " lamp " & digipol.lampstatus & " polstatus " & digipol.status.ToString())

                       ' a sample of 10° spanned to 10.5: the next reading of it shows 10.5
                       Sample(10)
                       Read(main)
                       Assert.Equal(10.0, result.average.reading, 3)
                       Press(CalibrationMenu(main), "picMenu1")
                       Enter("10.5")
                       Answer(String.Format(lang.dialogs(43), "10.500", "").Split("("c)(0).Trim(), "picOption0")
                       WaitForRead()
                       Assert.Equal(1.05, cal.current_span_const, 4)
                       Assert.Equal("1.050|1.000", Sqlite(Storage & "/Databases/sensor.sdf", "SELECT printf('%.3f|%.3f', current_span_const, undo_span_const) FROM calib WHERE wavelength=589"))
                       Read(main)
                       Assert.Equal(10.5, result.average.reading, 3)

                       ' the calibration report as PDF (recording to the PDF printer), with its MD5 beside it
                       Dim menu As frmMenuCalibration = CalibrationMenu(main)
                       config.record.mode = 1
                       config.record.printer = 3
                       Press(menu, "picMenu3")
                       Press(Screen(Of frmMenuCalibrationReport)(), "picPrint")
                       Answer(lang.dialogs(431), "picOption0")
                       Press(Screen(Of frmMenuCalibrationReport)(), "picQuit")
                       config.record.mode = 2
                       config.record.printer = 0
                       Dim pdf As String = Directory.GetFiles(Storage & "/User/PDFs", "*_CalibReport.pdf", SearchOption.AllDirectories).Single()
                       Dim text As String = PdfText(pdf)
                       Assert.Contains("589 nm", text)
                       Assert.Contains(cal.current_zero_date_regional, text)
                       Assert.Contains(cal.current_span_details, text)
                       Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
                           Assert.Equal(md5.ComputeHash(File.ReadAllBytes(pdf)), File.ReadAllBytes(Path.ChangeExtension(pdf, ".md5")))
                       End Using

                       ' undo brings back the previous constants and reading
                       Press(menu, "picMenu2")
                       Answer(String.Format(lang.dialogsnext(277, 2), "589"), "picOption0")
                       WaitUntil(Function() Sqlite(Storage & "/Databases/sensor.sdf", "SELECT printf('%.3f', current_span_const) FROM calib WHERE wavelength=589") = "1.000", 10, "the previous span constant")

                       ' warning frequency 1 day, kept on leaving the menu (even after a span entry cancelled
                       ' since); a span 2 days old then warns on Read
                       Press(menu, "picMenu4")
                       Enter("1")
                       Press(menu, "picMenu1")
                       Press(Screen(Of frm_UINumericEntry)(), "picQuit")
                       Press(menu, "picQuit")
                       Press(Screen(Of frmMenu)(), "picQuit")
                       WaitUntil(Function() StoredConfig("calib_warningfreq") = "1", 10, "the warning frequency stored on leaving the menu")
                       Read(main)
                       Assert.Equal(10.0, result.average.reading, 3)
                       cal.lastspanday = Now.AddDays(-2)
                       Press(main, "picButRead")
                       Answer(String.Format(lang.dialogsnext(211, 2), "2"), "picOption0")
                       WaitForRead()
                       Assert.Contains("Calibration warning ignored. (2 days since last span)", Sqlite(Storage & "/Databases/syslog.sdf", "SELECT text FROM syslog"))

                       Hold(main, "picButMenu", 2500)
                       Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                   End Sub)
    End Sub

    <Fact>
    Public Sub SpanAimIsLimitedAndSpanIsRefusedWithAutozeroOrANonStandardMethod()
        Loaded()
        modpolarimeter.initialiseports()
        Assert.NotEqual(0L, ftdi_pol_handle)
        users.loginuser(classusers.special.maintenance) ' as the measurement screen's Menu does on a fresh instrument
        ' an aim beyond 1040 comes back as 1040 with the range noted; quitting leaves the stored aim
        RunOnUi(Sub() Call New frmMenuCalibration().ShowDialog(),
                Sub()
                    Dim menu As frmMenuCalibration = Screen(Of frmMenuCalibration)()
                    Press(menu, "picMenu1")
                    Enter("2000")
                    WaitUntil(Function() numin.value = 1040 AndAlso numin.note.StartsWith(String.Format(lang.dialogs(298), "-1040", "1040")), 10, "the aim limited to 1040")
                    Press(Screen(Of frm_UINumericEntry)(), "picQuit")
                    Press(menu, "picQuit")
                End Sub)
        Assert.Equal(60.95F, optics.newcalib.returncalibwavelen(589).current_span_aim)
        Assert.False(digipolfullread.busy)

        ' with autozero on, or a method not at multiplier 1 (nor built-in scale, range 3, built-in TC), span stays shut
        optics.autozero = 1
        SpanIsRefused()
        optics.autozero = 0
        methods.items(0).multi = 2
        SpanIsRefused()
    End Sub

    <Fact>
    Public Sub CalibrationReportGoesToTheUsbAndTheNetworkPrinter()
        Loaded()
        Dim usbprinter As String = "/tmp/adp600-usbprinter.txt"
        Environment.SetEnvironmentVariable("ADP600_PRINTER_FILE", usbprinter)
        config.record.mode = 1
        config.record.printer = 2
        PrintCalibrationReport()
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 9100)
        listener.Start()
        Dim received = Tasks.Task.Run(Function()
                                          Using client As Net.Sockets.TcpClient = listener.AcceptTcpClient()
                                              Return New StreamReader(client.GetStream(), Text.Encoding.ASCII).ReadToEnd()
                                          End Using
                                      End Function)
        config.record.printer = 4
        PrintCalibrationReport()
        Assert.True(received.Wait(10000))
        listener.Stop()
        For Each printed As String In {File.ReadAllText(usbprinter), received.Result}
            Assert.Contains("Calibration Report" & vbCrLf, printed)
            Assert.Contains("ADP660 Serial No " & globals.instrument.serialno, printed)
            For Each filter As String In digipol.filters.available()
                Assert.Contains("Wavelength: " & filter & " nm" & vbCrLf & "Last Zero:", printed)
            Next
        Next
    End Sub

    Private Shared Sub PrintCalibrationReport()
        RunOnUi(Sub() Call New frmMenuCalibrationReport().ShowDialog(),
                Sub()
                    Press(Screen(Of frmMenuCalibrationReport)(), "picPrint")
                    Answer(lang.dialogs(431), "picOption0")
                    Press(Screen(Of frmMenuCalibrationReport)(), "picQuit")
                End Sub)
    End Sub

    Private Shared Sub SpanIsRefused()
        RunOnUi(Sub() Call New frmMenuCalibration().ShowDialog(),
                Sub()
                    Dim menu As frmMenuCalibration = Screen(Of frmMenuCalibration)()
                    Press(menu, "picMenu1")
                    Thread.Sleep(700)
                    Assert.Empty(OpenForms().OfType(Of frm_UINumericEntry)().Where(Function(f) f.Visible))
                    Press(menu, "picQuit")
                End Sub)
    End Sub

#End Region

#Region "Service menu"

    <Fact>
    Public Sub ServiceMenuByHeldItemsSetsAFiltersConstantsAndStepsWhichTheNextReadingUses()
        Sample(10)
        FreshStorage()
        PowerOnState()
        RunProgram(Sub()
                       Press(WaitForForm(Of frmMenuSetupWizardLang)(120), "picLang0")
                       Press(WaitForForm(Of frmMenuSetupWizard)(), "picQuit")
                       Dim main As frmMeasurementDisplay = WaitForForm(Of frmMeasurementDisplay)()
                       WaitUntil(Function() digipolstartup.status = classThreadPolStartup.STATUSES.finishedstartup, 120, "the polarimeter start-up")
                       Read(main)
                       Assert.Equal(10.05, result.average.reading, 3) ' not zeroed yet

                       ' holding main menu items 2, 5, 1 and 4 opens the Service menu, which switches the lamp on
                       digipol.LampOffOn(0) ' as the measurement screen's idle timer does
                       Press(main, "picButMenu")
                       Dim menu As frmMenu = Screen(Of frmMenu)()
                       For Each item As Integer In {1, 4, 0, 3}
                           Hold(menu, "picMenu" & item, 2500)
                       Next
                       Press(Screen(Of frmMenuService)(), "picMenu1")
                       Assert.Equal(1, CInt(digipol.lampstatus))
                       Press(Screen(Of frmMenuServiceCalibration)(), "picMenu0")
                       Choose("589 nm")
                       Press(Screen(Of frmMenuServiceCalibrationFilter)(), "picMenu3")
                       Dim calib As frmMenuServiceCalibrationFilterCalib = Screen(Of frmMenuServiceCalibrationFilterCalib)()
                       Press(calib, "picMenu0")
                       Enter("-0.05")
                       Press(calib, "picMenu1")
                       Enter("1.1")
                       Press(calib, "picMenu5")
                       Answer("Use Factory Span", "picOption0")
                       Press(calib, "picQuit")
                       ' steps are limited to 203..2000; the reading then scans the number entered
                       Dim filter As frmMenuServiceCalibrationFilter = Screen(Of frmMenuServiceCalibrationFilter)()
                       Press(filter, "picMenu2")
                       Enter("5000")
                       WaitUntil(Function() numin.value = 2000 AndAlso numin.note.StartsWith(String.Format(lang.dialogs(298), "203", "2000")), 10, "the steps limited to 2000")
                       Enter("400")
                       Press(filter, "picHome")
                       WaitForForm(Of frmMeasurementDisplay)()
                       WaitUntil(Function() OpenForms().Where(Function(f) f.Visible).Count() = 1, 10, "the measurement screen alone")
                       Assert.Equal("-0.050|1.100", Sqlite(Storage & "/Databases/sensor.sdf", "SELECT printf('%.3f|%.3f', current_zero_const, current_span_const) FROM calib WHERE wavelength=589"))
                       Read(main)
                       Assert.Equal(11.0, result.average.reading, 3)
                       Assert.Equal(400, digipolmeasure.steps)
                       Assert.Equal("400", Sqlite(Storage & "/Databases/sensor.sdf", "SELECT steps FROM filters WHERE wavelength=589"))

                       Hold(main, "picButMenu", 2500)
                       Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                   End Sub)
    End Sub

    <Fact>
    Public Sub ServiceMenuByKeysDefaultsAllSixGroupsAndReArmsTheWizard()
        Loaded()
        modpolarimeter.initialiseports() ' the polarimeter link, which the Service menu switches the lamp on through
        Dim scans As Integer = methods.items(0).scans
        Dim pin As String = users.member(2).pin
        Dim cal As optics.classcalib.classcalibwavelen = optics.newcalib.returncalibwavelen(589)
        cal.current_span_const = 1.2F
        cal.save(SQL.SQL_Connection, SQL.SQL_Command)
        methods.items(0).scans = scans + 2
        methods.items(0).save()
        users.member(2).pin = "4321"
        users.member(2).save()
        config.read.recurrence = 1
        config.read.save()
        config.calib.warningfreq = 9
        config.calib.save()
        config.service.setupwizard = 0
        config.service.save()
        syslog.add(classsyslog.types.normal, "before the defaults")

        RunOnUi(Sub() Call New frmMenu().ShowDialog(),
                Sub()
                    ' typing 9-1-2-9 on the main menu opens the Service menu
                    Dim menu As frmMenu = Screen(Of frmMenu)()
                    For Each k As Keys In {Keys.D9, Keys.D1, Keys.D2, Keys.D9}
                        Key(menu, k)
                    Next
                    Press(Screen(Of frmMenuService)(), "picMenu0")
                    Press(Screen(Of frmMenuServiceTools)(), "picMenu5")
                    Dim defaults As frmMenuServiceToolsDefault = Screen(Of frmMenuServiceToolsDefault)()
                    For item As Integer = 0 To 5
                        Press(defaults, "picMenu" & item)
                        Choose("yes")
                    Next
                    Press(defaults, "picQuit")
                    Answer(lang.dialogsnext(21, 1), "picOption0")
                    Press(Screen(Of frmMenuServiceTools)(), "picHome")
                End Sub)

        Assert.Equal("1.000", Sqlite(Storage & "/Databases/sensor.sdf", "SELECT printf('%.3f', current_span_const) FROM calib WHERE wavelength=589"))
        Assert.Equal(scans, methods.items(0).scans)
        Assert.Equal(pin, users.member(2).pin)
        Assert.Equal("0", StoredConfig("read_recurrence"))
        Assert.Equal("0", StoredConfig("calib_warningfreq"))
        Assert.Equal("1", StoredConfig("service_setupwizard"))
        Assert.Equal("Instrument defaulted (Calibration, Mode / Methods, Users, Reading (UDS/TC etc), System, Data (Logs etc)).",
                     Sqlite(Storage & "/Databases/syslog.sdf", "SELECT group_concat(text, '|') FROM syslog"))

        ' one group resets only itself and leaves the wizard alone
        config.service.setupwizard = 0
        config.service.save()
        config.calib.warningfreq = 9
        config.calib.save()
        RunOnUi(Sub() Call New frmMenuServiceToolsDefault().ShowDialog(),
                Sub()
                    Dim defaults As frmMenuServiceToolsDefault = Screen(Of frmMenuServiceToolsDefault)()
                    Press(defaults, "picMenu5")
                    Choose("yes")
                    Press(defaults, "picQuit")
                    Answer(lang.dialogsnext(21, 1), "picOption0")
                End Sub)
        Assert.Equal("Instrument defaulted (Data (Logs etc)).", Sqlite(Storage & "/Databases/syslog.sdf", "SELECT group_concat(text, '|') FROM syslog"))
        Assert.Equal("9", StoredConfig("calib_warningfreq"))
        Assert.Equal("0", StoredConfig("service_setupwizard"))
    End Sub

    <Fact>
    Public Sub ServiceSettingsPresetMeasurementSettingsAndStartupLockAreKeptAndTheLockHoldsAtTheNextStart()
        Loaded()
        modpolarimeter.initialiseports() ' the polarimeter link, which the Service menu switches the lamp on through
        users.member(2).pin = "4321"
        config.service.autocalib = 1
        RunOnUi(Sub() Call New frmMenuService().ShowDialog(),
                Sub()
                    Press(Screen(Of frmMenuService)(), "picMenu2")
                    Dim settings As frmMenuServiceSettings = Screen(Of frmMenuServiceSettings)()
                    ' the pre-calibration preset: autocalib and wizard off, administrator PIN 000, ActiveSync on
                    Press(settings, "picMenu0")
                    Choose("pre-calibration")
                    WaitUntil(Function() menus.item(0).value = "pre-calibration", 10, "the preset shown")
                    ' the start-up lock, confirmed
                    Press(settings, "picMenu3")
                    Choose(lang.values(1))
                    Answer("Are you sure you want to turn ON the STARTUP LOCK?", "picOption0")
                    ' the measurement settings, entered one after another
                    Press(settings, "picMenu5")
                    For Each value As String In {"2", "40", "20", "90", "3500", "3100", "1"}
                        Enter(value)
                    Next
                    WaitUntil(Function() digipol.readingalgorithm = 1, 10, "the last measurement setting")
                    Press(settings, "picQuit")
                    Press(Screen(Of frmMenuService)(), "picQuit")
                End Sub)
        Assert.Equal("0|0|1|1", StoredConfig("service_autocalib") & "|" & StoredConfig("service_setupwizard") & "|" & StoredConfig("service_activesyncenabled") & "|" & StoredConfig("service_startuplock"))
        Assert.Equal("000", Sqlite(Storage & "/Databases/CONFIG.SDF", "SELECT pin FROM users WHERE i=2"))
        Assert.Equal("40|90|20|2|3500|3100|1", Sqlite(Storage & "/Databases/sensor.sdf", "SELECT group_concat(value, '|') FROM (SELECT value FROM config WHERE lookup LIKE 'measset%' OR lookup IN ('motorphasepol', 'motorpulsefilter', 'readingalgorithm') ORDER BY lookup)"))

        ' the next power-up loads the lock, and the unlock screen the start shows refuses a made-up code
        Reload()
        Assert.Equal(1, CInt(config.service.startuplock))
        RunOnUi(Sub() Call New frmUnlockScreen().ShowDialog(),
                Sub()
                    Dim unlock As frmUnlockScreen = Screen(Of frmUnlockScreen)()
                    For Each k As Keys In {Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9, Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4}
                        Key(unlock, k)
                    Next
                    Press(unlock, "picSelect")
                    Answer("The key code is incorrect.", "picOption0")
                    Thread.Sleep(500)
                    Assert.True(unlock.Visible)
                    OnUi(unlock, Sub() unlock.Close()) ' the screen has no way out; the test ends here
                End Sub)
        Assert.Equal("1", StoredConfig("service_startuplock"))
    End Sub

    <Fact>
    Public Sub MiscellaneousSettingsSaveTheLampTimingsEnteredAndBackOnTheFirstPageLeavesThem()
        Loaded()
        modpolarimeter.initialiseports() ' the polarimeter link, which the Service menu switches the lamp on through
        RunOnUi(Sub() Call New frmMenuService().ShowDialog(),
                Sub()
                    Press(Screen(Of frmMenuService)(), "picMenu2")
                    Dim settings As frmMenuServiceSettings = Screen(Of frmMenuServiceSettings)()
                    ' the eight lists left as they are, then the three lamp timings
                    Press(settings, "picMenu4")
                    For i As Integer = 1 To 8
                        Choose("Next Setting...")
                    Next
                    For Each value As String In {"601", "31", "32"}
                        Enter(value)
                    Next
                    WaitUntil(Function() config.service.lamponwarmupuvsecs = 32, 10, "the last lamp timing")
                    ' again, and Back on the first page
                    Press(settings, "picMenu4")
                    WaitUntil(Function() alist.title = "Disable Setup When Reading", 10, "the first page")
                    Press(WaitForForm(Of frm_UIListDialog)(), "picQuit")
                    Press(Screen(Of frmMenuServiceSettings)(), "picQuit")
                    Press(Screen(Of frmMenuService)(), "picQuit")
                End Sub)
        Assert.Equal("601|31|32", StoredConfig("service_lampidleoffsecs") & "|" & StoredConfig("service_lamponwarmupvissecs") & "|" & StoredConfig("service_lamponwarmupuvsecs"))
    End Sub

    <Fact>
    Public Sub InstrumentDetailsCheckTheSerialNumberAndAModelChangeChangesTheFilterList()
        Loaded()
        modpolarimeter.initialiseports() ' the polarimeter link, which the Service menu switches the lamp on through
        RunOnUi(Sub() Call New frmMenuService().ShowDialog(),
                Sub()
                    Press(Screen(Of frmMenuService)(), "picMenu2")
                    Dim settings As frmMenuServiceSettings = Screen(Of frmMenuServiceSettings)()
                    Dim own As String = Rows(settings)
                    Typed(settings, "9", "4", "1", "8")
                    Dim details As frmMenuServiceSettingsInstr = Screen(Of frmMenuServiceSettingsInstr)()
                    ' a note added to the list of additional notes
                    Press(details, "picMenu3")
                    Choose(lang.values(35))
                    EnterText("new lamp")
                    WaitUntil(Function() alist.items.Count = 2, 10, "the note listed")
                    Press(Screen(Of frm_UIListDialog)(), "picQuit")
                    WaitUntil(Function() globals.instrument.modlist = "new lamp", 10, "the note kept")
                    ' a serial number must be 7 characters starting PY or PX
                    Press(details, "picMenu0")
                    EnterText("AB12345")
                    Answer("Serial number invalid, please check!", "picOption0")
                    Assert.Equal("PY00001", globals.instrument.serialno)
                    Press(details, "picMenu0")
                    EnterText("PY12345")
                    WaitUntil(Function() globals.instrument.serialno = "PY12345", 10, "the new serial number")
                    ' typing 9-3-6-5 here chooses the model: an ADP610 has the sodium filter only
                    For Each k As Keys In {Keys.D9, Keys.D3, Keys.D6, Keys.D5}
                        Key(details, k)
                    Next
                    Choose("ADP610")
                    WaitUntil(Function() globals.instrument.model = "ADP610", 10, "the new model")
                    Assert.Equal({"589"}, digipol.filters.available())
                    ' an ADP690 takes the filters ticked in a list
                    For Each k As Keys In {Keys.D9, Keys.D3, Keys.D6, Keys.D5}
                        Key(details, k)
                    Next
                    Choose("ADP690")
                    Choose("546")
                    Press(Screen(Of frm_UIListDialog)(), "picQuit")
                    WaitUntil(Function() globals.instrument.model = "ADP690", 10, "the 690 model")
                    ' Back: the Service Settings show their own rows again
                    Press(details, "picQuit")
                    WaitUntil(Function() Rows(settings) = own, 10, "the Service Settings' rows")
                    Press(settings, "picHome")
                End Sub)
        Assert.Equal({"589", "546"}, digipol.filters.available())
        Assert.Equal("589,546", Sqlite(Storage & "/Databases/sensor.sdf", "SELECT group_concat(wavelength) FROM filters"))
        Assert.Equal("PY12345|new lamp", Sqlite(Storage & "/Databases/instrument.sdf", "SELECT group_concat(value, '|') FROM (SELECT value FROM information WHERE lookup IN ('serialno', 'modlist_0') ORDER BY lookup DESC)"))
        Assert.Equal("ADP690", Sqlite(Storage & "/Databases/instrument.sdf", "SELECT value FROM information WHERE lookup='model'"))
    End Sub

    <Fact>
    Public Sub ServiceToolsAlignmentExerciseAndPotAlignmentRunOnThePolarimeterWithTheirLiveStatus()
        Loaded()
        modpolarimeter.initialiseports()
        RunOnUi(Sub() Call New frmMenuService().ShowDialog(),
                Sub()
                    Press(Screen(Of frmMenuService)(), "picMenu0") ' Tools; the Service menu has switched the lamp on
                    Dim tools As frmMenuServiceTools = Screen(Of frmMenuServiceTools)()
                    ' polariser alignment homes the polariser, then queries it each second until Quit
                    Press(tools, "picMenu2")
                    Dim align As frmMenuServiceToolsPolalign = Screen(Of frmMenuServiceToolsPolalign)()
                    WaitUntil(Function() trdDigiPolAlign.status = classThreadPolAlign.statuses.quering AndAlso trdDigiPolAlign.signal > 0, 60, "the polariser's status")
                    Press(align, "picQuit")
                    WaitUntil(Function() Not align.Visible, 10, "the alignment screen closed")
                    ' the exerciser steps the polariser 1000 steps a second, downwards first
                    Press(tools, "picMenu3")
                    Dim exercise As frmMenuServiceToolsExercise = Screen(Of frmMenuServiceToolsExercise)()
                    WaitUntil(Function() trdDigiExercise.stepvalue <= -2000, 10, "two steps of the exerciser")
                    Press(exercise, "picQuit")
                    WaitUntil(Function() Not exercise.Visible, 10, "the exerciser closed")
                    ' pot alignment reads the polariser's pot every half second
                    Press(tools, "picMenu4")
                    Dim pot As frmMenuServiceToolsPotalignment = Screen(Of frmMenuServiceToolsPotalignment)()
                    WaitUntil(Function() trdDigiPotAlign.updated OrElse trdDigiPotAlign.potvalue <> 0, 10, "the pot value")
                    Press(pot, "picQuit")
                    WaitUntil(Function() Not pot.Visible, 10, "the pot alignment closed")
                    ' align screen: a tap off the centre leaves it, one in the centre closes it
                    Key(tools, Keys.D9)
                    Dim target As frmMenuServiceToolsScreenalign = Screen(Of frmMenuServiceToolsScreenalign)()
                    Tap(target, 20, 20)
                    Assert.True(target.Visible)
                    Tap(target, 240, 400)
                    WaitUntil(Function() Not target.Visible, 10, "the align screen closed")
                    Press(tools, "picHome")
                End Sub)
        Assert.Equal(classThreadExercise.statuses.finished, trdDigiExercise.status)
        Assert.Equal(classThreadPolAlign.statuses.finished, trdDigiPolAlign.status)
    End Sub

    <Fact>
    Public Sub ServiceDiagnosticsCheckReportsPassOrFailAndWritesItsPdfToUsb()
        Loaded()
        modpolarimeter.initialiseports()
        globals.instrument.softwareinfo.CollectData() ' as the measurement screen does at start
        If Directory.Exists("/USBDisk") Then Directory.Delete("/USBDisk", True)
        RunOnUi(Sub() Call New frmMenuService().ShowDialog(),
                Sub()
                    Press(Screen(Of frmMenuService)(), "picMenu0") ' Tools; the Service menu has switched the lamp on
                    Dim tools As frmMenuServiceTools = Screen(Of frmMenuServiceTools)()
                    Key(tools, Keys.D8)
                    Dim diag As frmMenuServiceToolsDiagnostic = Screen(Of frmMenuServiceToolsDiagnostic)()
                    WaitUntil(Function() digipolDiagnotic.status > 4, 60, "the diagnostics")
                    Assert.Equal(classThreadPolDiagnostics.STATUSES.passed, digipolDiagnotic.status)
                    ' PDF to USB asks for a disk, then writes the report onto it
                    Press(diag, "picRecord")
                    Answer("Ensure that 1 USB removable storage device is connected.", "picOption0")
                    Directory.CreateDirectory("/USBDisk")
                    Press(diag, "picRecord")
                    Answer("PDF created.", "picOption0")
                    Press(diag, "picQuit")
                    WaitUntil(Function() Not diag.Visible, 10, "the diagnostics closed")
                    ' with the lamp failing the check fails
                    Environment.SetEnvironmentVariable("ADP600_LAMP_FAIL", "1")
                    Key(tools, Keys.D8)
                    diag = Screen(Of frmMenuServiceToolsDiagnostic)()
                    WaitUntil(Function() digipolDiagnotic.status > 4, 60, "the diagnostics")
                    Environment.SetEnvironmentVariable("ADP600_LAMP_FAIL", Nothing)
                    Assert.NotEqual(classThreadPolDiagnostics.STATUSES.passed, digipolDiagnotic.status)
                    Press(diag, "picQuit")
                    Press(tools, "picHome")
                End Sub)
        Dim pdf As String = Directory.GetFiles("/USBDisk", "*_Diagnostic.pdf").Single()
        Assert.Contains("Lamp voltage", PdfText(pdf))
        Directory.Delete("/USBDisk", True) ' the disk taken out again
    End Sub

    <Fact>
    Public Sub ProbeOffsetsAndTemperatureControllerValuesReachTheController()
        Loaded()
        ' one collection thread, as at power-up (a whole run earlier in this process left its own going)
        digiTECCollect.finish = True
        WaitUntil(Function() Not digiTECCollect.running, 20, "an earlier collection stopped")
        Thread.Sleep(1500)
        modpolarimeter.initialiseports()
        digiTECCollect.start() ' as the measurement screen does at start
        RunOnUi(Sub() Call New frmMenuService().ShowDialog(),
                Sub()
                    Press(Screen(Of frmMenuService)(), "picMenu1")
                    Dim calibrate As frmMenuServiceCalibration = Screen(Of frmMenuServiceCalibration)()
                    Press(calibrate, "picMenu1")
                    Dim probe As frmMenuServiceCalibrationProbe = Screen(Of frmMenuServiceCalibrationProbe)()
                    Press(probe, "butChamberOffset")
                    Enter("0.5")
                    WaitUntil(Function() Not digiTECCollect.setoffsets AndAlso probe.butChamberOffset.Text = "0.50", 20, "the offset sent")
                    Press(probe, "picQuit")
                    Press(calibrate, "picMenu2")
                    Answer("Current settings are...", "picOption0") ' Change
                    For Each value As String In {"2", "0.1", "0.2", "0.3", "1.5", "1.25"}
                        Enter(value)
                    Next
                    Answer("Temperature Controller settings updated.", "picOption0")
                    Answer("Current settings are...", "picQuit")
                    Press(calibrate, "picHome")
                End Sub)
        ' read back from the controller, once the measurement screen's collection has stopped
        digiTECCollect.finish = True
        WaitUntil(Function() Not digiTECCollect.running, 10, "the collection stopped")
        Dim offset, p, cool As Single
        Assert.True(digitec.GetINPUT1OFFSET(offset) And digitec.GetPROPORTIONALBANDWIDTH(p) And digitec.GetCOOLMULTIPLIER(cool))
        Assert.Equal({0.5F, 2.0F, 1.25F}, {offset, p, cool})
    End Sub

    <Fact>
    Public Sub DistributorCodeHeldInTheServiceMenuAddsTheOptionalLanguages()
        Loaded()
        modpolarimeter.initialiseports()
        globals.instrument.softwareinfo.CollectData() ' as the measurement screen does at start
        Dim languages As Integer = lang.selectablelanguages_string(True).Length
        RunOnUi(Sub() Call New frmMenuService().ShowDialog(),
                Sub()
                    Dim service As frmMenuService = Screen(Of frmMenuService)()
                    For Each item As Integer In {1, 0, 2, 1} ' hold items 2, 1, 3, 2
                        Hold(service, "picMenu" & item, 2500)
                    Next
                    Enter("2")
                    Press(service, "picQuit")
                End Sub)
        Assert.Equal("2", StoredConfig("service_distriblang"))
        Dim selectable As String() = lang.selectablelanguages_string(True)
        Assert.Equal(languages + 1, selectable.Length)
        Assert.Equal(lang.available("english").Split(","c)(lang.lang_tr), selectable.Last())
    End Sub

    <Fact>
    Public Sub ServiceToolsRecordTheEngineerAsEnteredWhenTheUsbAuthorisationCannotBeReadAndStartTheRemoteDevelopmentPrograms()
        Loaded()
        modpolarimeter.initialiseports() ' the polarimeter link, which the Service menu switches the lamp on through
        If Directory.Exists("/USBDisk") Then Directory.Delete("/USBDisk", True)
        Directory.CreateDirectory("/USBDisk")
        File.WriteAllBytes("/USBDisk/engineer.sea", Text.Encoding.ASCII.GetBytes("not an authorisation made with the real keys"))
        Dim log As String = "/tmp/adp600-ceprograms.log"
        If File.Exists(log) Then File.Delete(log)
        RunOnUi(Sub() Call New frmMenuService().ShowDialog(),
                Sub()
                    Press(Screen(Of frmMenuService)(), "picMenu0")
                    Dim tools As frmMenuServiceTools = Screen(Of frmMenuServiceTools)()
                    Press(tools, "picMenu0")
                    Dim record As frmMenuServiceToolsRecordservice = Screen(Of frmMenuServiceToolsRecordservice)()
                    Dim typed As String() = {"J Smith", "Lab Services", "01632 960123", "R-17"}
                    For item As Integer = 0 To 3
                        Press(record, "picMenu" & item)
                        EnterText(typed(item))
                    Next
                    Press(record, "picMenu4")
                    Answer("Unable to load Service Engineer Authorisation file.", "picQuit")
                    Press(record, "picMenu5")
                    WaitUntil(Function() Not record.Visible, 10, "the service recorded")
                    ' remote software development: the device programs, then telnet, staying in the program
                    Press(tools, "picMenu1")
                    Answer("Software development over ethernet enabled." & vbCrLf & "IP Address: ", "picOption0")
                    Answer("Start Windows Telnet service?", "picOption0")
                    Answer("Do you want to exit application", "picOption1")
                    Press(tools, "picHome")
                End Sub)
        Dim started As String() = File.ReadAllLines(log).Select(Function(l) l.Substring(20).Trim()).ToArray()
        Assert.Equal({"conmanclient2.exe", "cmaccept.exe", "services start TEL0:"}, started.Take(3).ToArray())
        Reload()
        With globals.maintenance.serviceinspection.lastservice
            Assert.Equal("J Smith|Lab Services|01632 960123|R-17", String.Join("|", .engineer, .engineercompany, .engineercontact, .reportno))
            Assert.Equal(classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.joepublic, .engineerauthorisation)
        End With
        Directory.Delete("/USBDisk", True) ' the disk taken out again
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>Puts a sample of this optical rotation (degrees) in the stand-in's cell.</summary>
    Private Shared Sub Sample(ByVal degrees As Double)
        File.WriteAllText(RotationFile, degrees.ToString(Globalization.CultureInfo.InvariantCulture))
        Environment.SetEnvironmentVariable("ADP600_SAMPLE_ROTATION", RotationFile)
    End Sub

    ''' <summary>
    ''' A fresh instrument loaded as at power-up, with no Home press left noted by an earlier test (the
    ''' measurement screen clears it on a real return), which would close the next menu at once.
    ''' </summary>
    Private Shared Sub Loaded()
        LoadedInstrument()
        menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no
        digipolfullread.busy = False ' nor a read that a failed test's program left waiting for its ended screen
        digipolfullread.stage = classThreadFullRead.stages.idle
    End Sub

    ''' <summary>The power-up screen's loading again, on the storage as it is now.</summary>
    Private Shared Sub Reload()
        RunOnUi(Sub()
                    Dim splash As New frmPowerUpLoading
                    splash.ShowDialog()
                End Sub, Sub()
                         End Sub)
    End Sub

    ''' <summary>
    ''' What a power-on starts from but an earlier test in this process may have changed: the lamp is off,
    ''' no read has been made and no device error is shown, and STATS.SDF (which the process-wide
    ''' statistics object makes once, when it is created) exists.
    ''' </summary>
    Private Shared Sub PowerOnState()
        digipol.lampstatus = 0
        digipol.errors = ""
        digipolfullread.stage = classThreadFullRead.stages.idle
        digipolfullread.busy = False
        Dim statistics As New stats.classStatsReading()
    End Sub

    ''' <summary>Menu, then Calibration, from the measurement screen.</summary>
    Private Shared Function CalibrationMenu(ByVal main As frmMeasurementDisplay) As frmMenuCalibration
        Press(main, "picButMenu")
        Press(Screen(Of frmMenu)(), "picMenu0")
        Return Screen(Of frmMenuCalibration)()
    End Function

    ''' <summary>Read on the measurement screen, until the reading is done.</summary>
    Private Shared Sub Read(ByVal main As frmMeasurementDisplay)
        Press(main, "picButRead")
        WaitForRead()
    End Sub

    Private Shared Sub WaitForRead()
        WaitUntil(Function() digipolfullread.busy, 10, "the read to start")
        WaitUntil(Function() Not digipolfullread.busy, 120, "the read")
    End Sub

    ''' <summary>Types the value into the open number entry and selects it.</summary>
    Private Shared Sub Enter(ByVal value As String)
        Dim f As frm_UINumericEntry = Screen(Of frm_UINumericEntry)()
        OnUi(f, Sub() f.txtValue.Text = value)
        Press(f, "picSelect")
    End Sub

    ''' <summary>A touch on the form itself at this point.</summary>
    Private Shared Sub Tap(ByVal f As Form, ByVal x As Integer, ByVal y As Integer)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
        f.BeginInvoke(Sub()
                          For Each method As String In {"OnMouseDown", "OnMouseUp"}
                              GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, New Object() {e})
                          Next
                      End Sub)
        Thread.Sleep(500)
    End Sub

    ''' <summary>Replaces the text of the open text entry and selects it.</summary>
    Private Shared Sub EnterText(ByVal text As String)
        Dim f As frm_UIAlphaEntry = Screen(Of frm_UIAlphaEntry)()
        OnUi(f, Sub()
                    f.txtValue.Tag = text
                    f.txtValue.Text = text
                End Sub)
        Press(f, "picSelect")
    End Sub

#End Region

End Class
