' Runs the measurement screen's softkey panel and its timed redraws. A press on the panel picks
' one of five method settings by row. It then checks the current login, or asks for one, with the
' needed right, edits a working copy of the selected method, saves it back, and logs any change. A
' display timer reads the read thread's stage and the optics auto-zero flags on each tick. From
' these it draws an error screen, an auto-zero screen, an animated progress screen or the finished
' result, and once the result is drawn it stops itself. All drawing goes into the shared
' bmMeasurement bitmap, which is then handed to picMeasurePanel, while a second timer redraws the
' header bitmap.
Partial Public Class frmMeasurementDisplay
    Inherits System.Windows.Forms.Form

#Region "Variables"

    'Action on screen refresh

    'Display

#End Region

    'Handle softkey events
    Private Sub picButRCP_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButRCP.MouseUp
        ' Maps the click height to a column of 31-pixel rows that start 2 pixels down: Y=70 gives
        ' Floor(68/31)+1 = 3 (set temperature). The value is clamped to 1..5 further down, before
        ' it is used.
        Dim i As Integer = Math.Floor((e.Y - 2) / 31) + 1
        ' The five labels (indices 0..4) are indexed by the pressed row, so each row passes a
        ' different access level name to users.login.
        Dim accesslevels(4) As String
        accesslevels(0) = lang.names(50) 'Engineer
        accesslevels(1) = lang.names(51) 'Supervisor
        accesslevels(2) = lang.names(52) 'Manager
        accesslevels(3) = lang.names(234) 'PIN
        accesslevels(4) = lang.names(288) 'CFR

        Dim [continue] As Boolean = False
        ' Snapshot of the selected method taken before any edit; at the end it is compared with
        ' the stored method to decide whether the configuration changed.
        Dim or1 As New classmethods.classmethod
        methods.items(methods.selected).copycontents(or1)

        kickScreensaverTimer() 'Reset inactivity timer

        'If a span error is present, ignore all button presses
        If result.saved = 1 AndAlso result.method.name = "span" Then Exit Sub

        'Cannot edit Zero method
        If methods.selected = 1 Then Exit Sub

        'If not reading then
        If digipolfullread.stage = classThreadFullRead.stages.idle Or digipolfullread.stage >= classThreadFullRead.stages.finishedsuccess Then

            ' Paired with formReturning at the end of this branch; both run whether or not the
            ' edit goes ahead.
            formLeaving()

            ' A click in the top 2 pixels gives row 0 and becomes row 1. A click below the fifth
            ' row, e.g. Y=200 giving 7, becomes row 5.
            If i < 1 Then i = 1
            If i > 5 Then i = 5

            ' With methods in use the SETUP right is required, otherwise CHANGEMETHOD. If member
            ' 2's PIN equals the disabling PIN, no prompt is shown and member 2 becomes the
            ' logged-in user.
            If methods.usemethods Then
                setupheadercolours(COLOUR_HEADER_DANGER)
                If users.loggedin > 0 Then
                    'A user is logged in, but check if they have access, if not, login again
                    If users.member(2).pin <> users.disablingpin() Then
                        ' Rights are a bit mask, so the And is nonzero only when the SETUP bit is
                        ' set. On failure the user is logged out, so the next press asks for a
                        ' login again.
                        If (users.member(users.loggedin).rights() And classusers.enumrights.SETUP) Then 'User has access
                            [continue] = True
                        Else 'Insufficient rights
                            logininsuffientrights("Reading Configuration Panel")
                            users.logoutuser()
                        End If
                    Else
                        'Log in without PIN
                        users.loggedin = 2
                        [continue] = True
                    End If
                Else
                    'No user logged in, so request permission to change zero
                    If users.member(2).pin <> users.disablingpin() Then
                        ' If the login is cancelled or fails, continue stays False and nothing is
                        ' edited, but the change check below still runs.
                        If users.login(accesslevels(i - 1)) Then
                            updateHeader()
                            If (users.member(users.loggedin).rights() And classusers.enumrights.SETUP) Then 'User has access
                                [continue] = True
                            Else 'Insufficient rights
                                logininsuffientrights("Reading Configuration Panel")
                                users.logoutuser()
                            End If
                        End If
                    Else
                        users.loggedin = 2
                        [continue] = True
                    End If
                End If
            Else
                ' Here the PIN bypass applies if either member 2 or member 4 has the disabling
                ' PIN, and member 2 is preferred when both do.
                setupheadercolours(COLOUR_HEADER_WARNING)
                If users.loggedin > 0 Then
                    'A user is logged in, but check if they have access, if not, login again
                    If users.member(2).pin <> users.disablingpin() And users.member(4).pin <> users.disablingpin() Then
                        ' Same bit-mask test, this time on the CHANGEMETHOD bit.
                        If users.member(users.loggedin).rights() And classusers.enumrights.CHANGEMETHOD Then 'User has access
                            [continue] = True
                        Else 'Insufficient rights
                            logininsuffientrights("Reading Configuration Panel")
                            users.logoutuser()
                        End If
                    Else
                        'Log in without PIN
                        If users.member(2).pin = users.disablingpin() Then
                            users.loggedin = 2
                        Else
                            users.loggedin = 4
                        End If
                        [continue] = True
                    End If
                Else
                    'No user logged in, so request permission to change zero
                    If users.member(2).pin <> users.disablingpin() And users.member(4).pin <> users.disablingpin() Then
                        ' The prompt is titled with the access level label of the pressed row.
                        If users.login(accesslevels(i - 1)) Then
                            updateHeader()
                            If users.member(users.loggedin).rights() And classusers.enumrights.CHANGEMETHOD Then 'User has access
                                [continue] = True
                            Else 'Insufficient rights
                                logininsuffientrights("Reading Configuration Panel")
                                users.logoutuser()
                            End If
                        End If
                    Else
                        ' Same preference as above: member 2 first, member 4 only when member 2
                        ' still has a real PIN.
                        If users.member(2).pin = users.disablingpin() Then
                            users.loggedin = 2
                        Else
                            users.loggedin = 4
                        End If
                        [continue] = True
                    End If
                End If
            End If

            ' Editing goes through methodtoedit: the selected method is copied in, the row's
            ' editor runs, then the copy is written back and saved with save(False).
            If [continue] Then
                globalheadericon = 31
                globalheadercolour = colourandconnect.COLOUR_HEADER_WARNING
                methods.copycontents(methods.items(methods.selected), methodtoedit)

                Select Case i
                    Case 1
                        selectscale()
                    Case 2
                        selecttc()
                    Case 3
                        selectsettemp()
                    Case 4
                        selectfilter()
                    Case 5
                        modemethodselected()
                End Select

                methods.copycontents(methodtoedit, methods.items(methods.selected))
                methods.items(methods.selected).save(False)

                ' Unless keeploggedin is set, a login made or checked for this press ends with it.
                If users.loggedin <> 0 And users.keeploggedin = 0 Then users.logoutuser()
            End If

            ' Runs even when the edit was refused. Any difference from the snapshot clears
            ' result.saved, logs the new summary, and leaves zero mode, after which the
            ' mode/method objects are rebuilt.
            setupheadercolours(COLOUR_HEADER_SUCCESS)
            If or1.different(methods.items(methods.selected), False, True) Then
                result.saved = 0 'Result no longer has an environmental block
                syslog.add(classsyslog.types.mild, "Mode configuration changed. (" & methods.selectedmethod.summary & ")")

                If methods.zeromode Then
                    methods.zeromode = False
                    setupModeMethodObjects()
                End If
            End If
            formReturning()
        End If

        ' Runs even when a reading was in progress and the press was ignored; the same holds for
        ' lastkeypressdate.
        updateModeMethodButton(1, 0)

        lastkeypressdate = Now
    End Sub

