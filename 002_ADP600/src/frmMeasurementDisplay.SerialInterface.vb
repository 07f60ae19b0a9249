Partial Public Class frmMeasurementDisplay
    Inherits System.Windows.Forms.Form

#Region "Serial interface"


    ''' <summary>
    ''' Picks the transport from the port argument. A SerialPort is read directly. Any other value
    ''' is treated as a text code, where "TCP" selects the TCP reader and every other code selects
    ''' the USB reader. The SerialPort branch spins with no timeout or sleep until at least one byte
    ''' is buffered, so the calling thread blocks until the host sends something.
    ''' </summary>
    Public Function serialinterface_readbyte(ByRef port As Object) As Byte
        Dim p As System.IO.Ports.SerialPort
        Dim t As String
        If TypeOf port Is System.IO.Ports.SerialPort Then
            p = port
            Do
            Loop While p.BytesToRead = 0
            Return p.ReadByte
        Else
            t = port
            If t = "TCP" Then
                Return TCPReadByte()
            Else
                Return USBCommsReadByte()
            End If
        End If
    End Function
    ''' <summary>
    ''' Uses the same transport dispatch as serialinterface_readbyte. The text is sent exactly as
    ''' given, with no terminator added; callers that need a line end use serialinterface_writeline.
    ''' </summary>
    Public Sub serialinterface_write(ByRef port As Object, ByVal outstring As String)
        Dim p As System.IO.Ports.SerialPort
        Dim t As String
        If TypeOf port Is System.IO.Ports.SerialPort Then
            p = port
            p.Write(outstring)
        Else
            t = port
            If t = "TCP" Then
                TCPWrite(outstring)
            Else
                USBCommsWrite(outstring)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Appends CR LF, so every reply line the host receives ends in bytes 13 and 10.
    ''' </summary>
    Public Sub serialinterface_writeline(ByRef port As Object, ByVal outstring As String)
        serialinterface_write(port, outstring & vbCrLf)
    End Sub
    ''' <summary>
    ''' The value arrives as decimal text ended by CR, not as a binary byte, so this simply forwards
    ''' to the integer parser.
    ''' </summary>
    Public Sub serialinterface_inputbyte(ByRef port As Object, ByRef inshort As Integer)
        Call serialinterface_inputinteger(port, inshort)
    End Sub
    ''' <summary>
    ''' Like inputbyte, this forwards to the text-based integer parser, so a short is read as a
    ''' CR-terminated decimal line.
    ''' </summary>
    Public Sub serialinterface_inputshort(ByRef port As Object, ByRef inshort As Integer)
        Call serialinterface_inputinteger(port, inshort)
    End Sub
    ''' <summary>
    ''' Reads one CR-terminated line and converts it with Convert.ToInt32. Any conversion failure
    ''' yields 0, so "42" gives 42 while "4.2", "abc" or an empty line all give 0. A genuine zero
    ''' and a bad line cannot be told apart.
    ''' </summary>
    Public Sub serialinterface_inputinteger(ByRef port As Object, ByRef ininteger As Integer)
        Dim s As String = ""
        Call serialinterface_inputstring(port, s)
        Try
            ininteger = Convert.ToInt32(s)
        Catch ex As Exception

            ininteger = 0
        End Try
    End Sub
    ''' <summary>
    ''' Reads one CR-terminated line and converts it to Single with Convert.ToSingle, which follows
    ''' the current culture's decimal separator. Any conversion failure, including an empty line,
    ''' sets the value to 0.
    ''' </summary>
    Public Sub serialinterface_inputsingle(ByRef port As Object, ByRef insingle As Single)
        Dim s As String = ""
        Call serialinterface_inputstring(port, s)
        Try
            insingle = Convert.ToSingle(s)
        Catch ex As Exception
            insingle = 0
        End Try
    End Sub
    ''' <summary>
    ''' Reads one CR-terminated line and converts it to Double with the same culture-dependent
    ''' parsing as inputsingle. Any failure sets the value to 0.
    ''' </summary>
    Public Sub serialinterface_inputdouble(ByRef port As Object, ByRef indouble As Double)
        Dim s As String = ""
        Call serialinterface_inputstring(port, s)
        Try
            indouble = Convert.ToDouble(s)
        Catch ex As Exception
            indouble = 0
        End Try
    End Sub
    ''' <summary>
    ''' Collects bytes until a CR (13) arrives, maps each byte to a character with Chr, and leaves
    ''' the CR out of the result. There is no timeout while waiting for the CR. After the CR it
    ''' waits a fixed 100 ms and then reads and discards at most one more byte, typically the LF of
    ''' a CR LF pair. Any further bytes stay buffered for the next read, and each call costs at
    ''' least 100 ms.
    ''' </summary>
    Public Sub serialinterface_inputstring(ByRef port As Object, ByRef instring As String)
        Dim ch As Byte
        Dim p As System.IO.Ports.SerialPort
        Dim t As String
        Dim timer As New Stopwatch

        ' The caller's variable is cleared first, so a previous value never carries over into the
        ' new line.
        instring = ""
        If TypeOf port Is System.IO.Ports.SerialPort Then
            p = port
            Do
                If p.BytesToRead <> 0 Then ' if character exists 
                    ch = p.ReadByte() ' read it 
                    If ch <> &HD Then instring = instring & Chr(ch) ' if it equals CR then loop exit without concantenating
                    If ch = &HD Then Exit Do
                End If ' else loop
            Loop

            ' This wait always runs for the full 100 ms, even if the trailing byte has already
            ' arrived.
            timer.Reset()
            timer.Start()
            Do 'loop until ch<>cr or until a certain amount of time has elapsed
            Loop Until timer.ElapsedMilliseconds > 100
            ' The byte read here goes into ch and is never used; the read only removes it from the
            ' buffer.
            If p.BytesToRead > 0 Then ch = p.ReadByte() ' read it 
        Else
            ' The TCP and USB branches repeat the serial logic using that transport's availability
            ' check and byte reader.
            t = port
            If t = "TCP" Then
                Do
                    If TCPDataAvailable() Then
                        ch = TCPReadByte() ' read it 
                        If ch <> &HD Then instring = instring & Chr(ch) ' if it equals CR then loop exit without concantenating
                        If ch = &HD Then Exit Do
                    End If ' else loop
                Loop

                timer.Reset()
                timer.Start()
                Do 'loop until ch<>cr or until a certain amount of time has elapsed
                Loop Until timer.ElapsedMilliseconds > 100
                If TCPDataAvailable() Then ch = TCPReadByte() ' read it 
            Else
                Do
                    If USBCommsDataAvailable() Then
                        ch = USBCommsReadByte() ' read it 
                        If ch <> &HD Then instring = instring & Chr(ch) ' if it equals CR then loop exit without concantenating
                        If ch = &HD Then Exit Do
                    End If ' else loop
                Loop

                timer.Reset()
                timer.Start()
                Do 'loop until ch<>cr or until a certain amount of time has elapsed
                Loop Until timer.ElapsedMilliseconds > 100
                If USBCommsDataAvailable() Then ch = USBCommsReadByte() ' read it 

            End If

        End If
    End Sub
    ''' <summary>
    ''' Makes control characters visible by replacing each character below code 32 with its decimal
    ''' code in brackets. For example, "12.3" followed by CR LF becomes "12.3[13][10]". An empty
    ''' input returns "[null]", and so does Nothing, because VB's string equality treats Nothing as
    ''' "".
    ''' </summary>
    Public Function easyreadstring(ByVal indata As String) As String
        Dim ch As String
        Dim i As Integer

        easyreadstring = ""
        If indata <> "" Then
            For i = 0 To indata.Length - 1
                ch = indata.Substring(i, 1)
                If Asc(ch) < 32 Then
                    easyreadstring = easyreadstring & "[" & Asc(ch).ToString & "]"
                Else
                    easyreadstring = easyreadstring & ch
                End If
            Next i
        Else
            easyreadstring = "[null]"
        End If
    End Function
    ''' <summary>
    ''' Performs a non-blocking check of whether a byte is waiting on the chosen transport. If port
    ''' is neither a SerialPort nor a String, no Return is reached and the function returns the
    ''' Boolean default, False.
    ''' </summary>
    Public Function serialinterface_dataavailable(ByRef port As Object) As Boolean
        Dim p As System.IO.Ports.SerialPort
        Dim t As String
        If TypeOf port Is System.IO.Ports.SerialPort Then
            p = port
            Return p.BytesToRead <> 0
        ElseIf TypeOf port Is String Then
            t = port
            If t = "TCP" Then
                Return TCPDataAvailable()
            Else
                Return USBCommsDataAvailable()
            End If
        End If
    End Function
    ''' <summary>
    ''' Runs a host command session. It reads one command byte, answers it through the Select Case,
    ''' then waits up to 1000 ms for another byte. The session ends as soon as that wait finds
    ''' nothing buffered. For TCP, the server timeout timer is switched off for the whole session
    ''' and switched back on afterwards.
    ''' </summary>
    Public Sub serialinterface(ByRef port As Object)
        ' port Is textcode as string Or serialport
        Dim ch As Integer
        ' Set only when case 4 closes the TCP connection. Once set, the 1000 ms wait is skipped,
        ' so the loop ends unless data is already buffered.
        Dim error_handling As Boolean = False
        Dim readno As Integer
        Dim readmax As Long
        Dim datatimer As New Stopwatch
        Dim reading As String = ""
        Dim outstring As String = ""
        Dim t As String = ""
        ' Stays True until the popup has been drawn once, so the popup is drawn only for the first
        ' qualifying byte of a session.
        Dim displaysignexecuting As Boolean = True

        ' The timeout timer is disabled while the session is active.
        If TypeOf port Is String Then
            t = port
            If t = "TCP" Then
                tcpservertimertimeout.Enabled = False
                tcpservertimertimeoutenabled = False
            End If
        End If

        Do
            ch = serialinterface_readbyte(port)

            ' Byte 17 never triggers the popup; any other command byte does.
            If ch <> 17 Then
                If displaysignexecuting = True Then
                    picPopup.Visible = True
                    If TypeOf port Is System.IO.Ports.SerialPort Then
                        drawPopupPicBox(picPopup, lang.names(113), ftmenubutton)
                    Else
                        t = port
                        If t = "TCP" Then
                            drawPopupPicBox(picPopup, lang.names(223) & " " & lang.names(113), ftmenubutton)
                        Else
                            drawPopupPicBox(picPopup, lang.names(215) & " " & lang.names(113), ftmenubutton)
                        End If
                    End If
                    displaysignexecuting = False
                End If
            End If

            Select Case ch
                ' Brackets a transparent pass-through to the instrument between two marker lines.
                ' polbypass returns only after the host sends byte 2 again.
                Case 2 ' terminal option
                    serialinterface_writeline(port, ">Terminal On>")

                    polbypass(port)
                    serialinterface_writeline(port, "<Terminal Off<")

                ' Closes the stream before the client and clears both references. If no client is
                ' open, nothing is sent back.
                Case 4 ' reset tcp connection if one is open
                    If IsNothing(mytcpclient) = False Then
                        serialinterface_writeline(port, "Closing.")
                        mytcpstream.Close()
                        mytcpstream = Nothing
                        mytcpclient.Close()
                        mytcpclient = Nothing
                        error_handling = True
                    End If
                ' A measurement is taken only when optics.autozero is 0. Otherwise the host is
                ' told "not ready".
                Case 13 ' measurement request from serial port
                    ' read the current result detail and return the results

                    ' DigiPol stops responding to serial commands while it reading in,
                    ' so wait for it to respond or give an appropriate text reply
                    If optics.autozero = 0 Then
                        ' A new reading may start only if the full-read thread is idle or has
                        ' already reached ready, and the handle is nonzero. Otherwise the host
                        ' gets "reading in progress".
                        If ((digipolfullread.stage = classThreadFullRead.stages.idle Or digipolfullread.stage >= classThreadFullRead.stages.ready) And ftdi_pol_handle <> 0) Then 'ftdi_pol_handle=0 during update routine

                            'start GetReading
                            result.clear()
                            ' Starts the read, then busy-waits on this thread until the stage
                            ' reaches ready. The reply below therefore always reports the fresh
                            ' result.
                            digipolfullread.Start(classThreadFullRead.readtypes.measurement, False)
                            drawMeasurement()
                            Do Until digipolfullread.stage >= classThreadFullRead.stages.ready
                            Loop

                            'write result
                            variabledisplay(result.average.reading, result.average.numformat, reading)
                            ' The degree sign in the scale id is replaced with an apostrophe, and
                            ' the temperature is suffixed 'C, so the reply avoids the degree
                            ' character. The OD field is always the literal "-.-od".
                            outstring = reading & " Ok " & scales.returnid(result.method.scale).Replace("°", "'") & " " & tcs.returnid(result.method.tc) & " -.-od " & result.average.temp(0).ToString(result.method.resoltempstring) & "'C"
                            serialinterface_writeline(port, outstring)
                        Else
                            serialinterface_writeline(port, "reading in progress")
                        End If
                    Else
                        serialinterface_writeline(port, "not ready")
                    End If
                ' Writes "1" on its own line, then the result's serial text as returned, with no
                ' terminator added here.
                Case 15 ' scp option
                    '1st byte indicates if other info is to be downloaded
                    serialinterface_writeline(port, "1")
                    serialinterface_write(port, result.outputresulttoserial)

                ' Reads one more byte. The character "2" sends the serial number from index 0,
                ' while any other byte sends it from index 2, dropping the first two characters.
                ' For example, "AB1234" becomes "1234". On that path the serial number must be at
                ' least two characters long for Substring not to throw.
                Case 18 ' dp option
                    ch = serialinterface_readbyte(port)
                    If Chr(ch) = "2" Then ' serial cable
                        ch = 0
                    Else ' serial port via usb
                        ch = 2
                    End If
                    serialinterface_writeline(port, " " & software.appcode & " " & instrument.model & " No." & instrument.serialno.Substring(ch))
                ' A second byte selects the sub-command. "N", "T" and "W" in either case are
                ' matched but produce no reply.
                Case 27 ' dn option

                    ch = serialinterface_readbyte(port) ' read 2nd acknowledge character
                    Select Case Chr(ch)
                        Case "N", "n" ' note
                        Case "T", "t" ' result
                        Case "W", "w" ' wfc array
                        ' Sends the saved-result count as a line, then one result at a time. After
                        ' each result it waits for one host byte: "1" (49) continues and any other
                        ' byte stops early. Records are loaded from index readno - 1, so a count
                        ' of 3 loads indexes 0, 1 and 2. A count of 0 ends the loop before any
                        ' record is sent or any acknowledgement is awaited.
                        Case Chr(19) ' download all the saved results

                            'count results
                            readmax = result.noofsavedresults(False, "", "")
                            serialinterface_writeline(port, readmax.ToString)

                            ' read in results
                            ch = 49
                            readno = 1
                            Dim tempres As New classresult
                            Do Until readno > readmax Or ch <> 49
                                tempres.loadfromdatabase((readno - 1), True, False)

                                outstring = tempres.outputresulttoserial
                                outstring = outstring.Replace("°", "'")
                                ' Degree signs are replaced with apostrophes before sending, as in
                                ' the measurement reply.
                                serialinterface_write(port, outstring)
                                ch = serialinterface_readbyte(port)
                                readno = readno + 1
                            Loop

                            SQL.DB_Open(False, "", "")
                            syslog.add(classsyslog.types.information, "Saved results downloaded.")

                        ' "1" is written before clearing and "1" plus CR LF after, so the host
                        ' sees "11" followed by a line end when the clear completes.
                        Case Chr(20) ' clear saved result
                            serialinterface_write(port, "1")
                            result.clearall()
                            serialinterface_writeline(port, "1")
                            syslog.add(classsyslog.types.information, "Saved result cleared.")

                        ' Uses the same handshake as the saved-result download, but indexes from
                        ' 0. Each entry is sent as five CR LF lines: the type number, date, time,
                        ' user name and text.
                        Case Chr(21) ' download event log
                            'count results
                            readmax = syslog.count()
                            serialinterface_writeline(port, readmax.ToString)

                            ' read in results
                            ch = 49
                            readno = 0
                            ' The condition is tested before the first load, so an empty log sends
                            ' only the "0" count line.
                            Do While readno < readmax And ch = 49
                                syslog.load(readno, True)

                                outstring = Convert.ToByte(syslog.type).ToString & vbCrLf
                                outstring = outstring & syslog.datestr & vbCrLf
                                outstring = outstring & syslog.timestr & vbCrLf
                                outstring = outstring & syslog.username & vbCrLf
                                outstring = outstring & syslog.text & vbCrLf
                                outstring = outstring.Replace("°", "'")
                                serialinterface_write(port, outstring)
                                ch = serialinterface_readbyte(port)
                                readno = readno + 1
                            Loop
                            ' This log entry is added after the count was sent, so it is not part
                            ' of this download.
                            syslog.add(classsyslog.types.information, "System log downloaded.")

                        ' Acknowledges with the same "1" before and "1" line after as the
                        ' saved-result clear.
                        Case Chr(22) ' clear all event log entries
                            serialinterface_write(port, "1")
                            syslog.clear()
                            serialinterface_writeline(port, "1")
                            syslog.add(classsyslog.types.information, "System log cleared.")

                    End Select

                ' Reports whatever the current result holds and does not start a new reading. The
                ' fields are comma-separated, the reading has exactly two decimals, and the OD
                ' field is fixed at "0.0". Unlike case 13, degree signs are not replaced here.
                Case 82, 114 ' sr option

                    serialinterface_writeline(port, result.average.reading.ToString("0.00") & ",Ok," & scales.returnid(result.method.scale) & "," & tcs.returnid(result.method.tc) & ",0.0," & result.average.temp(0).ToString(result.method.resoltempstring))
                ' C, D, K, S, T and byte 21 are matched in both cases where listed, but send no
                ' reply.
                Case 67, 99 ' cw option
                Case 68, 100 ' drift option
                ' H or h prints the command help text, one line per writeline.
                Case 72, 104
                    serialinterface_writeline(port, instrument.model & " Serial Command Help")
                    serialinterface_writeline(port, "Chr    ASCII  Description")
                    serialinterface_writeline(port, "-----  -----  -------------------------------------------------------------")
                    serialinterface_writeline(port, " ^M    13     Outputs a measurement string.")
                    serialinterface_writeline(port, "                Format: READING STABILITY SCALEID TCID ODod TEMP'C")
                    serialinterface_writeline(port, " ^R+1  18+49  Outputs the instruments details.")
                    serialinterface_writeline(port, "                Format:  SOFTWAREVERSION MODELNAME No.SERIALNO")
                    serialinterface_writeline(port, " ^R+2  18+50  Outputs the instruments details (with serial prefix).")
                    serialinterface_writeline(port, "                Format:  SOFTWAREVERSION MODELNAME No.PFSERIALNO")
                    serialinterface_writeline(port, " ^U    21     Saves settings to non-volatile memory.")
                    serialinterface_writeline(port, " C+S   67+83  Spans the instrument, enter the aim value when prompted.")
                    serialinterface_writeline(port, " C+Z   67+90  Zeros the instrument.")
                    serialinterface_writeline(port, " D     68     Selects the remote driftrun function, enter an interval when")
                    serialinterface_writeline(port, "              prompted in seconds.")
                    serialinterface_writeline(port, "                Format: READING, STABILITY, SCALEID, TCID, OD, TEMP")
                    serialinterface_writeline(port, " R     82     Outputs a measurement string in CSV format.")
                    serialinterface_writeline(port, "                Format: READING, STABILITY, SCALEID, TCID, OD, TEMP")
                    serialinterface_writeline(port, " S     83     Selects the reading scale.")
                    serialinterface_writeline(port, "                1 = degree angular ('a), and 2 = degree sugar ('z)")
                    serialinterface_writeline(port, " T     84     Selects the temperature compensation mode (TC).")
                    serialinterface_writeline(port, "                1 = none (nc), 2 = sugar (sc), and 3 = quartz (qc)")
                    serialinterface_writeline(port, "")

                Case 75, 107 'TC command
                Case 83, 115
                Case 84, 116
                Case 21
            End Select

            ' Waits up to one second for a follow-up command. If none arrives, the Loop While test
            ' ends the session.
            If error_handling = False Then
                datatimer.Reset()
                datatimer.Start()
                Do Until serialinterface_dataavailable(port) Or datatimer.ElapsedMilliseconds >= 1000
                Loop
                datatimer.Stop()
            End If

        Loop While serialinterface_dataavailable(port)

        ' The TCP timeout timer is restored at session end.
        If TypeOf port Is String Then
            t = port
            If t = "TCP" Then
                tcpservertimertimeout.Enabled = True
                tcpservertimertimeoutenabled = True
            End If
        End If

        ' Hides the busy popup, clears any queued mouse input, then blanks the display state and
        ' repaints.
        picPopup.Visible = False
        Call FlushMouseMessages()

        ondisplay = ondisplayopts.blank
        Refresh()




    End Sub
#End Region

    ''' <summary>
    ''' Both mouse press and mouse release call kickScreensaverTimer.
    ''' </summary>
    Private Sub frmMeasurementDisplay_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        kickScreensaverTimer()
    End Sub

    Private Sub frmMeasurementDisplay_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        kickScreensaverTimer()
    End Sub

