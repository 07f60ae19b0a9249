' Runs a full-screen touch and keyboard menu that edits two settings of methodtoedit, resol and
' resoltemp, through the shared menus object preset to menu 72. Mouse, key and idle-timer events
' all set menus.curpos and menus.action and then call MenuActions, which applies the action, then
' refreshes the shown values and redraws. The Load handler must fill tempresol before
' SetupMenuItems, because UpdateMenuValues indexes into it. A MouseDown that already changed a
' value sets noclickevent so the Click that follows does nothing. The header is redrawn once a
' second, and the idle timer ends the screen as if Home were pressed.
Imports System.Windows.Forms
Imports System.Math

Public Class frmMenuSetupMethodItemAdvancedResolutions
    ''' <summary>
    ''' Passed to menus.presetmenu to choose which menu definition fills menus.
    ''' </summary>
    Private presetmenuindex As Integer = 72                   '<<--- The menu - change this according to the menu which you are designing
    ''' <summary>
    ''' Display text for the two resoltemp choices, so resoltemp must stay 0 or 1.
    ''' </summary>
    Private tempresol(1) As String
    ''' <summary>
    ''' Holds the sender of the last KeyDown so that key auto-repeat is ignored until KeyUp clears
    ''' it.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer
    Private picMenuItems As New List(Of PictureBox)
    Private backupmenus As New classmenu
    ''' <summary>
    ''' Reused by every header redraw rather than allocated on each tick.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)
    ''' <summary>
    ''' Set by MouseDown when a touch on a row's value has already run MenuActions, so that the
    ''' Click raised next is skipped.
    ''' </summary>
    Private noclickevent As Boolean

    ''' <summary>
    ''' Stops both timers while the action runs, so neither a header tick nor an idle exit can fire
    ''' during a nested list.
    ''' </summary>
    Private Sub MenuActions()
        Dim backup As New classmenu, backup2 As String = ""
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing
        ' Menu state is copied before any nested list runs and put back at the end unless the
        ' screen is quitting.
        menus.backupto(backup)


        ' Rows whose flags include the value 4 take no select or left/right action.
        If (menus.item(menus.curpos).flags And 4) = 0 Then
            If (menus.action And classmenu.menuaction.selected) <> 0 Then
                Select Case menus.curpos
                    Case 0
                        ' The list of choices runs from 0 to maxresol, so it has 1 + maxresol
                        ' entries, and its texts start at language value &H17, the same base
                        ' UpdateMenuValues uses.
                        alist.autolist(methodtoedit.resol, lang.names(17), CByte(&H17), 1 + instrument.maxresol)
                    Case 1
                        alist.autolistfromarray(methodtoedit.resoltemp, lang.names(22), tempresol, False, True, False)
                End Select
                menus.action = classmenu.menuaction.none
            ElseIf (menus.action And (classmenu.menuaction.left Or classmenu.menuaction.right)) <> 0 Then
                Select Case menus.curpos
                    Case 0
                        ' Left or right steps resol within 0 to maxresol, and the same call steps
                        ' resoltemp within 0 to 1 below.
                        menus.togglesetting(methodtoedit.resol, 0, instrument.maxresol, menus.action)
                    Case 1
                        menus.togglesetting(methodtoedit.resoltemp, 0, 1, menus.action)
                End Select
                menus.action = classmenu.menuaction.none
            End If
        End If

        ' Quit is taken either from an explicit quit action or from the quittomeasurementdisplay
        ' flag, for example after Home. Setting DialogResult then closes the form when it is shown
        ' modally.
        If (menus.action = classmenu.menuaction.quit) Or menus.quittomeasurementdisplay Then
            menus.action = classmenu.menuaction.quit
            DialogResult = Windows.Forms.DialogResult.OK
        End If

        ' When staying on the screen, the header tick is called directly so the redraw is
        ' immediate, and then the timers are restarted.
        If menus.action <> classmenu.menuaction.quit Then
            menus.restorefrom(backup)
            UpdateMenuValues()
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' Loads the menu definition and then fills in the current values.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        menus.presetmenu(presetmenuindex, init)
        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Shows resol as an offset from &amp;H17. For example, resol = 2 shows lang.values(&amp;H19).
    ''' </summary>
    Public Sub UpdateMenuValues()
        menus.item(0).value = lang.values(&H17 + methodtoedit.resol)
        menus.item(1).value = tempresol(methodtoedit.resoltemp)
    End Sub

#Region "Components"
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
#End Region

