' Implements a touch-screen numeric keypad dialog that edits the number held in the shared numin
' object and reports back through numin.value, numin.action and DialogResult. On load, the
' incoming value is shown highlighted. The digit, decimal, sign, exponent and backspace keys
' rewrite txtValue as a string, whether pressed by mouse or keyboard. The defaulttext and exponent
' flags decide where each keystroke lands. Each key is drawn pressed on MouseDown and released on
' MouseUp, and Select, Quit and Home act only on release. Select either closes with OK or restores
' the previous value; Quit, Home and the idle timer close with Cancel.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Public Class frm_UINumericEntry

    ''' <summary>
    ''' True while txtValue shows the highlighted preset or rejected value, so the next digit or
    ''' typed key replaces it instead of appending.
    ''' </summary>
    Dim defaulttext As Boolean

    ''' <summary>
    ''' Declared with the other timers, but no handler for it appears in this class.
    ''' </summary>
    Private WithEvents timerKeyHeld As New Timer
    ''' <summary>
    ''' Started by a backspace press and stopped on release, so holding backspace for a full second
    ''' clears the entry.
    ''' </summary>
    Private WithEvents timerBackspaceHeld As New Timer
    Private WithEvents timerKeyTimeout As New Timer
    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer

    ''' <summary>
    ''' Indexed by each digit key's integer Tag, so every Tag must lie in 0..12.
    ''' </summary>
    Dim bmnumbuttons(12) As Bitmap
    Dim ftnum As Font = ftboldarial

    Dim bmquit As Bitmap
    Dim bmhome As Bitmap
    Dim bmdecimal As Bitmap
    Dim bmpolarity As Bitmap
    Dim bmexponent As Bitmap
    Dim bmbackspace As Bitmap
    Dim bmselect As Bitmap

    ''' <summary>
    ''' Redrawn every second by timerUpdateHeader and assigned to picHeader.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' True after "e+0" has been appended. While set, digits, backspace and the sign key work on
    ''' the exponent part, and the decimal key is ignored.
    ''' </summary>
    Dim exponent As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' The digit keys have no Handles clauses, so all ten share these two handlers and are told
        ' apart by their Tag.
        AddHandler MyBase.Load, AddressOf frmNumericEntry_Load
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
    ''' Stops the repeating timers so they cannot tick against a closing form.
    ''' </summary>
    Private Sub frm_UINumericEntry_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frm_UINumericEntry_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Keyboard presses are routed through the same MouseDown handlers as the touch buttons;
        ' these dummy left-button args satisfy their signatures.
        Dim emptymouseargs As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseDown(sender, emptymouseargs)
                Else
                    picQuit_MouseDown(sender, emptymouseargs)
                End If
            Case Keys.Enter
                picSelect_MouseDown(sender, emptymouseargs)
            ' Any other key first wipes a highlighted value, so typing starts from an empty box
            ' rather than appending to the old number.
            Case Else
                If defaulttext Then
                    ifdefault()
                    txtValue.Text = ""
                End If
        End Select
    End Sub

    Private Sub frm_UINumericEntry_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        Dim allowedcharacters As String
        allowedcharacters = "0123456789" & "+-eE." & Microsoft.VisualBasic.vbBack
        ' Marking the event handled discards any character outside digits, signs, e/E, the point
        ' and backspace.
        If Not allowedcharacters.Contains(e.KeyChar) Then
            e.Handled = True
        End If

    End Sub

    Private Sub frm_UINumericEntry_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        ' The paired key-up calls complete the actions started in KeyDown, since Quit, Home and
        ' Select only act on release.
        Dim emptymouseargs As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseUp(sender, emptymouseargs)
                Else
                    picQuit_MouseUp(sender, emptymouseargs)
                End If
            Case Keys.Enter
                picSelect_MouseUp(sender, emptymouseargs)
        End Select
    End Sub

    ''' <summary>
    ''' Bit 256 is tested before bit 128, so it wins when both are set. For example, 1234.5 shows as
    ''' "1.234500E+003" with "E06" and as "1234.5" with "G6".
    ''' </summary>
    Private Function formatstring() As String
        If numin.dform And 256 Then Return "E06"
        If numin.dform And 128 Then Return "G6"
        Return dformToStringFormat(numin.dform)
    End Function

    Private Sub ifdefault()
        If defaulttext Then
            txtValue.BackColor = mainbackcolour
            txtValue.ForeColor = sbtextonform.Color
            picValueBack.BackColor = mainbackcolour
            txtValue.Text = "0"
            defaulttext = False
        End If
    End Sub

    ''' <summary>
    ''' Button states used here: 0 is drawn disabled, 1 released and 2 pressed.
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
        drawbuttonwithimageright(bmbackspace, lang.keyrefs(15), 24, buttonstate, True)
        picBackspace.Image = bmbackspace
    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picQuit.MouseDown
        updateQuitButton(2)
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picQuit.MouseUp
        ' Leaves numin.value unchanged, so the caller sees only the quit action.
        numin.action = classnumin.actionresults.quit
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub picSelect_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picSelect.MouseDown
        updateSelectButton(2)
    End Sub

    Private Sub picSelect_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picSelect.MouseUp
        ' Stays true only if the text parses to a finite Double. Non-numeric text, an infinite
        ' result or any exception from parsing clears it.
        Dim valid As Boolean = True
        updateSelectButton(1)

        Try
            If IsNumeric(txtValue.Text) Then
                ' Val reads the text with invariant rules, so "2.5e+3" gives 2500.
                Dim entered As Double = Val(txtValue.Text)
                If Double.IsInfinity(entered) Then
                    valid = False
                Else
                    numin.value = entered
                    numin.action = classnumin.actionresults.entered
                    ' Setting DialogResult on a modally shown form closes it, which also fires the
                    ' Closing handler that stops the timers.
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                End If
            Else
                valid = False
            End If

        Catch ex As Exception
            valid = False
        End Try

        If Not valid Then
            ' For text that is not a number, or overflows a Double, numin.value is untouched, so the
            ' previous value comes back in the dialog's display format.
            txtValue.Text = numin.value.ToString(formatstring)
            ' The restored value gets the same highlighted look as on load, and defaulttext is set
            ' so the next key replaces it.
            txtValue.BackColor = Color.Black
            txtValue.ForeColor = Color.White
            txtValue.Font = ftmenuvalue
            txtValue.SelectionStart = txtValue.Text.Length
            picValueBack.BackColor = Color.Black
            defaulttext = True
            exponent = False

        End If

    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerUpdateHeader.Tick
        ' Shows numin.title; the last argument depends on whether frmBlankScreen's info-header
        ' timer is running.
        drawHeader(headerbitmap, numin.title, False, Not frmBlankScreen.timerDrawInfoHeader.Enabled)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub picBackspace_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picBackspace.MouseDown
        updateBackspaceButton(2)
        menus.kickIdleExit(timerIdleExit)
        If (Not (txtValue.Text = "")) Then
            If exponent Then
                ' Exponent digits are removed one at a time down to the "e+0" placeholder, then
                ' the whole exponent goes. For example, "1.5e+12" becomes "1.5e+1", then "1.5e+0",
                ' then "1.5", with exponent cleared.
                If (txtValue.Text.IndexOf("e") > -1) Then
                    Dim temp As String = txtValue.Text.Substring(txtValue.Text.IndexOf("e"))
                    If (temp = "e+0") Or (temp = "e-0") Then
                        txtValue.Text = txtValue.Text.Substring(0, txtValue.Text.IndexOf("e"))
                        exponent = False
                    ElseIf temp.Length = 3 Then
                        'remove the last digit of the exponent
                        txtValue.Text = txtValue.Text.Substring(0, txtValue.Text.IndexOf("e")) & "e+0"
                    Else
                        'remove the last digit of the exponent
                        txtValue.Text = txtValue.Text.Substring(0, txtValue.Text.Length - 1)
                    End If
                End If
            Else
                txtValue.Text = txtValue.Text.Substring(0, txtValue.Text.Length - 1)
            End If
        End If
        If txtValue.Text = "" Then txtValue.Text = "0"
        ' On a highlighted value, ifdefault then replaces whatever was trimmed with "0", so
        ' backspace effectively clears it.
        ifdefault()
        txtValue.SelectionStart = txtValue.Text.Length
        ' If MouseUp has not stopped the timer within 1000 ms, its Tick clears the whole entry.
        timerBackspaceHeld.Interval = 1000
        timerBackspaceHeld.Enabled = True
    End Sub

    Private Sub picBackspace_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picBackspace.MouseUp
        updateBackspaceButton(1)
        timerBackspaceHeld.Enabled = False
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picExponent_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picExponent.MouseDown
        updateExponentButton(2)
        menus.kickIdleExit(timerIdleExit)
        ' The 22-character limit leaves room for the three appended characters within the
        ' 24-character cap enforced in txtValue_TextChanged. It also ensures only one exponent is
        ' ever added.
        If Not exponent And numin.allowexponent And (txtValue.Text.Length < 22) Then
            ifdefault()
            txtValue.Text += "e+0"
            exponent = True
            txtValue.SelectionStart = txtValue.Text.Length
        End If
    End Sub

    Private Sub picExponent_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picExponent.MouseUp
        updateExponentButton(1)
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub frm_UINumericEntry_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        Dim g As Graphics = e.Graphics
        If (Not (numin.note = "")) Then
            ' A note with a carriage return after its first character starts higher, at y 205,
            ' presumably to fit two lines; otherwise it starts at y 226.
            If numin.note.IndexOf(ControlChars.Cr) > 0 Then
                ' Notes narrower than 286 pixels start at x 192. Wider ones are right-aligned
                ' inside a box from x 16 to 464.
                If stringwidth(numin.note, ftmenuvalue, g) < 286 Then
                    g.DrawString(numin.note, ftmenuvalue, sbtextonform, 192, 205)
                Else
                    DrawStringRightAlign(g, numin.note, ftmenuvalue, sbtextonform, New RectangleF(16, 205, 448, 20))
                End If
            Else
                If stringwidth(numin.note, ftmenuvalue, g) < 286 Then
                    g.DrawString(numin.note, ftmenuvalue, sbtextonform, 192, 226)
                Else
                    DrawStringRightAlign(g, numin.note, ftmenuvalue, sbtextonform, New RectangleF(16, 226, 448, 20))
                End If
            End If
        End If
        Using framepen As New Pen(sbtextonform.Color, 1)
            ' Draws a one-pixel frame three pixels outside the value backdrop.
            e.Graphics.DrawRectangle(framepen, picValueBack.Left - 3, picValueBack.Top - 3, picValueBack.Width + 5, picValueBack.Height + 5)
        End Using
    End Sub

    Private Sub timerBackspaceHeld_Tick() Handles timerBackspaceHeld.Tick
        ' Fires once only: it stops itself, redraws backspace as released and resets the entry to
        ' "0" outside exponent mode.
        timerBackspaceHeld.Enabled = False
        drawbuttonwithimageright(bmbackspace, lang.keyrefs(15), 24, 1, True)
        picBackspace.Image = bmbackspace
        txtValue.Text = "0"
        exponent = False
        txtValue.SelectionStart = txtValue.Text.Length
    End Sub

    Private Sub picPolarity_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picPolarity.MouseDown
        updatePolarityButton(2)
        If Not (txtValue.Text = "") And numin.allowpolarity Then
            ' On a highlighted value, ifdefault turns the text into "0" first, so the sign key
            ' gives "-0". The next digit then replaces the 0, for example giving "-5".
            ifdefault()
            ' In exponent mode, only the exponent sign flips, so "2.5e+3" becomes "2.5e-3".
            ' Otherwise a leading minus is added or removed, so "12" and "-12" swap.
            If exponent Then
                Dim polarityswap As String = txtValue.Text.Substring(txtValue.Text.IndexOf("e"))
                If polarityswap.Substring(1, 1) = "-" Then
                    polarityswap = "e+" & polarityswap.Substring(2)
                Else
                    polarityswap = "e-" & polarityswap.Substring(2)
                End If
                txtValue.Text = txtValue.Text.Substring(0, txtValue.Text.IndexOf("e")) & polarityswap
            Else
                If txtValue.Text.Substring(0, 1) <> "-" Then
                    txtValue.Text = "-" & txtValue.Text
                Else
                    txtValue.Text = txtValue.Text.Substring(1)
                End If
            End If
        End If
        txtValue.SelectionStart = txtValue.Text.Length
    End Sub

    Private Sub picPolarity_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picPolarity.MouseUp
        updatePolarityButton(1)
    End Sub

    Private Sub picDecimal_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picDecimal.MouseDown
        updateDecimalButton(2)
        menus.kickIdleExit(timerIdleExit)
        ' Ignored in exponent mode, and a second point is never added.
        If Not exponent And numin.allowdecimal Then
            ifdefault()
            If Not txtValue.Text.Contains(".") Then
                txtValue.Text += "."
            End If
            txtValue.SelectionStart = txtValue.Text.Length
        End If
    End Sub

    Private Sub picDecimal_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picDecimal.MouseUp
        updateDecimalButton(1)
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picHome.MouseDown
        updateHomeButton(2)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picHome.MouseUp
        numin.action = classnumin.actionresults.quit
        ' Besides cancelling, sets the homepress flag in menus.quittomeasurementdisplay so the
        ' menu code can return to the measurement display.
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub txtValue_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtValue.TextChanged
        If txtValue.Text <> "" Then
            ' Truncates anything longer than 24 characters. Assigning Text re-enters this handler,
            ' but the length is then 24 and it stops.
            If txtValue.Text.Length > 24 Then
                txtValue.Text = txtValue.Text.Substring(0, 24)
                txtValue.SelectionStart = 24
            End If
        End If
    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        ' An idle timeout behaves like a Home release. The null arguments are passed on only to
        ' picHome_MouseUp, which does not read them.
        picHome_MouseUp(Nothing, Nothing)
    End Sub

    Private Sub frmNumericEntry_Load(ByVal sender As Object, ByVal e As EventArgs)
        Me.BackColor = mainbackcolour
        picSeparator0.BackColor = separatorcolor
        picSeparator1.BackColor = separatorcolor
        picSeparator2.BackColor = separatorcolor

        ' Each button bitmap is sized to its picture box before the first draw, because the update
        ' methods draw into these fields.
        bmquit = New Bitmap(picQuit.Width, picQuit.Height)
        bmhome = New Bitmap(picHome.Width, picHome.Height)
        bmdecimal = New Bitmap(picDecimal.Width, picDecimal.Height)
        bmpolarity = New Bitmap(picPolarity.Width, picPolarity.Height)
        bmexponent = New Bitmap(picExponent.Width, picExponent.Height)
        bmbackspace = New Bitmap(picBackspace.Width, picBackspace.Height)
        bmselect = New Bitmap(picSelect.Width, picSelect.Height)
        updateQuitButton(1)
        updateHomeButton(1)
        updateSelectButton(1)
        updateBackspaceButton(1)
        updateDecimalButton(1)
        updatePolarityButton(1)
        updateExponentButton(1)
        For Each picKey As PictureBox In New PictureBox() {picNum1A, picNum1B, picNum1C, picNum2A, picNum2B, picNum2C, picNum3A, picNum3B, picNum3C, picNum4A}
            updateNumButton(picKey, 1)
        Next

        labCaption.Text = numin.caption
        labCaption.Font = ftmenuvalue
        labCaption.BackColor = mainbackcolour

        ' The value passed in is shown highlighted, as after a rejected entry, so the first key
        ' replaces it.
        txtValue.Text = numin.value.ToString(formatstring)
        txtValue.BackColor = Color.Black
        txtValue.ForeColor = Color.White
        txtValue.Font = ftmenuvalue
        txtValue.SelectionStart = txtValue.Text.Length
        picValueBack.BackColor = Color.Black
        defaulttext = True
        exponent = False

        ' Draws the header immediately rather than waiting a second for the first tick.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    ''' <summary>
    ''' Keys carry their digit in Tag. A digit replaces a lone "0" (after a sign too); in exponent
    ''' mode it goes after the "e+" or "e-", replacing the "0" that marks no exponent digits yet.
    ''' </summary>
    Private Sub picNum_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim picKey As PictureBox = CType(sender, PictureBox)
        Dim digit As String = CStr(picKey.Tag)
        updateNumButton(picKey, 2)
        menus.kickIdleExit(timerIdleExit)
        ' The first digit on a highlighted value wipes it completely, so "12.5" followed by 7
        ' gives "7".
        If defaulttext Then
            ifdefault()
            txtValue.Text = ""
        End If
        ' In exponent mode, the first digit replaces the placeholder 0 and later digits append.
        ' For example, "2e+0" becomes "2e+5" and then "2e+53".
        If exponent And txtValue.Text.IndexOf("e") > -1 Then
            Dim temp As String = txtValue.Text.Substring(txtValue.Text.IndexOf("e"))
            If (temp = "e+0") Or (temp = "e-0") Then
                txtValue.Text = txtValue.Text.Substring(0, txtValue.Text.Length - 1) & digit
            Else
                txtValue.Text &= digit
            End If
        ElseIf txtValue.Text = "0" Or txtValue.Text = "-0" Then
            txtValue.Text = txtValue.Text.Substring(0, txtValue.Text.Length - 1) & digit
        Else
            txtValue.Text &= digit
        End If
        txtValue.SelectionStart = txtValue.Text.Length
    End Sub

    Private Sub picNum_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        updateNumButton(CType(sender, PictureBox), 1)
        menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub updateNumButton(ByVal picKey As PictureBox, ByVal buttonstate As Integer)
        Dim key As Integer = CInt(picKey.Tag)
        ' A fresh bitmap is created on every redraw and replaces the previous one in the array
        ' slot for that key.
        bmnumbuttons(key) = New Bitmap(picKey.Width, picKey.Height)
        ' The caption is the key's integer Tag, so the digit shown and the digit entered come from
        ' the same Tag value.
        drawbutton(bmnumbuttons(key), bmbuttonsblank(buttoncolouropt, buttonstate), key.ToString, sbenabledtext, ftnum)
        picKey.Image = bmnumbuttons(key)
    End Sub

    ''' <summary>
    ''' The decimal, sign and exponent keys are drawn disabled when numin does not allow them.
    ''' </summary>
    Private Sub updateDecimalButton(ByVal buttonstate As Integer)
        If Not numin.allowdecimal Then buttonstate = 0
        drawoptionkey(bmdecimal, ".", buttonstate)
        picDecimal.Image = bmdecimal
    End Sub

    Private Sub updatePolarityButton(ByVal buttonstate As Integer)
        If Not numin.allowpolarity Then buttonstate = 0
        drawoptionkey(bmpolarity, "+/-", buttonstate)
        picPolarity.Image = bmpolarity
    End Sub

    Private Sub updateExponentButton(ByVal buttonstate As Integer)
        If Not numin.allowexponent Then buttonstate = 0
        drawoptionkey(bmexponent, "e", buttonstate)
        picExponent.Image = bmexponent
    End Sub

    Private Sub drawoptionkey(ByRef bm As Bitmap, ByVal caption As String, ByVal buttonstate As Integer)
        ' State 0 uses the disabled text brush; any other state uses the enabled one, with the
        ' blank key image chosen by buttoncolouropt and the state.
        If buttonstate = 0 Then
            drawbutton(bm, bmbuttonsblank(buttoncolouropt, buttonstate), caption, sbdisabledtext, ftnum)
        Else
            drawbutton(bm, bmbuttonsblank(buttoncolouropt, buttonstate), caption, sbenabledtext, ftnum)
        End If
    End Sub
End Class
