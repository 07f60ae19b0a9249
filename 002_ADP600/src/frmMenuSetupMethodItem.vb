Option Explicit On


Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.WindowsCE.Forms
Imports System.Runtime.InteropServices
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Fonts
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports O2S.Components.PDF4NET.PDFFile
Imports System.Drawing.Imaging
Imports Microsoft.VisualBasic

''' <summary>
''' Edit screen for methodtoedit. Changes are compared on quit with a copy taken after the menu is
''' set up on load.
''' </summary>
Public Class frmMenuSetupMethodItem
	'sets the menu the method items page is using
	Private presetmenuindex As Integer = 64
	'if true then the delete method option will be present on the list
	Public allowdelete As Boolean
	'if this is true the method will be deleted
	Public deletemethod As Boolean = False
	'allow selection of advanced settings page
	Public allowadvanced As Boolean = True
	'type of title shown, 0=mode, 1=method name, 2=method name+measured values
	Public titletype As Byte
	'sets if the buttons were pressed in during setup of the screen
	Public buttonheld As Boolean
	'backup of current method
	Private backupmethod As New classmethods.classmethod
	'key held down
	Private keypresseddown As Keys
	Private lastkeydownobject As Object = Nothing

	Public Const TITLETYPE_MODE As Byte = 0
	Public Const TITLETYPE_METHODNAME As Byte = 1
	Public Const TITLETYPE_METHODNAMEMEASUREDISPLAY As Byte = 2

	Private noclickevent As Boolean

	Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
	Private WithEvents timerIdleExit As New System.Windows.Forms.Timer

	Private picMenuItems As New List(Of PictureBox)
	Private backupmenus As New classmenu
	Private headerbitmap As New Bitmap(480, 78)
	Friend WithEvents picHeader As New PictureBox
	Friend WithEvents picQuit As New PictureBox
	Friend WithEvents picHome As New PictureBox
	Friend WithEvents picSeparator As New PictureBox

	Friend WithEvents picMenu0 As New PictureBox
	Friend WithEvents picMenu1 As New PictureBox
	Friend WithEvents picMenu2 As New PictureBox
	Friend WithEvents picMenu3 As New PictureBox
	Friend WithEvents picMenu4 As New PictureBox
	Friend WithEvents picMenu5 As New PictureBox
	Friend WithEvents picMenu6 As New PictureBox

	Private Sub MenuActions()
		Dim index As Integer
		Dim filter As Integer
		Dim avaliable() As String
		' Timers stop so neither the clock redraw nor idle exit fires while a sub-page or dialog
		' opened from here is showing.
		timerUpdateHeader.Enabled = False
		timerIdleExit.Enabled = False
		' Cleared so the next key press is not ignored as a repeat if a sub-page took its KeyUp.
		lastkeydownobject = Nothing

		'make a backup of the menus (to see if changes are picked up and used in panels once returned)
		menus.backupto(backupmenus)

		If menus.action = classmenu.menuaction.selected Then

			Select Case menus.item(menus.curpos).name
				' Items are matched by their language text, so the preset's item names must equal
				' these entries.
				Case lang.names(50)
					selectscale()
				Case lang.names(51)
					selecttc()
				Case lang.names(52)
					selectsettemp()
				Case lang.names(234)
					selectfilter()
				Case lang.names(235)
					selectscans()
				Case lang.names(176) 'rangepoints
					alist.autolist(methodtoedit.range, lang.names(176), 90, 7)
				Case lang.names(170) 'advanced
					frmMenuSetupMethodItemAdvanced.ShowDialog()
				Case lang.names(61) 'delete
					' A result of 1 from the dialog is taken as confirmation; the caller reads
					' deletemethod after the OK result.
					If msgpopup.showdialogicons(menus.title, lang.dialogsnext(2, 1), lang.keyrefsmuli(New Integer() {18, 19}), 6, False, False, False, 25, 26, 0, 0) = 1 Then
						deletemethod = True
						Me.DialogResult = Windows.Forms.DialogResult.OK
					End If
				Case lang.names(391) 'active
					alist.autolist(methodtoedit.active, menus.item(menus.curpos).name, 2, 2)
			End Select

			menus.action = classmenu.menuaction.none

			'restore menu settings
			menus.restorefrom(backupmenus)
			' Must follow restorefrom, else the values would be written into the sub-page's items.
			UpdateMenuValues()
			'draw buttons
			menus.drawbuttons(picQuit, picHome, picMenuItems)

			'update header
			timerUpdateHeader_Tick(Nothing, Nothing)
			timerUpdateHeader.Enabled = True

		ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then

			'adv setup items

			Select Case menus.item(menus.curpos).name
				Case lang.names(50)
					index = scales.findindex(methodtoedit.scale, True)
					If methodtoedit.name = "span" Then
						'cannot change scale in span method
						menus.togglesetting(index, 0, 1, menus.action)
					Else
						menus.togglesetting(index, 0, scales.items.Count - 1, menus.action)
					End If
					methodtoedit.scale = scales.items(index).name
				Case lang.names(51)
					index = tcs.findindex(methodtoedit.tc)
					If methodtoedit.name = "span" Then
						'cannot change tc in span method
						menus.togglesetting(index, 0, 2, menus.action)
					Else
						menus.togglesetting(index, 0, tcs.items.Count - 1, menus.action)
					End If
					methodtoedit.tc = tcs.items(index).name
				Case lang.names(52) 'settemp
					'goes to the next multiple of 5 (temps used in reference measurements)
					If methodtoedit.settemp Mod 5.0F > 0.0F Then
						'not multiple of 5,to get to next lower or greater multiple of 5, truncate and add 5
						If Menus.action And classmenu.menuaction.left Then
							' Rounds down to the multiple of 5 below, e.g. 23.4 becomes 20.0 going
							' left and 25.0 going right. A value already on a multiple of 5 steps
							' by a full 5 instead.
							methodtoedit.settemp = Int(methodtoedit.settemp / 5.0F) * 5.0F
						Else
							methodtoedit.settemp = Int(methodtoedit.settemp / 5.0F) * 5.0F + 5.0F
						End If
					Else
						If menus.action And classmenu.menuaction.left Then
							methodtoedit.settemp = methodtoedit.settemp - 5
						Else
							methodtoedit.settemp = methodtoedit.settemp + 5
						End If
					End If

					' Whatever the step, the result is clamped to the service control range, so it
					' may land off a multiple of 5 at either end.
					If methodtoedit.settemp < config.service.mincontroltemp Then
						methodtoedit.settemp = config.service.mincontroltemp
					ElseIf methodtoedit.settemp > config.service.maxcontroltemp Then
						methodtoedit.settemp = config.service.maxcontroltemp
					End If

				Case lang.names(234) 'filter
					avaliable = digipol.filters.available
					If Not digipol.filters.searchwavelength(methodtoedit.wavelength, filter) Then filter = 0

					If menus.action And classmenu.menuaction.left Then
						' Left raises and right lowers the filter index, the reverse of the other
						' toggles. An unmatched wavelength starts from index 0, and the index is
						' clamped to the available list.
						filter += 1
					Else
						filter -= 1
					End If

					If filter < 0 Then
						filter = 0
					ElseIf filter > avaliable.Length - 1 Then
						filter = avaliable.Length - 1
					End If

					methodtoedit.wavelength = CInt(avaliable(filter))
				Case lang.names(235) 'scans
					If Menus.action And classmenu.menuaction.left Then
						methodtoedit.scans -= 1
					Else
						methodtoedit.scans += 1
					End If
					' Scans are kept within 1 to 10.
					If methodtoedit.scans < 1 Then
						methodtoedit.scans = 1
					ElseIf methodtoedit.scans > 10 Then
						methodtoedit.scans = 10
					End If
			End Select

			UpdateMenuValues()

			'update header bar
			timerUpdateHeader_Tick(Nothing, Nothing)
			timerUpdateHeader.Enabled = True
		End If

		' Also closes when a sub-page flagged a return to the measurement display, so a home press
		' inside a sub-page unwinds through this page too.
		If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
			' Only a changed method clears results and saves, but setupzerospanmethods below runs
			' on every exit.
			If methodtoedit.different(backupmethod, False, True) Then
				'clean up last result here, as results cannot yet be matched to the new method
				result.clear()
				statresults.count = 0

				If methods.usemethods = 0 And methods.selected = methods.findindex(methodtoedit.name) Then
					'if a fixed method is used then it can be modified
					'only save if not using automatic method select
					'scale/tcs get saved in here, resol and resoltemp get saved when changed
					methods.items(1).scale = methodtoedit.scale
					methods.items(1).tc = methodtoedit.tc
					methods.items(1).resol = methodtoedit.resol
					methods.items(1).resoltemp = methodtoedit.resoltemp
					methods.items(1).save(False)
				End If

				If methodtoedit.name = "normal" Then
					methods.items(1).resol = methodtoedit.resol
					methods.items(1).resoltemp = methodtoedit.resoltemp
					methods.items(1).save(False)
				End If
			End If

			setupzerospanmethods()

			' Forces quit so the caller sees quit even when the exit came from the measurement
			' display flag.
			menus.action = classmenu.menuaction.quit

			Me.DialogResult = Windows.Forms.DialogResult.OK
		End If
	End Sub

	Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
		'reset menu to those defined for method items screen
		menus.presetmenu(presetmenuindex, init)

		'add the delete option if needed
		If allowdelete AndAlso (users.loggedinuser.rights And classusers.enumrights.SETUP) Then
			If users.protectionlevel = classusers.protectionlevels.cfr Then
				menus.item(menus.count).setup(lang.names(391), 1, "", 0)
			Else
				menus.item(menus.count).setup(lang.names(61), 0, "", 0)
			End If
			menus.count += 1
		End If

		' Title types 1 and 2 give the same title here.
		If titletype > 0 Then
			menus.title = lang.names(138) & methodtoedit.name
		End If

		'locks for zero and span methods
		If methodtoedit.name = "zero" Or methodtoedit.name = "span" Then
			' Zero and span show only scale and tc, and any delete or active item appended above
			' is cut off as well.
			menus.count = 2
		End If

		'hide the advanced button if not allowed to select the page for the method
		If Not allowadvanced AndAlso menus.item(menus.count - 1).name = lang.names(170) Then menus.count -= 1

		UpdateMenuValues()
	End Sub

	Public Sub UpdateMenuValues()
		'update values
		menus.item(0).value = methodtoedit.scale
		menus.item(1).value = methodtoedit.tc
		' For example 25 shows as "25.0 °C".
		menus.item(2).value = methodtoedit.settemp.ToString("0.0") & " °C"
		menus.item(3).value = methodtoedit.wavelength.ToString & " nm"
		menus.item(4).value = methodtoedit.scans.ToString


		'add delete menu item
		If allowdelete AndAlso (users.loggedinuser.rights And classusers.enumrights.SETUP) AndAlso (users.protectionlevel = classusers.protectionlevels.cfr) Then
			'change string for second line of menu, (these are hard coded values)
			menus.item(6).value = lang.values(CByte(2 + methodtoedit.active))
			'grey out if method is deactivated (all current method items)
			For index As Integer = 0 To menus.count - 2
				'active is the last item in the list
				If methodtoedit.active = 0 Then
					' The loop stops before the last item, so the active toggle stays usable to
					' reactivate the method.
					menus.item(index).flags = menus.item(index).flags Or classmenu.menuitemflags.greyed
				Else
					' Integer.MaxValue in the mask clears the sign bit along with greyed.
					menus.item(index).flags = menus.item(index).flags And (Integer.MaxValue And Not classmenu.menuitemflags.greyed)
				End If
			Next
		End If
	End Sub

	'stop the timers when closing
	Private Sub frmMenuSetupMethodItem_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		timerUpdateHeader.Enabled = False
		timerIdleExit.Enabled = False
	End Sub

	Private Sub frmMenuSetupMethodItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'intialise shift key press
		lastkeydownobject = Nothing
		' Must run before SetupForm, which shows only the picture boxes below menus.count.
		SetupMenuItems(True)
		SetupForm()
		'generats backup method
		methodtoedit.copycontents(backupmethod)

		menus.setupIdleExit(timerIdleExit, 0)
	End Sub

	Public Sub SetupForm()

		'init border for clarity
		picSeparator.Location = New Drawing.Point(0, 696)
		picSeparator.Size = New Size(480, 4)

		picQuit.Location = New Drawing.Point(16, 708)
		picQuit.Size = New Size(216, 76)
		' Tags -1 and -2 equal the ids the handlers treat as quit and home, and the menu boxes
		' carry their item index.
		picQuit.Tag = -1
		picHome.Location = New Drawing.Point(248, 708)
		picHome.Size = New Size(216, 76)
		picHome.Tag = -2
		picHeader.Location = New Drawing.Point(0, 0)
		picHeader.Size = New Size(480, 78)

		' Menu boxes step 84 pixels from y=94 (76 high plus an 8 pixel gap); picMenu6 ends at 674,
		' above the separator at 696.
		picMenu0.Location = New Drawing.Point(16, 94)
		picMenu0.Size = New Size(448, 76)
		picMenu0.Tag = 0
		picMenu1.Location = New Drawing.Point(16, 178)
		picMenu1.Size = New Size(448, 76)
		picMenu1.Tag = 1
		picMenu2.Location = New Drawing.Point(16, 262)
		picMenu2.Size = New Size(448, 76)
		picMenu2.Tag = 2
		picMenu3.Location = New Drawing.Point(16, 346)
		picMenu3.Size = New Size(448, 76)
		picMenu3.Tag = 3
		picMenu4.Location = New Drawing.Point(16, 430)
		picMenu4.Size = New Size(448, 76)
		picMenu4.Tag = 4
		picMenu5.Location = New Drawing.Point(16, 514)
		picMenu5.Size = New Size(448, 76)
		picMenu5.Tag = 5
		picMenu6.Location = New Drawing.Point(16, 598)
		picMenu6.Size = New Size(448, 76)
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

		'only show the items that are in use
		For index As Integer = 0 To picMenuItems.Count - 1
			' Only seven boxes exist, so at most seven items can be shown.
			picMenuItems(index).Visible = index < menus.count
		Next

		menus.drawbuttons(picQuit, picHome, picMenuItems)
		' Draws once now so the header is not blank until the first one-second tick.
		timerUpdateHeader_Tick(New Object, New System.EventArgs)
		timerUpdateHeader.Interval = 1000
		timerUpdateHeader.Enabled = True
	End Sub

	Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
		Dim bm As New Bitmap(picQuit.Width, picQuit.Height)
		Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bm)
		drawiconbutton(bm, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
		g.Dispose()
		menus.showimage(picQuit, bm)
	End Sub

	Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
		Dim bm As New Bitmap(picHome.Width, picHome.Height)
		Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bm)
		drawiconbutton(bm, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
		g.Dispose()
		menus.showimage(picHome, bm)
	End Sub

	Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
		Dim buttonid As Integer = menus.buttonid(sender)

		menus.kickIdleExit(timerIdleExit)
		noclickevent = False

		' 99 is treated as no button. A touch on the value area acts at once and sets
		' noclickevent, so the following Click does not act a second time.
		If buttonid >= 0 And buttonid <> 99 Then
			If menus.valuetouched(e.X, e.Y, sender, buttonid) Then
				MenuActions()
				noclickevent = True
			End If
			menus.picMenuUpDown(sender, 2)
		ElseIf buttonid = -1 Then 'quit
			updateQuitButton(2, picQuit)
		ElseIf buttonid = -2 Then 'home
			updateHomeButton(2, picHome)
		End If
	End Sub

	Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp

		Dim buttonid As Integer = menus.buttonid(sender)
		timerIdleExit.Enabled = False

		' After a confirmed delete the form is closing, so the item is not redrawn and idle exit
		' is not restarted.
		If buttonid >= 0 And buttonid <> 99 And deletemethod = False Then
			menus.picMenuUpDown(sender, 1)
			menus.kickIdleExit(timerIdleExit)
		ElseIf buttonid = -1 Then 'quit
			updateQuitButton(1, picQuit)
		ElseIf buttonid = -2 Then 'home
			updateHomeButton(1, picHome)
		End If
	End Sub

	Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click

		If Not noclickevent Then
			Dim buttonid As Integer = menus.buttonid(sender)

			If buttonid = -1 Then 'quit
				menus.action = classmenu.menuaction.quit
			ElseIf buttonid = -2 Then
				'go to measurement display
				menus.action = classmenu.menuaction.quit
				menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
			ElseIf buttonid <> 99 Then
				menus.curpos = buttonid
				menus.action = classmenu.menuaction.selected
			Else
				menus.curpos = 0
				menus.action = classmenu.menuaction.none
			End If

			If buttonid <> 99 Then
				MenuActions()
				'setup actions if any
			End If
		End If
	End Sub

	Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
		'mostly just used to update the clock
		drawHeader(headerbitmap, menus.title, False, False)
		picHeader.Image = headerbitmap
	End Sub

	Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
		' Key repeat sends KeyDown again without KeyUp, so only the first is handled until KeyUp
		' clears the sender.
		If lastkeydownobject Is sender Then Exit Sub
		lastkeydownobject = sender
		timerIdleExit.Enabled = False
		showcursor = True 'makes sure that the cursor shows, if it hides when keys are pressed
		keypresseddown = e.KeyCode
		Select Case e.KeyCode
			Case Keys.Escape
				If e.Shift Then
					' Escape only draws the button pressed here; the action runs from KeyUp
					' through the Click handler. Shift+Escape goes home.
					picMenuItems_MouseDown(picHome, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
				Else
					picMenuItems_MouseDown(picQuit, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
				End If
			Case Keys.D1 To Keys.D9
				'if the number is within allowed range
				If e.KeyCode - Keys.D0 <= menus.count Then
					menus.curpos = e.KeyCode - Keys.D1
					menus.action = classmenu.menuaction.selected
					menus.drawbuttons(picQuit, picHome, picMenuItems)
				End If
		End Select
		If menus.action <> classmenu.menuaction.quit Then
			menus.kickIdleExit(timerIdleExit)
		End If
	End Sub

	Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
		Dim mouseargs As New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
		lastkeydownobject = Nothing
		'kick idle exit (using timer if exists else kick menus.IDLEExitTimerCount to zero
		menus.kickIdleExit(timerIdleExit)

		'check if the key being released is the same as the one which was pressed down (until the KeyDown event is called again for another key)
		If e.KeyCode <> keypresseddown Then Exit Sub
		Select Case e.KeyCode
			Case Keys.Escape
				If e.Shift Then
					picMenuItems_Click(picHome, Nothing)
				Else
					picMenuItems_Click(picQuit, Nothing)
				End If
			Case Keys.Enter
				'executes the current item
				If (menus.item(menus.curpos).flags And classmenu.menuitemflags.greyed) = 0 Then
					menus.action = classmenu.menuaction.selected
					MenuActions()
				End If
			Case Keys.Left 'decreases the current value
				If ((menus.item(menus.curpos).flags And classmenu.menuitemflags.toggle) <> 0 And ((menus.item(menus.curpos).flags And classmenu.menuitemflags.greyed) = 0)) Then
					menus.action = classmenu.menuaction.left
					MenuActions()
					menus.drawbuttons(picQuit, picHome, picMenuItems)
				End If
			Case Keys.Right 'increases the current value
				If ((menus.item(menus.curpos).flags And classmenu.menuitemflags.toggle) <> 0 And ((menus.item(menus.curpos).flags And classmenu.menuitemflags.greyed) = 0)) Then
					menus.action = classmenu.menuaction.right
					MenuActions()
					menus.drawbuttons(picQuit, picHome, picMenuItems)
				End If
			Case Keys.Down
				menus.Menu_Down()
				menus.drawbuttons(picQuit, picHome, picMenuItems)
			Case Keys.Up
				menus.Menu_Up()
				menus.drawbuttons(picQuit, picHome, picMenuItems)
			Case Keys.D0 To Keys.D9
				If ((e.KeyCode - Keys.D0 <= menus.count) And (menus.item(menus.curpos).flags And classmenu.menuitemflags.greyed) = 0) Then
					MenuActions()
				End If
		End Select
	End Sub

	Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
		'quit to main screen (default action) return zero
		menus.actionIdleExit(timerIdleExit)
		noclickevent = False
		' Idle exit acts as a home press. noclickevent is cleared so that Click is not skipped.
		picMenuItems_Click(picHome, Nothing)
	End Sub
End Class