#Region "Scaling"
    ''' <summary>
    ''' Both timers are stopped so no tick handler runs once the form is closing.
    ''' </summary>
    Private Sub frmMenuSetupMethodItemAdvancedResolutions_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

#End Region

    Private Sub frmMenuSetupMethodItemAdvancedResolutions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must run before SetupMenuItems, since UpdateMenuValues reads
        ' tempresol(methodtoedit.resoltemp).
        tempresol(0) = lang.values(&H17)
        tempresol(1) = lang.values(&H19)
        lastkeydownobject = Nothing
        SetupMenuItems(True)
        SetupForm()
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    Public Sub SetupForm()
        Dim ixloop As Integer

#Region "Base Form Layout"
        ' Seven 448x76 rows are placed 84 pixels apart from y = 94, so the last row ends at y =
        ' 674, above the separator at 696. The tags -1, -2 and 0 to 6 match the button ids the
        ' event handlers test.
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)
        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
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
#End Region

        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)
        ' Rows beyond the number of items in the current menu are hidden.
        For ixloop = 0 To picMenuItems.Count - 1
            picMenuItems(ixloop).Visible = ixloop < menus.count
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        ' Draws the header straight away instead of waiting for the first 1000 ms tick.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    ''' <summary>
    ''' MouseDown passes state 2 and MouseUp passes state 1, giving the pressed and released looks.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim b As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(b, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, b)
    End Sub

    ''' <summary>
    ''' Same as the Quit button but with the Home text and icon.
    ''' </summary>
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim b As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(b, buttonstate, lang.keyrefs(&H23), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, b)
    End Sub

#Region "Windows Messages"
    ''' <summary>
    ''' The handler only redraws buttons and applies a direct value touch. Quit and Home act later,
    ''' in Click.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        Dim buttonid As Integer = menus.buttonid(sender)

        menus.kickIdleExit(timerIdleExit)
        noclickevent = False

        ' Id 99 is left out of row handling.
        If buttonid >= 0 And buttonid <> 99 Then
            If menus.valuetouched(e.X, e.Y, sender, buttonid) Then
                MenuActions()
                noclickevent = True
            End If
            menus.picMenuUpDown(sender, 2)
        ElseIf buttonid = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(2, picHome)
        End If
    End Sub

    ''' <summary>
    ''' The idle timer is turned off and is restarted only after a menu row is released. Quit and
    ''' Home then close the screen.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim buttonid As Integer = menus.buttonid(sender)
        timerIdleExit.Enabled = False
        If buttonid >= 0 And buttonid <> 99 Then
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(timerIdleExit)
        ElseIf buttonid = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

    ''' <summary>
    ''' Quit and Home both request quit, and Home also sets the homepress flag so MenuActions treats
    ''' it as a return to the measurement display. Id 99 resets the position without running
    ''' MenuActions.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        If noclickevent = False Then
            Dim buttonid As Integer = menus.buttonid(sender)
            If buttonid = -1 Then
                menus.action = classmenu.menuaction.quit
            ElseIf buttonid = -2 Then
                menus.action = classmenu.menuaction.quit
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf buttonid <> 99 Then
                menus.curpos = buttonid
                menus.action = classmenu.menuaction.selected
            Else
                menus.curpos = 0
                menus.action = classmenu.menuaction.none
            End If
            If buttonid <> 99 Then MenuActions()
        End If
    End Sub
#End Region

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Repeated KeyDown from the same sender is ignored until KeyUp.
        If lastkeydownobject Is sender Then Exit Sub Else lastkeydownobject = sender
        timerIdleExit.Enabled = False
        showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    ' Escape only shows the pressed button on KeyDown. The quit itself happens on
                    ' KeyUp through Click, and Shift+Escape acts as Home.
                    picMenuItems_MouseDown(picHome, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case Keys.D1 To Keys.D9
                ' A digit selects its row on KeyDown. For example, D3 gives curpos 2, but only if
                ' the menu has at least 3 items. The action then runs on KeyUp.
                If e.KeyCode - Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select
        ' The idle timer is not restarted once quitting has been requested.
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim fakeclick As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        lastkeydownobject = Nothing
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                ' Escape ends the screen the same way as a click on Quit, or on Home when Shift is
                ' held.
                If e.Shift Then picMenuItems_Click(picHome, Nothing) Else picMenuItems_Click(picQuit, Nothing)
            Case Keys.Enter
                ' Enter selects the current row unless its flags include 4.
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                ' Left and right work only on rows whose flags include 2 and not 4.
                If ((menus.item(menus.curpos).flags And 2) <> 0) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Right
                If ((menus.item(menus.curpos).flags And 2) <> 0) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            ' Moving up or down changes only the highlighted row, and then the buttons are
            ' redrawn.
            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case Keys.D0 To Keys.D9
                ' Runs the selection that KeyDown set for the digit.
                If (e.KeyCode - Keys.D0 <= menus.count) And ((menus.item(menus.curpos).flags And 4) = 0) Then MenuActions()
        End Select
    End Sub

    ''' <summary>
    ''' noclickevent is cleared so the simulated Home click is not ignored, and the screen then
    ''' closes as after a Home press.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub
End Class
