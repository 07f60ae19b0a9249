' A touch-and-keyboard settings screen edits five traceability options kept in config.glp: the
' instrument location text and four enumerated choices. Taps, keys and the idle timer all feed
' into MenuActions. MenuActions opens a text-entry or list dialog or steps a value, then either
' redraws the menu or quits. On quit it compares against the snapshot taken at load, logs and
' saves any changes, and closes with OK. State is shared through the global menus object (curpos,
' action, item flags) and the form fields. Load must run SetupMenuItems(True) before SetupForm,
' because SetupForm reads menus.count to hide unused rows.
Imports ADP600.colourandconnect

Public Class frmMenuSetupRecordingTrace

#Region "Declarations"
	''' <summary>
	''' Snapshot of the settings taken at load; on quit it is compared with config.glp to decide
	''' whether anything is logged and saved.
	''' </summary>
	Dim backuptrace As New classconfig.classglp
	''' <summary>
	''' Sender of the last KeyDown; held-key repeats are ignored until KeyUp clears it.
	''' </summary>
	Dim lastkeydownobject As Object = Nothing

	Private WithEvents timerUpdateHeader As New Timer
	Private WithEvents timerIdleExit As New Timer

	''' <summary>
	''' Row boxes in the same order as their Tag values 0 to 6, which is the menu item index.
	''' </summary>
	Dim picMenuItems As New List(Of PictureBox)

	''' <summary>
	''' Menu state saved at the start of MenuActions and restored afterwards, so the cursor and
	''' items return to how they were before the action.
	''' </summary>
	Dim backupmenus As New classmenu

	''' <summary>
	''' Set when MouseDown has already run the action for a touch on the value area, so the Click
	''' that follows does not run it a second time.
	''' </summary>
	Dim noclickevent As Boolean

	''' <summary>
	''' Reused on every header tick; its size matches picHeader.
	''' </summary>
	Dim headerbitmap As New Bitmap(480, 78)
	''' <summary>
	''' These hold the images now shown on the Quit and Home buttons, so each one can be disposed
	''' when it is replaced.
	''' </summary>
	Dim quitbitmap As Bitmap = Nothing
	Dim homebitmap As Bitmap = Nothing
#End Region

	''' <summary>
	''' MenuActions()
	''' processes menu item selects , also performs initial checks on quit 
	''' </summary>
	''' <remarks></remarks>
	Private Sub MenuActions()
		Dim copychanges As Boolean
		' Both timers are off while an action runs, so the idle exit cannot fire and the header is
		' not redrawn while a dialog is open.
		timerUpdateHeader.Enabled = False
		timerIdleExit.Enabled = False
		lastkeydownobject = Nothing

		menus.backupto(backupmenus)

		If (menus.action = classmenu.menuaction.selected) Then 'selected action
			Select Case menus.item(menus.curpos).name
				' Cases match on display text built from lang, so each label must equal the name
				' SetupMenuItems gives that item.
				Case lang.names(405) & " " & lang.names(389) 'location
					alphain.title = menus.item(menus.curpos).name
					alphain.caption = lang.names(101)
					alphain.text = config.glp.instrlocation
					alphain.maxtextlen = 24
					alphain.allowcase = True
					alphain.showdialog()
					' The new location is stored only when the dialog ends with Enter; any other
					' exit leaves it unchanged.
					If (alphain.action = classalphain.alphainaction.enter) Then
						config.glp.instrlocation = alphain.text
					End If
					alphain.allowcase = False
				Case lang.names(43) 'measurement mode
					' The third argument is the same lang.values offset UpdateMenuValues uses for
					' this setting, and the fourth is the option count (4 here, matching
					' togglesetting's range 0 to 3).
					alist.autolist(config.glp.batch, menus.item(menus.curpos).name, 53, 4)
				Case lang.names(44) 'auto increment
					alist.autolist(config.glp.autoincr, menus.item(menus.curpos).name, 0, 2)
				Case lang.names(45) 'user on save
					' Bit 0 of cfrenabled adds one choice: 3 options normally, or 3 + 1 = 4 when
					' it is set.
					alist.autolist(config.glp.loguser, menus.item(menus.curpos).name, 66, 3 + (instrument.cfrenabled And 1))
				Case lang.names(327) 'remember last
					alist.autolist(config.glp.rememberlast, menus.item(menus.curpos).name, 153, 4)
			End Select
			menus.action = classmenu.menuaction.none
		ElseIf (menus.action = classmenu.menuaction.left) Or (menus.action = classmenu.menuaction.right) Then 'left or right action
			Select Case menus.item(menus.curpos).name
				Case lang.names(43) 'measure mode
					' The range 0 to 3 wraps or steps according to whether menus.action is left or
					' right.
					menus.togglesetting(config.glp.batch, 0, 3, menus.action)
				Case lang.names(44) 'auto increment
					menus.togglesetting(config.glp.autoincr, 0, 1, menus.action)
				Case lang.names(45) 'user on save
					' The upper bound is 2, or 3 when cfrenabled bit 0 is set, matching the list
					' size used on select.
					menus.togglesetting(config.glp.loguser, 0, 2 + (instrument.cfrenabled And 1), menus.action)
				Case lang.names(327) 'remember last
					menus.togglesetting(config.glp.rememberlast, 0, 3, menus.action)
			End Select
			menus.action = classmenu.menuaction.none
		End If

		' The quit path is also taken when the home flag has been set in quittomeasurementdisplay,
		' even if action is not quit.
		If (menus.action = classmenu.menuaction.quit) Or (menus.quittomeasurementdisplay) Then ' quit trace
			copychanges = False
			' The location gets its own log line, and the snapshot then takes the new value, so
			' the following comparison no longer sees the location as changed.
			If Not (config.glp.instrlocation = backuptrace.instrlocation) Then
				copychanges = True
				syslog.add(classsyslog.types.setup, "Instrumet location setting changed.")
				backuptrace.instrlocation = config.glp.instrlocation
			End If

			If config.glp.different(backuptrace) Then
				copychanges = True
				syslog.add(classsyslog.types.setup, "Traceability settings changed.")
			End If

			' The settings are written only when some change was found.
			If copychanges Then
				config.glp.save()
			End If

			' Action is forced to quit so the redraw block below is skipped when entry came
			' through the home flag alone.
			menus.action = classmenu.menuaction.quit
			Me.DialogResult = Windows.Forms.DialogResult.OK
		End If

		' For any action other than quit, the menu is restored and rebuilt from the current
		' config, so labels and disabled flags reflect the new values; then the header and timers
		' restart.
		If Not (menus.action = classmenu.menuaction.quit) Then
			menus.action = classmenu.menuaction.none
			menus.restorefrom(backupmenus)
			Call SetupMenuItems()
			menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
			Call Me.timerUpdateHeader_Tick(Nothing, Nothing)
			timerUpdateHeader.Enabled = True
			menus.kickIdleExit(timerIdleExit)
		End If
	End Sub