#Region "Serial polarimeter bypass"
    ''' <summary>
    ''' Fills the settings band, which starts at y 238 across the 480-px width. When the reading is
    ''' not expanded, the band is 92 px tall and carries labels and values. When expanded, it is a
    ''' 272 px band with no text. Label rows are spaced 31 px apart.
    ''' </summary>
    Private Sub frmMeasurementDisplay_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' paints background and display switch on off.
        ' (frmMain also draws the settings buttons, display switch, and navigate buttons when triggered by the display switch)

        Dim g As Graphics = e.Graphics
        Dim t As String = ""
        Dim c As Color = settingsareabackcolour()

        '
        ' draw settings area
        '
        If readingexpanded = False Then
            Using b As New SolidBrush(c)
                g.FillRectangle(b, 0, 238, 480, 92)
            End Using

            ' With usemethods at 0, one value is drawn on the left and the labels are
            ' right-aligned in 218 px boxes at y 349, 380, 411 and 442, followed by the mode icon.
            If methods.usemethods = 0 Then

                t = lang.names(245)
                ' The width limit is 218 minus the width of the label text, so the value and its
                ' label share the same 218 px box.
                trimstring(g, ftmenuvalue, t, "...", 218 - stringwidth(lang.names(50) & ":", ftmenuvalue, g))
                g.DrawString(t, ftmenuvalue, sbtextonform, 16, 349) '359 short
                DrawStringRightAlign(g, lang.names(50) & ":", ftmenuvalue, sbtextonform, New RectangleF(16, 349, 218, 30)) '349
                DrawStringRightAlign(g, lang.names(90), ftmenuvalue, sbtextonform, New RectangleF(16, 380, 218, 30))
                DrawStringRightAlign(g, lang.names(243), ftmenuvalue, sbtextonform, New RectangleF(16, 411, 218, 30))
                DrawStringRightAlign(g, lang.names(244), ftmenuvalue, sbtextonform, New RectangleF(16, 442, 218, 30))

                g.DrawImage(My.Resources.smallmodeicon, 215, 473)

            Else
                ' With methods in use, five labels are drawn at x 248 from y 352 to 476, and their
                ' values are drawn at x 338 below.
                t = lang.names(102)
                trimstring(g, ftmenuvalue, t, "...", 218 - stringwidth(t, ftmenuvalue, g))
                g.DrawString(t, ftmenuvalue, sbtextonform, 248, 352)

                t = lang.names(90)
                trimstring(g, ftmenuvalue, t, "...", 218 - stringwidth(t, ftmenuvalue, g))
                g.DrawString(t, ftmenuvalue, sbtextonform, 248, 383) '359 short

                t = lang.names(243)
                trimstring(g, ftmenuvalue, t, "...", 218 - stringwidth(t, ftmenuvalue, g))
                g.DrawString(t, ftmenuvalue, sbtextonform, 248, 414)

                t = lang.names(244)
                trimstring(g, ftmenuvalue, t, "...", 218 - stringwidth(t, ftmenuvalue, g))
                g.DrawString(t, ftmenuvalue, sbtextonform, 248, 445)

                t = lang.names(235) & ":"
                trimstring(g, ftmenuvalue, t, "...", 218 - stringwidth(t, ftmenuvalue, g))
                g.DrawString(t, ftmenuvalue, sbtextonform, 248, 476)
            End If
            '
            ' draw settings data
            ' 

            If methods.usemethods <> 0 Then
                Dim m As classmethods.classmethod
                Dim scale As String
                Dim tc As String
                Dim temperature As String
                Dim name As String
                Dim wavelength As String
                Dim scans As String
                Dim maxwidth As Integer, xc As Integer

                ' A result with saved equal to 0 or 3 displays the currently selected method's
                ' settings. Any other value shows the method stored with the result.
                If result.saved = 0 Or result.saved = 3 Then
                    m = methods.selectedmethod
                Else
                    m = result.method
                End If
                scale = m.scale
                tc = m.tc
                temperature = m.settemp.ToString("0.0")
                name = m.name
                wavelength = m.wavelength.ToString
                scans = m.scans.ToString

                ' For the "zero" and "span" methods, temperature, wavelength and scans are shown
                ' as "-".
                If name = "zero" Or name = "span" Then
                    temperature = "-"
                    wavelength = "-"
                    scans = "-"
                End If


                ' The values start at x 338, leaving 480 - 338 - 8 = 134 px, which keeps an 8 px
                ' right margin. Only the scale and tc strings are trimmed to this width.
                xc = 338
                maxwidth = 480 - xc - 8
                trimstring(g, ftmenuwesternvalue, scale, ".", maxwidth)
                g.DrawString(scale, ftmenuwesternvalue, sbtextonform, xc, 352) '359 short
                trimstring(g, ftmenuwesternvalue, tc, ".", maxwidth)
                g.DrawString(tc, ftmenuwesternvalue, sbtextonform, xc, 383)
                g.DrawString(temperature, ftmenuwesternvalue, sbtextonform, xc, 414)
                g.DrawString(wavelength, ftmenuwesternvalue, sbtextonform, xc, 445)
                g.DrawString(scans, ftmenuwesternvalue, sbtextonform, xc, 476)
            End If


        Else
            '
            ' draw settings background
            ' 
            Using b As New SolidBrush(c)
                g.FillRectangle(b, 0, 238, 480, 272)
            End Using
        End If

    End Sub
    ''' <summary>
    ''' Relays bytes in both directions between the host port and the instrument. It forwards at
    ''' most one host byte and returns at most one instrument byte per pass, and polls without
    ''' sleeping. It exits after the host sends byte 2, but that byte has already been written to
    ''' the instrument before the loop test.
    ''' </summary>
    Public Sub polbypass(ByRef port As Object)
        Dim readno As Integer = 0
        Dim ch As Byte

        Do
            If serialinterface_dataavailable(port) Then
                ch = serialinterface_readbyte(port)
                digipol.commwrite(Chr(ch))
            End If
            ' readno is passed by reference and is tested after this call to decide whether an
            ' instrument byte is read.
            digipol.commdatatoread(readno)
            If readno <> 0 Then
                ' A two-element array is passed to commreadbyte, but only element 0 is sent to the
                ' host.
                Dim bytes(1) As Byte
                digipol.commreadbyte(bytes)
                serialinterface_write(port, Chr(bytes(0)))

            End If
        Loop Until ch = 2

    End Sub
#End Region

End Class
