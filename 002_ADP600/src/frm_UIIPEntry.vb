' Collects an IPv4 address on a touch screen or keyboard, one octet per text field, and hands it
' back through ipaddressin with a DialogResult. entryindex picks the active field, and
' highlightvalue paints that field black. A black field means its value has not been edited yet,
' so the first digit typed replaces it. Every button draws itself down on press and acts on
' release, and keyboard KeyDown/KeyUp call those same MouseDown/MouseUp pairs. Moving between
' fields and Select both check that the text converts to a byte before moving on or closing, and
' every input restarts the idle timer, whose tick leaves as Home does.
Option Explicit On
Option Strict On

Imports System.Net
Imports System.Math
Imports System.ComponentModel


Partial Public Class frm_UIIPEntry

#Disable Warning IDE1006 ' Naming Styles
    Private WithEvents timerKeyHeld As New Timer
    Private WithEvents timerBackspaceHeld As New Timer
    Private WithEvents timerKeyTimeout As New Timer
    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerQuitHeld As New Timer
    ''' <summary>
    ''' Restarted by every key or button event through menus.kickIdleExit; when it ticks, the form
    ''' closes as if Home were released.
    ''' </summary>
    Private WithEvents timerIdleExit As New Timer()
#Enable Warning IDE1006 ' Naming Styles

    Private defaulttext As Boolean
    ''' <summary>
    ''' Holds one bitmap per numeric key, indexed by the key's Tag value, so every Tag must be an
    ''' integer from 0 to 12.
    ''' </summary>
    Private bmnumbuttons(12) As Bitmap
    Private ftnum As Font = ftboldarial
    Private bmquit As Bitmap
    Private bmhome As Bitmap
    Private bmleft As Bitmap
    Private bmright As Bitmap
    Private bmbackspace As Bitmap
    Private bmselect As Bitmap
    ''' <summary>
    ''' The header is redrawn into this bitmap once a second by timerUpdateHeader.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)
    ''' <summary>
    ''' Active octet, 0 to 3. txtAddressActive and paneltxtAddress map any value other than 0, 1 or
    ''' 2 to the last field.
    ''' </summary>
    Public entryindex As Integer = 0
    ''' <summary>
    ''' When True, moving right from the last field acts as a Select release. It starts False.
    ''' </summary>
    Private exitonlastentry As Boolean = False
    ''' <summary>
    ''' Octet strings of the starting address, kept so initdisplay can restore them after a held
    ''' backspace.
    ''' </summary>
    Private addressarray() As String

    ''' <summary>
    ''' The ten digit keys share one pair of handlers, which read each key's digit from its
    ''' PictureBox Tag. Load is attached here rather than by a Handles clause.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf frm_UIIPEntry_Load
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

    ''' <summary>
    ''' Stops the header and idle timers so neither ticks against a form that is closing.
    ''' </summary>
    Private Sub frm_UIIPEntry_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' A key press only draws the matching button down. The action itself happens in KeyUp, which
    ''' mirrors the mouse press-and-release order.
    ''' </summary>
    Private Sub frm_UIIPEntry_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Dim dummymouseevent As New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode

            ' Shift+Escape acts as Home and plain Escape acts as Quit. The keypad decimal point
            ' moves right like the Right arrow.
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseDown(sender, dummymouseevent)
                Else
                    picQuit_MouseDown(sender, dummymouseevent)
                End If

            Case Keys.Enter
                picSelect_MouseDown(sender, dummymouseevent)

            Case Keys.Left
                picLeft_MouseDown(sender, dummymouseevent)

            Case Keys.Right, Keys.Decimal
                picRight_MouseDown(sender, dummymouseevent)

            ' Any other key on a still-highlighted field empties it before KeyPress lets the
            ' textbox insert the character, so the first digit replaces the old value instead of
            ' appending to it.
            Case Else
                If txtAddressActive.BackColor = Color.Black Then
                    ifdefault()
                    txtAddressActive.Text = ""
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Takes the active field out of its highlighted state by restoring the normal colours and
    ''' setting the text to 0. Both callers then empty the text themselves.
    ''' </summary>
    Private Sub ifdefault()
        If txtAddressActive.BackColor = Color.Black Then
            Dim textbx As TextBox = txtAddressActive()
            Dim foc As Panel = paneltxtAddress()
            textbx.BackColor = mainbackcolour
            textbx.ForeColor = sbtextonform.Color
            foc.BackColor = mainbackcolour
            textbx.Text = "0"
            defaulttext = False
        End If
    End Sub

    Private Sub frm_UIIPEntry_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' Marking a character handled stops the textbox from inserting it, so a typed '.' never
        ' reaches the field.
        Const keyentry As String = "0123456789" & ControlChars.Back         ' Only acept 0-9 and backspace
        If keyentry.Contains(e.KeyChar) = False Then e.Handled = True
        menus.kickIdleExit(timerIdleExit)

        ' movecursor is called on key release so it is after the 
        ' key has been processed by the textbox  
    End Sub

    Private Sub frm_UIIPEntry_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim dummymouseevent As New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        ' Repeat functionality of keydown but only release buttons
        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode

            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseUp(sender, dummymouseevent)
                Else
                    picQuit_MouseUp(sender, dummymouseevent)
                End If

            Case Keys.Enter
                picSelect_MouseUp(sender, dummymouseevent)

            Case Keys.Left
                picLeft_MouseUp(sender, dummymouseevent)

            Case Keys.Right, Keys.Decimal
                picRight_MouseUp(sender, dummymouseevent)

            ' Example: typing 1, 9, 2 gives "192", so the cursor moves to the next field. Typing
            ' 2, 5, 6 gives "256", which fails the byte check in movecursorright and leaves the
            ' same field highlighted.
            Case Else
                ' If key has filled 3 spaces move to next step
                If txtAddressActive.Text.Length = 3 Then

                    picRight_MouseUp(sender, dummymouseevent)

                End If

        End Select
    End Sub

    Private Sub picLeft_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLeft.MouseDown
        menus.kickIdleExit(timerIdleExit)
        updateLeftButton(2)

    End Sub
    Private Sub picLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLeft.MouseUp
        menus.kickIdleExit(timerIdleExit)
        updateLeftButton(1)
        movecursorleft()
    End Sub

    Private Sub picRight_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRight.MouseDown
        menus.kickIdleExit(timerIdleExit)
        updateRightButton(2)

    End Sub

    Private Sub picRight_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRight.MouseUp
        menus.kickIdleExit(timerIdleExit)
        updateRightButton(1)
        movecursorright()
    End Sub

    ''' <summary>
    ''' Moves only when the current text converts to a byte. Otherwise it stays put and
    ''' re-highlights the field, so the next digit replaces the text. At field 0 a valid value does
    ''' nothing.
    ''' </summary>
    Private Sub movecursorleft()
        Dim bt As Byte
        Dim textbx As TextBox = txtAddressActive()
        If strtobyte(textbx.Text, bt) Then
            If entryindex > 0 Then
                entryindex -= 1
                highlightvalue(entryindex)
            End If
        Else
            ' If text out of bounds then reset to last valid value
            highlightvalue(entryindex)
        End If
    End Sub
    ''' <summary>
    ''' Same check as movecursorleft. At field 3 a valid value goes nowhere unless exitonlastentry
    ''' turns the move into a Select release.
    ''' </summary>
    Private Sub movecursorright()
        Dim bt As Byte
        Dim textbx As TextBox = txtAddressActive()
        If strtobyte(textbx.Text, bt) Then
            If entryindex < 3 Then
                entryindex += 1
                highlightvalue(entryindex)
            ElseIf exitonlastentry Then
                ' Do a mouse up event on the select button
                picSelect_MouseUp(New Object(), New MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 0, 0, 0))
            End If
        Else
            ' If text out of bounds then reset to last valid value
            highlightvalue(entryindex)
        End If
    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        menus.kickIdleExit(timerIdleExit)
        updateQuitButton(2)
    End Sub

    ''' <summary>
    ''' Records a quit for the caller. Setting DialogResult closes a form shown with ShowDialog.
    ''' </summary>
    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        menus.kickIdleExit(timerIdleExit)
        ipaddressin.action = classipaddressin.ipaddressinaction.quit
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' Resolves entryindex to its text field. Any index other than 0, 1 or 2 falls through to the
    ''' last field.
    ''' </summary>
    Private Function txtAddressActive() As TextBox
        If entryindex = 0 Then
            Return txtAddress0
        ElseIf entryindex = 1 Then
            Return txtAddress1
        ElseIf entryindex = 2 Then
            Return txtAddress2
        Else
            Return txtAddress3
        End If

    End Function
    Private Function paneltxtAddress() As Panel
        If entryindex = 0 Then
            Return paneltxtAddress0
        ElseIf entryindex = 1 Then
            Return paneltxtAddress1
        ElseIf entryindex = 2 Then
            Return paneltxtAddress2
        Else
            Return paneltxtAddress3
        End If

    End Function

    ''' <summary>
    ''' Reloads all four fields from addressarray, discarding any edits, and returns the cursor to
    ''' field 0. Load calls it, and so does a backspace held for a second.
    ''' </summary>
    Private Sub initdisplay()
        entryindex = 0
        txtAddress0.Text = addressarray(0)
        txtAddress1.Text = addressarray(1)
        txtAddress2.Text = addressarray(2)
        txtAddress3.Text = addressarray(3)

        highlightvalue(entryindex)
        txtAddress0.Focus()
        refresh() ' repaint the form
    End Sub

    ''' <summary>
    ''' Exactly one field ends up black with white text, focus and the caret at its end. The other
    ''' three take the form's colours, and their panels follow the same colours.
    ''' </summary>
    Private Sub highlightvalue(ByVal index As Integer)
        ' Highlight the value in index position

        If index = 0 Then
            txtAddress0.BackColor = Color.Black
            txtAddress0.ForeColor = Color.White
            txtAddress0.Focus()
            txtAddress0.SelectionStart = txtAddress0.Text.Length
            paneltxtAddress0.BackColor = Color.Black
        Else
            txtAddress0.BackColor = Me.BackColor
            txtAddress0.ForeColor = Color.Black
            paneltxtAddress0.BackColor = Me.BackColor
        End If


        If index = 1 Then
            txtAddress1.BackColor = Color.Black
            txtAddress1.ForeColor = Color.White
            txtAddress1.Focus()
            txtAddress1.SelectionStart = txtAddress1.Text.Length
            paneltxtAddress1.BackColor = Color.Black
        Else
            txtAddress1.BackColor = Me.BackColor
            txtAddress1.ForeColor = Color.Black
            paneltxtAddress1.BackColor = Me.BackColor
        End If
        If index = 2 Then
            txtAddress2.BackColor = Color.Black
            txtAddress2.ForeColor = Color.White
            txtAddress2.Focus()
            txtAddress2.SelectionStart = txtAddress2.Text.Length
            paneltxtAddress2.BackColor = Color.Black
        Else
            txtAddress2.BackColor = Me.BackColor
            txtAddress2.ForeColor = Color.Black
            paneltxtAddress2.BackColor = Me.BackColor
        End If
        If index = 3 Then
            txtAddress3.BackColor = Color.Black
            txtAddress3.ForeColor = Color.White
            txtAddress3.Focus()
            txtAddress3.SelectionStart = txtAddress3.Text.Length
            paneltxtAddress3.BackColor = Color.Black
        Else
            txtAddress3.BackColor = Me.BackColor
            txtAddress3.ForeColor = Color.Black
            paneltxtAddress3.BackColor = Me.BackColor
        End If

        ' The repaint makes Paint move the black frame to the newly active field.
        Me.Refresh()
    End Sub







    ''' <summary>
    ''' Parses the four fields in order and stops at the first one that is not a byte. Only when all
    ''' four convert does it store the address, and it returns whether that happened.
    ''' </summary>
    Public Function updateipaddress() As Boolean
        Dim addrvalue(3) As Byte
        Dim castok As Boolean
        Dim ipadd As IPAddress

        ' Function checks if input addresses can be converted and if they can converts them and 
        ' puts result in ipaddressin structure
        ' Also updates values and displays them

        ' Try and cast them all into bytes
        castok = strtobyte(txtAddress0.Text, addrvalue(0))
        If castok Then castok = strtobyte(txtAddress1.Text, addrvalue(1))
        If castok Then castok = strtobyte(txtAddress2.Text, addrvalue(2))
        If castok Then castok = strtobyte(txtAddress3.Text, addrvalue(3))

        If castok Then
            Try
                ' A four-byte array gives an IPv4 address. Any exception from the constructor is
                ' reported as False.
                ipadd = New System.Net.IPAddress(addrvalue)
                ipaddressin.address = ipadd
                Return True
            Catch exc As System.Exception
                Return False
            End Try
        Else
            ' Value out of range so reject it
            Return False

        End If


    End Function

    ''' <summary>
    ''' Uses Visual Basic's string-to-Byte conversion. Text outside 0 to 255, such as "256", or
    ''' empty text throws and returns False.
    ''' </summary>
    Public Function strtobyte(ByVal instring As String, ByRef outbyte As Byte) As Boolean
        Try
            outbyte = CType(instring, Byte)
            Return True
        Catch exc As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' buttonstate 1 draws the button up and 2 draws it pressed, as the MouseDown/MouseUp pairs
    ''' pass.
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
        drawbuttonwithimageright(bmselect, lang.keyrefs(8), 25, buttonstate, True)
        picSelect.Image = bmselect
    End Sub
    Private Sub updateBackspaceButton(ByVal buttonstate As Integer)
        drawbuttonwithimageright(bmbackspace, lang.keyrefs(15), 24, buttonstate, True)
        picBackspace.Image = bmbackspace
    End Sub

    ''' <summary>
    ''' Draws the header from ipaddressin.title. Load calls it once directly, then the timer repeats
    ''' it every second.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(headerbitmap, ipaddressin.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' The note is drawn at a fixed position. The frame sits 3 pixels outside the active panel: a
    ''' panel with Left 100 and Width 60 gets a rectangle from x 97 to 162.
    ''' </summary>
    Private Sub frm_UIIPEntry_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If ipaddressin.note <> "" Then
            e.Graphics.DrawString(ipaddressin.note, ftmenuvalue, sbtextonform, 192, 226)
        End If
        Select Case entryindex
            Case 0
                e.Graphics.DrawRectangle(Pens.Black, paneltxtAddress0.Left - 3, paneltxtAddress0.Top - 3, paneltxtAddress0.Width + 5, paneltxtAddress0.Height + 5)
            Case 1
                e.Graphics.DrawRectangle(Pens.Black, paneltxtAddress1.Left - 3, paneltxtAddress1.Top - 3, paneltxtAddress1.Width + 5, paneltxtAddress1.Height + 5)
            Case 2
                e.Graphics.DrawRectangle(Pens.Black, paneltxtAddress2.Left - 3, paneltxtAddress2.Top - 3, paneltxtAddress2.Width + 5, paneltxtAddress2.Height + 5)
            Case 3
                e.Graphics.DrawRectangle(Pens.Black, paneltxtAddress3.Left - 3, paneltxtAddress3.Top - 3, paneltxtAddress3.Width + 5, paneltxtAddress3.Height + 5)

        End Select

    End Sub

    ''' <summary>
    ''' On a highlighted field, the first backspace clears and unhighlights it, and the empty text
    ''' then becomes "0". Otherwise it removes the last digit.
    ''' </summary>
    Private Sub picBackspace_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackspace.MouseDown
        Dim textbx As TextBox
        menus.kickIdleExit(timerIdleExit)
        updateBackspaceButton(2)
        textbx = txtAddressActive()
        If textbx.BackColor = Color.Black Then
            textbx.Text = ""
            textbx.BackColor = Me.BackColor
            textbx.ForeColor = Color.Black
            paneltxtAddress.BackColor = Me.BackColor
        End If

        ' Example: "192" becomes "19", and "7" becomes "" and then "0", so a field never stays
        ' empty.
        If textbx.Text <> "" Then textbx.Text = textbx.Text.Substring(0, textbx.Text.Length - 1)
        If textbx.Text = "" Then
            textbx.Text = "0"

        End If
        textbx.SelectionStart = textbx.Text.Length ' Cursor to end of entry

        ' Started on every press and stopped on release, so only a press held for a full second
        ' reaches the tick.
        timerBackspaceHeld.Interval = 1000
        timerBackspaceHeld.Enabled = True


    End Sub
    Private Sub picBackspace_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackspace.MouseUp
        menus.kickIdleExit(timerIdleExit)
        updateBackspaceButton(1)
        timerBackspaceHeld.Enabled = False
    End Sub

    ''' <summary>
    ''' A held backspace restores the whole starting address rather than deleting more digits.
    ''' </summary>
    Private Sub timerBackspaceHeld_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerBackspaceHeld.Tick
        timerBackspaceHeld.Enabled = False
        initdisplay()
    End Sub

    Private Sub picSelect_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSelect.MouseDown
        menus.kickIdleExit(timerIdleExit)
        updateSelectButton(2)
    End Sub

    ''' <summary>
    ''' Converts all four fields. Success stores the address, records the enter action and closes
    ''' with OK. Failure leaves the form open with the cursor back where it was.
    ''' </summary>
    Private Sub picSelect_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSelect.MouseUp
        Dim trytaking As Boolean
        Dim position As Integer
        Dim addvalue() As Byte

        updateSelectButton(1)
        menus.kickIdleExit(timerIdleExit)
        trytaking = True
        ' The loop borrows entryindex so txtAddressActive walks through the fields. The saved
        ' position restores the cursor if a field fails.
        position = entryindex
        ReDim addvalue(3)
        entryindex = 0
        While trytaking And entryindex < 4
            Dim textbx As TextBox = txtAddressActive()
            ' Example: "192", "168", "300", "1" stops at the third field, so nothing is stored.
            If strtobyte(textbx.Text, addvalue(entryindex)) = False Then
                trytaking = False
            End If
            entryindex += 1
        End While
        If trytaking Then
            ipaddressin.address = New IPAddress(addvalue)
            ipaddressin.action = classipaddressin.ipaddressinaction.enter
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            entryindex = position
            highlightvalue(entryindex)
        End If
    End Sub
    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        menus.kickIdleExit(timerIdleExit)
        updateHomeButton(2)
    End Sub

    ''' <summary>
    ''' Besides closing with Cancel, this ORs the homepress flag into
    ''' menus.quittomeasurementdisplay, keeping any flags already set there.
    ''' </summary>
    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        menus.kickIdleExit(timerIdleExit)
        menus.action = classmenu.menuaction.quit
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    ''' <summary>
    ''' Leaves exactly as a Home release does. The null arguments are never read by that handler.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        picHome_MouseUp(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Sizes each button bitmap to its PictureBox before drawing, because the draw routines paint
    ''' into those bitmaps.
    ''' </summary>
    Private Sub frm_UIIPEntry_Load(ByVal sender As Object, ByVal e As EventArgs)
        Me.BackColor = mainbackcolour
        picSeparator0.BackColor = separatorcolor
        picSeparator1.BackColor = separatorcolor
        picSeparator2.BackColor = separatorcolor

        bmquit = New Bitmap(picQuit.Width, picQuit.Height)
        bmhome = New Bitmap(picHome.Width, picHome.Height)
        bmleft = New Bitmap(picLeft.Width, picLeft.Height)
        bmright = New Bitmap(picRight.Width, picRight.Height)
        bmbackspace = New Bitmap(picBackspace.Width, picBackspace.Height)
        bmselect = New Bitmap(picSelect.Width, picSelect.Height)
        updateQuitButton(1)
        updateHomeButton(1)
        updateSelectButton(1)
        updateBackspaceButton(1)
        updateLeftButton(1)
        updateRightButton(1)
        For Each picKey As PictureBox In New PictureBox() {picNum1A, picNum1B, picNum1C, picNum2A, picNum2B, picNum2C, picNum3A, picNum3B, picNum3C, picNum4A}
            updateNumButton(picKey, 1)
        Next

        labCaption.Text = ipaddressin.caption
        labCaption.BackColor = mainbackcolour

        ' The four fields start from the address passed in, 0.0.0.0 when there is none.
        If ipaddressin.address Is Nothing Then
            addressarray = New String() {"0", "0", "0", "0"}
        Else
            addressarray = ipaddressin.address.ToString.Split("."c)
        End If
        initdisplay()

        ' The header is drawn at once so it is not blank for the first second.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    ''' <summary>
    ''' Touch keys type into the active field as the keyboard does: a highlighted field is cleared
    ''' first, a lone "0" is replaced, and a field takes at most three digits.
    ''' </summary>
    Private Sub picNum_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim picKey As PictureBox = CType(sender, PictureBox)
        Dim textbx As TextBox = txtAddressActive()
        updateNumButton(picKey, 2)
        menus.kickIdleExit(timerIdleExit)
        If textbx.BackColor = Color.Black Then
            ifdefault()
            textbx.Text = ""
        End If
        If textbx.Text = "0" Then textbx.Text = ""
        ' Example: "0" followed by key 7 gives "7", and "12" followed by 3 gives "123". A fourth
        ' digit is ignored, because the release of the third digit has already moved on.
        If textbx.Text.Length < 3 Then textbx.Text &= CStr(picKey.Tag)
        textbx.SelectionStart = textbx.Text.Length
    End Sub

    ''' <summary>
    ''' A third digit moves on to the next field, as a third typed digit does.
    ''' </summary>
    Private Sub picNum_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        updateNumButton(CType(sender, PictureBox), 1)
        menus.kickIdleExit(timerIdleExit)
        If txtAddressActive.Text.Length = 3 Then
            picRight_MouseUp(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Reads the digit from the Tag, then draws a fresh bitmap on the blank button background
    ''' chosen by colour option and state.
    ''' </summary>
    Private Sub updateNumButton(ByVal picKey As PictureBox, ByVal buttonstate As Integer)
        Dim key As Integer = CInt(picKey.Tag)
        bmnumbuttons(key) = New Bitmap(picKey.Width, picKey.Height)
        drawbutton(bmnumbuttons(key), bmbuttonsblank(buttoncolouropt, buttonstate), key.ToString, sbenabledtext, ftnum)
        picKey.Image = bmnumbuttons(key)
    End Sub

    ''' <summary>
    ''' The arrow buttons carry an icon only, with no label text.
    ''' </summary>
    Private Sub updateLeftButton(ByVal buttonstate As Integer)
        drawiconbutton(bmleft, buttonstate, "", MENUICONS_LEFT, True, buttoncolouropt)
        picLeft.Image = bmleft
    End Sub

    Private Sub updateRightButton(ByVal buttonstate As Integer)
        drawiconbutton(bmright, buttonstate, "", MENUICONS_RIGHT, True, buttoncolouropt)
        picRight.Image = bmright
    End Sub
End Class
