' A touch-screen text entry dialog with an on-screen keyboard, optional masking of the typed text,
' and an optional RFID tag login. It takes its settings from the shared alphain object and writes
' the result back to it. The real text lives in txtValue.Tag, while txtValue.Text only shows it:
' each edit rebuilds Tag, then regenerates Text through formatentry, which can mask the text or
' reveal one character. Key drawing, case shift, caps lock and the page switch share the shiftopt,
' caselock and charset fields, which keycaption reads whenever a key is drawn or pressed. One-shot
' timers turn a press held for one second into an alternate action, and other timers poll RFID,
' refresh the header and close the form when idle. Every exit path sets alphain.action and
' DialogResult OK.
Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Imaging

Imports ADP600.modpolarimeter

''' <summary>
''' Modal dialog: the caller fills alphain before showing it and reads alphain.text and
''' alphain.action after it closes.
''' </summary>
Public Class frm_UIAlphaEntry

	Dim bmquit As Bitmap
	Dim bmhome As Bitmap
	Dim bmcase As Bitmap
	Dim bmcharset As Bitmap
	Dim bmbackspace As Bitmap
	Dim bmselect As Bitmap
	Dim bmchange As Bitmap
	''' <summary>
	''' Header image, redrawn into the same bitmap on every timerUpdateHeader tick.
	''' </summary>
	Dim headerbitmap As New Bitmap(480, 78)		' Bitmap for main header
	''' <summary>
	''' Graphics for the form, created when the form is constructed and used to draw the RFID symbol
	''' outside of Paint; it is released in the Disposed handler.
	''' </summary>
	Dim g As Graphics = Me.CreateGraphics

	''' <summary>
	''' True while the starting text is still shown on its black background; the first edit either
	''' clears it or keeps it, through ifdefault.
	''' </summary>
	Dim defaulttext As Boolean
	Dim keyindex As Integer

	''' <summary>
	''' Row selector for the first dimension of keyopts and numopts: 0 picks the upper-case strings,
	''' 1 the lower-case strings.
	''' </summary>
	Dim shiftopt As Integer = SHIFTOPT_LOWER
	Const SHIFTOPT_UPPER As Byte = 0
	Const SHIFTOPT_LOWER As Byte = 1

	''' <summary>
	''' OFF means a shift lasts for one key only; WAITING is set when the case key has been held for
	''' one second; LOCKED is set when that held key is released, and it keeps upper case until the
	''' next tap.
	''' </summary>
	Dim caselock As Byte
	Const CASELOCK_OFF As Byte = 0
	Const CASELOCK_WAITING As Byte = 1
	Const CASELOCK_LOCKED As Byte = 2

	Dim charset As Byte
	Const CHARSET_LETTERS As Byte = 0
	Const CHARSET_NUMBERS As Byte = 1

	''' <summary>
	''' Characters stripped from the starting text at load when file-restricted entry is in force.
	''' </summary>
	Dim restrictedcharacters As String = "\/:*?<>|" & "£€"

	''' <summary>
	''' Indexed [case, row]; each row string is indexed by key column A..J. Row 4 has only three
	''' keys: cursor left, space and cursor right.
	''' </summary>
	Dim keyoptsfull(,) As String = {{"QWERTYUIOP", "ASDFGHJKL;", "ZXCVBNM,./", "< >"}, {"qwertyuiop", "asdfghjkl;", "zxcvbnm,./", "< >"}}
	Dim keyoptsrestricted(,) As String = {{"QWERTYUIOP", "ASDFGHJKL;", "ZXCVBNM,.-", "< >"}, {"qwertyuiop", "asdfghjkl;", "zxcvbnm,.-", "< >"}}
	Dim keyopts(,) As String
	Dim keyheld As Char
	Dim keyheldpic As PictureBox
	Dim buttondown As Boolean
	''' <summary>
	''' Alternate characters for a letter-page key held for one second, at the same row and column.
	''' A space entry means the key has no alternate, and the key's own character is kept.
	''' </summary>
	Dim keyheldsrestricted() As String = {"1234567890", "          ", "       _@&", "   "}
	Dim keyhelds() As String = {"1234567890", "         :", "       _@&", "   "}
	Dim rfidflashingframe As Byte

	''' <summary>
	''' Both case rows are identical, so the shift state does not change the numbers page.
	''' </summary>
	Dim numoptsfull(,) As String = {{"1234567890", "!""£$€%^?():", "+-='{}[]*#", "< >"}, {"1234567890", "!""£$€%^?():", "+-='{}[]*#", "< >"}}
	Dim numoptsrestricted(,) As String = {{"1234567890", "!_@$;%^&()_", "+-='{}[]_#", "< >"}, {"1234567890", "!_@$;%^&()_", "+-='{}[]_#", "< >"}}
	Dim numopts(,) As String
	Dim temperror As String = ""
	''' <summary>
	''' The key, backspace and case timers are one-shot one-second hold detectors. Each is disabled
	''' on release, so a tick only fires while the key is still held.
	''' </summary>
	Private WithEvents timerKeyHeld As New Timer
	Private WithEvents timerBackspaceHeld As New Timer
	Private WithEvents timerCaseHeld As New Timer
	Private WithEvents timerUpdateHeader As New Timer
	Private WithEvents timerRFID As New Timer
	Private WithEvents timerButtonPressed As New Timer
	Private WithEvents timerIdleExit As New Timer
	Private WithEvents timerShowError As New Timer
	Private WithEvents timerRFIDSymbolFlash As New Timer


	''' <summary>
	''' Stops every periodic and hold timer so no tick runs against a form that is closing.
	''' </summary>
	Private Sub frm_UIAlphaEntry_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

		'Disable timers
		timerUpdateHeader.Enabled = False
		timerRFID.Enabled = False
		timerButtonPressed.Enabled = False
		timerIdleExit.Enabled = False
		timerRFIDSymbolFlash.Enabled = False
		timerKeyHeld.Enabled = False
		timerBackspaceHeld.Enabled = False
		timerCaseHeld.Enabled = False

	End Sub

	''' <summary>
	''' Releases the Graphics created in the field initialiser.
	''' </summary>
	Private Sub frm_UIAlphaEntry_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		g.Dispose()
	End Sub

	''' <summary>
	''' Maps a physical keyboard onto the on-screen buttons by calling their MouseDown handlers with
	''' a dummy left-click: Esc is Quit, Shift+Esc is Home, Enter is Select, Backspace is the
	''' backspace key. Printable characters arrive through txtValue_KeyPress instead.
	''' </summary>
	Private Sub frm_UIAlphaEntry_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		Dim dummyevent As New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

		'Does user action affect idleExit?
		menus.kickIdleExit(timerIdleExit)

		Select Case e.KeyCode
			Case Keys.Escape
				If e.Shift = True Then
					picHome_MouseDown(sender, dummyevent)
				Else
					picQuit_MouseDown(sender, dummyevent)
				End If
			Case Keys.Enter
				picSelect_MouseDown(sender, dummyevent)
			Case Keys.Back
				picBackspace_MouseDown(sender, dummyevent)
			Case Keys.Left, Keys.Right
				' Arrows only act here while the default text is shown: the text is kept and the
				' cursor jumps to the start or end. Otherwise the text box moves the cursor
				' itself.
				If Not (defaulttext = True) Then Exit Select
				ifdefault(False)
				If e.KeyCode = Keys.Left Then
					txtValue.SelectionStart = 0
				Else
					txtValue.SelectionStart = txtValue.Text.Length
				End If
			Case Else
				' Any other key clears the default text first, so a typed character replaces it
				' rather than being added to it.
				If (defaulttext = True) Then ifdefault()
		End Select

	End Sub

	''' <summary>
	''' Completes the button press begun in KeyDown. The Quit and Home MouseUp handlers act only
	''' because the matching MouseDown set buttondown.
	''' </summary>
	Private Sub frm_UIAlphaEntry_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
		Dim dummyevent As New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

		'Does user action affect idleExit?
		menus.kickIdleExit(timerIdleExit)

		Select Case e.KeyCode
			Case Keys.Escape
				If e.Shift = True Then
					picHome_MouseUp(sender, dummyevent)
				Else
					picQuit_MouseUp(sender, dummyevent)
				End If
			Case Keys.Enter
				picSelect_MouseUp(sender, dummyevent)
			Case Keys.Back
				picBackspace_MouseUp(sender, dummyevent)
		End Select

	End Sub

	''' <summary>
	''' Applies colours, lays out the Select and Change buttons, chooses the key tables, draws all
	''' buttons and keys, loads the starting text and starts the timers.
	''' </summary>
	Private Sub frm_UIAlphaEntry_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim i As Integer
		Me.BackColor = globals.mainbackcolour
		picSeparator0.BackColor = globals.separatorcolor
		picSeparator1.BackColor = globals.separatorcolor
		picSeparator2.BackColor = globals.separatorcolor

		caselock = CASELOCK_OFF
		' In VB True converts to -1, so lcase True gives 1 (SHIFTOPT_LOWER) and False gives 0
		' (SHIFTOPT_UPPER).
		shiftopt = (alphain.lcase = True) * -1
		defaulttext = True

		charset = CHARSET_LETTERS

		' With Change shown, Select is narrowed and moved right so both buttons fit in the same
		' row.
		If alphain.showchange = True Then
			picSelect.Size = New Size(82, 76)
			picSelect.Location = New Point(377, 270)
		Else
			picSelect.Size = New Size(176, 76)
			picSelect.Location = New Point(287, 270)
		End If
		picChange.Visible = alphain.showchange


		' Draw buttons
		bmquit = New Bitmap(picQuit.Width, picQuit.Height)
		bmhome = New Bitmap(picHome.Width, picHome.Height)

		bmcase = New Bitmap(picCase.Width, picCase.Height)
		bmcharset = New Bitmap(picCharset.Width, picCharset.Height)
		bmbackspace = New Bitmap(picBackspace.Width, picBackspace.Height)
		' Created after picSelect has been resized above, so the bitmap matches whichever size was
		' chosen.
		bmselect = New Bitmap(picSelect.Width, picSelect.Height)
		bmchange = New Bitmap(picChange.Width, picChange.Height)

		' Full tables when restricted characters are allowed; otherwise the restricted tables are
		' used and the starting text is cleaned.
		If alphain.allowfilerestricted = True Then
			keyopts = keyoptsfull
			numopts = numoptsfull
		Else
			keyopts = keyoptsrestricted
			numopts = numoptsrestricted
			' Remove any restricted characters
			i = 0
			' i is not advanced after a removal, because the next character shifts into position
			' i; for example "a:b" loses ':' at 1 and then tests 'b' at 1.
			While i < alphain.text.Length
				If restrictedcharacters.IndexOf(alphain.text.Substring(i, 1)) >= 0 Then
					alphain.text = alphain.text.Remove(i, 1)
				Else
					i += 1
				End If
			End While
		End If

		updateQuitButton(BUTTONSTATE_UP)
		updateHomeButton(BUTTONSTATE_UP)
		updateSelectButton(BUTTONSTATE_UP)
		updateBackspaceButton(BUTTONSTATE_UP)
		updateCase(BUTTONSTATE_UP)
		updateCharsetButton(BUTTONSTATE_UP)
		updateChangeButton(BUTTONSTATE_UP)

		' Draws all 33 letter keys in the up state, using the case and page set just above.
		initialisekeyboard(True)

		picSelect.Image = bmselect

		'Picture load triggers resize event, so clear the fact that resize triggered a button press. [Excludes buttons changing pic on mouse click]
		buttondown = False

		' Draw labels
		labCaption.Text = alphain.caption
		labCaption.Font = globals.ftmenuvalue
		labCaption.BackColor = globals.mainbackcolour

		' Fill text entry field
		txtValue.Tag = alphain.text
		' Tag keeps the real text; Text gets the display form, fully masked when an entry type is
		' set, since no character is revealed here.
		txtValue.Text = formatentry(alphain.text, 0, False)
		' The black background marks the default text; ifdefault switches to the form colours on
		' the first edit.
		txtValue.BackColor = Color.Black
		txtValue.ForeColor = Color.White
		txtValue.Font = globals.ftmenuvalue
		txtValue.SelectionStart = txtValue.Text.Length
		picValueBack.BackColor = Color.Black

		'Setup and run sub-timers.
		If alphain.allowrfid = True Then
			' Empties any pending RFID reads, so only a tag presented while this form is open can
			' log a user in.
			ftdi.PurgeRFID(ftdi_rfid_handle)
			timerRFID.Enabled = True
			' timerRFID_Tick stops polling once this flag becomes True.
			alphain.loggedinrfid = False
			timerRFIDSymbolFlash.Interval = 500
			timerRFIDSymbolFlash.Enabled = True
		Else
			timerRFID.Enabled = False
			timerRFIDSymbolFlash.Enabled = False
		End If
		' Delay before a revealed character is masked again in reveal-last-character mode.
		timerButtonPressed.Interval = 500

		timerShowError.Interval = 3000

		' Draws the header at once, so it is not blank for the first second.
		timerUpdateHeader_Tick(sender, e)
		timerUpdateHeader.Interval = 1000
		timerUpdateHeader.Enabled = True

		menus.setupIdleExit(timerIdleExit, 0)
	End Sub

	''' <summary>
	''' Handles physical typing. e.Handled stops the text box inserting the character itself; the
	''' character is put into Tag and the display is rebuilt instead.
	''' </summary>
	Private Sub txtValue_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtValue.KeyPress
		Dim x As Integer
		Dim charlist$, thetext$, fore$, aft$
		Dim cursorpos%

		e.Handled = True
		'kick idleExit
		menus.kickIdleExit(timerIdleExit)

		'Treat tilde and reverse single quote as the same.
		If e.KeyChar = "`" Then
			' Backtick becomes a single quote and tilde becomes a double quote, before the
			' allowed-character check.
			e = New KeyPressEventArgs("'")
		ElseIf e.KeyChar = "~" Then
			e = New KeyPressEventArgs("""")
		End If

		' The restricted set leaves out : " £ € * ? < > and /, which the full set accepts.
		If alphain.allowfilerestricted = True Then charlist$ = "abcdefghijklmnopqrstuvwxyz.,;:#!'""£€$%^&*?()[]<>{}/0123456789+-=_@ " Else charlist$ = "abcdefghijklmnopqrstuvwxyz.,;#!'$%^&()[]{}0123456789+-=_@ "
		' Without allowcase, upper-case letters are not in the list, so they are ignored rather
		' than converted.
		If alphain.allowcase = True Then charlist$ = charlist$ & charlist$.ToUpper

		x = charlist$.IndexOf(e.KeyChar)
		' The limit is checked on the displayed Text, whose length always equals Tag's because
		' masking keeps one character per character.
		If x >= 0 AndAlso txtValue.Text.Length < alphain.maxtextlen Then
			'Get position of cursor & all text parts
			cursorpos = txtValue.SelectionStart
			thetext$ = CStr(txtValue.Tag)         'Use tag to store password use actual value for display
			fore$ = thetext$.Substring(0, cursorpos)
			aft$ = thetext$.Substring(cursorpos)
			thetext$ = fore$ & e.KeyChar & aft$

			'Reconstruct Text box text
			txtValue.Tag = thetext$
			'Display Password rendered
			txtValue.Text = formatentry(thetext$, txtValue.SelectionStart, True)

			'Move cursor
			txtValue.SelectionStart = cursorpos + 1

			' Starts the countdown that masks the revealed character again.
			If alphain.entrytype = classalphain.enumentrytypes.reveallastchr Then
				timerButtonPressed.Enabled = True
			End If
		End If

	End Sub

	''' <summary>
	''' Redraws every letter key up, so captions follow the current shiftopt and charset.
	''' </summary>
	Private Sub initialisekeyboard(Optional ByVal full As Boolean = False)
		updatekey(picAlphaA1, 1)
		updatekey(picAlphaB1, 1)
		updatekey(picAlphaC1, 1)
		updatekey(picAlphaD1, 1)
		updatekey(picAlphaE1, 1)
		updatekey(picAlphaF1, 1)
		updatekey(picAlphaG1, 1)
		updatekey(picAlphaH1, 1)
		updatekey(picAlphaI1, 1)
		updatekey(picAlphaJ1, 1)
		updatekey(picAlphaA2, 1)
		updatekey(picAlphaB2, 1)
		updatekey(picAlphaC2, 1)
		updatekey(picAlphaD2, 1)
		updatekey(picAlphaE2, 1)
		updatekey(picAlphaF2, 1)
		updatekey(picAlphaG2, 1)
		updatekey(picAlphaH2, 1)
		updatekey(picAlphaI2, 1)
		updatekey(picAlphaJ2, 1)
		updatekey(picAlphaA3, 1)
		updatekey(picAlphaB3, 1)
		updatekey(picAlphaC3, 1)
		updatekey(picAlphaD3, 1)
		updatekey(picAlphaE3, 1)
		updatekey(picAlphaF3, 1)
		updatekey(picAlphaG3, 1)
		updatekey(picAlphaH3, 1)
		updatekey(picAlphaI3, 1)
		updatekey(picAlphaJ3, 1)
		updatekey(picAlphaA4, 1)
		updatekey(picAlphaB4, 1)
		updatekey(picAlphaC4, 1)
	End Sub

	''' <summary>
	''' Works out a key's character from its control name: "picAlphaC3" has length 10, its last two
	''' characters "C3" give column 2 (C minus A) and row 2 (3 minus 1), and the character is read
	''' from the case row of the active page table. Row and column are passed back ByRef. Any other
	''' name length returns an empty string.
	''' </summary>
	Private Function keycaption(ByRef picKey As PictureBox, Optional ByRef rowindex As Integer = 0, Optional ByRef colindex As Byte = 0) As String
		'Get details of key given picture box
		' order of precedence: If A1-J4, return case alpha or numeric.

		Dim specialcharacter As String, characters As String = ""
		Dim keyrefstr As String
		Dim caseopt As Integer

		keyrefstr = picKey.Name

		If keyrefstr.Length = 10 Then
			keyrefstr = keyrefstr.Substring(8, 2)
			rowindex = keyrefstr.Substring(1, 1) - 1
			colindex = Asc(keyrefstr.Substring(0, 1)) - Asc("A")
			caseopt = shiftopt

			' Without allowcase the letters page always uses the lower-case strings.
			If alphain.allowcase = False Then caseopt = SHIFTOPT_LOWER

			specialcharacter = ""
			If charset = CHARSET_LETTERS Then
				specialcharacter = keyopts(caseopt, rowindex).Substring(colindex, 1)
			Else
				specialcharacter = numopts(shiftopt, rowindex).Substring(colindex, 1)
			End If
			characters = specialcharacter
		End If

		Return characters

	End Function

	''' <summary>
	''' Same name parse as keycaption, but returns the held alternate for a letters-page key from
	''' the full or restricted alternates table, and an empty string otherwise.
	''' </summary>
	Private Function keycaptionheld(ByRef picKey As PictureBox) As String
		'Get details of key given picture box
		' order of precedence: If A1-J4, return case alpha or numeric.

		Dim specialcharacter As String, characters As String = ""
		Dim keyrefstr As String, colindex As Byte, rowindex As Byte

		keyrefstr = picKey.Name

		If keyrefstr.Contains("picAlpha") And (charset = CHARSET_LETTERS) AndAlso (keyrefstr.Length = 10) Then
			keyrefstr = keyrefstr.Substring(8, 2)
			rowindex = keyrefstr.Substring(1, 1) - 1
			colindex = Asc(keyrefstr.Substring(0, 1)) - Asc("A")

			specialcharacter = ""
			If alphain.allowfilerestricted = True Then
				specialcharacter = keyhelds(rowindex).Substring(colindex, 1)
			Else
				specialcharacter = keyheldsrestricted(rowindex).Substring(colindex, 1)
			End If
			characters = specialcharacter
		End If

		Return characters

	End Function

	''' <summary>
	''' Handles a touch on a letter key: types the key's character at the cursor, or moves the
	''' cursor for the two row-4 arrow keys. It also primes timerKeyHeld so that holding the key for
	''' one second performs the alternate action.
	''' </summary>
	Private Sub picAlpha_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picAlphaC1.MouseDown, picAlphaB1.MouseDown, picAlphaD1.MouseDown, picAlphaA1.MouseDown, picAlphaE1.MouseDown, picAlphaF1.MouseDown, picAlphaG1.MouseDown, picAlphaH1.MouseDown, picAlphaI1.MouseDown, picAlphaJ1.MouseDown, picAlphaA2.MouseDown, picAlphaB2.MouseDown, picAlphaC2.MouseDown, picAlphaD2.MouseDown, picAlphaE2.MouseDown, picAlphaF2.MouseDown, picAlphaG2.MouseDown, picAlphaH2.MouseDown, picAlphaI2.MouseDown, picAlphaJ2.MouseDown, picAlphaA3.MouseDown, picAlphaB3.MouseDown, picAlphaC3.MouseDown, picAlphaD3.MouseDown, picAlphaE3.MouseDown, picAlphaF3.MouseDown, picAlphaG3.MouseDown, picAlphaH3.MouseDown, picAlphaI3.MouseDown, picAlphaJ3.MouseDown, picAlphaA4.MouseDown, picAlphaB4.MouseDown, picAlphaC4.MouseDown
		Dim x As Integer
		Dim thetext$, part1$, part2$
		Dim key As Char

		Dim index As Integer = 0
		Dim colindex As Byte = 0

		'Get the char the user touched 
		key = keycaption(sender, index, colindex)
		'kick idleExit
		menus.kickIdleExit(timerIdleExit)
		' A new press cancels any pending re-mask; the reveal timer is restarted on release.
		timerButtonPressed.Enabled = False

		'If not already changed to top row, change sender to active;
		If (updatekey(sender, 2) = True) Then
			'Second and subsequent letters keys do not respond to button up at end of press:
			keyheld = key
			keyheldpic = sender
			'first time, otherwise ignore repeat keystrokes when button held down.
			timerKeyHeld.Interval = 1000
			timerKeyHeld.Enabled = True

			' With the default text shown, the arrow keys keep the text and jump to its start or
			' end instead of stepping one place.
			If key = "<" Then
				If (defaulttext = True) Then
					ifdefault(False)
					txtValue.SelectionStart = 0
				Else
					'Backspace key
					If txtValue.SelectionStart > 0 Then
						txtValue.SelectionStart -= 1
					End If
				End If
				' In reveal mode, moving the cursor masks the text again straight away.
				If alphain.entrytype = classalphain.enumentrytypes.reveallastchr Then
					timerButtonPressed_Tick(Nothing, Nothing)
				End If

			ElseIf key = ">" Then
				If (defaulttext = True) Then
					ifdefault(False)
					txtValue.SelectionStart = txtValue.Text.Length
				Else
					'Forwardspace key
					If txtValue.SelectionStart < txtValue.Text.Length Then
						txtValue.SelectionStart += 1
					End If
				End If
				If alphain.entrytype = classalphain.enumentrytypes.reveallastchr Then
					timerButtonPressed_Tick(Nothing, Nothing)
				End If

			Else
				ifdefault()

				' At the length limit nothing is typed, and the hold timer is stopped so holding
				' the key cannot add a character either.
				If txtValue.Text.Length < alphain.maxtextlen Then
					'Put key pressed at cursor position 
					x = txtValue.SelectionStart
					thetext$ = CStr(txtValue.Tag)
					part1$ = thetext$.Substring(0, x)
					part2$ = thetext$.Substring(x)
					'Update text box
					thetext$ = part1$ & key & part2$
					txtValue.Tag = thetext$
					txtValue.Text = formatentry(thetext$, txtValue.SelectionStart, True)
					'Move Cursor along. 
					txtValue.SelectionStart = x + 1

					' Picks the character the hold will substitute. On the numbers page it is the
					' key itself. On the letters page it is the alternate at the same row and
					' column, so holding R (D1) types 'r' and after one second turns it into '4'.
					If charset <> CHARSET_LETTERS Then
						keyheld = key
					ElseIf alphain.allowfilerestricted = True Then
						keyheld = keyhelds(index).Substring(colindex, 1)
					Else
						keyheld = keyheldsrestricted(index).Substring(colindex, 1)
					End If
					keyheldpic = sender
					' A blank alternate means none, so the hold rewrites the same character.
					If keyheld = " " Then keyheld = key
				Else
					timerKeyHeld.Enabled = False
				End If
			End If
		End If
	End Sub


	''' <summary>
	''' Ends a letter-key press: cancels the hold timer, drops a one-key shift back to lower case,
	''' and starts the reveal timer.
	''' </summary>
	Private Sub picAlpha_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picAlphaC1.MouseUp, picAlphaB1.MouseUp, picAlphaD1.MouseUp, picAlphaA1.MouseUp, picAlphaE1.MouseUp, picAlphaF1.MouseUp, picAlphaG1.MouseUp, picAlphaH1.MouseUp, picAlphaI1.MouseUp, picAlphaJ1.MouseUp, picAlphaA2.MouseUp, picAlphaB2.MouseUp, picAlphaC2.MouseUp, picAlphaD2.MouseUp, picAlphaE2.MouseUp, picAlphaF2.MouseUp, picAlphaG2.MouseUp, picAlphaH2.MouseUp, picAlphaI2.MouseUp, picAlphaJ2.MouseUp, picAlphaA3.MouseUp, picAlphaB3.MouseUp, picAlphaD3.MouseUp, picAlphaC3.MouseUp, picAlphaE3.MouseUp, picAlphaF3.MouseUp, picAlphaG3.MouseUp, picAlphaH3.MouseUp, picAlphaI3.MouseUp, picAlphaJ3.MouseUp, picAlphaA4.MouseUp, picAlphaB4.MouseUp, picAlphaC4.MouseUp
		Dim key As Char

		'If the view is still in upper case (no case lock),
		'return the view to lower case after this key.
		'Otherwise, only redraw the key.

		key = keycaption(sender)

		'kick idleExit
		menus.kickIdleExit(timerIdleExit)
		timerKeyHeld.Enabled = False

		' WAITING also keeps upper case here, because the case key is still being held when this
		' state is set.
		If (shiftopt = SHIFTOPT_UPPER) And (caselock = CASELOCK_OFF) Then
			' Shift to lowercase
			shiftopt = SHIFTOPT_LOWER
			initialisekeyboard()
			updateCase(BUTTONSTATE_UP)
		Else
			' Otherwise redraw the key only.
			updatekey(sender, 1)
		End If
		If alphain.entrytype = classalphain.enumentrytypes.reveallastchr Then
			timerButtonPressed.Enabled = True
		End If
	End Sub

	''' <summary>
	''' Redraws the header every second; the last argument depends on whether the blank screen's
	''' info-header timer is running.
	''' </summary>
	Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
		drawHeader(headerbitmap, alphain.title, False, Not frmBlankScreen.timerDrawInfoHeader.Enabled)
		picHeader.Image = headerbitmap
	End Sub

	''' <summary>
	''' One-shot action for a key held for one second. For the arrow keys it jumps the cursor to the
	''' start or end. For other keys it replaces the character left of the cursor with keyheld: Tag
	''' "xr" with the cursor at 2 and keyheld '4' becomes "x4", and the cursor stays at 2.
	''' </summary>
	Private Sub timerKeyHeld_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerKeyHeld.Tick
		Dim current, aft, fore As String
		Dim cursorpos As Integer

		current = CStr(txtValue.Tag)
		timerKeyHeld.Enabled = False
		If keyheld = ("<") Or keyheld = (">") Then
			If keyheld = ("<") Then
				txtValue.SelectionStart = 0
			Else
				txtValue.SelectionStart = txtValue.Text.Length
			End If
			updatekey(keyheldpic, 1)
		Else
			cursorpos = txtValue.SelectionStart
			' At cursor 0 there is no character to replace, so keyheld is inserted at the start.
			If cursorpos > 0 Then
				fore = current.Substring(0, cursorpos - 1)
			Else
				fore = ""
			End If
			aft = current.Substring(cursorpos)
			current = fore & keyheld & aft

			'Reconstruct Text box text
			txtValue.Tag = current
			'Display Password rendered
			txtValue.Text = formatentry(current, Math.Max(cursorpos - 1, 0), True)
			'Move cursor
			txtValue.SelectionStart = cursorpos

			' Applies the same one-key shift reset as MouseUp, so the keyboard shows lower case
			' again while the key is still held.
			If (shiftopt = SHIFTOPT_UPPER) And (caselock = CASELOCK_OFF) Then
				' Shift to lowercase
				shiftopt = SHIFTOPT_LOWER
				initialisekeyboard()
				updateCase(BUTTONSTATE_UP)
			Else
				' Otherwise redraw the key only.
				updatekey(keyheldpic, 1)
			End If
		End If
	End Sub

	''' <summary>
	''' Polls the RFID reader. The timer is turned off during a read so ticks cannot overlap, and it
	''' is turned on again unless a user has been logged in.
	''' </summary>
	Private Sub timerRFID_Tick() Handles timerRFID.Tick
		Dim tagid As String, userid As Integer = 0

		'Check RFID device for broadcast tag read. Update user if tag read and user id is not already logged in.
		timerRFID.Enabled = False
		tagid = ""
		If ftdi.ReadRFID(modpolarimeter.ftdi_rfid_handle, tagid) = True Then
			'Compare tagid with tags in filestructure and identify user id
			users.findtagid(tagid, userid)
			'Log user in
			If userid > 0 Then
				' A positive user id from findtagid is treated as one-based: it is reduced by one
				' before indexing users.member. Zero means no match.
				userid -= 1
				alphain.text = users.member(userid).name
				alphain.loggedinrfid = True
				alphain.action = classalphain.alphainaction.enter
				' Returns the matched user's name as the entered text, as if Select had been
				' pressed.
				Me.DialogResult = Windows.Forms.DialogResult.OK
			End If
		End If

		'Re-enable timer to get next tag
		If alphain.loggedinrfid = False Then
			timerRFID.Enabled = True
		End If

	End Sub

	''' <summary>
	''' After the idle period, closes the form as a Home press. buttondown is set so that
	''' picHome_MouseUp accepts the call.
	''' </summary>
	Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick

		menus.actionIdleExit(timerIdleExit)
		buttondown = True
		picHome_MouseUp(Nothing, Nothing)

	End Sub

	''' <summary>
	''' Clears the temporary error three seconds after it was shown and repaints to remove it.
	''' </summary>
	Private Sub timerShowError_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerShowError.Tick
		timerShowError.Enabled = False
		temperror = ""
		Me.Refresh()
	End Sub

	''' <summary>
	''' Draws the note or the temporary error, the border around the entry field, the RFID symbol
	''' and the network icon.
	''' </summary>
	Private Sub frm_UIAlphaEntry_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
		Dim gdummy As Graphics, holdnote As String

		gdummy = e.Graphics
		holdnote = alphain.note
		' temperror is drawn in place of the note by swapping alphain.note for the duration of
		' drawing; the note is restored below.
		If temperror <> "" Then
			alphain.note = temperror
		End If
		If alphain.note <> "" Then
			' A note containing a carriage return is drawn higher (y 205 instead of 226) to leave
			' room for its second line.
			If alphain.note.IndexOf(ControlChars.Cr) > 0 Then
				gdummy.DrawString(alphain.note, globals.ftmenuvalue, globals.sbtextonform, 192, 205)
			Else
				gdummy.DrawString(alphain.note, globals.ftmenuvalue, globals.sbtextonform, 192, 226)
			End If
		End If
		alphain.note = holdnote

		' Border drawn 3 pixels outside picValueBack on each side.
		Using borderpen As New Pen(sbtextonform.Color, 1)
			e.Graphics.DrawRectangle(borderpen, picValueBack.Left - 3, picValueBack.Top - 3, picValueBack.Width + 5, picValueBack.Height + 5)
		End Using

		If alphain.allowrfid Then
			' Painting erases the symbol drawn earlier through g, so it is redrawn here; calling
			' the tick also flips the flash frame.
			timerRFIDSymbolFlash_Tick(Nothing, Nothing)
		End If

		' Draw Network signal icon if required
		If alphain.shownetworkicon <> classalphain.enumnetworkicon.none Then
			drawNetworkSymbol(e.Graphics, alphain.shownetworkicon)
		End If

	End Sub


	''' <summary>
	''' Leaves the default-text state once: sets the normal colours and, unless cleartext is False,
	''' empties the text. Calls after the first do nothing.
	''' </summary>
	Private Sub ifdefault(Optional ByVal cleartext As Boolean = True)
		If defaulttext Then
			txtValue.BackColor = globals.mainbackcolour
			txtValue.ForeColor = globals.sbtextonform.Color
			picValueBack.BackColor = globals.mainbackcolour
			If cleartext Then
				txtValue.Tag = ""
				txtValue.Text = ""
			End If
			defaulttext = False
		End If
	End Sub

	''' <summary>
	''' Deletes the character left of the cursor from Tag and redisplays it fully masked, so "abc"
	''' with the cursor at 2 becomes "ac" with the cursor at 1. It also drops a one-key shift and
	''' starts the one-second timer that clears everything if the key is held.
	''' </summary>
	Private Sub picBackspace_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackspace.MouseDown
		Dim index As Integer
		Dim before, after, thetext As String

		thetext = CStr(txtValue.Tag)



		'kick idleExit
		menus.kickIdleExit(timerIdleExit)

		updateBackspaceButton(BUTTONSTATE_DOWN)
		' Backspace on the default text clears the whole text.
		ifdefault()

		If txtValue.Text <> "" Then
			index = txtValue.SelectionStart
			'Delete character to left of cursor
			If index > 0 Then
				before = thetext.Substring(0, index - 1)
				after = thetext.Substring(index)
				thetext = before & after
				'Reconstruct Text box text
				txtValue.Tag = thetext
				'Display Password rendered
				txtValue.Text = formatentry(thetext, 0, False)
				'Move cursor
				txtValue.SelectionStart = index - 1
			End If
		End If

		If (caselock = CASELOCK_OFF) AndAlso (shiftopt = SHIFTOPT_UPPER) Then
			shiftopt = SHIFTOPT_LOWER
			updateCase(BUTTONSTATE_UP)
			initialisekeyboard()
		End If
		timerBackspaceHeld.Interval = 1000
		timerBackspaceHeld.Enabled = True

	End Sub

	''' <summary>
	''' Releasing before one second stops timerBackspaceHeld, so only the one character is deleted.
	''' </summary>
	Private Sub picBackspace_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackspace.MouseUp
		'kick idleExit
		menus.kickIdleExit(timerIdleExit)
		updateBackspaceButton(BUTTONSTATE_UP)
		timerBackspaceHeld.Enabled = False
	End Sub

	''' <summary>
	''' The case key works when case is allowed or on the numbers page. A hold for caps lock can
	''' only start from lower case.
	''' </summary>
	Private Sub picCase_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picCase.MouseDown
		'kick idleExit
		menus.kickIdleExit(timerIdleExit)

		If alphain.allowcase Or (charset = CHARSET_NUMBERS) Then
			updateCase(BUTTONSTATE_DOWN)
			If shiftopt = SHIFTOPT_LOWER Then
				timerCaseHeld.Interval = 1000
				timerCaseHeld.Enabled = True
			End If
		End If
	End Sub

	''' <summary>
	''' Tap behaviour depends on caselock. LOCKED is released back to lower case. OFF toggles
	''' shiftopt between 0 and 1 with Xor 1. WAITING means the one-second hold fired during this
	''' press, so release turns it into LOCKED and keeps upper case.
	''' </summary>
	Private Sub picCase_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picCase.MouseUp
		'kick idleExit
		menus.kickIdleExit(timerIdleExit)

		If alphain.allowcase Or (charset = CHARSET_NUMBERS) Then

			timerCaseHeld.Enabled = False

			If caselock = CASELOCK_LOCKED Then
				caselock = CASELOCK_OFF
				shiftopt = SHIFTOPT_LOWER
				updateCase(BUTTONSTATE_UP)
				initialisekeyboard(True)
			ElseIf caselock = CASELOCK_OFF Then
				shiftopt = shiftopt Xor 1
				updateCase(BUTTONSTATE_UP)
				initialisekeyboard(True)
			Else
				caselock = CASELOCK_LOCKED
			End If

		End If

	End Sub

	''' <summary>
	''' Backspace held for one second clears the whole text, Tag and display together.
	''' </summary>
	Private Sub timerBackspaceHeld_Tick() Handles timerBackspaceHeld.Tick

		timerBackspaceHeld.Enabled = False
		updateBackspaceButton(BUTTONSTATE_UP)
		txtValue.Tag = ""
		txtValue.Text = ""

	End Sub

	''' <summary>
	''' Case key held for one second from lower case: switches to upper case and marks WAITING, and
	''' picCase_MouseUp then locks it.
	''' </summary>
	Private Sub timerCaseHeld_Tick() Handles timerCaseHeld.Tick

		timerCaseHeld.Enabled = False
		caselock = CASELOCK_WAITING
		shiftopt = SHIFTOPT_UPPER
		updateCase(BUTTONSTATE_UP)
		initialisekeyboard(True)

	End Sub

	''' <summary>
	''' Masks the whole display again. The cursor is saved and put back because replacing Text moves
	''' it.
	''' </summary>
	Private Sub timerButtonPressed_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerButtonPressed.Tick
		Dim curpos As Integer, thetext As String

		timerButtonPressed.Enabled = False
		thetext = CStr(txtValue.Tag)         'Use tag to store password use actual value for display
		curpos = txtValue.SelectionStart
		txtValue.Text = formatentry(thetext, 0, False)
		txtValue.SelectionStart = curpos
	End Sub

	Private Sub picCharset_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picCharset.MouseDown
		'kick idleExit
		menus.kickIdleExit(timerIdleExit)
		updateCharsetButton(BUTTONSTATE_DOWN)
	End Sub

	''' <summary>
	''' Xor 1 toggles charset between 0 and 1. Going to numbers drops an unlocked shift; the keys
	''' are then redrawn for the new page.
	''' </summary>
	Private Sub picCharset_Mouseup(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picCharset.MouseUp
		charset = charset Xor 1

		updateCharsetButton(BUTTONSTATE_UP)
		If charset = CHARSET_NUMBERS Then

			If (Not (caselock = CASELOCK_LOCKED)) AndAlso (shiftopt = SHIFTOPT_UPPER) Then
				shiftopt = SHIFTOPT_LOWER
				updateCase(BUTTONSTATE_UP)
			End If

			' updateCase greys the case key only on the letters page, so without allowcase it is
			' redrawn enabled on the numbers page and disabled again (state 0) on return to
			' letters.
			If alphain.allowcase = False Then updateCase(BUTTONSTATE_UP)

		Else

			If alphain.allowcase = False Then updateCase(0)

		End If

		initialisekeyboard(True)

		'kick idleExit
		menus.kickIdleExit(timerIdleExit)
	End Sub

	''' <summary>
	''' Inserts the touched key's character at the cursor like picAlpha_MouseDown, without the arrow
	''' keys, the hold timer or the reveal cancel.
	''' </summary>
	Private Sub picNumA1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		Dim x As Integer
		Dim thetext$, part1$, part2$
		Dim key As Char

		Dim index As Integer = 0
		Dim colindex As Byte = 0

		'Get the char the user touched 
		key = keycaption(sender, index, colindex)
		'kick idleExit
		menus.kickIdleExit(timerIdleExit)

		'If not already changed to top row, change sender to active;
		If (updatekey(sender, 2) = True) Then
			ifdefault()
			If txtValue.Text.Length < alphain.maxtextlen Then
				'Put key pressed at cursor position 
				thetext$ = CStr(txtValue.Tag)
				x = txtValue.SelectionStart
				part1$ = thetext$.Substring(0, x)
				part2$ = thetext$.Substring(x)
				'Update text box
				thetext$ = part1$ & key & part2$
				txtValue.Tag = thetext$
				txtValue.Text = formatentry(thetext$, txtValue.SelectionStart, True)
				'Move Cursor along. 
				txtValue.SelectionStart = x + 1
			End If
		End If

	End Sub

	''' <summary>
	''' Release counterpart: drops a one-key shift or redraws the key, then starts the reveal timer.
	''' </summary>
	Private Sub picNumA1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		'If the view is still in upper case (no case lock),
		'return the view to lower case after this key.
		'Otherwise, only redraw the key.

		If (shiftopt = SHIFTOPT_UPPER) And (caselock = CASELOCK_OFF) Then
			' Shift to lowercase
			shiftopt = SHIFTOPT_LOWER
			initialisekeyboard()
			updateCase(BUTTONSTATE_UP)
		Else
			' Otherwise redraw the key only.
			updatekey(sender, 1)
		End If

		'kick idleExit
		menus.kickIdleExit(timerIdleExit)
		If alphain.entrytype = classalphain.enumentrytypes.reveallastchr Then
			timerButtonPressed.Enabled = True
		End If
	End Sub

	Private Sub picSelect_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSelect.MouseDown
		'kick idleExit
		menus.kickIdleExit(timerIdleExit)
		updateSelectButton(BUTTONSTATE_DOWN)

	End Sub

	''' <summary>
	''' Validates and returns the text. Empty text is refused unless allownull is set, text made
	''' only of spaces is always refused, and non-empty text shorter than mintextlen shows an error
	''' for three seconds. For example, with mintextlen 4, "abc" is refused. On success the text and
	''' the enter action go to alphain and the dialog closes.
	''' </summary>
	Private Sub picSelect_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSelect.MouseUp
		Dim okvalue As Boolean = True, nullstring As String
		Dim thetext As String

		thetext = CStr(txtValue.Tag)

		' Check text is valid
		If txtValue.Text = "" Then
			'Empty password.
			If alphain.allownull = False Then okvalue = False
		Else
			' Text has been input. Check if text is actually empty (spaces only).
			nullstring = New String(" ", thetext.Length)
			If thetext = nullstring Then okvalue = False
		End If

		'Check valid text length
		If (alphain.mintextlen > 0) AndAlso (txtValue.Text <> "") AndAlso (txtValue.Text.Length < alphain.mintextlen) Then
			okvalue = False
			temperror = lang.dialogs(666)
			' Refresh runs Paint, which draws temperror in place of the note.
			Me.Refresh()
			' Disabling and then enabling restarts the three-second countdown on a repeated press.
			timerShowError.Enabled = False
			timerShowError.Enabled = True
		End If

		If okvalue = True Then
			alphain.text = CStr(txtValue.Tag)
			alphain.action = classalphain.alphainaction.enter
			Me.DialogResult = Windows.Forms.DialogResult.OK
		Else
			' On refusal the form stays open and the Select button is drawn up again.
			keyindex = 0
			updateSelectButton(BUTTONSTATE_UP)
			'kick idleExit
			menus.kickIdleExit(timerIdleExit)
		End If
	End Sub

	''' <summary>
	''' buttondown gates the MouseUp handler: a release only quits if a press was seen, and Load
	''' clears it after the images are drawn.
	''' </summary>
	Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
		buttondown = True
		'kick idleExit
		menus.kickIdleExit(timerIdleExit)
		updateQuitButton(BUTTONSTATE_DOWN)
	End Sub

	Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
		If buttondown Then
			alphain.action = classalphain.alphainaction.quit
			Me.DialogResult = Windows.Forms.DialogResult.OK
		End If
	End Sub

	Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
		buttondown = True
		'kick idleExit
		menus.kickIdleExit(timerIdleExit)
		updateHomeButton(BUTTONSTATE_DOWN)

	End Sub

	Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
		If buttondown Then
			alphain.action = classalphain.alphainaction.quit
			' Or adds the home-press flag to menus.quittomeasurementdisplay while keeping any
			' flags already set.
			menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
			Me.DialogResult = Windows.Forms.DialogResult.OK
		End If
	End Sub

	Private Sub picChange_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picChange.MouseDown
		updateChangeButton(BUTTONSTATE_DOWN)
	End Sub

	''' <summary>
	''' Same empty and all-space checks as Select, without the minimum length, but returns the
	''' change action.
	''' </summary>
	Private Sub picChange_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picChange.MouseUp
		Dim okvalue As Boolean = True, nullstring As String
		Dim thetext As String

		thetext = CStr(txtValue.Tag)

		If txtValue.Text = "" Then
			'Empty password.
			If alphain.allownull = False Then okvalue = False
		Else
			' Text has been input. Check if text is actually empty (spaces only).
			nullstring = New String(" ", thetext.Length)
			If thetext = nullstring Then okvalue = False
		End If

		If okvalue = True Then
			alphain.text = CStr(txtValue.Tag)
			alphain.action = classalphain.alphainaction.change
			Me.DialogResult = Windows.Forms.DialogResult.OK
		Else
			keyindex = 0
			updateChangeButton(BUTTONSTATE_UP)
			'kick idleExit
			menus.kickIdleExit(timerIdleExit)
		End If
	End Sub

	Private Sub updateQuitButton(ByVal buttonstate As Integer)

		drawiconbutton(bmquit, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

		picQuit.Image = bmquit
	End Sub

	Private Sub updateHomeButton(ByVal buttonstate As Integer)

		drawiconbutton(bmhome, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

		picHome.Image = bmhome
	End Sub

	''' <summary>
	''' Builds the display form of the text. When alphain.entrytype is set, every character becomes
	''' '*'. In reveal-last-character mode with allowdisplastchr, one real character is shown at
	''' curpos: "abc" with curpos 1 gives "*b*", and curpos 3, past the end, shows the last
	''' character, "**c". Text of length 1 is returned unmasked.
	''' </summary>
	Private Function formatentry(ByVal text As String, ByVal curpos As Integer, ByVal allowdisplastchr As Boolean) As String
		Dim formattedtext As String

		formattedtext = text
		If text.Length = 0 Then Return text

		If Not (alphain.entrytype = Nothing) Then formattedtext = (New String("*", text.Length))

		If (alphain.entrytype = classalphain.enumentrytypes.reveallastchr And allowdisplastchr = True) Then
			If text.Length = 1 Then
				Return text
			ElseIf curpos = text.Length - 1 Then
				formattedtext = formattedtext.Substring(0, curpos) & text.Substring(curpos, 1)
			ElseIf curpos = text.Length Then
				formattedtext = formattedtext.Substring(0, curpos - 1) & text.Substring(curpos - 1, 1)
			Else
				formattedtext = formattedtext.Substring(0, curpos) & text.Substring(curpos, 1) & formattedtext.Substring(curpos + 1)
			End If
		End If

		Return formattedtext
	End Function

	''' <summary>
	''' Maps physical letter and space keys to the matching on-screen key pictures, in keyboard
	''' order; any other key maps to the space key B4.
	''' </summary>
	Private Function keytopic(ByVal key As Keys) As PictureBox
		Select Case key
			Case Keys.Q
				Return picAlphaA1
			Case Keys.W
				Return picAlphaB1
			Case Keys.E
				Return picAlphaC1
			Case Keys.R
				Return picAlphaD1
			Case Keys.Y
				Return picAlphaE1
			Case Keys.U
				Return picAlphaF1
			Case Keys.I
				Return picAlphaG1
			Case Keys.O
				Return picAlphaH1
			Case Keys.P
				Return picAlphaI1
			Case Keys.A
				Return picAlphaA2
			Case Keys.S
				Return picAlphaB2
			Case Keys.D
				Return picAlphaC2
			Case Keys.F
				Return picAlphaD2
			Case Keys.G
				Return picAlphaE2
			Case Keys.H
				Return picAlphaF2
			Case Keys.J
				Return picAlphaG2
			Case Keys.K
				Return picAlphaH2
			Case Keys.L
				Return picAlphaI2
			Case Keys.Z
				Return picAlphaA3
			Case Keys.X
				Return picAlphaB3
			Case Keys.C
				Return picAlphaC3
			Case Keys.V
				Return picAlphaD3
			Case Keys.B
				Return picAlphaE3
			Case Keys.N
				Return picAlphaF3
			Case Keys.M
				Return picAlphaG3
			Case Keys.Space
				Return picAlphaB4
			Case Else
		End Select
		Return picAlphaB4
	End Function

	''' <summary>
	''' Alternates the RFID symbol between two frames every 500 ms, drawing through the form's
	''' Graphics.
	''' </summary>
	Private Sub timerRFIDSymbolFlash_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerRFIDSymbolFlash.Tick
		rfidflashingframe = rfidflashingframe Xor 1
		drawRFIDSymbol(g)
	End Sub

	Private Sub drawRFIDSymbol(ByRef g As Graphics)
		Dim destimgrect As Rectangle, sourceimgrect As Rectangle

		' Frame 0 takes the 25x17 cell at x 25 and frame 1 the cell at x 50, both at y 51 of the
		' symbol sheet; the destination is fixed at 18,98.
		sourceimgrect = New Rectangle(((1 + rfidflashingframe) * 25), 51, 25, 17)
		destimgrect = New Rectangle(18, 98, 25, 17)
		Using symbols As Bitmap = My.Resources.bm_RFIDsymbolsSmall
			g.DrawImage(symbols, destimgrect, sourceimgrect, GraphicsUnit.Pixel)
		End Using

	End Sub

	Private Sub drawNetworkSymbol(ByRef g As Graphics, ByVal networksymbol As classalphain.enumnetworkicon)
		Dim lteselector As Byte, ltecellselector As Byte, destimgrect As Rectangle, sourceimgrect As Rectangle

		' Draw LTE status icon
		lteselector = (networksymbol And classalphain.enumnetworkicon.updown) / 2
		ltecellselector = (networksymbol And classalphain.enumnetworkicon.flash) / 4
		sourceimgrect = New Rectangle(ltecellselector * 29, lteselector * 19, 29, 19)
		destimgrect = New Rectangle(49, 97, 29, 19)
		g.DrawImage(My.Resources.bm_networkicons, destimgrect, sourceimgrect, GraphicsUnit.Pixel)

	End Sub



	Const BUTTONSTATE_UP As Integer = BUTTON_UP
	Const BUTTONSTATE_DOWN As Integer = BUTTON_DOWN
	''' <summary>
	''' Last state each key was drawn in.
	''' </summary>
	Dim keystates As New Dictionary(Of PictureBox, Integer)

	''' <summary>
	''' Draws the key with its current character. Returns False, drawing nothing, when the key is
	''' already drawn pressed, so a repeated press is not taken as a second key.
	''' </summary>
	Private Function updatekey(ByVal picKey As PictureBox, ByVal buttonstate As Integer) As Boolean
		' Only a down request is refused, and only when the key's last recorded state is down; a
		' key never drawn has no entry and is drawn.
		If buttonstate = BUTTONSTATE_DOWN AndAlso keystates.ContainsKey(picKey) AndAlso keystates(picKey) = BUTTONSTATE_DOWN Then Return False
		' A fresh bitmap each time, with the caption taken from keycaption, so it follows the
		' current case and page.
		Dim bm As New Bitmap(picKey.Width, picKey.Height)
		drawbutton(bm, bmbuttonsblank(buttoncolouropt, buttonstate), keycaption(picKey), sbenabledtext, ftmenubutton)
		picKey.Image = bm
		' Records the state for the repeat check above.
		keystates(picKey) = buttonstate
		Return True
	End Function

	Private Sub updateSelectButton(ByVal buttonstate As Integer)
		drawbuttonwithimageright(bmselect, lang.keyrefs(16), MENUICONS_GREENTICK, buttonstate, True)
		picSelect.Image = bmselect
	End Sub

	Private Sub updateBackspaceButton(ByVal buttonstate As Integer)
		drawiconbutton(bmbackspace, buttonstate, "", MENUICONS_BACKSPACE, True, buttoncolouropt)
		picBackspace.Image = bmbackspace
	End Sub

	''' <summary>
	''' Shows the case the letter keys are in; disabled on the letter page when case is not
	''' allowed.
	''' </summary>
	Private Sub updateCase(ByVal buttonstate As Integer)
		Dim caption As String = "abc"
		' The caption shows the current case.
		If shiftopt = SHIFTOPT_UPPER Then caption = "ABC"
		' Forcing state 0 selects the disabled text brush below.
		If alphain.allowcase = False And charset = CHARSET_LETTERS Then buttonstate = 0
		If buttonstate = 0 Then
			drawbutton(bmcase, bmbuttonsblank(buttoncolouropt, buttonstate), caption, sbdisabledtext, ftmenubutton)
		Else
			drawbutton(bmcase, bmbuttonsblank(buttoncolouropt, buttonstate), caption, sbenabledtext, ftmenubutton)
		End If
		picCase.Image = bmcase
	End Sub

	''' <summary>
	''' Names the page the key switches to.
	''' </summary>
	Private Sub updateCharsetButton(ByVal buttonstate As Integer)
		Dim caption As String = "123"
		' The caption names the page a press switches to, not the page shown.
		If charset = CHARSET_NUMBERS Then caption = "abc"
		drawbutton(bmcharset, bmbuttonsblank(buttoncolouropt, buttonstate), caption, sbenabledtext, ftmenubutton)
		picCharset.Image = bmcharset
	End Sub

	Private Sub updateChangeButton(ByVal buttonstate As Integer)
		' The Change button has no icon, only its text.
		drawiconbutton(bmchange, buttonstate, lang.names(414), MENUICONS_NONE, True, buttoncolouropt)
		picChange.Image = bmchange
	End Sub

End Class
