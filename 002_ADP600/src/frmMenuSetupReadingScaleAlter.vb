''' <summary>
''' Edits a single scale object in place, with a name, a two-character ID and a set of constants,
''' through a three-item touch and keyboard menu built on the shared menus object. Mouse, key and
''' idle-timer events all end in MenuActions, which reads menus.action and menus.curpos. It opens
''' the text-entry or constants dialog for the chosen item, checks the new name or ID against the
''' scales list, and writes accepted values into alteredscale, adding a syslog entry when in alter
''' mode. On quit it asks for confirmation while the name or ID is still "-". Otherwise it restores
''' the menu state saved on entry and rebuilds and redraws the items. The caller must set
''' alteredscale, mode and, for alter mode, ignoreitem before showing the form, because Load builds
''' the menu from them at once.
''' </summary>
Public Class frmMenuSetupReadingScaleAlter
#Region "Variables and properties"
    ''' <summary>
    ''' Every accepted edit is written straight into this object, so the caller sees changes even
    ''' without copying anything back.
    ''' </summary>
    Public alteredscale As classscales.classscale 'item to be altered
    ''' <summary>
    ''' Index in scales.items of the scale being altered. In alter mode a name or ID match at this
    ''' index is not treated as a duplicate.
    ''' </summary>
    Public ignoreitem As Integer 'scale item to ignore when checking for already existing item name/id
    Public mode As Byte 'alter or new
    Public Const MODE_NEW As Byte = 0
    Public Const MODE_ALTER As Byte = 1
    ''' <summary>
    ''' Limits the "constants changed" syslog entry to one per opening of the form. Load resets it.
    ''' </summary>
    Private constantschangedalready As Boolean
    ''' <summary>
    ''' Holds the sender of the last KeyDown until KeyUp clears it, so auto-repeated KeyDown events
    ''' are ignored.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Indexed by 5 - (dform &gt;&gt; 4) in UpdateMenuValues. For example, dform = &amp;H20 gives 5
    ''' - 2 = 3, which is "   0.00".
    ''' </summary>
    Private numformats() As String = {"0.00000", " 0.0000", "  0.000", "   0.00", "    0.0", "     0."}
    ''' <summary>
    ''' Set when MouseDown has already run MenuActions, so the Click that follows the same press
    ''' does not run it a second time.
    ''' </summary>
    Private noclickevent As Boolean
#End Region

#Region "Startup and shutdown functions, events"

    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer
    Private picMenuItems As New List(Of PictureBox)
    Private backupmenus As New classmenu
    ''' <summary>
    ''' Same size as picHeader; redrawn by every header timer tick.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Performs the pending menus.action and then either closes the form or rebuilds the menu.
    ''' Timers are stopped first so an idle exit or header redraw cannot fire while a modal dialog
    ''' is open.
    ''' </summary>
    Private Sub MenuActions()

        'idle timer off
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        ' Saves the menu state before any dialog opens, so the final block can restore it when the
        ' form stays open.
        menus.backupto(backupmenus)

        If menus.action = classmenu.menuaction.selected Then
            'action depending on which item was selected
            If mode = MODE_NEW Then
                alphain.title = lang.names(75) 'add scale
            Else
                alphain.title = lang.names(74) 'alter scale
            End If

            ' The Case values must match the names given in SetupMenuItems exactly, including the
            ' same trimendofstring call. Changing one without the other makes the item do nothing.
            Select Case menus.item(menus.curpos).name

                Case trimendofstring(lang.names(76), 1)
                    Dim goodvalue As Boolean
                    goodvalue = True
                    ' Reopens the entry dialog while Enter is pressed on empty text, so a name can
                    ' never be cleared. Quitting leaves the loop with the name unchanged.
                    Do
                        alphain.caption = lang.names(76) 'radio scale name
                        alphain.maxtextlen = 16
                        alphain.allowcase = False
                        alphain.lcase = True
                        alphain.allowfilerestricted = False
                        alphain.text = alteredscale.name

                        alphain.showdialog()

                        alphain.allowfilerestricted = True
                    Loop While alphain.action = classalphain.alphainaction.enter And alphain.text = ""

                    If alphain.action = classalphain.alphainaction.enter Then
                        If alteredscale.name <> alphain.text Then
                            ' Duplicate scan. In new mode any equal name rejects the value. In
                            ' alter mode only a match at an index other than ignoreitem rejects
                            ' it.
                            For f As Integer = 0 To scales.items.Count - 1
                                If alphain.text = scales.items(f).name Then
                                    If mode = MODE_NEW Then
                                        goodvalue = False
                                    ElseIf ignoreitem <> f Then
                                        goodvalue = False
                                    End If
                                End If
                            Next f
                            If goodvalue Then
                                ' No rename entry is logged while the old name is still the "-"
                                ' placeholder, or in new mode.
                                If alteredscale.name <> "-" And mode = MODE_ALTER Then
                                    syslog.add(classsyslog.types.scales, "Scale " & alteredscale.name & " renamed to " & alphain.text & ".")
                                End If
                                alteredscale.name = alphain.text
                            Else
                                msgpopup.showdialog(lang.dialogs(9), lang.dialogs(4), lang.keyrefs(16), 8, False, False, False, False, False, True)
                            End If
                        End If
                    End If

                Case trimendofstring(lang.names(248), 1)
                    Dim goodvalue As Boolean
                    goodvalue = True
                    ' Loop Until ends on quit or on any non-empty text, so only an empty Enter
                    ' reopens the dialog. A rejected duplicate ends the loop after the popup and
                    ' leaves the ID unchanged.
                    Do
                        alphain.caption = lang.names(248) 'radio scale id
                        alphain.maxtextlen = 2
                        alphain.allowcase = False
                        alphain.lcase = True
                        alphain.allowfilerestricted = False
                        alphain.text = alteredscale.id

                        alphain.showdialog()

                        alphain.allowfilerestricted = True
                        If alphain.action = classalphain.alphainaction.enter And alphain.text.Length > 0 Then
                            If alteredscale.id <> alphain.text Then
                                ' Same duplicate rule as for the name: any match in new mode, or a
                                ' match at any index other than ignoreitem in alter mode, rejects
                                ' the ID.
                                For sc As Integer = 0 To scales.items.Count - 1
                                    If alphain.text = scales.items(sc).id Then
                                        If mode = MODE_NEW Then
                                            goodvalue = False
                                        ElseIf ignoreitem <> sc Then
                                            goodvalue = False
                                        End If
                                    End If
                                Next sc
                                If goodvalue Then
                                    If alteredscale.id <> "-" And mode = MODE_ALTER Then
                                        syslog.add(classsyslog.types.scales, "Scale " & alteredscale.name & " ID changed from " & alteredscale.id & " to " & alphain.text & ".")
                                    End If
                                    alteredscale.id = alphain.text
                                Else
                                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(4), lang.keyrefs(16), 8, False, False, False, False, False, True)
                                End If
                            End If
                        End If
                    Loop Until alphain.action = classalphain.alphainaction.quit Or alphain.text.Length > 0

                Case lang.names(103)
                    ' Snapshot of the seven constants in slots 0–6 plus the offset in slot 7.
                    ' After the constants dialog edits alteredscale directly, it is compared
                    ' against this.
                    Dim oldconstants(7) As Single
                    For f As Integer = 0 To 6
                        oldconstants(f) = alteredscale.consts(f)
                    Next
                    oldconstants(7) = alteredscale.offset

                    frmMenuSetupReadingScaleAlterConstants.mode = frmMenuSetupReadingScaleAlterConstants.enumAlterConstants.scale
                    frmMenuSetupReadingScaleAlterConstants.alteredscale = alteredscale
                    frmMenuSetupReadingScaleAlterConstants.ShowDialog()

                    ' Logs at most once per opening and only in alter mode. Any single differing
                    ' constant or an offset change counts as a change.
                    If mode = MODE_ALTER And Not constantschangedalready Then
                        Dim constantschanged As Boolean
                        constantschanged = False
                        For f As Integer = 0 To 6
                            If oldconstants(f) <> alteredscale.consts(f) Then constantschanged = True
                        Next
                        If oldconstants(7) <> alteredscale.offset Then constantschanged = True
                        If constantschanged Then
                            constantschangedalready = True
                            syslog.add(classsyslog.types.scales, "Scale " & alteredscale.name & " constants changed.")
                        End If
                    End If

            End Select

            ' Clears the action so the quit check below does not see "selected".
            menus.action = classmenu.menuaction.none

        ElseIf menus.action = classmenu.menuaction.left Or _
        menus.action = classmenu.menuaction.right Then

            'get item tag so we can decide what value to change (eg. the correct relay in the setpoint list)
            Select Case menus.item(menus.curpos).name

                Case Else

            End Select

            ' Left and right presses perform no edit here. The action is simply cleared.
            menus.action = classmenu.menuaction.none

        End If

        If menus.action = classmenu.menuaction.quit Or _
        menus.quittomeasurementdisplay Then
            Dim skipclose As Boolean
            skipclose = False
            ' A "-" left in the name or ID means the scale is incomplete, so a warning popup is
            ' shown before closing.
            If alteredscale.name = "-" Or alteredscale.id = "-" Then
                Dim result As Byte
                If mode = MODE_NEW Then
                    result = msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(436, 2), lang.keyrefsmuli(16, 17), 4, False, False, False, False, False, True)
                    ' In new mode, a popup result of 2 cancels the close. A result of 32 also
                    ' cancels it unless a home or measurement-display quit is pending.
                    If result = 2 Or _
                    (result = 32 And menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no) Then
                        skipclose = True
                    End If
                Else
                    result = msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(439, 1), lang.keyrefs(16), 4, False, False, False, False, False, True)
                    ' In alter mode the popup is shown, and the form stays open unless a quit to
                    ' the measurement display is pending.
                    If menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no Then
                        skipclose = True
                    End If
                End If

            End If

            If skipclose = False Then
                menus.action = classmenu.menuaction.quit
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                menus.action = classmenu.menuaction.none
            End If
        End If

        ' For any outcome other than a close, the saved menu state is restored, the items are
        ' rebuilt, and the header and idle timers are restarted.
        If menus.action <> classmenu.menuaction.quit Then
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the three menu items from the current mode and alteredscale. The init argument is
    ''' not read inside the method.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        menus.clear()

        If mode = MODE_NEW Then
            menus.title = lang.names(75) 'add scale
        Else
            menus.title = lang.names(74) 'alter scale
        End If

        ' These names are the same strings MenuActions compares against in its Select Case.
        menus.item(0).setup(trimendofstring(lang.names(76), 1), 1, "", 0) 'scale name
        menus.item(1).setup(trimendofstring(lang.names(248), 1), 1, "", 0) 'scale id
        menus.item(2).setup(lang.names(103), 0, "", 0) 'constants
        menus.count = 3

        UpdateMenuValues()

    End Sub

    ''' <summary>
    ''' Copies the scale name and ID into the first two menu values and writes a formatted number
    ''' into item 3 from dform's upper bits.
    ''' </summary>
    Public Sub UpdateMenuValues()

        'update values on menus
        menus.item(0).value = alteredscale.name
        menus.item(1).value = alteredscale.id
        ' If the shift gives an index outside 0–5, the array access throws and the catch falls
        ' back to numformats(3).
        Try
            menus.item(3).value = numformats(5 - (alteredscale.dform >> 4))
        Catch ex As Exception
            menus.item(3).value = numformats(3)
        End Try

    End Sub

    ''' <summary>
    ''' Stops both timers so no tick runs against a form that is closing.
    ''' </summary>
    Private Sub frmMenuSetupReadingScaleAlter_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' The menu must be set up before SetupForm, because SetupForm hides the picture boxes beyond
    ''' menus.count and draws the buttons.
    ''' </summary>
    Private Sub frmMenuSetupReadingScaleAlter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        constantschangedalready = False
        lastkeydownobject = Nothing

        SetupMenuItems(True)

        SetupForm()

        'start idle exit (return to measure display) timer
        menus.setupIdleExit(timerIdleExit, 0)

    End Sub

