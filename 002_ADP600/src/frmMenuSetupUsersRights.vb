' Edits the eight permission bits of one user type, one menu row per bit, and shows each bit as
' one of two language strings. Form load builds the menu and lays out seven fixed picture-box rows
' plus a scroll column, since eight items need scrolling. Mouse, key and timer events set
' menus.curpos and menus.action and then call MenuActions. MenuActions writes the changed bit back
' into users.usertype(usertypeindex).rights and rebuilds and redraws the menu, or sets
' DialogResult when a quit is requested. The shared menus object carries cursor, action, scroll
' position and quit flags between every handler.
Imports System.ComponentModel
Public Class frmMenuSetupUsersRights

    Private presetmenuindex As Integer = 26
    ''' <summary>
    ''' Public because SetupMenuItems reads it during Load, so the caller must set it before the
    ''' form loads.
    ''' </summary>
    Public usertypeindex As Integer
    ''' <summary>
    ''' Remembers the sender of the last KeyDown so that auto-repeated KeyDown events are ignored
    ''' until KeyUp clears it.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set by MouseDown when a touch on a row's value has already run MenuActions, so the Click
    ''' that follows does not run it a second time.
    ''' </summary>
    Private noclickevent As Boolean

#Region "Form Scope Objects"
    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer
    Private picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Snapshot of the menus state taken at the start of MenuActions and restored before the menu
    ''' is rebuilt.
    ''' </summary>
    Private backupmenus As New classmenu
    ''' <summary>
    ''' Same size as picHeader; timerUpdateHeader_Tick redraws into this one bitmap each time.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)
#End Region

#Region "MenuActions"
    Private Sub MenuActions()
        ' Both timers are stopped while the action runs so neither tick can fire mid-change; the
        ' redraw branch restarts them.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        'backup menus object
        menus.backupto(backupmenus)

        ' Bit curpos of rights belongs to row curpos. Example: rights &H05, curpos 2, Left: mask
        ' 4, value (5 And 4)/4 = 1, Xor gives 0, shifted back 0, rights (5 And 251) Or 0 = 1.
        If menus.action = classmenu.menuaction.selected Or menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then 'toggle
            Dim mask As Integer = 1 << menus.curpos
            ' Dividing the masked bit by its mask reduces it to 0 or 1, whatever the row position.
            Dim value As Integer = (users.usertype(usertypeindex).rights And mask) / mask

            ' The enum value is tested with a bitwise And here, whereas the outer If compares with
            ' =.
            If menus.action And classmenu.menuaction.selected Then 'shift key hold for this
                alist.autolist(value, menus.item(menus.curpos).name, 2, 2)
            ElseIf menus.action And (classmenu.menuaction.left Or classmenu.menuaction.right) Then
                value = value Xor 1
            End If

            value <<= menus.curpos
            ' 255 - mask clears only the target bit within the low byte before the new bit is ORed
            ' in, so the stored result keeps at most the low eight bits.
            users.usertype(usertypeindex).rights = (users.usertype(usertypeindex).rights And (255 - mask)) Or value

            ' Clears the action so the quit test and redraw below see no pending toggle.
            menus.action = classmenu.menuaction.none
        End If

        ' A nonzero quittomeasurementdisplay, for example the homepress flag from the Home button,
        ' is treated the same as an explicit quit.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then 'Home or Esc key
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

        ' Rebuilding through SetupMenuItems reloads every row's text from the current rights, so
        ' the toggled bit shows immediately; drawing uses menus.toppos to keep the scroll
        ' position.
        If menus.action <> classmenu.menuaction.quit Then 'redraw menus
            Dim t As New Stopwatch
            t.Start()
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            SetupMenuItems()

            menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
            updateScrollbar(1)
            t.Stop()
            ' Called directly so the header is redrawn now instead of waiting up to a second for
            ' the next tick.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub
#End Region

#Region "Menu Setup"
    ''' <summary>
    ''' With init True the menu is cleared first; this happens only on Load, while MenuActions
    ''' rebuilds in place after restoring its backup.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        If init = True Then
            menus.clear()
        End If

        'use for default sets
        menus.title = lang.names(162) + " - " + users.usertype(usertypeindex).name 'users rights menu title

        ' Row order matches bit order: row 0 is bit &H1 and row 7 is bit &H80, as UpdateMenuValues
        ' and MenuActions both assume.
        menus.item(0).setup(lang.keyrefs(4), 3, "", 0) 'training
        menus.item(1).setup(lang.names(403), 3, "", 0) 'templates
        menus.item(2).setup(lang.names(404), 3, "", 0) 'start parameters
        menus.item(3).setup(lang.names(6), 3, "", 0) 'Iso std
        menus.item(4).setup(lang.names(247), 3, "", 0) 'new iso
        menus.item(5).setup(lang.names(278), 3, "", 0) 'new cyl iso
        menus.item(6).setup(lang.names(3), 3, "", 0) 'results tabulation
        menus.item(7).setup(lang.names(279), 3, "", 0) 'new cyl cs

        'setup count
        menus.count = 8

        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Each row's text is lang.values(2) when its bit is clear and lang.values(3) when it is set.
    ''' Example: rights &amp;H40 gives row 6 (&amp;H40 And &amp;H40)/&amp;H40 = 1, so
    ''' lang.values(3).
    ''' </summary>
    Public Sub UpdateMenuValues()

        menus.item(0).value = lang.values(CInt(2 + ((users.usertype(usertypeindex).rights And &H1) / 1)))
        menus.item(1).value = lang.values(CInt(2 + ((users.usertype(usertypeindex).rights And &H2) / 2)))
        menus.item(2).value = lang.values(CInt(2 + ((users.usertype(usertypeindex).rights And &H4) / 4)))
        menus.item(3).value = lang.values(CInt(2 + ((users.usertype(usertypeindex).rights And &H8) / 8)))
        menus.item(4).value = lang.values(CInt(2 + ((users.usertype(usertypeindex).rights And &H10) / &H10)))
        menus.item(5).value = lang.values(CInt(2 + ((users.usertype(usertypeindex).rights And &H20) / &H20)))
        menus.item(6).value = lang.values(CInt(2 + ((users.usertype(usertypeindex).rights And &H40) / &H40)))
        menus.item(7).value = lang.values(CInt(2 + ((users.usertype(usertypeindex).rights And &H80) / &H80)))
    End Sub
#End Region

#Region "Form Load"
    ''' <summary>
    ''' Stops both timers so no tick handler draws into or acts on the form while it closes.
    ''' </summary>
    Private Sub frmMenuSetupUsersRights_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        'turn off timers
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub
    ''' <summary>
    ''' The menu is built before SetupForm because arrangeMenuObjects and drawbuttons both read
    ''' menus.count and its items.
    ''' </summary>
    Private Sub frmMenuSetupUsersRights_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        lastkeydownobject = Nothing

        'setup menu
        SetupMenuItems(True)
        SetupForm()
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub
    ''' <summary>
    ''' Lays out a 480-wide screen: header at the top, seven 76-pixel rows spaced 84 pixels apart
    ''' from y 94, and Quit and Home at the bottom.
    ''' </summary>
    Public Sub SetupForm()

        'set up form
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)
        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        ' Tags give each control an id: rows 0 to 6, Quit -1, Home -2, up -3, down -4 and
        ' scrollbar -5. The mouse and click handlers test ids -1 and -2 for Quit and Home.
        picQuit.Tag = -1
        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2
        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)
        picMenu0.Location = New Point(16, 94)
        picMenu0.Size = New Size(448, 76)
        picMenu0.Tag = 0
        picMenu1.Location = New Point(16, 178)
        picMenu1.Size = New Size(448, 76)
        picMenu1.Tag = 1
        picMenu2.Location = New Point(16, 262)
        picMenu2.Size = New Size(448, 76)
        picMenu2.Tag = 2
        picMenu3.Location = New Point(16, 346)
        picMenu3.Size = New Size(448, 76)
        picMenu3.Tag = 3
        picMenu4.Location = New Point(16, 430)
        picMenu4.Size = New Size(448, 76)
        picMenu4.Tag = 4
        picMenu5.Location = New Point(16, 514)
        picMenu5.Size = New Size(448, 76)
        picMenu5.Tag = 5
        picMenu6.Location = New Point(16, 598)
        picMenu6.Size = New Size(448, 76)
        picMenu6.Tag = 6
        picButUp.Location = New Point(389, 94)
        picButUp.Size = New Size(76, 76)
        picButUp.Tag = -3
        picScrollbar.Location = New Point(388, 176)
        picScrollbar.Size = New Size(75, 414)
        picScrollbar.Tag = -5
        ' The bitmap takes the scrollbar's size; updateScrollbar draws into it and the hit tests
        ' use its height.
        bmscrollbar = New Bitmap(picScrollbar.Width, picScrollbar.Height)
        picButDown.Location = New Point(389, 598)
        picButDown.Size = New Size(76, 76)
        picButDown.Tag = -4

        'add to form
        Me.Controls.Add(Me.picHeader)
        Me.Controls.Add(Me.picMenu0)
        Me.Controls.Add(Me.picMenu1)
        Me.Controls.Add(Me.picMenu2)
        Me.Controls.Add(Me.picMenu3)
        Me.Controls.Add(Me.picMenu4)
        Me.Controls.Add(Me.picMenu5)
        Me.Controls.Add(Me.picMenu6)
        Me.Controls.Add(Me.picSeparator)
        Me.Controls.Add(Me.picQuit)
        Me.Controls.Add(Me.picHome)
        Me.Controls.Add(Me.picButUp)
        Me.Controls.Add(Me.picButDown)
        Me.Controls.Add(Me.picScrollbar)

        'set colours
        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        'setup menu list
        picMenuItems.Clear()
        picMenuItems.Add(Me.picMenu0)
        picMenuItems.Add(Me.picMenu1)
        picMenuItems.Add(Me.picMenu2)
        picMenuItems.Add(Me.picMenu3)
        picMenuItems.Add(Me.picMenu4)
        picMenuItems.Add(Me.picMenu5)
        picMenuItems.Add(Me.picMenu6)
        arrangeMenuObjects()

        'draw
        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        updateUp(1)
        updateDown(1)
        updateScrollbar(1)

        ' Draws the header once immediately, then refreshes it every 1000 ms.
        timerUpdateHeader_Tick(New Object(), New EventArgs())
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub
#End Region

