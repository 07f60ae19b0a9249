' Setup menu jobs (U01-U04, U09-U16): the Setup screens driven by touches on a loaded instrument, their
' effects read back where the program uses them, and one whole run that uses what they set up.
Imports System.Reflection
Imports System.Threading

Public Class SetupTests

#Region "The finger on the Setup screens"

    ''' <summary>A number typed on the number pad (digit, point and sign keys), then Enter.</summary>
    Private Shared Sub Num(ByVal f As Form, ByVal value As String, Optional ByVal enter As Boolean = True)
        Dim pads As String() = {"4A", "3A", "3B", "3C", "2A", "2B", "2C", "1A", "1B", "1C"}
        For Each ch As Char In value
            If ch = "."c Then
                Press(f, "picDecimal")
            ElseIf ch = "-"c Then
                Press(f, "picPolarity")
            Else
                Press(f, "picNum" & pads(AscW(ch) - AscW("0"c)))
            End If
        Next
        If enter Then Press(f, "picSelect")
    End Sub

    ''' <summary>An IP address typed field by field (Right moves on from a field of fewer than three digits).</summary>
    Private Shared Sub Ip(ByVal f As Form, ByVal address As String)
        Dim fields As String() = address.Split("."c)
        For n As Integer = 0 To fields.Length - 1
            Num(f, fields(n), False)
            If fields(n).Length < 3 AndAlso n < fields.Length - 1 Then Press(f, "picRight")
        Next
        Press(f, "picSelect")
    End Sub

    ''' <summary>
    ''' A touch on a menu row's name, at its left end (a touch on the value at its right end steps the
    ''' value instead of opening the row).
    ''' </summary>
    Private Shared Sub Row(ByVal f As Form, ByVal n As Integer)
        Dim c As Control = Ctl(f, "picMenu" & n)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, 40, c.Height \ 2, 0)
        f.BeginInvoke(Sub()
                          For Each ev As String In {"OnMouseDown", "OnClick", "OnMouseUp"}
                              GetType(Control).GetMethod(ev, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {If(ev = "OnClick", EventArgs.Empty, e)})
                          Next
                      End Sub)
        Thread.Sleep(300)
    End Sub

    ''' <summary>Something is drawn on the row's face at its right end, where a one-character value stands.</summary>
    Private Shared Function ValueShown(ByVal f As Form, ByVal n As Integer) As Boolean
        Dim colours As New HashSet(Of Integer)
        OnUi(f, Sub()
                    Dim row As Drawing.Bitmap = CType(CType(Ctl(f, "picMenu" & n), PictureBox).Image, Drawing.Bitmap)
                    For x As Integer = row.Width - 23 To row.Width - 14
                        For y As Integer = 13 To row.Height - 14
                            colours.Add(row.GetPixel(x, y).ToArgb())
                        Next
                    Next
                End Sub)
        Return colours.Count > 1
    End Function

    ''' <summary>Presses the control and waits until the screen has closed (it may open again at once).</summary>
    Private Shared Sub PressClosing(ByVal f As Form, ByVal name As String)
        Dim closed As Boolean = False
        Dim onclosed As New FormClosedEventHandler(Sub(o, e) closed = True)
        AddHandler f.FormClosed, onclosed
        Press(f, name)
        WaitUntil(Function() closed OrElse f.IsDisposed, 30, f.Name & " closed")
        RemoveHandler f.FormClosed, onclosed
        Thread.Sleep(300)
    End Sub

    ''' <summary>Waits until the screen has closed.</summary>
    Private Shared Sub Gone(ByVal f As Form)
        WaitUntil(Function() f.IsDisposed OrElse Not f.Visible, 30, f.Name & " closed")
        Thread.Sleep(300)
    End Sub

    ''' <summary>Picks a row of the list that opens.</summary>
    Private Shared Sub Pick(ByVal row As Integer)
        PressClosing(WaitForForm(Of frm_UIListDialog)(), "picList" & row)
    End Sub

    ''' <summary>Picks the row of the list that opens showing this text.</summary>
    Private Shared Sub PickText(ByVal text As String)
        Dim l As frm_UIListDialog = WaitForForm(Of frm_UIListDialog)()
        Dim row As Integer = alist.items.Cast(Of classalist.classitem)().ToList().FindIndex(Function(i) i.value = text)
        Assert.True(row >= 0, text & " is not listed")
        PressClosing(l, "picList" & (row - alist.topitem))
    End Sub

    ''' <summary>The list with option buttons that opens (methods, scales, LIMS formats, limits).</summary>
    Private Shared Function OptList() As frm_UIListOptDialog
        Return WaitForForm(Of frm_UIListOptDialog)()
    End Function

    ''' <summary>A number typed in the number entry that opens.</summary>
    Private Shared Sub EnterNumber(ByVal value As String)
        Dim n As frm_UINumericEntry = WaitForForm(Of frm_UINumericEntry)()
        Num(n, value)
        Gone(n)
    End Sub

    ''' <summary>A number outside the entry's limits: the entry comes back with the limits in its note.</summary>
    Private Shared Sub EnterOutOfRange(ByVal value As String, ByVal limit As String)
        Num(WaitForForm(Of frm_UINumericEntry)(), value)
        WaitUntil(Function() numin.note IsNot Nothing AndAlso numin.note.Contains(limit), 10, "the limits shown")
    End Sub

    ''' <summary>Text typed in the text entry that opens.</summary>
    Private Shared Sub EnterText(ByVal text As String)
        Dim a As frm_UIAlphaEntry = WaitForForm(Of frm_UIAlphaEntry)()
        Typ(a, text)
        Gone(a)
    End Sub

    ''' <summary>The answer given to the message that opens (picOption0 is yes or OK).</summary>
    Private Shared Sub Answer(Optional ByVal control As String = "picOption0")
        PressClosing(WaitForForm(Of frm_UIPopupMessage)(), control)
    End Sub

    ''' <summary>
    ''' Shows the screen on a UI thread as it is reached from the measurement screen: the administrator
    ''' logged in, as the main menu does with PINs off.
    ''' </summary>
    Private Shared Sub OnScreen(ByVal show As Func(Of Form), ByVal steps As Action)
        RunOnUi(Sub()
                    users.loginuser(classusers.special.maintenance)
                    globals.instrument.softwareinfo.CollectData() ' as the measurement screen does on loading
                    show().ShowDialog()
                End Sub, steps)
    End Sub

    ''' <summary>A USB disk holding a scale file as an instrument exports it (CRLF lines).</summary>
    Private Shared Sub UsbWithScale(ByVal name As String, ByVal id As String)
        If Directory.Exists("/USBDisk") Then Directory.Delete("/USBDisk", True)
        Directory.CreateDirectory("/USBDisk/Scales")
        File.WriteAllText("/USBDisk/Scales/" & name & ".usc", String.Join(vbCrLf, New String() {"Title = " & name, "Scale ID = " & id,
            "Resolution D.P. = 2", "Constant A = 0", "Constant B = 10", "Constant C = 0", "Constant D = 0", "Constant E = 0",
            "Constant F = 0", "X Units = 0", "Scale Type = polarimeter", "Equation = 100"}) & vbCrLf)
    End Sub

    ''' <summary>Setup > Reading > Scales > New > From USB, the file picked.</summary>
    Private Shared Sub ImportScaleFromUsb(ByVal file As String)
        Press(OptList(), "picOptA")
        PickText(lang.names(250))
        PickText(file)
        Answer("picQuit")
    End Sub

