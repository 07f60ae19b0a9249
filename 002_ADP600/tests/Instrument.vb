' Test harness: a fresh instrument storage, the program run on a UI thread of its own, and a finger that
' presses the controls and keys its screens handle, as a user on the touch screen does.
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Instrument

    Public ReadOnly DataDir As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Instrument).Assembly.Location), "..", "..", "..", "..", "data"))

    ''' <summary>The other end of the instrument's serial port COM2 (a pseudo-terminal made with socat).</summary>
    Public Const Com2 As String = "/tmp/adp600-com2"
    Private serialline As Process

    ''' <summary>
    ''' Lays a fresh /SDMemory/ADP600 with the shipped databases (data/install.sh), seeds the registry
    ''' (data/registry.sh) and makes COM2 in the working folder, where the program opens it (as run.sh does).
    ''' </summary>
    Public Sub FreshStorage()
        If Directory.Exists("/SDMemory/ADP600") Then Directory.Delete("/SDMemory/ADP600", True)
        RunScript("install.sh")
        RunScript("registry.sh")
        If serialline Is Nothing OrElse serialline.HasExited Then
            serialline = Process.Start(New ProcessStartInfo("sh", "-c 'exec socat pty,raw,echo=0,link=COM2 pty,raw,echo=0,link=" & Com2 & " >/dev/null 2>&1'") With {.UseShellExecute = False})
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() serialline.Kill()
            WaitUntil(Function() File.Exists("COM2") AndAlso File.Exists(Com2), 10, "COM2")
        End If
    End Sub

    Private Sub RunScript(ByVal script As String)
        Dim p As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(DataDir, script) & """") With {.UseShellExecute = False})
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
    End Sub

    ''' <summary>
    ''' Runs the program's own start (My.MyApplication, as ADP600.exe does) on a UI thread of its own, while
    ''' the user's steps run here; returns when both are done. The steps get the thread's exception, if any.
    ''' </summary>
    Public Sub RunProgram(ByVal steps As Action, Optional ByVal timeoutSeconds As Integer = 300)
        RunOnUi(Sub() Global.ADP600.My.MyApplication.Main(New String() {}), steps, timeoutSeconds)
    End Sub

    ''' <summary>
    ''' Runs code of the program (a form's ShowDialog, a class's job) on a UI thread of its own while the
    ''' user's steps run here, as RunProgram does for the whole program.
    ''' </summary>
    Public Sub RunOnUi(ByVal program As Action, ByVal steps As Action, Optional ByVal timeoutSeconds As Integer = 120)
        Dim failure As Exception = Nothing
        Dim ui As New Thread(Sub()
                                 Try
                                     program()
                                 Catch ex As Exception
                                     failure = ex
                                     If programthread Is Thread.CurrentThread Then programfailure = ex
                                 End Try
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        programthread = ui
        ui.Start()
        Try
            steps()
            If Not ui.Join(timeoutSeconds * 1000) Then Throw New TimeoutException("the program's code did not return")
        Catch ex As Exception
            Dim failed As New Exception("open: " & String.Join(", ", OpenForms().Select(Function(f) f.Name & If(f.Visible, "", "(hidden)"))) & "; screen: " & Screenshot(), ex)
            CloseLeftOpen(ui)
            Throw failed
        Finally
            programthread = Nothing
            programfailure = Nothing
        End Try
        If failure IsNot Nothing Then Throw New Exception("the program failed", failure)
    End Sub

    ''' <summary>What ended the program's UI thread while the steps ran: the steps' waits stop there.</summary>
    Private programthread As Thread, programfailure As Exception

    ''' <summary>
    ''' After failed steps: the program's screens left open (and its threads waiting in them) would meet the next
    ''' test's steps, so the topmost is closed, as Back would, until the program's code has returned.
    ''' </summary>
    Private Sub CloseLeftOpen(ByVal ui As Thread)
        Dim until As Date = Now.AddSeconds(60)
        While ui.IsAlive AndAlso Now < until
            Dim f As Form = OpenForms().LastOrDefault(Function(x) x.Visible)
            Try
                If f IsNot Nothing Then f.BeginInvoke(Sub() f.Close())
            Catch ex As Exception ' closed meanwhile
            End Try
            ui.Join(2000)
        End While
    End Sub

    ''' <summary>
    ''' A fresh storage loaded as at power-up: the power-up screen's own loading (databases, settings,
    ''' users, methods, language), without the device links of the measurement screen.
    ''' </summary>
    Public Sub LoadedInstrument()
        FreshStorage()
        RunOnUi(Sub()
                    lang.loadavailable(False)
                    lang.loadlanguage("ENGLISH")
                    Dim splash As New frmPowerUpLoading
                    splash.ShowDialog()
                End Sub, Sub()
                         End Sub)
    End Sub

    ''' <summary>Saves what the screen shows, for a failed test's message.</summary>
    Public Function Screenshot() As String
        Dim file As String = Path.Combine(Path.GetTempPath(), "adp600-" & Now.ToString("HHmmss") & ".png")
        Using bm As New Drawing.Bitmap(1024, 900)
            Using g As Drawing.Graphics = Drawing.Graphics.FromImage(bm)
                g.CopyFromScreen(0, 0, 0, 0, bm.Size)
            End Using
            bm.Save(file)
        End Using
        Return file
    End Function

    ''' <summary>Waits until the condition holds.</summary>
    Public Sub WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 60, Optional ByVal what As String = "condition")
        Dim until As Date = Now.AddSeconds(seconds)
        While Not condition()
            If programfailure IsNot Nothing Then Throw New Exception("the program failed", programfailure)
            If Now > until Then Throw New TimeoutException("waited " & seconds & " s for " & what)
            Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>The open form of this type, once it is shown.</summary>
    Public Function WaitForForm(Of T As Form)(Optional ByVal seconds As Integer = 60) As T
        Dim f As T = Nothing
        WaitUntil(Function()
                      f = OpenForms().OfType(Of T)().LastOrDefault(Function(x) x.Visible)
                      Return f IsNot Nothing
                  End Function, seconds, GetType(T).Name)
        Thread.Sleep(300) ' let its Load finish drawing
        Return f
    End Function

    Public Function OpenForms() As List(Of Form)
        SyncLock Application.OpenForms ' the lock Mono's own adding and removing of forms takes
            Return Application.OpenForms.Cast(Of Form)().ToList()
        End SyncLock
    End Function

    ''' <summary>Runs the action on the form's UI thread.</summary>
    Public Sub OnUi(ByVal f As Form, ByVal action As Action)
        f.Invoke(action)
    End Sub

    Public Function Ctl(ByVal f As Form, ByVal name As String) As Control
        Dim c As Control = f.Controls.Find(name, True).FirstOrDefault()
        If c Is Nothing Then Throw New ArgumentException(f.Name & " has no control " & name)
        Return c
    End Function

    Public Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {e})
    End Sub

    ''' <summary>A touch on the named control: down, click, up.</summary>
    Public Sub Press(ByVal f As Form, ByVal name As String)
        Dim c As Control = Ctl(f, name)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, c.Width \ 2, c.Height \ 2, 0)
        f.BeginInvoke(Sub()
                          Raise(c, "OnMouseDown", e)
                          Raise(c, "OnClick", EventArgs.Empty)
                          Raise(c, "OnMouseUp", e)
                      End Sub)
        Thread.Sleep(300)
    End Sub

    ''' <summary>
    ''' A touch held on the named control for the given time. Where the hold opened a screen over it, the
    ''' finger is lifted on that screen, so the control gets no MouseUp.
    ''' </summary>
    Public Sub Hold(ByVal f As Form, ByVal name As String, ByVal milliseconds As Integer)
        Dim c As Control = Ctl(f, name)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, c.Width \ 2, c.Height \ 2, 0)
        Dim before As Integer = OpenForms().Count
        f.BeginInvoke(Sub() Raise(c, "OnMouseDown", e))
        Thread.Sleep(milliseconds)
        If Not f.IsDisposed AndAlso OpenForms().Count = before Then f.BeginInvoke(Sub() Raise(c, "OnMouseUp", e))
        Thread.Sleep(300)
    End Sub

    ''' <summary>A key pressed and released on the form (the instrument's keypad).</summary>
    Public Sub Key(ByVal f As Form, ByVal k As Keys)
        f.BeginInvoke(Sub()
                          GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, New Object() {New KeyEventArgs(k)})
                          GetType(Control).GetMethod("OnKeyUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, New Object() {New KeyEventArgs(k)})
                      End Sub)
        Thread.Sleep(300)
    End Sub

    ''' <summary>
    ''' Keys typed on a keyboard of the X display (XTest, keysym names such as "Down" or "9"): each goes, as a
    ''' real keyboard's, through the X server to the program's focused control, its release too (to the screen
    ''' its press opened, if it opened one), with the pointer over the form.
    ''' </summary>
    Public Sub Typed(ByVal f As Form, ByVal ParamArray keysyms() As String)
        Dim x As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim middle As Drawing.Point = CType(f.Invoke(Function() f.PointToScreen(New Drawing.Point(f.Width \ 2, f.Height \ 2))), Drawing.Point)
        XTestFakeMotionEvent(x, -1, middle.X, middle.Y, IntPtr.Zero)
        For Each k As String In keysyms
            For Each down As Boolean In {True, False}
                XTestFakeKeyEvent(x, XKeysymToKeycode(x, XStringToKeysym(k)), down, IntPtr.Zero)
            Next
            XFlush(x)
            Thread.Sleep(300)
        Next
        XCloseDisplay(x)
    End Sub

    Public Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Public Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal display As IntPtr) As Integer
    Public Declare Function XStringToKeysym Lib "libX11.so.6" (ByVal name As String) As IntPtr
    Public Declare Function XKeysymToKeycode Lib "libX11.so.6" (ByVal display As IntPtr, ByVal keysym As IntPtr) As Byte
    Public Declare Function XFlush Lib "libX11.so.6" (ByVal display As IntPtr) As Integer
    Public Declare Function XTestFakeKeyEvent Lib "libXtst.so.6" (ByVal display As IntPtr, ByVal keycode As Integer, ByVal down As Boolean, ByVal delay As IntPtr) As Integer
    Public Declare Function XTestFakeMotionEvent Lib "libXtst.so.6" (ByVal display As IntPtr, ByVal screen As Integer, ByVal x As Integer, ByVal y As Integer, ByVal delay As IntPtr) As Integer

    ''' <summary>
    ''' The open form of this type with its controls named after the members that hold them (the menu
    ''' screens make their rows, Quit and Home in code, without names), so that Press can find them.
    ''' </summary>
    Public Function Screen(Of T As Form)(Optional ByVal seconds As Integer = 60) As T
        Dim f As T = WaitForForm(Of T)(seconds)
        f.Invoke(Sub()
                     For Each p As PropertyInfo In GetType(T).GetProperties(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                         If GetType(Control).IsAssignableFrom(p.PropertyType) AndAlso p.GetIndexParameters().Length = 0 Then
                             Dim c As Control = TryCast(p.GetValue(f), Control)
                             If c IsNot Nothing AndAlso c.Name = "" Then c.Name = p.Name
                         End If
                     Next
                 End Sub)
        Return f
    End Function

    ''' <summary>What the menu screen's first three rows show (their faces as PNG): whose rows are drawn.</summary>
    Public Function Rows(ByVal f As Form) As String
        Dim faces As New List(Of String)
        OnUi(f, Sub()
                    For n As Integer = 0 To 2
                        Using png As New MemoryStream()
                            CType(Ctl(f, "picMenu" & n), PictureBox).Image.Save(png, Drawing.Imaging.ImageFormat.Png)
                            faces.Add(Convert.ToBase64String(png.ToArray()))
                        End Using
                    Next
                End Sub)
        Return String.Join("|", faces)
    End Function

    ''' <summary>Taps the row of the open list that shows this text (scrolling down to it).</summary>
    Public Sub Choose(ByVal text As String, Optional ByVal seconds As Integer = 60)
        Dim index As Integer = -1
        Dim f As frm_UIListDialog = Nothing
        WaitUntil(Function()
                      f = OpenForms().OfType(Of frm_UIListDialog)().LastOrDefault(Function(x) x.Visible)
                      Try
                          index = alist.items.Cast(Of classalist.classitem)().ToList().FindIndex(Function(i) i.value = text)
                      Catch ex As InvalidOperationException
                          index = -1
                      End Try
                      Return f IsNot Nothing AndAlso index >= 0
                  End Function, seconds, "a list showing " & text)
        Thread.Sleep(300)
        For i As Integer = 1 To index
            If index - alist.topitem <= 6 Then Exit For
            Press(f, "picButDown")
        Next
        Press(f, "picList" & (index - alist.topitem))
    End Sub

    ''' <summary>Waits for the message and answers it with the named button.</summary>
    Public Sub Answer(ByVal message As String, ByVal button As String, Optional ByVal seconds As Integer = 60)
        Dim f As frm_UIPopupMessage = Nothing
        WaitUntil(Function()
                      f = OpenForms().OfType(Of frm_UIPopupMessage)().LastOrDefault(Function(x) x.Visible)
                      Return f IsNot Nothing AndAlso msgpopup.message IsNot Nothing AndAlso msgpopup.message.StartsWith(message)
                  End Function, seconds, "the message " & message)
        Thread.Sleep(300)
        Press(f, button)
    End Sub

    ''' <summary>Text typed on the text entry's keyboard (its text box takes the keys), then Enter.</summary>
    Public Sub Typ(ByVal f As Form, ByVal text As String)
        Dim box As Control = Ctl(f, "txtValue")
        f.Invoke(Sub()
                     For Each ch As Char In text
                         GetType(Control).GetMethod("OnKeyPress", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, New Object() {New KeyPressEventArgs(ch)})
                     Next
                 End Sub)
        Press(f, "picSelect")
    End Sub

    ''' <summary>Runs a program of this machine and returns what it printed; it must succeed.</summary>
    Public Function Run(ByVal program As String, ByVal arguments As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
        Return output
    End Function

    ''' <summary>Runs SQL on a database file (sqlite3), stopping at the first failed statement, and returns its output; it waits while the running program holds the file's lock.</summary>
    Public Function Sqlite(ByVal database As String, ByVal statement As String) As String
        Return Run("sqlite3", "-cmd "".timeout 30000"" -bail """ & database & """ """ & statement & """").Trim()
    End Function

    ''' <summary>A setting as CONFIG.SDF holds it.</summary>
    Public Function StoredConfig(ByVal lookup As String) As String
        Return Sqlite("/SDMemory/ADP600/Databases/CONFIG.SDF", "SELECT value FROM config WHERE lookup='" & lookup & "'")
    End Function

    ''' <summary>The text of a PDF file, laid out as on the page (pdftotext).</summary>
    Public Function PdfText(ByVal file As String) As String
        Return Run("pdftotext", "-layout """ & file & """ -")
    End Function

    ''' <summary>
    ''' 001, the network user authenticator, started as its README does (mono-service) in demo mode for this
    ''' machine's instrument, with settings of its own under a HOME of its own; stopped on Dispose.
    ''' </summary>
    Public Class Authenticator
        Implements IDisposable
        Private ReadOnly proc As Process

        Public Sub New(ByVal sharedpassword As String, Optional ByVal seconds As Integer = 60)
            Dim src As String = Path.GetFullPath(Path.Combine(DataDir, "..", "..", "001_NetworkUserAuthenticator", "src"))
            Dim exe As String = Path.Combine(src, "bin", "Debug", "net48", "NetworkUserAuthenticator.exe")
            If Not File.Exists(exe) Then Process.Start(New ProcessStartInfo("dotnet", "build """ & src & """ -nologo -v:q") With {.UseShellExecute = False}).WaitForExit()
            Dim home As String = Path.Combine(Path.GetTempPath(), "adp600-nua")
            If Directory.Exists(home) Then Directory.Delete(home, True)
            Directory.CreateDirectory(home)
            Dim psi As New ProcessStartInfo("mono-service", "--no-daemon -l:" & Path.Combine(home, "lock") & " """ & exe & """ debug=off sharedpassword=" & sharedpassword & " instruments=127.0.0.1 demomode=on")
            psi.UseShellExecute = False
            psi.WorkingDirectory = home
            psi.EnvironmentVariables("HOME") = home
            psi.EnvironmentVariables.Remove("LD_PRELOAD")
            proc = Process.Start(psi)
            ' a probe connection would hold the service (it waits for data): watch for its listening socket instead
            WaitUntil(Function() File.ReadAllLines("/proc/net/tcp").Skip(1).Select(Function(l) l.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)).Any(Function(f) f(1).EndsWith(":0017") AndAlso f(3) = "0A"), seconds, "001 to listen on port 23")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Process.Start("kill", "-TERM " & proc.Id).WaitForExit()
            If Not proc.WaitForExit(10000) Then proc.Kill()
            proc.WaitForExit()
        End Sub
    End Class
End Module
