' The Data menu (jobs D01-D12) on results the program records itself: saved results with their filter,
' exports (CSV/PDF, USB/internal, MD5), clear, view/print/sign, the event log, copy/move to USB,
' export all and the scheduled export. The USB disk is the root folder /USBDisk (private to the test
' sandbox); a second one, /USBStick, makes two disks.
Imports System.Reflection
Imports System.Threading

Public Class DataTests

    Private Const Usb As String = "/USBDisk"
    Private Const Usb2 As String = "/USBStick"
    Private Const Storage As String = "/SDMemory/ADP600"
    Private Const ResultsDb As String = Storage & "/Databases/results.sdf"
    Private Const EventsDb As String = Storage & "/Databases/syslog.sdf"

    ''' <summary>The month folder of an export made now, under a disk's serial-number tree or the internal User folder.</summary>
    Private Shared Function Exported(ByVal root As String) As String
        Return root & "/Exported/" & Now.ToString("yyyy") & "/" & Now.ToString("MM")
    End Function

    <Fact>
    Public Sub SavedResultsListTheRecordedResultsAndAFilterByUserAndDateListsJustThose()
        Prepare()
        RunOnUi(AddressOf DataMenu,
                Sub()
                    Press(Screen(Of frmMenuData)(), "picMenu0")
                    Dim s As frmMenuDataSaved = Screen(Of frmMenuDataSaved)()
                    Assert.Equal({"b1", "b2", "b3", "b4"}, Batches(s))
                    ' newest first, one user
                    Press(s, "picOption")
                    Dim o As frmMenuDataSavedOptions = Screen(Of frmMenuDataSavedOptions)()
                    Press(o, "picMenu0")
                    Choose(lang.values(110), 30)
                    Press(o, "picMenu1")
                    Dim f As frmMenuDataSavedOptionsFilter = Screen(Of frmMenuDataSavedOptionsFilter)()
                    Press(f, "picMenu2")
                    Choose("operator", 30)
                    Press(f, "picQuit")
                    Press(Screen(Of frmMenuDataSavedOptions)(), "picQuit")
                    WaitUntil(Function() Batches(s).SequenceEqual({"b3", "b1"}), 10, "the operator's results, newest first")
                    ' and today only: the date entries open on today's date
                    Press(s, "picOption")
                    Press(Screen(Of frmMenuDataSavedOptions)(), "picMenu1")
                    f = Screen(Of frmMenuDataSavedOptionsFilter)()
                    Press(f, "picMenu0")
                    Press(WaitForForm(Of frm_UIDateTimeEntry)(), "picSelect")
                    Press(f, "picMenu1")
                    Press(WaitForForm(Of frm_UIDateTimeEntry)(), "picSelect")
                    Press(f, "picQuit")
                    Press(Screen(Of frmMenuDataSavedOptions)(), "picQuit")
                    WaitUntil(Function() Batches(s).SequenceEqual({"b1"}), 10, "the operator's result of today")
                    Assert.EndsWith("(filtered)", s.labStatus.Text)
                    Press(s, "picQuit")
                    Press(Screen(Of frmMenuData)(), "picQuit")
                End Sub)
        ' the filter is kept in the settings
        Assert.Equal({"Operator"}, Sql(Storage & "/Databases/CONFIG.SDF", "SELECT value FROM config WHERE lookup='savedresults_filter_user'"))
    End Sub

    <Fact>
    Public Sub ExportWritesPdfAndCsvWithTheirMd5FilesIntoTheUsbTreeAndMarksTheFilteredResultsExported()
        Prepare()
        Directory.CreateDirectory(Usb)
        config.savedresultsopts.filter.user = "Operator" ' as the filter screen leaves it
        Sql(ResultsDb, "UPDATE results SET i=i+40000") ' ids past 32767, as after long use
        RunOnUi(AddressOf DataMenu,
                Sub()
                    Press(Screen(Of frmMenuData)(), "picMenu0")
                    Dim s As frmMenuDataSaved = Screen(Of frmMenuDataSaved)()
                    WaitUntil(Function() Batches(s).SequenceEqual({"b1", "b3"}), 10, "the operator's results")
                    ExportSettings(s, "picMenu0", lang.values(118)) ' format PDF
                    ExportNow(s)
                    WaitUntil(Function() Files(Exported(Usb & "/PY00001"), "*.pdf").Count = 1, 30, "the PDF")
                    Thread.Sleep(1000) ' the next export's file name has another second
                    ExportSettings(s, "picMenu0", lang.values(173)) ' format CSV
                    ExportNow(s)
                    WaitUntil(Function() Files(Exported(Usb & "/PY00001"), "*.csv").Count = 1, 30, "the CSV")
                    ExportSettings(s, "picMenu1", lang.values(175)) ' to the internal folder
                    ExportNow(s)
                    WaitUntil(Function() Files(Exported(Storage & "/User"), "*.csv").Count = 1, 30, "the internal CSV")
                    Press(s, "picQuit")
                    Press(Screen(Of frmMenuData)(), "picQuit")
                End Sub)
        Dim folder As String = Exported(Usb & "/PY00001")
        Dim log As List(Of String) = EventTexts()
        For Each file As String In Files(folder, "*.pdf").Concat(Files(folder, "*.csv")).Concat(Files(Exported(Storage & "/User"), "*.csv"))
            Dim hash As String = CheckedMd5(file)
            Assert.Contains("Saved results exported (File " & Path.GetFileName(file) & ", MD5 " & hash & ")", log)
        Next
        ' the CSV lists the operator's two results
        Dim lines As String() = File.ReadAllLines(Files(folder, "*.csv").Single())
        Assert.Equal(3, lines.Length)
        Assert.Equal({"b1,Operator", "b3,Operator"}, lines.Skip(1).Select(Function(l) String.Join(",", l.Split(","c).Skip(9).Take(2))).ToArray())
        Assert.Equal({"b1|1", "b2|0", "b3|1", "b4|0"}, Sql(ResultsDb, "SELECT batch, exported FROM results ORDER BY i"))
        Assert.Contains("Exported results marked as exported.", log)
        Assert.NotEqual(New Date, config.savedresultsopts.lastexported)
    End Sub

    <Fact>
    Public Sub ExportRefusesWithoutOneUsbDiskAndDoesNothingWhenNothingIsSelected()
        Prepare()
        RunOnUi(AddressOf DataMenu,
                Sub()
                    Press(Screen(Of frmMenuData)(), "picMenu0")
                    Dim s As frmMenuDataSaved = Screen(Of frmMenuDataSaved)()
                    ' no disk
                    ExportNow(s)
                    Answer(lang.dialogsnext(218, 1), "picQuit", 30)
                    ' two disks
                    Directory.CreateDirectory(Usb)
                    Directory.CreateDirectory(Usb2)
                    ExportNow(s)
                    Answer(lang.dialogsnext(224, 2), "picQuit", 30)
                    ' one disk, but the filter selects no result (none is exported yet)
                    Directory.Delete(Usb2)
                    Press(s, "picOption")
                    Press(Screen(Of frmMenuDataSavedOptions)(), "picMenu1")
                    Dim f As frmMenuDataSavedOptionsFilter = Screen(Of frmMenuDataSavedOptionsFilter)()
                    Press(f, "picMenu6")
                    Choose(lang.values(3), 30) ' exported: yes
                    Press(f, "picQuit")
                    Press(Screen(Of frmMenuDataSavedOptions)(), "picQuit")
                    WaitUntil(Function() Batches(s).Count = 0, 10, "an empty list")
                    ExportNow(s)
                    Thread.Sleep(1000)
                    Assert.Empty(OpenForms().OfType(Of frm_UIPopupMessage)().Where(Function(x) x.Visible))
                    Press(s, "picQuit")
                    Press(Screen(Of frmMenuData)(), "picQuit")
                End Sub)
        Assert.Empty(Directory.GetFiles(Usb, "*", SearchOption.AllDirectories))
        Assert.Equal({"0"}, Sql(ResultsDb, "SELECT count(*) FROM results WHERE exported<>0"))
        Assert.DoesNotContain(EventTexts(), Function(t) t.StartsWith("Saved results exported"))
    End Sub

    <Fact>
    Public Sub ClearRemovesTheFilteredResultsOnly()
        Prepare()
        config.savedresultsopts.filter.user = "Calibrator" ' as the filter screen leaves it
        RunOnUi(AddressOf DataMenu,
                Sub()
                    Press(Screen(Of frmMenuData)(), "picMenu0")
                    Dim s As frmMenuDataSaved = Screen(Of frmMenuDataSaved)()
                    Assert.Equal({"b2", "b4"}, Batches(s))
                    Press(s, "picOption")
                    Press(Screen(Of frmMenuDataSavedOptions)(), "picMenu5")
                    Answer(lang.dialogsnext(608, 2), "picOption0", 30)
                    Answer(lang.dialogs(612), "picOption0", 30)
                    WaitUntil(Function() Batches(s).Count = 0, 10, "an empty list")
                    Press(s, "picQuit")
                    Press(Screen(Of frmMenuData)(), "picQuit")
                End Sub)
        Assert.Equal({"b1|Operator", "b3|Operator"}, Sql(ResultsDb, "SELECT batch, [user] FROM results ORDER BY i"))
        Assert.Contains("Exported items cleared from result log.", EventTexts())
    End Sub

    <Fact>
    Public Sub ViewPrintsTheResultToPdfAndSigningFillsEverySlotUpToTheUsersLevel()
        Prepare()
        ' b1's method, stored with it, has one limit, on the temperature, which b1 is below
        Sql(ResultsDb, "UPDATE results SET method_limits_0_parameter = 1, method_limits_0_lower = 100, method_limits_0_upper = 200 WHERE batch = 'b1'")
        RunOnUi(AddressOf DataMenu,
                Sub()
                    Press(Screen(Of frmMenuData)(), "picMenu0")
                    Press(Screen(Of frmMenuDataSaved)(), "picView") ' the first result, b1
                    Dim r As frmMenuDataSavedResult = Screen(Of frmMenuDataSavedResult)()
                    ' no log printer yet: choose one, the PDF file
                    Press(r, "picPrint")
                    Answer(lang.dialogs(381), "picOption0", 30)
                    Choose("PDF", 30)
                    Answer(lang.dialogs(23), "picOption0", 30)
                    ' sign: the same user again (administrator, PIN 000), pass, a comment
                    Press(r, "picSignatures")
                    Dim g As frmMenuDataSavedResultSignatures = Screen(Of frmMenuDataSavedResultSignatures)()
                    Press(g, "picSign")
                    Dim pin As frm_UIPasswordEntry = WaitForForm(Of frm_UIPasswordEntry)()
                    For i As Integer = 1 To 3
                        Key(pin, Keys.D0)
                    Next
                    Press(pin, "picSelect")
                    Answer(lang.dialogsnext(613, 1), "picOption0", 30)
                    Typ(WaitForForm(Of frm_UIAlphaEntry)(), "looks fine")
                    WaitUntil(Function() Not OpenForms().OfType(Of frm_UIAlphaEntry)().Any(Function(x) x.Visible), 10, "the comment entry closed")
                    Press(g, "picQuit")
                    Press(Screen(Of frmMenuDataSavedResult)(), "picQuit")
                    Press(Screen(Of frmMenuDataSaved)(), "picQuit")
                    Press(Screen(Of frmMenuData)(), "picQuit")
                End Sub)
        Dim pdf As String = Files(Storage & "/User/PDFs/" & Now.ToString("yyyy") & "/" & Now.ToString("MM"), "*.pdf").Single()
        Assert.Contains("Result PDF created (File " & Path.GetFileName(pdf) & ", MD5 " & CheckedMd5(pdf) & ")", EventTexts())
        Assert.Equal(3, config.record.logprinter)
        ' the alarm stands on the temperature's line, not the reading's
        Dim lines As String() = PdfText(pdf).Split(ChrW(10))
        Assert.Contains(lines, Function(l) l.Contains("Temperature:") AndAlso l.Contains("***"))
        Assert.DoesNotContain(lines, Function(l) l.Contains(lang.names(17) & ":") AndAlso l.Contains("***"))
        ' the administrator (approver) signs as submitter, reviewer and approver; the other results stay unsigned
        Dim signed As String() = Sql(ResultsDb, "SELECT batch, submitterresult, reviewerresult, approverresult, approver, approvercomment FROM results ORDER BY i")
        Assert.Equal("b1|2|2|2|Administrator|", signed(0).Substring(0, signed(0).LastIndexOf("|"c) + 1))
        Assert.EndsWith("looks fine", signed(0))
        Assert.Equal("b2|0|0|0|", signed(1).Substring(0, 9))
    End Sub

    <Fact>
    Public Sub EventLogHoldsTheActionsJustDoneTakesACommentAndIsFilteredExportedAndCleared()
        Prepare()
        Directory.CreateDirectory(Usb)
        RunOnUi(AddressOf DataMenu,
                Sub()
                    Dim m As frmMenuData = Screen(Of frmMenuData)()
                    Press(m, "picMenu2") ' copy files to USB: an action by the administrator
                    WaitUntil(Function() EventTexts().Contains("Files copied to USB."), 30, "the copy")
                    Press(m, "picMenu1")
                    Dim l As frmMenuDataSyslog = Screen(Of frmMenuDataSyslog)()
                    Assert.Equal({"Instrument powered ON.", "Files copied to USB."}, Texts(l))
                    ' comment on the first event
                    Press(l, "picView")
                    Dim ev As frmMenuDataSyslogEvent = Screen(Of frmMenuDataSyslogEvent)()
                    Press(ev, "picComment")
                    Typ(WaitForForm(Of frm_UIAlphaEntry)(), "it's checked")
                    Answer(lang.dialogsnext(619, 4), "picOption0", 30)
                    Press(ev, "picQuit")
                    ' the administrator's events only
                    Press(l, "picOption")
                    Press(Screen(Of frmMenuDataSyslogOptions)(), "picMenu1")
                    Dim f As frmMenuDataSyslogOptionsFilter = Screen(Of frmMenuDataSyslogOptionsFilter)()
                    Press(f, "picMenu1")
                    Choose("administrator", 30)
                    Press(f, "picQuit")
                    Press(Screen(Of frmMenuDataSyslogOptions)(), "picQuit")
                    WaitUntil(Function() Texts(l).SequenceEqual({"Files copied to USB."}), 10, "the administrator's events")
                    ' export them, then clear the exported ones
                    Press(l, "picOption")
                    Press(Screen(Of frmMenuDataSyslogOptions)(), "picMenu2")
                    Answer(lang.dialogsnext(605, 2), "picOption0", 30)
                    WaitUntil(Function() Files(Exported(Usb & "/PY00001"), "*_syslog.csv").Count = 1, 30, "the log export")
                    Press(l, "picOption")
                    Press(Screen(Of frmMenuDataSyslogOptions)(), "picMenu4")
                    Answer(lang.dialogsnext(608, 2), "picOption0", 30)
                    WaitUntil(Function() EventTexts().Contains("Exported items cleared from system log."), 30, "the clear")
                    Press(l, "picQuit")
                    Press(Screen(Of frmMenuData)(), "picQuit")
                End Sub)
        Dim csv As String = Files(Exported(Usb & "/PY00001"), "*_syslog.csv").Single()
        Dim lines As String() = File.ReadAllLines(csv)
        Assert.Equal(2, lines.Length)
        Assert.Contains("""administrator"",""Files copied to USB.""", lines(1))
        Dim events As String() = Sql(EventsDb, "SELECT username, text, exported, comment FROM syslog ORDER BY i")
        Assert.Matches("^unknown user\|Instrument powered ON\.\|0\|\[administrator,\d\d/\d\d/\d\d \d\d:\d\d:\d\d\]it's checked$", events(0))
        Assert.Equal("administrator|System Log exported (File " & Path.GetFileName(csv) & ", MD5 " & CheckedMd5(csv) & ")|0|", events(1))
        Assert.Equal("administrator|Exported items cleared from system log.|0|", events(2))
        Assert.Equal(3, events.Length)
    End Sub

    <Fact>
    Public Sub CopyAndMoveTheUserFilesToTheUsbDisk()
        users.loggedin = 0
        LoadedInstrument()
        Unplug()
        users.loginuser(2)
        File.WriteAllText(Storage & "/User/Logs/run.txt", "a log")
        File.WriteAllText(Storage & "/User/PDFs/r.pdf", "a pdf")
        RunOnUi(AddressOf DataMenu,
                Sub()
                    Dim m As frmMenuData = Screen(Of frmMenuData)()
                    Press(m, "picMenu2")
                    Answer(lang.dialogsnext(227, 1), "picQuit", 30)
                    Directory.CreateDirectory(Usb)
                    Press(m, "picMenu2")
                    WaitUntil(Function() EventTexts().Contains("Files copied to USB."), 30, "the copy")
                    Press(m, "picMenu3")
                    WaitUntil(Function() EventTexts().Contains("Files moved to USB."), 30, "the move")
                    Press(m, "picQuit")
                End Sub)
        For Each action As String In {"Copied Files", "Moved Files"}
            Dim copy As String = Directory.GetDirectories(Usb & "/PY00001/" & action).Single()
            Assert.Equal("a log", File.ReadAllText(copy & "/Logs/run.txt"))
            Assert.Equal("a pdf", File.ReadAllText(copy & "/PDFs/r.pdf"))
        Next
        Assert.True(Directory.Exists(Storage & "/User"))
        Assert.Empty(Directory.GetFileSystemEntries(Storage & "/User"))
    End Sub

    <Fact>
    Public Sub ExportSavedToCsvWritesTheResultsAndTheEventLogWithMd5AndClearsTheResults()
        Prepare()
        RunOnUi(AddressOf DataMenu,
                Sub()
                    Dim m As frmMenuData = Screen(Of frmMenuData)()
                    Press(m, "picMenu4")
                    Answer(lang.dialogsnext(663, 1), "picOption1", 30) ' export without clearing
                    Answer(lang.dialogsnext(218, 1), "picQuit", 30)
                    Directory.CreateDirectory(Usb)
                    Press(m, "picMenu4")
                    Answer(lang.dialogsnext(663, 1), "picOption0", 30) ' export and clear
                    WaitUntil(Function() EventTexts().Any(Function(t) t.StartsWith("System Log exported")), 30, "the export")
                    Press(m, "picQuit")
                End Sub)
        Dim folder As String = Exported(Usb & "/PY00001")
        Dim saved As String = Files(folder, "*_savedresults.csv").Single()
        Dim events As String = Files(folder, "*_syslog.csv").Single()
        Assert.Equal(5, File.ReadAllLines(saved).Length)
        Dim log As List(Of String) = EventTexts()
        Assert.Contains("Saved results exported (File " & Path.GetFileName(saved) & ", MD5 " & CheckedMd5(saved) & ")", log)
        Assert.Contains("System Log exported (File " & Path.GetFileName(events) & ", MD5 " & CheckedMd5(events) & ")", log)
        Assert.Contains("Exported saved results cleared.", log)
        Assert.Contains("""Exported saved results cleared.""", File.ReadAllText(events))
        Assert.Equal({"0"}, Sql(ResultsDb, "SELECT count(*) FROM results"))
        ' the log's entries up to the export are marked exported
        Assert.Equal({"1"}, Sql(EventsDb, "SELECT exported FROM syslog WHERE text='Exported saved results cleared.'"))
    End Sub

    <Fact>
    Public Sub ScheduledExportRunsFromTheMeasurementScreenWhenDue()
        FreshStorage()
        Unplug()
        RunProgram(Sub()
                       Press(WaitForForm(Of frmMenuSetupWizardLang)(120), "picLang0")
                       Press(WaitForForm(Of frmMenuSetupWizard)(), "picQuit")
                       Dim main As frmMeasurementDisplay = WaitForForm(Of frmMeasurementDisplay)()
                       main.Invoke(Sub()
                                       Record("Operator", "b1", 10)
                                       Record("Calibrator", "b2", 20)
                                   End Sub)
                       ' Data > Saved Results > Options > Export settings: daily
                       Press(main, "picButData")
                       Press(Screen(Of frmMenuData)(), "picMenu0")
                       Dim s As frmMenuDataSaved = Screen(Of frmMenuDataSaved)()
                       ExportSettings(s, "picMenu2", lang.values(176))
                       Press(s, "picQuit")
                       Press(Screen(Of frmMenuData)(), "picQuit")
                       ' back on the measurement screen its half-second timer finds the export due
                       WaitUntil(Function() EventTexts().Any(Function(t) t.StartsWith("Saved Results schedule exported")), 60, "the scheduled export")
                       Hold(main, "picButMenu", 2500)
                       Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                   End Sub)
        Dim yesterday As Date = Now.AddDays(-1)
        Dim csv As String = Storage & "/User/Exported/" & yesterday.ToString("yyyy") & "/" & yesterday.ToString("MM") & "/PY00001_" & yesterday.ToString("yyMMdd") & "_scheduled_savedresults.csv"
        Assert.Contains("Saved Results schedule exported (File " & Path.GetFileName(csv) & ", MD5 " & CheckedMd5(csv) & ")", EventTexts())
        Assert.Equal(3, File.ReadAllLines(csv).Length)
        Assert.Equal({"b1|1", "b2|1"}, Sql(ResultsDb, "SELECT batch, exported FROM results ORDER BY i"))
        ' done for today: the next one is due tomorrow
        Assert.StartsWith(Now.ToString("yyyy-MM-dd"), Sql(Storage & "/Databases/CONFIG.SDF", "SELECT value FROM config WHERE lookup='savedresults_lastscheduled'").Single())
        Assert.False(config.savedresultsopts.scheduledexportrequired())
    End Sub

    <Fact>
    Public Sub DownPastTheFirstPageScrollsOneRowAPressAndViewOpensTheSelectedEntry()
        Prepare()
        ' 40 copies of the first result (batches r1 to r40) and of the first event (texts e1 to e40)
        Sql(ResultsDb, "CREATE TEMP TABLE t AS SELECT * FROM results LIMIT 1; DELETE FROM results; WITH RECURSIVE n(k) AS (SELECT 1 UNION ALL SELECT k+1 FROM n WHERE k<40) INSERT INTO results SELECT t.* FROM t, n; UPDATE results SET i=rowid-1, batch='r'||rowid")
        Sql(EventsDb, "CREATE TEMP TABLE t AS SELECT * FROM syslog LIMIT 1; DELETE FROM syslog; WITH RECURSIVE n(k) AS (SELECT 1 UNION ALL SELECT k+1 FROM n WHERE k<40) INSERT INTO syslog SELECT t.* FROM t, n; UPDATE syslog SET i=rowid-1, text='e'||rowid")
        RunOnUi(AddressOf DataMenu,
                Sub()
                    Press(Screen(Of frmMenuData)(), "picMenu0")
                    Dim s As frmMenuDataSaved = Screen(Of frmMenuDataSaved)()
                    WalkDown(s, s.listviewItems, s.labStatus, 2, "r", 32)
                    Press(s, "picView")
                    Dim r As frmMenuDataSavedResult = Screen(Of frmMenuDataSavedResult)()
                    Assert.Equal("r35", frmMenuDataSaved.loadeditem.batch)
                    Press(r, "picQuit")
                    Highlighted(s, s.listviewItems, 2, "r35")
                    Press(s, "picOption")
                    Press(Screen(Of frmMenuDataSavedOptions)(), "picQuit")
                    Highlighted(s, s.listviewItems, 2, "r35")
                    Press(s, "picQuit")
                    Press(Screen(Of frmMenuData)(), "picMenu1")
                    Dim l As frmMenuDataSyslog = Screen(Of frmMenuDataSyslog)()
                    WalkDown(l, l.listviewItems, l.labStatus, 4, "e", 28)
                    Press(l, "picView")
                    Dim ev As frmMenuDataSyslogEvent = Screen(Of frmMenuDataSyslogEvent)()
                    Assert.Equal("e35", ev.eventtext)
                    Press(ev, "picQuit")
                    Highlighted(l, l.listviewItems, 4, "e35")
                    Press(l, "picOption")
                    Press(Screen(Of frmMenuDataSyslogOptions)(), "picQuit")
                    Highlighted(l, l.listviewItems, 4, "e35")
                    Press(l, "picQuit")
                    Press(Screen(Of frmMenuData)(), "picQuit")
                End Sub)
    End Sub

    <Fact>
    Public Sub TenThousandSavedResultsOrEventsFillTheStoreAndTheOldestEventMakesRoom()
        Prepare()
        ' copies of the recorded results up to 10,000, and of the power-up event up to 11,000
        Sql(ResultsDb, "CREATE TEMP TABLE t AS SELECT * FROM results LIMIT 1; WITH RECURSIVE n(k) AS (SELECT 1 UNION ALL SELECT k+1 FROM n WHERE k<9996) INSERT INTO results SELECT t.* FROM t, n; UPDATE results SET i=rowid-1")
        Sql(EventsDb, "CREATE TEMP TABLE t AS SELECT * FROM syslog LIMIT 1; DELETE FROM syslog; WITH RECURSIVE n(k) AS (SELECT 1 UNION ALL SELECT k+1 FROM n WHERE k<11000) INSERT INTO syslog SELECT t.* FROM t, n; UPDATE syslog SET i=rowid-1")
        Dim full As Boolean
        RunOnUi(Sub() full = result.capacitywarnings(),
                Sub() Answer(lang.dialogsnext(649, 4), "picOption0", 30))
        Assert.True(full)
        full = False
        RunOnUi(Sub() full = syslog.capacitywarnings(),
                Sub() Answer(lang.dialogsnext(637, 4), "picOption0", 30))
        Assert.True(full)
        ' the log stays at 11,000 events: each new one drops the oldest
        Assert.Equal({"11000|2|11001"}, Sql(EventsDb, "SELECT count(*), min(i), max(i) FROM syslog"))
        Assert.Equal({"Saved Results full message displayed.", "System Log full message displayed."}, Sql(EventsDb, "SELECT text FROM syslog WHERE i>10999 ORDER BY i"))
    End Sub

    ' ---- helpers ----

    ''' <summary>
    ''' A loaded instrument without USB disks, with four results recorded: the operator's and the calibrator's
    ''' of today (batches b1, b2) and of three days ago (b3, b4); the administrator logged in as the Data
    ''' button does while the administrator's PIN is the disabling one.
    ''' </summary>
    Private Shared Sub Prepare()
        users.loggedin = 0 ' nobody, as at power-up
        LoadedInstrument()
        Unplug()
        Record("Operator", "b1", 10)
        Record("Calibrator", "b2", 20)
        Record("Operator", "b3", 30, 3)
        Record("Calibrator", "b4", 40, 3)
        users.loginuser(2)
    End Sub

    Private Shared Sub Unplug()
        If Directory.Exists(Usb) Then Directory.Delete(Usb, True)
        If Directory.Exists(Usb2) Then Directory.Delete(Usb2, True)
    End Sub

    ''' <summary>
    ''' Records one result as a finished read does: the read thread builds a new result from the selected
    ''' method, adds the reading, copies it into the shared result and averages it; the measurement screen
    ''' saves it. daysago moves the result's time back, as for a result recorded on an earlier day.
    ''' </summary>
    Private Shared Sub Record(ByVal user As String, ByVal batch As String, ByVal phase As Double, Optional ByVal daysago As Integer = 0)
        result.user = user
        result.batch = batch
        Dim newrip As New classresult(methods.items(methods.selected), result.eqconsts, result.batch, result.user)
        newrip.readtype = resultreadtypes.measurement
        Dim reading As New classresult.classreading(newrip.eqconsts)
        reading.workings.newdata()
        reading.workings.phase = phase
        reading.workings.calcdegree(newrip.method)
        reading.calcreading(newrip.method, classresult.readtypes.measurement)
        newrip.source.Add(reading)
        result.copycontents(newrip)
        result.calcaverage(True, True, True)
        If daysago > 0 Then
            Dim d As Date = result.average.datenum.AddDays(-daysago)
            result.average.datenum = d
            result.average.vdate = d.ToString(config.datetime.dateformatstring(0))
        End If
        result.saved = 2
        Assert.True(result.savetodatabase())
    End Sub

    ''' <summary>The Data menu as the measurement screen's Data button opens it.</summary>
    Private Shared Sub DataMenu()
        Dim f As New frmMenuData
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' 34 presses of Down on a list of 40 (oldest first) with pages of the given rows, by the keyboard's Down
    ''' key (odd presses) and the Down button (even ones): each moves the one selected row down by one and
    ''' keeps it in the list's view, from the page's last row on the list scrolls by one, and the status
    ''' counts the selected row.
    ''' </summary>
    Private Shared Sub WalkDown(ByVal f As Form, ByVal lv As ListView, ByVal status As Label, ByVal column As Integer, ByVal prefix As String, ByVal page As Integer)
        For k As Integer = 1 To 34
            If k Mod 2 = 1 Then
                Typed(f, "Down")
            Else
                Press(f, "picDown")
            End If
            Dim top As Integer = Math.Max(0, k - page + 1)
            ' the selected rows, the top row, the selected entries, the selected row in view, the status
            Dim want As String = (k - top) & "|" & prefix & (top + 1) & "|" & prefix & (k + 1) & "|True|"
            Dim count As String = String.Format(lang.dialogs(206).ToString, k + 1, 40)
            Dim shown As String = ""
            Try
                WaitUntil(Function()
                              f.Invoke(Sub() shown = String.Join(",", lv.SelectedIndices.Cast(Of Integer)()) & "|" & lv.Items(0).SubItems(column).Text & "|" &
                                                     String.Join(",", lv.SelectedItems.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(column).Text)) & "|" &
                                                     lv.SelectedItems.Cast(Of ListViewItem)().All(Function(i) i.Bounds.Top >= 0 AndAlso i.Bounds.Bottom <= lv.ClientSize.Height) & "|" & status.Text)
                              Return shown.StartsWith(want) AndAlso shown.EndsWith(count)
                          End Function, 10)
            Catch ex As TimeoutException
                Assert.Equal("press " & k & ": " & want & "…" & count, "press " & k & ": " & shown)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The entry is the one selected row, and the screen shows it highlighted: most of the row's top line is
    ''' not the list's background.
    ''' </summary>
    Private Shared Sub Highlighted(ByVal f As Form, ByVal lv As ListView, ByVal column As Integer, ByVal entry As String)
        Dim shown As String = ""
        Try
            WaitUntil(Function()
                          Dim line As New Drawing.Rectangle
                          f.Invoke(Sub()
                                       shown = String.Join(",", lv.SelectedItems.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(column).Text))
                                       If shown <> "" Then line = lv.RectangleToScreen(lv.SelectedItems(0).Bounds)
                                   End Sub)
                          If shown <> entry Then Return False
                          Using bm As New Drawing.Bitmap(line.Width, 1)
                              Using g As Drawing.Graphics = Drawing.Graphics.FromImage(bm)
                                  g.CopyFromScreen(line.X, line.Y + 1, 0, 0, bm.Size)
                              End Using
                              Dim background As Integer = Enumerable.Range(0, bm.Width).Count(Function(i) bm.GetPixel(i, 0).ToArgb() = lv.BackColor.ToArgb())
                              shown &= ", " & background & " of " & bm.Width & " pixels of its top line the background"
                              Return background < bm.Width \ 2
                          End Using
                      End Function, 10)
        Catch ex As TimeoutException
            Assert.Equal(entry & " selected and highlighted", shown)
        End Try
    End Sub

    ''' <summary>Options > Export settings: the row's list, the entry with this text.</summary>
    Private Shared Sub ExportSettings(ByVal s As frmMenuDataSaved, ByVal row As String, ByVal choice As String)
        Press(s, "picOption")
        Press(Screen(Of frmMenuDataSavedOptions)(), "picMenu4")
        Dim x As frmMenuDataSavedOptionsExport = Screen(Of frmMenuDataSavedOptionsExport)()
        Press(x, row)
        Choose(choice, 30)
        Press(x, "picQuit")
        Press(Screen(Of frmMenuDataSavedOptions)(), "picQuit")
        Screen(Of frmMenuDataSaved)()
    End Sub

    ''' <summary>Options > Export, confirmed.</summary>
    Private Shared Sub ExportNow(ByVal s As frmMenuDataSaved)
        Press(s, "picOption")
        Press(Screen(Of frmMenuDataSavedOptions)(), "picMenu3")
        Answer(lang.dialogsnext(605, 2), "picOption0", 30)
    End Sub

    ''' <summary>The batches of the rows the saved-results list shows.</summary>
    Private Shared Function Batches(ByVal s As frmMenuDataSaved) As List(Of String)
        Dim l As New List(Of String)
        s.Invoke(Sub()
                     For Each it As ListViewItem In s.listviewItems.Items
                         l.Add(it.SubItems(2).Text)
                     Next
                 End Sub)
        Return l
    End Function

    ''' <summary>The texts of the rows the event list shows.</summary>
    Private Shared Function Texts(ByVal f As frmMenuDataSyslog) As List(Of String)
        Dim l As New List(Of String)
        f.Invoke(Sub()
                     For Each it As ListViewItem In f.listviewItems.Items
                         l.Add(it.SubItems(4).Text)
                     Next
                 End Sub)
        Return l
    End Function

    Private Shared Function Files(ByVal folder As String, ByVal pattern As String) As List(Of String)
        If Not Directory.Exists(folder) Then Return New List(Of String)
        Return Directory.GetFiles(folder, pattern).ToList()
    End Function

    ''' <summary>The file's MD5 in hex, after checking that its .md5 file beside it holds the same 16 bytes.</summary>
    Private Shared Function CheckedMd5(ByVal file As String) As String
        Dim hash As Byte()
        Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create(), s As FileStream = IO.File.OpenRead(file)
            hash = md5.ComputeHash(s)
        End Using
        Assert.Equal(hash, IO.File.ReadAllBytes(Path.ChangeExtension(file, ".md5")))
        Return String.Concat(hash.Select(Function(b) b.ToString("x2")))
    End Function

    ''' <summary>The texts of the event log, oldest first.</summary>
    Private Shared Function EventTexts() As List(Of String)
        Return Sql(EventsDb, "SELECT text FROM syslog ORDER BY i").ToList()
    End Function

    ''' <summary>Runs SQL on a database file (Instrument.Sqlite); the rows, fields joined with |.</summary>
    Private Shared Function Sql(ByVal database As String, ByVal query As String) As String()
        Return Sqlite(database, query).Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
    End Function
End Class
