' Asks the user to apply a sample, then reads one value from a refractometer (RFM) on a background
' thread, over TCP port 23 when config.read.rfmport is 2 and over ComPort1 otherwise, and stores
' it in result.eqconsts(3). The worker thread and the UI share the progress field. collectdata
' moves it through connecting, requestingversion and requestingreading to finished or failed, and
' a UI timer reads it on each tick to redraw a spinner and a status line. Buttons act only while
' progress is idle, so input is ignored during a reading. On failure the timer puts the form back
' to idle so OK retries; on finished it sets DialogResult to OK.
Imports System.Threading
Public Class frmCollectRFMData
    ''' <summary>
    ''' Redraws the header once a second; the interval is set in Load.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Runs only while a reading is in progress: enabled from picOk_MouseUp, disabled when a
    ''' failure is shown.
    ''' </summary>
    Private WithEvents timerUpdateProgress As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Marked as a background thread in picOk_MouseUp, so it does not keep the process alive on
    ''' exit.
    ''' </summary>
    Private thdRFMComms As Thread

    ''' <summary>
    ''' The values follow the order in which collectdata moves through the steps.
    ''' </summary>
    Private Enum enumProgress As Byte
        idle
        started
        connecting
        requestingversion
        requestingreading
        finished
        failed
        cancelled
    End Enum

    ''' <summary>
    ''' Shared across threads without locking. collectdata writes it; the progress timer and the
    ''' button handlers read it, and idle is the only state in which buttons respond.
    ''' </summary>
    Private progress As enumProgress = enumProgress.idle

    Private Sub frmCollectRFMData_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        progress = enumProgress.idle
        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor
        picInstructions.Visible = True
        picProgress.Visible = False
        updateQuit(1)
        updateHome(1)
        updateOk(1)
        updateInstructions()

        ' Draws the header at once, because the timer's first tick comes a full second later.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        timerUpdateProgress.Enabled = False
    End Sub

    Private Sub frmCollectRFMData_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'Stop the timers in their tracks
        timerUpdateHeader.Enabled = False
        timerUpdateProgress.Enabled = False
    End Sub

    Private Sub frmCollectRFMData_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Key presses reuse the mouse handlers through a synthetic left-button event: KeyDown
        ' draws the pressed button and KeyUp performs the action, just as a click would.
        Dim mx As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                picQuit_MouseDown(sender, mx)
            Case Keys.Enter
                picOk_MouseDown(sender, mx)
        End Select
    End Sub

    Private Sub frmCollectRFMData_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim mx As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        Select Case e.KeyCode
            Case Keys.Escape
                picQuit_MouseUp(sender, mx)
            Case Keys.Enter
                picOk_MouseUp(sender, mx)
        End Select
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, "Purity Reading", False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub timerUpdateProgress_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateProgress.Tick
        ' Static, so it survives between ticks; it cycles 0 to 7 and picks one of eight
        ' 64-pixel-wide frames.
        Static spincnt As Integer = 0
        Dim g As Graphics
        Dim bm As New Bitmap(picProgress.Width, picProgress.Height)
        g = Graphics.FromImage(bm)
        g.Clear(mainbackcolour)
        'Draw the spinner
        Dim srcrect As Rectangle = New Rectangle(spincnt * 64, 0, 64, 64)
        Dim destrect As Rectangle = New Rectangle(0, 0, 64, 64)
        g.DrawImage(Me.picSpinner.Image, destrect, srcrect, GraphicsUnit.Pixel)
        g.DrawString(lang.names(120), ftmenubutton, sbtextonform, 78, 9)
        ' The second line depends on progress at the moment of this tick; started, finished and
        ' idle draw no status line.
        If progress = enumProgress.connecting Then
            g.DrawString("Connecting to " & config.read.rfmipaddress.ToString, ftmenuvalue, sbtextonform, 78, 30)
        ElseIf progress = enumProgress.requestingversion Then
            g.DrawString("Getting refractometer details", ftmenuvalue, sbtextonform, 78, 30)
        ElseIf progress = enumProgress.requestingreading Then
            g.DrawString("Getting reading", ftmenuvalue, sbtextonform, 78, 30)
        ElseIf progress = enumProgress.failed Then
            g.DrawString("Reading failed. Press 'OK' to retry.", ftmenuvalue, sbtextonform, 78, 30)
        End If

        g.Dispose()
        spincnt = spincnt + 1
        If spincnt > 7 Then
            spincnt = 0
        End If

        ' On failure, an icon taken from the strip at y 584 (73x73) is drawn over the spinner
        ' position.
        If progress = enumProgress.failed Then
            Dim g2 As Graphics = Graphics.FromImage(bm)
            g2.DrawImage(My.Resources.bm_msgboxicons, New Rectangle(0, 0, 73, 73), New Rectangle(0, 584, 73, 73), GraphicsUnit.Pixel)
            g2.Dispose()
        End If

        menus.showimage(picProgress, bm)

        ' On failure the timer stops and the form goes back to idle with the buttons redrawn in
        ' state 1, so OK starts a new attempt while the failure frame stays visible.
        If progress = enumProgress.finished Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        ElseIf progress = enumProgress.failed Then
            timerUpdateProgress.Enabled = False
            progress = enumProgress.idle
            updateOk(1)
            updateQuit(1)
            updateHome(1)
        End If

    End Sub

    ''' <summary>
    ''' This form passes state 0 while a reading runs, 1 at rest and 2 while a button is held down.
    ''' </summary>
    Private Sub updateQuit(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(bm, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, bm)
    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(bm, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, bm)
    End Sub

    Private Sub updateOk(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picOk.Width, picOk.Height)
        drawiconbutton(bm, buttonstate, lang.keyrefs(16), MENUICONS_GREENTICK, True, buttoncolouropt)
        menus.showimage(picOk, bm)
    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        If progress = enumProgress.idle Then
            updateQuit(2)
        End If
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        If progress = enumProgress.idle Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        If progress = enumProgress.idle Then
            updateHome(2)
        End If
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        If progress = enumProgress.idle Then
            ' Unlike Quit, Home also tells the menus to return to the measurement display before
            ' cancelling.
            menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.allversions
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub picOk_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picOk.MouseDown
        If progress = enumProgress.idle Then
            updateOk(2)
        End If
    End Sub

    ''' <summary>
    ''' Draws the buttons in state 0, swaps the instructions for the progress panel and starts the
    ''' worker. It draws the first progress frame directly so something shows before the timer's
    ''' first tick.
    ''' </summary>
    Private Sub picOk_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picOk.MouseUp
        If progress = enumProgress.idle Then
            updateOk(0)
            updateQuit(0)
            updateHome(0)
            picInstructions.Visible = False
            picProgress.Visible = True
            thdRFMComms = New Thread(AddressOf collectdata)
            thdRFMComms.IsBackground = True
            thdRFMComms.Start()
            timerUpdateProgress_Tick(Nothing, Nothing)
            timerUpdateProgress.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Each step runs only if the previous one succeeded, and the
    ''' connection is closed whatever the outcome.
    ''' </summary>
    Private Sub collectdata()
        Dim datastartpos As Integer
        Dim stringtoread As String = ""
        Dim reading As String = ""
        Dim readingok As Boolean = True
        Dim numbers As String()
        datastartpos = 1

        progress = enumProgress.started

        progress = enumProgress.connecting
        ' Always returns True unless rfmport is 2, so in serial mode the first step that can fail
        ' is the version request.
        readingok = openconnection()

        If readingok Then
            progress = enumProgress.requestingversion
            ' Only whether the version request succeeded decides whether the code goes on.
            readingok = rfmCollectVersion(stringtoread)
        End If

        If readingok Then
            progress = enumProgress.requestingreading
            readingok = rfmCollectReading(reading)
            ' Splitting on single spaces turns each extra space into an empty entry. If the
            ' reading failed, reading stays "", numbers(0) is "", and CDbl("") throws and is
            ' caught below.
            reading = reading.TrimStart
            numbers = reading.Split(" "c)
            Try
                ' A lone "-" token means the sign is separated from the digits. For "-  12.5" the
                ' tokens are "-", "", "12.5", so the loop moves datastartpos from 1 to 2 and the
                ' stored value is -12.5.
                If numbers(0) = "-" Then
                    'Scan for the numbers
                    While numbers(datastartpos) = ""
                        datastartpos = datastartpos + 1
                        ' If only empty tokens follow, the index runs past the array and the While
                        ' test throws, which the Catch below records as a failed reading.
                        If datastartpos > numbers.Length Then
                            Exit While
                        End If
                    End While
                    If readingok Then
                        result.eqconsts(3) = CDbl(numbers(datastartpos)) * -1
                    Else
                        result.eqconsts(3) = CDbl(numbers(0))
                    End If
                Else
                    ' For a reply such as "12.5 x", the first token is taken as the value, here
                    ' 12.5.
                    result.eqconsts(3) = CDbl(numbers(0))
                End If
            Catch nme As Exception
                readingok = False
            End Try
        End If

        ' Any exception from closing, such as when rfmtcpclient is Nothing in serial mode, is
        ' ignored.
        Try
            rfmtcpclient.Close()
            rfmtcpclient = Nothing
        Catch ex As Exception

        End Try

        ' The final state is set last, so the UI sees finished only after eqconsts(3) has been
        ' written and the connection closed.
        If readingok Then
            progress = enumProgress.finished
        Else
            progress = enumProgress.failed
        End If
    End Sub

    ''' <summary>
    ''' Sends a single carriage return and allows up to 20 s for the reply to start. The whole
    ''' 256-byte buffer is decoded, and unfilled bytes stay 0, so the Trim of CR, LF, NUL and 0xFF
    ''' also removes the padding.
    ''' </summary>
    Public Function rfmCollectReading(ByRef reply As String) As Boolean
        Dim data2 As Byte() = New Byte(255) {}
        Dim success As Boolean

        success = rfmcommand(New Byte() {13}, data2, 20000)
        If success Then
            reply = System.Text.Encoding.ASCII.GetString(data2, 0, data2.Length)
            reply = reply.Trim(Chr(13), Chr(10), Chr(0), Chr(255))
        End If
        Return success
    End Function

    ''' <summary>
    ''' Same decoding as rfmCollectReading, but with a different two-byte command and a 2 s timeout.
    ''' </summary>
    Public Function rfmCollectVersion(ByRef reply As String) As Boolean
        Dim data2 As Byte() = New Byte(255) {}
        Dim success As Boolean

        success = rfmcommand(New Byte() {18, 48}, data2, 2000)
        If success Then
            reply = System.Text.Encoding.ASCII.GetString(data2, 0, data2.Length)
            reply = reply.Trim(Chr(13), Chr(10), Chr(0), Chr(255))
        End If
        Return success
    End Function

    ''' <summary>
    ''' A failed Connect is reported as False instead of being thrown; the client object is kept
    ''' either way.
    ''' </summary>
    Public Function openconnection() As Boolean
        Dim success As Boolean

        success = True
        If config.read.rfmport = 2 Then
            rfmtcpclient = New System.Net.Sockets.TcpClient
            Try
                rfmtcpclient.Connect(config.read.rfmipaddress, 23)
            Catch ex As Exception
                success = False
            End Try
        End If
        Return success
    End Function

    ''' <summary>
    ''' Chooses the transport with the same rfmport test that openconnection uses, so both must see
    ''' the same config value.
    ''' </summary>
    Public Function rfmcommand(ByVal command() As Byte, ByRef reply() As Byte, Optional ByVal timeoutms As Integer = 6000) As Boolean
        If config.read.rfmport = 2 Then
            Return rfmcommandnetwork(command, reply, timeoutms)
        Else
            Return rfmcommandserial(command, reply, timeoutms)
        End If
    End Function

    ''' <summary>
    ''' Discards stale input, writes the command and polls every 100 ms until a byte arrives or
    ''' timeoutms passes. It then waits another 100 ms and does one Read of up to reply.Length
    ''' bytes, so bytes that arrive later are left out. Example: with a 2000 ms timeout and a first
    ''' byte at 350 ms, the loop ends at about 400 ms and the read happens at about 500 ms.
    ''' </summary>
    Public Function rfmcommandserial(ByVal command() As Byte, ByRef reply() As Byte, Optional ByVal timeoutms As Integer = 6000) As Boolean
        Dim success As Boolean
        success = True

        Try
            ComPort1.DiscardInBuffer()
            ComPort1.Write(command, 0, command.Length)
        Catch ex As Exception
            success = False
        End Try

        If success Then
            'Time how long it takes to start getting a reply
            Dim sw As New Stopwatch
            sw.Start()
            Do While (ComPort1.BytesToRead = 0) And (sw.ElapsedMilliseconds < timeoutms)
                Thread.Sleep(100)
            Loop
            ' Data that first shows up only at or after the limit counts as a timeout.
            If sw.ElapsedMilliseconds < timeoutms Then
                Thread.Sleep(100)
                'Read the data
                ComPort1.Read(reply, 0, reply.Length)
                success = True
            Else
                success = False
            End If
            sw.Stop()
        Else
            success = False
        End If

        Return success
    End Function

    Public Function rfmcommandnetwork(ByVal command() As Byte, ByRef reply() As Byte, Optional ByVal timeoutms As Integer = 6000) As Boolean
        Dim success As Boolean = True
        Dim stream As System.Net.Sockets.NetworkStream = rfmtcpclient.GetStream

        ' New Byte(n) makes n+1 elements, so this drain buffer is one byte larger than reply; a
        ' single read drains at most that many stale bytes.
        Dim readbuff = New Byte(reply.Length) {}

        'Clear the input buffer
        Try
            If stream.DataAvailable Then
                stream.Flush()
                stream.Read(readbuff, 0, readbuff.Length)
            End If
        Catch ex As Exception
            success = False
        End Try

        'Write the command
        Try
            stream.Write(command, 0, command.Length)
        Catch ex As Exception
            success = False
        End Try

        ' Reached only if both the drain and the write succeeded; the wait and read below then
        ' follow the serial version.
        If success Then
            'Time how long it takes to start getting a reply
            Dim sw As New Stopwatch
            sw.Start()
            'Wait for dataavailable
            Do While (Not stream.DataAvailable) And (sw.ElapsedMilliseconds < timeoutms)
                Thread.Sleep(100)
            Loop
            If sw.ElapsedMilliseconds < timeoutms Then
                Thread.Sleep(100)
                'Read the data
                stream.Read(reply, 0, reply.Length)
                success = True
            Else
                success = False
            End If
            sw.Stop()
        Else
            success = False
        End If

        Return success
    End Function

    ''' <summary>
    ''' Draws two rows, each an image with a text box 16 px to its right, 50 px tall and as wide as
    ''' the remaining space. The second row starts 32 px below the first image. The first message
    ''' includes result.batch only when config.glp.batch is non-zero.
    ''' </summary>
    Private Sub updateInstructions()
        Dim g As Graphics
        Dim bm As New Bitmap(picInstructions.Width, picInstructions.Height)
        Dim instructiontext As String
        Dim y As Integer = 0

        g = Graphics.FromImage(bm)
        instructiontext = ""
        g.Clear(mainbackcolour)
        g.DrawImage(picApplySample.Image, 0, y)
        If config.glp.batch = 0 Then
            instructiontext = "Apply sample to the RFM's prism."
        Else
            instructiontext = "Apply sample (" & result.batch & ") to the RFM's prism."
        End If
        g.DrawString(instructiontext, ftmenubutton, sbtextonform, New RectangleF(picApplySample.Width + 16, y + 16, picInstructions.Width - picApplySample.Width - 16, 50), New StringFormat(StringFormatFlags.NoClip))
        y = y + (picApplySample.Height + 32)
        g.DrawImage(picLowerPresser.Image, 0, y)
        g.DrawString(lang.dialogsnext(405, 1), ftmenubutton, sbtextonform, New RectangleF(picLowerPresser.Width + 16, y + 16, picInstructions.Width - picLowerPresser.Width - 16, 50), New StringFormat(StringFormatFlags.NoClip))

        g.Dispose()
        picInstructions.Image = bm
    End Sub

    Private Sub frmCollectRFMData_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If progress = enumProgress.idle Then
        End If
    End Sub
End Class
