Imports System.ServiceProcess
Imports System.Threading
Imports System.Net.Sockets
Imports System.Net
Imports NetworkUserAuthenticator.modEncryptTripleDES
Imports NetworkUserAuthenticator.ldap
Imports System.Text

''' <summary>
''' Windows service that handles at most one TCP client per timer pass, admits only listed client
''' addresses, and answers either a handshake or an encrypted credential check against a directory
''' or a demo list.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class NetworkUserAuthenticator

    Inherits System.ServiceProcess.ServiceBase
    ''' <summary>
    ''' Recreated in the constructor after InitializeComponent and bound there to the custom log and
    ''' source, so msg relies on the constructor having run.
    ''' </summary>
    Friend WithEvents EventLog1 As System.Diagnostics.EventLog
    ''' <summary>
    ''' A fresh one-shot timer is created on every Listen pass, and OnStop disposes whichever one is
    ''' current.
    ''' </summary>
    Public WithEvents timerListen As System.Threading.Timer
    ''' <summary>
    ''' Listens on every local interface on port 23. It is started only in OnStart, so Pending and
    ''' AcceptTcpClient can be used only after that.
    ''' </summary>
    Public serverSocket As New TcpListener(IPAddress.Any, 23)
    ''' <summary>
    ''' Stays Nothing until OnStart builds it from the decrypted shared password. Listen uses it for
    ''' every encrypted message, so a client must hold the same shared password.
    ''' </summary>
    Dim wrapper As classSimple3Des = Nothing
    ''' <summary>
    ''' Set by OnStop. Listen checks it on entry and again before rescheduling, which ends the
    ''' polling chain.
    ''' </summary>
    Private stopping As Boolean = False
    ''' <summary>
    ''' Parallel to demopassword: the user at index i is accepted only with the password at the same
    ''' index.
    ''' </summary>
    Dim demousers() As String = {"joebloggs", "janedoe"}
    Dim demopassword() As String = {"password", "changeme"}
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Designer components are released only on an explicit dispose, and the Finally
            ' disposes the base service even if that throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New NetworkUserAuthenticator}

        ' Blocks and hands control to the service control manager, which then calls OnStart and
        ' OnStop.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.EventLog1 = New System.Diagnostics.EventLog
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'NetworkUserAuthenticator
        '
        Me.ServiceName = "Network User Authenticator"
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Sub New()
        InitializeComponent()

        EventLog1 = New System.Diagnostics.EventLog
        ' CreateEventSource needs administrative rights, so where the source is missing the
        ' account running the service must be allowed to register it.
        If Not System.Diagnostics.EventLog.SourceExists("Messages") Then
            System.Diagnostics.EventLog.CreateEventSource("Messages", "BRAVADOR Network User Authentication")
        End If
        EventLog1.Source = "Messages"
        EventLog1.Log = "BRAVADOR Network User Authentication"
    End Sub
    ''' <summary>
    ''' the msg procedure will either add elements to the eventlog on the system or match the 
    ''' debug variable against to either output to the eventlog or put to console.writeline 
    ''' on the screen
    ''' </summary>
    ''' <param name="message"></param>
    ''' <param name="eventlogtype"></param>
    ''' <remarks></remarks>
    Public Sub msg(ByVal message As String, Optional ByVal eventlogtype As EventLogEntryType = EventLogEntryType.Information)
        ' Nothing is logged unless the debug setting is on. Write failures are swallowed so that
        ' logging can never stop the service.
        If My.Settings.debug Then
            Try
                EventLog.WriteEntry(EventLog1.Source, message, eventlogtype)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Arguments are read by position in a fixed order: an optional debug=on or debug=off, then
    ''' sharedpassword=, then instruments=, then demomode=. Index moves past each argument that
    ''' matched, so a key given before an earlier one is skipped. Example: with
    ''' {"debug=on","instruments=..."}, index becomes 1, the sharedpassword test on args(1) fails,
    ''' instruments matches args(1), and index becomes 2.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        Dim sharedpass As String
        Dim instrument As String
        ' This wrapper only protects values stored in the settings. The wrapper used on the
        ' network is built later from the shared password.
        Dim settingswrapper As New modEncryptTripleDES.classSimple3Des("ENCRYPTION_KEY_PLACEHOLDER")
        Dim s As String = ""
        Dim index As Integer = 0
        Dim settingChanged As Boolean = False

        msg("Network User Authentication Service started (version " & My.Application.Info.Version.ToString & ", args.Length=" & args.Length.ToString & ").", EventLogEntryType.Information)
        ' An empty setting gets an encrypted built-in default, so the decrypts below always have
        ' input.
        If My.Settings.sharedpassword = "" Then
            My.Settings.sharedpassword = settingswrapper.EncryptData("password")
        End If
        If My.Settings.instruments = "" Then
            My.Settings.instruments = settingswrapper.EncryptData("192.168.0.1")
        End If

        If args.Length > 0 Then
            ' Only exact, case-insensitive matches count. Any other first argument leaves index at
            ' 0 and is tested next as sharedpassword=.
            If args(0).ToLower = "debug=off" Then
                My.Settings.debug = False
                settingChanged = True
                index = 1
            ElseIf args(0).ToLower = "debug=on" Then
                My.Settings.debug = True
                settingChanged = True
                index = 1
            End If
        End If

        If args.Length > 0 + index Then
            msg("Testing for sharedpassword...", EventLogEntryType.Information)
            ' Contains finds the key anywhere, but Substring assumes the key starts the argument.
            ' The value keeps its original case because only the test lowercases.
            If args(0 + index).ToLower.Contains("sharedpassword=") Then
                msg("Extracting password for args(0+1)...", EventLogEntryType.Information)
                sharedpass = args(0 + index).Substring("sharedpassword=".Length)
                msg("Shared password updated=" & New String("*"c, sharedpass.Length), EventLogEntryType.Information)
                My.Settings.sharedpassword = settingswrapper.EncryptData(sharedpass)
                settingChanged = True
                index = index + 1
            End If
        End If

        If args.Length > 0 + index Then
            msg("Testing for instruments...", EventLogEntryType.Information)
            If args(0 + index).ToLower.Contains("instruments=") Then
                msg("Instruments updated=" & args(0 + index), EventLogEntryType.Information)
                instrument = args(0 + index).Substring("instruments=".Length)
                msg("Instrument updated=" & instrument, EventLogEntryType.Information)
                My.Settings.instruments = settingswrapper.EncryptData(instrument)
                settingChanged = True
                index = index + 1
            End If
        End If

        If args.Length > 0 + index Then
            msg("Testing for demomode", EventLogEntryType.Information)
            If args(0 + index).ToLower.Contains("demomode=") Then
                msg("demomode=" & args(0 + index), EventLogEntryType.Information)
                ' Only demomode=on, in any case, enables demo mode; any other demomode= value
                ' turns it off.
                My.Settings.demomode = args(0 + index).ToLower = "demomode=on"
                settingChanged = True
                index = index + 1
            End If
        End If

        ' Settings persist only when an argument changed one. The defaults filled in above are
        ' saved only if an argument also changed something.
        If settingChanged Then
            msg("Settings saved...", EventLogEntryType.Information)
            My.Settings.Save()
        End If


        msg("My.Settings.instruments=" & My.Settings.instruments, EventLogEntryType.Information)
        msg("My.Settings.sharedpassword=" & New String("*"c, My.Settings.sharedpassword.Length), EventLogEntryType.Information)
        msg("My.Settings.demomode=" & My.Settings.demomode, EventLogEntryType.Information)

        'populate instruments
        If My.Settings.instruments <> "" Then
            Dim sep As Char() = {","c}
            ' Listen compares each entry whole against the client's address text, so a space after
            ' a comma becomes part of an entry and that address will not match.
            instruments = settingswrapper.DecryptData(My.Settings.instruments).Split(sep)
            msg("instruments.Length = " & instruments.Length.ToString, EventLogEntryType.Information)
        End If

        'now set up the wrapper to be used by this service from this point onwards.
        wrapper = New classSimple3Des(settingswrapper.DecryptData(My.Settings.sharedpassword))
        ' The listener must be running before Listen calls Pending. On failure the error is logged
        ' and rethrown, so the service fails to start.
        Try
            serverSocket.Start()
            msg("Server Started - " & My.Application.Info.Version.ToString, EventLogEntryType.Information)
        Catch ex As Exception
            msg("Unable to open network socket. " & ex.Message, EventLogEntryType.Error)
            Throw
        End Try

        ' The first pass runs synchronously inside OnStart; after that, each pass schedules the
        ' next through timerListen.
        Listen()
    End Sub

    Protected Overrides Sub OnStop()
        ' Insert code here to perform cleanup operations for your service.
        msg("Stopping service", EventLogEntryType.Information)
        ' Set before the listener is stopped, so a pass already in progress does not reschedule
        ' itself.
        stopping = True
        serverSocket.Stop()
        timerListen.Dispose()
        Me.EventLog1.Close()
    End Sub

    Public Sub timerListenCallback(ByVal e As Object)
        Listen()
    End Sub

    ''' <summary>
    ''' Each pass checks the client address against globals.instruments, waits up to 30 seconds for
    ''' data and reads one buffer. It then answers an ENQ handshake or an STX-prefixed credential
    ''' request, closes the connection, and arms the timer for the next pass.
    ''' </summary>
    Private Sub Listen()
        Dim bytes, bytes2 As Byte()
        Dim message, response As String
        Dim sendBytes As Byte()
        Dim cmsg As String
        Dim clientstream As NetworkStream
        Dim clientSocket As TcpClient
        Dim sleepMilli As Integer
        Dim sleeptime As TimeSpan
        Dim valid As Boolean = True

        If stopping Then Exit Sub
        ' Created with no due time, so it stays idle until the Change call at the end arms it.
        timerListen = New Threading.Timer(AddressOf timerListenCallback)
        ' Checking Pending keeps AcceptTcpClient from blocking when no client is waiting.
        If serverSocket.Pending Then
            clientSocket = serverSocket.AcceptTcpClient()
            msg("Accepted connection", EventLogEntryType.Information)
            Dim clientconnectingipaddress As String = DirectCast(clientSocket.Client.RemoteEndPoint, System.Net.IPEndPoint).Address.ToString
            ' Contains on the string array needs an exact element match with the textual IP
            ' address.
            If Not globals.instruments.Contains(clientconnectingipaddress) Then
                msg("Connection invalid ipaddress (" & clientconnectingipaddress & ") so closing connection.", EventLogEntryType.Information)
                clientSocket.Close()
                ' Setting this to Nothing makes the Close near the end skip a client that is
                ' already closed.
                clientSocket = Nothing
                valid = False
            End If
            If valid Then
                Try
                    clientstream = clientSocket.GetStream()

                    msg("Waiting for data", EventLogEntryType.Information)
                    'start listen code 
                    Dim waitStart As DateTime = DateTime.Now
                    While clientstream.DataAvailable = False
                        ' A readable socket with nothing available means the peer has closed.
                        ' Either that or 30 seconds of silence throws, and the Catch below logs
                        ' it.
                        If (clientSocket.Client.Poll(0, SelectMode.SelectRead) AndAlso clientSocket.Available = 0) OrElse DateTime.Now - waitStart > TimeSpan.FromSeconds(30) Then
                            Throw New System.IO.IOException("No data received from client.")
                        End If
                        Threading.Thread.Sleep(100)
                    End While

                    ' A VB array bound of ReceiveBufferSize gives one more byte than Read can
                    ' fill, so the buffer always ends in a zero and IndexOf below always finds a
                    ' null.
                    bytes = New [Byte](clientSocket.ReceiveBufferSize) {}
                    clientstream.Read(bytes, 0, clientSocket.ReceiveBufferSize)
                    message = Text.Encoding.ASCII.GetString(bytes)
                    ' Cuts the text at the first zero byte, dropping the unused tail of the
                    ' buffer.
                    message = message.Substring(0, message.IndexOf(ControlChars.NullChar))
                    ' A message that is exactly ENQ gets the server banner, encrypted with the
                    ' shared-password wrapper, as its reply.
                    If message = Chr(ascii_constants.ENQ) Then
                        msg("Handshake established.", EventLogEntryType.Information)
                        cmsg = "OK, Network User Authorisation Server version " & My.Application.Info.Version.ToString
                        cmsg = wrapper.EncryptData(cmsg)
                        bytes2 = Text.Encoding.ASCII.GetBytes(cmsg)
                        clientstream.Write(bytes2, 0, bytes2.Length)
                    ElseIf AscW(message.First) = ascii_constants.STX Then
                        message = message.Substring(1)
                        message = wrapper.DecryptData(message)
                        Dim ta() = message.Split(vbTab)
                        ' Exactly three fields are required; any other count answers FAILED.
                        If ta.Length = 3 Then
                            ' The password is logged only as asterisks of the same length.
                            msg("Data from client - " & ta(0) & ChrW(ascii_constants.TAB) & ta(1) & ChrW(ascii_constants.TAB) & New String("*", ta(2).Length), EventLogEntryType.Information)
                            Dim exmessage As String = ""
                            ' Starts as failed, so in demo mode an unlisted user or a wrong
                            ' password answers fail.
                            Dim au As ldap.enum_authenticateresult = enum_authenticateresult.testedandfailed
                            If Not My.Settings.demomode Then
                                ' The first field sent by the client is used as the directory path
                                ' for the bind.
                                au = ldap.AuthenticateUser(ta(0), ta(1), ta(2), exmessage)
                            Else
                                If demousers.Contains(ta(1)) Then
                                    If demopassword(Array.IndexOf(demousers, ta(1))) = ta(2) Then
                                        au = enum_authenticateresult.testedandpassed
                                    End If
                                End If
                            End If
                            If au = enum_authenticateresult.testedandpassed Then
                                ' Pass and fail replies echo all three fields plus a verdict
                                ' joined by tabs, for example path, user, password and pass. The
                                ' server-error reply carries no fields.
                                response = ta(0) & ChrW(ascii_constants.TAB) & ta(1) & ChrW(ascii_constants.TAB) & ta(2) & ChrW(ascii_constants.TAB) & "pass"
                                msg("Authentication - TESTED AND PASSED", EventLogEntryType.Information)
                            ElseIf au = enum_authenticateresult.testedandfailed Then
                                response = ta(0) & ChrW(ascii_constants.TAB) & ta(1) & ChrW(ascii_constants.TAB) & ta(2) & ChrW(ascii_constants.TAB) & "fail"
                                msg("Authentication - TESTED AND FAILED", EventLogEntryType.Warning)
                                msg("exmessage-" & exmessage, EventLogEntryType.Information)
                            Else
                                response = "SERVER NOT OPERATIONAL"
                                msg("Authentication - SERVER NOT OPERATIONAL", EventLogEntryType.Warning)
                                msg("exmessage-" & exmessage, EventLogEntryType.Information)
                            End If
                        Else
                            msg("Error - ta.Length=" & ta.Length.ToString, EventLogEntryType.Warning)
                            response = "FAILED"
                        End If

                        ' Every STX reply is encrypted before it is sent, including FAILED and
                        ' SERVER NOT OPERATIONAL.
                        response = wrapper.EncryptData(response)
                        msg("serverResponse encrypted=" & response, EventLogEntryType.Information)
                        sendBytes = Text.Encoding.ASCII.GetBytes(response)

                        Dim output As String = ""
                        If sendBytes.Length > 0 Then
                            ' Logs each sent byte as a decimal list; for example, bytes 65 and 66
                            ' give 65,66. The trailing comma is trimmed, and an empty reply logs
                            ' as empty.
                            For Each by As Byte In sendBytes
                                output &= by.ToString & ","
                            Next
                            output = output.Substring(0, output.Length - 1)
                        Else
                            output = "empty"
                        End If
                        msg("sendBytes()=" & output, EventLogEntryType.Information)
                        clientstream.Write(sendBytes, 0, sendBytes.Length)
                        clientstream.Flush()
                    Else
                        ' An unknown command gets no reply; the connection is simply closed.
                        msg("Unknown command (" & message & ")", EventLogEntryType.Error)
                    End If
                    msg("Connection closed", EventLogEntryType.Information)
                    clientstream.Close()
                Catch ex As Exception
                    msg(ex.ToString, EventLogEntryType.Error)
                End Try
            End If

            ' Closes any client that was accepted and kept, including after an exception inside
            ' the Try.
            If clientSocket IsNot Nothing Then
                clientSocket.Close()
            End If
        End If
        ' A period of -1 makes the timer fire once, one second after this pass ends, so passes
        ' never overlap.
        sleeptime = New TimeSpan(0, 0, 1)
        sleepMilli = Convert.ToInt32(sleeptime.TotalMilliseconds)
        If Not stopping Then
            timerListen.Change(sleepMilli, -1)
        End If
    End Sub
End Class