#Region "Measurement"
    ''' <summary>
    ''' The header is redrawn into the same bitmap and reassigned so the picture box shows the new
    ''' contents.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, lang.titles(13), Me.showuserlogoutmessage, False)
        Me.picHeader.Image = headerbitmap
    End Sub

    'Shows "Please Wait/Auto-zero" icons on main display
    Private Sub drawpleasewaitautozero()
        Dim g As Graphics

        g = Graphics.FromImage(Me.bmMeasurement)
        g.Clear(Color.White)

        ' optics.autozero is read as bit flags. Bit 2 set with bit 8 clear wins over everything:
        ' autozero=6 (2+4) shows the optics-homing message with icon 1, not the in-progress one.
        If ((optics.autozero And 2) > 0) And Not ((optics.autozero And 8) > 0) Then 'Autozero waiting to happen after digipol when optics not home
            g.DrawImage(Me.imagelistIcons.Images(1), 16, 43)
            g.DrawString(lang.dialogs(265), ftmenubutton, New SolidBrush(Color.Black), 97, 53) 'Please wait
            g.DrawString(lang.dialogs(266), ftmenuvalue, New SolidBrush(Color.Black), 97, 77) 'Waiting for optics to home
        ElseIf (optics.autozero And 4) > 0 Then 'Autozero ongoing
            g.DrawImage(Me.imagelistIcons.Images(0), 16, 43)
            g.DrawString(lang.dialogs(267), ftmenubutton, New SolidBrush(Color.Black), 97, 53) 'Auto-zero
            g.DrawString(lang.dialogs(272), ftmenuvalue, New SolidBrush(Color.Black), 97, 77) 'Auto-zero in progress
        Else 'Waiting for environmental sensors to settle
            g.DrawImage(Me.imagelistIcons.Images(0), 16, 43)
            g.DrawString(lang.dialogs(267), ftmenubutton, New SolidBrush(Color.Black), 97, 53) 'Auto-zero

            ' In this branch bit 4 is clear. Bit 1 gives a wrapped message fitted between x=97 and
            ' an 8-pixel right margin. autozero=10 (2+8) has bit 1 clear and reaches the
            ' dialogs(271) line.
            If ((optics.autozero And 1) > 0) Then
                DrawStringLeftAlign(g, lang.dialogsnext(268, 1), ftmenuvalue, sbtextonform, New RectangleF(97, 77, screenwidth - 97 - 8, 100))
            ElseIf ((optics.autozero And 2) > 0) And ((optics.autozero And 4) > 0) Then
                g.DrawString(lang.dialogs(270), ftmenuvalue, New SolidBrush(Color.Black), 97, 77) 'Please wait
            ElseIf ((optics.autozero And 2) > 0) Then
                g.DrawString(lang.dialogs(271), ftmenuvalue, New SolidBrush(Color.Black), 97, 77) 'Please wait
            ElseIf ((optics.autozero And 4) > 0) Then
                g.DrawString(lang.dialogs(272), ftmenuvalue, New SolidBrush(Color.Black), 97, 77) 'Please wait
            Else
                g.DrawString("Unknown reason", ftmenuvalue, New SolidBrush(Color.Black), 97, 77)
            End If
        End If

        ' Common items are drawn with the same True flag used while reading; then the bitmap is
        ' shown and the Graphics released.
        drawMeasDispCommonItems(g, True)
        Me.picMeasurePanel.Image = Me.bmMeasurement
        g.Dispose()

    End Sub

    'Draws the Spinning Circle animation on the main measurement screen
    Private Sub drawpleasewaitanim()
        Dim g As Graphics
        Dim rectScreenReading As Rectangle
        Dim rectMeasuringPercentText As Rectangle
        Dim rectMeasuringPercentBox As Rectangle
        Dim i As Integer
        Dim y As Integer
        ' Static locals survive between ticks. spinneri is the blank animation frame, 0..17.
        ' spinnerireadings is the last progress frame drawn, where -1 means none yet.
        Static spinneri As Integer = 0
        Static spinnerireadings As Integer = -1
        Dim message As String = ""

        g = Graphics.FromImage(Me.bmMeasurement)
        y = 37
        Dim lineheight As Integer
        i = 0
        ' Source and destination are both 85x85, so frames are copied at (36,37) without scaling.
        rectScreenReading = New Rectangle(36, 37, 85, 85) 'Equivalent to the width of the spinneriamge.size
        rectMeasuringPercentBox = New Rectangle(0, 0, 85, 85) 'In rectangle, not rectanglef

        ' When a result is still on screen, it is wiped and the cached progress frame forgotten,
        ' so the first progress frame is always drawn.
        If ondisplay = ondisplayopts.result Then
            g.Clear(Color.White)
            spinnerireadings = -1
        End If

        ' The comparisons rely on the stage enum being ordered along the read sequence. This block
        ' draws over the previous bitmap without clearing, so text drawn once on an earlier tick
        ' stays while the spinner keeps moving.
        If digipolfullread.stage > classThreadFullRead.stages.negbacklashtime Then 'After platereturn homed is performed
            If digipolfullread.stage <= classThreadFullRead.stages.lightsourcewarming Then 'Draw inactive spinner animation
                g.DrawImage(bmspinnerblank(spinneri), rectScreenReading, rectMeasuringPercentBox, GraphicsUnit.Pixel)
            ElseIf digipolfullread.stage <= classThreadFullRead.stages.changefilter Then
                Dim progresspercent As Single
                If digipolmeasure.status < classThreadPolMeasure.STATUSES.collecting Then
                    g.DrawImage(bmspinnerblank(spinneri), rectScreenReading, rectMeasuringPercentBox, GraphicsUnit.Pixel)
                Else
                    ' For example, 50 data points of 200 steps gives 25.0, which
                    ' searchprogressframe turns into a frame index.
                    progresspercent = CSng(datapointcount / (digipolmeasure.steps) * 100)
                    i = searchprogressframe(progresspercent)

                    ' The progress frame is drawn only when its index changes, not on every tick.
                    If i <> spinnerireadings Then
                        g.DrawImage(bmspinnerprogress(i), rectScreenReading, rectMeasuringPercentBox, GraphicsUnit.Pixel)
                        spinnerireadings = i
                    End If
                End If
            End If
        End If

        ' Advances after the drawing above, so the stage branches below draw the next frame. It
        ' wraps from 17 to 0, giving 18 frames.
        spinneri += 1
        If spinneri > 17 Then spinneri = 0

        'Draw Please Wait and the progress message next to the spinner

        'Calculate text positions
        lineheight = g.MeasureString("ty", ftmenubutton).Height
        ' The title line starts at y+20 = 57 and the status one line lower. Both boxes are two
        ' lines tall, and the status box is wider.
        rectMeasuringPercentText = New Rectangle(140, y + 20, 308, lineheight * 2)
        Dim rectMeasuringStatus As New Rectangle(140, y + 20 + lineheight, 324, lineheight * 2)

        If digipolfullread.stage = classThreadFullRead.stages.lightsourcewarming Then
            g.Clear(Color.White)
            g.FillRectangle(New SolidBrush(Color.White), 110, 101, 370, 26)
            g.DrawImage(bmspinnerblank(spinneri), rectScreenReading, rectMeasuringPercentBox, GraphicsUnit.Pixel)
            g.DrawString(lang.names(120), ftmenubutton, New SolidBrush(Color.Black), rectMeasuringPercentText, New StringFormat(0)) 'Please wait
            message = lang.dialogs(592)
            ' A message wider than 240 pixels puts the bracketed status on the next line;
            ' otherwise it follows after a space. Nothing is bracketed when status is empty.
            If g.MeasureString(message, ftmenuvalue).Width > 240 Then
                message = message & vbCrLf
            Else
                message = message & " "
            End If
            If digipolfullread.status <> "" Then
                message = message & "(" & digipolfullread.status & ")"
            End If
            g.DrawString(message, ftmenuvalue, New SolidBrush(Color.Black), rectMeasuringStatus, New StringFormat(0)) 'Turning on light source...
            ' ondisplay records which screen is showing, so later ticks and branches can skip or
            ' force a redraw.
            Me.ondisplay = ondisplayopts.lightsourceon
            'Filter wheel movement
        ElseIf digipolfullread.stage = classThreadFullRead.stages.changefilter Then
            ' The filter screen is drawn once on entry; later ticks only move the spinner through
            ' the block above.
            If ondisplay <> ondisplayopts.filter Then
                g.Clear(Color.White)
                g.FillRectangle(New SolidBrush(Color.White), 110, 101, 370, 26)
                g.DrawImage(bmspinnerblank(spinneri), rectScreenReading, rectMeasuringPercentBox, GraphicsUnit.Pixel)
                g.DrawString(lang.names(120), ftmenubutton, New SolidBrush(Color.Black), rectMeasuringPercentText, New StringFormat(0)) 'Please wait
                g.DrawString(lang.dialogs(261), ftmenuvalue, New SolidBrush(Color.Black), rectMeasuringStatus, New StringFormat(0)) 'Changing filter...
                Me.ondisplay = ondisplayopts.filter
            End If
        ElseIf digipolfullread.stage = classThreadFullRead.stages.stabilising Then
            ' Cleared and redrawn on every tick because the status text can change.
            updateButtons(1)
            g.Clear(Color.White)
            g.FillRectangle(New SolidBrush(Color.White), 110, 101, 370, 26)
            g.DrawImage(bmspinnerblank(spinneri), rectScreenReading, rectMeasuringPercentBox, GraphicsUnit.Pixel)
            g.DrawString(lang.dialogs(262), ftmenubutton, New SolidBrush(Color.Black), rectMeasuringPercentText, New StringFormat(0)) 'Stabilising...
            g.DrawString(digipolfullread.status, ftmenuvalue, New SolidBrush(Color.Black), rectMeasuringStatus, New StringFormat(0)) 'Stabilising...
            'Measurement
        ElseIf digipolfullread.stage = classThreadFullRead.stages.measure Then
            updateButtons(1)
            ' The searching screen is drawn once per entry into that state, with the message
            ' chosen by read type.
            If digipolmeasure.status < classThreadPolMeasure.STATUSES.collecting And Me.ondisplay <> ondisplayopts.searching Then 'Searching
                g.Clear(Color.White)
                g.FillRectangle(New SolidBrush(Color.White), 110, 101, 370, 26)
                g.DrawImage(bmspinnerblank(spinneri), rectScreenReading, rectMeasuringPercentBox, GraphicsUnit.Pixel)
                g.DrawString(lang.names(120), ftmenubutton, New SolidBrush(Color.Black), rectMeasuringPercentText, New StringFormat(0)) 'Please wait
                If digipolfullread.readtype = classThreadFullRead.readtypes.measurement Then
                    g.DrawString(lang.names(130), ftmenuvalue, New SolidBrush(Color.Black), rectMeasuringStatus, New StringFormat(0)) 'Searching for sample...
                ElseIf digipolfullread.readtype = classThreadFullRead.readtypes.zero Then
                    g.DrawString(lang.dialogs(263), ftmenuvalue, New SolidBrush(Color.Black), rectMeasuringStatus, New StringFormat(0)) 'Waiting for baselining sample...
                Else
                    g.DrawString(lang.dialogs(264), ftmenuvalue, New SolidBrush(Color.Black), rectMeasuringStatus, New StringFormat(0)) 'Sample not detected. Measuring baseline sample...
                End If
                Me.ondisplay = ondisplayopts.searching

            ElseIf digipolmeasure.status = classThreadPolMeasure.STATUSES.collecting Then 'Collecting
                ' Redrawn on every tick while collecting so the scan counter stays current.
                g.Clear(Color.White)
                g.FillRectangle(New SolidBrush(Color.White), 110, 101, 370, 26)
                g.DrawImage(bmspinnerprogress(i), rectScreenReading, rectMeasuringPercentBox, GraphicsUnit.Pixel)
                g.DrawString(lang.names(120), ftmenubutton, New SolidBrush(Color.Black), rectMeasuringPercentText, New StringFormat(0)) 'Please wait

                If digipolfullread.readtype = classThreadFullRead.readtypes.measurement Then
                    message = lang.dialogs(434)  'Reading...
                    ' The counter appears only for multi-scan readings. scani is zero-based, so
                    ' with scani=1 and scann=3 it shows 2 of 3.
                    If (digipolmeasure.scann > 1) Then
                        Dim currentscan As Integer
                        currentscan = digipolmeasure.scani + 1
                        If (currentscan > digipolmeasure.scann) Then currentscan = digipolmeasure.scann 'Handle a race condition where reading is cancelled at the very end
                        message = message + " (" + currentscan.ToString() + lang.names(88) + digipolmeasure.scann.ToString() + ")"
                    End If
                    g.DrawString(message, ftmenuvalue, New SolidBrush(Color.Black), rectMeasuringStatus, New StringFormat(0)) 'Reading...
                ElseIf digipolfullread.readtype = classThreadFullRead.readtypes.zero Then
                    g.DrawString(lang.dialogs(263), ftmenuvalue, New SolidBrush(Color.Black), rectMeasuringStatus, New StringFormat(0)) 'Waiting for zeroing sample...
                Else
                    g.DrawString(lang.dialogs(264), ftmenuvalue, New SolidBrush(Color.Black), rectMeasuringStatus, New StringFormat(0)) 'Sample not detected. Measuring baseline sample...
                End If

                Me.ondisplay = ondisplayopts.collecting
            End If
        ElseIf digipolfullread.stage = classThreadFullRead.stages.homing Then
            g.Clear(Color.White)
            g.FillRectangle(New SolidBrush(Color.White), 110, 101, 370, 26)
            g.DrawImage(bmspinnerblank(spinneri), rectScreenReading, rectMeasuringPercentBox, GraphicsUnit.Pixel)
            g.DrawString(lang.names(120), ftmenubutton, New SolidBrush(Color.Black), rectMeasuringPercentText, New StringFormat(0)) 'Please wait
            ' While homing, the status line shows the read thread's errors text.
            g.DrawString(digipolfullread.errors, ftmenuvalue, New SolidBrush(Color.Black), rectMeasuringStatus, New StringFormat(0)) 'Returning optics home...
            Me.ondisplay = ondisplayopts.homing
        End If

        drawMeasDispCommonItems(g, True)

        Me.picMeasurePanel.Image = Me.bmMeasurement
        g.Dispose()
    End Sub

    Private Sub timerUpdateMeasureDisplay_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateMeasureDisplay.Tick
        ' Priority: a device error with no read running comes first, then any nonzero autozero
        ' flag, then read progress or the result.
        If digipol.errors <> "" And Not digipolfullread.busy Then
            drawMeasurement()
            'Ensure that both autozero are NOT displayed
        ElseIf optics.autozero Then
            'Check if baselining is taking place or first reading is taking place
            If digipolfullread.stage > classThreadFullRead.stages.idle And digipolfullread.stage < classThreadFullRead.stages.finishedsuccess Then
                drawpleasewaitanim()
            Else
                ' With no read running, the auto-zero screen is shown. A cancelled read also
                ' resets the zero button, and the source panel if it is expanded.
                drawpleasewaitautozero()
                If digipolfullread.cancel Then
                    updateZeroButton(1)
                    If readingexpanded Then UpdateSource()
                End If
            End If
        Else
            If digipolfullread.stage > classThreadFullRead.stages.idle And digipolfullread.stage < classThreadFullRead.stages.finishedsuccess Then
                drawpleasewaitanim() 'Draws the wait screen displayed before reading is complete (on first read, and when taking a sample
            ElseIf digipolfullread.stage >= classThreadFullRead.stages.finishedsuccess Then
                'Draw result
                drawMeasurement()
                updateButtons(1)
                ' Stopping the timer makes this result branch run once per finished reading.
                ' ondisplay=result tells drawpleasewaitanim to wipe the result when the next
                ' reading starts.
                timerUpdateMeasureDisplay.Enabled = False
                ondisplay = ondisplayopts.result
                ' Auto-record reuses the print button handler with Nothing for both arguments.
                If config.record.recordafterread <> 0 And Not config.record.ignorerecordafterread Then picButPrint_MouseUp(Nothing, Nothing) 'Same procedure
                ' A recurrence of 1 simulates a left click at (0,0) on the read button to start
                ' the next reading at once.
                If config.read.recurrence = 1 Then
                    Dim ee As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
                    picButRead_MouseUp(sender, ee)
                End If
            End If
        End If
    End Sub

    Private Sub drawMeasurement()
        Dim g As Graphics
        ' Defaults of a white background with black text are kept when the result has no limit
        ' tests.
        Dim bisystembrush As New SolidBrush(Color.White)
        Dim bibuttonbrush As New SolidBrush(Color.Black)
        Dim screenreadingheadingbrush As Integer
        Dim tosend As String = ""

        g = Graphics.FromImage(Me.bmMeasurement)

        'Errors
        If Not digipol.errors = "" Then
            g.Clear(bisystembrush.Color)
            Dim lineheight As Integer = g.MeasureString("ty", ftmenubutton).Height
            Dim rectMeasuringPercentText As New Rectangle(140, 57, 308, lineheight * 2)
            Dim rectMeasuringStatus As New Rectangle(140, 57 + lineheight, 324, lineheight * 2)
            g.DrawImage(My.Resources.bm_warningredonwhite, 36, 37)
            g.DrawString("Device Error", ftmenubutton, stdbrushblack, rectMeasuringPercentText)
            ' Only this substring gets the short lamp message. Any other error text is shown as it
            ' stands, with the light-path advice added.
            If digipol.errors.Contains("The lamp is off") Then
                tosend = "Check lamp!"
            Else
                tosend = digipol.errors & vbCrLf & "Check sample chamber and light path."
            End If
            g.DrawString(tosend, ftmenuvalue, stdbrushblack, rectMeasuringStatus)
            drawMeasDispCommonItems(g, False)
            Me.picMeasurePanel.Image = Me.bmMeasurement
            UpdateSource()
            g.Dispose()
            Exit Sub
        End If

        'Calculate results
        If optics.autozero = 0 Then
            ' result.saved of 3 means an environmental block, any other nonzero value a saved
            ' result, and 0 no result.
            If result.saved = 3 Then 'Need to handle environmental block
                g.Clear(bisystembrush.Color)
                Dim lineheight As Integer = g.MeasureString("ty", ftmenubutton).Height
                Dim rectMeasuringPercentText As New Rectangle(140, 57, 308, lineheight * 2)
                Dim rectMeasuringStatus As New Rectangle(140, 57 + lineheight, 324, lineheight * 2)
                g.DrawImage(My.Resources.bm_warningredonwhite, 36, 37)
                g.DrawString("Device Error", ftmenubutton, stdbrushblack, rectMeasuringPercentText)
                g.DrawString(result.errors & vbCrLf & "Check sample chamber and light path.", ftmenuvalue, stdbrushblack, rectMeasuringStatus)
                drawMeasDispCommonItems(g, False)
            ElseIf result.saved Then
                If result.errors = "" Then
                    ' A nonzero sum of limlo and limhi means a low or high limit failed, giving a
                    ' danger background with heading style 3. Otherwise the background is success
                    ' with style 1, and the text turns white on either colour.
                    If result.average.limitcount Then 'Some tests present, check results
                        If (result.average.limlo + result.average.limhi) Then
                            screenreadingheadingbrush = 3
                            bisystembrush = New SolidBrush(COLOUR_HEADER_DANGER)
                        Else
                            screenreadingheadingbrush = 1
                            bisystembrush = New SolidBrush(COLOUR_HEADER_SUCCESS)
                        End If
                        bibuttonbrush = New SolidBrush(Color.White)
                    Else 'No tests, so display result in a black box
                        screenreadingheadingbrush = 0
                        bibuttonbrush = New SolidBrush(Color.Black)
                    End If

                    g.Clear(bisystembrush.Color)
                    ' Zero readings always use the standard layout. Other readings pick a layout
                    ' from the scale equation of the selected method's scale; unlisted equations
                    ' fall back to the standard layout.
                    If result.readtype = resultreadtypes.zero Then
                        drawMeasDispStd(g, screenreadingheadingbrush, bibuttonbrush, bisystembrush)
                    Else
                        Select Case scales.items(scales.findindex(methods.items(methods.selected).scale, True)).equation
                            Case scales.curveequations.exponentialyax
                                drawMeasDisp2Para(g, screenreadingheadingbrush, bibuttonbrush, bisystembrush)
                            Case scales.curveequations.kubelkaMunk1, scales.curveequations.kubelkaMunk2, scales.curveequations.kubelkaMunk3
                                drawMeasDisp3Para(g, screenreadingheadingbrush, bibuttonbrush, bisystembrush)
                            Case scales.curveequations.linear2pointyax, scales.curveequations.cyclic2pointyax
                                drawMeasDisp4Para(g, screenreadingheadingbrush, bibuttonbrush, bisystembrush)
                            Case Else
                                drawMeasDispStd(g, screenreadingheadingbrush, bibuttonbrush, bisystembrush)
                        End Select
                    End If
                End If
                ' Drawn even when result.errors is not empty, in which case no result layout is
                ' drawn before it.
                drawMeasDispCommonItems(g, False)
            Else
                ' With no saved result, dashes stand in for the value and temperature. The
                ' common-items flag is True only while a read is running.
                g.Clear(Color.White)
                g.DrawString(lang.names(118), ftmenubutton, bibuttonbrush, 16, 120) 'Result
                g.DrawString(lang.names(91), ftmenubutton, bibuttonbrush, 248, 120) 'Temp
                draw7seg(g, "------", Me.Width / 2, 19, bm7seglarge, 0)
                g.DrawString("-", ftmenuwesternbutton, sbtextonform, 132, 120) 'Result value
                g.DrawString("-.- °C", ftmenuwesternbutton, bibuttonbrush, 320, 120) 'Temperature
                If digipolfullread.stage > classThreadFullRead.stages.idle And digipolfullread.stage < classThreadFullRead.stages.finishedsuccess Then
                    drawMeasDispCommonItems(g, True) 'Reading in progress
                Else
                    drawMeasDispCommonItems(g, False) 'Unknown state
                End If
            End If
            ' The bitmap is reassigned and the source panel refreshed for every path that drew
            ' something.
            Me.picMeasurePanel.Image = Me.bmMeasurement
            UpdateSource()
        End If
        g.Dispose()
    End Sub

#End Region

End Class
