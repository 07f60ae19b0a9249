' Runs a polarimeter measurement on a background thread: it sends a bracketed [M command over the
' FTDI D2XX handle, reads the reply one byte at a time, and builds frames between a '<' or '[' and
' a matching '>' or ']'. Each frame's first character selects its handling: 'n' stores one
' position/value pair for the current scan, 'm' closes a scan and turns its pairs into an angle
' through calcdega, 't' ends the run and copies the readings into result, and 'e' or 'E' carry
' errors. calcdega either fits a quadratic through polycalc or, by default, averages the midpoints
' of equal-height points on both sides of the lowest sample. findlowestvalue, validatedata,
' interpolate and StdDev support that default path. Progress and outcome reach other code through
' the public status and errors fields and the shared module-level counters and arrays.
Imports System.Threading
Imports System.Math
Imports ADP600.globals

Partial Public Module modpolarimeter

    Partial Public Class classThreadPolChangeWaveLen
        ''' <summary>
        ''' Moves stepper 1 to the position of the selected filter. Only when that move succeeds
        ''' does it record the filter's wavelength in digipol.lastwavelen and call digipol.Rest. The
        ''' function then returns Rest's result, so True means both calls succeeded.
        ''' </summary>
        Public Function ChangeWaveLen() As Boolean
            status = STATUSES.waitforfilter
            ChangeWaveLen = digipol.StepperMove(1, digipol.filters.items(digipol.filters.selected).position)
            If ChangeWaveLen Then
                digipol.lastwavelen = digipol.filters.items(digipol.filters.selected).wavelength
                Dim reply As String = ""
                ChangeWaveLen = digipol.Rest(reply)
            End If
        End Function

        ''' <summary>
        ''' Steps for a filter change and a sequence of waits. Of these, only waitforfilter is set
        ''' by the code shown.
        ''' </summary>
        Public Enum STATUSES As Byte
            idle
            waitforfilter
            waitforq00
            waitford00
            waitford01
            waitforq01
            waitforh
            waitforq02
            waitford02
            waitford03
            waitforq03
            finished
        End Enum
    End Class

    ''' <summary>
    ''' Holds the parameters of one measurement run and the worker that carries it out. Both start
    ''' overloads and setonly write the same fields, and ThreadTaskMeasure reads them when it builds
    ''' each [M command.
    ''' </summary>
    Public Class classThreadPolMeasure
        ''' <summary>
        ''' Written by the worker thread as the run advances. The ordering matters because the
        ''' worker compares it with &lt; collecting. A run ends at finished, cancelled or failed.
        ''' </summary>
        Public status As STATUSES
        Public filterindex As Byte
        ''' <summary>
        ''' Number of scans requested, and the upper bound for scani. datapointcount is reset
        ''' between scans only while scani &lt; scann.
        ''' </summary>
        Public scann As Integer = 1
        ''' <summary>
        ''' Index of the scan now being filled. It is the first index into datapoints and datam and
        ''' goes up by one on each 'm' frame.
        ''' </summary>
        Public scani As Integer = 0
        ''' <summary>
        ''' Sent as the second number of the [M command.
        ''' </summary>
        Public steps As Integer = 300
        Public stepavg As Integer = 1
        ''' <summary>
        ''' spare4 and spare5, like acwblock, cwblock and backlash below, are passed into the [M
        ''' command unchanged, in the order of their fields.
        ''' </summary>
        Public spare4 As Integer = 0
        Public spare5 As Integer = 0
        Public acwblock As Integer = 50
        Public cwblock As Integer = 30
        Public backlash As Integer = 100
        ''' <summary>
        ''' Copied onto newrip.readtype and passed to reading.calcreading for every scan.
        ''' </summary>
        Public readtype As readtypes
        ''' <summary>
        ''' When True, frmMeasDisp.UpdateSource is called after each scan, unless the run has
        ''' already failed.
        ''' </summary>
        Public updatesource As Boolean
        ''' <summary>
        ''' Cleared at the start of each pass. It builds up 'e' frame text, or holds the one message
        ''' that ended the run.
        ''' </summary>
        Public errors As String = ""
        Public phase As Double
        ''' <summary>
        ''' Reset to False at the start of each pass. Setting it, or digipolfullread.cancel, makes
        ''' the worker send a single ESC byte to the sensor.
        ''' </summary>
        Public cancel As Boolean

        ''' <summary>
        ''' Starts a run with whatever field values are already set, for example after setonly.
        ''' </summary>
        Public Sub start()
            Dim t7 As New Thread(AddressOf ThreadTaskMeasure)
            t7.IsBackground = True
            status = STATUSES.idle
            t7.Start()
        End Sub

        ''' <summary>
        ''' Copies every parameter into its field before the thread starts, so the worker sees them
        ''' all from its first command.
        ''' </summary>
        Public Sub start(ByVal _scann As Integer, ByVal _steps As Integer, ByVal _stepavg As Integer, ByVal _spare4 As Integer, ByVal _spare5 As Integer, ByVal _acwblock As Integer, ByVal _cwblock As Integer, ByVal _backlash As Integer, ByVal _updatesource As Boolean, ByVal _readtype As readtypes)
            Dim t7 As New Thread(AddressOf ThreadTaskMeasure)
            t7.IsBackground = True
            status = STATUSES.idle
            scann = _scann
            steps = _steps
            stepavg = _stepavg
            spare4 = _spare4
            spare5 = _spare5
            acwblock = _acwblock
            cwblock = _cwblock
            backlash = _backlash
            updatesource = _updatesource
            readtype = _readtype
            steps = _steps
            t7.Start()
        End Sub

        ''' <summary>
        ''' Same field assignments as the start overload, but no thread is started.
        ''' </summary>
        Public Sub setonly(ByVal _scann As Integer, ByVal _steps As Integer, ByVal _stepavg As Integer, ByVal _spare4 As Integer, ByVal _spare5 As Integer, ByVal _acwblock As Integer, ByVal _cwblock As Integer, ByVal _backlash As Integer, ByVal _updatesource As Boolean, ByVal _readtype As readtypes)
            scann = _scann
            steps = _steps
            stepavg = _stepavg
            spare4 = _spare4
            spare5 = _spare5
            acwblock = _acwblock
            cwblock = _cwblock
            backlash = _backlash
            updatesource = _updatesource
            readtype = _readtype
            steps = _steps
        End Sub

        ''' <summary>
        ''' Worker body. The outer loop repeats the whole measurement only when repeatscan is set.
        ''' The inner loop reads one byte per pass until the status becomes finished, cancelled or
        ''' failed, or until repeatscan is set.
        ''' </summary>
        Public Sub ThreadTaskMeasure()
            Dim i As Integer = 0
            Dim ftstatus As D2XX_mod.FT_STATUS
            Dim ftdata(1) As Byte
            Dim datacurr As String = ""
            Dim value As Integer = 0
            Dim datatype As Char
            Dim ftbytes As Integer = 0
            Dim reading As classresult.classreading
            ' Set when any scan's angle calculation fails. A later 't' or stop reply then counts
            ' as a failure.
            Dim calcfailed As Boolean = False
            ' Declared outside the outer loop, so at most one Rest-and-repeat happens per thread
            ' run.
            Dim errorlineshown As Boolean = False
            Dim repeatscan As Boolean = False
            ' Records that an ESC byte has been sent. It is never reset, so only one ESC is sent
            ' for the whole thread run, repeats included.
            Dim ins As Boolean = False
            ' A begin token discards anything gathered so far. An end token triggers frame
            ' parsing.
            Dim begintokens() As Byte = {Asc("<"), Asc("[")}
            Dim endtokens() As Byte = {Asc(">"), Asc("]")}
            Dim checktime As New Stopwatch
            Dim polversion As String = ""
            Dim split() As String = {}
            Dim split2() As String = {}
            Dim cmd As String
            Dim rxtxcount As Long

            ' Starts as an empty reading so that recordmeasuredata has an object, even if a 't'
            ' frame arrives before any 'm' frame.
            reading = New classresult.classreading
            result.detectionparamters = ""
            Do
                repeatscan = False
                cancel = False
                ' A fresh result holder for this pass, built from the selected method and the
                ' current result's constants, batch and user. Readings go into it, and it is
                ' copied into result only on success.
                newrip = New classresult(methods.items(methods.selected), result.eqconsts, result.batch, result.user)
                newrip.readtype = readtype
                ' With the default fields this gives "[M1 300 1 0 0 50 30 100]".
                cmd = "[M" + scann.ToString + " " + steps.ToString + " " + stepavg.ToString + " " + spare4.ToString + " " + spare5.ToString + " " + acwblock.ToString + " " + cwblock.ToString + " " + backlash.ToString + "]"
                Dim TxData() As Byte = System.Text.Encoding.ASCII.GetBytes(cmd)

                status = STATUSES.idle
                errors = ""
                ' measurederrors is a shared counter of 'e' frames and is cleared at each pass.
                measurederrors = 0

                'purge the buffers for bluetooth reciever
                Thread.Sleep(250)
                ftstatus = D2XX_mod.FT_Purge(ftdi_pol_handle, D2XX_mod.FT_PURGE_.FT_PURGE_TX Or D2XX_mod.FT_PURGE_.FT_PURGE_RX)

                'flush the bluetooth buffer
                If Not digipol.GetVersion(polversion) Then
                    msgpopup.showdialogicons("System Message", "Instrument was unable to establish communication with the sensor.", "OK", 9, False, False, False, 25, 0, 0, 0)
                    errors = "Error - Sensor failed to respond."
                    status = STATUSES.failed
                    ' Exit Sub leaves the whole thread. No repeat takes place, even when
                    ' repeatscan was set earlier.
                    Exit Sub
                End If
                Thread.Sleep(250)
                ftstatus = D2XX_mod.FT_WriteStream(ftdi_pol_handle, TxData, TxData.Length, rxtxcount) 'write [M command
                ' datapointcount and scani index the shared datapoints array and restart from zero
                ' for each pass.
                datapointcount = 0
                scani = 0
                status = STATUSES.waitingdata

                'wait for a return character...
                Do
                    ' Sent once per run. A calculation failure sets digipolfullread.cancel, so it
                    ' also reaches this point.
                    If (digipolfullread.cancel Or cancel) And Not ins Then
                        TxData = New Byte() {27}
                        D2XX_mod.FT_Write(ftdi_pol_handle, TxData, 1, rxtxcount)
                        ins = True
                    End If
                    ' value receives the number of bytes waiting in the receive queue. When it is
                    ' zero, the code polls every 10 ms for up to 240 seconds.
                    ftstatus = D2XX_mod.FT_GetStatus(ftdi_pol_handle, value, ftbytes, 0)
                    If value = 0 Then
                        checktime.Reset()
                        checktime.Start()
                        Do
                            System.Threading.Thread.Sleep(10)
                            ftstatus = D2XX_mod.FT_GetStatus(ftdi_pol_handle, value, ftbytes, 0)
                        Loop Until value > 0 Or checktime.Elapsed.TotalSeconds > 240
                    End If
                    ' Still zero after the wait, so the run fails and the timeout counter goes up.
                    ' The inner loop then exits on the failed status.
                    If value = 0 Then
                        status = STATUSES.failed
                        errors = "Error - Sensor failed to respond."
                        measuredtimedout = measuredtimedout + 1
                    Else
                        ' Reads exactly one byte. Frames are built one character at a time.
                        ftstatus = D2XX_mod.FT_Read(ftdi_pol_handle, ftdata, 1, ftbytes)
                        ' Keeps the buffer at 100 characters or fewer by dropping the oldest one
                        ' before it grows past that.
                        If datacurr.Length = 100 Then
                            datacurr = datacurr.Substring(1)
                        End If
                        datacurr = datacurr + Chr(ftdata(0))
                        If begintokens.Contains(ftdata(0)) Then
                            datacurr = Chr(ftdata(0))
                        End If
                        If endtokens.Contains(ftdata(0)) Then
                            'space not removed in certain error circumstances (e.g. so that interpreter stops reading)
                            If datacurr.Substring(1, 1) = " " Then
                                datacurr = datacurr.Substring(0, 1) + datacurr.Substring(2)
                            End If
                            ' Removes the opening and closing brackets: "[n 12 34]" becomes "n 12
                            ' 34".
                            datacurr = datacurr.Substring(1, datacurr.Length - 2)
                            ' Error frames have their code at index 2. For "e 5", errornumber is
                            ' 5, which is added to errors and counted. Codes 3 and 4 are dropped
                            ' without a trace.
                            If datacurr.Substring(0, 1) = "e" Then 'this line added 19.11.16
                                Dim errornumber As Integer = datacurr.Substring(2, 1)
                                If errornumber = 3 Or errornumber = 4 Then
                                    'ignore these errors..[e3] and [e4]
                                Else
                                    errors = errors + datacurr
                                    measurederrors = measurederrors + 1
                                End If
                            Else
                                If datacurr.Length > 2 Then
                                    If datacurr.Substring(0, 1) = " " Then
                                        datacurr = datacurr.Substring(1)
                                    End If
                                End If
                                'assign datatype
                                If datacurr.Length > 0 Then
                                    ' Worked trace: "n 123 456" gives datatype 'n', then " 123
                                    ' 456", then "123 456" once the leading space is removed, then
                                    ' split = {"123", "456"}.
                                    datatype = datacurr.Substring(0, 1)
                                    datacurr = datacurr.Substring(1) 'remove the datatype from the front

                                    'remove additional space that could appear before the rest of the data
                                    If datacurr.Length > 2 Then
                                        If datacurr.Substring(0, 1) = " " Then
                                            datacurr = datacurr.Substring(1) 'remove first space
                                        End If
                                    End If
                                    ' When the payload has no space, split keeps whatever it held
                                    ' from the previous frame.
                                    If datacurr.Contains(" ") Then
                                        split = datacurr.Split(" ") 'split the data
                                    End If
                                Else
                                    datatype = Chr(0)
                                End If

                                Select Case datatype
                                    Case "n"
                                        ' The first 'n' frame moves the status up to collecting. A
                                        ' later status such as failed is not lowered.
                                        If status < STATUSES.collecting Then
                                            'after the [A returned just before polcomouter sends [n data - assume collecting
                                            status = STATUSES.collecting
                                        End If
                                        'if polariser returns more datapoints than were expected, ignore the additional values
                                        If datapointcount < digipolmeasure.steps Then
                                            ' split(0) is stored as the position and split(1) as
                                            ' the value. Pairs past digipolmeasure.steps are
                                            ' counted but not stored.
                                            Try
                                                datapoints(scani, 0, datapointcount) = split(0)
                                            Catch ex As Exception
                                                ' A value that cannot be converted skips to the next
                                                ' byte without counting the point, so the next good
                                                ' pair takes this slot.
                                                Continue Do
                                            End Try
                                            Try
                                                datapoints(scani, 1, datapointcount) = split(1)
                                            Catch ex As Exception
                                                Continue Do
                                            End Try
                                        End If
                                        ' The count can pass steps. That is why the call to
                                        ' calcdega caps it with Min.
                                        datapointcount = datapointcount + 1
                                    Case "m"
                                        datam(scani, 0) = split(0)
                                        datam(scani, 1) = split(1)
                                        ' Each scan gets its own reading, which uses this pass's
                                        ' equation constants.
                                        reading = New classresult.classreading(newrip.eqconsts)
                                        reading.workings.newdata()
                                        If config.service.recordrawdata Then
                                            recordrawdata(scani)
                                        End If
                                        ' The point count passed in is the number of points
                                        ' received in this scan, capped at digipolmeasure.steps.
                                        If calcdega(datapoints, scani, Min(datapointcount, digipolmeasure.steps), reading.workings.phase) Then
                                            reading.workings.calcdegree(newrip.method)
                                            reading.calcreading(newrip.method, readtype)
                                            statsreadings.recordreading(reading.workings.phase)
                                            newrip.source.Add(reading)
                                        Else
                                            ' Setting digipolfullread.cancel makes the next byte
                                            ' pass send ESC, so the sensor stops the remaining
                                            ' scans.
                                            calcfailed = True
                                            errors = "Error - Failed to calculate reading."
                                            digipolfullread.cancel = True
                                        End If
                                        If updatesource And status <> STATUSES.failed Then
                                            frmMeasDisp.UpdateSource()
                                        End If
                                        ' After the last scan, datapointcount is not reset and
                                        ' keeps the final scan's count.
                                        scani = scani + 1
                                        If scani < scann Then
                                            datapointcount = 0
                                        End If

                                    ' Final frame of the run. datat takes its two fields, and the
                                    ' two bytes that follow the frame are read and thrown away.
                                    Case "t"
                                        datat(0) = split(0)
                                        datat(1) = split(1)
                                        ftstatus = D2XX_mod.FT_Read(ftdi_pol_handle, ftdata, 2, ftbytes) 'not interested in return char (cr esc, etc)
                                        ' Any earlier calculation failure makes the whole run
                                        ' fail, and result is left unchanged.
                                        If calcfailed Then
                                            status = STATUSES.failed
                                        Else
                                            ' Successful run: newrip's readings replace result's
                                            ' contents, then the averages are computed. The
                                            ' detection parameters are queried only when raw data
                                            ' recording is on.
                                            result.copycontents(newrip)
                                            result.calcaverage(True, True, True)
                                            If config.service.recordrawdata Then
                                                digipol.Query(result.detectionparamters)
                                                recordmeasuredata(reading)
                                            End If
                                            status = STATUSES.calculating
                                            status = STATUSES.finished
                                            measuredok = measuredok + 1
                                        End If
                                    ' The 'E' was taken as the datatype, so datacurr starts at
                                    ' "rror - ".
                                    Case "E"
                                        ' The sensor's reply to a stop. It ends the run as
                                        ' cancelled.
                                        If datacurr.Contains("rror - The reading has been stopped") Then
                                            status = STATUSES.cancelled
                                        ElseIf datacurr.Contains("rror - Polariser") And Not errorlineshown Then
                                            'due to new firmware (for TFT) the polariser seems to become intermittently unresponsive. 
                                            'RESTing the polariser seems to resolve the issue. However, if the program is started, 
                                            'but the polariser is lost communication, the computer needs to consider this. 
                                            'In this circumstance (note flag preventing repeated sending of restart command, as computer is slow), 
                                            'command is sent. (command is not sent if the sensor becomes unresponsive during a measurement, as need to complete measurement.
                                            Dim s6 As String = ""
                                            ' First polariser error of the thread run: the sensor
                                            ' is RESTed and the whole pass is repeated. A second
                                            ' one falls through to the next branch and fails the
                                            ' run.
                                            digipol.Rest(s6)
                                            errorlineshown = True
                                            repeatscan = True
                                        ElseIf datacurr.Contains("rror - ") Then
                                            ' The 'E' is put back, so errors holds the sensor's
                                            ' full message.
                                            status = STATUSES.failed
                                            errors = "E" + datacurr
                                        End If
                                End Select
                            End If
                        End If
                    End If
                Loop Until status = STATUSES.finished Or status = STATUSES.cancelled Or status = STATUSES.failed Or repeatscan

                ' The cancellation was started by a calculation failure, so it is reported as a
                ' failure rather than a user cancel.
                If calcfailed And status = STATUSES.cancelled Then
                    status = STATUSES.failed
                End If

                ' Failure bookkeeping: timestamp, optional empty raw record, and the error text
                ' copied to digipol, result and the system log.
                If status = STATUSES.failed Then
                    digipol.lasttimedate = Now.ToString("dd/MM/yy HH:mm:ss")
                    If config.service.recordrawdata Then
                        recordmeasuredata(New classresult.classreading)
                    End If
                    digipol.errors = errors
                    ' Matches when the sensor sent an 'E' frame "rror - Sample too dark", which
                    ' the 'E' branch turned into this full text.
                    If errors = "Error - Sample too dark" Then 'sample too dark
                        digipol.status = classDigiPol.statuses.error_sampletoodark
                    End If
                    result.errors = errors
                    result.saved = 3
                    syslog.add(classsyslog.types.interaction, users.loggedinuser.name, errors)
                End If
            Loop While repeatscan
        End Sub

        ''' <summary>
        ''' Returns True and sets dega to the angle in degrees for one scan, or returns False when
        ''' the data has no usable minimum. testdata(scan, 0, i) holds positions and testdata(scan,
        ''' 1, i) holds values.
        ''' </summary>
        Public Function calcdega(ByRef testdata(,,) As Integer, ByVal scan As Integer, ByRef datapointn As Integer, ByRef dega As Single) As Boolean
            Dim slicei As Integer
            Dim currentdatapointi As Integer
            Dim datapointdifference As Integer
            Dim lowestdatapoint As Integer
            Dim lowestdatapointi As Integer
            Dim datatokeepfiltered As Integer
            Dim slices As Integer
            Dim loopextremei As Integer
            Dim averagephaseraw As Double
            Dim scandirection As scandirections
            Dim searchdirection As scandirections
            Dim positionatlowestfrac As Single
            Dim degaraw As Double
            Dim fixedpositiona() As Double = {}
            Dim fixedpositionnpoints As Integer = 0
            Dim averagephasefixedpositions As Double
            Dim fixedpoint As Boolean = True
            Dim degpersample As Single = 1.25
            Dim lowestvalue As Integer
            Dim x1 As Integer
            Dim x2 As Integer
            Dim y1 As Integer
            Dim y2 As Integer
            Dim result As Single
            Dim maxphase As Double
            Dim minphase As Double
            Dim totalphase As Double
            Dim stdphaseaverage As Double
            Dim averagephasecalcwithinlimits As Double
            Dim numbergoodphases As Integer
            Dim i As Integer
            Dim valid As Boolean
            Dim datatolerancelength As Integer
            Dim checktime As New Stopwatch

            ' Index of the smallest value. Zero means the minimum is the first sample, or that
            ' there were no samples, so there is no dip to measure.
            lowestdatapoint = findlowestvalue(testdata, scan, datapointn)
            If lowestdatapoint = 0 Then
                Return False
            End If
            ' Rejects a scan whose middle third does not lie below both outer thirds.
            valid = validatedata(testdata, scan, datapointn)
            If Not valid Then
                calcdega = False
                Exit Function
            End If
            checktime.Start()
            ' Algorithm 1: least-squares quadratic fit. The data is copied into a one-based array,
            ' because polycalc starts its sums at index 1.
            If digipol.readingalgorithm = 1 Then
                Dim constants(5) As Double
                Dim data(2, datapointn) As Double
                Dim polyok As Boolean
                For i = 0 To datapointn - 1
                    data(0, i + 1) = testdata(scan, 0, i)
                    data(1, i + 1) = testdata(scan, 1, i)
                Next
                polyok = polycalc(data, 3, constants)
                If polyok Then
                    ' Turning point of the parabola, -b/(2a), in steps. For example, constants(1)
                    ' = -30 and constants(2) = 0.1 give 150. This is then scaled by
                    ' digipol.degreesperstep. dega is left unchanged when the fit fails.
                    dega = (-constants(1) / (constants(2) * 2)) * digipol.degreesperstep
                End If
                Return polyok
            End If

            'for each of the 2 possible scan directions - need to do the measurement in both directions
            For slicei = 0 To 1 'edit june 10th 2010 changed from 2 to 1 - so that it does two slices, start at low points and only finds high points
                If slicei = 1 Then
                    scandirection = scandirections.left
                    ' Example with datapointn = 300 and lowestdatapoint = 150: the right pass
                    ' gives slices = 60 and loopextremei = 225, a window of 165 to 285. The left
                    ' pass gives slices = 60 and loopextremei = 75, a window of 15 to 135. Values
                    ' are rounded when assigned to Integer.
                    slices = lowestdatapoint / degpersample / 2
                    loopextremei = lowestdatapoint / 2
                Else
                    scandirection = scandirections.right
                    slices = (datapointn - lowestdatapoint) / degpersample / 2
                    loopextremei = lowestdatapoint + (datapointn - lowestdatapoint) / 2
                End If

                'set up initial values
                fixedpositiona = New Double() {}
                fixedpositionnpoints = 0
                averagephasefixedpositions = 0
                ' The search for a matching height goes the opposite way from the sampling, out
                ' from the minimum towards the other side.
                searchdirection = scandirection * -1
                ' Starts at loopextremei - scandirection*slices and moves by scandirection each
                ' time. The loop ends once the index leaves the range held in datatolerancelength
                ' to datatokeepfiltered.
                currentdatapointi = loopextremei - (scandirection * slices)
                datatokeepfiltered = loopextremei + slices
                datatolerancelength = loopextremei - slices
                Do Until currentdatapointi < datatolerancelength Or currentdatapointi > datatokeepfiltered 'for each of the slices (get each slice as the loop increases/decreases
                    lowestvalue = testdata(scan, 1, currentdatapointi)
                    x1 = lowestdatapoint + searchdirection
                    lowestdatapointi = 0
                    ' 4095 is a sentinel meaning no bracketing segment has been found yet.
                    datapointdifference = 4095
                    fixedpoint = False
                    ' Stops before x1 reaches 0, so x1 - 1 is always a valid index.
                    Do While x1 > 0 And x1 <= datapointn - 1 And Not fixedpoint 'if near zero then continue (as data can change direction)
                        ' And binds tighter than Or here: the current value must lie between the
                        ' values at x1 - 1 and x1, in either order. Among such segments, the one
                        ' with the smallest height change is kept.
                        If lowestvalue >= testdata(scan, 1, x1) And lowestvalue <= testdata(scan, 1, x1 - 1) Or lowestvalue >= testdata(scan, 1, x1 - 1) And lowestvalue <= testdata(scan, 1, x1) Then
                            y1 = Abs(testdata(scan, 1, x1) - testdata(scan, 1, x1 - 1))
                            If y1 < datapointdifference Then
                                lowestdatapointi = x1
                                datapointdifference = y1
                            End If
                        End If
                        x1 = x1 + searchdirection
                    Loop
                    If datapointdifference <> 4095 Then
                        x1 = testdata(scan, 0, lowestdatapointi - 1)
                        x2 = testdata(scan, 0, lowestdatapointi)
                        y1 = testdata(scan, 1, lowestdatapointi - 1)
                        y2 = testdata(scan, 1, lowestdatapointi)
                        result = interpolate(x1, x2, y1, y2, lowestvalue)
                        ' The midpoint of the current position and the interpolated equal-height
                        ' position on the other side, (p + r) / 2. For example, p = 170 and r =
                        ' 130 give 150, the estimated centre of the dip.
                        positionatlowestfrac = testdata(scan, 0, currentdatapointi) - (testdata(scan, 0, currentdatapointi) - result) / 2
                        averagephasefixedpositions = averagephasefixedpositions + positionatlowestfrac ' average of the phase
                        fixedpositionnpoints = fixedpositionnpoints + 1
                        ' fixedpositiona is filled from index 1, leaving slot 0 unused. StdDev and
                        ' the filter loop below both start at 1.
                        ReDim Preserve fixedpositiona(fixedpositionnpoints)
                        fixedpositiona(fixedpositionnpoints) = positionatlowestfrac
                    End If
                    currentdatapointi = currentdatapointi + scandirection
                Loop
                checktime.Stop()
                If fixedpositionnpoints > 0 Then
                    averagephaseraw = averagephasefixedpositions / fixedpositionnpoints
                    ' Points further than 2.5 standard deviations from the raw mean are dropped,
                    ' and the rest are averaged again.
                    stdphaseaverage = StdDev(fixedpositiona, averagephaseraw)
                    minphase = averagephaseraw - stdphaseaverage * 2.5
                    maxphase = averagephaseraw + stdphaseaverage * 2.5
                    totalphase = 0
                    numbergoodphases = 0
                    For i = 1 To fixedpositionnpoints
                        If fixedpositiona(i) <= maxphase And fixedpositiona(i) >= minphase Then
                            totalphase = totalphase + fixedpositiona(i)
                            numbergoodphases = numbergoodphases + 1
                        End If
                    Next
                    averagephasecalcwithinlimits = totalphase / numbergoodphases
                    If slicei = 0 Then
                        degaraw = averagephasecalcwithinlimits * digipol.degreesperstep
                    Else
                        ' The second pass averages its angle with the first pass's angle in
                        ' degrees.
                        degaraw = (degaraw + averagephasecalcwithinlimits * digipol.degreesperstep) / 2
                    End If
                    ' An angle outside -90 to 90 degrees rejects the scan. A pass with no matched
                    ' points also returns False.
                    If degaraw < -90 Then
                        Return False
                    ElseIf degaraw > 90 Then
                        Return False
                    End If
                Else
                    Return False
                End If
                ' Written after each pass, so after the second pass it holds the two-sided
                ' average.
                dega = degaraw
            Next

            Return True
        End Function

        ''' <summary>
        ''' Returns the index of the first smallest value in column 1 among the first count samples.
        ''' Because the comparison is strict &lt;, ties keep the earlier index. A count of 0 returns
        ''' 0.
        ''' </summary>
        Public Function findlowestvalue(ByVal array(,,) As VariantType, ByVal scan As Integer, ByVal count As Integer) As Integer
            Dim loopi As Integer
            Dim availablelowestdatapointi As Integer
            Dim availablelowestdatapointvalue As Integer

            For loopi = 0 To count - 1
                If loopi = 0 Or array(scan, 1, loopi) < availablelowestdatapointvalue Then
                    availablelowestdatapointi = loopi
                    availablelowestdatapointvalue = array(scan, 1, loopi)
                End If
            Next
            findlowestvalue = availablelowestdatapointi
        End Function

        ''' <summary>
        ''' Inverse linear interpolation: returns the x at which the line from (x0, y0) to (x1, y1)
        ''' reaches knowny.
        ''' </summary>
        Public Function interpolate(ByVal x0 As Integer, ByVal x1 As Integer, ByVal y0 As Integer, ByVal y1 As Integer, ByVal knowny As Integer) As Single
            Dim x As Double
            Dim y As Double
            Dim fraction As Double

            x = x1 - x0
            y = y1 - y0
            ' Example: x0 = 100, x1 = 102, y0 = 50, y1 = 30, knowny = 40. The fraction is
            ' (40-50)/(-20) = 0.5, which gives 101.
            If y <> 0 Then
                fraction = (knowny - y0) / y
                interpolate = x * fraction + x0
            Else
                ' A flat segment has no unique crossing, so its midpoint is returned.
                interpolate = x0 + (x / 2)
            End If
        End Function

        ''' <summary>
        ''' Sums column 1 over three consecutive blocks and checks for a valley shape: the first
        ''' block above the second, and the second below the third.
        ''' </summary>
        Public Function validatedata(ByRef testdata(,,) As Integer, ByVal scan As Integer, ByRef datapointn As Integer) As Boolean
            Dim loopi As Integer
            Dim l2 As Long
            Dim l3 As Long
            Dim l4 As Long
            Dim datatolerancelength As Integer

            ' For datapointn = 300 this is 99, so the blocks cover indices 0–99, 99–198 and
            ' 198–297. Neighbouring blocks share one index.
            datatolerancelength = Floor(datapointn / 3) - 1
            l2 = 0
            l3 = 0
            l4 = 0
            For loopi = 0 To datatolerancelength
                l2 = l2 + testdata(scan, 1, loopi)
                l3 = l3 + testdata(scan, 1, loopi + datatolerancelength)
                l4 = l4 + testdata(scan, 1, loopi + datatolerancelength * 2)
            Next
            validatedata = l2 > l3 And l3 < l4
        End Function

        ''' <summary>
        ''' Sample standard deviation, dividing by count - 1, taken around the supplied average
        ''' rather than one computed here.
        ''' </summary>
        Private Function StdDev(ByVal Arr As Double(), ByVal average As Double) As Double
            Dim D As Single
            ' Starts one past the lower bound so that the unused slot 0 of fixedpositiona is
            ' skipped.
            Dim N As Long = LBound(Arr) + 1
            Dim T As Long = UBound(Arr)
            Dim V As Long
            Dim X As Integer
            Dim avr As Single

            avr = average
            For X = N To T
                V = V + 1
                D = D + ((Arr(X) - avr) ^ 2)
            Next X
            StdDev = Sqrt(D / (V - 1))
        End Function

        ''' <summary>
        ''' Least-squares polynomial fit of data(1, n) against data(0, n) for n from 1 to
        ''' UBound(data, 2). Coefficients go into constants(0) to constants(5); those beyond terms
        ''' stay 0. Returns False on too few points or on any exception, such as a division by zero.
        ''' </summary>
        Private Function polycalc(ByRef data(,) As Double, ByVal terms As Integer, ByRef constants() As Double, Optional ByVal resultanalysisdata() As Double = Nothing) As Boolean
            Dim ah(21) As Double
            Dim bh(21) As Double
            Dim ak(21) As Double
            Dim af(21) As Double
            Dim bf(21) As Double
            Dim ab(21) As Double
            Dim bb(21) As Double
            Dim d1 As Double
            Dim b4 As Double
            Dim f4 As Double
            Dim b5 As Double
            Dim f5 As Double
            Dim k5 As Double
            Dim factor As Double
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim p As Integer
            Dim n As Integer
            Dim c As Double
            Dim ph(21) As Double
            Dim bh2(21) As Double
            Try
                ' Needs at least as many points as terms, and more than one point.
                If (UBound(data, 2) >= terms) And (UBound(data, 2) > 1) And (UBound(data, 2) > 1) Then
                    For i = 0 To 21
                        bh(i) = 0
                        ah(i) = 0
                        ak(i) = 0
                        af(i) = 0
                        bf(i) = 0
                        bh2(i) = 0
                        ab(i) = 0
                        bb(i) = 0
                        ph(i) = 0
                    Next
                    ' bb(i + 1) collects the sums of x^i and ab(j + 1) the sums of y·x^j. These
                    ' are the entries of the normal equations.
                    For n = 1 To UBound(data, 2)
                        For i = 0 To (terms - 1) * 2
                            bb(i + 1) = bb(i + 1) + ((data(0, n)) ^ i)
                        Next
                        For j = 0 To terms - 1
                            ab(j + 1) = ab(j + 1) + (data(1, n) * (data(0, n)) ^ j)
                        Next
                    Next
                    ' For terms = 3, c = 1 - 1.5 + 4.5 = 4, so the rows below are placed at
                    ' indices 6, 5 and 4.
                    c = 1 - (terms / 2) + terms ^ 2 / 2
                    For i = 1 To terms
                        ' The equations are packed into one-dimensional arrays whose rows start at
                        ' the triangular indices 1, 3, 6, 10, 15 and 21. ph holds the right-hand
                        ' sides and each other array holds one column.
                        ph(terms + c - i) = ab(i)
                        bh(terms + c - i) = bb(i)
                        ah(terms + c - i) = bb(i + 1)
                        ak(terms + c - i) = bb(i + 2)
                        af(terms + c - i) = bb(i + 3)
                        bf(terms + c - i) = bb(i + 4)
                        bh2(terms + c - i) = bb(i + 5)
                    Next
                    ' Elimination walks c down to 1. Each time c reaches a row start, k and p move
                    ' to the previous row. For terms = 3, c takes the values 3, 2 and 1.
                    Do While c > 1
                        c = c - 1
                        If c = 15 Then
                            k = 5
                            p = 21
                        End If
                        If c = 10 Then
                            k = 4
                            p = 15
                        End If
                        If c = 6 Then
                            k = 3
                            p = 10
                        End If
                        If c = 3 Then
                            k = 2
                            p = 6
                        End If
                        If c = 1 Then
                            k = 1
                            p = 3
                        End If
                        ' The scale for the row update comes from the column of width k, the pivot
                        ' for the current step.
                        If k = 5 Then
                            factor = bh2(p) / bh2(c + k)
                        End If
                        If k = 4 Then
                            factor = bf(p) / bf(c + k)
                        End If
                        If k = 3 Then
                            factor = af(p) / af(c + k)
                        End If
                        If k = 2 Then
                            factor = ak(p) / ak(c + k)
                        End If
                        If k = 1 Then
                            factor = ah(p) / ah(c + k)
                        End If
                        ph(c) = (ph(c + k)) * factor - ph(p)
                        bh(c) = (bh(c + k)) * factor - bh(p)
                        ah(c) = (ah(c + k)) * factor - ah(p)
                        ak(c) = (ak(c + k)) * factor - ak(p)
                        af(c) = (af(c + k)) * factor - af(p)
                        bf(c) = (bf(c + k)) * factor - bf(p)
                    Loop
                    b5 = 0
                    f5 = 0
                    k5 = 0
                    d1 = 0
                    ' Back substitution: each coefficient is solved from its row start using the
                    ' ones already found. Only rows up to terms are used.
                    b4 = ph(1) / bh(1)
                    f4 = (ph(3) - b4 * bh(3)) / ah(3)
                    If terms > 2 Then
                        b5 = (ph(6) - f4 * ah(6) - b4 * bh(6)) / ak(6)
                    End If
                    If terms > 3 Then
                        f5 = (ph(10) - b5 * ak(10) - f4 * ah(10) - b4 * bh(10)) / af(10)
                    End If
                    If terms > 4 Then
                        k5 = (ph(15) - f5 * af(15) - b5 * ak(15) - f4 * ah(15) - b4 * bh(15)) / bf(15)
                    End If
                    If terms > 5 Then
                        d1 = (ph(21) - k5 * bf(21) - f5 * af(21) - b5 * ak(21) - f4 * ah(21) - b4 * bh(21)) / bh2(21)
                    End If
                    constants(0) = b4
                    constants(1) = f4
                    constants(2) = b5
                    constants(3) = f5
                    constants(4) = k5
                    constants(5) = d1
                    Return True
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Ordered so that status &lt; collecting identifies the stages before data arrives.
        ''' finished, cancelled and failed end the inner loop.
        ''' </summary>
        Public Enum STATUSES As Byte
            idle
            changefilter
            sendm
            waitingdata
            collecting
            calculating
            finished
            cancelled
            failed
        End Enum

        ''' <summary>
        ''' Kind of reading passed to the result and to calcreading.
        ''' </summary>
        Public Enum readtypes As Byte
            measurement
            zero
            span
        End Enum

    End Class


    Partial Public Class classThreadPolDiagnostics
        ''' <summary>
        ''' Starts idle and is set to started when a run begins.
        ''' </summary>
        Public status As STATUSES = STATUSES.idle
        Public result As Long = 0
        Public reply As String = ""
        Public fulltest As Boolean = False

        ''' <summary>
        ''' Starts ThreadTaskDiagnotics in the background only when no run is in progress, meaning
        ''' the status is idle or results or later. Otherwise it returns False without starting it.
        ''' fulltest is stored either way.
        ''' </summary>
        Public Function start(ByVal _fulltest As Boolean) As Boolean
            Dim t5 As New Thread(AddressOf ThreadTaskDiagnotics)
            fulltest = _fulltest
            If status = STATUSES.idle Or status >= STATUSES.results Then
                status = STATUSES.started
                t5.IsBackground = True
                t5.Start()
                Return True
            Else
                Return False
            End If
        End Function

    End Class

End Module