#Region "Setup Graphics"
    ''' <summary>
    ''' Any index other than 0 to 5, negatives included, returns picMenu6.
    ''' </summary>
    Private Function returnpicMenu(index As Integer) As PictureBox
        Select Case index
            Case 0 : Return Me.picMenu0
            Case 1 : Return Me.picMenu1
            Case 2 : Return Me.picMenu2
            Case 3 : Return Me.picMenu3
            Case 4 : Return Me.picMenu4
            Case 5 : Return Me.picMenu5
            Case Else : Return Me.picMenu6
        End Select
    End Function
    ''' <summary>
    ''' Example with count 8: scrolling is on and c is capped at 6, so all seven rows are visible at
    ''' width 366; the hide loop runs from 8 To 6 and does nothing.
    ''' </summary>
    Public Sub arrangeMenuObjects()
        Dim scrollpresent As Boolean = menus.count > 7
        Dim ind As Integer

        Dim c As Integer = menus.count - 1
        If c > 6 Then c = 6

        picButUp.Visible = scrollpresent
        picButDown.Visible = scrollpresent
        picScrollbar.Visible = scrollpresent

        For ind = 0 To c
            returnpicMenu(ind).Visible = True
            If scrollpresent Then
                ' Narrower rows leave room for the scroll column, which starts at x 388.
                returnpicMenu(ind).Width = 366
            Else
                returnpicMenu(ind).Width = 448
            End If
        Next

        ' Hides the unused rows when there are fewer than seven items; the loop is empty once
        ' count reaches 7.
        For ind = menus.count To 6
            returnpicMenu(ind).Visible = False
        Next
    End Sub
    ''' <summary>
    ''' A fresh bitmap is drawn for each state: 2 on MouseDown, 1 on MouseUp.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim picQuit_ As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(picQuit_, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, picQuit_)
    End Sub
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim picHome_ As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(picHome_, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, picHome_)
    End Sub
#End Region

    ''' <summary>
    ''' Row ids 0 and up, except 99, are menu rows; 99 is handled as no item in the Click handler.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picHome.MouseDown, picQuit.MouseDown
        Dim thisbuttonid As Integer = menus.buttonid(sender)
        menus.kickIdleExit(timerIdleExit)
        noclickevent = False

        'if this is a valid menu item and value is touched then flip the value
        If thisbuttonid >= 0 And thisbuttonid <> 99 Then
            ' A touch on the value area runs the action at once, and noclickevent stops the Click
            ' handler from repeating it.
            If menus.valuetouched(e.X, e.Y, sender, thisbuttonid) Then
                MenuActions()
                noclickevent = True
            End If
            ' Draws the row in its pressed state (2); MouseUp restores state 1.
            menus.picMenuUpDown(CType(sender, PictureBox), 2)
        ElseIf thisbuttonid = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf thisbuttonid = -2 Then
            updateHomeButton(2, picHome)
        End If
    End Sub
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picHome.MouseUp, picQuit.MouseUp
        Dim thisbuttonid As Integer = menus.buttonid(sender)
        ' The idle timer is stopped here and restarted only in the row branch, so after a Quit or
        ' Home release it stays off.
        timerIdleExit.Enabled = False
        If thisbuttonid >= 0 And thisbuttonid <> 99 Then
            menus.picMenuUpDown(CType(sender, PictureBox), 1)
            menus.kickIdleExit(timerIdleExit)
        ElseIf thisbuttonid = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf thisbuttonid = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picHome.Click, picQuit.Click
        ' Skips the click when MouseDown has already acted on a value touch.
        If Not noclickevent Then
            Dim thisbuttonid As Integer = menus.buttonid(sender)

            If thisbuttonid = -1 Then 'Escape
                menus.action = classmenu.menuaction.quit
            ElseIf thisbuttonid = -2 Then 'Home
                menus.action = classmenu.menuaction.quit
                ' The homepress flag is ORed into the existing quit flags, and MenuActions then
                ' treats it as a quit.
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf thisbuttonid <> 99 Then 'Option
                ' Selecting a row sends MenuActions down its selected path, which passes the row's
                ' bit to alist.autolist.
                menus.curpos = thisbuttonid
                menus.action = classmenu.menuaction.selected
            Else
                ' Id 99 only resets the cursor; MenuActions is not called for it.
                menus.curpos = 0
                menus.action = classmenu.menuaction.none

            End If

            'put all action code inside a new sub for all Menu call Actions
            If thisbuttonid <> 99 Then MenuActions()
        End If
    End Sub

    ''' <summary>
    ''' The header text comes from menus.title, which SetupMenuItems sets to the rights title and
    ''' the user type's name.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        ' Ignores auto-repeat: the same sender's KeyDown fires again only after KeyUp has cleared
        ' lastkeydownobject.
        If lastkeydownobject Is sender Then Exit Sub
        lastkeydownobject = sender
        timerIdleExit.Enabled = False

        showcursor = True

        ' Escape only simulates the pressed look of Quit, or of Home with Shift; the quit itself
        ' happens in KeyUp through the Click handler.
        If e.KeyCode = Keys.Escape Then
            If e.Shift = True Then
                picMenuItems_MouseDown(Me.picHome, New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
            Else
                picMenuItems_MouseDown(Me.picQuit, New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
            End If
        ElseIf e.KeyCode >= Keys.D1 And e.KeyCode <= Keys.D9 Then
            ' Digit keys pick a row by number. Example: key 3 gives 3 - 0 = 3, which is within
            ' count 8, so curpos = 2; key 9 gives 9 > 8 and is ignored. The action is set here,
            ' but MenuActions runs on KeyUp.
            If e.KeyCode - Keys.D0 <= menus.count Then
                menus.curpos = e.KeyCode - Keys.D1
                menus.action = classmenu.menuaction.selected
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            End If
        End If
        ' No idle restart once a quit is pending.
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyUp
        Dim mea As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        lastkeydownobject = Nothing
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_Click(Me.picHome, Nothing)
                Else
                    picMenuItems_Click(Me.picQuit, Nothing)
                End If
                Exit Select
            Case Keys.Enter
                ' Flag bit &H4 blocks all key actions on a row; Left and Right also need bit &H2.
                If (menus.item(menus.curpos).flags And &H4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
                Exit Select
            Case Keys.Left
                'multi value
                If (menus.item(menus.curpos).flags And &H2) <> 0 And (menus.item(menus.curpos).flags And &H4) = 0 Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    ' Redraws again at the current scroll position after MenuActions has rebuilt
                    ' the rows.
                    menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                End If
                Exit Select
            Case Keys.Right
                'multi value
                If (menus.item(menus.curpos).flags And &H2) <> 0 And (menus.item(menus.curpos).flags And &H4) = 0 Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                End If
                Exit Select
            Case Keys.Down
                ' Menu_Up and Menu_Down move the cursor, and the scrollbar is redrawn afterwards
                ' because the top row may have changed.
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
                Exit Select
            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
                Exit Select
            Case Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                ' Runs MenuActions with whatever action KeyDown left in menus.action for this
                ' digit.
                If e.KeyCode - Keys.D0 <= menus.count And (menus.item(menus.curpos).flags And &H4) = 0 Then MenuActions()
                Exit Select
        End Select

    End Sub
   
#Region "Scroll Bar"
    Private bmscrollbar As Bitmap
    ''' <summary>
    ''' True from a press on the handle until MouseUp, while MouseMove drags the handle.
    ''' </summary>
    Private scrolldrag As Boolean = False
    ''' <summary>
    ''' Distance in pixels from the handle's top to where it was grabbed, so dragging keeps that
    ''' point under the pointer.
    ''' </summary>
    Private scrolldragholdpos As Integer
    Private Function touchedScrollHandle(ByVal e As MouseEventArgs) As Boolean
        Dim handlepixelheight As Integer
        ' The handle covers 7/count of the track, which is the bitmap height less 4. Example:
        ' height 414 gives a 410 track; with count 8 the handle is 7/8 × 410 = 358.75, stored as
        ' 359; toppos 1 starts it at 410/8 = 51.25, stored as 51.
        Dim scrollbarheight As Single = 7 / menus.count
        Dim handlestartheightfromtop As Integer = (menus.toppos / menus.count) * (bmscrollbar.Height - 4)
        Dim handlestartpos As Integer = handlestartheightfromtop + 2
        handlepixelheight = scrollbarheight * (bmscrollbar.Height - 4)
        If e.Y >= handlestartheightfromtop And e.Y <= handlestartheightfromtop + handlepixelheight Then Return True
        Return False
    End Function

    ''' <summary>
    ''' When the touch is outside the handle no Return runs, so the result is the Integer default 0;
    ''' the caller uses it only after touchedScrollHandle is True.
    ''' </summary>
    Private Function touchedScrollHoldPos(ByVal e As MouseEventArgs) As Integer
        Dim handlepixelheight As Integer
        Dim scrollbarheight As Single = 7 / menus.count
        Dim handlestartheightfromtop As Integer = (menus.toppos / menus.count) * (bmscrollbar.Height - 4)
        Dim handlestartpos As Integer = handlestartheightfromtop + 2
        handlepixelheight = scrollbarheight * (bmscrollbar.Height - 4)
        If e.Y >= handlestartheightfromtop And e.Y <= handlestartheightfromtop + handlepixelheight Then Return e.Y - handlestartheightfromtop
    End Function

    ''' <summary>
    ''' Returns -1 or 0 so that the ElseIf tests in picScrollbar_MouseDown read -1 as True and 0 as
    ''' False.
    ''' </summary>
    Private Function touchedScrollHanderAbove(ByVal e As MouseEventArgs) As Integer
        Dim handlepixelheight As Integer
        Dim scrollbarheight As Single = 7 / menus.count
        Dim handlestartheightfromtop As Integer = (menus.toppos / menus.count) * (bmscrollbar.Height - 4)
        Dim handlestartpos As Integer = handlestartheightfromtop + 2
        handlepixelheight = scrollbarheight * (bmscrollbar.Height - 4)
        If e.Y < handlestartheightfromtop Then Return -1
        Return 0
    End Function

    Private Function touchedScrollHanderBelow(ByVal e As MouseEventArgs) As Integer
        Dim handlepixelheight As Integer
        Dim scrollbarheight As Single = 7 / menus.count
        Dim handlestartheightfromtop As Integer = (menus.toppos / menus.count) * (bmscrollbar.Height - 4)
        Dim handlestartpos As Integer = handlestartheightfromtop + 2
        handlepixelheight = scrollbarheight * (bmscrollbar.Height - 4)
        If e.Y > handlestartheightfromtop + handlepixelheight Then Return -1
        Return 0
    End Function

    Private Sub picScrollbar_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picScrollbar.MouseDown
        If touchedScrollHandle(e) Then
            updateScrollbar(2)
            scrolldrag = True
            scrolldragholdpos = touchedScrollHoldPos(e)
        ElseIf touchedScrollHanderAbove(e) Then
            ' A touch above the handle pages back seven rows, stopping at 0.
            menus.toppos = menus.toppos - 7
            If menus.toppos < 0 Then menus.toppos = 0
            updateScrollbar(1)
            menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
        ElseIf touchedScrollHanderBelow(e) Then
            ' Pages forward seven rows, capped so the last page is full. Example: count 8, toppos
            ' 0 becomes 7, and 7 + 7 > 8 sets it to 1.
            menus.toppos = menus.toppos + 7
            If menus.toppos + 7 > menus.count Then
                menus.toppos = menus.count - 7
            End If
            updateScrollbar(1)
            menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
        End If
    End Sub

    Private Sub picScrollbar_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picScrollbar.MouseMove
        If scrolldrag Then
            ' The handle's new top is clamped between 2 and the bottom of the track. Example:
            ' track 410 and handle 359; e.Y 100 with hold 20 gives 80, clamped to 414 - 359 - 2 =
            ' 53; 53/410 × 8 = 1.03 gives toppos 1.
            Dim scrollbarpostonewopref As Integer = e.Y - scrolldragholdpos
            If scrollbarpostonewopref < 2 Then scrollbarpostonewopref = 2
            Dim scrollbarheight As Single = 7 / menus.count
            Dim handlepixelheight As Integer = scrollbarheight * (bmscrollbar.Height - 4)
            If scrollbarpostonewopref + handlepixelheight > picScrollbar.Height - 4 Then scrollbarpostonewopref = picScrollbar.Height - handlepixelheight - 2
            Dim oldtoppos As Integer = menus.toppos
            menus.toppos = CInt((scrollbarpostonewopref / (picScrollbar.Height - 4)) * menus.count)
            ' Redraws only when the top row actually changes, not on every pixel moved.
            If Not oldtoppos = menus.toppos Then
                If scrolldrag Then
                    updateScrollbar(2)
                Else
                    updateScrollbar(1)
                End If
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
            End If
        End If
    End Sub

    Private Sub picScrollbar_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picScrollbar.MouseUp
        updateScrollbar(1)
        scrolldrag = False
    End Sub
#End Region

    ''' <summary>
    ''' The idle timeout simulates a Home click: the Home branch of the click handler requests the
    ''' quit, and MenuActions then sets DialogResult. noclickevent is cleared so the click is not
    ''' skipped.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub

    Private Sub picButDown_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picButDown.MouseDown
        updateDown(2)
        ' Scrolls one row, and only while rows remain below the last visible one (toppos < count -
        ' 7).
        If menus.count > 7 Then
            If menus.toppos < menus.count - 7 Then
                menus.toppos += 1
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
            End If
        End If
    End Sub
    Private Sub picButDown_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picButDown.MouseUp
        updateDown(1)
    End Sub

    Private Sub picButUp_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picButUp.MouseDown
        updateUp(2)
        If menus.count > 7 Then
            ' Scrolls up one row, stopping at the first item.
            If menus.toppos > 0 Then
                menus.toppos -= 1
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
            End If
        End If
    End Sub

    Private Sub picButUp_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picButUp.MouseUp
        updateUp(1)
    End Sub


    ''' <summary>
    ''' Each call draws a new bitmap in the given state, with no text and only the up icon.
    ''' </summary>
    Private Sub updateUp(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picButUp.Width, picButUp.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_UP, True, buttoncolouropt)
        picButUp.Image = bm
    End Sub

    Private Sub updateDown(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picButDown.Width, picButDown.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_DOWN, True, buttoncolouropt)
        picButDown.Image = bm
    End Sub

    ''' <summary>
    ''' Seven rows show at a time.
    ''' </summary>
    Private Sub updateScrollbar(ByVal buttonstate As Integer)
        ' The same bmscrollbar is redrawn and reassigned each time; buttonstate 2 is used while
        ' the handle is pressed or dragged.
        drawscrollbar(bmscrollbar, buttonstate, menus.toppos, menus.count, 7)
        picScrollbar.Image = bmscrollbar
    End Sub
End Class
