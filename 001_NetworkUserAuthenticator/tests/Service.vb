' Starts the real service (NetworkUserAuthenticator.exe under mono-service, as the README does) and the test
' directory (OpenLDAP's slapd on 127.0.0.1), and talks to the service as the instrument does.
Imports System.Net.Sockets
Imports System.Text
Imports NetworkUserAuthenticator.modEncryptTripleDES

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Service
    Implements IDisposable

    Public Shared ReadOnly Home As String = Path.Combine(Path.GetTempPath(), "nua-tests-home")
    Private proc As Process
    Private ReadOnly exe As String = GetType(Global.NetworkUserAuthenticator.NetworkUserAuthenticator).Assembly.Location

    ''' Starts the service with OnStart's positional arguments; HOME keeps its My.Settings apart from the user's.
    Public Sub New(ParamArray args() As String)
        Dim psi As New ProcessStartInfo("mono-service", "--no-daemon -l:" & Path.Combine(Home, "lock") & " """ & exe & """ " & String.Join(" ", args))
        psi.UseShellExecute = False
        psi.EnvironmentVariables("HOME") = Home
        psi.WorkingDirectory = Home
        psi.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & Path.Combine(Home, "eventlog")
        proc = Process.Start(psi)
        Dim until As Date = Now.AddSeconds(60)
        ' a probe connection would stall the service (it waits for data), so look at the listening sockets instead
        While Now < until
            If File.ReadAllLines("/proc/net/tcp").Skip(1).Select(Function(l) l.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)).Any(Function(f) f(1) = "00000000:0017" AndAlso f(3) = "0A") Then Return
            Threading.Thread.Sleep(200)
        End While
        Throw New Exception("service did not listen on port 23")
    End Sub

    ''' The user.config files where Mono keeps the service's My.Settings (beside the exe under a HOME of its own).
    Public Shared Function SettingsFiles() As String()
        Dim bin As String = Path.GetDirectoryName(GetType(Global.NetworkUserAuthenticator.NetworkUserAuthenticator).Assembly.Location)
        Return Directory.GetFiles(bin, "user.config", SearchOption.AllDirectories).Concat(Directory.GetFiles(Home, "user.config", SearchOption.AllDirectories)).ToArray
    End Function

    ''' Clears the settings the service keeps between starts.
    Public Shared Sub ForgetSettings()
        If Directory.Exists(Home) Then Directory.Delete(Home, True)
        Directory.CreateDirectory(Home)
        For Each f As String In SettingsFiles()
            File.Delete(f)
        Next
        Directory.CreateDirectory(Path.Combine(Home, ".local", "share"))
    End Sub

    ''' One connection: sends the bytes, returns all the service answers before it closes the connection.
    Public Shared Function Exchange(ByVal data As Byte()) As String
        Using c As New TcpClient("127.0.0.1", 23)
            c.ReceiveTimeout = 15000
            Dim s As NetworkStream = c.GetStream()
            s.Write(data, 0, data.Length)
            Dim ms As New MemoryStream
            Dim buf(4095) As Byte
            Dim n As Integer
            Try
                Do
                    n = s.Read(buf, 0, buf.Length)
                    ms.Write(buf, 0, n)
                Loop While n > 0
            Catch ex As IOException
            End Try
            Return Encoding.ASCII.GetString(ms.ToArray)
        End Using
    End Function

    Public Shared Function Handshake(ByVal sharedpassword As String) As String
        Return New classSimple3Des(sharedpassword).DecryptData(Exchange(New Byte() {ascii_constants.ENQ}))
    End Function

    Public Shared Function Authenticate(ByVal sharedpassword As String, ByVal request As String) As String
        Dim w As New classSimple3Des(sharedpassword)
        Dim reply As String = Exchange(Encoding.ASCII.GetBytes(ChrW(ascii_constants.STX) & w.EncryptData(request)))
        Return w.DecryptData(reply)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If proc Is Nothing OrElse proc.HasExited Then Return
        ' mono-service catches TERM only once OnStart has returned, after the socket listens: a TERM before that
        ' ends it outright and leaves its lock file, and the next start with this HOME refuses at once
        Dim until As Date = Now.AddSeconds(30)
        While Now < until AndAlso (Convert.ToInt64(File.ReadAllLines("/proc/" & proc.Id & "/status").First(Function(l) l.StartsWith("SigCgt:")).Substring(7).Trim(), 16) And &H4000) = 0
            Threading.Thread.Sleep(100)
        End While
        Process.Start("kill", "-TERM " & proc.Id).WaitForExit()
        If Not proc.WaitForExit(10000) Then proc.Kill()
        proc.WaitForExit()
        Threading.Thread.Sleep(300)
    End Sub
End Class

Public Class TestDirectory
    Implements IDisposable

    Public Const Url As String = "LDAP://127.0.0.1:3890/dc=lab,dc=test"
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "nua-tests-slapd")
    Private proc As Process

    Public Sub New()
        Dim src As String = Path.Combine(Path.GetDirectoryName(GetType(TestDirectory).Assembly.Location), "ldap")
        If IO.Directory.Exists(dir) Then IO.Directory.Delete(dir, True)
        IO.Directory.CreateDirectory(Path.Combine(dir, "db"))
        File.WriteAllText(Path.Combine(dir, "slapd.conf"), File.ReadAllText(Path.Combine(src, "slapd.conf")).Replace("DIR", dir))
        Run("/usr/sbin/slapadd", "-f " & dir & "/slapd.conf -l " & src & "/directory.ldif")
        Dim psi As New ProcessStartInfo("/usr/sbin/slapd", "-d 0 -f " & dir & "/slapd.conf -h ldap://127.0.0.1:3890/")
        psi.UseShellExecute = False
        psi.RedirectStandardError = True
        proc = Process.Start(psi)
        Dim until As Date = Now.AddSeconds(15)
        While Now < until
            Try
                Using c As New TcpClient("127.0.0.1", 3890)
                End Using
                Return
            Catch ex As SocketException
                Threading.Thread.Sleep(200)
            End Try
        End While
        Throw New Exception("slapd did not start")
    End Sub

    Private Shared Sub Run(ByVal file As String, ByVal args As String)
        Dim psi As New ProcessStartInfo(file, args)
        psi.UseShellExecute = False
        psi.RedirectStandardError = True
        Dim p As Process = Process.Start(psi)
        p.StandardError.ReadToEnd()
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New Exception(file & " failed")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not proc.HasExited Then proc.Kill()
        proc.WaitForExit()
    End Sub
End Class
