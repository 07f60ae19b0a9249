' Runs the polarimeter board's self-diagnostic on a worker thread and wraps the board's other
' serial commands. The diagnostic first waits for any full reading to stop, then sends a bracketed
' command over the FTDI handle. It collects the report byte by byte until the closing bracket,
' range-checks each labelled line and folds failures into the result bitmask, publishing progress
' through status and reply. classDigiPol sends single commands such as version, query, stepper,
' home, lamp and fans; most of them go through commcommand, which writes, reads to a terminator
' and retries once after a timeout. Every classDigiPol command method returns True only for FT_OK
' with no timeout.
Option Strict Off
Option Explicit On

Imports System.IO.Ports
Imports System.Threading
Imports System.Text

Partial Public Module modpolarimeter

    Partial Public Class classThreadPolDiagnostics

        ''' <summary>
        ''' Status moves from idle to waitingdata, then to receivingdata on '[' and to finished on
        ''' ']'. After parsing it ends as passed or failed, or stops early at timedout or cancelled.
        ''' </summary>
        Public Enum STATUSES As Byte
            idle = 0
            started = 1
            waitingdata = 2
            receivingdata = 3
            finished = 4
            cancelled = 5
            timedout = 6
            passed = 7
            failed = 8
            ' The names the callers compare with: the test runs up to testingaseyecentring, its outcome stands from results on
            testingaseyecentring = timedout
            results = passed
        End Enum


        ''' <summary>
        ''' Publishes status, result and reply for other threads to poll while it runs. The receive
        ''' loop exits on finished, cancelled or timedout. After a finished report, a bad value at
        ''' label index i sets bit 2^i in result. Any outcome other than a parsed report with at
        ''' least 15 lines ends as failed.
        ''' </summary>
        Public Sub ThreadTaskDiagnotics()

            Dim ret() As Byte
            ' Only element 0 is used, because the receive loop reads exactly one byte per pass.
            Dim oneChar(1) As Byte
            Dim lngBytesWritten As Long
            Dim intBStoRead As Integer
            Dim eventstatus As Integer
            Dim ftStatus As FT_STATUS
            Dim strbuffer As String = ""
            Dim timeoutcounter As Integer = 0
            Dim crCharRecd As Boolean
            Dim dataavailable As Integer
            Dim strcommand As String
            Dim dataTerms() As Byte
            Dim timeout As Stopwatch
            Dim diagnosticsstring As String

            Dim returnstring As String
            Dim components() As String
            Dim i As Integer
            Dim errors As String
            Dim replystr As String
            Dim replystrArray As String()


            'setup termination character and start stopwatch - for timed loop
            ReDim dataTerms(1)
            ' '[' marks the start of the report and clears the buffer; ']' marks its end.
            dataTerms(0) = Asc("[")
            dataTerms(1) = Asc("]")
            timeout = New Stopwatch
            diagnosticsstring = ""

            crCharRecd = False

            'only allow diagnostics when full polarimeter is not running
            If digipolfullread.busy = True Then
                ' Asks the full reading to stop, then polls every 100 ms. Nothing bounds the wait,
                ' so this thread stays here for as long as busy stays True.
                digipolfullread.cancel = True
                Do
                    System.Threading.Thread.Sleep(100)
                Loop Until digipolfullread.busy = False
            End If

            'setup command string
            strcommand = "[C]"
            ' fulltest selects the "[C1]" variant of the diagnostic command; otherwise "[C]" is
            ' sent.
            If fulltest Then strcommand = "[C1]"
            ret = System.Text.Encoding.ASCII.GetBytes(strcommand)

            'initialise returns
            status = STATUSES.idle
            ' result is a bitmask of failed checks, so it must start at zero for the later "result
            ' = 0 means passed" test.
            result = 0
            reply = ""


            System.Threading.Thread.Sleep(250)
            ' Both FTDI queues are emptied so that the bytes parsed afterwards come only from the
            ' reply to this command.
            ftStatus = FT_Purge(CInt(ftdi_pol_handle), FT_PURGE_.FT_PURGE_RX Or FT_PURGE_.FT_PURGE_TX)

            System.Threading.Thread.Sleep(250)
            ftStatus = FT_WriteStream(CInt(ftdi_pol_handle), ret, ret.Length, lngBytesWritten)

            ' Stays waitingdata until '[' arrives; bytes before it only go into the buffer, which
            ' '[' then clears.
            status = STATUSES.waitingdata

            Do
                'get number of bytes in receive queue
                ftStatus = FT_GetStatus(CInt(ftdi_pol_handle), dataavailable, intBStoRead, eventstatus)
                ' When the receive queue is empty, polls every 10 ms for up to 30 s. The stopwatch
                ' restarts at every empty gap, so 30 s limits each silence between bytes, not the
                ' whole report.
                If dataavailable = 0 Then
                    timeout.Reset()
                    timeout.Start()
                    Do
                        System.Threading.Thread.Sleep(10)
                        ftStatus = FT_GetStatus(CInt(ftdi_pol_handle), dataavailable, intBStoRead, eventstatus)
                    Loop Until dataavailable > 0 Or timeout.Elapsed.TotalSeconds > 30
                End If

                'if no data after timeout then return error
                If dataavailable = 0 Then
                    ' A 30 s silence ends the loop, counts one more timeout in measuredtimedout,
                    ' and later becomes failed.
                    status = STATUSES.timedout
                    measuredtimedout += 1
                    Exit Do
                End If

                ftStatus = FT_Read(CInt(ftdi_pol_handle), oneChar, 1, intBStoRead) 'read one char

                ' Caps the buffer at 1024 characters by dropping the oldest one, so a report with
                ' no brackets cannot grow it without limit.
                If strbuffer.Length = 1024 Then strbuffer = strbuffer.Substring(1)

                ' Line endings are rebuilt. LF only sets a flag, and a CR right after an LF
                ' appends vbCrLf. A lone CR or a lone LF adds nothing. For example, "1.2" LF CR
                ' becomes "1.2" + vbCrLf. The bracket characters are appended here too.
                If (oneChar(0) <> &HA) And ((oneChar(0)) <> &HD) Then
                    strbuffer = strbuffer & Chr(oneChar(0))
                    crCharRecd = False
                ElseIf oneChar(0) = &HA Then
                    crCharRecd = True
                ElseIf (oneChar(0) = &HD) And (crCharRecd = True) Then
                    strbuffer = strbuffer & vbCrLf
                    crCharRecd = False
                End If

                ' The '[' just appended is removed by clearing the buffer. The ']' is never
                ' removed, so the last report line keeps a trailing bracket that the parser strips
                ' later.
                If oneChar(0) = dataTerms(0) Then
                    status = STATUSES.receivingdata
                    strbuffer = ""
                ElseIf oneChar(0) = dataTerms(1) Then
                    replystr = ""
                    ' The instrument serial/model and the two software version lines are appended
                    ' to what the report showed up to the closing bracket.
                    replystr = replystr & vbCrLf & "Instr. (Serial / Model).. " & instrument.serialno & " / " & instrument.model
                    replystr = replystr & vbCrLf & "Software (Ctrl / Appl)... " & instrument.softwareinfo.polboard.outputcodeverrev & " / " & instrument.softwareinfo.application.outputcodeverrev

                    reply = reply & replystr
                    status = STATUSES.finished
                ElseIf status = STATUSES.receivingdata Then
                    ' While receiving, reply mirrors the whole buffer after each byte, so a poller
                    ' can show the report as it arrives.
                    reply = strbuffer.ToString
                End If

            Loop Until status = STATUSES.finished Or status = STATUSES.cancelled Or status = STATUSES.timedout

            If status = STATUSES.finished Then

                returnstring = strbuffer

                ' Lines end in vbCrLf, so splitting on LF gives one element per report line. Trim
                ' then removes surrounding spaces.
                replystrArray = returnstring.Split(vbLf)

                For i = 0 To replystrArray.Length - 1
                    replystrArray(i) = Trim(replystrArray(i))
                Next

                'expected label of each returned line
                components = New String() {"CPU 1.2V reference.......", _
                    "CPU 0V analog ground.....", _
                    "CPU 3.3V analog supply...", _
                    "CPU 1.65V battery........", _
                    "PCB 3.3V reference.......", _
                    "PCB 3.3V logic supply....", _
                    "PCB ref ground (Volts)...", _
                    "PCB 5V analogue supply...", _
                    "PCB 12.0V supply.........", _
                    "Lamp supply (Volts)......", _
                    "Lamp positive sense line.", _
                    "Lamp negative sense line.", _
                    "Lamp voltage.............", _
                    "Lamp on current (Amps)...", _
                    "Lamp off current (Amps)..", _
                    "PMT HT voltage...........", _
                    "PMT TIA range............", _
                    "PMT gain setting.........", _
                    "PMT current (uA).........", _
                    "HOME sensor position.....", _
                    "..position change of 50..", _
                    "Polariser step counter...", _
                    "Polariser angle ('A).....", _
                    "Filter limit switch......", _
                    "Temp probe 1 (Raw).......", _
                    "Temp probe 1 ('C)........", _
                    "Temp probe 2 (Raw).......", _
                    "Temp probe 2 ('C)........", _
                    "Fans - power cycle......."}


                '.........1.........2.........3.........4.........5.........6.........7.........8.........9
                '.........0.........0.........0.........0.........0.........0.........0.........0.........0

                'assume PASSED
                If replystrArray.Length >= 15 Then
                    ' Line i is checked against label i only when the report has at least 15
                    ' lines. Reports with more lines than labels stop at the 29th label.
                    For i = 0 To replystrArray.Length - 1
                        If i >= components.Length Then Exit For

                        ' Each label is exactly 25 characters. A line whose first 25 characters
                        ' differ from the expected label skips its check, so its bit stays clear.
                        ' The value starts at index 26, one character after the label.
                        If replystrArray(i).Length >= 25 AndAlso (replystrArray(i).Substring(0, 25)) = components(i) Then
                            'eg: [CPU 1.2V reference    1.2204553 ]
                            errors = replystrArray(i).Substring(26)
                            ' Only the last report line still ends with the ']' kept from the
                            ' buffer. Cutting one character off leaves a number that CSng can
                            ' convert.
                            If errors.Substring(errors.Length - 1, 1) = "]" Then
                                errors = trimendofstring(errors, 1)
                            End If

                            ' Each checked index has an inclusive pass window, and a value outside
                            ' it adds 2^i to result. For example, a battery reading of 1.45 at i =
                            ' 3 is below 1.5, so result gains 8. Indices 10–12, 18 and 24–28 have
                            ' no check and never set a bit.
                            If i = 0 Then ' 1.2V reference
                                If CSng(errors) < 1.1 Or CSng(errors) > 1.3 Then result = result + (2 ^ i)
                            ElseIf i = 1 Then ' 0V analogue ground
                                If CSng(errors) < -0.1 Or CSng(errors) > 0.1 Then result = result + (2 ^ i)
                            ElseIf i = 2 Then ' 3.3V analogue power supply
                                If CSng(errors) < 3.2 Or CSng(errors) > 3.4 Then result = result + (2 ^ i)
                            ElseIf i = 3 Then ' battery
                                If CSng(errors) < 1.5 Or CSng(errors) > 1.8 Then result = result + (2 ^ i)

                            ElseIf i = 4 Then ' 3.3V reference
                                If CSng(errors) < 3.2 Or CSng(errors) > 3.4 Then result = result + (2 ^ i)

                            ElseIf i = 5 Then ' logic power supply
                                If CSng(errors) < 3.2 Or CSng(errors) > 3.4 Then result = result + (2 ^ i)
                            ElseIf i = 6 Then ' reference ground
                                If CSng(errors) < 0.03 Or CSng(errors) > 0.09 Then result = result + (2 ^ i)
                            ElseIf i = 7 Then ' 5V analogue power supply
                                If CSng(errors) < 4.75 Or CSng(errors) > 5.25 Then result = result + (2 ^ i)

                            ElseIf i = 8 Then ' 12V supply
                                If CSng(errors) < 10 Or CSng(errors) > 13 Then result = result + (2 ^ i)
                            ElseIf i = 9 Then ' lamp supply
                                If CSng(errors) < 5.8 Or CSng(errors) > 6.4 Then result = result + (2 ^ i)

                            ElseIf i = 13 Then ' lamp on current
                                If CSng(errors) < 1.5 Or CSng(errors) > 1.9 Then result = result + (2 ^ i)
                            ElseIf i = 14 Then ' lamp off current
                                If CSng(errors) < 0 Or CSng(errors) > 0.1 Then result = result + (2 ^ i)

                            ElseIf i = 15 Then ' PMT HT voltage
                                If CSng(errors) < 100 Or CSng(errors) > 1300 Then result = result + (2 ^ i)
                            ElseIf i = 16 Then 'TIA range
                                If CSng(errors) < 0 Or CSng(errors) > 7 Then result = result + (2 ^ i)
                            ElseIf i = 17 Then 'PMT gain setting
                                If CSng(errors) < 0 Or CSng(errors) > 255 Then result = result + (2 ^ i)

                            ElseIf i = 19 Then 'Home sensor. 0 to 4095
                                If CSng(errors) < 0 Or CSng(errors) > 4095 Then result = result + (2 ^ i)
                            ElseIf i = 20 Then 'Home sensor 50 step change. 45-100
                                If CSng(errors) < 45 Or CSng(errors) > 100 Then result = result + (2 ^ i)

                            ElseIf i = 21 Then 'Polariser step counter. +- 18000
                                If CSng(errors) < -18000 Or CSng(errors) > 18000 Then result = result + (2 ^ i)
                            ElseIf i = 22 Then 'polariser angle. +- 90
                                If CSng(errors) < -90 Or CSng(errors) > 90 Then result = result + (2 ^ i)
                            ElseIf i = 23 Then 'filter limit
                                ' The filter limit line is not numeric; it passes only when its
                                ' value text contains "Detected".
                                If Not errors.Contains("Detected") Then result = result + (2 ^ i)

                            End If
                        End If
                        If result And (2 ^ i) Then replystrArray(i) = replystrArray(i) & "  *** FAILED ***"

                    Next

                    ' On a pass, reply keeps the raw report plus the instrument lines. On a
                    ' failure, reply is replaced by the tagged report lines, without the appended
                    ' instrument lines.
                    If result = 0 Then
                        status = STATUSES.passed
                    Else
                        status = STATUSES.failed
                        reply = Join(replystrArray, vbCrLf)
                    End If
                Else
                    ' Too few lines to be a full report counts as failed, and reply keeps whatever
                    ' was received.
                    status = STATUSES.failed
                End If

            Else 'not finished - get error and exit

                ' A timed-out or cancelled read is reported as failed. The timeout has already
                ' been counted in measuredtimedout.
                status = STATUSES.failed

            End If

        End Sub

    End Class

    Partial Public Class classDigiPol
        ''' <summary>
        ''' The board state set by the constructor and by CheckVitalSigns. Lamp failures detected
        ''' there make LampOffOn fail.
        ''' </summary>
        Public status As statuses
        Public filters As New classDigiFilters
        Public lastfilename As String = ""
        Public lasttimedate As String = ""
        Public lastwavelen As Integer = 589
        Public readtype As String = ""
        Public errors As String = ""
        ''' <summary>
        ''' Both values are sent by SetMotorPhasePulse as "[u &lt;phase&gt; &lt;pulse&gt;]".
        ''' </summary>
        Public motorphasepol As Integer = 3000
        Public motorpulsefilter As Integer = 3000

        Public Const READINGALGORITHM_STANDARD As Integer = 0
        Public Const READINGALGORITHM_POLYFIT As Integer = 1
        ''' <summary>
        ''' Holds one of the two READINGALGORITHM_ constants above; defaults to standard.
        ''' </summary>
        Public readingalgorithm As Integer = READINGALGORITHM_STANDARD

        ''' <summary>
        ''' The six measset_ values are sent by DummyStartupReading in declaration order, taken from
        ''' the global digipol instance. With the defaults that is "1 0 0 50 30 100".
        ''' </summary>
        Public measset_stepavg As Integer = 1
        Public measset_spare4 As Integer = 0
        Public measset_spare5 As Integer = 0
        Public measset_acwblock As Integer = 50
        Public measset_cwblock As Integer = 30
        Public measset_backlash As Integer = 100
        Public gearteeth As Integer = 200

        ''' <summary>
        ''' LampOffOn stores the whole byte it was given here, not just the low bit it sends to the
        ''' board.
        ''' </summary>
        Public lampstatus As Byte = 0  ' keeps track of what the lamp state is


        ''' <summary>
        ''' Both timestamps are set by LampOffOn when the lamp is switched on and CheckVitalSigns
        ''' does not report a lamp failure.
        ''' </summary>
        Public lastlampon As Date = Now

        Public lamponwatchdog As Date = Now

        Sub New()
            status = statuses.notready
        End Sub

        ''' <summary>
        ''' Sends "[V]" and reads up to CR. A reply shorter than 4 characters is returned as read
        ''' and still counts as success. Otherwise the first character and the last three are
        ''' dropped, so a 10-character reply yields its 2nd to 7th characters.
        ''' </summary>
        Public Function GetVersion(ByRef version As String) As Boolean
            Dim ftStatus As FT_STATUS
            Dim timedout As Boolean = False

            version = ""
            ftStatus = commcommand("[V]", &HD, version, timedout)
            If ftStatus = FT_STATUS.FT_OK And timedout = False Then
                If version.Length < 4 Then
                    ftStatus = FT_STATUS.FT_OK
                Else
                    version = version.Substring(1) ' should be starting with "V"
                    version = version.Substring(0, version.Length - 3) ' get rid of CRLF
                End If
            End If

            Return (ftStatus = FT_STATUS.FT_OK And timedout = False)


        End Function
        ''' <summary>
        ''' Sends "[v0]" and reads one bracketed reply within 2 s. Known error texts map to specific
        ''' statuses, any other text containing "Error" maps to error_unrecognised, and a reply
        ''' without "Error" sets idle. On a comms failure, status, errors and the remembered text
        ''' are left unchanged.
        ''' </summary>
        Public Function CheckVitalSigns() As Boolean
            Dim ftStatus As FT_STATUS
            Dim timedout As Boolean = False
            Dim str As String = ""
            Static previousstr As String = ""

            ftStatus = commwrite("[v0]") 'command query
            ftStatus = commread(str, AscW("["), AscW("]"), timedout, 2000)

            If ftStatus = FT_STATUS.FT_OK And timedout = False Then
                If str.Contains("Error") = True Then
                    If str.Contains("Error - The lamp is off") = True Then
                        status = statuses.error_lampfail
                    ElseIf str.Contains("Error - The reading has been stopped") = True Then
                        status = statuses.error_readingstopped
                    ElseIf str.Contains("Error - Polariser wheel at end of range") = True Then
                        status = statuses.error_polariserendofrange
                    ElseIf str.Contains("Error - Polariser position sensor at end-of-range") = True Then
                        status = statuses.error_polariserpositionendofrange
                    Else
                        status = statuses.error_unrecognised
                    End If
                    errors = str
                    ' The static previousstr is shared by every call, so a repeating error is
                    ' logged only once, until the reply text changes.
                    If previousstr <> str Then syslog.add(classsyslog.types.error, users.loggedinuser.name, str.Trim("[]".ToCharArray))

                Else
                    status = statuses.idle
                    errors = ""
                End If

                previousstr = str
            Else
                ' comms failure
            End If

            Return (ftStatus = FT_STATUS.FT_OK And timedout = False)
        End Function

        ''' <summary>
        ''' Builds "[R&lt;motor&gt; &lt;movement&gt;]", for example "[R1 -200]" for motor 1 and
        ''' movement -200. It then waits up to 40 s for '&gt;' (&amp;H3E), since a stepper move
        ''' takes much longer than the default 1 s.
        ''' </summary>
        Public Function StepperMove(ByVal motor As Byte, ByVal movement As Integer) As Boolean
            Dim ftStatus As FT_STATUS
            Dim timedout As Boolean = False
            Dim str As String = ""

            ftStatus = commcommand("[R" + motor.ToString + " " + movement.ToString + "]", &H3E, str, timedout, 40000)

            Return (ftStatus = FT_STATUS.FT_OK And timedout = False)
        End Function
        ''' <summary>
        ''' Sends "[Q]" and reads to CR. output is set only on success. An empty reply, or one of 5
        ''' characters or fewer, gives an I/O error.
        ''' </summary>
        Public Function Query(ByRef output As String) As Boolean
            Dim ftStatus As FT_STATUS
            Dim timedout As Boolean = False
            Dim str As String = ""

            ftStatus = commcommand("[Q]", &HD, str, timedout) 'command query

            If ftStatus = FT_STATUS.FT_OK And timedout = False Then
                'strip off [ ]
                If str = "" Then
                    ftStatus = FT_STATUS.FT_IO_ERROR
                End If

                If ftStatus = FT_STATUS.FT_OK Then
                    If str.Length > 5 Then
                        ' Drops the first two characters and the last three, so an 8-character
                        ' reply leaves 3. The length test above guarantees at least one character
                        ' remains for the leading-space check.
                        str = str.Substring(2)
                        str = str.Substring(0, str.Length - 3) ' get rid of CRLF
                    Else
                        ftStatus = FT_STATUS.FT_IO_ERROR
                    End If
                End If

                If ftStatus = FT_STATUS.FT_OK Then
                    If str.Substring(0, 1) = " " Then str = str.Substring(1)
                    output = str
                End If

            End If

            Return (ftStatus = FT_STATUS.FT_OK And timedout = False)
        End Function

        ''' <summary>
        ''' Splits the text from the other Query on single spaces and needs at least five integer
        ''' fields. Missing or non-numeric fields throw, which is caught and reported as failure.
        ''' The fields converted before the throw are still written to their ByRef outputs.
        ''' </summary>
        Public Function Query(ByRef steps As Integer, ByRef pmtset As Integer, ByRef resistor As Integer, ByRef pot0 As Integer, ByRef signal As Integer) As Boolean
            Dim ftStatus As FT_STATUS
            Dim timedout As Boolean = False
            Dim str As String = ""
            Dim items() As String

            ftStatus = If(Query(str), FT_STATUS.FT_OK, FT_STATUS.FT_IO_ERROR) 'command query

            If ftStatus = FT_STATUS.FT_OK Then

                ' Splitting on single spaces means two adjacent spaces produce an empty field,
                ' which CInt cannot convert, so the query fails.
                items = str.Split(" ")
                Try
                    steps = CInt(items(0))
                    pmtset = CInt(items(1))
                    resistor = CInt(items(2))
                    pot0 = CInt(items(3))
                    signal = CInt(items(4))

                Catch ex As Exception
                    ftStatus = FT_STATUS.FT_IO_ERROR

                End Try

            End If

            Return (ftStatus = FT_STATUS.FT_OK And timedout = False)
        End Function

        ''' <summary>
        ''' With no open handle this returns True without sending anything. Otherwise it sends "[H]"
        ''' and reads chunks ending at ']' or '&gt;', each with a 240 s limit. It stops on "Error",
        ''' which is kept in reply and makes the result False, on "&lt;h1", or on a read failure.
        ''' Any other chunk keeps the loop reading.
        ''' </summary>
        Public Function HomeMechanical(ByRef reply As String) As Boolean
            Dim strread As String
            Dim ftStatus As FT_STATUS
            Dim charcount As Integer
            Dim timedout As Boolean = False
            Dim buffin(1) As Byte
            Dim transmissiondone As Boolean

            strread = ""
            charcount = 0
            transmissiondone = False

            buffin(0) = AscW("]")
            buffin(1) = AscW(">")

            If ftdi_pol_handle = 0 Then Return True

            reply = ""
            ftStatus = commwrite("[H]")

            If ftStatus = FT_STATUS.FT_OK Then
                Do
                    ftStatus = commread(strread, buffin, timedout, 240000)
                    If ftStatus = FT_STATUS.FT_OK Then
                        If strread.Contains("Error") Then
                            transmissiondone = True
                            reply = strread
                        ElseIf strread.Contains("<h1") Then
                            transmissiondone = True
                        End If
                    Else
                        transmissiondone = True
                    End If

                Loop Until transmissiondone = True
            End If


            ' After the "<h1" chunk, the rest of that line up to CR is read so that it does not
            ' remain queued for the next command.
            If strread.Contains("<h1") Then ftStatus = commread(strread, AscW(vbCr), timedout, 240000)

            Return (ftStatus = FT_STATUS.FT_OK And timedout = False And reply = "")
        End Function

        ''' <summary>
        ''' Sends "[r]". Any successful read ends the loop after one chunk. A chunk containing
        ''' "Change" is kept in reply, which makes the result False.
        ''' </summary>
        Public Function [Rest](ByRef reply As String) As Boolean
            Dim strread As String
            Dim ftStatus As FT_STATUS
            Dim charcount As Integer
            Dim timedout As Boolean = False
            Dim buff(1) As Byte
            Dim finished As Boolean

            strread = ""
            charcount = 0
            finished = False

            buff(0) = AscW("]")
            buff(1) = AscW(">")

            If ftdi_pol_handle = 0 Then Return True

            reply = ""
            ftStatus = commwrite("[r]")

            If ftStatus = FT_STATUS.FT_OK Then
                Do
                    If commread(strread, buff, timedout, 240000) = FT_STATUS.FT_OK Then
                        If strread.Contains("Change") Then
                            finished = True
                            reply = strread
                        Else

                            finished = True
                        End If
                    Else
                        finished = True
                    End If

                Loop Until finished = True
            End If


            Return (ftStatus = FT_STATUS.FT_OK And timedout = False And reply = "")
        End Function

        Public Function FansOffOn(ByVal _on As Byte) As Boolean
            Dim ftStatus As FT_STATUS
            Dim timedout As Boolean = False
            Dim str As String = ""

            ' Sends "[F<_on>]" with the byte exactly as given and reads up to CR.
            ftStatus = commcommand("[F" + _on.ToString + "]", AscW(vbCr), str, timedout) 'command query

            Return (ftStatus = FT_STATUS.FT_OK And timedout = False)
        End Function

        ''' <summary>
        ''' Only the low bit goes to the board, so _on = 3 sends "[L1]". The vital-signs check,
        ''' however, compares the unmasked byte with the previous call. previous starts at 0, so the
        ''' first call with 1 always runs the check.
        ''' </summary>
        Public Function LampOffOn(ByVal _on As Byte) As Boolean
            Dim ftStatus As FT_STATUS
            Dim lampon As Byte
            Dim str As String = ""
            Dim timedout As Boolean = False
            Static previous As Byte = Nothing

            lampon = _on And &H1
            ftStatus = commcommand("[L" + lampon.ToString + "]", AscW(vbCr), str, timedout) 'command query

            lampstatus = _on

            If previous <> _on AndAlso _on = 1 Then
                'check vital signs to make sure that the lamp is clear and working
                CheckVitalSigns()
                ' Reads status from the global digipol instance, which CheckVitalSigns updated. A
                ' lamp failure turns an otherwise good reply into FT_OTHER_ERROR.
                If digipol.status = statuses.error_lampfail Then
                    ftStatus = FT_STATUS.FT_OTHER_ERROR
                Else
                    digipol.lastlampon = Now
                    digipol.lamponwatchdog = Now
                End If

            End If

            previous = _on
            Return (ftStatus = FT_STATUS.FT_OK And timedout = False)
        End Function

        Public Function SetMotorPhasePulse() As Boolean
            Dim ftStatus As FT_STATUS
            Dim timedout As Boolean = False
            Dim str As String = ""

            Dim parts() As String = polversion.Split(".")


            If parts.Length >= 3 Then
                ' A board whose version has "37-660" as its first dot-separated part and "00" as
                ' its third is reported as successful without the command being sent.
                If (parts(0) = "37-660" And parts(2) = "00") Then
                    Return True
                End If
            End If

            ftStatus = commcommand("[u " + motorphasepol.ToString + " " + motorpulsefilter.ToString + "]", AscW(vbCr), str, timedout, 5000) 'command query

            If ftStatus = FT_STATUS.FT_OK Then
                ' A reply that arrives in time but lacks "[OK]" is treated as an I/O error.
                If str.Contains("[OK]") = False Then ftStatus = FT_STATUS.FT_IO_ERROR
            End If

            Return (ftStatus = FT_STATUS.FT_OK And timedout = False)
        End Function

        Public Function DummyStartupReading() As Boolean
            Dim reply As String = ""
            Dim transmissiondone As Boolean = False

            Dim strread As String
            Dim timedout As Boolean
            Dim ftstatus As FT_STATUS
            Dim charcount As Integer
            timedout = False
            charcount = 0
            strread = ""

            strread = strread & digipol.measset_stepavg.ToString & " "
            strread = strread & digipol.measset_spare4.ToString & " "
            strread = strread & digipol.measset_spare5.ToString & " "
            strread = strread & digipol.measset_acwblock.ToString & " "
            strread = strread & digipol.measset_cwblock.ToString & " "
            strread = strread & digipol.measset_backlash.ToString


            ' The "<M1 300 ...>" frame carries the six measset_ values separated by spaces,
            ' followed by LF.
            ftstatus = commwrite("<M1 300 " & strread & vbLf & ">")

            Do

                ' Reads CR-terminated lines. Each "<m" line advances digipolstartup.status, and
                ' the loop ends when a line contains "<t" or a read fails or times out.
                ftstatus = commread(reply, AscW(vbCr), timedout, 240000)

                charcount = charcount + 1

                ' Lines of two characters or fewer are ignored, so stray line-ending bytes neither
                ' advance the startup status nor end the loop.
                If reply.Length > 2 Then

                    If reply.Contains("<m") Then digipolstartup.status += 1
                    If reply.Contains("<t") Then transmissiondone = True

                End If

            Loop Until transmissiondone = True Or ftstatus <> FT_STATUS.FT_OK Or timedout = True

            Return (ftstatus = FT_STATUS.FT_OK And timedout = False)
        End Function

        Public Function GetPolPotValue(ByRef value As Integer) As Boolean
            Dim ftStatus As FT_STATUS
            Dim str As String = ""
            Dim timedout As Boolean = False

            ' Sends "[p]" and reads to CR. The reply needs more than 4 characters; the first and
            ' last three are removed, so a 7-character reply leaves 3. An optional leading space
            ' is then dropped before CInt.
            ftStatus = commcommand("[p]", &HD, str, timedout) 'command query

            If ftStatus = FT_STATUS.FT_OK And timedout = False Then

                'strip off [ ]
                If str = "" Then
                    ftStatus = FT_STATUS.FT_IO_ERROR
                End If

                If ftStatus = FT_STATUS.FT_OK Then
                    If str.Length > 4 Then
                        str = str.Substring(1)
                        str = str.Substring(0, str.Length - 3) ' get rid of CRLF
                    Else
                        ftStatus = FT_STATUS.FT_IO_ERROR
                    End If
                End If

                If ftStatus = FT_STATUS.FT_OK Then
                    If str.Substring(0, 1) = " " Then str = str.Substring(1)
                    Try
                        value = CInt(str)
                    Catch ex As Exception
                        ' Non-numeric text is reported as an I/O error, and value keeps whatever
                        ' the caller passed in.
                        ftStatus = FT_STATUS.FT_IO_ERROR
                    End Try

                End If

            End If

            Return (ftStatus = FT_STATUS.FT_OK And timedout = False)
        End Function

        Function commflush() As FT_STATUS
            ' Discards both the receive and transmit queues of the polarimeter handle.
            commflush = FT_Purge(CInt(ftdi_pol_handle), FT_PURGE_.FT_PURGE_RX Or FT_PURGE_.FT_PURGE_TX)
        End Function
        ''' <summary>
        ''' Without a handle it returns FT_DEVICE_NOT_FOUND without writing. Otherwise it writes and
        ''' then reads to the terminator within timeoutperiod milliseconds. After a timeout it waits
        ''' 1 s, purges both queues and tries again, up to two attempts in all. A write failure that
        ''' is not a timeout ends the loop at once.
        ''' </summary>
        Function commcommand(ByVal dataout As String, ByVal terminator As Byte, ByRef datain As String, ByRef timedout As Boolean, Optional ByVal timeoutperiod As Long = 1000) As FT_STATUS
            Dim ftStatus As FT_STATUS
            Dim attempt As Integer

            attempt = 0

            If ftdi_pol_handle = 0 Then Return FT_STATUS.FT_DEVICE_NOT_FOUND

            Do
                ftStatus = commwrite(dataout)
                If ftStatus = FT_STATUS.FT_OK Then
                    ftStatus = commread(datain, terminator, timedout, timeoutperiod)
                End If
                If timedout Then
                    Thread.Sleep(1000)
                    ftStatus = FT_Purge(CInt(ftdi_pol_handle), FT_PURGE_.FT_PURGE_RX Or FT_PURGE_.FT_PURGE_TX)
                    attempt = attempt + 1
                End If
            Loop Until timedout = False Or attempt >= 2

            ' After two timeouts the returned value is the purge status, not a read status. This
            ' is why callers also check timedout.
            commcommand = ftStatus

        End Function

    End Class

End Module
