''' <summary>
''' Lets the user edit the advanced settings of the method held in methodtoedit, through a touch and
''' key driven list that is drawn into seven picture-box rows from the shared menus object.
''' SetupMenuItems picks a preset menu from the equation of the method's scale and UpdateMenuValues
''' fills in the values. SetupForm builds the controls, so Load must run SetupMenuItems first
''' because the layout reads menus.count. Mouse, key, scrollbar and idle-timer input all end in
''' MenuActions. MenuActions opens the matching edit dialog or steps a value in place, then restores
''' the menu, rebuilds captions and redraws it unless a quit is pending. The idle timer fakes a Home
''' press, and noclickevent and lastkeydownobject stop one touch or key from acting twice.
''' </summary>
Public Class frmMenuSetupMethodItemAdvanced

    ''' <summary>
    ''' Set by SetupMenuItems from the scale's equation code and handed to menus.presetmenu.
    ''' </summary>
    Dim presetmenuindex As Integer
    ''' <summary>
    ''' Sender of the last KeyDown not yet matched by a KeyUp; KeyDown ignores repeats from the same
    ''' sender until menu_KeyUp clears it.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set by MouseDown when a touch on a value has already run MenuActions, so the Click that
    ''' follows returns early. It is cleared on every MouseDown and by the idle tick.
    ''' </summary>
    Dim noclickevent As Boolean 'on touches we have to ignore any clicks...because they cause mayhem senseless!
    ''' <summary>
    ''' One-second tick that redraws the header; MenuActions turns it off while child dialogs run
    ''' and turns it back on afterwards.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' Restarted on user input through menus.kickIdleExit; when it fires, timerIdleExit_Tick fakes
    ''' a Home press.
    ''' </summary>
    Private WithEvents timerIdleExit As New Timer
    ''' <summary>
    ''' The seven row boxes in screen order, so a list index equals a row index; filled in SetupForm
    ''' and passed to menus.drawbuttons.
    ''' </summary>
    Dim picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Snapshot of menus taken before any child dialog opens. It is written back afterwards, so
    ''' whatever the dialogs leave in the shared menus object is replaced before captions are
    ''' rebuilt.
    ''' </summary>
    Dim backupmenus As New classmenu
    ''' <summary>
    ''' Same size as picHeader; reused on every header tick instead of making a new bitmap.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Central dispatcher for the action and cursor left in menus by the input handlers. Only
    ''' selected, left and right do work here; any other action falls through to the quit check.
    ''' </summary>
    Private Sub MenuActions()
        ' Both timers stop first, so neither fires while a modal edit dialog is open.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing 'fix to reset any key messing we did before
        menus.backupto(backupmenus)
        Select Case menus.action
            Case classmenu.menuaction.selected
                ' Items are matched by caption text, not position, because each preset orders them
                ' differently; equation 104, for example, rewrites items 2 to 4.
                Select Case menus.item(menus.curpos).name
                    Case lang.names(54) 'mlimits
                        setlimits()
                    Case lang.names(236) 'resolutions
                        frmMenuSetupMethodItemAdvancedResolutions.ShowDialog()
                    Case lang.names(53) 'mstability
                        setstability()
                    Case lang.names(176) 'shutter
                        ' The shutter item edits methodtoedit.range through the list dialog; 90 is
                        ' also the base index UpdateMenuValues adds range to when it shows this
                        ' value.
                        alist.autolist(methodtoedit.range, lang.names(176), 90, 7)
                    Case lang.names(175) 'multiplication
                        ' In each numin call the third argument is the field being edited and the
                        ' ninth and tenth are its bounds; here -1000 to 1000, the same limits the
                        ' left/right branch clamps to.
                        numin.showdialoglimitedrange(lang.names(175), lang.names(101), methodtoedit.multi, 128, "", True, True, True, -1000, 1000, True)
                    Case lang.names(178) 'tubelength
                        numin.showdialoglimitedrange(lang.names(178), lang.names(101), methodtoedit.tubelength, 128, "", True, False, False, 0.001, 2.2, True)
                    ' Each equation constant edits one eqconsts element within its own bounds. The
                    ' element used must agree with the one UpdateMenuValues shows for the same
                    ' preset, or the row would show a different number from the one edited.
                    Case lang.names(177) 'a
                        numin.showdialoglimitedrange(lang.names(177), lang.names(101), methodtoedit.eqconsts(3), 128, "", True, False, False, 0.0001, 1500, True)
                    Case lang.names(179) 'b
                        numin.showdialoglimitedrange(lang.names(179), lang.names(101), methodtoedit.eqconsts(2), 128, "", True, True, True, -36000, 36000, True)
                    Case lang.names(180) 'c
                        numin.showdialoglimitedrange(lang.names(180), lang.names(101), methodtoedit.eqconsts(3), 128, "", True, False, False, 0.01, 100, False)
                    Case lang.names(183) 'd
                        numin.showdialoglimitedrange(lang.names(183), lang.names(101), methodtoedit.eqconsts(2), 128, "", True, True, False, 0.001, 1500, False)
                    Case lang.names(181) 'e
                        numin.showdialoglimitedrange(lang.names(181), lang.names(101), methodtoedit.eqconsts(4), 128, "", True, True, False, -360, 360, False)
                    Case lang.names(182) 'f
                        numin.showdialoglimitedrange(lang.names(182), lang.names(101), methodtoedit.eqconsts(5), 128, "", True, True, False, -360, 360, False)
                    Case lang.names(184) 'g
                        numin.showdialoglimitedrange(lang.names(184), lang.names(101), methodtoedit.eqconsts(3), 128, "", True, True, False, 0.001, 1500, False)
                    Case lang.names(310) 'salt concentration
                        numin.showdialoglimitedrange(lang.names(310), lang.names(101), methodtoedit.eqconsts(4), 128, "", True, True, False, 0, 99.9999, False)
                End Select
                ' Cleared so that the quit test below only fires when a child dialog set
                ' quittomeasurementdisplay.
                menus.action = classmenu.menuaction.none
            Case classmenu.menuaction.left, classmenu.menuaction.right
                Select Case menus.item(menus.curpos).name
                    Case lang.names(175) 'multi
                        ' Int(multi*10+0.25) Mod 5 tests whether multi sits on the 0.5 grid; the
                        ' 0.25 absorbs float error just below a grid point. Off grid, a step snaps
                        ' to a grid point: 1.3 gives 13, so left gives 1 and right gives 1.5. On
                        ' grid, it moves by 0.5: 1.5 gives 15, so left gives 1.0 and right gives
                        ' 2.0.
                        If (Int(methodtoedit.multi * 10 + 0.25) Mod 5) <> 0 Then
                            ' The action is tested with a bitwise And against the left flag, not
                            ' with equality.
                            If (menus.action And classmenu.menuaction.left) Then
                                methodtoedit.multi = Int(methodtoedit.multi)
                            Else
                                methodtoedit.multi = Int(methodtoedit.multi) + 0.5
                            End If
                        Else
                            If (menus.action And classmenu.menuaction.left) Then
                                methodtoedit.multi = methodtoedit.multi - 0.5
                            Else
                                methodtoedit.multi = methodtoedit.multi + 0.5
                            End If
                        End If

                        'limit the multi
                        If methodtoedit.multi > 1000 Then
                            methodtoedit.multi = 1000
                        ElseIf methodtoedit.multi < -1000 Then
                            methodtoedit.multi = -1000
                        ElseIf methodtoedit.multi = 0 Then 'should never occur but what the hell
                            If (menus.action And classmenu.menuaction.left) Then
                                methodtoedit.multi = methodtoedit.multi - 0.5
                            Else
                                methodtoedit.multi = methodtoedit.multi + 0.5
                            End If
                        End If

                    Case lang.names(176) 'shutter
                        'during run we cannot flick to shutter close so we disable that option here
                        'keep both entries but disable the close shutter option
                        menus.togglesetting(methodtoedit.range, 0, 6, menus.action)
                End Select
                ' Cleared so the quit test below only reacts to a quit raised elsewhere.
                menus.action = classmenu.menuaction.none
        End Select

        ' A quit comes either from Quit/Home on this form or from a child dialog that set
        ' quittomeasurementdisplay. The form closes with OK and leaves action at quit for the
        ' caller; the timers stay off and nothing is redrawn.
        If (menus.action = classmenu.menuaction.quit) Or menus.quittomeasurementdisplay Then
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = DialogResult.OK
            Exit Sub
        End If

        ' Restore the backup before rebuilding, then rebuild captions with SetupMenuItems(False)
        ' and redraw at the current scroll position.
        menus.action = classmenu.menuaction.none
        menus.restorefrom(backupmenus)

        'rebuild menu item captions
        SetupMenuItems(False)
        'redraw the menu
        menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
        ' Called directly so the header repaints now rather than on the next one-second tick.
        Me.timerUpdateHeader_Tick(Nothing, Nothing)
        timerUpdateHeader.Enabled = True
        menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Looks up the equation of the method's scale through scales.findindex, loads the matching
    ''' preset into menus, adjusts it for some cases, then fills the values. Load passes init True;
    ''' MenuActions passes False on every rebuild.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        'determine preset menu to use
        Dim equation As Integer = scales.items(scales.findindex(methodtoedit.scale, True)).equation
        ' Maps each known equation code to a preset index, for example 104 to 69; any code not
        ' listed uses preset 66.
        Select Case equation
            Case 102
                presetmenuindex = 67
            Case 107
                presetmenuindex = 76
            Case 104
                presetmenuindex = 69
            Case 103
                presetmenuindex = 68
            Case 105
                presetmenuindex = 70
            Case 106
                presetmenuindex = 71
            Case 100
                presetmenuindex = 65
                ' For equation 100, a method whose name is exactly "span" gets item 3 flagged
                ' disabled. The Enter, arrow and number key handlers all check this flag before
                ' acting.
                If methodtoedit.name = "span" Then
                    'fixes bug 37-593 #9 - stop serial span from having alter span option
                    menus.item(3).flags = classmenu.menuitemflags.disabled
                End If
            Case Else
                presetmenuindex = 66
        End Select
        menus.presetmenu(presetmenuindex, init)
        ' For equation 104 the preset's items 2 to 4 are overwritten as c, tube length and
        ' resolutions. This matches UpdateMenuValues, where item 2 shows eqconsts(3) with two
        ' decimals and item 3 shows tube length.
        If equation = 104 Then
            'swap the items, should really attack the preset but this is quicker (le lazy)
            menus.item(2).setup(lang.names(180), 1, "", 0) 'c
            menus.item(3).setup(lang.names(178), 1, "", 0) 'tubelength
            menus.item(4).setup(lang.names(236), 0, "", 0) 'resolutions
            ' With count 5, arrangeMenuObjects hides rows 5 and 6 and no scrollbar is shown.
            menus.count = 5
        End If

        'for span m1 list disable the alter span option
        If equation = 100 And methodtoedit.name = "span" Then
            'fixes bug 37-593 #9 - stop serial span from having alter span option
            menus.item(3).flags = classmenu.menuitemflags.disabled
        End If
        ' Values are filled only after the preset is loaded, because they are written by item
        ' index into the preset's items.
        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Item 0 shows one of two language strings, depending on whether any limits exist. Item 1
    ''' shows lang.values(127 + stability.mode), the same three strings setstability offers, so mode
    ''' must stay 0 to 2. Items from 2 on show numbers by equation; their positions must match the
    ''' preset chosen in SetupMenuItems.
    ''' </summary>
    Public Sub UpdateMenuValues()
        'Sets the item values but does not set up the menu text as this is not always required!!!!!!!!!!!!
        If methodtoedit.limits.items.Count > 0 Then
            menus.item(0).value = lang.values(3)
        Else
            menus.item(0).value = lang.values(7)
        End If
        menus.item(1).value = lang.values(127 + methodtoedit.stability.mode)
        Dim equation As Integer = scales.items(scales.findindex(methodtoedit.scale, True)).equation
        Select Case equation
            Case 102
                menus.item(2).value = methodtoedit.tubelength.ToString("0.000")
                menus.item(3).value = methodtoedit.eqconsts(3).ToString("0.0000")
            Case 107
                menus.item(2).value = methodtoedit.tubelength.ToString("0.000")
                menus.item(3).value = methodtoedit.eqconsts(3).ToString("0.0000")
                menus.item(4).value = methodtoedit.eqconsts(4).ToString("0.0000")
            Case 104
                menus.item(2).value = methodtoedit.eqconsts(3).ToString("0.00")
                menus.item(3).value = methodtoedit.tubelength.ToString("0.000")
            Case 103
                menus.item(2).value = methodtoedit.tubelength.ToString("0.000")
                menus.item(3).value = methodtoedit.eqconsts(2).ToString("0.0000")
            Case 105
                menus.item(2).value = methodtoedit.tubelength.ToString("0.000")
                menus.item(3).value = methodtoedit.eqconsts(3).ToString("0.0000")
            Case 106
                menus.item(2).value = methodtoedit.eqconsts(3).ToString("0.0000")
                menus.item(3).value = methodtoedit.eqconsts(2).ToString("0.0000")
                menus.item(4).value = methodtoedit.eqconsts(4).ToString("0.0000")
                menus.item(5).value = methodtoedit.eqconsts(5).ToString("0.0000")
            Case 100
                ' The format "0.0#" keeps one or two decimals: 2 shows as 2.0, 2.5 as 2.5 and 2.25
                ' as 2.25.
                menus.item(2).value = methodtoedit.multi.ToString("0.0#")
                ' range is added to base index 90, the same base passed to alist.autolist for the
                ' shutter item.
                menus.item(3).value = lang.values(90 + methodtoedit.range)
            Case Else
                menus.item(2).value = methodtoedit.multi.ToString("0.0#")
        End Select
    End Sub

    ''' <summary>
    ''' Controls are created in code and placed in SetupForm. Their Tag values match the ids the
    ''' handlers compare against: -1 Quit, -2 Home, 0 to 6 rows, -3 up, -4 down, -5 scrollbar.
    ''' </summary>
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
    Friend WithEvents picButUp As New PictureBox
    Friend WithEvents picButDown As New PictureBox
    Friend WithEvents picScrollbar As New PictureBox

    ''' <summary>
    ''' Both timers stop on close, so an idle tick cannot fake a Home click on a form that has gone.
    ''' </summary>
    Private Sub frmMenuSetupMethodItemAdvanced_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' SetupMenuItems must run before SetupForm, because SetupForm arranges and draws rows from
    ''' menus.count and the items.
    ''' </summary>
    Private Sub frmMenuSetupMethodItemAdvanced_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lastkeydownobject = Nothing 'fix to reset any key messing we did before
        SetupMenuItems(True)
        SetupForm()
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    ''' <summary>
    ''' Created in SetupForm at the scrollbar's size; the scroll hit-test helpers read its height,
    ''' so it must exist before any scrollbar input.
    ''' </summary>
    Dim bmscrollbar As Bitmap

    ''' <summary>
    ''' Fixed 480-pixel-wide layout. Rows are 76 high on an 84-pixel pitch from y 94, so row 6 ends
    ''' at y 674, above the separator at 696 and the Quit/Home buttons at 708.
    ''' </summary>
    Public Sub SetupForm()
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)
        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        picQuit.Tag = -1
        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2
        'header box
        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)

        'Set positions of parts in the upper list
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

        'size and locate the up button, and scrollbar
        picButUp.Location = New Point(389, 94)
        picButUp.Size = New Size(76, 76)
        picButUp.Tag = -3

        ' The track runs from y 176 to 590, between the up button's bottom at 170 and the down
        ' button's top at 598.
        picScrollbar.Location = New Point(388, 176)
        picScrollbar.Size = New Size(75, 414)
        picScrollbar.Tag = -5
        bmscrollbar = New Bitmap(picScrollbar.Width, picScrollbar.Height)

        'size and locate the down button
        picButDown.Location = New Point(389, 598)
        picButDown.Size = New Size(76, 76)
        picButDown.Tag = -4

        'add controls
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

        'setup lists
        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)
        ' Visibility and width must be set before drawbuttons paints the rows.
        arrangeMenuObjects()

        ' Draw from the top of the list; buttonstate 1 is the released look and 2 the pressed look
        ' used while a control is held.
        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        updateUp(1)
        updateDown(1)
        updateScrollbar(1)
        timerUpdateHeader_Tick(New Object, New EventArgs)

        'make sure the timer is setup
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    ''' <summary>
    ''' Any index outside 0 to 5 returns picMenu6, so callers looping up to 6 always get a box.
    ''' </summary>
    Private Function returnpicMenu(ByVal index As Integer) As PictureBox
        Select Case index
            Case 0 : Return picMenu0
            Case 1 : Return picMenu1
            Case 2 : Return picMenu2
            Case 3 : Return picMenu3
            Case 4 : Return picMenu4
            Case 5 : Return picMenu5
            Case Else : Return picMenu6
        End Select
    End Function

    ''' <summary>
    ''' Shows the scrollbar only for more than seven items. With count 5, rows 0 to 4 show at width
    ''' 448 and rows 5 and 6 are hidden. With count 9, all seven rows show at width 366 and the hide
    ''' loop does not run.
    ''' </summary>
    Public Sub arrangeMenuObjects()
        Dim scrollbarvisible As Boolean
        Dim i As Integer
        Dim lastvisible As Integer

        scrollbarvisible = (menus.count > 7)

        lastvisible = menus.count - 1
        If lastvisible > 6 Then lastvisible = 6

        picButUp.Visible = scrollbarvisible
        picButDown.Visible = scrollbarvisible
        picScrollbar.Visible = scrollbarvisible
        For i = 0 To lastvisible
            returnpicMenu(i).Visible = True
            If scrollbarvisible Then
                returnpicMenu(i).Width = 366
            Else
                returnpicMenu(i).Width = 448
            End If
        Next

        ' Runs only when count is below 7, hiding the unused rows from count up to 6.
        For i = menus.count To 6
            returnpicMenu(i).Visible = False
        Next

    End Sub

    ''' <summary>
    ''' The parameter shadows the field of the same name; a new bitmap is drawn for the given state
    ''' on each call.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)

        Dim butbmp As New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(butbmp, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, butbmp)

    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)

        Dim butbmp As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(butbmp, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, butbmp)

    End Sub

    ''' <summary>
    ''' scrolldrag is true from a touch on the handle until scrollbar MouseUp. scrolldragholdpos is
    ''' the touch's offset inside the handle, so dragging keeps the handle under the finger instead
    ''' of jumping its top to the touch point.
    ''' </summary>
    Dim scrolldrag As Boolean = False
    Dim scrolldragholdpos As Integer
    ''' <summary>
    ''' Ids 0 and up, other than 99, are rows. If the touch lands on a row's value area, MenuActions
    ''' runs at once and the following Click is suppressed. Quit and Home only get their pressed
    ''' image here; their action waits for Click.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown, picHome.MouseDown, picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown
        Dim buttonid As Integer

        buttonid = menus.buttonid(sender)
        menus.kickIdleExit(timerIdleExit)
        noclickevent = False

        If buttonid >= 0 And buttonid <> 99 Then
            If menus.valuetouched(e.X, e.Y, sender, buttonid) = True Then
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
    ''' The idle timer is stopped and restarted only for rows; for Quit and Home it stays off, since
    ''' the Click that follows closes or acts.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQuit.MouseUp, picHome.MouseUp, picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp
        Dim buttonid As Integer

        buttonid = menus.buttonid(sender)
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
    ''' Turns the touched control into a menu action. Home also ORs homepress into
    ''' quittomeasurementdisplay, which MenuActions treats as a quit. Id 99 resets the cursor to 0
    ''' and runs nothing.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQuit.Click, picHome.Click, picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click
        Dim buttonid As Integer

        If noclickevent Then Exit Sub

        buttonid = menus.buttonid(sender)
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
    End Sub

    ''' <summary>
    ''' Also called directly with empty arguments from SetupForm and MenuActions; sender and e are
    ''' not used. The title is drawn into the shared header bitmap.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        'keep the time up to date

        Call colourandconnect.drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap

    End Sub 'end procedure

    ''' <summary>
    ''' Key presses only simulate the pressed state; the real action runs on KeyUp. Escape gives the
    ''' pressed look to Home with Shift, or Quit without it. Digits 1 to 9 only move the cursor and
    ''' set the selected action.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'handles keyboard keydown to simulate button press
        'if we have the same key down we don't do anything with it!
        If lastkeydownobject Is sender Then Exit Sub 'keydown can repeat while pressed leading to odd behaviour
        lastkeydownobject = sender
        timerIdleExit.Enabled = False

        showcursor = True

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If

            Case Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                ' KeyCode minus 48 is the digit and minus 49 the zero-based row. With count 5, key
                ' 5 gives 5 <= 5 and curpos 4, while key 6 is ignored.
                If (e.KeyCode - 48) <= menus.count Then 'user pressed keys 1 to 9, selecting that item
                    menus.curpos = e.KeyCode - 49
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select

        ' The idle countdown restarts unless this key has already set a quit.
        If Not (menus.action = classmenu.menuaction.quit) Then menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Does the work for keys whose KeyDown only prepared a pressed state or a cursor. Enter, Left
    ''' and Right act only when the current item is not disabled; Left and Right also need the
    ''' usable flag.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        'handles keyboard keyup to simulate button click & release
        Dim keymouseargs As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        lastkeydownobject = Nothing
        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If

            Case Keys.Enter
                If (menus.item(menus.curpos).flags And classmenu.menuitemflags.disabled) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                If ((menus.item(menus.curpos).flags And classmenu.menuitemflags.usable) > 0) And Not ((menus.item(menus.curpos).flags And classmenu.menuitemflags.disabled) > 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                End If

            Case Keys.Right
                If ((menus.item(menus.curpos).flags And classmenu.menuitemflags.usable) > 0) And Not ((menus.item(menus.curpos).flags And classmenu.menuitemflags.disabled) > 0) Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                End If

            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)

            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)

            ' For digits, MenuActions runs with the action and cursor that KeyDown left; the
            ' disabled check reads the item at that cursor.
            Case Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9 'user pressed number keys, selecting that item
                If ((e.KeyCode - 48) <= menus.count) And ((menus.item(menus.curpos).flags And classmenu.menuitemflags.disabled) = 0) Then
                    MenuActions()
                End If

        End Select

    End Sub 'menu_KeyUp

    ''' <summary>
    ''' Handle geometry, shared by the four hit-test helpers: top = toppos/count × (H-4) and length
    ''' = 7/count × (H-4), with H the bitmap height. For H 414, count 14 and toppos 7, the handle
    ''' spans y 205 to 410.
    ''' </summary>
    Private Function touchedScrollHandle(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Dim scrollhandlesize As Integer
        Dim scrollhandlepos As Integer

        Dim tempval As Single = 7 / menus.count
        scrollhandlepos = menus.toppos / menus.count * (bmscrollbar.Height - 4)
        Dim endhandle As Integer = scrollhandlepos + 2
        scrollhandlesize = tempval * (bmscrollbar.Height - 4)

        If (e.Y >= scrollhandlepos) And (e.Y <= (scrollhandlepos + scrollhandlesize)) Then
            Return True
        End If

        Return False

    End Function


    ''' <summary>
    ''' Gives the touch's offset below the handle's top, used as the drag hold position.
    ''' </summary>
    Private Function touchedScrollHoldPos(ByVal e As System.Windows.Forms.MouseEventArgs) As Integer
        Dim scrollhandlesize As Integer
        Dim scrollhandlepos As Integer

        Dim tempval As Single = 7 / menus.count
        scrollhandlepos = menus.toppos / menus.count * (bmscrollbar.Height - 4)
        Dim endhandle As Integer = scrollhandlepos + 2
        scrollhandlesize = tempval * (bmscrollbar.Height - 4)

        If (e.Y >= scrollhandlepos) And (e.Y <= (scrollhandlepos + scrollhandlesize)) Then
            Return e.Y - scrollhandlepos
        End If

    End Function

    ''' <summary>
    ''' Returns -1 (True in an If) when the touch is above the handle's top, otherwise 0.
    ''' </summary>
    Private Function touchedScrollHanderAbove(ByVal e As System.Windows.Forms.MouseEventArgs) As Integer
        Dim scrollhandlesize As Integer
        Dim scrollhandlepos As Integer

        Dim tempval As Single = 7 / menus.count
        scrollhandlepos = menus.toppos / menus.count * (bmscrollbar.Height - 4)
        Dim endhandle As Integer = scrollhandlepos + 2
        scrollhandlesize = tempval * (bmscrollbar.Height - 4)

        If (e.Y < scrollhandlepos) Then
            Return -1
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Returns -1 (True in an If) when the touch is below the handle's end, otherwise 0.
    ''' </summary>
    Private Function touchedScrollHanderBelow(ByVal e As System.Windows.Forms.MouseEventArgs) As Integer
        Dim scrollhandlesize As Integer
        Dim scrollhandlepos As Integer

        Dim tempval As Single = 7 / menus.count
        scrollhandlepos = menus.toppos / menus.count * (bmscrollbar.Height - 4)
        Dim endhandle As Integer = scrollhandlepos + 2
        scrollhandlesize = tempval * (bmscrollbar.Height - 4)

        If (e.Y > (scrollhandlepos + scrollhandlesize)) Then
            Return -1
        End If

        Return 0
    End Function

    ''' <summary>
    ''' A touch on the handle starts a drag. A touch above pages up seven rows, stopping at 0. A
    ''' touch below pages down seven, clamped so the last page is full: with count 10, toppos goes
    ''' from 0 to 7 and is then clamped to 3, showing items 3 to 9.
    ''' </summary>
    Private Sub picScrollbar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseDown
        If touchedScrollHandle(e) Then
            updateScrollbar(2)
            scrolldrag = True
            scrolldragholdpos = touchedScrollHoldPos(e)
        Else
            If touchedScrollHanderAbove(e) Then
                menus.toppos = menus.toppos - 7
                If menus.toppos < 0 Then menus.toppos = 0
                updateScrollbar(1)
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
            ElseIf touchedScrollHanderBelow(e) Then
                menus.toppos = menus.toppos + 7
                ' The scrollbar is visible only when count is over 7, so count - 7 is positive
                ' here.
                If (menus.toppos + 7) > menus.count Then menus.toppos = menus.count - 7
                updateScrollbar(1)
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The new handle top is the touch Y minus the hold offset, clamped to start at 2 and end by
    ''' H-2. It is then turned back into a row. For H 414, count 14 and top 205, that gives 205/410
    ''' × 14 = 7. Redraw happens only when the row changes.
    ''' </summary>
    Private Sub picScrollbar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseMove

        If scrolldrag Then
            Dim scrollhandlesize As Integer
            Dim scrollhandlepos As Integer
            scrollhandlepos = e.Y - scrolldragholdpos
            If scrollhandlepos < 2 Then scrollhandlepos = 2

            Dim tempval As Single = 7 / menus.count
            scrollhandlesize = tempval * (bmscrollbar.Height - 4)
            If (scrollhandlepos + scrollhandlesize) > (picScrollbar.Height - 4) Then scrollhandlepos = (picScrollbar.Height - scrollhandlesize - 2)

            Dim lasttoppos = menus.toppos

            ' Assigning the Double result to the integer toppos rounds it, so the list snaps to
            ' whole rows while the handle moves smoothly.
            menus.toppos = (scrollhandlepos / (picScrollbar.Height - 4) * menus.count)
            If lasttoppos <> menus.toppos Then
                If scrolldrag Then
                    updateScrollbar(2)
                Else
                    updateScrollbar(1)
                End If
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Ends any drag and redraws the handle in its released state.
    ''' </summary>
    Private Sub picScrollbar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseUp
        updateScrollbar(1)
        scrolldrag = False

    End Sub

    ''' <summary>
    ''' noclickevent must be cleared before the fake Home click, because Click returns at once while
    ''' it is set.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False 'damned cpu doin a click...now we gotta do a quit

        'recreates the home clicked event
        picMenuItems_Click(picHome, Nothing)
    End Sub

    ''' <summary>
    ''' Scrolls down one row unless the last seven items are already showing.
    ''' </summary>
    Private Sub picButDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButDown.MouseDown
        updateDown(2)
        If menus.count > 7 Then
            If menus.toppos < (menus.count - 7) Then
                menus.toppos = menus.toppos + 1
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
            End If
        End If
    End Sub

    Private Sub picButDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButDown.MouseUp
        updateDown(1)
    End Sub

    ''' <summary>
    ''' Scrolls up one row unless already at the top.
    ''' </summary>
    Private Sub picButUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButUp.MouseDown
        updateUp(2)

        If menus.count > 7 Then
            If menus.toppos > 0 Then
                menus.toppos = menus.toppos - 1
                menus.drawbuttons(picQuit, picHome, picMenuItems, menus.toppos)
                updateScrollbar(1)
            End If
        End If
    End Sub

    Private Sub picButUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButUp.MouseUp
        updateUp(1)
    End Sub

    ''' <summary>
    ''' Shows the method's limits in a list until the list dialog quits. The new-limit option adds
    ''' an item with parameter reading and bounds 0 to 0, and it is greyed out once two limits
    ''' exist. A chosen or new item is edited in the limit form and removed if that form sets its
    ''' delete flag.
    ''' </summary>
    Public Sub setlimits()
        Dim alimititemindex As Integer
        Dim newlimititem As classmethods.classmethod.classlimits.classlimititem

        'add limit
        Do
            alist.action = classalist.actionresult.none
            alist.items.Clear()
            For alimititemindex = 0 To methodtoedit.limits.items.Count - 1
                ' Each limit's caption comes from lang.values(87 + parameter).
                alist.items.Add(New classalist.classitem(lang.values(87 + methodtoedit.limits.items(alimititemindex).parameter), buttoncolouropt, 0))
            Next
            alist.title = lang.names(54)
            alist.curpos = 0
            alist.allowhold = 0
            alist.optAsetup(lang.values(35), 21, "N", True)   'new
            alist.optBsetup("", 0, "", True) 'disabled button
            If methodtoedit.limits.items.Count >= 2 Then alist.optAenabled = False
            alist.showoptdialog("", "", False, False)

            ' A selection counts only with a non-negative cursor; the new-limit option needs no
            ' cursor.
            If ((alist.action = classalist.actionresult.selected) And (alist.curpos >= 0)) Or (alist.action = classalist.actionresult.optA) Then
                Dim limititemindex As Integer
                If alist.action = classalist.actionresult.optA Then 'new limit item
                    newlimititem = New classmethods.classmethod.classlimits.classlimititem
                    newlimititem.parameter = classmethods.classmethod.classlimits.parameters.reading
                    newlimititem.lower = 0
                    newlimititem.upper = 0
                    methodtoedit.limits.items.Add(newlimititem)
                    limititemindex = methodtoedit.limits.items.Count - 1
                Else
                    limititemindex = alist.curpos
                End If
                frmMenuSetupMethodItemAdvancedLimit.limittoedit = methodtoedit.limits.items(limititemindex)
                frmMenuSetupMethodItemAdvancedLimit.ShowDialog()
                If frmMenuSetupMethodItemAdvancedLimit.limittoeditdelete Then
                    methodtoedit.limits.items.Remove(methodtoedit.limits.items(limititemindex))
                End If
                ' A Home press inside the limit form ends this loop too. Otherwise the action is
                ' set to selected, so the list is shown again.
                If menus.quittomeasurementdisplay Then
                    alist.action = classalist.actionresult.quit
                Else
                    alist.action = classalist.actionresult.selected
                End If
            End If

        Loop Until alist.action = classalist.actionresult.quit
        ' Reset so later readers of the shared alist do not see the quit left by this loop.
        alist.action = classalist.actionresult.none

    End Sub


    ''' <summary>
    ''' The four stability fields are copied one by one before editing, because the dialogs write
    ''' into methodtoedit.stability directly. A cancel at any step copies all four back. For
    ''' example, switching mode 0 to 2, entering 0.5, then quitting the count prompt restores the
    ''' old mode and values.
    ''' </summary>
    Public Sub setstability()
        Dim okay As Boolean = True
        Dim oldstability As New classmethods.classmethod.classstability
        Dim stability() As String
        Dim durations As String

        ' The three mode names are joined and split on commas, so none of them may contain a comma
        ' or the list would have more than three entries.
        durations = lang.values(127) & "," & lang.values(128) & "," & lang.values(129)
        stability = durations.Split(",")

        oldstability.mode = methodtoedit.stability.mode
        oldstability.value = methodtoedit.stability.value
        oldstability.parameter = methodtoedit.stability.parameter
        oldstability.noof = methodtoedit.stability.noof
        alist.autolistfromarray(methodtoedit.stability.mode, lang.names(53), stability, False, True)
        If alist.action = classalist.actionresult.quit Then okay = False

        If okay Then
            'set time value
            If methodtoedit.stability.mode <> oldstability.mode Then
                'set defaults
                methodtoedit.stability.value = 0
                methodtoedit.stability.parameter = 0
                methodtoedit.stability.noof = 2
            End If

            ' Mode 1 asks for a whole value from 1 to 9999. Mode 2 asks for a value from 0.01 to
            ' 5, then a count from 1 to 120. Mode 0 needs no input.
            If methodtoedit.stability.mode = 1 Then
                'num in
                numin.showdialoglimitedrange(lang.names(53), lang.values(42).Substring(0, 1).ToUpper & lang.values(42).Substring(1) & ":", methodtoedit.stability.value, 12, "", False, False, False, 1, 9999, False)
                If numin.action = classnumin.actionresults.entered Then
                    methodtoedit.stability.value = numin.value
                Else
                    okay = False
                End If
            ElseIf methodtoedit.stability.mode = 2 Then
                'num in
                numin.showdialoglimitedrange(lang.names(22), lang.names(68) & ":", methodtoedit.stability.value, 128, "", True, False, False, 0.01, 5, False)

                If numin.action = classnumin.actionresults.entered Then
                    'get parameter
                    numin.showdialoglimitedrange(lang.names(22), lang.names(237), methodtoedit.stability.noof, 128, "", False, False, False, 1, 120, False)
                    ' For the count prompt only an explicit quit counts as cancel.
                    If numin.action = classnumin.actionresults.quit Then okay = False
                Else
                    okay = False
                End If
            End If

            If okay = False Then
                methodtoedit.stability.mode = oldstability.mode
                methodtoedit.stability.value = oldstability.value
                methodtoedit.stability.parameter = oldstability.parameter
                methodtoedit.stability.noof = oldstability.noof
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redrawn on each press and release with state 2 or 1; a new bitmap replaces the old image
    ''' each time.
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
        ' Passes the scroll position, item count and seven visible rows. This is the same 7 the
        ' hit-test helpers use for the handle's length, so the drawn handle matches the touch
        ' areas.
        drawscrollbar(bmscrollbar, buttonstate, menus.toppos, menus.count, 7)
        picScrollbar.Image = bmscrollbar
    End Sub
End Class