#End Region

    ''' <summary>
    ''' Lays out a 480-wide screen with five 448×76 menu slots spaced 84 px apart from y = 94, plus
    ''' quit and home buttons at the bottom. It also shows only as many slots as menus.count, which
    ''' is three here.
    ''' </summary>
    Public Sub SetupForm()
        Dim f As Integer

        'position items

        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        ' Tags -1 and -2 match the button IDs that the mouse and click handlers test for quit and
        ' home. Menu slots carry tags 0–4.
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

        'add controls to form

        Me.Controls.Add(picHeader)
        Me.Controls.Add(picMenu0)
        Me.Controls.Add(picMenu1)
        Me.Controls.Add(picMenu2)
        Me.Controls.Add(picMenu3)
        Me.Controls.Add(picMenu4)
        Me.Controls.Add(picSeparator)
        Me.Controls.Add(picQuit)
        Me.Controls.Add(picHome)

        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        'do menu buttons
        picMenuItems.Clear()
        picMenuItems.Add(Me.picMenu0)
        picMenuItems.Add(Me.picMenu1)
        picMenuItems.Add(Me.picMenu2)
        picMenuItems.Add(Me.picMenu3)
        picMenuItems.Add(Me.picMenu4)
        For f = 0 To picMenuItems.Count - 1
            picMenuItems(f).Visible = (f < menus.count)
        Next f

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        'redraw header
        timerUpdateHeader_Tick(New Object, New EventArgs)

        'Start header update timer
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    ''' <summary>
    ''' buttonstate is 2 while pressed and 1 when released, as passed by the mouse handlers.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim quitbitmap As New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(quitbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, quitbitmap) 'End of the buttons section
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim homebitmap As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(homebitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, homebitmap) 'End of the buttons section
    End Sub

    ''' <summary>
    ''' Runs on press. If menus.valuetouched accepts the touch point, the action is performed
    ''' immediately and noclickevent is set to suppress the following Click. ID 99 is ignored.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown, picHome.MouseDown, picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown
        Dim bid As Integer = menus.buttonid(sender)

        menus.kickIdleExit(timerIdleExit)
        noclickevent = False

        If bid >= 0 And bid <> 99 Then
            'scroll through the local control variables to define X and Y co-ordinates
            If menus.valuetouched(e.X, e.Y, sender, bid) = True Then
                MenuActions()
                noclickevent = True
            End If

            'changes the fonts to normal
            menus.picMenuUpDown(sender, 2) 'draw as button down
        ElseIf bid = -1 Then
            updateQuitButton(2, picQuit) 'draw as button down
        ElseIf bid = -2 Then
            updateHomeButton(2, picHome) 'draw as button down
        End If

    End Sub

    ''' <summary>
    ''' Redraws the released button. The idle timer is restarted only for menu items, not for the
    ''' quit or home buttons.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As System.Object, ByVal e As EventArgs) Handles picQuit.MouseUp, picHome.MouseUp, picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp
        Dim bid As Integer = menus.buttonid(sender)

        timerIdleExit.Enabled = False

        If bid >= 0 And bid <> 99 Then
            'changes the fonts to normal
            menus.picMenuUpDown(sender, 1) 'draw as button up
            menus.kickIdleExit(timerIdleExit)
        ElseIf bid = -1 Then
            updateQuitButton(1, picQuit) 'draw as button up
        ElseIf bid = -2 Then
            updateHomeButton(1, picHome) 'draw as button up
        End If

    End Sub

    ''' <summary>
    ''' Turns a click into a menu action. Quit sets quit. Home also ORs the homepress flag into
    ''' quittomeasurementdisplay. A menu slot becomes the current, selected item.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles picQuit.Click, picHome.Click, picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click

        If noclickevent = False Then
            Dim bid As Integer = menus.buttonid(sender)

            If bid = -1 Then
                menus.action = menus.menuaction.quit
            ElseIf bid = -2 Then
                menus.action = menus.menuaction.quit
                ' The OR keeps any quit-to-display flags that are already set.
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf bid <> 99 Then
                'set action to selected and perform
                menus.curpos = bid
                menus.action = menus.menuaction.selected
            Else
                menus.curpos = 0
                menus.action = menus.menuaction.none
            End If

            ' A click on ID 99 only resets the position and action, without running MenuActions.
            If bid <> 99 Then MenuActions() 'redraw menu with new selected action

        End If

    End Sub

    'redraw header
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick 'redraw header
        'format and display header text
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap 'draw on form
    End Sub

