' Runs the polarimeter's background work and holds the state it shares: serial handles, raw scan
' arrays, and one shared instance of each worker class. A caller starts a worker and then polls
' its public stage, status or flag fields, because each worker runs on its own background thread
' and reports only through those fields. A full read goes through lamp warm-up, filter change and
' a stabilisation wait, then runs the measurement on that same thread, then does zero or span
' calibration work. initialiseports must open the handles before any worker talks to the hardware.
' recordrawdata must run before recordmeasuredata, because it sets the time and file name that the
' measurement row copies.
Imports System.Threading
Imports ADP600.modcomms
Imports System.Text
Imports System.Math
Imports System.Data.SqlServerCe

Partial Public Module modpolarimeter

    ''' <summary>
    ''' Column indices for the second dimension of datapoints: colSTEP holds the step position of a
    ''' point and colVALUE holds the reading taken there.
    ''' </summary>
    Public Const colSTEP As Byte = 0
    Public Const colVALUE As Byte = 1

    ''' <summary>
    ''' Indices into a reading's temp array; recordmeasuredata writes the TPPROBE and TPCHAMBER
    ''' entries.
    ''' </summary>
    Public Const TPPROBE As Byte = 0
    Public Const TPCHAMBER As Byte = 1
    Public Const TPSETTO As Byte = 2

    Public frmMeasDisp As frmMeasurementDisplay
    Public datapointcount As Integer = 0
    ''' <summary>
    ''' Raw scan data, indexed by scan (0 to 10), column (colSTEP or colVALUE) and point (0 to
    ''' 1000). recordrawdata reads the first digipolmeasure.steps points of one scan from it.
    ''' </summary>
    Public datapoints(10, 2, 1000) As Integer
    Public datam(10, 2) As Integer
    Public datat(2) As Integer


    Public polversion As String = "37-660.01.05.0"
    Public linearisation As New classlinearisation

#Region "FTDI"
    ''' <summary>
    ''' A handle of 0 means the port is not open. initialiseports closes any non-zero handle and
    ''' resets it to 0 before it opens the ports again.
    ''' </summary>
    Public ftdi_pol_handle, ftdi_tec_handle, ftdi_rfid_handle As Long
    Public ftdi As New classFTD2XX

    Private Const CR As Byte = 13
    Private Const LF As Byte = 10
    Private Const ESC As Byte = 27


#End Region
#Region "special"
    Public ftdi_pol_backup_handle As Long

#End Region
#Region "Velmevik Instruments"


#Region "Classes"

    ''' <summary>
    ''' Runs one complete read on a background thread. Callers poll stage, status, errors and busy,
    ''' and set cancel to stop the read.
    ''' </summary>
    Public Class classThreadFullRead
        Public stage As stages
        Public Enum stages
            idle = 0
            started
            lightsourcewarming
            changefilter
            stabilising
            measure
            homing
            finished
            failed
            ' The names the screens compare with: a read in progress lies above negbacklashtime and below the others
            negbacklashtime = idle : inittemps = finished : finishedsuccess = finished : ready = finished : zerotubeleft = finished : flagsdone = finished
        End Enum
        Public Enum readtypes
            measurement
            zero
            span
        End Enum
        Public readtype As readtypes
        ''' <summary>
        ''' Each wait loop checks cancel at least once a second, so a cancel takes effect at the
        ''' next check rather than at once.
        ''' </summary>
        Public cancel, busy As Boolean
        Public status As String = ""
        Public updatesource As Boolean
        Public errors As String = ""
        ''' <summary>
        ''' Passed to the optics zero and span calls so that their database work runs on this read's
        ''' own connection and command objects.
        ''' </summary>
        Dim fullreadthread_SQL_Connection As New SqlCeConnection
        Dim fullreadthread_SQL_Command As New SqlCeCommand

        ''' <summary>
        ''' Sets every field before the thread starts, so a caller polling straight after Start
        ''' already sees busy True and a cleared status and errors.
        ''' </summary>
        Sub Start(ByVal _readtype As readtypes, ByVal _updatesource As Boolean)
            Dim thrd As New Thread(AddressOf ThreadTaskFullRead)
            Me.readtype = _readtype
            Me.cancel = False
            Me.busy = True
            Me.status = ""
            Me.errors = ""
            ' The user name is captured once here, so every log entry for this read names the same
            ' user.
            result.loggedinuser = users.member(users.loggedin).name

            ' The saved count is kept only when recurrence is 1; for any other setting it restarts
            ' at 0 on each read.
            If config.read.recurrence <> 1 Then
                result.saved = 0
            End If
            Me.updatesource = _updatesource
            config.record.ignorerecordafterread = False

            Me.stage = stages.started
            thrd.IsBackground = True
            thrd.Start()

        End Sub
        ''' <summary>
        ''' Stores the form in the module field frmMeasDisp. A zero read calls its UpdateSource when
        ''' it finishes, so this must be called before such a read completes.
        ''' </summary>
        Sub SetMeasForm(ByRef f As frmMeasurementDisplay)
            frmMeasDisp = f
        End Sub

        ''' <summary>
        ''' Each phase after the lamp step runs only if cancel is still False. Any failure sets
        ''' cancel, so every later phase is skipped and the end of the method still runs.
        ''' </summary>
        Private Sub ThreadTaskFullRead()

            Dim searchindex As Integer
            Dim ws As New StringBuilder
            Me.status = ""

            Me.stage = stages.started
            Dim warmupsecs As Integer = config.service.lamponwarmupvissecs
            ' Methods below 400 nm use the UV warm-up time; all others use the visible one.
            If methods.items(methods.selected).wavelength < 400 Then warmupsecs = config.service.lamponwarmupuvsecs
            Dim lastLampOnSecs As Integer = 0
            ' If the lamp is already on, only the remaining warm-up is waited for. For example,
            ' with a warm-up of 60 s and the lamp on for 20 s, lastLampOnSecs becomes 40.
            If digipol.lampstatus = 1 Then
                Dim elapsedsecs As Long = Now.Subtract(digipol.lastlampon).TotalSeconds
                If elapsedsecs < 0 Then
                    'System date have been tampered with between midnight boundary for instance
                    lastLampOnSecs = warmupsecs
                    digipol.lastlampon = Now
                ElseIf elapsedsecs < warmupsecs Then
                    lastLampOnSecs = warmupsecs - elapsedsecs
                End If
            Else
                ' If the lamp fails to switch on, the read fails, and the later steps are
                ' skipped.
                If Not digipol.LampOffOn(1) Then
                    Me.stage = stages.failed
                    Me.errors = "Lamp failed to switch on"
                    Me.cancel = True
                End If
                lastLampOnSecs = warmupsecs
            End If


            ' The countdown runs once a second. For example, at 75 seconds left the TimeSpan gives
            ' minutes 1 and seconds "15", joined with the second and third characters of language
            ' entry 348 as unit suffixes.
            If lastLampOnSecs > 0 And Not Me.cancel Then
                Me.stage = stages.lightsourcewarming
                Do While lastLampOnSecs > 0 And Not Me.cancel
                    Dim ts As New TimeSpan(lastLampOnSecs * TimeSpan.TicksPerSecond)
                    Me.status = ts.Minutes.ToString & globals.lang.names(348).Substring(1, 1) & " " & ts.Seconds.ToString("00") & globals.lang.names(348).Substring(2, 1)
                    Thread.Sleep(1000)
                    lastLampOnSecs -= 1
                Loop
            End If


            If Not Me.cancel Then


                ' searchwavelength returns the matching filter index through searchindex. The
                ' filter is moved only when that index differs from the one already selected.
                digipol.filters.searchwavelength(methods.items(methods.selected).wavelength, searchindex)
                If Not (digipol.filters.selected = searchindex) Then
                    'Set the filter to the method's wavelength 
                    Me.stage = stages.changefilter
                    ' The selected filter is updated before the move is tried, so it holds the new
                    ' index even if ChangeWaveLen fails.
                    digipol.filters.selected = searchindex
                    digipolchangewavelen.filterindex = digipol.filters.selected
                    If Not digipolchangewavelen.ChangeWaveLen() Then
                        Me.stage = stages.failed
                        Me.errors = "Internal comms error"
                        'Must be catastrophic hardware failure
                        Me.cancel = True
                    End If
                End If
            End If

            If Not Me.cancel Then

                ' A delay-mode stabilisation counts down stability.value seconds. For example, a
                ' value of 5 shows 5, 4, 3, 2 and then 1, with the last shown as singular.
                If methods.items(methods.selected).stability.mode = classmethods.classmethod.classstability.STABDELAY Then
                    Me.stage = stages.stabilising
                    Dim secs As Integer
                    Dim i As Integer = 0
                    While (i < methods.items(methods.selected).stability.value And Not Me.cancel)
                        secs = methods.items(methods.selected).stability.value - i
                        ' The StringBuilder is emptied after each use so that the next
                        ' AppendFormat does not add onto the previous text.
                        Me.status = ws.AppendFormat(globals.lang.dialogs(294), secs.ToString).ToString
                        ws.Length = 0
                        If secs = 1 Then
                            Me.status = Me.status.Replace("seconds", "second")
                        End If
                        Thread.Sleep(1000)
                        i += 1
                    End While
                ElseIf methods.items(methods.selected).stability.mode = classmethods.classmethod.classstability.STABTEMP Then
                    Me.stage = stages.stabilising
                    Dim c As Integer = 0
                    While (c < methods.items(methods.selected).stability.noof And Not Me.cancel)
                        Dim noofreadingsreq As Integer
                        noofreadingsreq = methods.items(methods.selected).stability.noof - c
                        Me.status = ws.AppendFormat(globals.lang.dialogs(295), noofreadingsreq.ToString).ToString
                        ws.Length = 0
                        If noofreadingsreq = 1 Then
                            Me.status = Me.status.Replace("seconds", "second")
                        End If
                        Thread.Sleep(1000)
                        c += 1
                    End While
                    If Not Me.cancel Then
                        Dim success As Boolean = False

                        While Not success And Not Me.cancel
                            Dim stableto As Single
                            Dim i As Integer
                            Dim count As Integer = 0
                            ' count is the number of consecutive readings, starting at index 0,
                            ' within tolerance of the set temperature. For example, with settemp
                            ' 20.00, value 0.05 and resoltemp 1, the differences are rounded to 2
                            ' places: 20.03 passes, then 20.07 stops the loop with count 1.
                            For i = 0 To methods.items(methods.selected).stability.noof - 1
                                stableto = digitec.previoustemps(0, i) - methods.items(methods.selected).settemp
                                stableto = Round(stableto, 1 + methods.items(methods.selected).resoltemp)
                                If Abs(stableto) > methods.items(methods.selected).stability.value Then
                                    Exit For
                                End If
                                count += 1
                            Next
                            If count = methods.items(methods.selected).stability.noof Then
                                success = True
                            End If
                            Thread.Sleep(500)

                            ' The tolerance is shown with 1 + resoltemp decimals. For example,
                            ' resoltemp 1 formats 0.05 as "0.05".
                            Me.status = ws.AppendFormat(globals.lang.dialogs(296), methods.items(methods.selected).stability.value.ToString("0." & New String("0"c, 1 + methods.items(methods.selected).resoltemp)), count.ToString, methods.items(methods.selected).stability.noof.ToString).ToString
                            ws.Length = 0
                        End While
                    End If

                End If

                ' A cancel made before measurement is logged whatever the protection level is. A
                ' cancel made during the measurement is logged only under cfr protection with
                ' logging of all users.
                If Me.cancel Then
                    'User Cancelled
                    Dim batch As String = result.batch
                    If readtype = readtypes.measurement Then
                        globals.syslog.add(5, result.loggedinuser, "Reading cancelled. (" & globals.methods.selectedmethod.name & "," & batch & ")")
                    ElseIf readtype = readtypes.zero Then
                        globals.syslog.add(classsyslog.types.LOGENTRY_CALIB, result.loggedinuser, "Zero cancelled. (" & batch & ")")
                    Else
                        globals.syslog.add(classsyslog.types.LOGENTRY_CALIB, result.loggedinuser, "Span cancelled. (" & batch & ")")
                    End If
                End If
            End If

            If Not Me.cancel Then
                Me.stage = stages.measure

                If Me.stage = stages.measure Then
                    Dim noofscans As Integer
                    noofscans = methods.items(methods.selected).scans
                    ' The filter index is looked up again from the method's wavelength, so
                    ' searchindex is set even when no filter change was made.
                    digipol.filters.searchwavelength(methods.items(methods.selected).wavelength, searchindex)
                    Dim steps As Integer = digipol.filters.items(searchindex).steps
                    ' At resolution 0 the scan uses 200 fewer steps than the filter's setting. For
                    ' example, 1000 steps become 800.
                    If methods.items(methods.selected).resol = 0 Then
                        steps -= 200
                    End If
                    digipolmeasure.setonly(noofscans, steps, digipol.measset_stepavg, 0, 0, digipol.measset_acwblock, digipol.measset_cwblock, digipol.measset_backlash, updatesource, readtype)
                    ' The measurement runs on this thread rather than on a thread of its own, so
                    ' its status is final when the call returns.
                    digipolmeasure.ThreadTaskMeasure()
                    If digipolmeasure.status = classThreadPolMeasure.STATUSES.finished Then
                        ' The calibration branch is chosen by result.readtype, not by this
                        ' object's readtype.
                        If result.readtype = resultreadtypes.zero Then
                            optics.zeropol(fullreadthread_SQL_Connection, fullreadthread_SQL_Command, result.loggedinuser)
                            result.recalc(readtype)
                            ' After a zero read the source on the display is refreshed through the
                            ' form stored by SetMeasForm.
                            optics.autozero = 0
                            frmMeasDisp.UpdateSource()
                        ElseIf result.readtype = resultreadtypes.span Then
                            ' The current calibration for this wavelength is backed up before the
                            ' span changes it. The entry at searchindex is then saved through this
                            ' read's own database objects.
                            optics.newcalib.returncalibwavelen(methods.items(methods.selected).wavelength).backup()
                            optics.executespan(fullreadthread_SQL_Connection, fullreadthread_SQL_Command, result.loggedinuser)
                            result.recalc(readtype)
                            optics.newcalib.wavelength(searchindex).save(fullreadthread_SQL_Connection, fullreadthread_SQL_Command)
                        End If
                    ElseIf digipolmeasure.status = classThreadPolMeasure.STATUSES.cancelled And users.protectionlevel = classusers.protectionlevels.cfr And config.glp.loguser = classconfig.loguserlevels.All Then
                        Dim batch As String = result.batch & "," & newrip.sourcesummary
                        If readtype = readtypes.measurement Then
                            globals.syslog.add(5, result.loggedinuser, "Reading cancelled. (" & globals.methods.selectedmethod.name & "," & batch & ")")
                        ElseIf readtype = readtypes.zero Then
                            globals.syslog.add(classsyslog.types.LOGENTRY_CALIB, result.loggedinuser, "Zero cancelled. (" & batch & ")")
                        Else
                            globals.syslog.add(classsyslog.types.LOGENTRY_CALIB, result.loggedinuser, "Span cancelled. (" & batch & ")")
                        End If
                    ElseIf digipolmeasure.status = classThreadPolMeasure.STATUSES.failed Then
                        ' On a failed measurement the instrument is sent to rest while the stage
                        ' shows homing. The stage ends as failed whatever Rest returns, and the
                        ' error text comes from the measurement.
                        Me.errors = digipolmeasure.errors
                        Dim errs As String = ""
                        Me.stage = stages.homing
                        Dim b As Boolean = digipol.Rest(errs)
                        Me.stage = stages.failed

                    End If
                End If

            End If
            ' The lamp watchdog time is reset at the end of every read, whether it succeeded,
            ' failed or was cancelled.
            digipol.lamponwatchdog = Now

            If Me.readtype = readtypes.span Then
                ' A span read ends by selecting again the method that was selected before it.
                methods.selected = methods.previousselected
            End If

            ' failed is the only stage above finished, so a failed read keeps failed and every
            ' other stage becomes finished.
            If Me.stage < stages.finished Then
                Me.stage = stages.finished
            End If

            ' busy is cleared last, so a caller that sees busy False also sees the final stage and
            ' errors.
            Me.busy = False

        End Sub
    End Class

    ''' <summary>
    ''' Sends the instrument to rest on a background thread. Callers poll completed, then read
    ''' successful and errormessage.
    ''' </summary>
    Public Class classThreadPolShutdown
        Public running As Boolean
        Public completed As Boolean = False
        Public successful As Boolean = False
        Public errormessage As String = ""

        Public Sub shutdown()
            Dim thrd As New Thread(AddressOf ThreadTaskShutdown)
            thrd.IsBackground = True
            thrd.Start()

        End Sub

        Private Sub ThreadTaskShutdown()
            Dim ftstatus As FT_STATUS
            Dim txt As String = ""
            Dim rxbuffer(1) As Byte
            Me.completed = False
            Me.running = True
            ' Unread bytes are purged from the receive buffer before the rest command, so that the
            ' reply is not mixed with old data.
            ftstatus = FT_Purge(ftdi_pol_handle, FT_PURGE_.FT_PURGE_RX)
            Me.successful = digipol.Rest(txt)
            If Not Me.successful Then
                Me.errormessage = txt
            Else
                Me.errormessage = ""
            End If
            Me.completed = True

        End Sub

    End Class

    ''' <summary>
    ''' Runs the start-up sequence on a background thread. status ends as finishedstartup or
    ''' failedstartup, and statusexecuting keeps the last step tried, so after a failure it shows
    ''' which step failed.
    ''' </summary>
    Public Class classThreadPolStartup
        Public status As STATUSES
        Public statusexecuting As STATUSES
        Public errormessage As String = ""

        Public Enum STATUSES As Byte
            idle = 0
            startingup
            getversion
            homefilter
            initialhome
            testinghardware
            finishedstartup
            failedstartup
        End Enum

        Public Sub startup()
            Dim thrd As New Thread(AddressOf ThreadTaskStartup)
            Me.errormessage = ""
            thrd.IsBackground = True
            Me.status = STATUSES.startingup
            thrd.Start()

        End Sub
        ''' <summary>
        ''' Each step runs only if every step before it succeeded, and b carries that result from
        ''' step to step.
        ''' </summary>
        Private Sub ThreadTaskStartup()
            Dim b As Boolean
            Dim errs As String = ""
            Me.status = STATUSES.getversion
            Me.statusexecuting = Me.status
            ' GetVersion is given polversion, and the board information is updated only when it
            ' succeeds.
            b = digipol.GetVersion(polversion)
            If b Then
                globals.instrument.softwareinfo.SetPolboard()
            End If
            Thread.Sleep(500)


            If b Then
                Me.status = STATUSES.homefilter
                Me.statusexecuting = Me.status
                ' Stepper 1 goes to position 0. Filter 0 and its wavelength are recorded whatever
                ' the move returns.
                b = digipol.StepperMove(1, 0)
                digipol.filters.selected = 0
                digipol.lastwavelen = digipol.filters.items(digipol.filters.selected).wavelength
                Thread.Sleep(500)
            End If

            If b Then
                ' The mechanical home and motor phase setup run only once while the program runs,
                ' because initialhomecompleted stays True after the first success.
                If Not initialhomecompleted Then
                    Me.status = STATUSES.initialhome
                    Me.statusexecuting = Me.status
                    b = digipol.HomeMechanical(errs)
                    Thread.Sleep(250)
                    If b Then
                        b = digipol.SetMotorPhasePulse
                        Thread.Sleep(250)
                    End If
                    If b Then
                        initialhomecompleted = True
                    Else
                        Me.errormessage = errs.Trim
                    End If
                End If

            End If

            If b Then
                Me.status = STATUSES.testinghardware
                Me.statusexecuting = Me.status
                digipolDiagnotic.start(False)
                ' Polls every 100 ms until the diagnostics status has moved past
                ' testingaseyecentring.
                Do
                    Thread.Sleep(100)
                Loop While digipolDiagnotic.status <= classThreadPolDiagnostics.STATUSES.testingaseyecentring
                Thread.Sleep(500)
                ' A failed diagnostic still lets start-up pass when the vital-signs check reports
                ' that the lamp is off. Any result other than passed or failed makes start-up
                ' fail.
                If digipolDiagnotic.status = classThreadPolDiagnostics.STATUSES.failed Then
                    digipol.CheckVitalSigns()
                    If digipol.errors.Contains("The lamp is off") Then
                        b = True
                    Else
                        b = False
                    End If
                ElseIf Not digipolDiagnotic.status = classThreadPolDiagnostics.STATUSES.passed Then
                    b = False
                End If
            End If

            If b Then
                Me.status = STATUSES.finishedstartup
            Else
                Me.status = STATUSES.failedstartup
            End If

        End Sub

    End Class

    Partial Public Class classThreadPolChangeWaveLen
        'single ready instruction
        Public status As STATUSES
        Public filterindex As Byte

        ''' <summary>
        ''' The move target comes from digipol.filters.selected, so that must be set before start is
        ''' called.
        ''' </summary>
        Public Sub start()
            Dim thrd As New Thread(AddressOf ThreadTaskChangeWaveLen)
            thrd.IsBackground = True
            thrd.Start()
        End Sub


        Public Sub ThreadTaskChangeWaveLen()
            Dim ftstatus As FT_STATUS = FT_STATUS.FT_OK
            Me.status = STATUSES.waitforfilter
            ftstatus = digipol.StepperMove(1, digipol.filters.items(digipol.filters.selected).position)
            digipol.lastwavelen = digipol.filters.items(digipol.filters.selected).wavelength
            Me.status = STATUSES.finished
        End Sub
    End Class
#End Region
#Region "Variables"

    ''' <summary>
    ''' Set by start-up after the first successful mechanical home, and checked there so that the
    ''' home is not repeated.
    ''' </summary>
    Public initialhomecompleted As Boolean = False
    Public dontshutdown As Boolean = False

    Public measuredok, measuredtimedout, measurederrors As Integer
    Public digitec As New classDigiTEC

#End Region
#Region "Declarations"

    Public digipol As New classDigiPol
    Public digipolstartup As New classThreadPolStartup
    Public digipolshutdown As New classThreadPolShutdown
    Public pol As New classPol
    Public digipolmeasure As New classThreadPolMeasure
    Public digipolfullread As New classThreadFullRead
    Public digipolchangewavelen As New classThreadPolChangeWaveLen
    Public digipolDiagnotic As New classThreadPolDiagnostics
    Public digiTECCollect As New classThreadTECCollect
    ''' <summary>
    ''' newrip and result are two separate result objects. The full read uses result, and adds
    ''' newrip's source summary when it logs a cancel.
    ''' </summary>
    Public newrip As New classresult, result As New classresult
    Public WARNSAVEDRESULTS As Integer = 9000
    Public MAXSAVEDRESULTS As Integer = 10000

    Public trdDigiPolAlign As New classThreadPolAlign
    Public trdDigiPotAlign As New classThreadPotAlign

    Public trdDigiExercise As New classThreadExercise

#End Region
#Region "Functions"
    '******************************************************************************
    Public Function initialiseports() As Boolean
        '**************************************************
        ' Initialise ftdi so the handles are set up correctly. This return false if the ports were 
        ' busy when it tried to initialise them.
        '******************************************************************************
        Dim ftstatus As FT_STATUS
        Dim devices As Integer()
        Dim index As Integer
        Dim eeprom As Byte()
        eeprom = New Byte(64) {}
        Dim success As Boolean = True
        'close handles if open
        If ftdi_pol_handle <> 0 Then
            FT_Close(ftdi_pol_handle)
            ftdi_pol_handle = 0
        End If
        If ftdi_tec_handle <> 0 Then
            FT_Close(ftdi_tec_handle)
            ftdi_tec_handle = 0
        End If
        If ftdi_rfid_handle <> 0 Then
            FT_Close(ftdi_rfid_handle)
            ftdi_rfid_handle = 0
        End If


        ' Each device is matched by the serial number read into the eeprom buffer. The buffer is
        ' decoded as ASCII, leaving out its last byte, and cut at the first NUL byte.
        devices = ftdi.finddevices(New String() {"US232R", "FT232R", "USB-RS232 Cable"})
        For index = 0 To devices.Length - 1
            ftstatus = FT_ListDevices(devices(index), eeprom, &H40000001)
            Dim eepromString As String
            eepromString = Encoding.ASCII.GetString(eeprom, 0, eeprom.Count - 1)
            Dim utfBytesArr As Byte() = System.Text.Encoding.ASCII.GetBytes(eepromString)
            Dim nulindex As Integer = Array.IndexOf(utfBytesArr, CByte(0))
            If nulindex < 0 Then nulindex = utfBytesArr.Length
            eepromString = System.Text.Encoding.ASCII.GetString(utfBytesArr, 0, nulindex)

            ' One device can match more than one configured serial number. A serial that matches
            ' nothing leaves its handle at 0 without setting success to False.
            If eepromString = instrument.ftdipolserialno Then
                ftstatus = FT_Open(devices(index), ftdi_pol_handle)
                ' success becomes False only when a matching device fails to open, for example
                ' because another process already holds the port.
                If ftstatus <> FT_STATUS.FT_OK Then success = False
            End If
            If eepromString = instrument.ftditecserialno Then
                ftstatus = FT_Open(devices(index), ftdi_tec_handle)
                If ftstatus <> FT_STATUS.FT_OK Then success = False
            End If
            If eepromString = instrument.ftdirfidserialno Then
                ftstatus = FT_Open(devices(index), ftdi_rfid_handle)
                If ftstatus <> FT_STATUS.FT_OK Then success = False
            End If

        Next

        ' Each open port is set to 8 data bits, 1 stop bit, no parity, no flow control and 3 s
        ' read and write timeouts, and both of its buffers are purged. The port behind
        ' ftdi_pol_handle runs at 57600 baud and the other two at 9600.
        If ftdi_pol_handle <> 0 Then
            ftstatus = FT_SetBaudRate(ftdi_pol_handle, 57600)
            ftstatus = FT_SetDataCharacteristics(ftdi_pol_handle, FT_BITS.FT_BITS_8, FT_STOP.FT_STOP_BITS_1, FT_PARITY.FT_PARITY_NONE)
            ftstatus = FT_SetFlowControl(ftdi_pol_handle, FT_FLOW.FT_FLOW_NONE, 0, 0)
            ftstatus = FT_Purge(ftdi_pol_handle, FT_PURGE_.FT_PURGE_RX Or FT_PURGE_.FT_PURGE_TX)
            ftstatus = FT_SetTimeouts(ftdi_pol_handle, 3000, 3000)
        End If

        If ftdi_tec_handle <> 0 Then
            ftstatus = FT_SetBaudRate(ftdi_tec_handle, 9600)
            ftstatus = FT_SetDataCharacteristics(ftdi_tec_handle, FT_BITS.FT_BITS_8, FT_STOP.FT_STOP_BITS_1, FT_PARITY.FT_PARITY_NONE)
            ftstatus = FT_SetFlowControl(ftdi_tec_handle, FT_FLOW.FT_FLOW_NONE, 0, 0)
            ftstatus = FT_Purge(ftdi_tec_handle, FT_PURGE_.FT_PURGE_RX Or FT_PURGE_.FT_PURGE_TX)
            ftstatus = FT_SetTimeouts(ftdi_tec_handle, 3000, 3000)
        End If

        If ftdi_rfid_handle <> 0 Then
            ftstatus = FT_SetBaudRate(ftdi_rfid_handle, 9600)
            ftstatus = FT_SetDataCharacteristics(ftdi_rfid_handle, FT_BITS.FT_BITS_8, FT_STOP.FT_STOP_BITS_1, FT_PARITY.FT_PARITY_NONE)
            ftstatus = FT_SetFlowControl(ftdi_rfid_handle, FT_FLOW.FT_FLOW_NONE, 0, 0)
            ftstatus = FT_Purge(ftdi_rfid_handle, FT_PURGE_.FT_PURGE_RX Or FT_PURGE_.FT_PURGE_TX)
            ftstatus = FT_SetTimeouts(ftdi_rfid_handle, 3000, 3000)
        End If

        digipol.status = classDigiPol.statuses.idle
        Return success
    End Function

    ''' <summary>
    ''' Writes the first digipolmeasure.steps points of one scan as rows of scan index, point index,
    ''' step and value. The file goes under Rawdata in folders for year, month, day and hour, and is
    ''' named by the time down to the second.
    ''' </summary>
    Public Sub recordrawdata(ByVal scanindex As Integer)
        'records the data in its rawest form - no mathematics other than division to store them as 3 decimal place numbers
        'getting the bug where software locks up so writing out every reading so can workout what is happening
        Dim i As Integer
        Dim writepath As String = "\SDMemory\ADP600\User\Logs\Rawdata\"
        Dim filepath As String
        Dim dt As DateTime = Now()
        Dim filename As String = dt.ToString("yyMMddHHmmss") & ".csv"
        'create the directory for rawdata if necessary
        If Not System.IO.Directory.Exists("\SDMemory\ADP600\User\Logs\Rawdata") Then
            System.IO.Directory.CreateDirectory("\SDMemory\ADP600\User\Logs\Rawdata")
        End If
        ' Each folder level is created only if it is missing, so the path exists before the file
        ' is opened.
        writepath = writepath & dt.ToString("yyyy")
        Dim di As IO.DirectoryInfo = New IO.DirectoryInfo(writepath)
        If Not di.Exists Then
            di.Create()
        End If
        filepath = writepath & "\" & dt.ToString("MM")
        di = New IO.DirectoryInfo(filepath)
        If Not di.Exists Then
            di.Create()
        End If
        writepath = filepath & "\" & dt.ToString("dd")
        di = New IO.DirectoryInfo(writepath)
        If Not di.Exists Then
            di.Create()
        End If
        filepath = writepath & "\" & dt.ToString("HH")
        di = New IO.DirectoryInfo(filepath)
        If Not di.Exists Then
            di.Create()
        End If
        ' Any error while writing the file is ignored. A second call within the same second writes
        ' the same file name and replaces the earlier file.
        Try
            Dim sw As New IO.StreamWriter(filepath & "\" & filename)
            For i = 0 To digipolmeasure.steps - 1
                sw.WriteLine(scanindex.ToString & "," & i.ToString & "," & datapoints(scanindex, colSTEP, i).ToString & "," & datapoints(scanindex, colVALUE, i).ToString)
            Next
            If Not digipolmeasure.errors = "" Then sw.WriteLine("Errors=" & digipolmeasure.errors)
            sw.Close()
        Catch ex As Exception
        End Try

        ' The time and file name are recorded even if the write failed. recordmeasuredata copies
        ' both of them into its row.
        digipol.lasttimedate = dt.ToString("dd/MM/yy HH:mm:ss")
        digipol.lastfilename = filename

    End Sub

    ''' <summary>
    ''' Appends one row to Measurements.csv: the time of the last raw record, read type, the scan
    ''' number counted from 1, scan count, method settings, formatted reading, probe and chamber
    ''' temperatures, raw file name, phase, zero and span constants, five dataq values, detection
    ''' parameters in quotes, and errors.
    ''' </summary>
    Sub recordmeasuredata(ByVal scandata As classresult.classreading)
        Dim reading As String = formatreading(scandata.reading, scandata.numformat)
        Dim txt As String = ""
        Dim i As Integer
        Dim filepath As String = "\SDMemory\ADP600\User\Logs"
        If Not System.IO.Directory.Exists(filepath) Then
            System.IO.Directory.CreateDirectory(filepath)
        End If
        ' Opened in append mode, so each call adds a row. This routine has no Try, so a failed
        ' write raises the error to its caller.
        Dim swresults As New IO.StreamWriter("\SDMemory\ADP600\User\Logs\Measurements.csv", True)
        txt = digipol.lasttimedate & ","
        txt &= digipolfullread.readtype.ToString & ","
        txt &= (digipolmeasure.scani + 1).ToString & ","
        txt &= digipolmeasure.scann.ToString & ","
        txt &= methods.items(methods.selected).scale & ","
        txt &= methods.items(methods.selected).tc & ","
        txt &= methods.items(methods.selected).wavelength.ToString & ","
        txt &= methods.items(methods.selected).settemp.ToString & ","
        txt &= reading & ","
        txt &= scandata.temp(TPPROBE).ToString("0.00") & ","
        txt &= scandata.temp(TPCHAMBER).ToString("0.00") & ","
        txt &= digipol.lastfilename & ","
        txt &= pol.phase.ToString & ","
        ' The zero and span constants are the current ones for the selected method's wavelength,
        ' so a span written after the read shows its new value.
        txt &= optics.newcalib.returncalibwavelen(methods.items(methods.selected).wavelength).current_zero_const.ToString & ","
        txt &= optics.newcalib.returncalibwavelen(methods.items(methods.selected).wavelength).current_span_const.ToString & ","
        For i = 0 To 4
            txt &= scandata.scandata.dataq(i).ToString & ","
        Next
        txt &= """" & result.detectionparamters & ""","
        txt &= digipolmeasure.errors

        swresults.WriteLine(txt)
        swresults.Close()
    End Sub

#End Region

#End Region
End Module
