''' <summary>
''' Shows the last zero and span calibration for each available filter wavelength, and prints or
''' exports the same data as a calibration report. Escape, Shift+Escape and Enter are routed into
''' the Quit, Home and Print picture-box handlers. Key down draws the pressed button and key up
''' performs the action. One timer redraws the header every second. A second idle timer, driven
''' through menus, behaves like a Home press when it fires. Home ORs a flag into
''' menus.quittomeasurementdisplay before closing with OK, so the caller can tell Home from Quit.
''' The Paint handler and the print handler read the same newcalib records per wavelength.
''' </summary>
Public Class frmMenuCalibrationReport

  ''' <summary>
  ''' Both timers are stopped so that no header redraw or idle-exit tick runs while the form is
  ''' closing.
  ''' </summary>
  Private Sub frmMenuCalibrationReport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    Me.timerUpdateHeader.Enabled = False
    Me.timerIdleExit.Enabled = False
  End Sub

  Private Sub frmMenuCalibrationReport_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    ' The Print handlers take MouseEventArgs, so a synthetic left-button event at 0,0 is built for
    ' them. The Quit and Home handlers ignore their arguments and are passed Nothing.
    Dim e1 As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
    showcursor = True
    menus.kickIdleExit(Me.timerIdleExit)
    ' Shift+Escape maps to Home, plain Escape to Quit and Enter to Print. Key down only shows the
    ' pressed state (state 2); the matching KeyUp does the work.
    Select Case e.KeyCode
      Case Windows.Forms.Keys.Escape
        If e.Shift Then
          picHome_MouseDown(Nothing, Nothing)
        Else
          picQuit_MouseDown(Nothing, Nothing)
        End If
      Case Windows.Forms.Keys.Enter
        picPrint_MouseDown(sender, e1)
    End Select
  End Sub


  Private Sub frmMenuCalibrationReport_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
    Dim e1 As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
    ' The action happens here. Quit and Home set DialogResult, which ends the modal dialog.
    Select Case e.KeyCode
      Case Windows.Forms.Keys.Escape
        If e.Shift Then
          picHome_MouseUp(Nothing, Nothing)
        Else
          picQuit_MouseUp(Nothing, Nothing)
        End If
      Case Windows.Forms.Keys.Enter
        picPrint_MouseUp(sender, e1)
    End Select
    ' The idle countdown is kicked after the action, as in KeyDown, so keyboard use counts as
    ' activity.
    menus.kickIdleExit(Me.timerIdleExit)
  End Sub

  Private Sub frmMenuCalibrationReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Me.BackColor = mainbackcolour
    Me.picSeparator.BackColor = separatorcolor
    ' Buttons start in state 1, the state they return to after a press.
    Me.updateQuit(1, Me.picQuit)
    Me.updateHome(1, Me.picHome)
    Me.updatePrint(1)
    ' The header is drawn once straight away, because the first timer tick only arrives one second
    ' later.
    Me.timerUpdateHeader_Tick(sender, e)
    Me.timerUpdateHeader.Interval = 1000 ' once per second
    Me.timerUpdateHeader.Enabled = True
    menus.setupIdleExit(Me.timerIdleExit, 0)
  End Sub

  Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
    ' The header is redrawn into the shared headerbitmap on every tick. It is then reassigned to
    ' picHeader so the picture box shows the new content.
    drawHeader(headerbitmap, lang.dialogs(110), False, False) ' Calibration Report
    Me.picHeader.Image = headerbitmap
  End Sub

  Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
    ' An idle timeout takes the same path as pressing Home: the home flag is set and the dialog
    ' closes.
    menus.actionIdleExit(Me.timerIdleExit)
    picHome_MouseUp(Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' A new bitmap matching the picture box size is drawn for each state change. The same pattern is
  ''' used in updateHome.
  ''' </summary>
  Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As System.Windows.Forms.PictureBox)
    Dim buttonBitmap As New Bitmap(picQuit.Width, picQuit.Height)
    drawiconbutton(buttonBitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
    picQuit.Image = buttonBitmap
  End Sub

  Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As System.Windows.Forms.PictureBox)
    Dim buttonBitmap As New Bitmap(picHome.Width, picHome.Height)
    drawiconbutton(buttonBitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
    picHome.Image = buttonBitmap
  End Sub

  Private Sub updatePrint(ByVal buttonstate As Integer)
    ' The Print button is forced to state 0 when record mode is 0 or 2 or no printer is set. This
    ' is the same condition under which picPrint_MouseUp does nothing, so the button never shows
    ' as pressed when printing is off.
    If config.record.mode = 0 Or config.record.mode = 2 Or config.record.printer = 0 Then
      drawiconbutton(Me.picPrint, 0, lang.keyrefs(5), MENUICONS_PRINT, True, buttoncolouropt)
    Else
      drawiconbutton(Me.picPrint, buttonstate, lang.keyrefs(5), MENUICONS_PRINT, True, buttoncolouropt)
    End If

  End Sub

  Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
    Me.updateQuit(2, Me.picQuit)
  End Sub

  Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
    Me.updateHome(2, Me.picHome)
  End Sub

  Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
    menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub picPrint_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPrint.MouseDown
    ' Pressing Print counts as activity for the idle timer, like any key press.
    Me.updatePrint(2)
    menus.kickIdleExit(Me.timerIdleExit)
  End Sub

  Private Sub picPrint_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPrint.MouseUp
    Dim sTime As DateTime = Now
    Dim sPrintOutput As String
    Dim sBuilder As New System.Text.StringBuilder
    Dim available(-1) As String
    available = digipol.filters.available()
    Dim ptr, wavelen As Integer
    Dim res As Boolean = True
    ' The idle timer is disabled for the whole print so that an idle exit cannot close the form
    ' partway through. kickIdleExit is called again on the early-return path and when the form
    ' stays open.
    Me.timerIdleExit.Enabled = False
    ' With printing disabled, the button is redrawn in its normal state and the handler returns
    ' before the completion popup.
    If config.record.mode = 0 Or config.record.mode = 2 Or config.record.printer = 0 Then
      drawiconbutton(Me.picPrint, 1, lang.keyrefs(5), MENUICONS_PRINT, True, buttoncolouropt)
      menus.kickIdleExit(Me.timerIdleExit)
      Exit Sub
    Else
      ' Printer 3 writes a PDF named serial_yyMMdd_HHmmss_CalibReport.pdf, for example
      ' 1234_yyMMdd_HHmmss_CalibReport.pdf for serial 1234. The MD5 of the written file is logged
      ' only when both the export and the hashing succeed. Only the export result decides whether
      ' the popup appears.
      If config.record.printer = 3 Then
        Dim filename As String = instrument.serialno & "_" & Now.ToString("yyMMdd_HHmmss") & "_" & "CalibReport.pdf"
        Dim md5(15) As Byte
        res = pdfoutput.outputcalibreport(filename)
        If res Then
          If Md5HashCalcAndWriteFile(pdfoutput.path & filename, md5) Then
            syslog.add(classsyslog.types.application, "Calibration Report created (File " & filename & ", MD5 " & Md5HashFormat(md5) & ")")
          End If
        End If
      Else
        ' Printer 4 needs its connection opened with the configured IP address first. It is closed
        ' again after the form feed.
        If config.record.printer = 4 Then
          openprinterconnection(config.record.printer, config.record.printeripaddress)
        End If

        sendstringtoprinter(" \r\n", config.record.printer)
        sendstringtoprinter("Calibration Report\r\n", config.record.printer)
        sendstringtoprinter("------------------\r\n", config.record.printer)
        ' Substring(3) drops the first three characters of the model, so a model of XYZ600 prints
        ' as ADP600. A model shorter than three characters would throw here.
        sBuilder.AppendFormat("ADP{0} Serial No {1}\r\n\r\n", instrument.model.Substring(3), instrument.serialno)
        sendstringtoprinter(sBuilder.ToString, config.record.printer) : sBuilder.Length = 0
        ' The date uses the configured format, followed by a 24-hour time.
        sPrintOutput = sTime.ToString(config.datetime.currentdateformat) & " " & sTime.ToString("HH:mm")
        sBuilder.AppendFormat("Printed {0}\r\n\r\n", sPrintOutput)
        sendstringtoprinter(sBuilder.ToString, config.record.printer) : sBuilder.Length = 0
        ' Each available filter produces one block. The entry must parse as an integer, because it
        ' becomes the wavelength key for newcalib.
        For ptr = 0 To available.Count - 1
          wavelen = CInt(available(ptr))
          sendstringtoprinter("Wavelength: " & wavelen.ToString & " nm\r\n", config.record.printer)
          ' Should be only One Zero value
          sendstringtoprinter("Last Zero:\r\n", config.record.printer)
          ' The comparison is case-insensitive. A factory-set zero prints only that text, skipping
          ' the date and the GLP batch and user lines.
          If newcalib.returncalibwavelen(wavelen).current_zero_date.ToLower <> "factory set" Then
            sendstringtoprinter(" Date:\r\n", config.record.printer)
            sBuilder.AppendFormat("  {0}\r\n", newcalib.returncalibwavelen(wavelen).current_zero_date_regional) : sendstringtoprinter(sBuilder.ToString, config.record.printer) : sBuilder.Length = 0
            ' GLP Info
            If config.glp.batch > 0 Then
              sBuilder.AppendFormat(" Batch:\r\n  {0}\r\n", newcalib.returncalibwavelen(wavelen).current_zero_batch) : sendstringtoprinter(sBuilder.ToString, config.record.printer) : sBuilder.Length = 0
            End If
            If config.glp.loguser > 0 Then
              sBuilder.AppendFormat(" User:\r\n  {0}\r\n", newcalib.returncalibwavelen(wavelen).current_zero_user) : sendstringtoprinter(sBuilder.ToString, config.record.printer) : sBuilder.Length = 0
            End If
          Else
            sendstringtoprinter(" Factory set\r\n", config.record.printer)
          End If
          ' As above 
          sendstringtoprinter("Last Span:\r\n", config.record.printer)
          ' The span block mirrors the zero block, but it always adds the Details line when a date
          ' exists.
          If newcalib.returncalibwavelen(wavelen).current_span_date.ToLower <> "factory set" Then
            sendstringtoprinter(" Date:\r\n", config.record.printer)
            sBuilder.AppendFormat("  {0}\r\n", newcalib.returncalibwavelen(wavelen).current_span_date_regional) : sendstringtoprinter(sBuilder.ToString, config.record.printer) : sBuilder.Length = 0
            If config.glp.batch > 0 Then
              sBuilder.AppendFormat(" Batch:\r\n  {0}\r\n", newcalib.returncalibwavelen(wavelen).current_span_batch) : sendstringtoprinter(sBuilder.ToString, config.record.printer) : sBuilder.Length = 0
            End If
            ' Other Info
            sendstringtoprinter(" Details:\r\n", config.record.printer)
            sBuilder.AppendFormat("  {0}\r\n", newcalib.returncalibwavelen(wavelen).current_span_details) : sendstringtoprinter(sBuilder.ToString, config.record.printer) : sBuilder.Length = 0
            If config.glp.loguser > 0 Then
              sBuilder.AppendFormat(" User:\r\n  {0}\r\n", newcalib.returncalibwavelen(wavelen).current_span_user) : sendstringtoprinter(sBuilder.ToString, config.record.printer) : sBuilder.Length = 0
            End If
          Else
            sendstringtoprinter(" Factory set\r\n", config.record.printer)
          End If
        Next

        ' Blank signature and date lines are left for manual completion on paper.
        sendstringtoprinter("\r\nSigned:\r\n\r\n\r\n", config.record.printer)
        sendstringtoprinter("   .................\r\n\r\n", config.record.printer)
        sendstringtoprinter("Date:\r\n\r\n", config.record.printer)
        sendstringtoprinter("   .................\r\n\r\n", config.record.printer)

        ' The Zebra path adds no extra blank lines. Other printers receive two more line breaks
        ' before the form feed.
        If config.service.usezebraprinter Then  ' Zebra
        Else
          ' Add cr lf(s) to line below for a4 (linux driver) as other wise will still be waiting for it to fill before printing
          sendstringtoprinter("\r\n\r\n", config.record.printer)
        End If
        sendformfeedtoprinter(config.record.printer)
        If config.record.printer = 4 Then
          closenetworkprinterconnection() ' closes port if tcpip
        End If
      End If

    End If
    ' res stays True on every text-printer path, so the popup appears there regardless of the
    ' outcome. For PDF, the popup appears only if outputcalibreport returned True.
    If res Then
      msgpopup.showdialog(lang.dialogs(110), lang.dialogs(431), lang.keyrefs(16), 2, False, False, False, False, False, True)
    End If
    ' If any quit flag is set in menus at this point, the form closes through the Home path
    ' instead of returning to the idle state.
    If menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no Then
      Me.updatePrint(1)
      menus.kickIdleExit(Me.timerIdleExit)
    Else
      picHome_MouseUp(Nothing, Nothing)
    End If
  End Sub

  ''' <summary>
  ''' The layout is in pixels. A header row sits at y=94, and each wavelength takes two 38-pixel
  ''' rows. The first wavelength's zero row is at 132 and its span row at 170; the second
  ''' wavelength's zero row starts at 208.
  ''' </summary>
  Private Sub frmMenuCalibrationReport_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
    Dim lastDateText As String = ""
    Dim available(-1) As String
    available = digipol.filters.available()
    Dim wavelen, leftcol, rightcol, rightcolrelative, vertrow As Integer
    Dim fontvalues As Font
    Dim fontrefs As Font

    vertrow = 94
    leftcol = 24
    rightcol = 115
    rightcolrelative = 185

    fontvalues = CreateFont(ftmenuvalue.Name, 14, Microsoft.WindowsCE.Forms.LogFontWeight.Normal, Microsoft.WindowsCE.Forms.LogFontQuality.ClearType)
    fontrefs = CreateFont(stdwestfontface, 14, Microsoft.WindowsCE.Forms.LogFontWeight.Normal, Microsoft.WindowsCE.Forms.LogFontQuality.ClearType)
    e.Graphics.DrawString(trimendofstring(lang.names(244), 1), fontvalues, stdbrushblack, leftcol, vertrow)  ' Wavelength
    e.Graphics.DrawString(lang.names(199), fontvalues, stdbrushblack, rightcol, vertrow)  ' Last Zero
    e.Graphics.DrawString(lang.names(246), fontvalues, stdbrushblack, rightcolrelative, vertrow)  ' Date
    For ptr As Integer = 0 To available.Count - 1
      ' For each Wavelength
      vertrow = vertrow + 38
      wavelen = CInt(available(ptr))
      e.Graphics.DrawString(wavelen.ToString & " nm", fontrefs, stdbrushblack, leftcol, vertrow)  ' Wavelength
      e.Graphics.DrawString(lang.names(6), fontvalues, stdbrushblack, rightcol, vertrow) ' Zero
      lastDateText = newcalib.returncalibwavelen(wavelen).current_zero_date
      ' As in printing, a factory-set zero shows the localized Factory Set name instead of a date.
      If lastDateText.ToLower <> "factory set" Then
        e.Graphics.DrawString(newcalib.returncalibwavelen(wavelen).current_zero_date_regional, fontrefs, stdbrushblack, rightcolrelative, vertrow)  ' date zero
      Else
        e.Graphics.DrawString(lang.names(259), fontvalues, stdbrushblack, rightcolrelative, vertrow) ' Factory Set
      End If
      vertrow = vertrow + 38
      e.Graphics.DrawString(lang.names(247), fontvalues, stdbrushblack, rightcol, vertrow)  ' Span
      lastDateText = newcalib.returncalibwavelen(wavelen).current_span_date
      If lastDateText.ToLower <> "factory set" Then
        ' Unlike the printed report, the screen puts span date and details on one line, separated
        ' by a comma.
        e.Graphics.DrawString(newcalib.returncalibwavelen(wavelen).current_span_date_regional & ", " & newcalib.returncalibwavelen(wavelen).current_span_details, fontrefs, stdbrushblack, rightcolrelative, vertrow) ' span date 
      Else
        e.Graphics.DrawString(lang.names(259), fontvalues, stdbrushblack, rightcolrelative, vertrow) ' Factory Set
      End If
    Next
  End Sub

End Class
