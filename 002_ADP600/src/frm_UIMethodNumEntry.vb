' Runs a dialog that lets the user choose a method by typing its one-based number, on the
' on-screen digit keys or the keyboard. Every change to txtValue goes through calcAllowSelect,
' which checks the number against the active method count, shows that method's name and picture,
' and sets allowselect to gate the Select button. Releasing Select returns the zero-based index in
' alist.curpos. Holding Select for two seconds returns the same index with a held action. Quit and
' Home close with Cancel, and the idle timer takes the Home path. The field opens on the current
' method number, highlighted, so the first key replaces it.
Imports System.Drawing
Imports System.Drawing.Bitmap
Imports System.Drawing.Graphics
Imports System.Drawing.Text
Imports ADP600.globals

Imports System.ComponentModel

Public Class frm_UIMethodNumEntry
    ''' <summary>
    ''' True while the field still shows its opening number in the highlighted colours; ifdefault
    ''' clears it on the first digit, key or backspace.
    ''' </summary>
    Private defaulttext As Boolean

    ''' <summary>
    ''' One bitmap per digit key, indexed by the key's Tag, so a Tag must lie from 0 to 12.
    ''' </summary>
    Dim bmnumbuttons(12) As Bitmap

    Dim ftnum As Font = globals.ftboldarial

    ''' <summary>
    ''' Started by a press on Select; if it ticks before release, the held action is returned
    ''' instead of the selected one.
    ''' </summary>
    Private WithEvents timerKeyHeld As New Timer
    ''' <summary>
    ''' Started by a backspace press; a one-second hold restores the current method's number.
    ''' </summary>
    Private WithEvents timerBackspaceHeld As New Timer
    Private WithEvents timerKeyTimeout As New Timer
    ''' <summary>
    ''' Redraws the header once a second while the form is open.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' Idle timeout; every key or button event kicks it, and on expiry the form leaves by the Home
    ''' path.
    ''' </summary>
    Private WithEvents timerIdleExit As New Timer


    Private bmquit As Bitmap
    Private bmhome As Bitmap
    Private bmbackspace As Bitmap
    Private bmselect As Bitmap


    ''' <summary>
    ''' Written only by calcAllowSelect: true when the text parses as a number from 1 to
    ''' methods.noofactivemethods.
    ''' </summary>
    Private allowselect As Boolean = False

    ''' <summary>
    ''' The ten digit keys share one pair of handlers, which tell keys apart by sender and Tag; Load
    ''' is wired here as well, since its handler has no Handles clause.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        AddHandler MyBase.Load, AddressOf frm_UIMethodNumEntry_Load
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
        AddHandler picNum4A.MouseUp, AddressOf picNum_MouseUp
        AddHandler picNum4A.MouseDown, AddressOf picNum_MouseDown
    End Sub

    ''' <summary>
    ''' Stops the repeating timers so they cannot tick against a closed form.
    ''' </summary>
    Private Sub frm_UIMethodNumEntry_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' Keyboard keys drive the on-screen buttons by calling their MouseDown handlers with a dummy
    ''' left-button event: Escape is Quit, Shift+Escape is Home, Enter is Select. Any other key
    ''' clears a still-highlighted number first, so the typed character replaces it instead of being
    ''' appended.
    ''' </summary>
    Private Sub frm_UIMethodNumEntry_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim args As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift = True Then
                    picHome_MouseDown(sender, args)
                Else
                    picQuit_MouseDown(sender, args)
                End If
            Case Keys.Enter
                picSelect_MouseDown(sender, args)
            Case Else
                If defaulttext = True Then
                    ifdefault()

                    txtValue.Text = ""
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Only digits, sign, exponent and decimal characters and backspace get through; everything
    ''' else is marked handled and never reaches the text. Text such as "1e" or "2.5" then fails the
    ''' Short parse in calcAllowSelect, so Select stays disabled.
    ''' </summary>
    Private Sub frm_UIMethodNumEntry_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim validchars As String = "0123456789"
        Dim validcharsplus As String = validchars & "+-eE." & vbBack

        If validcharsplus.Contains(e.KeyChar) = False Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Releases mirror the presses in KeyDown; other keys recheck the value here, after the typed
    ''' character has reached the text.
    ''' </summary>
    Private Sub frm_UIMethodNumEntry_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim args As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift = True Then
                    picHome_MouseUp(sender, args)
                Else
                    picQuit_MouseUp(sender, args)
                End If
            Case Keys.Enter
                picSelect_MouseUp(sender, args)
            Case Else
                calcAllowSelect()
                updateOKButton(1)
        End Select
    End Sub

    ''' <summary>
    ''' The requested state is drawn only when selection is allowed; otherwise Select is always
    ''' drawn in state 0, so pressing a disabled Select shows no pressed state.
    ''' </summary>
    Private Sub updateOKButton(ByVal buttonstatus As Integer)
        If allowselect = True Then
            drawbuttonwithimageright(bmselect, lang.keyrefs(16), 25, buttonstatus, True)
        Else
            drawbuttonwithimageright(bmselect, lang.keyrefs(16), 25, 0, True)
        End If
        picSelect.Image = bmselect
    End Sub


    ''' <summary>
    ''' Also called once directly from Load, so the header is drawn before the first tick.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, lang.names(94), False, False)
        picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' Restores the normal colours and sets the text to "0". Callers that want an empty field clear
    ''' it afterwards. Backspace relies on the "0" to wipe the opening number.
    ''' </summary>
    Private Sub ifdefault()
        If defaulttext = True Then
            Me.txtValue.BackColor = globals.mainbackcolour
            Me.txtValue.ForeColor = globals.sbtextonform.Color
            Me.picValueBack.BackColor = globals.mainbackcolour
            Me.txtValue.Text = "0"
            defaulttext = False
        End If
    End Sub


    ''' <summary>
    ''' A press only redraws Quit; the form is left on release.
    ''' </summary>
    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuitButton(2)
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        ' Setting DialogResult closes the modal form with Cancel.
        numin.action = classnumin.actionresults.quit
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub picSelect_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSelect.MouseDown
        ' Two seconds of hold returns the held action. Releasing earlier disables the timer in
        ' MouseUp, so only one of the two paths closes the form.
        timerKeyHeld.Interval = 2000
        timerKeyHeld.Enabled = True

        updateOKButton(2)
        picSelect.Image = bmselect
    End Sub

    Private Sub picSelect_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSelect.MouseUp
        timerKeyHeld.Enabled = False

        If allowselect = True Then
            Try
                alist.action = classalist.actionresult.selected
                ' Converts the one-based entry to a zero-based index: "7" gives curpos 6. A failed
                ' conversion is caught, and the form stays open.
                alist.curpos = Convert.ToByte(txtValue.Text) - 1
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Catch ex As Exception
                'do nothing, leave value as previous
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Each caption is right-aligned to x = 218 by subtracting its measured width: a caption 60
    ''' pixels wide starts at x = 158. The border rectangle lies three pixels outside picValueBack
    ''' on every side.
    ''' </summary>
    Private Sub frm_UIMethodNumEntry_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim captiontext As String = alphain.caption

        Dim g As Graphics = Me.CreateGraphics
        Dim fontSize As System.Drawing.SizeF

        fontSize = g.MeasureString(lang.dialogs(80), ftmenuvalue)
        g.DrawString(lang.dialogs(80), ftmenuvalue, globals.sbtextonform, 218 - fontSize.Width, 138 - 2)

        fontSize = g.MeasureString(lang.dialogs(81), ftmenuvalue)
        g.DrawString(lang.dialogs(81), ftmenuvalue, globals.sbtextonform, 218 - fontSize.Width, 188 - 2)

        Using borderpen As New Pen(sbtextonform.Color, 1)
            e.Graphics.DrawRectangle(borderpen, picValueBack.Left - 3, picValueBack.Top - 3, picValueBack.Width + 5, picValueBack.Height + 5)
        End Using

        g.Dispose()
    End Sub

    ''' <summary>
    ''' Deletes the last character, and a text left empty becomes "0", so the field is never blank
    ''' here. If the opening number is still highlighted, ifdefault then replaces the whole of it
    ''' with "0": an opening "12" trims to "1" and then becomes "0".
    ''' </summary>
    Private Sub picBackspace_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackspace.MouseDown
        drawbuttonwithimageright(bmbackspace, lang.keyrefs(15), 24, 2, True)
        picBackspace.Image() = bmbackspace

        menus.kickIdleExit(timerIdleExit)

        If txtValue.Text <> "" Then
            txtValue.Text = txtValue.Text.Substring(0, txtValue.Text.Length - 1)
        End If

        If txtValue.Text = "" Then
            txtValue.Text = "0"
        End If

        ifdefault()
        calcAllowSelect()
        updateOKButton(1)

        Me.txtValue.SelectionStart = txtValue.Text.Length

        timerBackspaceHeld.Interval = 1000
        timerBackspaceHeld.Enabled = True
    End Sub

    ''' <summary>
    ''' Stopping the timer here means a short press deletes only one character.
    ''' </summary>
    Private Sub picBackspace_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackspace.MouseUp
        drawbuttonwithimageright(bmbackspace, lang.keyrefs(15), 24, 1, True)
        picBackspace.Image() = bmbackspace

        timerBackspaceHeld.Enabled = False

        menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Runs once per hold, because the timer is disabled first. With hidenom set, the number shown
    ''' is two lower than otherwise: selected 5 shows "6" normally and "4" with hidenom.
    ''' calcAllowSelect then replaces the label using the number actually shown.
    ''' </summary>
    Private Sub timerBackspaceHeld_Tick() Handles timerBackspaceHeld.Tick
        timerBackspaceHeld.Enabled = False

        drawbuttonwithimageright(bmbackspace, lang.keyrefs(15), 24, 1, True)
        picBackspace.Image() = bmbackspace

        If methods.hidenom = 0 Then
            txtValue.Text = (methods.selected + 1).ToString
        Else
            txtValue.Text = (CByte(methods.selected - 2) + 1).ToString
        End If

        labMethodName.Text = methods.items(methods.selected).name

        Me.txtValue.SelectionStart = txtValue.Text.Length

        calcAllowSelect()
        updateOKButton(1)
    End Sub

    ''' <summary>
    ''' Worked case with 10 active methods: "3" shows method index 2 and allows Select, while "0" or
    ''' "11" shows lang.dialogs(82), hides the picture and blocks Select. Text that is empty or
    ''' longer than four characters changes nothing, so the label, picture and allowselect keep
    ''' their previous values.
    ''' </summary>
    Sub calcAllowSelect()
        Dim tempmethod As Integer
        Dim enteredvalue As Short

        If txtValue.Text <> "" Then
            'text must be no longer than 4 chars
            If txtValue.Text.Length < 5 Then
                ' TryParse must succeed before the range test runs, because AndAlso
                ' short-circuits; a leading "+" still parses.
                If Short.TryParse(txtValue.Text, enteredvalue) AndAlso (enteredvalue > 0 And enteredvalue <= methods.noofactivemethods) Then
                    tempmethod = Convert.ToByte(txtValue.Text) - 1

                    labMethodName.Text = methods.returnmethodname(tempmethod)

                    ' A method with no idbitmap simply hides the picture box.
                    If methods.items(tempmethod).idbitmap IsNot Nothing Then
                        picMethodPicture.Visible = True

                        ' Composes the picture on the form background: a black frame covering
                        ' pixels 0 to 55, with the method bitmap drawn at offset 3,3 inside it.
                        Dim tempbitmap As New Bitmap(picMethodPicture.Width, picMethodPicture.Height)
                        Dim tempg As Graphics = Graphics.FromImage(tempbitmap)
                        tempg.Clear(mainbackcolour)
                        Using framepen As New Pen(Color.Black)
                            tempg.DrawRectangle(framepen, 0, 0, 55, 55)
                        End Using
                        tempg.DrawImage(methods.items(tempmethod).idbitmap, 3, 3)
                        tempg.Dispose()

                        menus.showimage(picMethodPicture, tempbitmap)
                    Else
                        picMethodPicture.Visible = False
                    End If

                    allowselect = True
                Else
                    labMethodName.Text = lang.dialogs(82)
                    picMethodPicture.Visible = False

                    allowselect = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disabled first so it fires only once per press; it closes the form with OK like a normal
    ''' select, but marks the action as held.
    ''' </summary>
    Private Sub timerKeyHeld_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerKeyHeld.Tick
        timerKeyHeld.Enabled = False

        If allowselect = True Then
            Try
                alist.curpos = Convert.ToByte(txtValue.Text) - 1
                alist.action = classalist.actionresult.held
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Catch ex As Exception
                'do nothing, leave value as previous
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Quit is drawn in state 1 at Load and state 2 while pressed. It is never redrawn on release,
    ''' because release closes the form.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer)
        drawiconbutton(bmquit, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        picQuit.Image() = bmquit
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer)
        drawiconbutton(bmhome, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        picHome.Image() = bmhome
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHomeButton(2)
    End Sub

    ''' <summary>
    ''' Stops any pending hold so a Select press cannot also fire. The homepress flag is ORed in so
    ''' other flags already set in quittomeasurementdisplay are kept.
    ''' </summary>
    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        timerKeyHeld.Enabled = False

        numin.action = classnumin.actionresults.quit
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub txtValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtValue.TextChanged
        If txtValue.Text <> "" Then
            ' Truncating re-raises TextChanged, but the text is then exactly 24 characters, so it
            ' does not recurse further; the caret moves to the end.
            If txtValue.Text.Length > 24 Then   'maximum length
                'limit digits
                txtValue.Text = txtValue.Text.Substring(0, 24)
                Me.txtValue.SelectionStart = 24
            End If
        End If
    End Sub

    ''' <summary>
    ''' After the shared idle handling, the form leaves exactly as a Home release would; the handler
    ''' does not use its arguments, so Nothing is passed.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)

        picHome_MouseUp(Nothing, Nothing)
    End Sub

    Private Sub frm_UIMethodNumEntry_Load(ByVal sender As Object, ByVal e As EventArgs)
        Me.BackColor = mainbackcolour
        picSeparator0.BackColor = separatorcolor
        picSeparator1.BackColor = separatorcolor
        picSeparator2.BackColor = separatorcolor

        ' Each button bitmap is sized to its picture box and must exist before any draw call below
        ' uses it.
        bmquit = New Bitmap(picQuit.Width, picQuit.Height)
        bmhome = New Bitmap(picHome.Width, picHome.Height)
        bmbackspace = New Bitmap(picBackspace.Width, picBackspace.Height)
        bmselect = New Bitmap(picSelect.Width, picSelect.Height)
        updateQuitButton(1)
        updateHomeButton(1)
        drawbuttonwithimageright(bmbackspace, lang.keyrefs(15), 24, 1, True)
        picBackspace.Image = bmbackspace
        For Each picKey As PictureBox In New PictureBox() {picNum1A, picNum1B, picNum1C, picNum2A, picNum2B, picNum2C, picNum3A, picNum3B, picNum3C, picNum4A}
            updateNumButton(picKey, 1)
        Next

        ' Opens on the number of the selected method, highlighted so the first key replaces it,
        ' the same number a held backspace puts back.
        If methods.hidenom = 0 Then
            txtValue.Text = (methods.selected + 1).ToString
        Else
            txtValue.Text = (CByte(methods.selected - 2) + 1).ToString
        End If
        ' Black background and white text mark the highlighted opening state, which ifdefault
        ' reverses.
        txtValue.BackColor = Color.Black
        txtValue.ForeColor = Color.White
        txtValue.SelectionStart = txtValue.Text.Length
        picValueBack.BackColor = Color.Black
        labMethodName.BackColor = mainbackcolour
        labMethodName.Text = methods.items(methods.selected).name
        defaulttext = True
        calcAllowSelect()
        updateOKButton(1)

        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    ''' <summary>
    ''' A digit replaces the highlighted number or a lone "0", otherwise it is added, and the
    ''' method name and Select are updated as for a typed digit.
    ''' </summary>
    Private Sub picNum_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim picKey As PictureBox = CType(sender, PictureBox)
        updateNumButton(picKey, 2)
        menus.kickIdleExit(timerIdleExit)
        If defaulttext = True Then
            ifdefault()
            txtValue.Text = ""
        End If
        ' A lone "0" is dropped so zeros do not lead: "0" then 5 gives "5", and pressing 0 on "0"
        ' leaves "0".
        If txtValue.Text = "0" Then txtValue.Text = ""
        txtValue.Text &= CStr(picKey.Tag)
        txtValue.SelectionStart = txtValue.Text.Length
        calcAllowSelect()
        updateOKButton(1)
    End Sub

    Private Sub picNum_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        updateNumButton(CType(sender, PictureBox), 1)
        menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Builds a fresh bitmap on each call and draws the key's Tag as its label, over the blank
    ''' button image chosen by the colour option and state (1 released, 2 pressed).
    ''' </summary>
    Private Sub updateNumButton(ByVal picKey As PictureBox, ByVal buttonstate As Integer)
        Dim key As Integer = CInt(picKey.Tag)
        bmnumbuttons(key) = New Bitmap(picKey.Width, picKey.Height)
        drawbutton(bmnumbuttons(key), bmbuttonsblank(buttoncolouropt, buttonstate), key.ToString, sbenabledtext, ftnum)
        picKey.Image = bmnumbuttons(key)
    End Sub
End Class
