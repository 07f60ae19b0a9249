''' <summary>
''' Runs the instrument's diagnostic tests in the background and shows their progress, log output
''' and pass or fail outcome, then lets the user save a diagnostic PDF to USB. Load starts the tests
''' through digipolDiagnotic and two timers: one redraws the header every second, the other polls
''' digipolDiagnotic.status and reply every 250 ms. The Quit, Home and record buttons are drawn
''' hidden and ignore presses until status exceeds 4. Once the final status arrives, the progress
''' timer stops itself and the buttons are redrawn visible. Keyboard Escape and Enter are routed
''' through the same mouse handlers as the Quit and record buttons.
''' </summary>
Public Class frmMenuServiceToolsDiagnostic
    ''' <summary>
    ''' Redraws the header bitmap once per second.
    ''' </summary>
    Dim WithEvents timerUpdateHeader As New Timer()
    ''' <summary>
    ''' Polls the diagnostic status every 250 ms and stops itself once the tests finish.
    ''' </summary>
    Dim WithEvents timerUpdateProgress As New Timer()

    '------------------------------------------------
    'On form load; draw initial toolbar
    '------------------------------------------------
    Private Sub frmMenuServiceToolsDiagnostic_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor
        labCaption.Font = ftmenuvalue

        ' Draws the header at once, since the first timer tick comes only after one second.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        'start the diagnostic thread
        timerUpdateProgress.Interval = 250

        ' If the tests cannot start, setting DialogResult closes the modal form, and the progress
        ' timer is never enabled.
        If digipolDiagnotic.start(True) = False Then
            msgpopup.showdialog("Diagnotics", "Unabled to run diagnostics software.", "", 9, False, False, False, False, False, True)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            timerUpdateProgress.Enabled = True
        End If

        ' State 1 is requested, but each update method turns it into 0 (not drawn) while status is
        ' 4 or below, so the buttons only appear after the tests end.
        updateQuit(1)
        updateHome(1)
        updateRecord(1)

        ' Draws the first progress frame now instead of waiting 250 ms for the timer.
        timerUpdateProgress_Tick(Nothing, Nothing)

    End Sub

    '------------------------------------------------
    'On form closing; stop all timers. no longer need to update countdown
    '------------------------------------------------
    Private Sub frmMenuServiceToolsDiagnostic_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops both timers so no tick redraws the controls of a closing form.
        timerUpdateHeader.Enabled = False
        timerUpdateProgress.Enabled = False
    End Sub

    '--------------------------------------------------------------------------------------------
    'these event override the default OnKeydown/up and are sent from the main form
    '--------------------------------------------------------------------------------------------
    Private Sub frmMenuServiceToolsDiagnostic_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Builds left-button arguments so key presses can reuse the picture-box handlers. Those
        ' handlers only check status and never read the coordinates.
        Dim mea As New MouseEventArgs(Windows.Forms.MouseButtons.Left Or Windows.Forms.MouseButtons.None, 0, 0, 0, 0)

        showcursor = True

        ' Escape acts as Quit and Enter as the PDF button; the press is drawn here and the action
        ' runs on KeyUp.
        Select Case e.KeyCode
            Case Keys.Escape
                picQuit_MouseDown(sender, mea)

            Case Keys.Enter
                picRecord_MouseDown(sender, mea)
        End Select
    End Sub

    Private Sub frmMenuServiceToolsDiagnostic_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim mea As New MouseEventArgs(Windows.Forms.MouseButtons.Left Or Windows.Forms.MouseButtons.None, 0, 0, 0, 0)

        Select Case e.KeyCode
            Case Keys.Escape
                picQuit_MouseUp(sender, mea)

            Case Keys.Enter
                picRecord_MouseUp(sender, mea)
        End Select
    End Sub

    '------------------------------------------------
    'draw the toolbar header
    '------------------------------------------------
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        '------------------------------------------------
        'draw header
        '------------------------------------------------
        drawHeader(headerbitmap, "Diagnostic Test", False, False)

        'load bitmap
        picHeader.Image = headerbitmap
    End Sub

    Private Sub timerUpdateProgress_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateProgress.Tick
        ' Static keeps the spinner frame index across ticks of this form instance.
        Static iFrame As Integer = 0
        Dim bitmap1 As New Bitmap(picProgress.Width, picProgress.Height)
        Dim g1 As Graphics
        g1 = Graphics.FromImage(bitmap1)

        g1.Clear(mainbackcolour)

        ' Status 0 to 3 means running, and above 4 means finished. Status 4 matches neither case,
        ' so only the cleared background is shown.
        Select Case digipolDiagnotic.status
            Case 0 To 3
                '--------------------------------------------
                'tests running
                '--------------------------------------------
                Dim rscr1, rdest1 As Rectangle

                ' The spinner image is a horizontal strip of 64-pixel frames. For example, iFrame
                ' 3 copies source pixels 192 to 255.
                rscr1.X = iFrame * 64
                rscr1.Y = 0
                rscr1.Width = 64
                rscr1.Height = 64

                rdest1.X = 0
                rdest1.Y = 0
                rdest1.Width = 64
                rdest1.Height = 64

                g1.DrawImage(picSpinner.Image, rdest1, rscr1, GraphicsUnit.Pixel)

                g1.DrawString(lang.names(120), ftmenubutton, sbtextonform, 78, 9)

                If digipolDiagnotic.status >= 0 Then
                    g1.DrawString("Running tests", ftmenuvalue, sbtextonform, 78, 30)
                End If

                ' Cycles through frames 0 to 7: after 7 the value becomes 8 and is reset to 0.
                ' That gives eight frames, one full turn every two seconds.
                iFrame = iFrame + 1
                If iFrame > 7 Then
                    iFrame = 0
                End If

                ' Copies the reply only when it changed, so the caret is not reset every tick. The
                ' caret is then placed after the last character.
                If txtOutput.Text <> digipolDiagnotic.reply Then
                    txtOutput.Text = digipolDiagnotic.reply
                    txtOutput.SelectionStart = txtOutput.Text.Length
                End If


            Case Is > 4
                '--------------------------------------------
                'tests complete
                '--------------------------------------------
                Select Case digipolDiagnotic.status
                    ' Any final status other than passed is reported as a failure together with
                    ' the result code.
                    Case classThreadPolDiagnostics.STATUSES.passed
                        g1.DrawString("Tests passed.", ftmenubutton, sbtextonform, 0, 25)

                    Case Else
                        g1.DrawString("Tests failed." & vbCrLf & "(Fail code " & digipolDiagnotic.result.ToString & ")", ftmenubutton, sbtextonform, New RectangleF(0, 14, picProgress.Width, picProgress.Height - 14), New StringFormat)

                End Select

                ' Stops polling, so this final text is drawn only once.
                timerUpdateProgress.Enabled = False

                ' Copies the full reply once more so the log shows the final output.
                txtOutput.Text = digipolDiagnotic.reply
                txtOutput.SelectionStart = txtOutput.Text.Length
                ' Status is now above 4, so these calls draw the buttons visible in state 1.
                updateRecord(1)
                updateQuit(1)
                updateHome(1)
        End Select

        ' The graphics object is released before the finished bitmap is handed to menus.showimage.
        g1.Dispose()
        menus.showimage(picProgress, bitmap1)
    End Sub

    '------------------------------------------------
    'draws the quit button at the 5 states (0 - not present, 1 down, 2 up, 3 leave, 4 grayed out)
    '------------------------------------------------
    Private Sub updateQuit(ByVal buttonstate As Integer)
        Dim bitmap1 As New Bitmap(picQuit.Width, picQuit.Height)

        ' Hides the button (state 0) for as long as the tests have not finished.
        If digipolDiagnotic.status <= 4 Then
            buttonstate = 0
        End If
        drawiconbutton(bitmap1, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, bitmap1)
    End Sub

    '------------------------------------------------
    'draws the Home button at the 5 states (0 - not present, 1 down, 2 up, 3 leave, 4 grayed out)
    '------------------------------------------------
    Private Sub updateHome(ByVal buttonstate As Integer)
        Dim bitmap1 As New Bitmap(picHome.Width, picHome.Height)

        ' Same rule as Quit: Home stays hidden until status is above 4.
        If digipolDiagnotic.status <= 4 Then
            buttonstate = 0
        End If
        drawiconbutton(bitmap1, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, bitmap1)
    End Sub

    '------------------------------------------------
    'draws the record button at the 5 states (0 - not present, 1 down, 2 up, 3 leave, 4 grayed out)
    '------------------------------------------------
    Private Sub updateRecord(ByVal buttonstate As Integer)
        Dim bitmap1 As New Bitmap(picRecord.Width, picRecord.Height)

        If digipolDiagnotic.status <= 4 Then
            buttonstate = 0
        End If
        ' Unlike Quit and Home, the caption is a fixed string and is not taken from lang.
        drawiconbutton(bitmap1, buttonstate, "PDF to USB", MENUICONS_PRINT, True, buttoncolouropt)
        menus.showimage(picRecord, bitmap1)
    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        ' Presses are ignored until the tests finish, matching the hidden button.
        If digipolDiagnotic.status > 4 Then
            updateQuit(2)
        End If
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        If digipolDiagnotic.status > 4 Then
            ' Setting DialogResult closes the modal form and returns Cancel to the caller.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    '-- HOME button------------------------------------------
    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        If digipolDiagnotic.status > 4 Then
            updateHome(2)
        End If
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        If digipolDiagnotic.status > 4 Then
            ' Tells the caller to go all the way back to the measurement display, not just close
            ' this menu.
            menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.homebutton
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub picRecord_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRecord.MouseDown
        If digipolDiagnotic.status > 4 Then
            updateRecord(2)
        End If
    End Sub

    Private Sub picRecord_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRecord.MouseUp
        Dim mountpath As String = ""
        Dim filename As String, result As classresult

        If digipolDiagnotic.status > 4 Then
            ' The file name is the serial number plus a two-digit-year date-time stamp, for
            ' example serial_yyMMdd_HHmmss_Diagnostic.pdf, so repeated saves get distinct names.
            filename = instrument.serialno & "_" & Now.ToString("yyMMdd_HHmmss") & "_Diagnostic.pdf"
            ' Only continues when a single USB disk is found; mountpath is then used as the target
            ' folder.
            If usbdisk.singleusbdiskname(mountpath) = True Then
                'create and send the files
                pdfoutput.createnewpdf(mountpath, filename, 0)

                ' A new result object carries only the software description for the PDF header.
                result = New classresult
                result.software = instrument.software(True, True, True)

                ' The calls run in a fixed order: create, header, diagnostic data, footer, then
                ' finish the document.
                pdfoutput.outputheader(result, -1)

                pdfoutput.outputdiagnosticdata()

                pdfoutput.outputfooter()
                pdfoutput.outputfinished()

                msgpopup.showdialog("System Message", "PDF created.", "OK", 1, False, False, False, False, False, True)
            Else
                msgpopup.showdialog("System Message", "Ensure that 1 USB removable storage device is connected.", "OK", 1, False, False, False, False, False, True)
            End If
        End If
        ' Always restores the button to state 1 after a click; while tests are still running,
        ' updateRecord draws it as state 0 instead.
        updateRecord(1)
    End Sub

End Class
