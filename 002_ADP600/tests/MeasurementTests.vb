' The measurement screen's jobs (M01-M12, S07, S08), from the program's own start on the device stand-in.
Public Class MeasurementTests

    ''' <summary>The stand-in reads these files again at each measurement (stubs/device/adp600device.c).</summary>
    Private Shared ReadOnly Sample As String = Path.Combine(Path.GetTempPath(), "adp600-sample-rotation")
    Private Shared ReadOnly Lamp As String = Path.Combine(Path.GetTempPath(), "adp600-lamp-fail")
    Private Const Databases As String = "/SDMemory/ADP600/Databases/"

    Shared Sub New()
        File.WriteAllText(Sample, "0")
        File.WriteAllText(Lamp, "0")
        Environment.SetEnvironmentVariable("ADP600_SAMPLE_ROTATION", Sample)
        Environment.SetEnvironmentVariable("ADP600_LAMP_FAIL", Lamp)
    End Sub

    ''' <summary>Runs SQL on one of the instrument's database files (sqlite3) and returns its output.</summary>
    Private Shared Function Db(ByVal file As String, ByVal sql As String) As String
        Return Sqlite(Databases & file, sql)
    End Function

    ''' <summary>
    ''' A fresh instrument whose settings hold the given config rows (as Setup would save them); the
    ''' wizard is already done and the lamp warms up for the given seconds.
    ''' </summary>
    Private Shared Sub Fresh(ByVal warmupsecs As Integer, ParamArray settings() As String)
        FreshStorage()
        File.WriteAllText(Sample, "0")
        File.WriteAllText(Lamp, "0")
        Dim rows As New List(Of String) From {"('service_setupwizard','0')", "('service_lamponwarmupvissecs','" & warmupsecs & "')"}
        For i As Integer = 0 To settings.Length - 1 Step 2
            rows.Add("('" & settings(i) & "','" & settings(i + 1) & "')")
        Next
        Db("CONFIG.SDF", "INSERT OR REPLACE INTO config (lookup, value) VALUES " & String.Join(",", rows))
        ' the program makes STATS.SDF once a process (its stats objects' constructors); a reading needs it
        GetType(frmMeasurementDisplay).Assembly.GetType("ADP600.stats").GetMethod("createstatstables", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, New Object() {"\SDMemory\ADP600\Databases\STATS.SDF"})
    End Sub

    ''' <summary>
    ''' Runs the program as RunProgram does, with the read state of the process as a power-up finds
    ''' it, before and after: the screen's display timer ticks during the power-up dialog, before its
    ''' bitmaps exist, and draws when an earlier run in this process left a finished read or an error.
    ''' </summary>
    Private Shared Sub Run(ByVal steps As Action)
        Try
            Idle()
            RunProgram(steps)
        Finally
            Idle()
        End Try
    End Sub

    Private Shared Sub Idle()
        digipolfullread.stage = classThreadFullRead.stages.idle
        digipolstartup.status = classThreadPolStartup.STATUSES.idle
        digipol.errors = ""
        result.clear()
    End Sub

    Private Shared Function MainScreen() As frmMeasurementDisplay
        Dim main As frmMeasurementDisplay = WaitForForm(Of frmMeasurementDisplay)(120)
        WaitUntil(Function() digipolstartup.status = classThreadPolStartup.STATUSES.finishedstartup AndAlso main.timerUpdateHeader.Enabled AndAlso Not OpenForms().OfType(Of frmPowerUpLoading)().Any(), 120, "the polarimeter start-up")
        Return main
    End Function

    ''' <summary>
    ''' A zero on the empty cell (a set temperature reached since the last zero asks for a new zero:
    ''' until then Read neither starts nor cancels a reading).
    ''' </summary>
    Private Shared Sub Zeroed(ByVal main As frmMeasurementDisplay)
        Press(main, "picButZero")
        Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
        WaitUntil(Function() digipolfullread.busy, 30, "the zero")
        ReadDone()
    End Sub

    ''' <summary>
    ''' Power-off as Menu held its 2 s: the held-button timer's tick with Menu down (under load a held
    ''' touch's tick can come after the lift, so the test gives the tick itself).
    ''' </summary>
    Private Shared Sub PowerOff(ByVal main As frmMeasurementDisplay)
        Held(main, "MENU")
        Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
    End Sub

    ''' <summary>Waits for the read thread to end and the screen to take its result.</summary>
    Private Shared Sub ReadDone()
        Try
            WaitUntil(Function() Not digipolfullread.busy, 120, "the read")
        Catch ex As TimeoutException
            Throw New TimeoutException(ex.Message & " (stage " & digipolfullread.stage.ToString() & " cancel " & digipolfullread.cancel & " status " & digipolfullread.status & " type " & digipolfullread.readtype.ToString() & " measure " & digipolmeasure.status.ToString() & ")")
        End Try
        Threading.Thread.Sleep(1000)
    End Sub

    ''' <summary>The reading as the screen writes it (its 7-segment digits).</summary>
    Private Shared Function Shown() As String
        Dim s As String = ""
        variabledisplay(result.average.reading, result.average.numformat, s)
        compressstringvalues(s)
        Return s
    End Function

    ''' <summary>
    ''' M04 zero, M01 read, M02 record (mode save), M08 expand, M12 data: after a zero on the empty
    ''' cell the samples read as the stand-in holds them, and the recorded results are in results.sdf
    ''' and in the saved-results list.
    ''' </summary>
    <Fact>
    Public Sub ZeroThenReadsShowTheSamplesAndRecordSavesThem()
        Fresh(1)
        Run(Sub()
                       Dim main As frmMeasurementDisplay = MainScreen()
                       Press(main, "picButZero")
                       Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                       ReadDone()
                       Assert.Equal(resultreadtypes.zero, result.readtype)
                       Assert.NotEqual("--/--/-- --:--", Db("sensor.sdf", "SELECT current_zero_date FROM calib WHERE wavelength = 589"))

                       File.WriteAllText(Sample, "12.345")
                       Press(main, "picButRead")
                       ReadDone()
                       Assert.Equal("12.345", Shown())
                       Press(main, "picButPrint")

                       File.WriteAllText(Sample, "-45.678")
                       Key(main, Keys.Space)
                       ReadDone()
                       Assert.Equal("-45.678", Shown())
                       Key(main, Keys.Enter)
                       WaitUntil(Function() result.saved = 2, 10, "the record")
                       Assert.Equal("12.345|-45.678", Db("results.sdf", "SELECT group_concat(reading, '|') FROM (SELECT reading FROM results ORDER BY i)"))

                       ' the per-scan table of the last reading
                       Press(main, "picButExpand")
                       Assert.True(Ctl(main, "picSource").Visible)
                       Press(main, "picButExpand")
                       Assert.False(Ctl(main, "picSource").Visible)

                       ' nobody logged in, the administrator's PIN the disabling one: Data logs the administrator in
                       ' quietly, and out again after the menu even while users stay logged in (CFR on)
                       users.keeploggedin = 600
                       Press(main, "picButData")
                       Key(WaitForForm(Of frmMenuData)(), Keys.D1)
                       Dim saved As frmMenuDataSaved = WaitForForm(Of frmMenuDataSaved)()
                       Dim rows As New List(Of String)
                       OnUi(saved, Sub()
                                       For Each it As ListViewItem In saved.listviewItems.Items
                                           rows.Add(String.Join(" ", it.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(x) x.Text)))
                                       Next
                                   End Sub)
                       Assert.Equal(2, rows.Count)
                       Assert.Contains(rows, Function(r) r.Contains("12.345"))
                       Assert.Contains(rows, Function(r) r.Contains("-45.678"))
                       Key(saved, Keys.Escape)
                       Key(WaitForForm(Of frmMenuData)(), Keys.Escape)
                       WaitUntil(Function() users.loggedin = 0, 10, "the quiet administrator's logout")
                       PowerOff(WaitForForm(Of frmMeasurementDisplay)())
                   End Sub)
    End Sub

    ''' <summary>
    ''' The paths that stop a read: Zero and Read pressed again cancel, a failing lamp gives the
    ''' device error until the lamp is back (S08's vital-signs check), an idle lamp goes off (S08),
    ''' and full saved results (record mode save+print) or a full event log block Read.
    ''' </summary>
    <Fact>
    Public Sub CancelLampFailureAndFullMemoryStopTheRead()
        Fresh(1, "record_mode", "3")
        Run(Sub()
                       Dim main As frmMeasurementDisplay = MainScreen()
                       Zeroed(main)
                       Dim firstzero As String = Db("sensor.sdf", "SELECT current_zero_date || ' ' || current_zero_const FROM calib WHERE wavelength = 589")

                       ' the lamp has just lit: a zero or read now waits for the rest of a longer warm-up, and pressing again cancels it
                       config.service.lamponwarmupvissecs = 600
                       File.WriteAllText(Sample, "5")
                       Press(main, "picButZero")
                       Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                       WaitUntil(Function() digipolfullread.stage = classThreadFullRead.stages.lightsourcewarming, 30, "the lamp warm-up")
                       Key(main, Keys.Z)
                       ReadDone()
                       Assert.Equal(firstzero, Db("sensor.sdf", "SELECT current_zero_date || ' ' || current_zero_const FROM calib WHERE wavelength = 589"))

                       Press(main, "picButRead")
                       WaitUntil(Function() digipolfullread.stage = classThreadFullRead.stages.lightsourcewarming, 30, "the lamp warm-up")
                       Press(main, "picButRead")
                       ReadDone()
                       Assert.Equal(0, result.saved)
                       config.service.lamponwarmupvissecs = 1

                       File.WriteAllText(Lamp, "1")
                       Press(main, "picButRead")
                       ReadDone()
                       Assert.Contains("The lamp is off", digipol.errors)
                       Assert.Equal(3, result.saved)
                       Assert.Contains("Error - The lamp is off", Db("syslog.sdf", "SELECT text FROM syslog"))
                       File.WriteAllText(Lamp, "0")
                       WaitUntil(Function() digipol.errors = "", 10, "the vital-signs check to clear the error")

                       config.service.lampidleoffsecs = 1
                       WaitUntil(Function() digipol.lampstatus = 0, 10, "the idle lamp to go off")

                       Db("results.sdf", "WITH RECURSIVE n(x) AS (SELECT 1 UNION ALL SELECT x + 1 FROM n WHERE x < 10000) INSERT INTO results (i, reading) SELECT x, 0 FROM n")
                       Press(main, "picButRead")
                       Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                       Threading.Thread.Sleep(500)
                       Assert.False(digipolfullread.busy)
                       Assert.Contains("Saved Results full message displayed.", Db("syslog.sdf", "SELECT text FROM syslog"))

                       Db("syslog.sdf", "WITH RECURSIVE n(x) AS (SELECT 1 UNION ALL SELECT x + 1 FROM n WHERE x < 10000) INSERT INTO syslog (i, type, datetime, username, text, exported, comment) SELECT -x, 1, datetime('now'), 'x', 'x', 0, '' FROM n")
                       Key(main, Keys.F1)
                       Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                       Threading.Thread.Sleep(500)
                       Assert.False(digipolfullread.busy)
                       Assert.Contains("System Log full message displayed.", Db("syslog.sdf", "SELECT text FROM syslog"))
                       PowerOff(main)
                   End Sub)
    End Sub

    ''' <summary>
    ''' M03 statistics (record mode 4): each record adds the reading, Read next reads again, the
    ''' mean is over the readings, Clear empties them. M06 the reading panel's scale row, and M07 the
    ''' sample data its scale asks before a read: a specific rotation typed (cancel reads nothing),
    ''' a purity's Brix value read from the refractometer at config.read.rfmipaddress.
    ''' </summary>
    <Fact>
    Public Sub StatisticsCollectTheReadingsAndTheScaleAsksItsSampleDataBeforeARead()
        Fresh(1, "record_mode", "4", "read_rfmport", "2", "read_rfmipaddress", "127.0.0.1")
        Db("CONFIG.SDF", "INSERT INTO scales VALUES ('spec. rot. test', 52, 'sr', 0, 1, 0, 0, 0, 0, 102, 0, '', 0, 100, 0, 0, 2), ('purity test', 52, 'pu', 0, 1, 0, 0, 0, 0, 104, 0, '', 0, 100, 0, 0, 3)")
        TCPServerStop() ' port 23 is the refractometer's here (a run before in this process may have left the instrument's server on)
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 23)
        listener.Start()
        Dim served As New Threading.Thread(Sub() Refractometer(listener, "  12.50"))
        served.IsBackground = True
        served.Start()
        Try
            Run(Sub()
                    Dim main As frmMeasurementDisplay = MainScreen()
                    File.WriteAllText(Sample, "10")
                    Press(main, "picButRead")
                    ReadDone()
                    Dim first As Double = result.average.reading
                    Press(main, "picButPrint")
                    Dim stats As frmPrintStatistics = WaitForForm(Of frmPrintStatistics)()
                    Assert.Equal(1, statresults.count)
                    File.WriteAllText(Sample, "20")
                    Press(stats, "picRead")
                    WaitUntil(Function() digipolfullread.busy, 30, "the next read")
                    ReadDone()
                    Dim second As Double = result.average.reading
                    Assert.InRange(second - first, 9.99, 10.01)
                    Press(main, "picButPrint")
                    stats = WaitForForm(Of frmPrintStatistics)()
                    Assert.Equal(2, statresults.count)
                    Dim mean() As Double = CType(GetType(frmPrintStatistics).GetField("mean", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(stats), Double())
                    Assert.InRange(mean(0), (first + second) / 2 - 0.001, (first + second) / 2 + 0.001)
                    Press(stats, "picClear")
                    Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                    WaitUntil(Function() statresults.count = 0 AndAlso Not stats.Visible, 10, "the cleared statistics")

                    ' the panel's first row is the scale; a specific rotation scale asks for its value
                    TapRow(main, 1)
                    Choose("spec. rot. test")
                    WaitUntil(Function() methods.items(0).scale = "spec. rot. test", 10, "the scale")
                    Assert.Contains("Mode configuration changed.", Db("syslog.sdf", "SELECT group_concat(text) FROM syslog"))
                    Press(main, "picButRead")
                    Press(WaitForForm(Of frm_UINumericEntry)(), "picQuit")
                    Threading.Thread.Sleep(500)
                    Assert.False(digipolfullread.busy)
                    Press(main, "picButRead")
                    Dim entry As frm_UINumericEntry = WaitForForm(Of frm_UINumericEntry)()
                    OnUi(entry, Sub() entry.txtValue.Text = "50")
                    Press(entry, "picSelect")
                    WaitUntil(Function() digipolfullread.busy, 30, "the read")
                    ReadDone()
                    Assert.Equal(50.0, result.eqconsts(3))

                    ' a purity scale takes the Brix value from the refractometer
                    TapRow(main, 1)
                    Choose("purity test")
                    WaitUntil(Function() methods.items(0).scale = "purity test", 10, "the scale")
                    Press(main, "picButRead")
                    Press(WaitForForm(Of frmCollectRFMData)(), "picOk")
                    WaitUntil(Function() digipolfullread.busy, 60, "the read after the refractometer")
                    ReadDone()
                    Assert.Equal(12.5, result.eqconsts(3))
                    ' a very dilute sample's Brix (0.05) takes the table's first entry
                    Assert.Equal(0F, optics.sapurityfactorlookup(0.05F))
                    PowerOff(main)
                End Sub)
        Finally
            listener.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' The header's clock: the date and time go on being drawn while the screen stays open (its clock
    ''' part, blanked here, shows again the time as drawHeaderTime draws it now);
    ''' M05 the method chosen from the list, and by number: a held select on 0, no method's number, leaves the
    ''' entry open;
    ''' M11 the backup reminder before a read (ignored: the read goes on, reminded again in 3 h);
    ''' S07 the screensaver logs out, shows its picture (the shipped blank one) and a touch ends it.
    ''' </summary>
    <Fact>
    Public Sub MethodBackupReminderAndScreensaver()
        Fresh(1, "methods_usemethods", "1", "maint_backupscheduled", "1")
        Db("CONFIG.SDF", "INSERT INTO methods SELECT 'sucrose test', active, scale, tc, settemp, resol, stab_mode, stab_parameter, stab_value, stab_noof, limits_0_parameter, limits_0_lower, limits_0_upper, limits_1_parameter, limits_1_lower, limits_1_upper, limits_2_parameter, limits_2_lower, limits_2_upper, eqconst_0, eqconst_1, eqconst_2, eqconst_3, eqconst_4, eqconst_5, secmode, secscale, sectc, secresol, resoltemp, multi, tubelength, range, wavelength, scans, 2 FROM methods WHERE name = 'normal'")
        Run(Sub()
                Dim main As frmMeasurementDisplay = MainScreen()
                OnUi(main, Sub() headerinfographic.Clear(Drawing.Color.Black))
                WaitUntil(Function() ClockShown(main), 10, "the header's date and time")
                Press(main, "picButMethod")
                Choose("sucrose test")
                WaitUntil(Function() methods.items(methods.selected).name = "sucrose test", 10, "the method")
                methods.selectmeth = 1
                Press(main, "picButMethod")
                Dim bynumber As frm_UIMethodNumEntry = WaitForForm(Of frm_UIMethodNumEntry)()
                Press(bynumber, "picBackspace")
                Hold(bynumber, "picSelect", 2500)
                Assert.True(bynumber.Visible)
                Press(bynumber, "picQuit")
                WaitUntil(Function() Not bynumber.Visible, 10, "the entry to close")
                methods.selectmeth = 0
                Press(main, "picButRead")
                Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption1")
                WaitUntil(Function() digipolfullread.busy, 30, "the read")
                ReadDone()
                Assert.InRange(config.maint.backupreminder, Now.AddHours(2.9), Now.AddHours(3))
                Assert.Contains("Backup filter reminder ignored.", Db("syslog.sdf", "SELECT group_concat(text) FROM syslog"))

                users.loggedin = 2
                ' the screensaver's minutes are up: its timer's tick
                main.BeginInvoke(Sub() GetType(Timer).GetMethod("OnTick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(GetType(frmMeasurementDisplay).GetField("_timerScreensaver", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(main), New Object() {EventArgs.Empty}))
                Dim saver As frmScreensaver = WaitForForm(Of frmScreensaver)()
                Assert.Equal(0, users.loggedin)
                Assert.Equal(New Drawing.Size(480, 800), CType(GetType(frmScreensaver).GetField("bmSource", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(saver), Drawing.Bitmap).Size) ' not the 624 x 1040 error picture
                saver.BeginInvoke(Sub() GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(saver, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 240, 400, 0)}))
                WaitUntil(Function() Not saver.Visible, 10, "the screensaver to end")
                PowerOff(main)
            End Sub)
    End Sub

    ''' <summary>
    ''' M10: a held Zero, Record, Read or Data opens its menu (the administrator quietly while the PIN is 000);
    ''' a user without the right (the operator has no data rights) is told so and the menu stays shut.
    ''' </summary>
    <Fact>
    Public Sub HeldButtonsOpenTheirMenusOnlyForAUserWithTheRight()
        Fresh(1)
        Run(Sub()
                Dim main As frmMeasurementDisplay = MainScreen()
                Held(main, "ZERO")
                Press(Screen(Of frmMenuCalibration)(), "picQuit")
                Held(main, "RECORD")
                Press(Screen(Of frmMenuSetupRecording)(), "picQuit")
                Held(main, "READ")
                Press(Screen(Of frmMenuSetupReading)(), "picQuit")
                Held(main, "DATA")
                Press(Screen(Of frmMenuDataSaved)(), "picQuit")
                WaitUntil(Function() Not OpenForms().Any(Function(f) f.Visible AndAlso f.Name.StartsWith("frmMenu")), 10, "the menus to close")

                users.loggedin = 4
                Held(main, "DATA")
                Press(WaitForForm(Of frm_UIPopupMessage)(), "picQuit")
                WaitUntil(Function() Db("syslog.sdf", "SELECT group_concat(text) FROM syslog").Contains("User attempted to log into Saved Results with insufficient rights."), 10, "the refusal logged")
                Assert.False(OpenForms().OfType(Of frmMenuDataSaved)().Any(Function(f) f.Visible))
                PowerOff(main)
            End Sub)
    End Sub

    ''' <summary>
    ''' A button held its time: the held-button timer's tick with the key down (under load a held touch's tick
    ''' can come after the lift, so the test gives the tick itself).
    ''' </summary>
    Private Shared Sub Held(ByVal main As frmMeasurementDisplay, ByVal key As String)
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        main.BeginInvoke(Sub()
                             GetType(frmMeasurementDisplay).GetField("keyHeldDown", flags).SetValue(main, key)
                             GetType(Timer).GetMethod("OnTick", flags).Invoke(GetType(frmMeasurementDisplay).GetField("_timerButtonHeld", flags).GetValue(main), New Object() {EventArgs.Empty})
                         End Sub)
    End Sub

    ''' <summary>The clock part of the screen's header (130 x 39 at x 350) shows the date and time as drawHeaderTime draws them now.</summary>
    Private Shared Function ClockShown(ByVal main As frmMeasurementDisplay) As Boolean
        Dim same As Boolean
        OnUi(main, Sub()
                       Using clock As New Drawing.Bitmap(130, 39), g As Drawing.Graphics = Drawing.Graphics.FromImage(clock)
                           drawHeaderTime(g, COLOUR_HEADER_SUCCESS)
                           Dim header As Drawing.Bitmap = CType(CType(Ctl(main, "picHeader"), PictureBox).Image, Drawing.Bitmap)
                           same = Enumerable.Range(0, 130 * 39).All(Function(i) header.GetPixel(350 + i Mod 130, i \ 130).ToArgb() = clock.GetPixel(i Mod 130, i \ 130).ToArgb())
                       End Using
                   End Sub)
        Return same
    End Function

    ''' <summary>The refractometer on the network: answers its version (DC2 '0') and a reading (CR).</summary>
    Private Shared Sub Refractometer(ByVal listener As Net.Sockets.TcpListener, ByVal reading As String)
        Try
            Using client As Net.Sockets.TcpClient = listener.AcceptTcpClient()
                Dim stream As Net.Sockets.NetworkStream = client.GetStream()
                Dim buffer(255) As Byte
                Do
                    Dim n As Integer = stream.Read(buffer, 0, buffer.Length)
                    If n = 0 Then Exit Do
                    Dim reply As String = If(buffer(0) = 18, "RFM 1.0", reading) & vbCr
                    stream.Write(Text.Encoding.ASCII.GetBytes(reply), 0, reply.Length)
                Loop
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>A touch on the given row (1-5) of the reading configuration panel.</summary>
    Private Shared Sub TapRow(ByVal main As frmMeasurementDisplay, ByVal row As Integer)
        Dim c As Control = Ctl(main, "picButRCP")
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, c.Width \ 2, 2 + 31 * (row - 1) + 15, 0)
        main.BeginInvoke(Sub()
                             For Each method As String In {"OnMouseDown", "OnMouseUp"}
                                 GetType(Control).GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, New Object() {e})
                             Next
                         End Sub)
        Threading.Thread.Sleep(300)
    End Sub

End Class
