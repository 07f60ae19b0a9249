''' <summary>
''' Presents the service menu as picture-box buttons: a header, seven item rows, quit and home, and,
''' when there are more than seven items, up/down buttons and a draggable scrollbar. Mouse presses,
''' clicks and keys all feed the shared menus object by setting its curpos, toppos and action. They
''' then call MenuActions, which opens the chosen service dialog, runs the remote-development or
''' backup/restore steps, or closes the form. After any action that does not quit, MenuActions
''' rebuilds the items, redraws the buttons and restarts the header timer. Load must call
''' SetupMenuItems before SetupForm, because menus.count has to be set before arrangeMenuObjects and
''' the scrollbar read it.
''' </summary>
Public Class frmMenuServiceTools
    Public remotedispenabled As Integer = 0
    Dim process_remotedisp As Process
    ''' <summary>
    ''' Holds the sender of the last KeyDown. KeyDown ignores further presses until KeyUp,
    ''' MenuActions or Load clears it.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set when MouseDown has already run MenuActions for a press, so the Click that follows does
    ''' not run the action a second time.
    ''' </summary>
    Dim noclickevent As Boolean
    ''' <summary>
    ''' Redraws the header once a second. It is stopped while MenuActions runs and when the form
    ''' closes.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
    ''' <summary>
    ''' The seven row boxes in screen order. A list index is the visible row number passed to
    ''' menus.drawbuttons.
    ''' </summary>
    Private picMenuItems As New List(Of PictureBox)
    Private backupmenus As New classmenu
    ''' <summary>
    ''' Reused on every timer tick and sized to match picHeader (480 x 78).
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picQuit As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picHome As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picSeparator As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu0 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu1 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu2 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu3 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu4 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu5 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picMenu6 As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picButUp As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picButDown As System.Windows.Forms.PictureBox = New PictureBox
    Friend WithEvents picScrollbar As System.Windows.Forms.PictureBox = New PictureBox
    ''' <summary>
    ''' Created in SetupForm at the scrollbar's size. The scroll hit tests read its height, so they
    ''' depend on SetupForm having run.
    ''' </summary>
    Private bmscrollbar As Bitmap
    ''' <summary>
    ''' True from a MouseDown on the scroll handle until MouseUp. MouseMove only scrolls while it is
    ''' set.
    ''' </summary>
    Private scrolldrag As Boolean = False
    ''' <summary>
    ''' Offset of the touch point below the handle's top, so dragging keeps that same point of the
    ''' handle under the pointer.
    ''' </summary>
    Private scrolldragholdpos As Integer
    ' Tags of the fixed buttons (quit -1 and home -2 as classmenu.drawbuttons sets them) and the states buttons are drawn in
    Private Enum buttontype As Integer
        quitkey = -1 : homekey = -2 : upkey = -3 : downkey = -4 : scrollkey = -5
    End Enum
    Private Enum buttonstate As Integer
        releaseup = 1 : depresseddown = 2
    End Enum

    ''' <summary>
    ''' Stops the header timer so it cannot redraw while a modal dialog is open. Clears key-repeat
    ''' tracking, resets the scroll position and then acts on menus.action.
    ''' </summary>
    Private Sub MenuActions()
        timerUpdateHeader.Enabled = False
        lastkeydownobject = Nothing
        menus.toppos = 0

        If menus.action = classmenu.menuaction.selected Then

            ' Selects on curpos, which holds the item's list index 0 to 8 in the same order that
            ' SetupMenuItems fills.
            Select Case menus.curpos
                Case 0 'record service
                    frmMenuServiceToolsRecordservice.ShowDialog()
                Case 1
                    ' Starts two external programs one second apart. Process.Start can return
                    ' Nothing, so each handle is tested before it is disposed. Disposing a handle
                    ' only releases it and does not stop the program.
                    Dim proc As Process = Process.Start("conmanclient2.exe", "")
                    Threading.Thread.Sleep(1000)
                    If proc IsNot Nothing Then proc.Dispose()
                    proc = Process.Start("cmaccept.exe", "")
                    If proc IsNot Nothing Then proc.Dispose()

                    msgpopup.showdialog("System Message", "Software development over ethernet enabled." & vbCrLf & "IP Address: " & GetIPv4Address(), "Quit", 1, False, False, False, False, False, True)

                    ' Button 1 is "Yes". Any other answer skips starting the Telnet service.
                    If msgpopup.showdialog("System Message", "Start Windows Telnet service?", "Yes,No", 4, False, False, False, False, False, True) = 1 Then
                        telnetservicestart()
                    End If

                    ' Answer 1 sets dontshutdown before Application.Exit, so the exit is flagged
                    ' for whatever code reads that global.
                    Dim answer As Integer = msgpopup.showdialog(lang.dialogs(9), "Do you want to exit application" & vbCrLf & software.appcode & "?", lang.keyrefsmuli(New Integer() {18, 19}), 9, True, False, False, False, False, True)
                    If answer = 1 Then
                        dontshutdown = True
                        Application.Exit()
                    End If
                Case 2
                    frmMenuServiceToolsPolalign.ShowDialog()
                Case 3
                    frmMenuServiceToolsExercise.ShowDialog()
                Case 4
                    frmMenuServiceToolsPotalignment.ShowDialog()
                Case 5
                    frmMenuServiceToolsDefault.ShowDialog()
                Case 6
                    ' The backup/restore path calls a routine directly instead of opening a dialog
                    ' form.
                    backuprestoresettings()

                Case 7
                    frmMenuServiceToolsDiagnostic.ShowDialog()
                Case 8
                    frmMenuServiceToolsScreenalign.ShowDialog()
            End Select
            ' Clears the action after a selection. Only a quit request can reach the check below
            ' still set.
            menus.action = classmenu.menuaction.none
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            Select Case menus.curpos
                Case 0 'pol align
            End Select
            menus.action = classmenu.menuaction.none
        End If
        ' Home sets quittomeasurementdisplay to 255. Any nonzero value converts to True here, so
        ' home takes this same quit path.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            globals.config.service.save()
            ' When auto-calibration is off, optics.autozero is cleared as the menu is left.
            If globals.config.service.autocalib = 0 Then optics.autozero = 0

            ' Forces the quit action so the rebuild below is skipped. Setting DialogResult on a
            ' form shown with ShowDialog closes it.
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
        ' On any path other than quit, the menu returns to its first item, is rebuilt and redrawn,
        ' and the header is refreshed at once before the timer restarts.
        If menus.action <> classmenu.menuaction.quit Then
            menus.action = classmenu.menuaction.none
            menus.curpos = 0
            menus.toppos = 0
            updateScrollbar(1)
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
        End If
    End Sub



    ''' <summary>
    ''' Fills the nine item labels and flags, then sets count, toppos and curpos. The item order
    ''' must match the cases in MenuActions.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        Dim subbits() As String
        menus.title = "Service Tools"
        menus.item(0).setup("Record Service / Inspection")
        menus.item(1).setup("Remote Software Development")
        menus.item(2).setup("Polariser Alignment")
        menus.item(3).setup("Exercise Polarimeter")
        menus.item(4).setup("Polariser Pot Alignment")
        menus.item(5).setup("Default...")
        menus.item(6).setup("Internal Backup/Restore")
        menus.item(7).setup("Run Diagnotics Check")
        menus.item(8).setup("Align Screen")

        'special restriction for 660 only
        menus.item(4).flags = 0
        ' polversion is split on "." and needs at least three parts. For example, "37-660.x.00"
        ' disables item 4, while "37-660.x.01" or a two-part version leaves it enabled.
        subbits = modpolarimeter.polversion.Split("."c)
        If subbits.Length >= 3 Then
            If subbits(0) = "37-660" And subbits(2) = "00" Then
                'not polariser version indpendant, reversing only for ver 00 
                menus.item(4).flags = classmenu.menuflags.disabled
            End If
        End If

        ' With nine items, count is above seven, so arrangeMenuObjects shows the scroll controls
        ' and narrows the rows.
        menus.count = 9
        menus.toppos = 0
        menus.curpos = 0
        UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()

    End Sub

    ''' <summary>
    ''' Stops the timer so that no Tick tries to draw after the form has closed.
    ''' </summary>
    Private Sub frmMenuServiceTools_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
    End Sub


    Private Sub frmMenuServiceTools_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lastkeydownobject = Nothing
        SetupMenuItems(True)
        SetupForm()
    End Sub

    ''' <summary>
    ''' Builds a fixed 480-pixel-wide layout. Row n sits at y = 94 + 84n (76 high with an 8-pixel
    ''' gap), the separator is at 696, and quit and home are at 708. Rows are tagged with their row
    ''' number and fixed buttons with negative buttontype codes.
    ''' </summary>
    Public Sub SetupForm()

        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New System.Drawing.Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New System.Drawing.Size(216, 76)
        picQuit.Tag = buttontype.quitkey 'quit button code

        picHome.Location = New Point(248, 708)
        picHome.Size = New System.Drawing.Size(216, 76)
        picHome.Tag = buttontype.homekey

        picHeader.Location = New Point(0, 0)
        picHeader.Size = New System.Drawing.Size(480, 78)

        picMenu0.Location = New Point(16, 94)
        picMenu0.Size = New System.Drawing.Size(448, 76)
        picMenu0.Tag = 0  'menu item 0

        picMenu1.Location = New Point(16, 178)
        picMenu1.Size = New System.Drawing.Size(448, 76)
        picMenu1.Tag = 1  'menu item 1

        picMenu2.Location = New Point(16, 262)
        picMenu2.Size = New System.Drawing.Size(448, 76)
        picMenu2.Tag = 2  'menu item 2

        picMenu3.Location = New Point(16, 346)
        picMenu3.Size = New System.Drawing.Size(448, 76)
        picMenu3.Tag = 3  'menu item 3

        picMenu4.Location = New Point(16, 430)
        picMenu4.Size = New System.Drawing.Size(448, 76)
        picMenu4.Tag = 4  'menu item 4

        picMenu5.Location = New Point(16, 514)
        picMenu5.Size = New System.Drawing.Size(448, 76)
        picMenu5.Tag = 5  'menu item 5

        picMenu6.Location = New Point(16, 598)
        picMenu6.Size = New System.Drawing.Size(448, 76)
        picMenu6.Tag = 6  'menu item 6

        picButUp.Location = New Point(389, 94)
        picButUp.Size = New System.Drawing.Size(76, 76)
        picButUp.Tag = buttontype.upkey
        picScrollbar.Location = New Point(388, 176)
        picScrollbar.Size = New System.Drawing.Size(75, 414)
        picScrollbar.Tag = buttontype.scrollkey
        ' Sized to the scrollbar box. Its height minus 4 is the track length used by the scroll
        ' hit tests and by dragging.
        bmscrollbar = New Bitmap(picScrollbar.Width, picScrollbar.Height)

        picButDown.Location = New Point(389, 598)
        picButDown.Size = New System.Drawing.Size(76, 76)
        picButDown.Tag = buttontype.downkey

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
        Me.Controls.Add(picButUp)
        Me.Controls.Add(picButDown)
        Me.Controls.Add(picScrollbar)

        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        ' Cleared before filling, so calling SetupForm again does not add duplicate rows to the
        ' list.
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)
        arrangeMenuObjects()
        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        updateUp(1)
        updateDown(1)
        updateScrollbar(1)
        ' One immediate tick makes the header appear before the first 1000 ms interval has passed.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    ''' <summary>
    ''' Maps a row number to its box. Any index other than 0 to 5, including negatives and values
    ''' above 6, returns picMenu6.
    ''' </summary>
    Private Function returnpicMenu(ByVal index As Integer) As PictureBox
        select index
          case 0 
          return picMenu0
          case 1 
          return picMenu1
          case 2 
          return picMenu2
          case 3 
          return picMenu3
          case 4 
          return picMenu4
          case 5 
          return picMenu5
          case else
          return picMenu6 
        end select
    End Function

    ''' <summary>
    ''' Shows only as many rows as there are items, at most seven. For example, a count of 9 shows
    ''' all seven rows, and the hide loop from 9 to 6 runs no times. A count of 4 shows rows 0 to 3
    ''' and hides rows 4 to 6.
    ''' </summary>
    Public Sub arrangeMenuObjects()
        Dim l As Integer

        ' True when there are more than seven items. In that case, the up/down buttons and the
        ' scrollbar are made visible.
        Dim toolbarhidden As Boolean = menus.count > 7

        Dim last As Integer
        last = menus.count - 1
        If last > 6 Then last = 6
        picButUp.Visible = toolbarhidden
        picButDown.Visible = toolbarhidden
        picScrollbar.Visible = toolbarhidden

        For l = 0 To last
            returnpicMenu(l).Visible = True
            If toolbarhidden Then
                ' 366 pixels leaves the rows clear of the scroll column that starts near x = 388.
                ' Without scrolling, rows take the full 448 pixels.
                returnpicMenu(l).Width = 366
            Else
                returnpicMenu(l).Width = 448
            End If
        Next l
        For l = menus.count To 6
            returnpicMenu(l).Visible = False
        Next l
    End Sub

    ''' <summary>
    ''' Draws a new bitmap for the given state on each call. The picQuit parameter hides the field
    ''' of the same name.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim buttonbitmap As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(buttonbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, buttonbitmap)
    End Sub
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim buttonbitmap As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(buttonbitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, buttonbitmap)
    End Sub

    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu1.MouseDown, picMenu0.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        ' Ids 0 or above, other than 99, are menu rows. Negative ids are the fixed buttons, as
        ' tagged in SetupForm.
        Dim index As Integer = menus.buttonid(sender)
        noclickevent = False
        If index >= 0 And index <> 99 Then
            ' When menus.valuetouched reports a hit for this press, the action runs on the press
            ' itself, and noclickevent stops the Click that follows from running it again.
            If menus.valuetouched(e.X, e.Y, sender, index) Then
                MenuActions()
                noclickevent = True
            End If
            menus.picMenuUpDown(sender, buttonstate.depresseddown)
        ElseIf index = buttontype.quitkey Then 'quit
            updateQuitButton(buttonstate.depresseddown, picQuit)
        ElseIf index = buttontype.homekey Then 'home
            updateHomeButton(buttonstate.depresseddown, picHome)
        End If
    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu1.MouseUp, picMenu0.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim index As Integer = menus.buttonid(sender)
        If index >= 0 And index <> 99 Then
            menus.picMenuUpDown(sender, buttonstate.releaseup)
        ElseIf index = buttontype.quitkey Then 'quit
            updateQuitButton(buttonstate.releaseup, picQuit)
        ElseIf index = buttontype.homekey Then 'home
            updateHomeButton(buttonstate.releaseup, picHome)
        End If
    End Sub
    ''' <summary>
    ''' Turns a completed click into an action. Quit and home both request quit. Id 99 only resets
    ''' the cursor to the first item and skips MenuActions. Any other id becomes curpos with a
    ''' selected action.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu1.Click, picMenu0.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click

        If noclickevent Then

        Else
            Dim index As Integer = menus.buttonid(sender)
            If index = buttontype.quitkey Then 'quit
                menus.action = classmenu.menuaction.quit
            ElseIf index = buttontype.homekey Then 'home
                menus.action = classmenu.menuaction.quit
                menus.quittomeasurementdisplay = 255
            ElseIf index = 99 Then
                menus.curpos = 0
                menus.action = classmenu.menuaction.none
            Else
                menus.curpos = index
                menus.action = classmenu.menuaction.selected
            End If

            If index <> 99 Then MenuActions()
        End If
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        ' Redraws the title into the shared bitmap and then reassigns it to picHeader.
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'only sent when alpha function is used - button must be down not transmitted
        If lastkeydownobject Is sender Then Exit Sub 'ignore repeat key events
        lastkeydownobject = sender
        showcursor = True

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    ' 1048576 is MouseButtons.Left. Escape draws the pressed state of home (with
                    ' Shift) or quit, and the action itself happens on KeyUp.
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(1048576, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(1048576, 0, 0, 0, 0))
                End If
            ' Key codes 48 to 57 are the digits 0 to 9. Digit n selects item n-1 when n is no more
            ' than count, so "3" (51) gives curpos 2. "0" selects a tenth item only when there are
            ' at least ten items, so with nine it does nothing.
            Case 48 To 57  'numeric keypress
                If e.KeyCode > 48 And (e.KeyCode - 48) <= menus.count Then
                    menus.curpos = e.KeyCode - 49
                    menus.action = classmenu.menuaction.selected
                    ' Only marks the item and redraws. KeyUp runs the action.
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                ElseIf menus.count >= 10 And e.KeyCode = 48 Then
                    menus.curpos = 9
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select

    End Sub
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        'only sent when alpha function is used - button must be down not transmitted
        Dim mea As New MouseEventArgs(1048576, 0, 0, 0, 0)
        lastkeydownobject = Nothing

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    ' Passing the fixed button to the click handler makes Escape quit, or go home
                    ' with Shift.
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If
            Case Keys.Enter
                ' A disabled item ignores Enter, for example the Pot Alignment item on a 37-660
                ' with version part 00.
                If (menus.item(menus.curpos).flags And classmenu.menuflags.disabled) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left 'left arrow
                ' Left and right act only on an item whose leftrightexcluded flag is set and that
                ' is not disabled.
                If (menus.item(menus.curpos).flags And classmenu.menuflags.leftrightexcluded) <> 0 And (menus.item(menus.curpos).flags And classmenu.menuflags.disabled) = 0 Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)

                End If
            Case Keys.Right 'right arrow
                If (menus.item(menus.curpos).flags And classmenu.menuflags.leftrightexcluded) <> 0 And (menus.item(menus.curpos).flags And classmenu.menuflags.disabled) = 0 Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                End If
            Case Keys.Down 'down arrow
                ' Menu_Down and Menu_Up move the cursor in menus. The buttons and scrollbar are
                ' redrawn to follow any change of toppos.
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
            Case Keys.Up 'up arrow
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
            Case 48 To 57  'numeric keypress
                ' Runs the selection that KeyDown stored, unless the item at curpos is disabled.
                If e.KeyCode - 48 <= menus.count And (menus.item(menus.curpos).flags And classmenu.menuflags.disabled) = 0 Then 'check valid menu position
                    MenuActions()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' The handle starts at toppos/count and is 7/count long, both as fractions of the track
    ''' (height minus 4). Count must be nonzero. For example, with 9 items, a height of 414 and
    ''' toppos 1, the top is 46 and the length 319, so Y from 46 to 365 hits the handle.
    ''' </summary>
    Private Function touchedScrollHandle(ByVal e As MouseEventArgs) As Boolean

        Dim topval, bottomval As Integer
        Dim fraction As Single

        fraction = 7 / menus.count
        topval = (menus.toppos / menus.count) * (bmscrollbar.Height - 4)
        bottomval = fraction * (bmscrollbar.Height - 4)
        If e.Y >= topval And e.Y <= (topval + bottomval) Then
            'grab bar
            Return True

        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Uses the same geometry as touchedScrollHandle. Outside the handle it returns Nothing, which
    ''' is 0 for an Integer.
    ''' </summary>
    Private Function touchedScrollHoldPos(ByVal e As MouseEventArgs) As Integer
        Dim topval, bottomval As Integer
        Dim fraction As Single

        fraction = 7 / menus.count
        topval = (menus.toppos / menus.count) * (bmscrollbar.Height - 4)
        bottomval = fraction * (bmscrollbar.Height - 4)
        If e.Y >= topval And e.Y <= (topval + bottomval) Then
            'grab bar
            Return e.Y - topval

        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns -1, which the If in MouseDown treats as True, when the touch is above the handle's
    ''' top, and 0 otherwise.
    ''' </summary>
    Private Function touchedScrollHanderAbove(ByVal e As MouseEventArgs) As Integer

        Dim topval, bottomval As Integer
        Dim fraction As Single

        fraction = 7 / menus.count
        topval = (menus.toppos / menus.count) * (bmscrollbar.Height - 4)
        bottomval = fraction * (bmscrollbar.Height - 4)

        If e.Y < topval Then
            'above bar
            Return -1

        End If
        Return 0
    End Function
    ''' <summary>
    ''' Returns -1 when the touch is below the handle's end (top plus length), and 0 otherwise.
    ''' </summary>
    Private Function touchedScrollHanderBelow(ByVal e As MouseEventArgs) As Integer

        Dim topval, bottomval As Integer
        Dim fraction As Single

        fraction = 7 / menus.count
        topval = (menus.toppos / menus.count) * (bmscrollbar.Height - 4)
        bottomval = fraction * (bmscrollbar.Height - 4)
        If e.Y > (topval + bottomval) Then
            'below bar
            Return -1

        End If
        Return 0
    End Function

    ''' <summary>
    ''' A touch on the handle starts a drag. A touch above or below it pages by seven rows.
    ''' </summary>
    Private Sub picScrollbar_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picScrollbar.MouseDown
        'check for hold inside scroll bar 
        If touchedScrollHandle(e) Then
            updateScrollbar(2)
            scrolldrag = True
            scrolldragholdpos = touchedScrollHoldPos(e)
        ElseIf touchedScrollHanderAbove(e) Then
            menus.toppos = menus.toppos - 7
            If menus.toppos < 0 Then menus.toppos = 0
            updateScrollbar(1)
            menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
            Exit Sub
        ElseIf touchedScrollHanderBelow(e) Then
            menus.toppos = menus.toppos + 7
            ' Clamped so the last page is full. For example, with 9 items, paging down from toppos
            ' 0 gives 7, which is then reduced to 2.
            If menus.toppos + 7 > menus.count Then menus.toppos = menus.count - 7
            updateScrollbar(1)
            menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' While dragging, the handle top follows the pointer less the hold offset and is kept within
    ''' the track. The top's share of the track, times count and rounded, becomes toppos.
    ''' </summary>
    Private Sub picScrollbar_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picScrollbar.MouseMove
        If scrolldrag Then
            Dim newtop As Integer
            Dim redraw As Integer
            Dim barheight As Integer
            Dim fraction As Single
            newtop = e.Y - scrolldragholdpos
            If newtop < 2 Then
                newtop = 2
            End If

            fraction = 7 / menus.count
            barheight = fraction * (bmscrollbar.Height - 4)
            ' For example, with 9 items and a height of 414, the bar is 319 long, so the top is
            ' held at 93 at most. That gives 93/410 x 9, about 2.04, so toppos 2, the same as the
            ' last page.
            If newtop + barheight > picScrollbar.Height - 4 Then newtop = picScrollbar.Height - barheight - 2
            redraw = menus.toppos
            menus.toppos = ((newtop) / (picScrollbar.Height - 4)) * (menus.count)
            ' The buttons and scrollbar are redrawn only when the row offset actually changes.
            If redraw <> menus.toppos Then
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
        ' Ends the drag and draws the handle in its released state.
        updateScrollbar(1)
        scrolldrag = False
    End Sub

    Private Sub picButDown_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picButDown.MouseDown
        updateDown(2)
        If menus.count > 7 Then
            ' Steps down one row, but never past count minus 7. With nine items the most is toppos
            ' 2.
            If menus.toppos < (menus.count - 7) Then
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
            ' Steps up one row, stopping at toppos 0.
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
    ''' Draws the up arrow in the given state on a new bitmap, with no label text.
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
        ' Passes the row offset, the item count and a page of 7 rows to drawscrollbar. The bitmap
        ' is reused and exists only after SetupForm has run.
        drawscrollbar(bmscrollbar, buttonstate, menus.toppos, menus.count, 7)
        picScrollbar.Image = bmscrollbar
    End Sub
End Class