#Region "Keyboard input"

    ''' <summary>
    ''' Escape only draws the quit or home button as pressed here, with Shift choosing home. The
    ''' click itself happens on KeyUp.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If lastkeydownobject Is sender Then Exit Sub
        lastkeydownobject = sender
        timerIdleExit.Enabled = False
        showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If

            Case Keys.D1 To Keys.D9
                ' The key's digit is compared with the item count and becomes a zero-based
                ' position. For example, key 2 with three items gives curpos 1, the ID item.
                If (e.KeyCode - Keys.D0) <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = menus.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

        End Select
        If menus.action <> menus.menuaction.quit Then menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Clears lastkeydownobject so the next KeyDown is accepted again, then performs the key's
    ''' action.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        Dim me1 As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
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
                ' Enter selects the current item only while bit 4 of its flags is clear.
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    'set action to selected and perform - enter key press
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                ' Left and right need bit 2 of the flags set and bit 4 clear.
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    'enable left/right action
                    menus.action = menus.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    'enable left/right action
                    menus.action = menus.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            ' Runs the action that the matching KeyDown stored in menus.action, as long as bit 4
            ' of the current item's flags is clear.
            Case Keys.D0 To Keys.D9
                If (e.KeyCode - Keys.D0) <= menus.count And (menus.item(menus.curpos).flags And 4) = 0 Then
                    MenuActions()
                End If
        End Select

    End Sub