#End Region

    <Fact>
    Public Sub WizardAsksTheLanguageFirstAndCopiesGuidesSoftwareAndABackupToUsb()
        LoadedInstrument()
        Directory.CreateDirectory("/SDMemory/ADP600/User Guides/ADP660")
        File.WriteAllText("/SDMemory/ADP600/User Guides/ADP660/guide.pdf", "%PDF-1.4")
        Directory.CreateDirectory("/SDMemory/ADP600/User Software/pclink")
        File.WriteAllText("/SDMemory/ADP600/User Software/pclink/filedetails.dat", "1")
        File.WriteAllText("/SDMemory/ADP600/User Software/pclink/pclink.exe", "MZ")
        If Directory.Exists("/USBDisk") Then Directory.Delete("/USBDisk", True)
        OnScreen(Function() New frmMenuSetupWizard,
                 Sub()
                     Press(WaitForForm(Of frmMenuSetupWizardLang)(), "picLang0")
                     Dim w As frmMenuSetupWizard = WaitForForm(Of frmMenuSetupWizard)()
                     ' no USB disk: the copy says so and makes nothing
                     Press(w, "picCopyToUSB")
                     Answer("picQuit")
                     Directory.CreateDirectory("/USBDisk")
                     Press(w, "picCopyToUSB")
                     Answer("picQuit")
                     ' the clock step is the Time screen
                     Press(w, "picClock")
                     Press(Screen(Of frmMenuSetupSystemTime)(), "picQuit")
                     Press(w, "picQuit")
                 End Sub)
        Assert.True(File.Exists("/USBDisk/PY00001/User Guides/guide.pdf"))
        Assert.True(File.Exists("/USBDisk/PY00001/PC Software/pclink.exe"))
        Dim backup As String = Directory.GetDirectories("/USBDisk/PY00001/Backups").Single()
        Assert.True(File.Exists(Path.Combine(backup, "CONFIG.SDF")))
    End Sub

    <Fact>
    Public Sub MethodsAreSwitchedOnAndAddedUpToTheirLimitWithUniqueNames()
        LoadedInstrument()
        For n As Integer = 1 To 197
            Dim m As New classmethods.classmethod
            methods.copycontents(methods.items(0), m)
            m.name = "m" & n
            methods.add(m)
        Next
        OnScreen(Function() New frmMenuSetup,
                 Sub()
                     Dim s As frmMenuSetup = Screen(Of frmMenuSetup)()
                     Row(s, 1)
                     ' methods are off: their options come first
                     Dim o As frmMenuSetupMethodSettings = Screen(Of frmMenuSetupMethodSettings)()
                     Row(o, 0)
                     Pick(1)
                     Press(o, "picQuit")
                     ' a name that is taken is refused
                     Press(OptList(), "picOptA")
                     EnterText("normal")
                     Answer()
                     ' the 200th method, edited as it is added
                     Press(OptList(), "picOptA")
                     EnterText("sucrose")
                     Dim m As frmMenuSetupMethodItem = Screen(Of frmMenuSetupMethodItem)()
                     Row(m, 0)
                     Pick(1)
                     Row(m, 2)
                     EnterOutOfRange("50", "40")
                     EnterNumber("25")
                     Press(m, "picQuit")
                     ' no more than 200
                     Row(s, 1)
                     Dim l As frm_UIListOptDialog = OptList()
                     Press(l, "picOptA")
                     Thread.Sleep(1000)
                     Assert.False(OpenForms().OfType(Of frm_UIAlphaEntry)().Any(Function(a) a.Visible))
                     Press(l, "picQuit")
                     Press(s, "picQuit")
                 End Sub)
        methods.loadfromdatabase()
        Assert.NotEqual(0, CInt(methods.usemethods))
        Assert.Equal(200, methods.items.Count)
        Assert.Equal(1, methods.items.Where(Function(m) m.name = "normal").Count())
        Dim sucrose As classmethods.classmethod = methods.items(methods.findindex("sucrose"))
        Assert.Equal(scales.items(1).name, sucrose.scale)
        Assert.Equal(25.0F, sucrose.settemp)
    End Sub

    <Fact>
    Public Sub MethodEditorAdvancedKeepsALimitAndTheMultiplierWithinTheirRanges()
        LoadedInstrument()
        OnScreen(Function() New frmMenuSetupWizard,
                 Sub()
                     Press(WaitForForm(Of frmMenuSetupWizardLang)(), "picLang0")
                     ' the wizard's method step edits the first method
                     Press(WaitForForm(Of frmMenuSetupWizard)(), "picNormal")
                     Dim m As frmMenuSetupMethodItem = Screen(Of frmMenuSetupMethodItem)()
                     ' its one-character Scans value is shown
                     Assert.Equal("1", menus.item(4).value)
                     WaitUntil(Function() ValueShown(m, 4), 10, "the Scans value drawn")
                     Row(m, 5)
                     Dim a As frmMenuSetupMethodItemAdvanced = Screen(Of frmMenuSetupMethodItemAdvanced)()
                     ' a reading limit whose low end must stay below its high end
                     Row(a, 0)
                     Press(OptList(), "picOptA")
                     Dim l As frmMenuSetupMethodItemAdvancedLimit = Screen(Of frmMenuSetupMethodItemAdvancedLimit)()
                     Row(l, 1)
                     EnterNumber("10")
                     Row(l, 2)
                     EnterNumber("5")
                     Press(l, "picQuit")
                     Answer()
                     Assert.True(l.Visible)
                     Row(l, 2)
                     EnterNumber("20")
                     Press(l, "picQuit")
                     Gone(l)
                     Press(OptList(), "picQuit")
                     ' the multiplier stays within +-1000
                     Row(a, 2)
                     EnterOutOfRange("2000", "1000")
                     EnterNumber("2")
                     Press(a, "picQuit")
                     Press(m, "picQuit")
                     Press(WaitForForm(Of frmMenuSetupWizard)(), "picQuit")
                 End Sub)
        methods.loadfromdatabase()
        Dim normal As classmethods.classmethod = methods.items(0)
        Assert.Equal(1, normal.limits.items.Count)
        Assert.Equal(10.0, CDbl(normal.limits.items(0).lower))
        Assert.Equal(20.0, CDbl(normal.limits.items(0).upper))
        Assert.Equal(2.0, CDbl(normal.multi))
    End Sub

    <Fact>
    Public Sub RecordingNeedsAnOutputToPrintAndKeepsPrinterRecordAfterReadTraceabilityAndLimsFields()
        LoadedInstrument()
        OnScreen(Function() New frmMenuSetupRecording,
                 Sub()
                     Dim r As frmMenuSetupRecording = Screen(Of frmMenuSetupRecording)()
                     Row(r, 0)
                     Pick(1) ' print
                     ' printing with no printer and no LIMS output: the screen asks for an output and stays
                     Press(r, "picQuit")
                     Answer("picQuit")
                     Assert.True(r.Visible)
                     Row(r, 1)
                     Pick(2) ' USB printer
                     Row(r, 3)
                     Pick(1) ' record after read
                     ' traceability: location, batch numbers counting up, operator as text
                     Row(r, 4)
                     Dim t As frmMenuSetupRecordingTrace = Screen(Of frmMenuSetupRecordingTrace)()
                     Row(t, 0)
                     EnterText("Lab 3")
                     Row(t, 1)
                     Pick(1) ' batch number
                     Row(t, 2)
                     Pick(1) ' auto-increment
                     Row(t, 3)
                     Pick(2) ' operator as text
                     Press(t, "picQuit")
                     Gone(t)
                     ' LIMS: CSV without the serial number, to the internal file
                     Row(r, 2)
                     Press(OptList(), "picOptA")
                     Dim c As frmMenuSetupRecordingCSV = Screen(Of frmMenuSetupRecordingCSV)()
                     Row(c, 0)
                     Row(c, 1)
                     Pick(0)
                     Press(c, "picQuit")
                     Press(c, "picQuit")
                     Gone(c)
                     Press(OptList(), "picList1")
                     Pick(3)
                     Press(r, "picQuit")
                 End Sub)
        config.loadfromdatabase()
        Assert.Equal(1, config.record.mode)
        Assert.Equal(2, CInt(config.record.printer))
        Assert.Equal(1, config.record.recordafterread)
        Assert.Equal(1, config.record.limsformat)
        Assert.Equal(3, config.record.limsdest)
        Assert.Equal(0, config.record.limsoutputfields And lims.serialnumber)
        Assert.NotEqual(0, config.record.limsoutputfields And lims.model)
        Assert.Equal("Lab 3", config.glp.instrlocation)
        Assert.Equal(1, config.glp.batch)
        Assert.Equal(1, CInt(config.glp.autoincr))
        Assert.Equal(2, config.glp.loguser)
    End Sub

    <Fact>
    Public Sub PortsReopenTheSerialPortAndWriteTheNetworkAddressesRebindTheAdapterAndRestartTheTcpServer()
        ' Mono's registry keeps the addresses an earlier run entered (registry.sh seeds only what is missing): the
        ' same addresses entered again change nothing, and nothing is rebound
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("Comm\FEC1\Parms\Tcpip", False)
        LoadedInstrument()
        Dim log As String = "/tmp/adp600-ceprograms.log"
        If File.Exists(log) Then File.Delete(log)
        OnScreen(Function() New frmMenuSetupRecordingPorts,
                 Sub()
                     Dim p As frmMenuSetupRecordingPorts = Screen(Of frmMenuSetupRecordingPorts)()
                     Row(p, 0)
                     Dim s As frmMenuSetupRecordingPortsSerial = Screen(Of frmMenuSetupRecordingPortsSerial)()
                     Row(s, 0)
                     Pick(3) ' 19200
                     Row(s, 1)
                     Pick(0) ' 7 bits, even parity
                     Press(s, "picQuit")
                     Gone(s)
                     Row(p, 1)
                     Dim n As frmMenuSetupRecordingPortsNetwork = Screen(Of frmMenuSetupRecordingPortsNetwork)()
                     Row(n, 1)
                     Dim e As frm_UIIPEntry = WaitForForm(Of frm_UIIPEntry)()
                     ' a field above 255 is not taken
                     Ip(e, "300")
                     Assert.True(e.Visible)
                     Ip(e, "10.0.0.99")
                     Gone(e)
                     Row(n, 2)
                     Ip(WaitForForm(Of frm_UIIPEntry)(), "255.255.255.0")
                     Row(n, 3)
                     Ip(WaitForForm(Of frm_UIIPEntry)(), "10.0.0.1")
                     Press(n, "picQuit")
                     Gone(n)
                     Press(p, "picQuit")
                 End Sub)
        Assert.True(ComPort1.IsOpen)
        Assert.Equal(19200, ComPort1.BaudRate)
        Assert.Equal(7, ComPort1.DataBits)
        Assert.Equal(IO.Ports.Parity.Even, ComPort1.Parity)
        config.loadfromdatabase()
        Assert.Equal(19200, config.serial.baud)
        Assert.Equal(0, config.serial.wordlen)
        Using reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Comm\FEC1\Parms\Tcpip")
            Assert.Equal("10.0.0.99", reg.GetValue("IPAddress"))
            Assert.Equal("255.255.255.0", reg.GetValue("SubnetMask"))
            Assert.Equal("10.0.0.1", reg.GetValue("DefaultGateway"))
        End Using
        Assert.Contains("NDISConfig.exe adapter rebind FEC1", File.ReadAllText(log))
        Using client As New Net.Sockets.TcpClient
            client.Connect("127.0.0.1", 23)
        End Using
    End Sub

    <Fact>
    Public Sub AScaleAndATcFromUsbAreListedAndExportedAndTheSameScaleIsNotAddedTwice()
        LoadedInstrument()
        UsbWithScale("tenfold", "tf")
        Directory.CreateDirectory("/USBDisk/TCs")
        File.WriteAllText("/USBDisk/TCs/warm.utc", String.Join(vbCrLf, New String() {"Title = warm", "TC ID = wc", "TC Type = polarimeter",
            "Equation = 1", "Constant A = 0", "Constant B = 0.001", "Constant C = 0", "Constant D = 0", "Constant E = 0", "Constant F = 0"}) & vbCrLf)
        OnScreen(Function() New frmMenuSetupReading,
                 Sub()
                     Dim r As frmMenuSetupReading = Screen(Of frmMenuSetupReading)()
                     Row(r, 0)
                     ImportScaleFromUsb("tenfold.usc")
                     Assert.StartsWith("tenfold was added", msgpopup.message)
                     Dim l As frm_UIListOptDialog = OptList()
                     Assert.Equal("tenfold", CType(alist.items(0), classalist.classitem).value)
                     ' the same file again: refused
                     ImportScaleFromUsb("tenfold.usc")
                     ' exported back under its name, over the file
                     Press(OptList(), "picList0")
                     PickText(lang.names(232))
                     Press(WaitForForm(Of frm_UIAlphaEntry)(), "picSelect")
                     Answer() ' overwrite
                     Answer("picQuit")
                     Press(OptList(), "picQuit")
                     ' a new temperature compensation left with its name unset and kept open (Cancel) is live
                     ' again: its header's clock runs
                     Row(r, 1)
                     Press(OptList(), "picOptA")
                     PickText(lang.names(63))
                     Dim alter As frmMenuSetupReadingTCAlter = Screen(Of frmMenuSetupReadingTCAlter)()
                     Press(alter, "picQuit")
                     Answer("picOption1")
                     WaitUntil(Function() CType(GetType(frmMenuSetupReadingTCAlter).GetField("_timerUpdateHeader", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(alter), System.Windows.Forms.Timer).Enabled, 10, "the header clock")
                     Press(alter, "picQuit")
                     Answer()
                     Press(OptList(), "picQuit")
                     ' a temperature compensation the same way, from and to the TCs folder
                     Row(r, 1)
                     Press(OptList(), "picOptA")
                     PickText(lang.names(250))
                     PickText("warm.utc")
                     Answer("picQuit")
                     Press(OptList(), "picList0")
                     PickText(lang.names(232))
                     Press(WaitForForm(Of frm_UIAlphaEntry)(), "picSelect")
                     Answer() ' overwrite
                     Answer("picQuit")
                     Press(OptList(), "picQuit")
                     Press(r, "picQuit")
                 End Sub)
        scales.loadfromdatabase()
        Assert.Equal(1, scales.items.Where(Function(x) x.name = "tenfold").Count())
        Dim exported As New classscales.classscale
        Assert.True(exported.loadfromfile("/USBDisk/Scales/tenfold.usc"))
        Assert.Equal("tf", exported.id)
        tcs.loadfromdatabase()
        Assert.Contains(tcs.items, Function(x) x.name = "warm")
        Dim exportedtc As New classtcs.classtc
        Assert.True(exportedtc.loadfromfile("/USBDisk/TCs/warm.utc"))
        Assert.Equal("wc", exportedtc.id)
        ' deleted while a method keeps it as its secondary scale (secondary mode off): the method falls back to the first scale
        methods.items(0).secscale = "tenfold"
        OnScreen(Function() New frmMenuSetupReading,
                 Sub()
                     Dim r As frmMenuSetupReading = Screen(Of frmMenuSetupReading)()
                     Row(r, 0)
                     Press(OptList(), "picList0")
                     Pick(0) ' delete
                     Answer()
                     WaitUntil(Function() Not scales.items.Any(Function(x) x.name = "tenfold"), 30, "the scale deleted")
                     Press(OptList(), "picQuit")
                     Press(r, "picQuit")
                 End Sub)
        scales.loadfromdatabase()
        Assert.DoesNotContain(scales.items, Function(x) x.name = "tenfold")
        methods.loadfromdatabase()
        Assert.Equal(scales.items(0).name, methods.items(0).secscale)
    End Sub

    <Fact>
    Public Sub TimeScreenSetsTheClockAndKeepsFormatTimeServerAndOffset()
        Dim clockfile As String = "/tmp/adp600-clock.txt"
        Environment.SetEnvironmentVariable("ADP600_CLOCK_FILE", clockfile)
        If File.Exists(clockfile) Then File.Delete(clockfile)
        LoadedInstrument()
        OnScreen(Function() New frmMenuSetupSystemTime,
                 Sub()
                     Dim t As frmMenuSetupSystemTime = Screen(Of frmMenuSetupSystemTime)()
                     ' no time server: row 4 sets the clock, typed as HH:MM DD/MM/YY
                     Row(t, 3)
                     Dim d As frm_UIDateTimeEntry = WaitForForm(Of frm_UIDateTimeEntry)()
                     For Each k As Char In "1030150626"
                         Key(d, Keys.D0 + AscW(k) - AscW("0"c))
                     Next
                     Key(d, Keys.Enter)
                     Gone(d)
                     ' a time server; row 4 then takes the local offset in hours (-12 to 14)
                     Row(t, 2)
                     EnterText("127.0.0.1")
                     Row(t, 3)
                     EnterOutOfRange("20", "14")
                     EnterNumber("2")
                     ' month first
                     Row(t, 0)
                     Pick(1)
                     Press(t, "picQuit")
                 End Sub)
        Assert.Contains(New Date(2026, 6, 15, 10, 30, 0).ToUniversalTime.ToString("yyyy-MM-dd HH:mm:00"), File.ReadAllText(clockfile))
        config.loadfromdatabase()
        Assert.Equal(1, config.datetime.format)
        Assert.Equal("127.0.0.1", config.datetime.timeserver)
        Assert.Equal(TimeSpan.FromHours(2), config.datetime.localtimeoffset)
    End Sub

    <Fact>
    Public Sub SystemScreenKeepsLanguageBrightnessScreensaverAndStartsTheRemoteDisplay()
        LoadedInstrument()
        Dim log As String = "/tmp/adp600-ceprograms.log"
        If File.Exists(log) Then File.Delete(log)
        Directory.CreateDirectory("/Windows")
        File.Copy(Path.Combine(DataDir, "..", "..", "stubs", "ceprograms", "cerdisp.exe"), "/Windows/cerdisp.exe", True)
        OnScreen(Function() New frmMenuSetupSystem,
                 Sub()
                     Dim s As frmMenuSetupSystem = Screen(Of frmMenuSetupSystem)()
                     Row(s, 0)
                     PickText("german") ' its column holds the English texts
                     Answer()
                     Row(s, 1)
                     Pick(1)
                     WaitUntil(Function() File.Exists(log), 10, "the remote display started")
                     Row(s, 2)
                     EnterOutOfRange("150", "100")
                     EnterNumber("40")
                     Row(s, 3)
                     EnterNumber("5")
                     Press(s, "picQuit")
                 End Sub)
        Assert.Contains("cerdisp.exe -c", File.ReadAllText(log))
        config.loadfromdatabase()
        Assert.Equal("GERMAN", config.disp.language.ToUpper)
        Assert.Equal("Language", lang.names(31))
        Assert.Contains("Language changed to german.", Sqlite("/SDMemory/ADP600/Databases/syslog.sdf", "SELECT text FROM syslog"))
        Assert.Equal(1, CInt(config.disp.remotedisp))
        Assert.Equal(40, config.disp.backlight)
        Assert.Equal(5, config.disp.screensaver)
    End Sub

    <Fact>
    Public Sub CloneTakesAnotherInstrumentsSettingsFromItsUsbBackupAndRefusesAnIncompatibleOne()
        LoadedInstrument()
        If Directory.Exists("/USBDisk") Then Directory.Delete("/USBDisk", True)
        For Each other As String In {"PY00002", "PY00003"}
            Directory.CreateDirectory("/USBDisk/" & other & "/Backups/250101_120000")
            File.Copy("/SDMemory/ADP600/Databases/CONFIG.SDF", "/USBDisk/" & other & "/Backups/250101_120000/config.sdf")
        Next
        Sqlite("/USBDisk/PY00002/Backups/250101_120000/config.sdf", "UPDATE config SET value='7' WHERE lookup='disp_screensaver'")
        Sqlite("/USBDisk/PY00003/Backups/250101_120000/config.sdf", "DROP TABLE methods")
        OnScreen(Function() New frmMenuSetupSystem,
                 Sub()
                     Dim s As frmMenuSetupSystem = Screen(Of frmMenuSetupSystem)()
                     Row(s, 5)
                     Answer()
                     PickText("PY00003")
                     PickText("250101_120000")
                     Answer("picQuit") ' not compatible
                     Row(s, 5)
                     Answer()
                     PickText("PY00002")
                     PickText("250101_120000")
                     WaitUntil(Function() config.disp.screensaver = 7, 30, "the settings cloned")
                     Press(s, "picQuit")
                 End Sub)
        ' a backup of this instrument was made first
        Assert.Single(Directory.GetDirectories("/USBDisk/PY00001/Backups"))
        config.loadfromdatabase()
        Assert.Equal(7, config.disp.screensaver)
    End Sub

    <Fact>
    Public Sub AMethodWithAScaleFromUsbIsReadAndRecordedAsSetUpAfterARestart()
        Dim printer As String = "/tmp/adp600-printer.txt"
        If File.Exists(printer) Then File.Delete(printer)
        Environment.SetEnvironmentVariable("ADP600_PRINTER_FILE", printer)
        Dim sample As String = "/tmp/adp600-sample-rotation"
        File.WriteAllText(sample, "0")
        Environment.SetEnvironmentVariable("ADP600_SAMPLE_ROTATION", sample)
        LoadedInstrument()
        UsbWithScale("tenfold", "tf")
        ' set up through Setup: the scale from USB, Record printing on the USB printer instead of
        ' saving, methods on (their list printed), a method with that scale at 25 °C
        OnScreen(Function() New frmMenuSetup,
                 Sub()
                     Dim s As frmMenuSetup = Screen(Of frmMenuSetup)()
                     Row(s, 3)
                     Dim r As frmMenuSetupReading = Screen(Of frmMenuSetupReading)()
                     Row(r, 0)
                     ImportScaleFromUsb("tenfold.usc")
                     Press(OptList(), "picQuit")
                     Press(r, "picQuit")
                     Gone(r)
                     Row(s, 4)
                     Dim c As frmMenuSetupRecording = Screen(Of frmMenuSetupRecording)()
                     Row(c, 0)
                     Pick(1) ' print
                     Row(c, 1)
                     Pick(2) ' USB printer
                     Press(c, "picQuit")
                     Gone(c)
                     Row(s, 1)
                     Dim o As frmMenuSetupMethodSettings = Screen(Of frmMenuSetupMethodSettings)()
                     Row(o, 0)
                     Pick(1)
                     Row(o, 3) ' the method list, printed
                     Answer("picQuit")
                     Press(o, "picQuit")
                     Press(OptList(), "picOptA")
                     EnterText("tenfold")
                     Dim m As frmMenuSetupMethodItem = Screen(Of frmMenuSetupMethodItem)()
                     Row(m, 0)
                     PickText("tenfold")
                     Row(m, 2)
                     EnterNumber("25")
                     Press(m, "picQuit")
                     Gone(m)
                     Press(s, "picQuit")
                 End Sub)
        ' the instrument restarted (wizard done, a short lamp warm-up): the method is chosen on the
        ' measurement screen; its new set temperature asks for a zero, then it reads and records
        Sqlite("/SDMemory/ADP600/Databases/CONFIG.SDF", "INSERT OR REPLACE INTO config (lookup, value) VALUES ('service_setupwizard','0'),('service_lamponwarmupvissecs','1')")
        GetType(frmMeasurementDisplay).Assembly.GetType("ADP600.stats").GetMethod("createstatstables", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {"\SDMemory\ADP600\Databases\STATS.SDF"})
        digipolfullread.stage = classThreadFullRead.stages.idle
        digipolstartup.status = classThreadPolStartup.STATUSES.idle
        result.clear()
        RunProgram(Sub()
                       Dim main As frmMeasurementDisplay = WaitForForm(Of frmMeasurementDisplay)(120)
                       WaitUntil(Function() digipolstartup.status = classThreadPolStartup.STATUSES.finishedstartup AndAlso main.timerUpdateHeader.Enabled AndAlso Not OpenForms().OfType(Of frmPowerUpLoading)().Any(), 120, "the polarimeter start-up")
                       Press(main, "picButMethod")
                       PickText("tenfold")
                       WaitUntil(Function() digitec.setpoint = 25.0F AndAlso digitec.status = classDigiTEC.statuses.stable, 120, "a stable 25 °C")
                       Press(main, "picButZero")
                       Answer()
                       WaitUntil(Function() optics.autozero = 0 AndAlso Not digipolfullread.busy, 120, "the zero")
                       File.WriteAllText(sample, "1.5")
                       Press(main, "picButRead")
                       WaitUntil(Function() result.saved = 1 AndAlso result.readtype = resultreadtypes.measurement, 120, "a reading")
                       Assert.Equal("tenfold", result.method.scale)
                       Assert.Equal(25.0F, result.method.settemp)
                       Assert.Equal(15.0, CDbl(result.average.reading), 1) ' 1.5 ° on the scale of ten times
                       Press(main, "picButPrint")
                       WaitUntil(Function() File.Exists(printer) AndAlso New FileInfo(printer).Length > 0, 30, "the printout")
                       Hold(main, "picButMenu", 2500)
                       Answer()
                   End Sub)
        digipolfullread.stage = classThreadFullRead.stages.idle
        Assert.Contains("Method List", File.ReadAllText(printer))
        Assert.Contains("tf", File.ReadAllText(printer))
        Assert.Equal(0, result.noofsavedresults(False, "", ""))
    End Sub
End Class
