' Lets a service user view and edit the calibration constants for the wavelength held in
' filtertoedit, using the shared menus object as a six-row touch and keyboard menu. Load fetches
' the calibration record, SetupMenuItems and UpdateMenuValues fill the rows from it, and SetupForm
' lays out the picture boxes and starts a one-second header timer. Mouse, click and key handlers
' turn input into menus.curpos and menus.action and then call MenuActions. MenuActions opens the
' numeric or confirmation dialogs, writes the result into calibtoedit and redraws. Every quit or
' home path ends in MenuActions, which saves calibtoedit through SQL and closes the form with
' DialogResult OK.
Imports optics.classcalib
Imports ADP600.classmenu

Public Class frmMenuServiceCalibrationFilterCalib
    Public allowdelete As Boolean
    Public deletefilter As Boolean = False
    Public buttonheld As Boolean
    ''' <summary>
    ''' Replaced in Load by the record for filtertoedit.wavelength, so the instance created here is
    ''' only a placeholder until then.
    ''' </summary>
    Private calibtoedit As New optics.classcalib.classcalibwavelen
    ''' <summary>
    ''' Holds the control whose KeyDown was last handled, so auto-repeated KeyDown events are
    ''' ignored until KeyUp clears it.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set when MouseDown already ran MenuActions through a touched value, so the Click that
    ''' follows does not act a second time.
    ''' </summary>
    Private noclickevent As Boolean

    ' Declaring the Timers 
    Private WithEvents timerUpdateHeader As Timer = New Timer()

    ' Needed for list of picture boxes
    Private picMenuItems As New Generic.List(Of PictureBox)
    ''' <summary>
    ''' Snapshot of the shared menus state, taken at the start of MenuActions and restored after a
    ''' selection is handled.
    ''' </summary>
    Dim backupmenus As New classmenu
    ''' <summary>
    ''' One bitmap sized like picHeader, redrawn in place on every timer tick.
    ''' </summary>
    Dim headerbitmap As Bitmap = New Bitmap(480, 78)


    Private Sub frmMenuServiceCalibrationFilterCalib_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Stops the header timer so it does not keep redrawing the header once the form is
        ' closing.
        timerUpdateHeader.Enabled = False
    End Sub

    Private Sub frmMenuServiceCalibrationFilterCalib_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The calibration must be loaded before SetupMenuItems, because UpdateMenuValues reads its
        ' constants.
        calibtoedit = optics.newcalib.returncalibwavelen(filtertoedit.wavelength)
        lastkeydownobject = Nothing
        SetupMenuItems(True)
        SetupForm()
    End Sub



    ''' <summary>
    ''' Rows are placed at an 84-pixel pitch (94, 178 … 598), each 76 high, leaving an 8-pixel gap.
    ''' The separator sits at 696 and quit/home at 708 below the last row.
    ''' </summary>
    Public Sub SetupForm()

        picSeparator.Location = New Point(0, 696)
        picSeparator.Size() = New Size(480, 4)

        'Header picture
        picQuit.Location = New Point(16, 708)
        picQuit.Size() = New Size(216, 76)
        ' Quit and home are tagged -1 and -2, the same ids the mouse and click handlers test for.
        picQuit.Tag = -1
        picHome.Location = New Point(248, 708)
        picHome.Size() = New Size(216, 76)
        picHome.Tag = -2
        picHeader.Location = New Point(0, 0)
        picHeader.Size() = New Size(480, 78)

        picMenu0.Location = New Point(16, 94)
        picMenu0.Size() = New Size(448, 76)
        picMenu0.Tag = 0

        picMenu1.Location = New Point(16, 178)
        picMenu1.Size() = New Size(448, 76)
        picMenu1.Tag = 1

        picMenu2.Location = New Point(16, 262)
        picMenu2.Size() = New Size(448, 76)
        picMenu2.Tag = 2

        picMenu3.Location = New Point(16, 346)
        picMenu3.Size() = New Size(448, 76)
        picMenu3.Tag = 3

        picMenu4.Location = New Point(16, 430)
        picMenu4.Size() = New Size(448, 76)
        picMenu4.Tag = 4

        picMenu5.Location = New Point(16, 514)
        picMenu5.Size() = New Size(448, 76)
        picMenu5.Tag = 5

        picMenu6.Location = New Point(16, 598)
        picMenu6.Size() = New Size(448, 76)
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

        ' Seperator
        picSeparator.BackColor = separatorcolor

        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        ' Show only the items that the menu uses
        Dim Cnt As Integer
        ' With menus.count set to 6, rows 0 to 5 are shown and picMenu6 is hidden.
        For Cnt = 0 To (picMenuItems.Count - 1)
            picMenuItems(Cnt).Visible = Cnt < menus.count
        Next

        ' draw the menu items
        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        ' Calls the tick handler once directly, so the header is drawn at once instead of after
        ' the first one-second interval.
        timerUpdateHeader_Tick(New Object, New System.EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub
    ''' <summary>
    ''' Pauses the header timer while modal dialogs are open and resets the key-repeat guard,
    ''' because the dialog may consume the matching KeyUp.
    ''' </summary>
    Private Sub MenuActions()
        Dim buttonpressed As Integer
        timerUpdateHeader.Enabled = False
        lastkeydownobject = Nothing
        menus.backupto(backupmenus)


        Select Case menus.action
            Case classmenu.menuaction.selected
                buttonpressed = menus.curpos
                Select Case buttonpressed

                    ' Only an "entered" result is written back, so cancelling the numeric dialog
                    ' leaves the constant unchanged.
                    Case 0 ' Factory Zero
                        numin.showdialoglimitedrange("Zero Const", lang.names(101), calibtoedit.factory_zero_const, 128, "", True, True, True, -2, 2, False)
                        If numin.action = classnumin.actionresults.entered Then
                            calibtoedit.factory_zero_const = numin.value
                        End If

                    Case 1 ' Factory Span
                        numin.showdialoglimitedrange("Span Const", lang.names(101), calibtoedit.factory_span_const, 128, "", True, True, True, -2, 2, False)
                        If numin.action = classnumin.actionresults.entered Then
                            calibtoedit.factory_span_const = numin.value
                        End If
                    ' Runs only when the popup returns 1. setfactory runs before usefactory, which
                    ' the popup text describes as moving the current zero/span into the factory
                    ' config.
                    Case 4 ' Respan
                        If msgpopup.showdialogicons(menus.title, "Re-Spanning will transfer the current Zero/Span configuration to the Factory config.", lang.keyrefsmuli(18, 19), 6, False, False, False, 25, 26, 0, 0) = 1 Then
                            calibtoedit.setfactory(False)
                            calibtoedit.usefactory()
                        End If
                    ' Rows 2 and 3 (user constants) have no case here, so selecting them only
                    ' redraws.
                    Case 5 ' Use factory values.
                        If msgpopup.showdialogicons(menus.title, "Use Factory Span will return the instrument to using the factory calibration.", lang.keyrefsmuli(18, 19), 6, False, False, False, 25, 26, 0, 0) = 1 Then
                            calibtoedit.usefactory()
                        End If
                End Select

                menus.action = classmenu.menuaction.none
                ' Restores the snapshot before refreshing values, so the redraw shows the edited
                ' constants on the restored menu.
                menus.restorefrom(backupmenus)
                UpdateMenuValues()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

                timerUpdateHeader.Enabled = True

            ' Left and right need no handling, since no row here is set up with choices.
            Case classmenu.menuaction.left
            Case classmenu.menuaction.right
        End Select

        ' A nonzero quittomeasurementdisplay (set by home) also counts as quit. Either way the
        ' calibration is saved, so leaving the form never discards edits.
        If (menus.action = classmenu.menuaction.quit) Or (menus.quittomeasurementdisplay) Then
            calibtoedit.save(SQL.SQL_Connection, SQL.SQL_Command)
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds all six rows from scratch. The init argument is not used by the body.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        menus.clear()
        menus.title = "Wavelength " + filtertoedit.wavelength.ToString + " nm - Calibration"
        menus.item(0).setup("Factory Zero Const", 1, "", 0)
        menus.item(1).setup("Factory Span Const", 1, "", 0)
        menus.item(2).setup("User Zero Const", 1, "", 0)
        menus.item(3).setup("User Span Const", 1, "", 0)
        menus.item(4).setup("Set Factory", 1, "", 0)
        menus.item(5).setup("Use Factory", 1, "", 0)
        menus.count = 6
        UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()
        menus.item(0).value = calibtoedit.factory_zero_const.ToString
        menus.item(1).value = calibtoedit.factory_span_const.ToString
        menus.item(2).value = calibtoedit.current_zero_const.ToString
        menus.item(3).value = calibtoedit.current_span_const.ToString
        ' When either user constant differs from its factory value, rows 4 and 5 get flags 1. When
        ' both match, they get flags 5, so their state follows whether the factory values are in
        ' use.
        If ((calibtoedit.factory_zero_const <> calibtoedit.current_zero_const) Or (calibtoedit.factory_span_const <> calibtoedit.current_span_const)) Then
            menus.item(4).Flags = 1
            menus.item(5).Flags = 1
        Else
            menus.item(4).Flags = 5
            menus.item(5).Flags = 5
        End If

    End Sub


#Region "Draw Menu"

    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bmpbutton As New Bitmap(picQuit.Width, picQuit.Height)
        globals.drawiconbutton(bmpbutton, buttonstate, lang.keyrefs(1), globals.MENUICONS_REDQUIT, True, globals.buttoncolouropt)
        picQuit.Image = bmpbutton
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bmpbutton As New Bitmap(picHome.Width, picHome.Height)
        globals.drawiconbutton(bmpbutton, buttonstate, lang.keyrefs(35), globals.MENUICONS_HOME, True, globals.buttoncolouropt)
        picHome.Image = bmpbutton
    End Sub

    ''' <summary>
    ''' A touch on a row's value area runs MenuActions right away. The row is still drawn in pressed
    ''' state 2, and quit and home only get their pressed image here.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        Dim buttonid As Integer = menus.buttonid(sender)
        noclickevent = False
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
    ''' Redraws the released state 1 on whichever button was pressed. Acting on quit or home is left
    ''' to Click.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim buttonid As Integer = menus.buttonid(sender)
        If buttonid >= 0 And buttonid <> 99 Then
            menus.picMenuUpDown(sender, 1)
        ElseIf buttonid = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

    ''' <summary>
    ''' Home sets quittomeasurementdisplay to 255 besides quit, which MenuActions treats the same as
    ''' quit. Id 99 resets curpos to 0 and skips MenuActions.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click

        If Not noclickevent Then
            Dim buttonid As Integer = menus.buttonid(sender)
            If buttonid = -1 Then
                menus.action = classmenu.menuaction.quit
            ElseIf buttonid = -2 Then
                menus.action = classmenu.menuaction.quit
                menus.quittomeasurementdisplay = 255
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

#Region "Title Header"

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

#End Region



    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Key auto-repeat sends repeated KeyDown events from the same sender. This guard ignores
        ' them until KeyUp resets the field.
        If lastkeydownobject Is sender Then Exit Sub
        lastkeydownobject = sender
        showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                updateQuitButton(2, picQuit)
                Exit Sub
            ' The digit picks a 1-based row. For example, key 3 passes 3 <= 6 and sets curpos 2,
            ' while key 7 fails and is ignored. The action is only armed here and carried out on
            ' KeyUp.
            Case Keys.D1 To Keys.D9
                If e.KeyCode - Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
                Exit Sub
        End Select
    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' Escape both draws the quit button and runs MenuActions with quit, so it saves and closes
        ' just as tapping quit does.
        Dim fakeMouseEventArgs As New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        lastkeydownobject = Nothing
        Select Case e.KeyCode
            Case Keys.Escape
                drawmenuiconquitbutton(picQuit, 2, buttoncolouropt, 1, menus.title, ftmenubutton, 20)

                menus.action = classmenu.menuaction.quit
                MenuActions()
                Exit Sub
            Case Keys.Enter
                ' Enter acts on the highlighted row unless its flags include menuflags.invisible.
                If (menus.item(menus.curpos).flags And menuflags.invisible) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
                Exit Sub
            Case Keys.Left
                If ((menus.item(menus.curpos).flags And menuflags.haschoices) <> 0) And ((menus.item(menus.curpos).flags And menuflags.invisible) = 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
                Exit Sub
            Case Keys.Right
                If ((menus.item(menus.curpos).flags And menuflags.haschoices) <> 0) And ((menus.item(menus.curpos).flags And menuflags.invisible) = 0) Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
                Exit Sub
            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                Exit Sub
            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                Exit Sub
            ' Runs MenuActions with whatever action KeyDown set. For D0 the test 0 <= count always
            ' passes, but KeyDown armed nothing for it.
            Case Keys.D0 To Keys.D9
                If (e.KeyCode - Keys.D0 <= menus.count) And ((menus.item(menus.curpos).flags And menuflags.invisible) = 0) Then
                    MenuActions()
                End If
                Exit Sub
        End Select
    End Sub


End Class