#End Region

    ''' <summary>
    ''' When the idle timer expires, it lets menus.actionIdleExit act and then simulates a home
    ''' click. noclickevent is cleared first so the simulated click is not suppressed.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub

    ''' <summary>
    ''' Draws a read-only summary below the menu: a heading ruled to x = 464, then constants 0–5 as
    ''' A–F in two columns in E06 scientific notation, starting at y = 544 and stepping 28 px per
    ''' row.
    ''' </summary>
    Private Sub frmMenuSetupReadingScaleAlter_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim myGraphics As Graphics = e.Graphics

        Dim y As Integer = 28
        Dim stringsize As SizeF
        Dim ypos As Integer = 544
        stringsize = myGraphics.MeasureString(lang.names(103), ftmenubutton)
        myGraphics.DrawString(lang.names(103), ftmenubutton, sbtextonform, 16, ypos)
        Using linepen As New Pen(Color.Black)
            myGraphics.DrawLine(linepen, CInt(16 + stringsize.Width + 8), ypos + 12, 464, ypos + 12)
        End Using

        ypos = ypos + y
        myGraphics.DrawString("A:", ftmenuvalue, sbtextonform, 32, ypos)
        myGraphics.DrawString(alteredscale.consts(0).ToString("E06"), ftmenuwesternvalue, sbtextonform, 96, ypos)
        myGraphics.DrawString("D:", ftmenuvalue, sbtextonform, 264, ypos)
        myGraphics.DrawString(alteredscale.consts(3).ToString("E06"), ftmenuwesternvalue, sbtextonform, 328, ypos)
        ypos = ypos + y
        myGraphics.DrawString("B:", ftmenuvalue, sbtextonform, 32, ypos)
        myGraphics.DrawString(alteredscale.consts(1).ToString("E06"), ftmenuwesternvalue, sbtextonform, 96, ypos)
        myGraphics.DrawString("E:", ftmenuvalue, sbtextonform, 264, ypos)
        myGraphics.DrawString(alteredscale.consts(4).ToString("E06"), ftmenuwesternvalue, sbtextonform, 328, ypos)
        ypos = ypos + y
        myGraphics.DrawString("C:", ftmenuvalue, sbtextonform, 32, ypos)
        myGraphics.DrawString(alteredscale.consts(2).ToString("E06"), ftmenuwesternvalue, sbtextonform, 96, ypos)
        myGraphics.DrawString("F:", ftmenuvalue, sbtextonform, 264, ypos)
        myGraphics.DrawString(alteredscale.consts(5).ToString("E06"), ftmenuwesternvalue, sbtextonform, 328, ypos)
        ypos = ypos + y
        myGraphics.DrawString(lang.names(78), ftmenuvalue, sbtextonform, 32, ypos)
        stringsize = myGraphics.MeasureString(lang.names(78), ftmenuvalue)
        ' A label wider than 56 px pushes the offset value to 16 px past the label's end.
        ' Otherwise the value sits at a fixed x of 104.
        If stringsize.Width > 56 Then
            myGraphics.DrawString(alteredscale.offset.ToString, ftmenuwesternvalue, sbtextonform, 32 + stringsize.Width + 16, ypos)
        Else
            myGraphics.DrawString(alteredscale.offset.ToString, ftmenuwesternvalue, sbtextonform, 104, ypos)
        End If

    End Sub

End Class
