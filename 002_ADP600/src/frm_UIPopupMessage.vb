' Shows a modal message box with an optional icon, a word-wrapped message, up to three soft option
' buttons and Quit/Home buttons, then reports which one was chosen through msgpopup.result as a
' bit value. Load sizes and places the controls from msgpopup, Paint draws the message, and
' keyboard, mouse and timer handlers all end the dialog the same way: they set msgpopup.result and
' then DialogResult. Key and button presses act only on release, and only when the matching press
' was seen first, because the press stores a code in keydownvalue and the release checks it.
' Results are 1, 2 or 4 for options 0 to 2, 32 for Quit or Home, 64 for an RFID read, 128 for a
' stable reading, 256 for no RFID device and 512 for one device.
Option Strict On
Option Explicit On

Public Class frm_UIPopupMessage

    Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
    Private WithEvents timerRFIDReady As New System.Windows.Forms.Timer
    Private WithEvents timerTickReady As New System.Windows.Forms.Timer
    Private WithEvents timerIdleExit As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Each bmoptionN bitmap is created once in Load at its picture's size and redrawn in place by
    ''' drawOption, so a button's image is only valid when noofoptions covers its index.
    ''' </summary>
    Private bmquit, bmhome, bmoption0, bmoption1, bmoption2 As Bitmap
    ''' <summary>
    ''' noofoptions is the count of non-empty soft captions; curpos is the keyboard-selected option,
    ''' kept in 0 to noofoptions - 1 by the arrow keys.
    ''' </summary>
    Private noofoptions, curpos As Integer
    ''' <summary>
    ''' Holds the key or button code last pressed, so a release acts only when it matches that
    ''' press; 27 marks a pending Quit or Home.
    ''' </summary>
    Private keydownvalue As Integer = -1
    ''' <summary>
    ''' Stops every timer so that no tick can change msgpopup.result or DialogResult while the form
    ''' is closing.
    ''' </summary>
    Private Sub frm_UIPopupMessage_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerRFIDReady.Enabled = False
        timerTickReady.Enabled = False
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub
    ''' <summary>
    ''' Esc is passed to the Quit button, or to Home with Shift, through a dummy left-button event
    ''' so that keys and touches share one code path.
    ''' </summary>
    Private Sub frm_UIPopupMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim mea As New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left _
                    , 0, 0, 0, 0)
        keydownvalue = e.KeyValue
        ' Once a key is used, drawOptions starts highlighting the option at curpos.
        showcursor = True
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyValue
            Case 27 'esc
                If e.Shift Then
                    Call picHome_MouseDown(sender, mea)
                Else
                    Call picQuit_MouseDown(sender, mea)
                End If
            Case 13 'enter

        End Select

    End Sub
    ''' <summary>
    ''' Acts only when the released key matches the one recorded on KeyDown, so a key held down
    ''' while the form opened does not trigger anything.
    ''' </summary>
    Private Sub frm_UIPopupMessage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim mea As New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left _
                    , 0, 0, 0, 0)

        menus.kickIdleExit(timerIdleExit)
        If keydownvalue = e.KeyValue Then
            Select Case e.KeyValue
                Case 27 'esc
                    If e.Shift Then
                        Call picHome_MouseUp(sender, mea)
                    Else
                        Call picQuit_MouseUp(sender, mea)
                    End If
                Case 13 'enter
                    If curpos < noofoptions Then
                        ' The bit for the selected option, for example curpos 2 gives 2 ^ 2 = 4;
                        ' CInt is needed because ^ returns a Double.
                        msgpopup.result = CInt(2 ^ curpos)
                        DialogResult = Windows.Forms.DialogResult.OK
                    End If
                Case 37 'left
                    ' Left wraps around: with three options, moving left from 0 goes to 2.
                    curpos = curpos - 1
                    If curpos < 0 Then
                        curpos = noofoptions - 1
                    End If
                    drawOptions()
                Case 39 'right
                    ' Right wraps around: with three options, moving right from 2 goes back to 0.
                    curpos = curpos + 1
                    If curpos >= noofoptions Then
                        curpos = 0
                    End If
                    drawOptions()
            End Select
        End If

    End Sub
    ''' <summary>
    ''' Sets all the geometry before the first paint, then starts the device-polling timer, the
    ''' header timer and the idle timer.
    ''' </summary>
    Private Sub frm_UIPopupMessage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim bm As Bitmap
        Dim gx As Graphics
        Dim sw, sh As Integer
        Me.BackColor = mainbackcolour
        Me.Size = New Size(480, 800)
        picSeparator0.BackColor = separatorcolor

        'draw icon
        curpos = 0
        ' Resets the key state so that a key held over from the previous screen cannot fire a
        ' release action here.
        keydownvalue = 0
        If msgpopup.icon > 0 Then
            picIcon.Visible = True
            bm = New Bitmap(73, 73)
            gx = Graphics.FromImage(bm)
            ' The icons sit stacked in one resource strip in 73-pixel rows, so icon 1 is taken
            ' from y = 0 and icon 3 from y = 146.
            gx.DrawImage(My.Resources.bm_msgboxicons, New Rectangle(0, 0, 73, 73), _
                    New Rectangle(0, (73) * (msgpopup.icon - 1), 73, 73), GraphicsUnit.Pixel)
            picIcon.Image = bm
        Else
            picIcon.Visible = False
        End If

        'draw options
        countnumberofotions()
        If noofoptions > 0 Then
            ' The 448 pixels between the 16-pixel margins are shared among the buttons, with
            ' 6-pixel gaps. For example, three options give CInt((448 - 12) / 3) = 145, so the
            ' buttons sit at left 16, 167 and 318.
            sw = CInt((448 - (noofoptions - 1) * 6) / noofoptions)
            sh = measuretextheight(msgpopup.message, New RectangleF(0, 0, 356, 468), ftmenubutton)
            ' The buttons go below the message text, measured at the same 356-pixel width that
            ' Paint uses, and the height is then clamped so that the buttons stay on the 800-pixel
            ' form.
            sh = sh + picIcon.Top + 8
            If sh > 534 Then
                sh = 534
            ElseIf sh < 136 Then
                sh = 136
            End If
            picOption0.Width = sw
            picOption0.Top = sh + 64
            picOption0.Left = 16
            If noofoptions > 1 Then
                picOption1.Width = sw
                picOption1.Top = sh + 64
                picOption1.Left = 16 + sw + 6
                If noofoptions > 2 Then
                    picOption2.Width = sw
                    picOption2.Top = sh + 64
                    picOption2.Left = 16 + sw + 6 + sw + 6
                End If
            End If
        End If

        'draw quit and home 
        bmquit = New Bitmap(picQuit.Width, picQuit.Height)
        ' State 1 draws Quit and Home unpressed; the MouseDown handlers redraw them with state 2.
        Call updateQuit(1, picQuit)
        Call updateHome(1, picHome)

        If noofoptions > 0 Then bmoption0 = New Bitmap(picOption0.Width, picOption0.Height)
        If noofoptions > 1 Then bmoption1 = New Bitmap(picOption1.Width, picOption1.Height)
        If noofoptions > 2 Then bmoption2 = New Bitmap(picOption1.Width, picOption1.Height)

        drawOptions()

        ' Option pictures beyond the count are hidden, so they cannot be pressed or shown.
        picOption0.Visible = (noofoptions > 0)
        picOption1.Visible = (noofoptions > 1)
        picOption2.Visible = (noofoptions > 2)


        ' Counting FTDI devices is polled once a second; the other exit conditions are polled
        ' every 250 ms.
        If msgpopup.exitonftdiempty Or msgpopup.exitonftdisingle Then
            timerTickReady.Interval = 1000
        Else
            timerTickReady.Interval = 250
        End If
        timerTickReady.Enabled = True
        ' The header is drawn at once so that it is not blank until the first one-second tick.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub
    ''' <summary>
    ''' Each enabled exit condition is checked in turn. If several are true on one tick, the last
    ''' one checked sets the result that is kept.
    ''' </summary>
    Private Sub timerTickReady_Tick() Handles timerTickReady.Tick
        Dim rfid As String
        If msgpopup.exitontick Then
            ' Ends the dialog with 128 once the digitec status reads stable.
            If digitec.status = classDigiTEC.statuses.stable Then
                msgpopup.result = 128
                DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
        If msgpopup.exitonrfid Then
            rfid = ""
            ' Any successful RFID read ends the dialog with 64; the tag value itself is not kept.
            If ftdi.ReadRFID(CInt(ftdi_rfid_handle), rfid) Then
                msgpopup.result = 64
                DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
        If msgpopup.exitonftdiempty Then
            ' These two checks end the dialog when the FTDI RFID reader count reaches 0 (result
            ' 256) or 1 (result 512).
            If ftdi.noofdevices(instrument.ftdirfidserialno) = 0 Then
                msgpopup.result = 256
                DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
        If msgpopup.exitonftdisingle Then
            If ftdi.noofdevices(instrument.ftdirfidserialno) = 1 Then
                msgpopup.result = 512
                DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
    End Sub
    ''' <summary>
    ''' Highlights the option at curpos only after a key has set showcursor; otherwise all options
    ''' are drawn unpressed.
    ''' </summary>
    Private Sub drawOptions()
        If showcursor And curpos = 0 Then
            drawOption0(2)
        Else
            drawOption0(1)
        End If
        If showcursor And curpos = 1 Then
            drawOption1(2)
        Else
            drawOption1(1)
        End If
        If showcursor And curpos = 2 Then
            drawOption2(2)
        Else
            drawOption2(1)
        End If
    End Sub
    Private Sub frm_UIPopupMessage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim bm As Bitmap, rf As RectangleF
        'draw message
        bm = New Bitmap(371, 200)
        ' The message goes to the right of the icon in a 356-by-468 box, the same box Load
        ' measured to place the buttons.
        rf = New RectangleF(picIcon.Left + picIcon.Width + 22, picIcon.Top + 8, 356, 468)
        e.Graphics.Clear(mainbackcolour)
        drawStringLeftAlign(e.Graphics, msgpopup.message, ftmenubutton, sbtextonform, rf)
    End Sub
    ''' <summary>
    ''' Counts the non-empty entries among the first four softCaptions; the count sets the button
    ''' widths and how many option pictures are shown.
    ''' </summary>
    Private Sub countnumberofotions()
        noofoptions = 0
        If msgpopup.softCaptions(0) <> "" Then
            noofoptions = noofoptions + 1
        End If
        If msgpopup.softCaptions(1) <> "" Then
            noofoptions = noofoptions + 1
        End If
        If msgpopup.softCaptions(2) <> "" Then
            noofoptions = noofoptions + 1
        End If
        If msgpopup.softCaptions(3) <> "" Then
            noofoptions = noofoptions + 1
        End If
    End Sub
    ''' <summary>
    ''' Draws a new bitmap for each state change and shows it through menus.showimage.
    ''' </summary>
    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bm As Bitmap
        bm = New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(bm, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, bm)
    End Sub
    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bm As Bitmap
        bm = New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(bm, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, bm)
    End Sub
    ''' <summary>
    ''' Records code 27 so that the following MouseUp on Quit, or the Esc KeyUp, will close the
    ''' dialog.
    ''' </summary>
    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        keydownvalue = 27
        Call updateQuit(2, picQuit)
    End Sub
    ''' <summary>
    ''' Closes with Cancel and result 32 only when a Quit or Home press was recorded first.
    ''' </summary>
    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        If keydownvalue = 27 Then
            msgpopup.result = 32
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub
    ''' <summary>
    ''' Redraws the shared header bitmap with the popup title every second.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, msgpopup.title, False, Not frmBlankScreen.timerDrawInfoHeader.Enabled)
        picHeader.Image = headerbitmap
    End Sub
    Private Sub picOption_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picOption0.MouseDown, picOption1.MouseDown, picOption2.MouseDown
        Dim pic As PictureBox, itag As Integer
        pic = CType(sender, PictureBox)
        ' The option index comes from each picture's Tag, which must hold 0, 1 or 2.
        itag = CInt(pic.Tag)
        menus.kickIdleExit(timerIdleExit)
        Select Case itag
            Case 0
                drawOption0(2)
            Case 1
                drawOption1(2)
            Case 2
                drawOption2(2)
        End Select
    End Sub
    ''' <summary>
    ''' Always redraws the button unpressed, then closes with the option's bit, for example Tag 1
    ''' gives 2.
    ''' </summary>
    Private Sub picOption_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picOption0.MouseUp, picOption1.MouseUp, picOption2.MouseUp
        Dim pic As PictureBox, itag As Integer
        pic = CType(sender, PictureBox)
        itag = CInt(pic.Tag)
        Select Case itag
            Case 0
                drawOption0(1)
            Case 1
                drawOption1(1)
            Case 2
                drawOption2(1)
        End Select
        ' The index is checked against noofoptions before the result is set.
        If itag < noofoptions Then
            msgpopup.result = CInt(2 ^ itag)
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            ' A release that does not choose an option still restarts the idle countdown.
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub
    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        menus.kickIdleExit(timerIdleExit)
        ' Uses the same code, 27, as Quit, so releasing Home after pressing Quit is also accepted.
        keydownvalue = 27
        Call updateHome(2, picHome)
    End Sub
    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        If keydownvalue = 27 Then
            ' Adds the homepress flag to quittomeasurementdisplay before closing with result 32,
            ' the same result as Quit.
            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or _
                classmenu.enumquittomeasdisplay.homepress
            msgpopup.result = 32
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub
    ''' <summary>
    ''' When exitonidle is set, idle timeout acts as a Home press.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        If msgpopup.exitonidle Then
            menus.actionIdleExit(timerIdleExit)
            ' Sets the code that picHome_MouseUp checks, so that the call closes the dialog rather
            ' than just restarting the idle countdown.
            keydownvalue = 27
            Call picHome_MouseUp(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' These wrappers draw an option only when noofoptions shows that its bitmap exists.
    ''' </summary>
    Private Sub drawOption0(ByVal buttonstate As Integer)
        If noofoptions > 0 Then drawOption(bmoption0, picOption0, 0, buttonstate)
    End Sub

    Private Sub drawOption1(ByVal buttonstate As Integer)
        If noofoptions > 1 Then drawOption(bmoption1, picOption1, 1, buttonstate)
    End Sub

    Private Sub drawOption2(ByVal buttonstate As Integer)
        If noofoptions > 2 Then drawOption(bmoption2, picOption2, 2, buttonstate)
    End Sub

    ''' <summary>
    ''' Soft key n shows its caption, with its icon (if it has one) at the right as on the Select
    ''' keys.
    ''' </summary>
    Private Sub drawOption(ByRef bm As Bitmap, ByVal pic As PictureBox, ByVal index As Integer, ByVal buttonstate As Integer)
        ' Captions with an icon index above 0 use the image-right button style; the rest use a
        ' plain button.
        If msgpopup.softIcons(index) > 0 Then
            drawbuttonwithimageright(bm, msgpopup.softCaptions(index), msgpopup.softIcons(index), buttonstate, True)
        Else
            drawiconbutton(bm, buttonstate, msgpopup.softCaptions(index), MENUICONS_NONE, True, buttoncolouropt)
        End If
        pic.Image = bm
    End Sub
End Class
