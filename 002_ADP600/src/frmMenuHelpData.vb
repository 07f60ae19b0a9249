' Shows instrument information (hardware identity, software and driver versions, language, DHCP
' state and IP address) and can send the same report to a PDF file or a printer. Content is drawn
' into an offscreen bitmap that is copied onto the form, from Paint, from each one-second header
' timer tick and from the page toggle. The Load handler must fill the DHCP and IP fields before
' the first draw. The page, DHCP and IP fields are shared by the screen drawing and the print
' path. Keys are mapped onto the picture-box mouse handlers, and an idle timer sends the form
' home.
Imports System
Imports System.IO
Imports Microsoft.WindowsCE.Forms
Imports Microsoft.Win32
Imports System.Text

Public Class frmMenuHelpData

    ''' <summary>
    ''' Refreshed by collectipaddress on load and on every header tick. Shown on page 0 and passed
    ''' to both the PDF and the printer output.
    ''' </summary>
    Dim ipadd As String
    ''' <summary>
    ''' Holds "no" or "yes", read once from the registry on load and never refreshed by the timer.
    ''' </summary>
    Dim dhcpenabled As String
    ''' <summary>
    ''' Selects what drawinfo renders: 0 is hardware, software and network; 1 is the additional
    ''' notes list. The AddInfo button toggles it.
    ''' </summary>
    Dim page As Integer = 0
    ''' <summary>
    ''' Created once when the form object is built. It is used by each header timer tick to redraw
    ''' the info area outside the Paint event.
    ''' </summary>
    Dim gfrm As Graphics = Me.CreateGraphics

    ''' <summary>
    ''' Both timers are stopped so no tick redraws or triggers idle exit while the form closes.
    ''' </summary>
    Private Sub frmMenuHelpData_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False

        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' Mirrors a mouse press: Shift+Escape presses Home, plain Escape presses Quit and Enter
    ''' presses Print. The pressed handlers ignore their event arguments, so a dummy left-click at
    ''' (0,0) is enough.
    ''' </summary>
    Private Sub frmMenuHelpData_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim fakemouseevent As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        showcursor = True
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseDown(sender, fakemouseevent)
                Else
                    picQuit_MouseDown(sender, fakemouseevent)
                End If
            Case Keys.Enter
                picPrint_MouseDown(sender, fakemouseevent)
        End Select
    End Sub
    ''' <summary>
    ''' Completes the action started in KeyDown with the matching release handler, so a key behaves
    ''' like a press and release on the button.
    ''' </summary>
    Private Sub frmMenuHelpData_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim fakemouseevent As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseUp(sender, fakemouseevent)
                Else
                    picQuit_MouseUp(sender, fakemouseevent)
                End If
            Case Keys.Enter
                picPrint_MouseUp(sender, fakemouseevent)
        End Select
    End Sub

    Private Sub frmMenuHelpData_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The registry value is used as an index into this array: 0 gives "no" and 1 gives "yes".
        Dim enable(1) As String
        enable(0) = "no"
        enable(1) = "yes"
        page = 0

        Dim regkey As RegistryKey
        regkey = Registry.LocalMachine.OpenSubKey("Comm\FEC1\Parms\Tcpip", True)
        dhcpenabled = enable(regkey.GetValue("EnableDHCP", ""))
        regkey.Close()
        ' The IP must be known before the direct tick call below draws the info area.
        collectipaddress()


        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        ' The AddInfo button, and so page 1, is reachable only when the instrument has a notes
        ' list other than "none".
        picAddInfo.Visible = (instrument.modlist <> "none")

        ' State 1 is the released look. The MouseDown handlers pass 2 for pressed.
        updateQuit(1, picQuit)
        updateHome(1, picHome)
        updateAddInfo(1)
        updatePrint(1)

        ' Calls the tick directly so the header and info appear at once instead of after the first
        ' one-second interval.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        menus.setupIdleExit(timerIdleExit, 0)
    End Sub


    ''' <summary>
    ''' Each tick rebuilds the header, re-reads the IP address and redraws the current page, so a
    ''' cable plugged in or pulled shows up within about a second.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, lang.names(4), False, False)
        picHeader.Image = headerbitmap
        collectipaddress()
        drawinfo(gfrm)
    End Sub


    ''' <summary>
    ''' After the idle action, a Home release is simulated. That sets the homepress flag and closes
    ''' with OK. Passing Nothing is accepted because that handler does not read its event arguments.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        picHome_MouseUp(picHome, Nothing)
    End Sub


    ''' <summary>
    ''' Builds a fresh bitmap the size of the picture box, draws the button in the given state and
    ''' hands it to menus.showimage. The parameter hides the form's own picQuit field.
    ''' </summary>
    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim img As New Bitmap(picQuit.Width(), picQuit.Height())

        drawiconbutton(img, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        menus.showimage(picQuit, img)
    End Sub
    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picvar As PictureBox)
        Dim img As New Bitmap(picvar.Width(), picvar.Height())

        drawiconbutton(img, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        menus.showimage(picvar, img)
    End Sub

    Private Sub updateAddInfo(ByVal buttonstate As Integer)
        Dim img As New Bitmap(picAddInfo.Width(), picAddInfo.Height())

        drawiconbutton(img, buttonstate, lang.keyrefs(39), MENUICONS_INFO, True, buttoncolouropt)

        menus.showimage(picAddInfo, img)
    End Sub

    Private Sub updatePrint(ByVal buttonstate As Integer)

        ' When record mode is manual or batch, or no printer is set, the button is always drawn
        ' with state 0 whatever state is asked for. picPrint_MouseUp tests the same condition, so
        ' the two must be changed together.
        If config.record.mode = outputrecordmode.maunal Or config.record.mode = outputrecordmode.batchmode Or config.record.printer = outputprinter.noprinter Then
            'disabled
            drawiconbutton(picPrint, 0, lang.keyrefs(5), MENUICONS_PRINT, True, buttoncolouropt)
        Else
            'printer enabled
            drawiconbutton(picPrint, buttonstate, lang.keyrefs(5), MENUICONS_PRINT, True, buttoncolouropt)
        End If
    End Sub


    ''' <summary>
    ''' Press only redraws the button. The action happens on release.
    ''' </summary>
    Private Sub picQuit_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2, picQuit)
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        ' Unlike Home, Quit closes without setting any quittomeasurementdisplay flag.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2, picHome)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        ' OR keeps any flag bits already set and adds homepress.
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub picAddInfo_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picAddInfo.MouseDown
        menus.kickIdleExit(timerIdleExit)
        updateAddInfo(2)
    End Sub

    ''' <summary>
    ''' Toggles page 0 to 1 and 1 back to 0. It uses a local Graphics, hiding the field, which is
    ''' disposed straight after drawing.
    ''' </summary>
    Private Sub picAddInfo_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picAddInfo.MouseUp
        Dim gfrm As Graphics
        menus.kickIdleExit(timerIdleExit)

        page = page + 1
        If page > 1 Then page = 0
        gfrm = Me.CreateGraphics

        drawinfo(gfrm)
        gfrm.Dispose()

        updateAddInfo(1)

    End Sub

    ''' <summary>
    ''' Any repaint of the form redraws the info area with the paint Graphics.
    ''' </summary>
    Private Sub frmMenuHelpData_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        drawinfo(e.Graphics)

    End Sub

    ''' <summary>
    ''' Rows step 30 px down the bitmap. Each section title gets a rule from 8 px right of the text
    ''' to x=448 at half the text height. If "Hardware" measures 90 by 20, the rule runs from x=122
    ''' to 448 at y=10.
    ''' </summary>
    Private Sub drawinfo(ByVal e As Graphics)
        Dim linespacing As Integer = 30
        Dim x As Integer = 0

        ' The width is fixed at 480 and the height is the screen height less 82. For example, a
        ' 272-pixel screen gives 190 px.
        Dim bm As New Bitmap(480, _
                             screenheight - 78 - 4)

        Dim mygraphics As Graphics = Graphics.FromImage(bm)
        Dim blackpen As New Pen(Color.Black)

        Dim outputstring As String = ""
        Dim Size As System.Drawing.SizeF

        mygraphics.Clear(mainbackcolour)

        ' Page 0 row offsets are: Hardware 0, serial 30, model 60, chassis 90, Software 150,
        ' application 180 through language 360, Network 420, DHCP 450 and IP 480.
        If page = 0 Then

            'Hardware
            mygraphics.DrawString("Hardware", ftmenubutton, sbtextonform, 24, x)

            size = mygraphics.MeasureString("Hardware", ftmenubutton)
            mygraphics.DrawLine(blackpen, _
                        CInt(24 + size.Width + 8), _
                        CInt(x + (size.Height / 2)), _
                        448, _
                        CInt(x + (size.Height / 2)))

            'serial no.
            x = x + linespacing
            drawVersionData(mygraphics, x, "Serial No:", instrument.serialno, "")
            'model 
            x = x + linespacing
            drawVersionData(mygraphics, x, "Model:", instrument.model, "")
            'chassis
            x = x + linespacing
            drawVersionData(mygraphics, x, "Chassis:", instrument.chassis, "")

            x = x + linespacing

            'Software version
            x = x + linespacing
            mygraphics.DrawString("Software", ftmenubutton, sbtextonform, 24, x)

            size = mygraphics.MeasureString("Software", ftmenubutton)
            mygraphics.DrawLine(blackpen, _
                        CInt(24 + size.Width + 8), _
                        CInt(x + (size.Height / 2)), _
                        448, _
                        CInt(x + (size.Height / 2)))
            'Application version
            x = x + linespacing
            drawVersionData(mygraphics, x, "Application:", instrument.softwareinfo.application.outputcodever(), "Rev. " & instrument.softwareinfo.application.outputrev(True))
            'Hardware Driver version
            x = x + linespacing
            drawVersionData(mygraphics, x, "Hardware Driver:", instrument.softwareinfo.hardware.outputcodever(), "Rev. " & instrument.softwareinfo.hardware.outputrev(True))
            'Keypad Driver verion
            x = x + linespacing
            drawVersionData(mygraphics, x, "Keypad Driver:", instrument.softwareinfo.keypad.outputcodever(), "")
            'Detector Driver version
            x = x + linespacing
            drawVersionData(mygraphics, x, "Detector Driver:", instrument.softwareinfo.detector.outputcodever, "Rev. " & instrument.softwareinfo.detector.outputrev(True))
            'Pol PIC version
            x = x + linespacing
            drawVersionData(mygraphics, x, "Polarimeter Controller:", instrument.softwareinfo.polboard.outputcodever, "Rev. " & instrument.softwareinfo.polboard.outputrev(True))
            'OEM Platform Version
            x = x + linespacing
            drawVersionData(mygraphics, x, "Software Platform:", instrument.softwareinfo.platform.outputcodever(), "Rev. " & instrument.softwareinfo.platform.outputrev(True))
            ' language
            x = x + linespacing
            drawVersionData(mygraphics, x, "Language:", lang.code & "-" & lang.version, "Rev. " & lang.revision)

            'Blank space
            x = x + linespacing

            'network connections status
            x = x + linespacing
            mygraphics.DrawString("Network", ftmenubutton, sbtextonform, 24, x)

            size = mygraphics.MeasureString("Network", ftmenubutton)
            mygraphics.DrawLine(blackpen, _
                        CInt(24 + size.Width + 8), _
                        CInt(x + (size.Height / 2)), _
                        448, _
                        CInt(x + (size.Height / 2)))
            'DHCP
            x = x + linespacing
            drawVersionData(mygraphics, x, "DHCP:", dhcpenabled, "")
            x = x + linespacing
            drawVersionData(mygraphics, x, "IP Address:", ipadd, "")
        Else
            'Hardware
            mygraphics.DrawString("Hardware", ftmenubutton, sbtextonform, 24, x)

            size = mygraphics.MeasureString("Hardware", ftmenubutton)
            mygraphics.DrawLine(blackpen, _
                        CInt(24 + size.Width + 8), _
                        CInt(x + (size.Height / 2)), _
                        448, _
                        CInt(x + (size.Height / 2)))

            'Model list
            x = x + linespacing
            ' Tab-separated notes become one entry per line with a trailing comma. For example,
            ' "A<tab>B" becomes "A," then "B" on the next line.
            outputstring = instrument.modlist.Replace(Chr(9), "," & vbCrLf)

            drawVersionData(mygraphics, x, "Additional Notes:", outputstring, "")

            x = x + linespacing

        End If


        ' The page is composed offscreen and copied in one DrawImage at y=94, so the target
        ' receives the whole page at once.
        e.DrawImage(bm, 0, 94)
        blackpen.Dispose()
        mygraphics.Dispose()
        bm.Dispose()
    End Sub

    Private Sub picPrint_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPrint.MouseDown
        menus.kickIdleExit(timerIdleExit)
        updatePrint(2)
    End Sub

    ''' <summary>
    ''' Outputs the report to PDF or to a connected printer according to config.record.printer. It
    ''' shows a confirmation popup only when output succeeded. The idle timer is disabled for the
    ''' duration and restarted at the end.
    ''' </summary>
    Private Sub picPrint_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPrint.MouseUp

        Dim txtbuilder As New StringBuilder
        Dim currenttime As DateTime = Now()
        Dim currentdate As String
        Dim PrintOK As Boolean = True
        Dim i As Integer
        Dim modelinfo() As String

        ' check that printer is enabled, if not exit
        timerIdleExit.Enabled = False


        ' Same disabled-printer test as updatePrint. In that case the idle timer, disabled just
        ' above, is restarted and no popup is shown.
        If config.record.mode = outputrecordmode.maunal Or config.record.mode = outputrecordmode.batchmode Or config.record.printer = outputprinter.noprinter Then
            menus.kickIdleExit(timerIdleExit)
            Exit Sub
        Else
            If config.record.printer = outputprinter.pdf Then

                ' The file name is the serial number, a yyMMdd_HHmmss timestamp and
                ' "_InformationReport.pdf", so each press creates a separate file.
                Dim filename As String = instrument.serialno & "_" & Now.ToString("yyMMdd_HHmmss") & "_InformationReport.pdf"
                PrintOK = pdfoutput.outputinstrumentinforeport(filename, instrument.softwareinfo, dhcpenabled, ipadd)
                If PrintOK Then

                    ' compute md5 hash
                    Dim md5Hash(15) As Byte
                    ' The 16-byte MD5 of the written file goes into the syslog entry only when
                    ' hashing succeeds. PrintOK stays True either way, so the popup still appears.
                    If Md5HashCalcAndWriteFile(pdfoutput.path & filename, md5Hash) Then
                        syslog.add(classsyslog.types.pdffile, "Information Report created (File " & filename & ", MD5 " & Md5HashFormat(md5Hash) & ")")
                    End If


                End If

            ElseIf openprinterconnection(0, Nothing) Then

                'terminate print, flush and send formfeed to printer
                sendstringtoprinter(" \r\n", config.record.printer)

                'title
                sendstringtoprinter("Instrument Information\r\n", config.record.printer)
                sendstringtoprinter("----------------------\r\n", config.record.printer)
                'date and time stamp
                currentdate = currenttime.ToString(config.datetime.currentdateformat) & " " & currenttime.ToString("HH:mm")
                ' The date uses the configured date format plus a 24-hour time. The builder is
                ' emptied right after so it can be reused.
                txtbuilder.AppendFormat("Printed {0}\r\n\r\n", currentdate)
                sendstringtoprinter(txtbuilder.ToString, config.record.printer)
                txtbuilder.Length = 0

                sendstringtoprinter("Hardware\r\n", config.record.printer)
                sendstringtoprinter(New String("-", 24) & "\r\n", config.record.printer)
                'serial no.
                sendstringtoprinter(format24coldata("Serial No:", instrument.serialno, 0, 10), config.record.printer)
                ' Location is printed only when it is set to something other than "-" or empty.
                If config.glp.instrlocation <> "-" And config.glp.instrlocation <> "" Then
                    sendstringtoprinter(format24coldata("Location:", config.glp.instrlocation, 0, 10), config.record.printer)
                End If
                'model 
                sendstringtoprinter(format24coldata("Model:", instrument.model, 0, 10), config.record.printer)
                'chassis
                sendstringtoprinter(format24coldata("Chassis:", instrument.chassis, 0, 10), config.record.printer)
                ' additional notes
                If instrument.modlist <> "none" Then
                    ' The first tab-separated entry is printed under "Add Notes:" and each later
                    ' entry gets an empty label as a continuation row. For example,
                    ' "A<tab>B<tab>C" prints three rows.
                    modelinfo = instrument.modlist.Split(Chr(9))
                    sendstringtoprinter(format24coldata("Add Notes:", modelinfo(0), 0, 10), config.record.printer)
                    For i = 1 To modelinfo.Count - 1
                        sendstringtoprinter(format24coldata("", modelinfo(i), 0, 10), config.record.printer)
                    Next
                End If
                ' blank line
                sendstringtoprinter(" \r\n", config.record.printer)

                'Software version
                sendstringtoprinter("Software\r\n", config.record.printer)
                sendstringtoprinter(New String("-", 24) & "\r\n", config.record.printer)
                'Application version
                sendstringtoprinter(format24coldata("Application:", instrument.softwareinfo.application.output24col(), 0, 10), config.record.printer)
                'Hardware Driver version
                sendstringtoprinter(format24coldata("Hardware:", instrument.softwareinfo.hardware.output24col(), 0, 10), config.record.printer)
                'Keypad Driver verion
                sendstringtoprinter(format24coldata("Keypad:", instrument.softwareinfo.keypad.outputcodever(), 0, 10), config.record.printer)
                'Detector Driver version
                sendstringtoprinter(format24coldata("Detector:", instrument.softwareinfo.detector.output24col, 0, 10), config.record.printer)
                'Pol PIC version
                sendstringtoprinter(format24coldata("Polarimeter:", instrument.softwareinfo.polboard.output24col, 0, 10), config.record.printer)
                'OEM Platform Version
                sendstringtoprinter(format24coldata("Platform:", instrument.softwareinfo.platform.output24col(), 0, 10), config.record.printer)
                ' language
                sendstringtoprinter(format24coldata("Language:", lang.code & "-" & lang.version & " " & lang.revision, 0, 10), config.record.printer)
                ' blank line
                sendstringtoprinter(" \r\n", config.record.printer)

                'network connections status
                sendstringtoprinter("Network\r\n", config.record.printer)
                sendstringtoprinter(New String("-", 24) & "\r\n", config.record.printer)
                'DHCP
                sendstringtoprinter(format24coldata("DHCP:", dhcpenabled, 0, 10), config.record.printer)
                sendstringtoprinter(format24coldata("IP Add.:", ipadd, 0, 10), config.record.printer)

                'terminate print, flush and send formfeed to printer
                sendformfeedtoprinter(config.record.printer)
                ' Only the ethernet printer connection is closed here.
                If config.record.printer = outputprinter.ethernet Then
                    closenetworkprinterconnection()
                End If

            Else
                ' The printer connection could not be opened, so no confirmation popup is shown.
                PrintOK = False
            End If
        End If

        If PrintOK Then msgpopup.showdialog(lang.names(4), lang.dialogs(431), lang.keyrefs(16), 2, False, False, False, False, False, True)

        updatePrint(1)

        ' If any code run during printing set a quittomeasurementdisplay flag, the form closes
        ' with OK instead of staying open.
        If menus.quittomeasurementdisplay <> 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

        ' Restarts the idle countdown that was disabled at the start of printing.
        menus.kickIdleExit(timerIdleExit)

    End Sub

    ''' <summary>
    ''' When Ethernet is not connected, the literal "Not connected" replaces the address both on
    ''' screen and in printed or PDF output.
    ''' </summary>
    Private Sub collectipaddress()

        If EthernetConnected() Then
            ipadd = GetIPv4Address()
        Else
            ipadd = "Not connected"
        End If

    End Sub
End Class
