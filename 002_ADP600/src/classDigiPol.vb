' Drives a polarimeter's serial link and a temperature controller. classDigiPol writes ASCII
' commands through the FTDI driver and reads replies one byte at a time until a terminator arrives
' or the line stays idle too long; it also loads and saves motor, reading and temperature-tuning
' values in the config database. classThreadTECCollect runs a background loop about once a second:
' it polls digitec for temperatures, works out a new controller setpoint from the selected method,
' keeps a history, publishes temperatures to pol.temps, optionally logs CSV rows, and pushes
' tuning values when setoffsets is raised. Other threads share state with it only through public
' fields, with no locking.
Imports System.Threading.Thread
Partial Public Module modpolarimeter
    Partial Public Class classDigiPol

#Region "Comms"
        ''' <summary>
        ''' Operating states take the values 0 to 3, and the error codes form a separate block from
        ''' &amp;H64 to &amp;H6A.
        ''' </summary>
        Enum statuses As Byte
            notready = &H0
            startingup = &H1
            idle = &H2
            measuring = &H3

            error_unrecognised = &H64
            error_lampfail = &H65
            error_readingstopped = &H66
            error_polariserendofrange = &H67
            error_polariserpositionendofrange = &H68
            error_sampletoodark = &H69
            error_internalcomms = &H6A
        End Enum

        ''' <summary>
        ''' Converts the text to ASCII bytes and sends it only when the status is FT_OK. Every call
        ''' then pauses for 100 ms, whether or not the write succeeded.
        ''' </summary>
        Public Function commwrite(ByVal dataout As String) As FT_STATUS
            Dim ftstatus As FT_STATUS

            Dim numBytesWritten As Integer = 0
            ' The ASCII encoder replaces any character outside 7-bit ASCII with "?", so only plain
            ' ASCII commands arrive unchanged.
            Dim outbytearr() As Byte = Text.Encoding.ASCII.GetBytes(dataout)

            If (FT_STATUS.FT_OK = ftstatus) Then
                ftstatus = FT_WriteStream(ftdi_pol_handle, outbytearr, outbytearr.Length + 1, numBytesWritten)
            End If

            System.Threading.Thread.Sleep(100)
            Return ftstatus
        End Function

        ''' <summary>
        ''' Asks FT_GetStatus how many bytes are waiting in the receive queue. The transmit count
        ''' and event code are thrown away.
        ''' </summary>
        Public Function commdatatoread(ByRef rxbytes As Integer) As FT_STATUS
            Dim txbytes, ecode As Integer
            Return FT_GetStatus(ftdi_pol_handle, rxbytes, txbytes, ecode)
        End Function

        ''' <summary>
        ''' Reads one byte into element 0 of the caller's array. The count of bytes actually read is
        ''' not returned, so the FT status is the only sign of failure.
        ''' </summary>
        Public Function commreadbyte(ByRef inbyte() As Byte) As FT_STATUS
            Dim bytesread As Integer
            Return FT_Read(ftdi_pol_handle, inbyte, 1, bytesread)
        End Function

        ''' <summary>
        ''' Builds a reply until the terminator byte is read, or until no byte has arrived for
        ''' timeoutperiod milliseconds. The default of 240000 is four minutes. The timer restarts on
        ''' every byte, so the limit is an idle gap rather than the total time. The result is the
        ''' last FT status seen.
        ''' </summary>
        Public Overloads Function commread(ByRef datain As String, ByVal terminator As Byte, ByRef timedout As Boolean, Optional ByVal timeoutperiod As Long = 240000) As FT_STATUS
            Dim ftstatus As FT_STATUS
            ' Only element 0 is used. It keeps the last byte read across passes, so the exit test
            ' always checks the most recent byte. Because it starts at zero, a terminator of 0
            ' ends the loop on the first pass if nothing is queued.
            Dim inbytearr(1) As Byte
            Dim rxbytes As Integer
            Dim stopwatch As New Stopwatch
            stopwatch.Start()
            datain = ""
            timedout = False
            Do
                ' Get the number of bytes waiting in the receive queue.
                ftstatus = commdatatoread(rxbytes)

                If (rxbytes > 0) Then
                    ftstatus = commreadbyte(inbytearr)
                    ' Zero bytes are dropped, but the terminator itself is kept. For example, the
                    ' bytes "O", "K", 13 with terminator 13 give "OK" followed by Chr(13).
                    If (inbytearr(0) > 0) Then

                        datain = datain & Chr(inbytearr(0))
                    End If
                    ' Restarting the stopwatch here is what makes the timeout measure silence, not
                    ' the total reply length.
                    stopwatch.Reset()
                    stopwatch.Start()
                Else
                    ' The 10 ms wait when nothing is queued stops the loop from spinning the CPU
                    ' while polling.
                    System.Threading.Thread.Sleep(10)
                End If
            Loop Until (inbytearr(0) = terminator) Or (stopwatch.ElapsedMilliseconds > timeoutperiod)
            ' On timeout, datain still holds whatever partial text arrived, so callers must check
            ' timedout before using it.
            If inbytearr(0) <> terminator Then
                ' E.g. may not have been switched on, or timeout period may be too short.
                timedout = True
            End If
            Return ftstatus
        End Function

        ''' <summary>
        ''' Works like the single-terminator version, but stops at the first byte that matches any
        ''' entry in terminators. With an empty array, only the idle timeout can end the read.
        ''' </summary>
        Public Overloads Function commread(ByRef datain As String, ByVal terminators() As Byte, ByRef timedout As Boolean, Optional ByVal timeoutperiod As Long = 240000) As FT_STATUS
            Dim ftstatus As FT_STATUS
            Dim inbytearr(1) As Byte
            Dim rxbytes As Integer
            Dim stopwatch As New Stopwatch
            Dim foundterm As Boolean = False
            stopwatch.Start()
            datain = ""
            timedout = False
            Do
                ' Get the number of bytes waiting in the receive queue.
                ftstatus = commdatatoread(rxbytes)

                If (rxbytes > 0) Then
                    ftstatus = commreadbyte(inbytearr)
                    If (inbytearr(0) > 0) Then

                        datain = datain & Chr(inbytearr(0))
                    End If
                    stopwatch.Reset()
                    stopwatch.Start()
                Else
                    System.Threading.Thread.Sleep(10)
                End If
                ' This check also runs on passes that read nothing, re-testing the previous byte.
                ' That byte starts at zero, so a 0 in terminators ends the read at once.
                For i As Integer = 0 To terminators.Length - 1
                    If (inbytearr(0) = terminators(i)) Then
                        foundterm = True
                    End If
                Next
            Loop Until foundterm Or (stopwatch.ElapsedMilliseconds > timeoutperiod)
            If foundterm = False Then
                ' E.g. may not have been switched on, or timeout period may be too short.
                timedout = True
            End If
            Return ftstatus
        End Function

        ''' <summary>
        ''' Keeps only the last frame that runs from startchar to termchar, then flushes the link.
        ''' Its return value is the flush status, not the read status.
        ''' </summary>
        Public Overloads Function commread(ByRef datain As String, ByVal startchar As Byte, ByVal termchar As Byte, ByRef timedout As Boolean, Optional ByVal timeoutperiod As Long = 240000) As FT_STATUS
            Dim ftstatus As FT_STATUS
            Dim inbytearr(1) As Byte
            Dim rxbytes As Integer
            Dim stopwatch As New Stopwatch
            stopwatch.Start()
            datain = ""
            timedout = False
            Do
                ' Get the number of bytes waiting in the receive queue.
                ftstatus = commdatatoread(rxbytes)

                If (rxbytes > 0) Then
                    ftstatus = commreadbyte(inbytearr)
                    If (inbytearr(0) > 0) Then
                        ' Earlier characters not required.
                        If (inbytearr(0) = startchar) Then
                            ' Each startchar discards the text gathered so far. For example,
                            ' "xx#12.3" followed by CR, with startchar "#" and termchar CR, gives
                            ' "#12.3" plus CR.
                            datain = ""
                        End If
                        datain = datain & Chr(inbytearr(0))
                    End If
                    stopwatch.Reset()
                    stopwatch.Start()
                Else
                    System.Threading.Thread.Sleep(10)
                End If
            Loop Until (inbytearr(0) = termchar) Or (stopwatch.ElapsedMilliseconds > timeoutperiod)
            If inbytearr(0) <> termchar Then
                ' E.g. may not have been switched on, or timeout period may be too short.
                timedout = True
            End If
            ' Flushing throws away any bytes still queued after the frame, and its status replaces
            ' the read status.
            ftstatus = commflush()
            Return ftstatus
        End Function
