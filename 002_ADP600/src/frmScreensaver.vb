''' <summary>
''' Shows a full-screen 480x800 screensaver that slowly pans a background picture and bounces a
''' message with the date and time across it. Load picks a random JPEG, loadnewbackgroundimage
''' prepares the source bitmap and its pan offsets, and a 250 ms timer calls drawscreensaver to
''' compose each frame in an off-screen buffer and copy it to the form. The same timer closes the
''' form when communications data, RFID bytes or a scheduled export is waiting. It also switches the
''' lamp off after it has been idle too long. Any key or mouse release closes the form.
''' </summary>
Public Class frmScreensaver
    Dim bmSource As Bitmap
    Dim bmBuffer As Bitmap
    Private WithEvents timerRefresh As New Timer
    Dim swImageShownFor As New Stopwatch
    Dim g, gBuffer As Graphics
    Dim lastpresserposition As Integer
    Dim message As String
    Dim offsetBackX, offsetBackY As Integer
    Dim offsetMessageX, offsetMessageY As Integer
    Dim sfMessage As New SizeF
    Dim imageselected As Integer
    Dim imagefilenames() As String

    Private Sub frmScreensaver_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        'find the available screensavers
        Try
            imagefilenames = Nothing
            ' The user's own screensaver folder is used first; the built-in folder is used only if
            ' the user folder is missing or holds no JPEGs.
            If IO.Directory.Exists("\SDMemory\ADP600\User\Pictures\Screensavers") Then
                imagefilenames = (IO.Directory.GetFiles("\SDMemory\ADP600\User\Pictures\Screensavers", "*.jpg"))
            End If
            If imagefilenames Is Nothing OrElse imagefilenames.Count = 0 Then
                imagefilenames = (IO.Directory.GetFiles("\SDMemory\ADP600\Pictures\Screensavers", "*.jpg"))
            End If

            'Select a random screensaver
            Randomize()
            ' The Integer assignment rounds the product, so the index stays within 0 to Count-1;
            ' with 3 files and Rnd 0.8, 2*0.8=1.6 gives 2.
            imageselected = ((imagefilenames.Count - 1) * Rnd()) 'random number between 0 and #imagefiles-1
        Catch ex As Exception
            ' This leaves one empty entry, so the Count checks and index 0 used later stay in
            ' range.
            ReDim imagefilenames(0)
            imageselected = 0
        End Try

        'load background image
        loadnewbackgroundimage()

        'create image for double buffering
        bmBuffer = New Bitmap(480, 800)

        'initialise the rest of the graphic stuff
        g = Me.CreateGraphics
        ' The Graphics from CreateGraphics is kept for timer redraws, while Paint draws through
        ' its own e.Graphics; both go through the same buffer.
        gBuffer = Graphics.FromImage(bmBuffer)

        'moving outline
        message = lang.dialogs(667)
        ' The message is measured once so it starts centred on the 480x800 screen, and so
        ' drawscreensaver knows where its edges bounce.
        sfMessage = g.MeasureString(message, ftmenubutton)
        offsetMessageX = (240.0F - (sfMessage.Width / 2.0F))
        offsetMessageY = (400.0F - (sfMessage.Height / 2.0F))

        'start timers
        timerRefresh.Interval = 250
        timerRefresh.Enabled = True
    End Sub

    Private Sub loadnewbackgroundimage()
        'Check that the background image is the same aspect as the ADP500/600
        Try
            ' The previous bitmap is released first, because this runs again every time the timer
            ' rotates the picture.
            If bmSource IsNot Nothing Then bmSource.Dispose()
            bmSource = New Bitmap(imagefilenames(imageselected))

            If bmSource.Width < 480 And bmSource.Height < 800 Then
                ' When the picture is smaller than the screen in both directions, it is centred on
                ' a black canvas padded by twice the shortfall; a 400x700 picture gives a 560x900
                ' canvas, which leaves room to pan.
                Dim bm As Bitmap = New Bitmap(((480 - bmSource.Width) * 2) + bmSource.Width, ((800 - bmSource.Height) * 2) + bmSource.Height)
                Dim g As Graphics = Graphics.FromImage(bm)
                g.Clear(Color.Black)
                Dim imageold As Bitmap = New Bitmap(imagefilenames(imageselected))
                g.DrawImage(imageold, CInt((bm.Width / 2) - (imageold.Width / 2)), CInt((bm.Height / 2) - (imageold.Height / 2)))
                g.Dispose()
                imageold.Dispose()
                bmSource.Dispose()
                bmSource = bm
            End If
            swImageShownFor.Reset()
            swImageShownFor.Start()
        Catch ex As Exception
            ' If loading fails, a black 624x1040 canvas with a red notice at one third of its
            ' height is used, and it pans like a picture.
            bmSource = New Bitmap(624, 1040)
            Dim g As Graphics = Graphics.FromImage(bmSource)
            g.Clear(Color.Black)
            Dim message As String = "Unable to load screensaver!"
            Dim sfbig As SizeF = g.MeasureString(message, ftmenubutton)
            g.DrawString(message, ftmenubutton, New SolidBrush(Color.Red), (bmSource.Width / 2) - (sfbig.Width / 2), (bmSource.Height / 3) - (sfbig.Height / 2))
            g.Dispose()
            swImageShownFor.Reset()
            swImageShownFor.Start()
        End Try

        ' The offsets centre the 480x800 view on the source; for 624x1040 they are 72 and 120.
        offsetBackX = (bmSource.Width / 2) - 240.0F
        offsetBackY = (bmSource.Height / 2) - 400.0F
    End Sub

    Private Sub frmScreensaver_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        timerRefresh.Enabled = False
        ' Setting DialogResult closes the form when it is shown modally, and the timer is stopped
        ' first so no more frames are drawn.
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub


    Private Sub frmScreensaver_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        timerRefresh.Enabled = False
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub timerRefresh_Tick() Handles timerRefresh.Tick
        'refresh the background image?
        If imagefilenames.Count > 1 And swImageShownFor.Elapsed.TotalSeconds > 300 Then
            imageselected = imageselected + 1
            If imageselected >= imagefilenames.Count Then
                imageselected = 0
            End If
            loadnewbackgroundimage()
        End If
        drawscreensaver(g)

        'check if theres any comms data waiting / scheduled log export has occurred
        Dim datawaitingflag As Boolean = False
        ' Pending serial, TCP or USB data ends the screensaver so that it can be handled.
        If ComPort1.BytesToRead > 0 Or TCPDataAvailable() Or USBCommsDataAvailable() Then
            datawaitingflag = True
        End If
        'check for rfid data
        If ftdi_rfid_handle <> 0 Then
            Dim ftStatus As FT_STATUS
            Dim RxBytes As Integer
            Dim TxBytes As Integer
            Dim EventDWord As Integer
            ftStatus = D2XX_mod.FT_GetStatus(CInt(ftdi_rfid_handle), RxBytes, TxBytes, EventDWord)
            If RxBytes > 0 Then
                datawaitingflag = True
            End If
        End If
        'New Data
        If config.syslogopts.scheduledexportrequired Then datawaitingflag = True
        If config.savedresultsopts.scheduledexportrequired Then datawaitingflag = True
        If config.maint.scheduledexportrequired Then datawaitingflag = True
        'exit if some data is pending despatch
        If datawaitingflag Then
            ' Calling the KeyUp handler reuses its stop-and-close steps.
            frmScreensaver_KeyUp(Nothing, Nothing)
        Else
            'check if anything is in progress
            If digipol.lampstatus = 1 AndAlso ((digipolfullread.stage = classthreadfullread.stages.idle Or digipolfullread.stage >= classthreadfullread.stages.flagsdone) And (digipol.status = classdigipol.statuses.idle)) Then
                Dim diff As TimeSpan = DateAndTime.Now.Subtract(digipol.lamponwatchdog)
                If diff.TotalSeconds > config.service.lampidleoffsecs Then
                    digipol.LampOffOn(0) 'off
                End If
            End If
        End If
    End Sub

    Private Sub frmScreensaver_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        'redraw graphics
        drawscreensaver(e.Graphics)
    End Sub

    Private Sub drawscreensaver(ByRef g As Graphics)
        ' Static locals keep each direction between calls; they start at +1 and flip between +1
        ' and -1, and both Paint and the timer advance the positions.
        Static staticoffsetbackxdiff As Integer = 1
        Static staticoffsetbackydiff As Integer = 1
        Static staticoffsetmessagexdiff As Integer = 1
        Static staticoffsetmessageydiff As Integer = 1

        Dim srcrect As New Rectangle(0, 0, 480, 800)
        Dim desrect As New Rectangle(offsetBackX, offsetBackY, 480, 800)

        'draw background
        If bmSource.Width < 480 Or bmSource.Height < 800 Then
            gBuffer.Clear(Color.Black)
        End If
        ' The arguments are destination and then source, so srcrect fills the whole buffer and
        ' desrect picks the 480x800 window out of bmSource.
        gBuffer.DrawImage(bmSource, srcrect, desrect, GraphicsUnit.Pixel)

        'draw message on top
        drawStringGlow(gBuffer, message, ftmenubutton, stdbrushwhite, offsetMessageX, offsetMessageY - 10, Color.Black, False)

        '2nd message with date time
        Dim currdatetime As Date = DateAndTime.Now
        Dim tempstring As String = currdatetime.ToString("dd")
        If config.datetime.format = 0 Then
            ' Month names are read from entry 351+Month, which is 352 to 363; format 0 puts the
            ' day before the month.
            tempstring = tempstring + "-" + lang.names(351 + currdatetime.Month)
        Else
            tempstring = lang.names(351 + currdatetime.Month) + "-" + tempstring
        End If
        drawStringGlow(gBuffer, tempstring + DateAndTime.Now.ToString("-yyyy HH:mm:ss"), ftmenuvalue, stdbrushwhite, offsetMessageX, offsetMessageY + 10, Color.Black, False)

        'draw moving outline for 'message'
        Dim inneredge As Double = 10.0F
        Dim outeredge As Double = 20.0F
        Dim angle As Integer = 45
        ' Two small circles mark the centre of the spinner, at (offsetMessageX-20,
        ' offsetMessageY+height/2), to the left of the message.
        gBuffer.FillEllipse(sbtextonform, New Rectangle(offsetMessageX - 24, offsetMessageY + (sfMessage.Height / 2) - 4, 8, 8))
        gBuffer.FillEllipse(sbenabledtext, New Rectangle(offsetMessageX - 23, offsetMessageY + (sfMessage.Height / 2) - 3, 6, 6))
        Dim x1, x2, y1, y2 As Integer
        ' The spokes run from radius 10 to 20 at 45, 90 and so on up to 315 degrees, which is
        ' seven spokes; the loop stops before 360.
        Do
            x1 = offsetMessageX + (inneredge * Math.Cos(angletorads(angle))) - 20
            y1 = offsetMessageY + (inneredge * Math.Sin(angletorads(angle))) + (sfMessage.Height / 2)
            x2 = offsetMessageX + (outeredge * Math.Cos(angletorads(angle))) - 20
            y2 = offsetMessageY + (outeredge * Math.Sin(angletorads(angle))) + (sfMessage.Height / 2)
            drawlineblackoutline(x1, y1, x2, y2)
            angle += 45
        Loop Until angle >= 360

        'draw buffer to screen
        g.DrawImage(bmBuffer, 0, 0)

        'calculate next location
        If bmSource.Width > 480 Then
            offsetBackX = offsetBackX + staticoffsetbackxdiff
        End If
        If bmSource.Height > 800 Then
            offsetBackY = offsetBackY + staticoffsetbackydiff
        End If
        offsetMessageX = offsetMessageX + staticoffsetmessagexdiff
        offsetMessageY = offsetMessageY + staticoffsetmessageydiff

        'Reverse directions (if ended up at same position it will not matter)
        If offsetBackX = 0 Or offsetBackX = bmSource.Width - 480 Then
            staticoffsetbackxdiff = staticoffsetbackxdiff * -1
        End If
        If offsetBackY = 0 Or offsetBackY = bmSource.Height - 800 Then
            staticoffsetbackydiff = staticoffsetbackydiff * -1
        End If
        ' The message bounces when its left edge reaches 0 or its right edge reaches the 480-pixel
        ' edge, using the floored limit because the offsets are whole numbers.
        If offsetMessageX = 0 Or offsetMessageX = Math.Floor(480 - sfMessage.Width) Then
            staticoffsetmessagexdiff = staticoffsetmessagexdiff * -1
        End If
        If offsetMessageY = 0 Or offsetMessageY = Math.Floor(800 - sfMessage.Height) Then
            staticoffsetmessageydiff = staticoffsetmessageydiff * -1
        End If
    End Sub

    Private Sub drawlineblackoutline(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        ' The white line is drawn over four black copies shifted one pixel each way, so it stays
        ' visible on any background.
        Dim pblack As New Pen(Color.Black, 1)
        gBuffer.DrawLine(pblack, x1 - 1, y1, x2 - 1, y2)
        gBuffer.DrawLine(pblack, x1, y1 - 1, x2, y2 - 1)
        gBuffer.DrawLine(pblack, x1 + 1, y1, x2 + 1, y2)
        gBuffer.DrawLine(pblack, x1, y1 + 1, x2, y2 + 1)
        Dim pwhite As New Pen(Color.White)
        gBuffer.DrawLine(pwhite, x1, y1, x2, y2)
        pblack.Dispose()
        pwhite.Dispose()
    End Sub

    Private Function angletorads(ByVal angle As Double) As Double
        Return angle * Math.PI / 180
    End Function

End Class