#Region "Menu Items"
	''' <summary>
	''' configure the menu and fill menu items
	''' </summary>
	''' <remarks></remarks>
	Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)

		' Only Load passes True; MenuActions rebuilds without clearing, to keep the state it just
		' restored.
		If (init) Then
			menus.clear()
		End If

		menus.title = lang.titles(28)

		'setup menu items
		menus.item(0).setup(lang.names(405) & " " & lang.names(389), 1, "", 0)

		menus.item(1).setup(lang.names(43), 3, "", 0)

		menus.item(2).setup(lang.names(44), 3, "", 0)
	
		menus.item(3).setup(lang.names(45), 3, "", 0)
	
		menus.item(4).setup(lang.names(327), 3, "", 0)
	
		' With five items, picMenu5 and picMenu6 are hidden in SetupForm, and digit keys above 5
		' are ignored.
		menus.count = 5

		Call UpdateMenuValues()
	End Sub

	''' <summary>
	''' Each label is taken from lang.values at a per-setting offset, e.g. batch = 2 shows
	''' lang.values(55), and loguser = 1 shows lang.values(67).
	''' </summary>
	Public Sub UpdateMenuValues()
		menus.item(0).value = config.glp.instrlocation
		menus.item(1).value = lang.values(53 + config.glp.batch)
		menus.item(2).value = lang.values(config.glp.autoincr)
		menus.item(3).value = lang.values(66 + config.glp.loguser)
		menus.item(4).value = lang.values(153 + config.glp.rememberlast)

		' Flag bit 4 marks an item that Enter, Left, Right and the digit keys skip; auto increment
		' is usable only when batch is 1.
		If Not (config.glp.batch = 1) Then
			menus.item(2).flags = menus.item(2).flags Or 4
		Else
			menus.item(2).flags = menus.item(2).flags And Not (4)
		End If

		' Remember last is usable when batch is 2 or loguser is 2; e.g. batch 0 with loguser 2
		' leaves it enabled.
		If Not (config.glp.batch = 2) And Not (config.glp.loguser = 2) Then
			menus.item(4).flags = menus.item(4).flags Or 4
		Else
			menus.item(4).flags = menus.item(4).flags And Not (4)
		End If
	End Sub

