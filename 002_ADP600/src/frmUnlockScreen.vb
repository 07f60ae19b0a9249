''' <summary>
''' Runs a lock screen where a 14-character code is entered with on-screen digit, arrow and
''' backspace buttons or the matching keyboard keys. Each button has a MouseDown handler that draws
''' it pressed and a MouseUp handler that draws it released and then acts. Keyboard handlers reuse
''' these same handlers through synthetic mouse arguments. The entered code and the cursor are kept
''' in enteredcode and curpos, and updatescreen redraws both into picData after every change. Select
''' compares the code, and on a match it clears the lock setting in the service configuration, saves
''' it and closes the dialog with OK.
''' </summary>
Public Class frmUnlockScreen
    ''' <summary>
    ''' Redraws the header once a second after Load starts it; Closing stops it.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Indexed by the digit stored in each key's Tag, so only slots 0 to 9 are filled.
    ''' </summary>
    Dim bmnumbuttons(12) As Bitmap
    Dim ftnum As Font = ftboldarial
    Dim bmquit, bmleft, bmright, bmbackspace, bmselect As Bitmap
    Dim curpos As Integer
    ''' <summary>
    ''' Must equal the length of enteredcode: the cursor wraps within 0 to curposmax - 1, and
    ''' picNum_MouseUp splits enteredcode at curpos.
    ''' </summary>
    Dim curposmax As Integer = 14
    Dim enteredcode As String = New String("-", 14)
    Dim secretstring As String = "SECRET_PLACEHOLDER"
    Dim unlockstring As String = ""

    Public Sub New()
        InitializeComponent()
        ' The ten digit boxes share one pair of handlers, which tell keys apart only by the
        ' sender's Tag.
        AddHandler Me.Load, AddressOf frmNumericEntry_Load
        AddHandler picNum4A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum4A.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum3C.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum3C.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum3A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum3A.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum3B.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum3B.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum2C.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum2C.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum2A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum2A.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum2B.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum2B.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum1C.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum1C.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum1A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum1A.MouseDown, AddressOf picNum_MouseDown
        AddHandler picNum1B.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum1B.MouseDown, AddressOf picNum_MouseDown
    End Sub

    Private Sub frmUnlockScreen_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Stops the header timer so no tick redraws into the form after it closes.
        timerUpdateHeader.Enabled = False
    End Sub
    Private Sub frmUnlockScreen_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter and Backspace are handled in both KeyDown and KeyUp, so a keystroke shows the
        ' pressed and released states like a click does.
        Dim ke2 As MouseEventArgs = New MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        Select Case e.KeyCode
            Case Keys.Enter
                picSelect_MouseDown(sender, ke2)
            Case Keys.Back
                picBackspace_MouseDown(sender, ke2)
        End Select
    End Sub
    Private Sub frmUnlockScreen_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim ke2 As MouseEventArgs = New MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        Select Case e.KeyCode
            Case Keys.Enter
                picSelect_MouseUp(sender, ke2)
            Case Keys.Back
                picBackspace_MouseUp(sender, ke2)
            ' Digits and arrows act only on key release. The sender passed is the digit's picture
            ' box, because picNum_MouseUp reads the digit from its Tag.
            Case Keys.D0 To Keys.D9
                picNum_MouseUp(keytopic(e), New MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            Case Keys.Left
                picLeft_MouseUp(sender, New MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            Case Keys.Right
                picRight_MouseUp(sender, New MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))

        End Select
    End Sub


    Private Sub picSelect_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSelect.MouseDown
        updateSelect(2)
    End Sub

    Private Sub picSelect_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSelect.MouseUp
        updateSelect(1)
        'Check the entered key code against the unlock key here
        If enteredcode = unlockstring Then
            ' On success, the lock setting is set to zero and saved before DialogResult is set,
            ' and setting DialogResult ends a modal ShowDialog. On failure the code and cursor
            ' stay unchanged.
            msgpopup.showdialog(lang.dialogs(9), "The key code is correct, the instrument is unlocked.", "OK", classmsgpopup.msgicon.info, False, False, False, False, False, True)
            ' Repaints the area the popup covered before the form closes.
            Me.Refresh()
            config.service.startuplock = 0
            config.service.save()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            globalheadericon = 0
        Else
            msgpopup.showdialog(lang.dialogs(9), "The key code is incorrect.", "OK", classmsgpopup.msgicon.warning, False, False, False, False, False, True)
        End If
    End Sub
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, "Instrument Locked", False, False)
        picHeader.Image = headerbitmap
    End Sub
    Private Sub picBackspace_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackspace.MouseDown
        updateBackspace(2)
    End Sub
    Private Sub picBackspace_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackspace.MouseUp
        updateBackspace(1)
        ' Clears the whole code, not just one character, and returns the cursor to the first
        ' position.
        enteredcode = New String("-", 14)
        curpos = 0
        updatescreen()
    End Sub
    Public Sub updatescreen()
        Dim bm As Bitmap = New Bitmap(picData.Width, picData.Height)
        Dim gr As Graphics = Graphics.FromImage(bm)
        Dim i As Integer
        Dim yts, bsize, bgap, bstride, tstride As Integer
        gr.Clear(COLOUR_GOOSEGREY)
        ' The instruction text sits at the top of picData; the code row starts at y = 85 (yts 50
        ' plus bgap 35).
        gr.DrawString("Please contact the supplier to obtain the key code.", ftmenubutton, sbtextonform, New RectangleF(32, 8, 416, 100))

        yts = 50
        bsize = 30
        bgap = 35
        bstride = 32
        tstride = 30
        ' Each character i is drawn at x = 32 + 30 * i, so the last position (13) lands at x =
        ' 422. The cursor box starts 5 pixels left and above that point and is 25 wide and 35
        ' tall.
        For i = 0 To enteredcode.Length - 1
            gr.DrawString(enteredcode.Substring(i, 1), ftmenuvalue, sbtextonform, bstride + (i * tstride), yts + bgap)
            If i = curpos Then
                Using pn As New Pen(Color.Black, 2)
                    gr.DrawRectangle(pn, bstride + (i * tstride) - 5, yts + bgap - 5, tstride - 5, bsize + 5)
                End Using
            End If
        Next
        gr.DrawString("Serial No: " + instrument.serialno, ftmenuvalue, sbtextonform, 300, 135)
        gr.Dispose()
        ' The finished bitmap is handed to menus.showimage rather than assigned to picData
        ' directly.
        menus.showimage(picData, bm)
    End Sub
    Private Sub picLeft_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLeft.MouseDown
        updateLeftButton(2)
    End Sub
    Private Sub picLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLeft.MouseUp
        updateLeftButton(1)
        movecursorleft()
        updatescreen()
    End Sub
    Private Sub picRight_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRight.MouseDown
        updateRightButton(2)
    End Sub
    Private Sub picRight_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRight.MouseUp
        updateRightButton(1)
        movecursorright()
        updatescreen()
    End Sub


    Private Sub movecursorleft()
        curpos -= 1
        ' Moving left from position 0 wraps to the last position (13 when curposmax is 14).
        If curpos < 0 Then
            curpos = curposmax - 1
        End If
        ' Keeps the cursor at zero if curposmax is ever zero or negative.
        If curpos < 0 Then curpos = 0
    End Sub

    Private Sub movecursorright()
        curpos += 1
        ' Moving right from the last position wraps to 0. A fourteenth digit therefore returns the
        ' cursor to the start, and further digits overwrite from the beginning.
        If curpos > curposmax - 1 Then
            curpos = 0
        End If
    End Sub

    ''' <summary>
    ''' Maps top-row digit keys to the on-screen boxes: 0 to picNum4A, 1 to 3 to row 3, 4 to 6 to
    ''' row 2 and 7 to 9 to row 1. It is called only for D0 to D9, so Case Else stands for 9.
    ''' </summary>
    Private Function keytopic(ByVal e As System.Windows.Forms.KeyEventArgs) As PictureBox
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
            Case Else
                Return picNum1C
        End Select
    End Function

    Private Sub updateQuit(ByVal buttonstate As Integer)
        ' Quit and Home get a fresh bitmap each call, while the other buttons reuse bitmaps made
        ' once in Load.
        Dim bm As Bitmap = New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(bm, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = bm
    End Sub
    Private Sub updateHome(ByVal buttonstate As Integer)
        Dim bm As Bitmap = New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(bm, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = bm
    End Sub
    Private Sub updateSelect(ByVal buttonstate As Integer)
        ' Draws into the bitmap allocated in Load, so it must not run before Load.
        drawbuttonwithimageright(bmselect, lang.keyrefs(16), 25, buttonstate, True)
        picSelect.Image = bmselect
    End Sub
    Private Sub updateBackspace(ByVal buttonstate As Integer)
        drawbuttonwithimageright(bmbackspace, lang.keyrefs(9), 27, buttonstate, True)
        picBackspace.Image = bmbackspace
    End Sub



    ''' <summary>
    ''' The screen has no way out but a correct key code, so Quit and Home are drawn disabled.
    ''' </summary>
    Private Sub frmNumericEntry_Load(ByVal sender As Object, ByVal e As EventArgs)
        Me.BackColor = mainbackcolour
        picSeparator0.BackColor = separatorcolor
        picSeparator1.BackColor = separatorcolor
        picSeparator2.BackColor = separatorcolor

        ' These four bitmaps must exist before the update calls below draw into them.
        bmleft = New Bitmap(picLeft.Width, picLeft.Height)
        bmright = New Bitmap(picRight.Width, picRight.Height)
        bmbackspace = New Bitmap(picBackspace.Width, picBackspace.Height)
        bmselect = New Bitmap(picSelect.Width, picSelect.Height)
        updateQuit(0)
        updateHome(0)
        updateSelect(1)
        updateBackspace(1)
        updateLeftButton(1)
        updateRightButton(1)
        For Each picKey As PictureBox In New PictureBox() {picNum1A, picNum1B, picNum1C, picNum2A, picNum2B, picNum2C, picNum3A, picNum3B, picNum3C, picNum4A}
            updateNumButton(picKey, 1)
        Next

        ' Resets the code and cursor each time the form loads, using curposmax so the length
        ' matches the cursor range.
        enteredcode = New String("-", curposmax)
        curpos = 0
        updatescreen()

        ' Draws the header at once instead of leaving it blank until the first one-second tick.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    Private Sub picNum_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        updateNumButton(CType(sender, PictureBox), 2)
    End Sub

    ''' <summary>
    ''' The digit replaces the character under the cursor, which then moves right.
    ''' </summary>
    Private Sub picNum_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim picKey As PictureBox = CType(sender, PictureBox)
        updateNumButton(picKey, 1)
        ' Replaces exactly one character when Tag holds one character. For example, with curpos =
        ' 2 and key 5, "--------------" becomes "--5-----------" and the cursor moves to 3. A
        ' longer Tag would lengthen the code.
        enteredcode = enteredcode.Substring(0, curpos) & CStr(picKey.Tag) & enteredcode.Substring(curpos + 1)
        movecursorright()
        updatescreen()
    End Sub

    Private Sub updateNumButton(ByVal picKey As PictureBox, ByVal buttonstate As Integer)
        ' The Tag must convert to an integer from 0 to 12 to index bmnumbuttons. The same number
        ' is drawn as the key's label.
        Dim key As Integer = CInt(picKey.Tag)
        ' A new bitmap is made on every press and release, replacing the one held in that slot.
        bmnumbuttons(key) = New Bitmap(picKey.Width, picKey.Height)
        drawbutton(bmnumbuttons(key), bmbuttonsblank(buttoncolouropt, buttonstate), key.ToString, sbenabledtext, ftnum)
        picKey.Image = bmnumbuttons(key)
    End Sub

    Private Sub updateLeftButton(ByVal buttonstate As Integer)
        drawiconbutton(bmleft, buttonstate, "", MENUICONS_LEFT, True, buttoncolouropt)
        picLeft.Image = bmleft
    End Sub

    Private Sub updateRightButton(ByVal buttonstate As Integer)
        drawiconbutton(bmright, buttonstate, "", MENUICONS_RIGHT, True, buttoncolouropt)
        picRight.Image = bmright
    End Sub
End Class
