' Shows a maintenance screen that paints the last service or inspection record and the last USB
' backup time straight onto the form, and prints a maintenance report either as a PDF file or as
' text lines sent to the configured printer. Load draws the quit, home and print buttons, draws
' the header at once and then every second, and sets up an idle-exit timer that each press or key
' restarts through menus.kickIdleExit. Buttons show their pressed image on MouseDown and act on
' MouseUp, and the key handlers send Escape, Ctrl+Escape and Enter to those same pairs. The form
' closes by setting DialogResult; home also sets a flag in menus.quittomeasurementdisplay for the
' caller.
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsCE.Forms


Public Class frmMenuMaintenanceService
    ''' <summary>
    ''' Set by the caller before the form loads; when True, Load hides the print button, updatePrint
    ''' draws nothing and picPrint_MouseUp returns without printing.
    ''' </summary>
    Public standbymode As Boolean

    ''' <summary>
    ''' Load sets the interval to 1000 ms; Closing disables this timer and the idle timer.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' Configured by menus.setupIdleExit in Load; when it fires, the form leaves exactly as if home
    ''' had been released.
    ''' </summary>
    Private WithEvents timerIdleExit As New Timer

    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        ' The shared header bitmap is redrawn on each tick and assigned again so the picture box
        ' shows the new image.
        colourandconnect.drawHeader(headerbitmap, lang.names(289), False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        ' Calling the home release handler directly adds the homepress flag and closes the form
        ' with OK.
        picHome_MouseUp(picHome, Nothing)
    End Sub

    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bitmapbutton As Bitmap

        ' A fresh bitmap the size of the picture box is drawn on each call; within this form,
        ' state 1 is the normal image and 2 the pressed one.
        bitmapbutton = New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(bitmapbutton, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = bitmapbutton
    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bitmapbutton As Bitmap

        bitmapbutton = New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(bitmapbutton, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = bitmapbutton
    End Sub

    Private Sub updatePrint(ByVal buttonstate As Integer)
        If (standbymode) Then
            Exit Sub
        End If

        ' Unlike quit and home, the print button is drawn by handing the picture box itself to
        ' drawiconbutton.
        drawiconbutton(picPrint, buttonstate, lang.keyrefs(5), MENUICONS_PRINT, True, buttoncolouropt)
    End Sub

    '
    '*** buttons action here ***
    '
    Private Sub picQuit_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        ' Only the pressed image is drawn here; the form closes on MouseUp, so the image is never
        ' set back to normal.
        updateQuit(2, picQuit)
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        ' Setting DialogResult closes the modal form; quit leaves quittomeasurementdisplay
        ' unchanged, unlike home.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2, picHome)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        ' The Or keeps any flags already set elsewhere and adds homepress.
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picPrint_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPrint.MouseDown
        updatePrint(2)
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picPrint_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPrint.MouseUp
        Dim nowtimedate As Date
        Dim reportdatestr As String
        Dim texttoprint As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim pdfpath As String
        Dim md5() As Byte
        Dim OKFlag As Boolean = True

        nowtimedate = Now()
        ' The idle exit is stopped so it cannot close the form mid-print. It is restarted whenever
        ' the handler returns.
        timerIdleExit.Enabled = False

        ' Standby, a mode of none or a printer of none all skip printing; the button is restored
        ' and the idle timer restarted before returning because it was disabled just above.
        If (standbymode) Or (config.record.mode = classConfiguration.enummode.none) Or (config.record.printer = classConfiguration.enumprinter.none) Then
            updatePrint(1)
            menus.kickIdleExit(timerIdleExit)
            Exit Sub
        End If

        If (config.record.printer = classConfiguration.enumprinter.pdf) Then
            ' The name is serial, a timestamp in yyMMdd_HHmmss form and a fixed suffix, e.g.
            ' serial AB12 gives AB12_yyMMdd_HHmmss_MaintenanceReport.pdf with the time filled in;
            ' Now() is read again here, so it can differ from nowtimedate.
            pdfpath = instrument.serialno & "_" & (Now()).ToString("yyMMdd_HHmmss") & "_" & "MaintenanceReport.pdf"
            OKFlag = colourandconnect.pdfoutput.outputinstrumentmaintenancereport(pdfpath)
            If OKFlag Then
                ' Sixteen bytes is the length of an MD5 digest.
                ReDim md5(15)
                ' The hash covers the file at the PDF output path joined with the name; the syslog
                ' entry is written only if hashing succeeds, yet OKFlag stays True either way.
                If Md5HashCalcAndWriteFile(colourandconnect.pdfoutput.path & pdfpath, md5) Then
                    syslog.add(classsyslog.types.pdf, "Maintenance Report created (File " & pdfpath & ", MD5 " & Md5HashFormat(md5) & ")")
                End If
            End If
        Else
            ' Every non-PDF printer goes through this connection; if it fails to open, OKFlag
            ' becomes False and no confirmation is shown.
            If colourandconnect.openprinterconnection(0, Nothing) Then
                sendstringtoprinter(" \r\n", config.record.printer)
                sendstringtoprinter("Maintenance Report\r\n", config.record.printer)
                sendstringtoprinter("------------------\r\n", config.record.printer)
                reportdatestr = nowtimedate.ToString(config.datetime.currentdateformat) & " " & nowtimedate.ToString("HH:mm")
                texttoprint.AppendFormat("Printed {0}\r\n\r\n", reportdatestr)
                sendstringtoprinter(texttoprint.ToString, config.record.printer)
                ' Setting Length to 0 empties the builder so it can be reused for the next line.
                texttoprint.Length = 0
                ' Substring(3) drops the first three characters of the model, so the model must be
                ' at least three characters long or this throws.
                texttoprint.AppendFormat("RFM{0} Serial {1}\r\n", instrument.model.Substring(3), instrument.serialno)
                sendstringtoprinter(texttoprint.ToString, config.record.printer)
                texttoprint.Length = 0

                ' The location line is left out when the location is empty or a single dash.
                If (config.glp.instrlocation <> "-") And (config.glp.instrlocation <> "") Then
                    sendstringtoprinter(format24coldata("Location:", config.glp.instrlocation, 0, 10), config.record.printer)
                End If
                sendstringtoprinter("Last Service/Inspection\r\n", config.record.printer)
                sendstringtoprinter("-----------------------\r\n", config.record.printer)
                sendstringtoprinter(format24coldata("Date:", maintenance.serviceinspection.lastservice.timedate.ToString(config.datetime.currentdateformat), 0, 10), config.record.printer)
                sendstringtoprinter(format24coldata("Time:", maintenance.serviceinspection.lastservice.timedate.ToString("HH:mm:ss"), 0, 10), config.record.printer)
                sendstringtoprinter(format24coldata("Report No:", maintenance.serviceinspection.lastservice.reportno, 0, 10), config.record.printer)
                sendstringtoprinter(format24coldata("Engineer:", maintenance.serviceinspection.lastservice.engineer, 0, 10), config.record.printer)
                ' Any authorisation other than official or authorised prints "none".
                If maintenance.serviceinspection.lastservice.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.official Then
                    sendstringtoprinter(format24coldata("Accreditation:", "official", 0, 10), config.record.printer)
                ElseIf maintenance.serviceinspection.lastservice.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.authorised Then
                    sendstringtoprinter(format24coldata("Accreditation:", "authorised", 0, 10), config.record.printer)
                Else
                    sendstringtoprinter(format24coldata("Accreditation:", "none", 0, 10), config.record.printer)
                End If
                sendstringtoprinter(format24coldata("Company:", maintenance.serviceinspection.lastservice.engineercompany, 0, 10), config.record.printer)
                sendstringtoprinter(format24coldata("Contact:", maintenance.serviceinspection.lastservice.engineercontact, 0, 10), config.record.printer)
                ' Interval and Due pass True here, while the on-screen Paint passes False for the
                ' same values.
                sendstringtoprinter(format24coldata("Interval:", maintenance.serviceinspection.recommendedfrequencystring(99, True), 0, 10) & "\r\n", config.record.printer)
                sendstringtoprinter(format24coldata("Due:", maintenance.serviceinspection.daysuntilnextdue(True), 0, 10) & "\r\n\r\n", config.record.printer)

                sendstringtoprinter("Last USB Backup\r\n", config.record.printer)
                ' The rule under this heading is built as 24 dashes.
                sendstringtoprinter(New String("-"c, 24) & "\r\n", config.record.printer)
                sendstringtoprinter(format24coldata("Date:", config.maint.backuplast.ToString(config.datetime.currentdateformat), 0, 10), config.record.printer)
                sendstringtoprinter(format24coldata("Time:", config.maint.backuplast.ToString("HH:mm:ss"), 0, 10), config.record.printer)
                sendstringtoprinter("\r\n\r\n", config.record.printer)

                ' When the Zebra setting is nonzero, the two extra blank lines are not sent before
                ' the form feed.
                If (config.service.usezebraprinter <> 0) Then
                Else
                    sendstringtoprinter("\r\n\r\n", config.record.printer)
                End If
                sendformfeedtoprinter(config.record.printer)
                ' Only a network printer connection is closed here.
                If (config.record.printer = classConfiguration.enumprinter.networkprinter) Then
                    colourandconnect.closenetworkprinterconnection()
                End If
            Else
                OKFlag = False
            End If
        End If

        ' The confirmation dialog appears only when the PDF was written or the printer connection
        ' opened.
        If OKFlag Then
            msgpopup.showdialog(lang.names(289), lang.dialogs(431), lang.keyrefs(16), 2, False, False, False, False, False, True)
        End If
        updatePrint(1)
        ' If quittomeasurementdisplay is nonzero once printing is done, the form closes with OK
        ' instead of staying open.
        If (menus.quittomeasurementdisplay <> 0) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub frmMenuMaintenanceService_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stopping both timers keeps either tick from running against a closing form.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuMaintenanceService_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim text As String = ""
        Dim coldataleft As Integer
        Dim maxcoldataleft As Integer
        Dim coldatabottom As Integer
        Dim linespacing As Integer
        Dim fontstar As Font
        Dim offset As Integer = 0
        Dim startleft As Integer
        Dim ypos As Integer
        Dim graphics As Graphics
        Dim brushtouse As SolidBrush
        Dim sbwhite As SolidBrush
        Dim penblack As New Pen(Color.Black)
        Dim backcolour As Color

        ' The layout uses fixed pixel positions, starting at y 94 with 30 px per row.
        ypos = 94
        coldataleft = 24
        maxcoldataleft = 115
        coldatabottom = 185
        fontstar = CreateFont(stdwestfontface, ftmenuvalue.Size - 1, LogFontWeight.Normal, LogFontQuality.ClearType)
        startleft = 24
        sbwhite = New SolidBrush(Color.White)
        linespacing = 30

        graphics = e.Graphics

        brushtouse = sbtextonform

        ' The due band colour is danger when overdue, warning when due within 14 days, and
        ' otherwise success, in which case no band is drawn.
        backcolour = colourandconnect.COLOUR_HEADER_SUCCESS
        If maintenance.serviceinspection.overdue Then
            backcolour = colourandconnect.COLOUR_HEADER_DANGER
        ElseIf maintenance.serviceinspection.soon(New TimeSpan(14, 0, 0, 0)) Then
            backcolour = colourandconnect.COLOUR_HEADER_WARNING
        End If
        ' The offset picks a 30 px wide cell of the symbol image: 0 for no authorisation, 30 for
        ' authorised and 60 for official, always taken from y 90.
        If maintenance.serviceinspection.lastservice.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.authorised Then
            offset = linespacing
        ElseIf maintenance.serviceinspection.lastservice.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.official Then
            offset = linespacing * 2
        End If
        graphics.DrawString(lang.dialogs(428), ftmenubutton, sbtextonform, startleft, ypos)
        Dim textsize As SizeF = graphics.MeasureString(lang.dialogs(428), ftmenubutton)
        Dim RectSrc As New Rectangle(offset, 90, 30, 30)
        ' The symbol sits 8 px right of the heading text, and the rule starts 8 px after the
        ' symbol and runs to x 448.
        Dim RectDest As New Rectangle(CInt(startleft + textsize.Width + 8), ypos, 30, 30)
        graphics.DrawImage(My.Resources.bm_serviceauthsymbol, RectDest, _
                           RectSrc, _
                           GraphicsUnit.Pixel)
        graphics.DrawLine(penblack, CInt(startleft + textsize.Width + 8 + 8 + 30), _
                          CInt(ypos + textsize.Height / 2), 448, _
                          CInt(ypos + textsize.Height / 2))

        ypos += linespacing
        ' Six data rows follow the heading, each 30 px lower; the date uses the configured date
        ' format plus HH:mm:ss.
        drawVersionData(graphics, ypos, "" & lang.names(136) & "", maintenance.serviceinspection.lastservice.timedate.ToString(config.datetime.currentdateformat() & " HH:mm:ss"), "")
        ypos += linespacing
        drawVersionData(graphics, ypos, "" & lang.names(292) & ":", maintenance.serviceinspection.lastservice.reportno, "")
        ypos += linespacing
        drawVersionData(graphics, ypos, "" & lang.names(293) & ":", maintenance.serviceinspection.lastservice.engineer, "")
        ypos += linespacing
        drawVersionData(graphics, ypos, "" & lang.names(294) & ":", maintenance.serviceinspection.lastservice.engineercompany, "")
        ypos += linespacing
        drawVersionData(graphics, ypos, "" & lang.names(286) & ":", maintenance.serviceinspection.lastservice.engineercontact, "")
        ypos += linespacing
        drawVersionData(graphics, ypos, "" & lang.names(295) & ":", maintenance.serviceinspection.recommendedfrequencystring(99, False), "")
        ypos += linespacing

        ' Colours are compared by ToArgb because Color equality also compares how the colour was
        ' named, not just its value.
        If (backcolour.ToArgb <> colourandconnect.COLOUR_HEADER_SUCCESS.ToArgb) Then
            brushtouse = sbwhite
            Dim sbband As New SolidBrush(backcolour)
            ' If the due text is wider than the screen less 48 px it is expected to wrap, so the
            ' band is two rows (60 px) high; otherwise it is 38 px.
            If graphics.MeasureString(maintenance.serviceinspection.daysuntilnextdue(False), ftmenubutton).Width > screenwidth - 48 Then
                graphics.FillRectangle(sbband, 0, ypos, screenwidth, linespacing * 2)
            Else
                graphics.FillRectangle(sbband, 0, ypos, screenwidth, linespacing + 8)
            End If
            sbband.Dispose()
        End If

        ' linespacing / 4 is 7.5, and adding it to the Integer rounds to even: ypos 304 becomes
        ' 311.5, which is stored as 312.
        ypos += linespacing / 4
        ' When wraptext returns True, one extra 30 px row is added so the next section clears the
        ' wrapped text.
        If wraptext(maintenance.serviceinspection.daysuntilnextdue(False), 24, ypos, screenwidth - 48, ftmenubutton, brushtouse, e) Then
            ypos += linespacing
        End If

        ' Adding half a row (15 px) gives 327, or 357 after a wrap, before the backup section
        ' moves down one more row.
        ypos += (linespacing / 2)

        ' Last Backup.
        ypos += linespacing
        ' The backup heading gets a rule to x 448 like the service heading, but no symbol.
        graphics.DrawString(lang.dialogs(430), ftmenubutton, sbtextonform, startleft, ypos)
        textsize = graphics.MeasureString(lang.dialogs(430), ftmenubutton)
        graphics.DrawLine(penblack, CInt(startleft + textsize.Width + 8), _
                          CInt(ypos + textsize.Height / 2), 448, _
                          CInt(ypos + textsize.Height / 2))
        ypos += linespacing
        drawVersionData(graphics, ypos, "" & lang.names(136) & "", config.maint.backuplast.ToString(config.datetime.currentdateformat() & " HH:mm:ss"), "")
        ypos += linespacing
        ' Only the objects created in this handler are disposed; the shared sbtextonform brush is
        ' left alone.
        fontstar.Dispose()
        sbwhite.Dispose()
        penblack.Dispose()
    End Sub

    Private Sub frmMenuMaintenanceService_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor
        globalheadericon = 6
        updateQuit(1, picQuit)
        updateHome(1, picHome)
        updatePrint(1)
        ' The header is drawn at once so the form does not wait a full second for the first tick.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        picPrint.Visible = Not standbymode

        ' The idle timer is set up last, after all drawing is done.
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    Private Sub frmMenuMaintenanceService_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        menus.kickIdleExit(timerIdleExit)

        ' As with the mouse, KeyDown only draws the pressed image: Escape for quit, Ctrl+Escape
        ' for home and Enter for print.
        Select Case e.KeyCode
            Case Keys.Escape
                If (e.Control) Then
                    picHome_MouseDown(Nothing, Nothing)
                Else
                    picQuit_MouseDown(Nothing, Nothing)
                End If
            Case Keys.Enter
                picPrint_MouseDown(Nothing, Nothing)
        End Select
    End Sub

    Private Sub frmMenuMaintenanceService_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' The idle timer is restarted before the action, so the key release also counts as
        ' activity.
        menus.kickIdleExit(timerIdleExit)

        ' KeyUp runs the same actions the MouseUp handlers run; passing Nothing works because
        ' those handlers never read their arguments.
        Select Case e.KeyCode
            Case Keys.Escape
                If (e.Control) Then
                    picHome_MouseUp(Nothing, Nothing)
                Else
                    picQuit_MouseUp(Nothing, Nothing)
                End If
            Case Keys.Enter
                picPrint_MouseUp(Nothing, Nothing)
        End Select
    End Sub

End Class
