' Shows a modal PIN keypad and reports how it closed through the public result field, set
' alongside DialogResult. Callers set pinlen, title, caption and the allow and show flags before
' showing the form; Load then builds every button bitmap, clears the entered PIN and starts the
' header, RFID and idle timers. Touch and hardware keys go through the same handlers: a press
' draws the button pressed and records it, and the release does the work, so key events are
' replayed as synthetic mouse events. Digits build up in enteredpin and are painted as centred
' asterisks. Select, Quit, Home, Change, a matched RFID tag or the idle timeout set result and
' DialogResult, and setting DialogResult ends the modal form.
Imports ADP600.classusers
Imports System.ComponentModel
Imports Microsoft.WindowsCE.Forms

Partial Public Class frm_UIPasswordEntry

    ''' <summary>
    ''' Repeats the header drawing once a second while the form is open.
    ''' </summary>
    Private WithEvents timerKeyHeld As New Timer
    Private WithEvents timerKeyTimeout As New Timer
    Private WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' Polls the RFID reader; it runs only when allowrfid was set before Load.
    ''' </summary>
    Private WithEvents timerRFID As New Timer
    ''' <summary>
    ''' Toggles the RFID symbol between two frames every 500 ms.
    ''' </summary>
    Private WithEvents timerRFIDSymbolFlash As New Timer
    ''' <summary>
    ''' Restarted by menus.kickIdleExit on each input; its tick acts as a Home press.
    ''' </summary>
    Private WithEvents timerIdleExit As New Timer

    ''' <summary>
    ''' Indexed by the digit in each key's Tag, so each digit key owns one slot.
    ''' </summary>
    Dim bmnumbuttons(12) As Bitmap
    Dim ftnum As Font = ftboldarial

    Dim bmquit As Bitmap, bmhome As Bitmap, bmbackspace As Bitmap, bmchange As Bitmap, bmselect As Bitmap
    ''' <summary>
    ''' Alternates between 0 and 1 and selects which frame of the RFID symbol strip is drawn.
    ''' </summary>
    Dim rfidflashingframe As Byte

    Dim bmEnteredPIN As Bitmap

    ''' <summary>
    ''' Digit of the key currently held down, or -1 when none is, so that a release counts only on
    ''' the key that was pressed.
    ''' </summary>
    Dim keydownvalue As Integer = -1

    Public buttonheld As Boolean
    Public enteredpin As String
    Public pinlen As Byte
    Public title As String
    Public caption As String
    ''' <summary>
    ''' Load sets this to QUIT, so a form closed by any path that does not set it reports QUIT.
    ''' </summary>
    Public result As enumpasswordentryresult
    Public allowoverride As Boolean

    Public showchange As Boolean

    Public allowrfid As Boolean
    Public loggedinrfid As Boolean

    ''' <summary>
    ''' 0 normally; 1 once the hidden key has put a leading "*" marker in enteredpin, which raises
    ''' the allowed length by 2 and is left out of the painted asterisks.
    ''' </summary>
    Dim [override] As Byte

    ''' <summary>
    ''' Shared by every command button: the press sets it and the release acts only if it is set.
    ''' </summary>
    Dim buttondown As Boolean

    ''' <summary>
    ''' The ten digit keys share one pair of handlers that tell them apart by Tag, so they are wired
    ''' here instead of with Handles clauses.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf frmNumericEntry_Load
        AddHandler picNum1B.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum1B.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum1A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum1A.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum1C.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum1C.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum2C.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum2C.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum2A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum2A.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum2B.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum2B.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum3C.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum3C.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum3A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum3A.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum3B.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum3B.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum4A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum4A.MouseDown, AddressOf picNum_MouseDown
    End Sub


    ''' <summary>
    ''' Every timer is stopped here, however the form closes, so none ticks after it; Load starts
    ''' them again.
    ''' </summary>
    Private Sub frm_UIPasswordEntry_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        stopalltimers()
    End Sub


    Private Sub frm_UIPasswordEntry_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Keys are mapped to the same handlers as touch so that a key press only draws the button
        ' pressed, and the action comes on KeyUp.
        Dim fakemouseargs As MouseEventArgs = New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        Select Case e.KeyCode
            Case Keys.Escape
                ' Shift+Escape is Home; plain Escape is Quit.
                If e.Shift Then
                    picHome_MouseDown(sender, fakemouseargs)
                Else
                    picQuit_MouseDown(sender, fakemouseargs)
                End If
            Case Keys.Enter
                picSelect_MouseDown(sender, fakemouseargs)
            Case Keys.Back
                picBackspace_MouseDown(sender, fakemouseargs)
            Case Keys.D0 To Keys.D9
                ' The sender must be the matching keypad PictureBox, because picNum_MouseDown
                ' reads the digit from its Tag.
                picNum_MouseDown(keytopic(e), New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
        End Select
        menus.kickIdleExit(timerIdleExit)
    End Sub


    Private Sub frm_UIPasswordEntry_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim mouseup As MouseEventArgs = New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseUp(sender, mouseup)
                Else
                    picQuit_MouseUp(sender, mouseup)
                End If
            Case Keys.Enter
                picSelect_MouseUp(sender, mouseup)
            Case Keys.Back
                picBackspace_MouseUp(sender, mouseup)
            Case Keys.D0 To Keys.D9
                picNum_MouseUp(keytopic(e), New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            Case Keys.Left, Keys.Right
                ' Left or Right arrow stands in for a tap on the hidden override area.
                picHiddenNumA_Click(sender, Nothing)
        End Select
    End Sub
    ''' <summary>
    ''' Button states used here are 2 while pressed and 1 when released.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer)

        drawiconbutton(bmquit, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        picQuit.Image = bmquit
    End Sub
    Private Sub updateHomeButton(ByVal buttonstate As Integer)

        drawiconbutton(bmhome, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        picHome.Image = bmhome
    End Sub

    Private Sub updateSelectButton(ByVal buttonstate As Integer)

        drawbuttonwithimageright(bmselect, lang.keyrefs(16), 25, buttonstate, True)
        picSelect.Image = bmselect

    End Sub
    Private Sub updateBackspaceButton(ByVal buttonstate As Integer)

        drawbuttonwithimageright(bmbackspace, lang.keyrefs(9), 27, buttonstate, True)
        picBackspace.Image = bmbackspace

    End Sub


    Private Sub picQuit_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuitButton(2)
        buttondown = True
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        ' Quit acts only if its press set buttondown; timers are stopped first so that no RFID or
        ' idle tick can overwrite result.
        If buttondown Then
            stopalltimers()

            result = enumpasswordentryresult.QUIT
            DialogResult = Windows.Forms.DialogResult.Cancel

            buttondown = False
        End If

    End Sub

    Private Sub picSelect_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSelect.MouseDown
        updateSelectButton(2)
        buttondown = True
    End Sub

    Private Sub picSelect_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSelect.MouseUp
        If buttondown Then
            updateSelectButton(1)

            ' Accepts when the length is exactly pinlen, or pinlen + 2 once the override marker is
            ' in. For example, with pinlen 4 that is four digits, or "*" plus five digits. When
            ' allowoverride is set, any length is accepted, including none.
            If allowoverride Or enteredpin.Length = pinlen + [override] * 2 Then
                stopalltimers()
                result = enumpasswordentryresult.ENTER
                DialogResult = Windows.Forms.DialogResult.OK
            End If
            buttondown = False
        End If
    End Sub

    Private Sub stopalltimers()
        timerKeyHeld.Enabled = False
        timerRFID.Enabled = False
        timerRFIDSymbolFlash.Enabled = False
        timerUpdateHeader.Enabled = False
        timerKeyTimeout.Enabled = False
        timerIdleExit.Enabled = False
    End Sub
    ''' <summary>
    ''' Redraws the shared header bitmap with the title. Load also calls it once directly so the
    ''' header appears before the first tick.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub picBackspace_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackspace.MouseDown
        updateBackspaceButton(2)
        buttondown = True

    End Sub

    Private Sub picBackspace_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackspace.MouseUp
        If buttondown Then
            updateBackspaceButton(1)

            ' Backspace clears the whole entry and the override marker, not just the last digit.
            enteredpin = ""
            [override] = 0
            picEnteredPIN.Refresh()
            buttondown = False
        End If

        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picEnteredPIN_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picEnteredPIN.Paint

        Dim g As Graphics = Graphics.FromImage(bmEnteredPIN)


        ' Centres the visible asterisks at a 59-pixel pitch. With a width of 400 and four stars:
        ' 400/2 − 4·59/2 = 200 − 118 = 82, so the stars start at x = 82.
        Dim pinstart As Integer = picEnteredPIN.Width / 2 - (enteredpin.Length - [override]) * 59 / 2
        Dim i As Integer

        g.Clear(mainbackcolour)

        ' The font is created and disposed on every paint rather than kept as a field.
        Dim f As Font = CreateFont("Tahoma", 84, CType(1, LogFontWeight), LogFontQuality.ClearType)
        ' Stops short of the last override characters, so with the marker set the "*" marker adds
        ' no extra star.
        For i = 0 To enteredpin.Length - 1 - [override]
            g.DrawString("*", f, sbtextonform, i * 59 + pinstart, 6)
        Next
        f.Dispose()

        ' Drawn here as well as by the flash timer, so the symbol survives a full repaint of the
        ' PIN box.
        If allowrfid Then Me.drawRFIDSymbol(g)

        ' The whole image is composed off-screen first and then copied in one draw.
        e.Graphics.DrawImage(bmEnteredPIN, 0, 0)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Maps hardware digits onto the keypad layout: 7-8-9 on row 1, 4-5-6 on row 2, 1-2-3 on row 3
    ''' and 0 at row 4. Any other key falls to 9, but the callers only pass D0 to D9.
    ''' </summary>
    Private Function keytopic(ByVal e As KeyEventArgs) As PictureBox
        Select Case e.KeyCode
            Case Keys.D0
                Return picNum4A
            Case Keys.D1
                Return picNum3A
            Case Keys.D2
                Return picNum3B
            Case Keys.D3
                Return picNum3C
            Case Keys.D4
                Return picNum2A
            Case Keys.D5
                Return picNum2B
            Case Keys.D6
                Return picNum2C
            Case Keys.D7
                Return picNum1A
            Case Keys.D8
                Return picNum1B
            Case Else '9
                Return picNum1C
        End Select
    End Function
    Private Sub picChange_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picChange.MouseDown
        updateChange(2)
        buttondown = True
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picChange_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picChange.MouseUp
        ' The idle timer is held off while the release is handled and restarted at the end.
        timerIdleExit.Enabled = False
        If buttondown Then
            updateChange(1)
            ' Change returns OK like Select, so callers must read result to tell CHANGE from
            ' ENTER.
            If showchange And users.fastchange Then
                result = enumpasswordentryresult.CHANGE
                DialogResult = Windows.Forms.DialogResult.OK
            End If
            buttondown = False
        End If

        menus.kickIdleExit(timerIdleExit)
    End Sub


    Private Sub timerRFID_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerRFID.Tick
        Dim s As String = ""
        Dim i As Integer = -1

        ' The timer is disabled during the read so no tick can start while this one is still
        ' handling a tag.
        timerRFID.Enabled = False

        If ftdi.ReadRFID(ftdi_rfid_handle, s) Then
            users.findtagid(s, i)
            ' findtagid's result is treated as 1-based: only a positive value is a match, and it
            ' is reduced by one to index users.member. The matched member's PIN becomes
            ' enteredpin, so the caller sees the same result as a typed PIN.
            If i > 0 Then
                i -= 1
                enteredpin = users.member(i).pin
                loggedinrfid = True
                result = enumpasswordentryresult.ENTER
                DialogResult = Windows.Forms.DialogResult.OK
            End If

        End If
        ' Polling continues until a tag has been accepted.
        If result <> enumpasswordentryresult.ENTER Then timerRFID.Enabled = True

    End Sub

    Private Sub picHome_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        buttondown = True
        updateHomeButton(2)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        If buttondown Then
            ' Adds the homepress flag to quittomeasurementdisplay with Or, keeping any flags
            ' already set, and leaves the form with QUIT as Quit does.
            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            result = enumpasswordentryresult.QUIT

            DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub picSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picSelect.Click

    End Sub

    Private Sub picHiddenNumA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picHiddenNumA.Click
        ' The marker can only be placed first, into an empty entry, and only when allowoverride is
        ' set.
        If enteredpin = "" And allowoverride Then
            [override] = 1
            enteredpin &= "*"
        End If
        menus.kickIdleExit(timerIdleExit)
    End Sub


    Private Sub timerRFIDSymbolFlash_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerRFIDSymbolFlash.Tick
        rfidflashingframe = rfidflashingframe Xor 1

        ' Draws straight onto the control without a full repaint, so the asterisks are left alone.
        Dim g = picEnteredPIN.CreateGraphics
        Me.drawRFIDSymbol(g)
        g.Dispose()

    End Sub
    Private Sub drawRFIDSymbol(ByRef g As Graphics)

        ' The source rectangle's x is 25 for frame 0 and 50 for frame 1. Both frames are 25×17
        ' pixels at y = 51 in the resource strip, and they are drawn at (18, 0) in the PIN box.
        Dim drawrectangle As New Rectangle(25 + rfidflashingframe * 25, 51, 25, 17)

        Dim destrectangle As New Rectangle(18, 0, 25, 17)
        g.DrawImage(My.Resources.bm_RFIDsymbolsSmall, destrectangle, drawrectangle, GraphicsUnit.Pixel)


    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)

        ' buttondown is forced on so that the guard in picHome_MouseUp passes, making a timeout
        ' act exactly like a Home press.
        buttondown = True
        picHome_MouseUp(Nothing, Nothing)

    End Sub

    Private Sub frmNumericEntry_Load(ByVal sender As Object, ByVal e As EventArgs)
        Me.BackColor = mainbackcolour
        picSeparator0.BackColor = separatorcolor
        picSeparator1.BackColor = separatorcolor
        picSeparator2.BackColor = separatorcolor

        ' Every button bitmap is sized to its control here, before the update routines draw into
        ' them.
        bmquit = New Bitmap(picQuit.Width, picQuit.Height)
        bmhome = New Bitmap(picHome.Width, picHome.Height)
        bmbackspace = New Bitmap(picBackspace.Width, picBackspace.Height)
        bmchange = New Bitmap(picChange.Width, picChange.Height)
        bmselect = New Bitmap(picSelect.Width, picSelect.Height)
        bmEnteredPIN = New Bitmap(picEnteredPIN.Width, picEnteredPIN.Height)
        updateQuitButton(1)
        updateHomeButton(1)
        updateSelectButton(1)
        updateBackspaceButton(1)
        ' The button is hidden when showchange is false. updateChange still draws it, disabled
        ' unless fast change is also on.
        picChange.Visible = showchange
        updateChange(1)
        For Each picKey As PictureBox In New PictureBox() {picNum1A, picNum1B, picNum1C, picNum2A, picNum2B, picNum2C, picNum3A, picNum3B, picNum3C, picNum4A}
            updateNumButton(picKey, 1)
        Next

        Label1.Text = caption
        Label1.Font = ftmenuvalue
        Label1.ForeColor = sbtextonform.Color
        Label1.BackColor = mainbackcolour

        ' Reset on each Load, so a form instance can be shown again without carrying over the last
        ' entry or result.
        [override] = 0
        enteredpin = ""
        result = enumpasswordentryresult.QUIT
        buttondown = False
        keydownvalue = -1
        loggedinrfid = False
        If allowrfid Then
            ' Clears any reads already waiting in the reader before polling starts, so a stale tag
            ' cannot log in.
            ftdi.PurgeRFID(ftdi_rfid_handle)
            timerRFID.Enabled = True
            timerRFIDSymbolFlash.Interval = 500
            timerRFIDSymbolFlash.Enabled = True
        Else
            timerRFID.Enabled = False
            timerRFIDSymbolFlash.Enabled = False
        End If

        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    ''' <summary>
    ''' A digit is added on release of the key pressed, up to the PIN length (plus 2 once the
    ''' override marker is set).
    ''' </summary>
    Private Sub picNum_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim picKey As PictureBox = CType(sender, PictureBox)
        updateNumButton(picKey, 2)
        keydownvalue = CInt(picKey.Tag)
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picNum_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim picKey As PictureBox = CType(sender, PictureBox)
        updateNumButton(picKey, 1)
        ' The digit is added only if this key is the one whose press is still recorded; the record
        ' is then cleared in every case.
        If keydownvalue = CInt(picKey.Tag) Then
            ' With pinlen 4 and no override, a fifth digit is ignored.
            If enteredpin.Length < pinlen + [override] * 2 Then
                enteredpin &= picKey.Tag.ToString
                picEnteredPIN.Refresh()
            End If
        End If
        keydownvalue = -1
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub updateNumButton(ByVal picKey As PictureBox, ByVal buttonstate As Integer)
        Dim key As Integer = CInt(picKey.Tag)
        ' A new bitmap is built on each state change, and the digit is used both as the slot and
        ' as the button label.
        bmnumbuttons(key) = New Bitmap(picKey.Width, picKey.Height)
        drawbutton(bmnumbuttons(key), bmbuttonsblank(buttoncolouropt, buttonstate), key.ToString, sbenabledtext, ftnum)
        picKey.Image = bmnumbuttons(key)
    End Sub

    ''' <summary>
    ''' Change is drawn disabled unless fast change is on, the only case in which it acts.
    ''' </summary>
    Private Sub updateChange(ByVal buttonstate As Integer)
        ' Forcing state 0 keeps the button drawn disabled even while it is being pressed.
        If Not (showchange And users.fastchange) Then buttonstate = 0
        drawiconbutton(bmchange, buttonstate, lang.names(59), MENUICONS_NONE, True, buttoncolouropt)
        picChange.Image = bmchange
    End Sub
End Class
