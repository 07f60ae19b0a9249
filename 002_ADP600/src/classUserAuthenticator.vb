Imports ADP600.sqlcommon
Imports System.Net.Sockets
Imports ADP600.modEncryptTripleDES

''' <summary>
''' Checks a network authentication server and users' credentials over TCP port 23 on background
''' threads, and keeps a local password cache whose usernames and passwords are stored encrypted.
''' testconnection and authenticate each store their inputs, set busy and start a worker thread. The
''' worker moves status through enumuserauthprogress; for authentication it then writes result and
''' finally clears busy. The wait methods poll the shared userauthenticator instance every 100 ms,
''' blocking the caller until status or result moves on. The workers and the cache methods all build
''' classSimple3Des from users.netauthsharedpass, and the cache looks rows up by the encrypted
''' username text.
''' </summary>
Public Class classUserAuthenticator
    ''' <summary>
    ''' Set True just before a worker starts and cleared by the worker as its last step, so a False
    ''' seen after a call means status and result are final.
    ''' </summary>
    Public busy As Boolean
    Public pause As Boolean
    Public updated As Boolean
    Private username As String
    Private password As String
    ''' <summary>
    ''' Outcome of the last authenticate call; it stays unknown until Worker_Authenticate finishes,
    ''' which is what waittoauthenticate polls for.
    ''' </summary>
    Public result As enumUserAuthenticateResult
    Public received As String = ""

    ''' <summary>
    ''' Written by the worker threads as they progress; any value at or above connected, including
    ''' failedtoconnect = 101, ends the loop in waittotestconnection.
    ''' </summary>
    Public status As enumuserauthprogress

    ''' <summary>
    ''' Negative values are outcomes where the server gave no pass/fail verdict; 0 and 1 are
    ''' verdicts the server returned.
    ''' </summary>
    Public Enum enumUserAuthenticateResult
        unknown = -3
        servernotoperational = -2
        failed = -1
        testedandfailed = 0
        testedandpassed = 1
    End Enum

    ''' <summary>
    ''' The order matters because waittotestconnection compares numerically: 4 (connected) and
    ''' anything above, such as 101, count as finished.
    ''' </summary>
    Public Enum enumuserauthprogress As Byte
        notstarted = 0
        started = 1
        connecting = 2
        handshake = 3
        connected = 4
        idle = 5
        sendingrequest = 6
        waitingreply = 7
        authenticating = 8
        authenticated = 9
        stopped = 10
        failedtoconnect = 101
    End Enum

    Public Sub testconnection()
        Dim authth As New Threading.Thread(AddressOf Worker_TestConnection)
        busy = True
        ' status is reset before the thread starts, so a waiter cannot see a stale connected left
        ' by an earlier run.
        status = enumuserauthprogress.notstarted
        ' A background thread does not keep the process alive if a connect or read hangs when the
        ' application exits.
        authth.IsBackground = True
        authth.Start()
    End Sub

    Public Sub waittotestconnection()
        ' Works on the shared userauthenticator instance. A refused connection sets status to 101,
        ' which is above 4, so the wait ends once the worker finishes its 500 ms pause.
        userauthenticator.result = enumUserAuthenticateResult.unknown
        While userauthenticator.status < enumuserauthprogress.connected
            Threading.Thread.Sleep(100)
        End While
    End Sub

    Public Sub authenticate(ByVal _username As String, ByVal _password As String)
        Dim authth As New Threading.Thread(AddressOf Worker_Authenticate)
        ' result goes to unknown before the thread starts, so waittoauthenticate cannot return on
        ' the previous call's value.
        result = enumUserAuthenticateResult.unknown
        username = _username
        password = _password
        busy = True
        authth.IsBackground = True
        authth.Start()
    End Sub

    Public Sub waittoauthenticate()
        ' This wait has no timeout. Every worker path that reaches its end assigns a value other
        ' than unknown, because a run that never reaches authenticated is forced to failed.
        While userauthenticator.result = enumUserAuthenticateResult.unknown
            Threading.Thread.Sleep(100)
        End While
    End Sub

    Private Sub Worker_TestConnection()

        Dim clientSocket As New System.Net.Sockets.TcpClient()
        ' Holds 10025 bytes. A reply is taken in one Read and cut at its first zero byte, which
        ' works because a new array is zero-filled past the received data.
        Dim readbuffer(10024) As Byte
        Dim readdata As String
        Dim buffer() As Byte
        Dim networkstream As NetworkStream
        Dim timeoutwatch As New Stopwatch
        Dim errorflag As Boolean = False
        Dim s3d As modEncryptTripleDES.classSimple3Des

        networkstream = Nothing

        status = enumuserauthprogress.connecting

        ' Stage 1 - Connect
        timeoutwatch.Reset()
        timeoutwatch.Start()

        Try
            ' A refused connection or an unknown host throws, and the catch below turns that into
            ' failedtoconnect.
            clientSocket.Connect(users.netauthserverip.ToString(), 23)
            networkstream = clientSocket.GetStream()

            If Not (networkstream Is Nothing) Then
                status = enumuserauthprogress.handshake
            Else
                status = enumuserauthprogress.failedtoconnect
                Threading.Thread.Sleep(500)

            End If

        Catch ex As Exception
            status = enumuserauthprogress.failedtoconnect
            Threading.Thread.Sleep(500)

        End Try

        If status = enumuserauthprogress.handshake Then

            Try
                ' The probe is a single byte of value 5. The reply must decrypt to text beginning
                ' with OK.
                buffer = System.Text.Encoding.ASCII.GetBytes(ChrW(5))
                networkstream.Write(buffer, 0, buffer.Length)

                timeoutwatch.Reset()
                timeoutwatch.Start()
                ' Waits at most 10 s in 100 ms steps; if nothing arrives, the handshake counts as
                ' failed.
                While (Not networkstream.DataAvailable And timeoutwatch.Elapsed.TotalSeconds < 10)
                    Threading.Thread.Sleep(100)
                End While

                If networkstream.DataAvailable Then
                    networkstream.Read(readbuffer, 0, readbuffer.Length)
                    readdata = System.Text.Encoding.ASCII.GetString(readbuffer, 0, readbuffer.Length)
                    ' If the reply fills all 10025 bytes there is no zero byte, so IndexOf gives
                    ' -1, Substring throws and the catch sets failedtoconnect.
                    readdata = readdata.Substring(0, readdata.IndexOf(ChrW(&H0)))

                    s3d = New modEncryptTripleDES.classSimple3Des(users.netauthsharedpass)
                    readdata = s3d.DecryptData(readdata)
                    ' For example, a decrypted "OK" or "OK ready" gives connected, while "O" or
                    ' "NO" gives failedtoconnect.
                    If readdata.Length >= 2 AndAlso readdata.Substring(0, 2) = "OK" Then
                        status = enumuserauthprogress.connected
                    Else
                        status = enumuserauthprogress.failedtoconnect
                    End If
                Else
                    status = enumuserauthprogress.failedtoconnect
                End If
            Catch ex As Exception
                ' The server closed the link or the write or read failed.
                status = enumuserauthprogress.failedtoconnect
            End Try
        End If

        busy = False

    End Sub

    ''' <summary>
    ''' There is no handshake here: a successful connect goes straight to connected, then one
    ''' encrypted request is sent and one reply is awaited for up to 30 s.
    ''' </summary>
    Private Sub Worker_Authenticate()

        Dim clientSocket As New System.Net.Sockets.TcpClient()
        Dim networkstream As NetworkStream
        Dim readbuffer(10024) As Byte
        Dim buffer() As Byte
        Dim readdata As String
        Dim array() As String
        Dim timeoutwatch As New Stopwatch
        Dim errorflag As Boolean = False
        Dim returnresult As enumUserAuthenticateResult = enumUserAuthenticateResult.unknown
        Dim s3d As modEncryptTripleDES.classSimple3Des

        networkstream = Nothing

        status = enumuserauthprogress.connecting

        ' Stage 1 - Connect
        timeoutwatch.Reset()
        timeoutwatch.Start()

        Try
            clientSocket.Connect(users.netauthserverip.ToString(), 23)
            networkstream = clientSocket.GetStream()

            If Not (networkstream Is Nothing) Then
                status = enumuserauthprogress.connected
            Else
                status = enumuserauthprogress.failedtoconnect
                Threading.Thread.Sleep(500)

            End If

        Catch ex As Exception
            status = enumuserauthprogress.failedtoconnect
            Threading.Thread.Sleep(500)

        End Try

        If status = enumuserauthprogress.connected Then
            ' Stage 2 - Build Data

            readdata = users.netauthserverdomain + vbTab + username + vbTab + password

            ' The plaintext is domain, username and password joined by tabs. It is encrypted with
            ' the shared key and sent as ASCII after a leading byte of value 2.
            s3d = New modEncryptTripleDES.classSimple3Des(users.netauthsharedpass)
            readdata = s3d.EncryptData(readdata)
            buffer = System.Text.Encoding.ASCII.GetBytes(ChrW(2) + readdata)

            ' Stage 3 - Send
            status = enumuserauthprogress.sendingrequest
            Try
                ' A failed write is swallowed, so the wait below just times out or reads whatever
                ' arrives.
                networkstream.Write(buffer, 0, buffer.Length)
                networkstream.Flush()
            Catch ex As Exception

            End Try

            ' Stage 4 - Wait
            status = enumuserauthprogress.waitingreply

            timeoutwatch.Reset()
            timeoutwatch.Start()
            ' If no data arrives within 30 s, status stays waitingreply and the final check below
            ' turns the result into failed.
            While (Not networkstream.DataAvailable And timeoutwatch.Elapsed.TotalSeconds < 30)
                Threading.Thread.Sleep(100)
            End While

            If networkstream.DataAvailable Then
                Try ' Stage 5 - Receive and Decrypt / Stage 6 - Decode
                    networkstream.Read(readbuffer, 0, readbuffer.Length)
                    readdata = System.Text.Encoding.ASCII.GetString(readbuffer, 0, readbuffer.Length)
                    ' A missing zero byte or a decrypt error throws and sets errorflag, which
                    ' leaves status at waitingreply, so the result becomes failed.
                    readdata = readdata.Substring(0, readdata.IndexOf(ChrW(&H0)))
                    readdata = s3d.DecryptData(readdata)

                    If readdata <> "" Then
                        array = readdata.Split(vbTab)
                        ' A verdict counts only if the reply has exactly four tab fields that echo
                        ' the domain, username and password sent. For example, "D\tbob\tpw\tPASS"
                        ' gives testedandpassed, the same reply ending "maybe" gives failed, and
                        ' any case of pass or fail is accepted.
                        If array.Length = 4 AndAlso (array(0) = users.netauthserverdomain And array(1) = username And _
                           array(2) = password) Then
                            If array(3).ToLower = "pass" Then
                                returnresult = enumUserAuthenticateResult.testedandpassed
                            ElseIf array(3).ToLower = "fail" Then
                                returnresult = enumUserAuthenticateResult.testedandfailed
                            Else
                                returnresult = enumUserAuthenticateResult.failed
                            End If
                        ElseIf readdata.ToLower.Contains("server not operational") Then
                            returnresult = enumUserAuthenticateResult.servernotoperational
                        Else
                            returnresult = enumUserAuthenticateResult.failed
                        End If
                    Else
                        returnresult = enumUserAuthenticateResult.failed
                    End If

                    status = enumuserauthprogress.authenticated
                Catch ex As Exception
                    errorflag = True
                End Try

            End If

        End If

        ' Anything short of authenticated, whether a connect failure, a timeout or a decode error,
        ' becomes failed.
        If Not status = enumuserauthprogress.authenticated Then
            returnresult = enumUserAuthenticateResult.failed

        End If

        ' result is written before busy is cleared, so a caller that sees busy False can read the
        ' final result.
        result = returnresult
        busy = False

    End Sub

    ''' <summary>
    ''' Code 1 gives a tab, 2 a semicolon, 3 a space, and any other value, including 0, a comma.
    ''' </summary>
    Public Function csvdelimitercharacter(ByVal setting As Integer) As Char
        Select Case setting
            Case 1
                Return ChrW(9)
            Case 2
                Return ";"
            Case 3
                Return " "
            Case Else
                Return ","
        End Select
    End Function

    Public Function csvdelimiter(ByVal setting As Integer) As Char
        ' The delimiter code sits in bits 4 to 7. For example, &H25 gives &H20 >> 4 = 2, a
        ' semicolon, and &H05 gives 0, a comma.
        Return csvdelimitercharacter((setting And &HF0) >> 4)
    End Function

    Public Function csvequation(ByVal setting As Integer) As String
        ' The low four bits are returned as decimal text through implicit conversion; for example,
        ' &H25 gives "5".
        Return setting And &HF
    End Function

    ''' <summary>
    ''' Builds the cache database only when the file is absent, and returns True without touching it
    ''' when the file exists. Each build step runs only if the previous one succeeded, and the
    ''' database is closed afterwards either way.
    ''' </summary>
    Public Function createpasswordcache() As Boolean
        Dim success As Boolean = True

        If Not IO.File.Exists("\SDMemory\ADP600\Databases\" + "nuapc.sdf") Then
            success = DB_Create("\SDMemory\ADP600\Databases\" + "nuapc.sdf", "<CACHE_DB_PASSWORD>")

            If success Then success = SQL.DB_Open(True, "\SDMemory\ADP600\Databases\" + "nuapc.sdf", "<CACHE_DB_PASSWORD>")

            If success Then success = SQL.Create_Table("information", "lookup nvarchar(100) , value nvarchar(100), primary key (lookup)")

            ' passwordcache holds one row per encrypted username, keyed on that text, with created
            ' and updated timestamps.
            If success Then success = SQL.Create_Table("passwordcache", "username nvarchar(100) , password nvarchar(100), created datetime, updated datetime, primary key (username)")

            SQL.DB_Open(False, "", "")
        End If

        Return success
    End Function

    ''' <summary>
    ''' Inserts a new row with created and updated set to now, or rewrites password and updated only
    ''' when the cached password differs. Afterwards, for a found user who is active and has the
    ''' DATA right, it passes the plain credentials to NTLM and refreshes the FTP service.
    ''' </summary>
    Public Function updatecachedpassword(ByVal username As String, ByRef password As String) As Boolean
        Dim success As Boolean
        Dim cachedpassword As String = ""
        Dim setpassword As String
        Dim setusername As String
        Dim ts As DateTime = Now
        Dim s3d As modEncryptTripleDES.classSimple3Des

        s3d = New modEncryptTripleDES.classSimple3Des(users.netauthsharedpass)
        setusername = s3d.EncryptData(username)
        setpassword = s3d.EncryptData(password)

        ' False keeps the database open after this lookup so the update or insert below can use
        ' it; it is closed near the end of this function.
        success = getcachedpassword(username, cachedpassword, False)
        If success Then
            ' When the password equals the cached one nothing is written, and success stays True.
            If password <> cachedpassword Then
                ' A return of 0 from Set_Text_Generic counts as failure; the updated stamp is
                ' written only after the password write succeeds.
                success = (SQL.Set_Text_Generic("password", "passwordcache", "username='" + setusername + "'", "'" + setpassword + "'") <> 0)
                If success Then success = (SQL.Set_Text_Generic("updated", "passwordcache", "username='" + setusername + "'", "'" + ts.ToString + "'") <> 0)
            End If
        Else
            success = SQL.Add_To_Table("passwordcache", "username,password,created,updated", _
                                       "'" + setusername + "','" + setpassword + "','" + ts.ToString + "','" + ts.ToString + "'")

        End If

        Dim userid As Integer

        ' Only a result above 0 leads to the NTLM and FTP step.
        userid = users.findname(username, False)

        If userid > 0 Then
            ' Any nonzero bit left after masking rights() with DATA counts as having that right.
            If users.member(userid).active = 1 AndAlso (users.member(userid).rights() And classusers.enumrights.DATA) Then
                NTLMSetUserInfo(username, password)
                users.refreshftpservice()
            End If
        End If

        SQL.DB_Open(False, "", "")

        Return success
    End Function

    ''' <summary>
    ''' Decrypts into password only on success, so password is left untouched when the open fails or
    ''' no row is found. With closedatebase False the database stays open for the caller.
    ''' </summary>
    Public Function getcachedpassword(ByVal username As String, ByRef password As String, Optional ByVal closedatebase As Boolean = True) As Boolean

        Dim success As Boolean
        Dim setusername As String
        Dim cachedpassword As String = ""
        Dim s3d As modEncryptTripleDES.classSimple3Des

        s3d = New modEncryptTripleDES.classSimple3Des(users.netauthsharedpass)
        setusername = s3d.EncryptData(username)

        success = SQL.DB_Open(True, "\SDMemory\ADP600\Databases\" + "nuapc.sdf", "<CACHE_DB_PASSWORD>")
        If success Then
            success = (SQL.Get_Text_Generic("password", "passwordcache", "username='" + setusername + "'", cachedpassword) <> 0)
        End If

        If success Then
            password = s3d.DecryptData(cachedpassword)
        End If

        If closedatebase Then SQL.DB_Open(False, "", "")

        Return success
    End Function

    Public Function clearallcached() As Boolean
        Dim success As Boolean

        success = SQL.DB_Open(True, "\SDMemory\ADP600\Databases\" + "nuapc.sdf", "<CACHE_DB_PASSWORD>")

        ' The returned value is the Delete_All outcome; the database is closed afterwards in every
        ' case.
        success = SQL.Delete_All("passwordcache")

        SQL.DB_Open(False, "", "")

        Return success
    End Function

    Public Function clearsinglecached(ByVal username As String) As Boolean
        Dim success As Boolean
        Dim setusername As String
        Dim s3d As modEncryptTripleDES.classSimple3Des

        s3d = New modEncryptTripleDES.classSimple3Des(users.netauthsharedpass)
        ' Single quotes in the encrypted text are doubled so that it stays inside the quoted
        ' literal of the delete condition.
        setusername = s3d.EncryptData(username).Replace("'", "''")

        success = SQL.DB_Open(True, "\SDMemory\ADP600\Databases\" + "nuapc.sdf", "<CACHE_DB_PASSWORD>")

        success = SQL.Delete("passwordcache", "username='" + setusername + "'")

        SQL.DB_Open(False, "", "")

        Return success
    End Function
End Class