#End Region
#Region "Config"
        ''' <summary>
        ''' Opens the sensor database and loads eleven settings in a chain, passing each field's
        ''' current value and its text to Load_Config_Item. The first zero result skips all later
        ''' items and is returned. The database is closed afterwards in every case.
        ''' </summary>
        Public Function load() As Integer
            Dim err As String = ""
            Dim hmm As Integer
            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\sensor.sdf", "DATABASE_PASSWORD")

            ' Cell info.
            hmm = globals.config.Load_Config_Item("tecptoffset0", digitec.ptoffset(0), digitec.ptoffset(0).ToString())
            ' Integer results are tested as Booleans, so any non-zero value counts as success.
            If hmm Then hmm = globals.config.Load_Config_Item("tecptoffset1", digitec.ptoffset(1), digitec.ptoffset(1).ToString())
            If hmm Then hmm = globals.config.Load_Config_Item("tecptaggr0", digitec.ptaggr(0), digitec.ptaggr(0).ToString())
            If hmm Then hmm = globals.config.Load_Config_Item("tecptaggr1", digitec.ptaggr(1), digitec.ptaggr(1).ToString())

            If hmm Then hmm = globals.config.Load_Config_Item("motorphasepol", motorphasepol, motorphasepol.ToString())
            If hmm Then hmm = globals.config.Load_Config_Item("motorpulsefilter", motorpulsefilter, motorpulsefilter.ToString())
            If hmm Then hmm = globals.config.Load_Config_Item("readingalgorithm", readingalgorithm, readingalgorithm.ToString())

            If hmm Then hmm = globals.config.Load_Config_Item("measset_stepavg", measset_stepavg, measset_stepavg.ToString())
            If hmm Then hmm = globals.config.Load_Config_Item("measset_acwblock", measset_acwblock, measset_acwblock.ToString())
            If hmm Then hmm = globals.config.Load_Config_Item("measset_cwblock", measset_cwblock, measset_cwblock.ToString())
            If hmm Then hmm = globals.config.Load_Config_Item("measset_backlash", measset_backlash, measset_backlash.ToString())
            SQL.DB_Open(False, "", "")
            Return hmm
        End Function

        ''' <summary>
        ''' Writes the same eleven settings as load, as text into the config table's value column,
        ''' keyed by lookup. The order differs from load, and the chain stops at the first zero
        ''' result.
        ''' </summary>
        Public Function save() As Integer
            Dim err As String = ""
            Dim hmm As Integer
            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\sensor.sdf", "DATABASE_PASSWORD")

            hmm = SQL.Set_Text_Generic("value", "config", "lookup='motorphasepol'", motorphasepol.ToString())
            If hmm Then hmm = SQL.Set_Text_Generic("value", "config", "lookup='motorpulsefilter'", motorpulsefilter.ToString())
            If hmm Then hmm = SQL.Set_Text_Generic("value", "config", "lookup='readingalgorithm'", readingalgorithm.ToString())

            If hmm Then hmm = SQL.Set_Text_Generic("value", "config", "lookup='tecptoffset0'", digitec.ptoffset(0).ToString())
            If hmm Then hmm = SQL.Set_Text_Generic("value", "config", "lookup='tecptoffset1'", digitec.ptoffset(1).ToString())
            If hmm Then hmm = SQL.Set_Text_Generic("value", "config", "lookup='tecptaggr0'", digitec.ptaggr(0).ToString())
            If hmm Then hmm = SQL.Set_Text_Generic("value", "config", "lookup='tecptaggr1'", digitec.ptaggr(1).ToString())

            If hmm Then hmm = SQL.Set_Text_Generic("value", "config", "lookup='measset_stepavg'", measset_stepavg.ToString())
            If hmm Then hmm = SQL.Set_Text_Generic("value", "config", "lookup='measset_acwblock'", measset_acwblock.ToString())
            If hmm Then hmm = SQL.Set_Text_Generic("value", "config", "lookup='measset_cwblock'", measset_cwblock.ToString())
            If hmm Then hmm = SQL.Set_Text_Generic("value", "config", "lookup='measset_backlash'", measset_backlash.ToString())
            SQL.DB_Open(False, "", "")
            Return hmm
        End Function

        ''' <summary>
        ''' Returns the reciprocal of gearteeth; for example, 400 teeth give 0.0025.
        ''' </summary>
        Public Function degreesperstep() As Double
            Return (1 / gearteeth)
        End Function
#End Region
    End Class

#Region "Collect data thread."
    ''' <summary>
    ''' Controls the temperature loop through public flags. running is True while the loop is
    ''' active, updating is True during one pass, pause skips device work, finish ends the loop
    ''' within about 50 ms, and setoffsets asks for the tuning values to be written.
    ''' </summary>
    Public Class classThreadTECCollect
        Public running, updating, setoffsets, pause, finish As Boolean

        ''' <summary>
        ''' Starts the loop on a background thread, so it will not keep the process alive at exit. A
        ''' second call starts a second loop that shares the same flags.
        ''' </summary>
        Public Sub start()
            Dim thread As System.Threading.Thread = New System.Threading.Thread(AddressOf ThreadTaskTECCollect)
            ' Set as background thread.
            thread.IsBackground = True
            ' Start the thread.
            thread.Start()
        End Sub

        ''' <summary>
        ''' Reads each tuning value from the controller into digitec's fields. Each result
        ''' overwrites hmm, so only the success of the last read (the cool multiplier) is returned.
        ''' </summary>
        Private Function getconfiguration() As Boolean
            Dim hmm As Boolean
            hmm = digitec.GetINPUT1OFFSET(digitec.input1offset)
            hmm = digitec.GetINPUT2OFFSET(digitec.input2offset)
            hmm = digitec.GetPROPORTIONALBANDWIDTH(digitec.pidconfig(digitec.PIDCONFIG_PROPORTION))
            hmm = digitec.GetINTEGRALGAIN(digitec.pidconfig(digitec.PIDCONFIG_INTEGRAL))
            hmm = digitec.GetDERIVATIVEGAIN(digitec.pidconfig(digitec.PIDCONFIG_DERIVATIVE))
            hmm = digitec.GetDEADBAND(digitec.pidconfig(digitec.PIDCONFIG_DEADBAND))

            hmm = digitec.GetHEATMULTIPLIER(digitec.heatmultiplier)
            hmm = digitec.GetCOOLMULTIPLIER(digitec.coolmultiplier)
            Return hmm
        End Function

        ''' <summary>
        ''' Enables EEPROM writing, then writes each tuning value and reads it back into temp. Any
        ''' failed call or mismatch sets hmm to False, and every later write is then skipped.
        ''' </summary>
        Private Function setconfiguration() As Boolean
            Dim hmm As Boolean = True
            Dim temp As Single

            digitec.eepromwriteenable = 1
            hmm = digitec.SetEEPROMWRITEENABLE(digitec.eepromwriteenable)
            If hmm Then hmm = digitec.SetINPUT1OFFSET(digitec.input1offset)
            If hmm Then hmm = digitec.GetINPUT1OFFSET(temp)
            ' The read-back must equal the written Single exactly; any rounding by the controller
            ' counts as a failure.
            If digitec.input1offset <> temp Then hmm = False
            If hmm Then hmm = digitec.SetINPUT2OFFSET(digitec.input2offset)
            If hmm Then hmm = digitec.GetINPUT2OFFSET(temp)
            If digitec.input2offset <> temp Then hmm = False
            If hmm Then hmm = digitec.SetPROPORTIONALBANDWIDTH(digitec.pidconfig(digitec.PIDCONFIG_PROPORTION))
            If hmm Then hmm = digitec.GetPROPORTIONALBANDWIDTH(temp)
            If digitec.pidconfig(digitec.PIDCONFIG_PROPORTION) <> temp Then hmm = False
            If hmm Then hmm = digitec.SetINTEGRALGAIN(digitec.pidconfig(digitec.PIDCONFIG_INTEGRAL))
            If hmm Then hmm = digitec.GetINTEGRALGAIN(temp)
            If digitec.pidconfig(digitec.PIDCONFIG_INTEGRAL) <> temp Then hmm = False
            If hmm Then hmm = digitec.SetDERIVATIVEGAIN(digitec.pidconfig(digitec.PIDCONFIG_DERIVATIVE))
            If hmm Then hmm = digitec.GetDERIVATIVEGAIN(temp)
            If digitec.pidconfig(digitec.PIDCONFIG_DERIVATIVE) <> temp Then hmm = False
            If hmm Then hmm = digitec.SetDEADBAND(digitec.pidconfig(digitec.PIDCONFIG_DEADBAND))
            If hmm Then hmm = digitec.GetDEADBAND(temp)
            If digitec.pidconfig(digitec.PIDCONFIG_DEADBAND) <> temp Then hmm = False

            If hmm Then hmm = digitec.SetHEATMULTIPLIER(digitec.heatmultiplier)
            If hmm Then hmm = digitec.GetHEATMULTIPLIER(temp)
            If digitec.heatmultiplier <> temp Then hmm = False

            If hmm Then hmm = digitec.SetCOOLMULTIPLIER(digitec.coolmultiplier)
            If hmm Then hmm = digitec.GetCOOLMULTIPLIER(temp)
            If digitec.coolmultiplier <> temp Then hmm = False

            ' Writing is switched off again only when every step succeeded. After a failure it
            ' stays enabled until the next start of ThreadTaskTECCollect.
            If hmm Then
                digitec.eepromwriteenable = 0
                hmm = digitec.SetEEPROMWRITEENABLE(digitec.eepromwriteenable)
            End If

            Return hmm
        End Function

        ''' <summary>
        ''' The body of the loop thread. It first makes sure EEPROM writing is off and reads the
        ''' current tuning. Then, once per second, it collects data, sets a new target, records
        ''' history, updates the status, publishes values, logs, and applies any pending settings.
        ''' </summary>
        Private Sub ThreadTaskTECCollect()
            finish = False
            Dim hmm As Boolean
            ' Switch eeprom programming off, just in case.
            hmm = digitec.GetEEPROMWRITEENABLE(digitec.eepromwriteenable)
            ' The write-enable flag is only written when the controller reports it on, which saves
            ' a write on every normal start.
            If digitec.eepromwriteenable <> 0 Then
                digitec.eepromwriteenable = 0
                hmm = digitec.SetEEPROMWRITEENABLE(digitec.eepromwriteenable)
            End If
            hmm = getconfiguration()

            Dim sw As New Stopwatch
            sw.Reset()

            ' running becomes True only after the initial configuration read has finished.
            running = True
            Do
                sw.Reset()
                sw.Start()
                ' While paused, no device calls are made, but the one-second timing and the finish
                ' check still run.
                If pause Then
                Else
                    updating = True
                    ' The return value is ignored. Only temperrors, worked out from the readings,
                    ' decides whether a new target is sent.
                    digitec.collectdata()

                    ' Set to next temperature setpoint?
                    If digitec.temperrors = 0 Then
                        ' calcsetto reads the ten newest history entries before updateprevious
                        ' adds this pass. updateprevious then stores the setto just worked out. If
                        ' any reading is out of range, the target is not resent and
                        ' settonudgecount does not advance.
                        If digitec.calcsetto() Then
                            digitec.SetFIXEDESIREDCONTROL(digitec.setto)
                        End If
                    End If

                    digitec.updateprevious()
                    digitec.calcstatus()

                    ' Update the values seen by other threads.
                    pol.temps(0) = CLng(digitec.tempdegc(0) * 100) / 100
                    ' Index 0 was rounded to two decimals on the line before, using CLng banker's
                    ' rounding (for example, 25.456 becomes 2545.6, then 2546, then 25.46). Index
                    ' 1 is passed on unrounded.
                    pol.temps(1) = digitec.tempdegc(1)

                    If globals.config.service.recordtempdata <> 0 Then
                        recordtempdatatocard()
                    End If

                    ' Allow offsets to be set. Done last to save multiple calls to GetEEPROMWRITEENABLE() function which may otherwise slow things down.
                    If setoffsets Then
                        ' setoffsets stays True after a failure, so the write is retried and an
                        ' error is logged on every pass until it succeeds.
                        If setconfiguration() Then
                            setoffsets = False
                        Else
                            globals.syslog.add(classsyslog.types.error, "Error occurred setting the TEC settings.")
                        End If
                    End If

                    updating = False
                End If

                ' Waits until one second after the pass began, checking finish every 50 ms. If a
                ' pass takes longer than a second, the next one starts at once.
                Do While (sw.ElapsedMilliseconds < 1000) And (finish = False)
                    System.Threading.Thread.Sleep(50)
                Loop
            Loop Until finish
            running = False
        End Sub

        ''' <summary>
        ''' Appends one CSV row per pass to an hourly file under a year, month and day folder tree,
        ''' creating the folders as needed. Every exception is swallowed, so logging never stops the
        ''' loop.
        ''' </summary>
        Private Sub recordtempdatatocard()
            Dim writeheader As Boolean = True
            Dim outstring As String
            Dim path As String = "\SDMemory\ADP600\User\Logs"

            Dim currentdatetime As DateTime = Now()
            ' Static in an instance method keeps this value per object, so the first row written
            ' after startup is preceded by a "Started up" line with the settings.
            Static controlchanged As Boolean = True

            Try
                If (Not System.IO.Directory.Exists(path)) Then
                    System.IO.Directory.CreateDirectory(path)
                End If
                path = path & "\" & "Temperature Control"
                If (Not System.IO.Directory.Exists(path)) Then
                    System.IO.Directory.CreateDirectory(path)
                End If
                path = path & "\" & currentdatetime.ToString("yyyy")
                If (Not System.IO.Directory.Exists(path)) Then
                    System.IO.Directory.CreateDirectory(path)
                End If
                path = path & "\" & currentdatetime.ToString("MM")
                If (Not System.IO.Directory.Exists(path)) Then
                    System.IO.Directory.CreateDirectory(path)
                End If
                path = path & "\" & currentdatetime.ToString("dd")
                If (Not System.IO.Directory.Exists(path)) Then
                    System.IO.Directory.CreateDirectory(path)
                End If

                ' The file name holds the hour (yyyyMMddHH), so a new file with its own header
                ' starts every hour.
                Dim filepath As String = path & "\" & currentdatetime.ToString("yyyyMMddHH") & " TempControl.csv"

                If System.IO.File.Exists(filepath) Then
                    writeheader = False
                End If

                ' Recording in progress. Save data
                Dim retries As Integer = 4
                ' Tries to open the file up to four times, 333 ms apart. If all four fail, an
                ' error is logged and this sample is skipped.
                Dim sw As System.IO.StreamWriter = Nothing
                Do
                    Try
                        sw = New System.IO.StreamWriter(filepath, True)
                    Catch ex As Exception
                        retries -= 1
                        If retries > 0 Then System.Threading.Thread.Sleep(333)
                    End Try
                Loop While sw Is Nothing And retries > 0

                If sw Is Nothing Then
                    globals.syslog.add(classsyslog.types.error, "Unable to write to file " & filepath & ".")
                    Exit Sub
                End If

                ' This runs before setconfiguration in the same pass. So a "Setup changed" line
                ' records the values about to be written, not confirmed ones, and it repeats each
                ' pass while a write keeps failing.
                If controlchanged Or setoffsets Then
                    controlchanged = False
                    If setoffsets Then
                        outstring = Now().ToString("dd/MM/yy HH:mm:ss") & ","
                        outstring &= "Setup changed,"
                    Else
                        outstring = Now().ToString("dd/MM/yy HH:mm:ss") & ","
                        outstring &= "Started up,"
                    End If
                    ' Writes the four pidconfig entries (proportion, integral, derivative,
                    ' deadband), then the two input offsets.
                    For i As Integer = 0 To 3
                        outstring &= digitec.pidconfig(i).ToString & ","
                    Next i
                    outstring &= digitec.input1offset.ToString & ","
                    outstring &= digitec.input2offset.ToString
                    sw.WriteLine(outstring)
                    sw.WriteLine("Time,TPCHAMBER,TPPROBE,status,setpoint,setto,settonudge,settonudgecount")
                ElseIf writeheader Then
                    sw.WriteLine("Time,TPCHAMBER,TPPROBE,status,setpoint,setto,settonudge,settonudgecount")
                End If

                ' TPCHAMBER comes from tempdegc(1) with two decimals, and TPPROBE from tempdegc(0)
                ' in the default format. The trailing comma adds an empty last field.
                With digitec
                    outstring = Now().ToString("dd/MM/yy HH:mm:ss") & ","
                    outstring &= .tempdegc(1).ToString("0.00") & ","
                    outstring &= .tempdegc(0).ToString & ","
                    outstring &= .status.ToString & ","
                    outstring &= .setpoint.ToString & ","
                    outstring &= .setto.ToString & ","
                    outstring &= .settonudge.ToString & ","
                    outstring &= .settonudgecount.ToString & ","
                    sw.WriteLine(outstring)
                End With
                sw.Close()
            Catch ex As Exception
            End Try
        End Sub
    End Class
