' Remote interfaces (R01-R07, X04): the instrument's TCP server on port 23, the command set on COM2, the TCP socket
' and the USB PC-link, the LIMS output and the printers after a record, and the network login through 001.
' What is sent on a network goes only where nothing can leave: broadcasts only inside a network namespace of the
' test's own that has no interface but loopback (test002.sh), the network printer to a listener on 127.0.0.1.
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading

Public Class RemoteTests

    Private Const Rotation As Double = 23.45
    Private Shared ReadOnly UsbLink As String = Path.Combine(Path.GetTempPath(), "adp600-usblink")
    Private Shared ReadOnly PrinterFile As String = Path.Combine(Path.GetTempPath(), "adp600-usbprinter")
    Private Const Usb As String = "/USBDisk"

    <Fact>
    Public Sub TcpServesOneClientAtATimeAndTheCommandsAnswerOnTcpSerialAndUsbLink()
        Instrumented(Sub(main, isolated)
                         ' R01: a PC on the instrument's address, port 23; a second one waits its turn
                         Dim a As New Pc(New TcpClient(GetIPv4Address(), 23))
                         a.Send(vbCr)
                         Dim cr As String = a.ReadLine()
                         Assert.EndsWith("'C", cr)
                         Assert.InRange(Reading(cr.Trim().Split(" "c)(0)), Rotation - 0.1, Rotation + 0.1)
                         Dim b As New Pc(New TcpClient(GetIPv4Address(), 23))
                         b.Send("R")
                         Thread.Sleep(1500)
                         Assert.False(b.Waiting, "the second client is not served while the first is connected")
                         a.Send(Chr(4))
                         Assert.Equal("Closing.", a.ReadLine())
                         Assert.Null(a.ReadLine())
                         ' R02: R is the last result as CSV
                         Dim csv() As String = b.ReadLine().Split(","c)
                         Assert.Equal(result.average.reading.ToString("0.00"), csv(0))
                         Assert.Equal("Ok", csv(1))
                         ' the idle client is closed 10 s after its last command
                         Dim idle As Stopwatch = Stopwatch.StartNew()
                         Assert.Null(b.ReadLine())
                         Assert.InRange(idle.Elapsed.TotalSeconds, 9.0, 15.0)

                         Using com As SerialPc = New SerialPc(Com2)
                             ' CR while a read is running is told so; once it is done it takes a reading
                             Press(main, "picButRead")
                             com.Write(vbCr)
                             Assert.Equal("reading in progress", com.ReadLine())
                             WaitUntil(Function() Not digipolfullread.busy, 120, "the read")
                             com.Write(vbCr)
                             Assert.InRange(Reading(com.ReadLine().Trim().Split(" "c)(0)), Rotation - 0.1, Rotation + 0.1)
                             com.Write(Chr(18) & "1")
                             Assert.Equal(" " & software.appcode & " " & globals.instrument.model & " No." & globals.instrument.serialno.Substring(2), com.ReadLine())
                             com.Write(Chr(18) & "2")
                             Assert.Equal(" " & software.appcode & " " & globals.instrument.model & " No." & globals.instrument.serialno, com.ReadLine())
                             com.Write("H")
                             Assert.Equal(globals.instrument.model & " Serial Command Help", com.ReadLine())
                             Assert.Contains(" R     82     Outputs a measurement string in CSV format.", com.ReadTo(vbCrLf & vbCrLf))
                             ' SI: "1", then the result record, its reading first
                             com.Write(Chr(15))
                             Assert.Equal("1", com.ReadLine())
                             Assert.Equal(result.average.reading.ToString("E6"), com.ReadLine())
                             Assert.Equal(result.method.tc, Lines(com, RecordLines - 1)(RecordLines - 5))
                             ' R03: STX passes bytes to the polarimeter board and back until the next STX
                             com.Write(Chr(2))
                             Assert.Equal(">Terminal On>", com.ReadLine())
                             com.Write("[V]")
                             Assert.Equal("[37-660.01.05.0]", com.ReadTo(vbLf & vbCr))
                             com.Write(Chr(2))
                             Assert.Equal("<Terminal Off<", com.ReadLine())
                             ' CR while the instrument waits to auto-zero is told it is not ready
                             optics.autozero = 1
                             com.Write(vbCr)
                             Assert.Equal("not ready", com.ReadLine())
                             optics.autozero = 0
                         End Using
                         Using link As SerialPc = New SerialPc(UsbLink)
                             link.Write("r")
                             Assert.Equal(result.average.reading.ToString("0.00"), link.ReadLine().Split(","c)(0))
                         End Using
                     End Sub)
    End Sub

    <Fact>
    Public Sub RecordsSendTheLimsOutputAndPrintAndEscDownloadsAndClearsResultsAndEventLog()
        Dim madeusb As Boolean = Not Directory.Exists(Usb)
        Directory.CreateDirectory(Usb)
        Try
            Instrumented(Sub(main, isolated)
                             Dim printer As New TcpListener(IPAddress.Loopback, 9100)
                             printer.Start()
                             Using com As SerialPc = New SerialPc(Com2)
                                 ' R05/R06: LIMS CSV broadcast (serial where the test has no network of its own) and
                                 ' the network printer at 127.0.0.1
                                 Dim printed As Task(Of Byte()) = Received(printer)
                                 Dim udp As UdpClient = If(isolated, New UdpClient(New IPEndPoint(IPAddress.Any, 11000)), Nothing)
                                 Recording(3, 4, 1, If(isolated, 1, 0))
                                 Record(main)
                                 Dim shown As String = formatreading(result.average.reading, result.average.numformat)
                                 Dim lims As String
                                 If isolated Then
                                     Dim from As New IPEndPoint(IPAddress.Any, 0)
                                     udp.Client.ReceiveTimeout = 20000
                                     lims = Encoding.ASCII.GetString(udp.Receive(from))
                                     udp.Close()
                                 Else
                                     lims = com.ReadLine() & vbCrLf
                                 End If
                                 Assert.EndsWith(vbCrLf, lims)
                                 Assert.Contains(globals.instrument.serialno, lims)
                                 Assert.Contains(shown.Trim(), lims)
                                 Assert.True(printed.Wait(20000), "the network printer got the print")
                                 Dim job As String = Encoding.ASCII.GetString(printed.Result)
                                 Assert.StartsWith(Encoding.ASCII.GetString(pclseta4), job)
                                 Assert.Contains(shown.Trim(), job)

                                 ' XML to a file on the USB disk; the USB printer
                                 File.WriteAllText(PrinterFile, "")
                                 Recording(3, 2, 2, 2)
                                 Record(main)
                                 Dim xml() As String = Directory.GetFiles(Path.Combine(Usb, globals.instrument.serialno, "LIMS Data"), "*.xml")
                                 Assert.Single(xml)
                                 Assert.Contains("<", File.ReadAllText(xml(0)))
                                 Dim usbprint As String = File.ReadAllText(PrinterFile)
                                 Assert.Contains(formatreading(result.average.reading, result.average.numformat).Trim(), usbprint)
                                 Assert.EndsWith(Chr(12), usbprint)

                                 ' CSV to the internal folder with its MD5; the serial printer
                                 Recording(3, 1, 1, 3)
                                 Record(main)
                                 Dim internal() As String = Directory.GetFiles("/SDMemory/ADP600/User/LIMS Data", "*.csv")
                                 Assert.Single(internal)
                                 Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
                                     Assert.Equal(md5.ComputeHash(File.ReadAllBytes(internal(0))), File.ReadAllBytes(Path.ChangeExtension(internal(0), "md5")))
                                 End Using
                                 Assert.Contains(formatreading(result.average.reading, result.average.numformat).Trim(), com.ReadExisting())

                                 ' R04: ESC DC3 downloads the saved results (count, then a record per '1' the PC sends)
                                 com.Write(Chr(27) & Chr(19))
                                 Assert.Equal("3", com.ReadLine())
                                 Dim saved() As String = Lines(com, RecordLines)
                                 Assert.InRange(Reading(saved(0)), Rotation - 0.1, Rotation + 0.1)
                                 com.Write("0")
                                 ' ESC DC4 clears them
                                 com.Write(Chr(27) & Chr(20))
                                 Assert.Equal("11", com.ReadLine())
                                 Assert.Equal(0L, result.noofsavedresults(False, "", ""))
                                 ' ESC NAK downloads the event log (count, then type, date, time, user, text per entry)
                                 com.Write(Chr(27) & Chr(21))
                                 Assert.True(CInt(com.ReadLine()) > 1)
                                 For i As Integer = 1 To 5
                                     com.ReadLine()
                                 Next
                                 com.Write("0")
                                 ' ESC SYN clears it: what is left is the entry telling so
                                 com.Write(Chr(27) & Chr(22))
                                 Assert.Equal("11", com.ReadLine())
                                 com.Write(Chr(27) & Chr(21))
                                 Assert.Equal("1", com.ReadLine())
                                 com.ReadLine() : com.ReadLine() : com.ReadLine() : com.ReadLine()
                                 Assert.Equal("System log cleared.", com.ReadLine())
                                 com.Write("0")
                             End Using
                             printer.Stop()
                         End Sub)
        Finally
            If madeusb Then Directory.Delete(Usb, True)
        End Try
    End Sub

    <Fact>
    Public Sub NetworkLoginIsCheckedAt001AndFallsBackToTheCachedPasswordWhenItIsDown()
        LoadedInstrument()
        ' the instrument's own server on port 23 (where this machine has Ethernet) is not needed here
        TCPServerStop()
        ' Users > Settings: network authorisation at 127.0.0.1 with a shared password of the lab's
        users.selectiontype = classusers.selectiontypes.networkauthorisation
        users.netauthserverip = IPAddress.Loopback
        users.netauthsharedpass = "labsecret"
        users.savesettingtodatabase()
        users.add(New classusers.classmember With {.name = "joebloggs", .actualname = "Joe Bloggs", .usertype = "calibrator", .pin = ""})
        Dim log As String = If(Environment.GetEnvironmentVariable("ADP600_CEPROGRAMS_LOG"), "/tmp/adp600-ceprograms.log")
        If File.Exists(log) Then File.Delete(log)

        Using New Authenticator(users.netauthsharedpass, 30)
            userauthenticator.testconnection()
            userauthenticator.waittotestconnection()
            Assert.Equal(classUserAuthenticator.enumuserauthprogress.connected, userauthenticator.status)
            Assert.True(Login("joebloggs", "password"), "the password 001 passes")
            ' R07: a user with data rights gets an account on the FTP server
            Assert.Contains("REFRESH FTP0:", File.ReadAllText(log))
            users.logoutuser()
            Assert.False(Login("joebloggs", "wrong"), "a password 001 fails")
        End Using
        ' 001 stopped: the password that passed last is taken from the cache, and only that one
        Assert.True(Login("joebloggs", "password"), "the cached password")
        users.logoutuser()
        Assert.False(Login("joebloggs", "wrong"), "another password without 001")
    End Sub

    <Fact>
    Public Sub WaitingForAnAuthenticationThatHasAlreadyAnsweredReturnsItsResult()
        ' nothing listens on 127.0.0.1:23 here, so the answer (failed) comes at once
        users.netauthserverip = IPAddress.Loopback
        userauthenticator.authenticate("joebloggs", "password")
        WaitUntil(Function() Not userauthenticator.busy, 10, "the answer")
        Assert.True(Task.Run(Sub() userauthenticator.waittoauthenticate()).Wait(5000), "waittoauthenticate returned")
        Assert.Equal(classUserAuthenticator.enumUserAuthenticateResult.failed, userauthenticator.result)
    End Sub

    ' ---- helpers

    ''' <summary>The login dialogs: the user's name, then the password, typed; a refusal is acknowledged.</summary>
    Private Shared Function Login(ByVal name As String, ByVal password As String) As Boolean
        Dim ok As Boolean
        RunOnUi(Sub() ok = users.login("Login"),
                Sub()
                    Type(name)
                    Type(password)
                    WaitUntil(Function() OpenForms().Any(Function(f) f.Visible AndAlso TypeOf f Is frm_UIPopupMessage) OrElse users.loggedin <> 0, 60, "the login's answer")
                    If users.loggedin = 0 Then Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                End Sub)
        Return ok
    End Function

    ''' <summary>Types into the text entry dialog (its keyboard path), presses Select and waits for it to close.</summary>
    Private Shared Sub Type(ByVal text As String)
        Dim f As frm_UIAlphaEntry = WaitForForm(Of frm_UIAlphaEntry)()
        Dim closed As New ManualResetEvent(False)
        Dim handler As FormClosedEventHandler = Sub(s, e) closed.Set()
        AddHandler f.FormClosed, handler
        Typ(f, text)
        Dim done As Boolean = closed.WaitOne(10000)
        RemoveHandler f.FormClosed, handler
        Assert.True(done, "the entry closed")
    End Sub

    ''' <summary>
    ''' Runs the program on a fresh instrument with its Ethernet up (where the test may bring it up), the sample
    ''' in the cell, the USB PC-link and the USB printer, and the user's steps on its measurement screen once the
    ''' instrument is ready; powers off after them and puts everything back.
    ''' </summary>
    Private Shared Sub Instrumented(ByVal steps As Action(Of frmMeasurementDisplay, Boolean))
        Dim settings() As String = {"ADP600_SAMPLE_ROTATION", "ADP600_USBLINK", "ADP600_PRINTER_FILE"}
        Dim before() As String = settings.Select(Function(s) Environment.GetEnvironmentVariable(s)).ToArray()
        Dim isolated As Boolean = EthernetUp()
        Environment.SetEnvironmentVariable(settings(0), Rotation.ToString(Globalization.CultureInfo.InvariantCulture))
        Environment.SetEnvironmentVariable(settings(1), UsbLink)
        Environment.SetEnvironmentVariable(settings(2), PrinterFile)
        Try
            FreshStorage()
            ' the program makes STATS.SDF once a process (its stats objects' constructors); a reading needs it
            GetType(frmMeasurementDisplay).Assembly.GetType("ADP600.stats").GetMethod("createstatstables", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {"\SDMemory\ADP600\Databases\STATS.SDF"})
            TCPServerStop()
            ' as at power-up: no read done yet (a program run before in this process leaves its last read finished)
            digipolfullread.stage = classThreadFullRead.stages.idle
            RunProgram(Sub()
                           Press(WaitForForm(Of frmMenuSetupWizardLang)(120), "picLang0")
                           Press(WaitForForm(Of frmMenuSetupWizard)(), "picQuit")
                           Dim main As frmMeasurementDisplay = WaitForForm(Of frmMeasurementDisplay)()
                           WaitUntil(Function() digipolstartup.status = classThreadPolStartup.STATUSES.finishedstartup AndAlso optics.autozero = 0, 120, "the instrument to be ready")
                           steps(main, isolated)
                           Thread.Sleep(1500)
                           Hold(main, "picButMenu", 2500)
                           Press(WaitForForm(Of frm_UIPopupMessage)(), "picOption0")
                       End Sub)
        Finally
            For i As Integer = 0 To settings.Length - 1
                Environment.SetEnvironmentVariable(settings(i), before(i))
            Next
            TCPServerStop()
            If isolated Then Ip("link del eth0")
        End Try
    End Sub

    ''' <summary>
    ''' Brings the instrument's Ethernet up where the test runs in a network namespace that has no interface but
    ''' loopback (test002.sh): a veth pair whose both ends stay in it, so nothing sent on it can leave, with the
    ''' default route on it so that a broadcast has a way. Returns whether it did; elsewhere the machine's network is
    ''' left as it is and the tests send no broadcast.
    ''' </summary>
    Private Shared Function EthernetUp() As Boolean
        If NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().Any(Function(n) n.NetworkInterfaceType <> NetworkInformation.NetworkInterfaceType.Loopback) Then Return False
        Ip("link add eth0 type veth peer name eth0pc")
        Ip("addr add 192.168.0.10/24 dev eth0")
        Ip("link set eth0 up")
        Ip("link set eth0pc up")
        Ip("route add default dev eth0")
        Return True
    End Function

    Private Shared Sub Ip(ByVal args As String)
        Dim p As Process = Process.Start(New ProcessStartInfo("ip", args) With {.UseShellExecute = False})
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
    End Sub

    ''' <summary>Lines of a result record (classresult.outputresulttoserial): the reading first, the method's TC fourth from last.</summary>
    Private Const RecordLines As Integer = 32

    Private Shared Function Lines(ByVal port As IO.Ports.SerialPort, ByVal count As Integer) As String()
        Return Enumerable.Range(0, count).Select(Function(i) port.ReadLine()).ToArray()
    End Function

    Private Shared Function Reading(ByVal text As String) As Double
        Return Double.Parse(text, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Setup > Recording: record mode, printer, LIMS format and destination.</summary>
    Private Shared Sub Recording(ByVal mode As Integer, ByVal printer As Byte, ByVal limsformat As Integer, ByVal limsdest As Integer)
        config.record.mode = mode
        config.record.printer = printer
        config.record.printeripaddress = IPAddress.Loopback
        config.record.limsformat = limsformat
        config.record.limsdest = limsdest
    End Sub

    ''' <summary>Read, then Record, as the user presses them.</summary>
    Private Shared Sub Record(ByVal main As frmMeasurementDisplay)
        Press(main, "picButRead")
        Thread.Sleep(500)
        WaitUntil(Function() Not digipolfullread.busy AndAlso result.saved = 1, 120, "the reading")
        Thread.Sleep(1000)
        Press(main, "picButPrint")
        WaitUntil(Function() result.saved = 2 AndAlso Not main.Controls("picPopup").Visible, 60, "the record")
        Thread.Sleep(500)
    End Sub

    ''' <summary>What one connection to the listener brings until it closes.</summary>
    Private Shared Function Received(ByVal listener As TcpListener) As Task(Of Byte())
        Return Task.Run(Function()
                            Using c As TcpClient = listener.AcceptTcpClient(), ms As New MemoryStream
                                c.GetStream().CopyTo(ms)
                                Return ms.ToArray()
                            End Using
                        End Function)
    End Function

    ''' <summary>A PC on the instrument's TCP port: sends text, reads the lines sent back (Nothing once closed).</summary>
    Private Class Pc
        Private ReadOnly c As TcpClient
        Private ReadOnly r As StreamReader
        Public Sub New(ByVal client As TcpClient)
            c = client
            c.ReceiveTimeout = 20000
            r = New StreamReader(c.GetStream(), Encoding.ASCII)
        End Sub
        Public Sub Send(ByVal text As String)
            Dim b() As Byte = Encoding.ASCII.GetBytes(text)
            c.GetStream().Write(b, 0, b.Length)
        End Sub
        Public ReadOnly Property Waiting As Boolean
            Get
                Return c.Available > 0
            End Get
        End Property
        Public Function ReadLine() As String
            Return r.ReadLine()
        End Function
    End Class

    ''' <summary>A PC on a serial line of the instrument (the far end of COM2, the USB PC-link).</summary>
    Private Class SerialPc
        Inherits IO.Ports.SerialPort
        Public Sub New(ByVal line As String)
            MyBase.New(line)
            NewLine = vbCrLf
            ReadTimeout = 20000
            Open()
        End Sub
    End Class
End Class