#End Region

	Private Sub frmMenuSetupSystemTrace_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyClass.Closing
		' Timers are stopped so no tick runs against the closing form.
		timerUpdateHeader.Enabled = False
		timerIdleExit.Enabled = False
	End Sub

	''' <summary>
	''' called when the form loads
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub frmMenuSetupRecordingTrace_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' The snapshot is taken before any edit, so the comparison on quit sees every change made
		' on this screen.
		config.glp.copycontents(backuptrace)
		lastkeydownobject = Nothing

		Call SetupMenuItems(True)
		Call SetupForm()
		menus.setupIdleExit(timerIdleExit, 0)
	End Sub

	''' <summary>
	''' perform the basic setup of the form`s components
	''' </summary>
	''' <remarks></remarks>
	Sub SetupForm()
		Dim i As Integer

		' Fixed 480-wide layout: rows are 76 high on an 84-pixel pitch starting at y = 94, and
		' Tags -1 and -2 are the ids the handlers test for Quit and Home.
		picSeparator.Location = New System.Drawing.Point(0, 696)
		picSeparator.Size = New System.Drawing.Size(480, 4)
		picQuit.Location = New System.Drawing.Point(16, 708)
		picQuit.Size = New System.Drawing.Size(216, 76)
		picQuit.Tag = -1

		picHome.Location = New System.Drawing.Point(248, 708)
		picHome.Size = New System.Drawing.Size(216, 76)
		picHome.Tag = -2

		picHeader.Location = New System.Drawing.Point(0, 0)
		picHeader.Size = New System.Drawing.Size(480, 78)

		picMenu0.Location = New System.Drawing.Point(16, 94)
		picMenu0.Size = New System.Drawing.Size(448, 76)
		picMenu0.Tag = 0

		picMenu1.Location = New System.Drawing.Point(16, 178)
		picMenu1.Size = New System.Drawing.Size(448, 76)
		picMenu1.Tag = 1

		picMenu2.Location = New System.Drawing.Point(16, 262)
		picMenu2.Size = New System.Drawing.Size(448, 76)
		picMenu2.Tag = 2

		picMenu3.Location = New System.Drawing.Point(16, 346)
		picMenu3.Size = New System.Drawing.Size(448, 76)
		picMenu3.Tag = 3

		picMenu4.Location = New System.Drawing.Point(16, 430)
		picMenu4.Size = New System.Drawing.Size(448, 76)
		picMenu4.Tag = 4

		picMenu5.Location = New System.Drawing.Point(16, 514)
		picMenu5.Size = New System.Drawing.Size(448, 76)
		picMenu5.Tag = 5

		picMenu6.Location = New System.Drawing.Point(16, 598)
		picMenu6.Size = New System.Drawing.Size(448, 76)
		picMenu6.Tag = 6

		Me.Controls.Add(picHeader)
		Me.Controls.Add(picMenu0)
		Me.Controls.Add(picMenu1)
		Me.Controls.Add(picMenu2)
		Me.Controls.Add(picMenu3)
		Me.Controls.Add(picMenu4)
		Me.Controls.Add(picMenu5)
		Me.Controls.Add(picMenu6)
		Me.Controls.Add(picSeparator)
		Me.Controls.Add(picQuit)
		Me.Controls.Add(picHome)

		Me.BackColor = mainbackcolour
		picSeparator.BackColor = separatorcolor

		picMenuItems.Clear()
		picMenuItems.Add(picMenu0)
		picMenuItems.Add(picMenu1)
		picMenuItems.Add(picMenu2)
		picMenuItems.Add(picMenu3)
		picMenuItems.Add(picMenu4)
		picMenuItems.Add(picMenu5)
		picMenuItems.Add(picMenu6)
		'toggle menu item visibility
		For i = 0 To picMenuItems.Count - 1
			' Only the first menus.count row boxes are shown.
			picMenuItems(i).Visible = (i < menus.count)
		Next

		menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
		' The header is drawn at once, then redrawn every 1000 ms by the timer.
		Me.timerUpdateHeader_Tick(New Object, New System.EventArgs)
		Me.timerUpdateHeader.Interval = 1000
		Me.timerUpdateHeader.Enabled = True
	End Sub

#Region "Menu Control"
	''' <summary>
	''' update the quit button state
	''' </summary>
	''' <param name="buttonstate"></param>
	''' <remarks></remarks>
	Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
		' A fresh bitmap is drawn, and the old one is disposed only after the box shows the new
		' one; state 2 gives the pressed look, and 1 the released look.
		Dim img As New Bitmap(picQuit.Width, picQuit.Height)

		drawiconbutton(img, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
		picQuit.Image = img
		If quitbitmap IsNot Nothing Then quitbitmap.Dispose()
		quitbitmap = img
	End Sub
	''' <summary>
	''' update the home button state
	''' </summary>
	''' <param name="buttonstate"></param>
	''' <remarks></remarks>
	Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
		Dim img As New Bitmap(picHome.Width, picHome.Height)

		drawiconbutton(img, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
		picHome.Image = img
		If homebitmap IsNot Nothing Then homebitmap.Dispose()
		homebitmap = img
	End Sub

	''' <summary>
	''' called on mouse button down
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picHome.MouseDown, picQuit.MouseDown
		' Id 99 is treated as a non-item press: it gets no pressed look here, and Click resets the
		' cursor.
		Dim button As Integer = menus.buttonid(sender)

		menus.kickIdleExit(timerIdleExit)

		noclickevent = False

		If (button >= 0) And Not (button = 99) Then
			' A touch on an item's value area acts immediately and suppresses the later Click.
			If menus.valuetouched(e.X, e.Y, sender, button) Then
				Call menuactions()
				noclickevent = True
			End If

			' Gives the row its pressed look; MouseUp passes 1 to release it.
			menus.picMenuUpDown(sender, 2)
		ElseIf button = -1 Then
			updateQuitButton(2, picQuit)
		ElseIf button = -2 Then
			updateHomeButton(2, picHome)
		End If

	End Sub

	''' <summary>
	''' called on mouse button up
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picHome.MouseUp, picQuit.MouseUp
		Dim button As Integer = menus.buttonid(sender)

		' The idle timer restarts only for menu rows, and stays off for Quit and Home, whose Click
		' leaves the screen.
		timerIdleExit.Enabled = False

		If (button >= 0) And Not (button = 99) Then
			Call menus.picMenuUpDown(sender, 1)
			menus.kickIdleExit(timerIdleExit)
		ElseIf button = -1 Then
			updateQuitButton(1, picQuit)
		ElseIf button = -2 Then
			updateHomeButton(1, picHome)
		End If
	End Sub

	''' <summary>
	''' called on mouse clicks
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picHome.Click, picQuit.Click
		' Skipped when MouseDown has already handled this touch.
		If Not noclickevent Then
			Dim button As Integer = menus.buttonid(sender)

			If button = -1 Then 'quit key
				menus.action = classmenu.menuaction.quit
			ElseIf button = -2 Then 'home key
				menus.action = classmenu.menuaction.quit
                ' Home sets both quit and the home flag, so MenuActions takes the save-and-close
                ' path, and the flag remains on menus after the form closes.
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress	'tell system to quit back to measurement display
			ElseIf button = 99 Then
				' Id 99 moves the cursor to the first item and runs no action.
				menus.curpos = 0
				menus.action = classmenu.menuaction.none
			Else
				menus.curpos = button
				menus.action = classmenu.menuaction.selected
			End If

			If Not (button = 99) Then
				Call MenuActions()
			End If
		End If
	End Sub
#End Region

	''' <summary>
	''' called when update header timer event fires
	''' </summary>
	Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
		' The title is redrawn into the same bitmap each time.
		colourandconnect.drawHeader(headerbitmap, menus.title, False, False)
		picHeader.Image = headerbitmap
	End Sub

	''' <summary>
	''' called when a key is pressed
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyClass.KeyDown
		'prevent repeat keys

		If (lastkeydownobject Is sender) Then
			Exit Sub
		End If
		lastkeydownobject = sender

		timerIdleExit.Enabled = False
		showcursor = True

		Select Case e.KeyCode
			Case 27% 'escape key
				' Escape only gives Quit, or Home with Shift, its pressed look here; MouseDown
				' also clears noclickevent, so the Click issued on KeyUp is not skipped.
				If e.Shift Then
					Call picMenuItems_MouseDown(picHome, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
				Else
					Call picMenuItems_MouseDown(picQuit, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
				End If
			Case 49% To 57% ' menu item numbers
				' Digit keys map to items: '1' (49) selects item 0, '5' selects item 4, and '6' is
				' ignored with five items; the action itself runs on KeyUp.
				If (e.KeyCode - 48) <= menus.count Then ' up to 9 items
					menus.curpos = e.KeyCode - 49 ' set cursor
					menus.action = classmenu.menuaction.selected 'do action

					menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
				End If
		End Select

		' The idle timer is restarted unless the screen is quitting.
		If Not (menus.action = classmenu.menuaction.quit) Then menus.kickIdleExit(timerIdleExit)

	End Sub

	''' <summary>
	''' called on key up
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyClass.KeyUp
		Dim tmpe As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
		' Clears the repeat guard, so the next KeyDown is handled.
		lastkeydownobject = Nothing

		menus.kickIdleExit(timerIdleExit)

		Select Case e.KeyCode
			Case 27% 'escape key
				If e.Shift Then
					Call picMenuItems_Click(picHome, Nothing)
				Else
					Call picMenuItems_Click(picQuit, Nothing)
				End If
			Case 13% 'enter key
				' Enter acts only on items without flag bit 4.
				If (menus.item(menus.curpos).flags And 4) = 0 Then
					menus.action = classmenu.menuaction.selected 'select

					Call menuactions()
				End If
			Case 37% 'left key
				' Left and Right need flag bit 2 and not bit 4 on the current item.
				If ((menus.item(menus.curpos).flags And 2) <> 0) And ((menus.item(menus.curpos).flags And 4) = 0) Then
					menus.action = classmenu.menuaction.left 'left
					Call menuactions()
					menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
				End If
			Case 39% 'right key
				If ((menus.item(menus.curpos).flags And 2) <> 0) And ((menus.item(menus.curpos).flags And 4) = 0) Then
					menus.action = classmenu.menuaction.right 'right
					Call menuactions()
					menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
				End If
			Case 40% 'down key
				menus.Menu_Down()
				menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
			Case 38% 'up key
				menus.Menu_Up()
				menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
			Case 48% To 57% ' menu item numbers
				' This relies on KeyDown having already set curpos and action for the digit;
				' MenuActions then runs that selection.
				If ((e.KeyCode - 48) <= menus.count) And ((menus.item(menus.curpos).flags And 4) = 0) Then ' less than or equal to item count
					Call MenuActions()
				End If
		End Select
	End Sub

	''' <summary>
	''' called when the idle exit timer fires
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
		' noclickevent is cleared after actionIdleExit, so the simulated Home click is not skipped
		' and the screen leaves through the home path.
		menus.actionIdleExit(timerIdleExit)
		noclickevent = False
        picMenuItems_Click(picHome, Nothing)	'tell system to quit back to measurement display
	End Sub

End Class