#End Region
    Partial Public Class classDigiTEC
        Private Const TECADDRESS As Byte = &H0

        ''' <summary>
        ''' setpoint is the selected method's temperature in degrees C. status starts as notready.
        ''' </summary>
        Public status As statuses = statuses.notready
        Public setpoint As Single = 20
        ''' <summary>
        ''' The array has three elements, but only 0 and 1 are used. Index 1 is read from input 1
        ''' and logged as the chamber; index 0 is read from input 2 and logged as the probe. Both
        ''' hold -99 until the first read.
        ''' </summary>
        Public tempdegc(2) As Single
        Public temperrors As Integer = 0
        Public power, alarms As Integer
        Public output As Single
        ''' <summary>
        ''' setto is the controller target in hundredths of a degree C, kept between 500 and 4600 by
        ''' calcsetto.
        ''' </summary>
        Public setto As Integer
        ''' <summary>
        ''' settonudge is an accumulated correction in hundredths of a degree, capped at plus or
        ''' minus 1000. settonudgecount counts passes since the last check. It is set to -10 when
        ''' the setpoint changes, which gives 20 passes before the next nudge.
        ''' </summary>
        Public settonudge As Integer = 0, settonudgecount As Integer = 0
        ''' <summary>
        ''' A history counts as stable when the range of the last ten readings is under ticktol/2,
        ''' which is 0.1 °C by default.
        ''' </summary>
        Public ticktol As Single = 0.2

        Public input1offset As Single = 0
        Public input2offset As Single = 0
        Public pidconfig() As Single = New Single() {0, 0, 0, 0}
        Public Const PIDCONFIG_PROPORTION As Integer = 0, PIDCONFIG_INTEGRAL As Integer = 1, PIDCONFIG_DERIVATIVE As Integer = 2, PIDCONFIG_DEADBAND As Integer = 3
        Public eepromwriteenable As Integer
        Public heatmultiplier, coolmultiplier As Single

        ''' <summary>
        ''' Element 0 applies when the probe is above the target, and element 1 when it is at or
        ''' below it.
        ''' </summary>
        Public ptoffset() As Integer = New Integer() {-165, -165}
        Public ptaggr() As Integer = New Integer() {192, 192}
        ''' <summary>
        ''' The array is 4 by 241. Row 0 holds the probe, row 1 the chamber, and row 2 setto in
        ''' degrees C; column 0 is the newest. Only columns 0 to 239 are used.
        ''' </summary>
        Public previoustemps(3, 240) As Single
        ''' <summary>
        ''' The count is capped at 239.
        ''' </summary>
        Public noofprevioustemps As Integer = 0

        Public Sub New()
            status = statuses.notready
            tempdegc(1) = -99
            tempdegc(0) = -99
        End Sub

        ''' <summary>
        ''' Reads input 1, power, alarms, input 2 and output in order, stopping at the first
        ''' failure. It then marks out-of-range temperatures in temperrors: bit 0 for tempdegc(0)
        ''' and bit 1 for tempdegc(1), each outside -10 to 130. For example, a probe at 135 with the
        ''' chamber at 20 gives 1. The range check runs even after a failed read, using the older
        ''' values.
        ''' </summary>
        Public Function collectdata() As Boolean
            Dim hmm As Boolean = GetINPUT1(tempdegc(1))
            If hmm Then
                hmm = GetPOWEROFFON(power)
                If power <> 1 Then
                    ' POWER should be enabled by default.. so set it.
                    power = 1
                    ' Any power value other than 1 is written back as 1, so the output is
                    ' re-enabled on every pass where it is found off.
                    hmm = SetPOWERONOFF(power)
                End If
            End If
            If hmm Then hmm = GetALARMSTATUS(alarms)

            If hmm Then hmm = GetINPUT2(tempdegc(0))
            If hmm Then hmm = GetPOWEROUTPUT(output)

            ' Work out if any temp reading is too low or high.
            temperrors = 0
            ' The check uses Or rather than OrElse, so both comparisons are always evaluated; this
            ' has no effect here.
            For bit As Byte = 0 To 1
                If tempdegc(bit) < -10 Or tempdegc(bit) > 130 Then
                    temperrors += 1 << bit
                End If
            Next bit

            Return hmm
        End Function

        Public Sub updateprevious()
            ' End of array is further back in time.
            For i As Integer = 239 To 1 Step -1
                ' Shifts every row back one place, dropping column 239, before the new values go
                ' into column 0.
                previoustemps(0, i) = previoustemps(0, i - 1)
                previoustemps(1, i) = previoustemps(1, i - 1)
                previoustemps(2, i) = previoustemps(2, i - 1)
            Next
            previoustemps(0, 0) = tempdegc(0)
            previoustemps(1, 0) = tempdegc(1)
            ' Dividing the Integer by 100 gives a Double in degrees; for example, 2500 becomes 25.
            previoustemps(2, 0) = digitec.setto / 100
            If digitec.noofprevioustemps < 239 Then digitec.noofprevioustemps += 1
        End Sub

        Public Function calcsetto() As Boolean
            ' Works out the controller setpoint (in hundredths of a degree C) from the method's set temperature,
            ' the measured temperature, and the aggression and offset values held in the config database.
            ' Aggression scales the error, offset shifts the result.

            ' check if we have a sequence and if so of we are point to a step.
            If globals.methods.selected >= globals.methods.items.Count Then Return False

            ' error_ selects the aggression and offset element: 0 when the probe is above the
            ' target, 1 otherwise.
            Dim error_, setpointdact0, i As Integer
            ' settemp times 100 is converted to Integer by rounding; for example, 25.004 becomes
            ' 2500.
            Dim setpointd As Integer = globals.methods.items(globals.methods.selected).settemp * 100

            ' The Static initializer runs once per object. Later changes to the method's
            ' temperature set settonudgecount to -10, but they leave settonudge unchanged.
            Static lastsetpoint As Single = globals.methods.items(globals.methods.selected).settemp
            setpoint = globals.methods.items(globals.methods.selected).settemp
            If lastsetpoint <> setpoint Then
                ' Reset tec set values.
                settonudgecount = -10
            End If
            lastsetpoint = setpoint
            ' no current temp e.g. no valid method is loaded, or not updated yet.
            If tempdegc(0) < 3 Then Return False
            ' Constrain setpoint within reasonable bounds.
            If setpointd < 500 Then
                ' The target is clamped to 5.00 to 46.00 °C before any error is worked out.
                setpointd = 500            ' Minimum setpoint of 5C for control (otherwise power consumption goes way up).
            ElseIf setpointd > 4600 Then
                setpointd = 4600           ' Cell at 46C max
            End If

            ' Worked example: a target of 25 gives setpointd 2500. A probe at 24.00 gives 2400 -
            ' 2500 = -100, so error_ is 1.
            setpointdact0 = tempdegc(0) * 100 - setpointd
            If setpointdact0 > 0 Then
                error_ = 0
            Else
                error_ = 1
            End If

            ' Now aggression, effectively scaling the error to make the system more or less aggressive.
            setpointdact0 = CInt(setpointdact0 + digitec.ptaggr(error_) * setpointdact0 / 64)
            ' And then offset it..
            setto = setpointd - setpointdact0
            ' Continuing the example with ptaggr(1) = 192: -100 + 192 * -100 / 64 = -400. Then
            ' setto = 2500 + 400 = 2900, and adding ptoffset(1) = -165 gives 2735.
            setto = setto + digitec.ptoffset(error_)

            ' Gradually adjust based on the temperature stability and its difference from the set point.
            Dim stdata0(9), stdata1(9) As Single
            ' The chamber range and the probe range are tested separately, and both must be
            ' stable.
            Dim stddiff0, stddiff1 As Single
            ' A nudge is tried only when the count is exactly 10. If the readings are unstable
            ' then, the count stays at 10 and the check repeats on every pass. A successful nudge
            ' restarts the ten-pass wait.
            If settonudgecount = 10 Then   ' After settling..
                For i = 0 To 10 - 1
                    stdata0(i) = previoustemps(1, i)
                    stdata1(i) = previoustemps(0, i)
                Next
                stddiff0 = Math.Abs(stdata0.Max - stdata0.Min)
                stddiff1 = Math.Abs(stdata1.Max - stdata1.Min)
                If stddiff0 < ticktol / 2 And stddiff1 < ticktol / 2 Then
                    ' Doing something steadily and its all fairly stable.
                    ' Adjust temp based on its stability and difference from set point.
                    settonudge += setpointd - CInt(tempdegc(0) * 100)
                    ' For example, a probe steady at 24.90 against a target of 25.00 adds 2500 -
                    ' 2490 = 10 to settonudge on each stable check, until the cap is reached.
                    If settonudge < -1000 Then
                        settonudge = -1000
                    ElseIf settonudge > 1000 Then
                        settonudge = 1000
                    End If
                    settonudgecount = 0
                End If
            Else
                settonudgecount += 1
            End If

            ' The nudge is applied after aggression and offset, and the total is clamped again to
            ' 500 to 4600.
            setto += settonudge
            If setto < 500 Then
                setto = 500            ' Minimum setpoint of 5C for control (otherwise power consumption goes way up).
            ElseIf setto > 4600 Then
                setto = 4600           ' Cell at 46C max
            End If

            ' True tells the caller that setto holds a new target to send to the controller.
            Return True
        End Function

    End Class

End Module
