''' <summary>
''' Edits the settings of one filter held in the shared filtertoedit object: wavelength, position
''' and steps, plus a calibration dialog and an editor for the filter wavelength's linearisation
''' points. The menu lives in the shared menus object, which SetupMenuItems fills before SetupForm
''' lays out and draws the picture boxes. Mouse and keyboard handlers set menus.curpos and
''' menus.action, then call MenuActions, which dispatches on the action and redraws. Around a
''' selection, MenuActions pauses the header timer, snapshots menus into backupmenus and restores it
''' after the nested dialog. A quit or home request ends the form with DialogResult OK.
''' </summary>
Public Class frmMenuServiceCalibrationFilter

    Public allowdelete As Boolean
    Public deletefilter As Boolean = False

    Public buttonheld As Boolean
    ''' <summary>
    ''' Sender of the last KeyDown not yet followed by a KeyUp; menu_KeyDown uses it to ignore
    ''' repeated KeyDown events until menu_KeyUp clears it.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing

    ''' <summary>
    ''' Redraws the header once a second (Interval 1000 in SetupForm); it is disabled while
    ''' MenuActions runs and when the form closes.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' List with references to the picMenu* pictureboxen in the form
    ''' </summary>
    ''' <remarks></remarks>
    Private picMenuItems As New List(Of PictureBox)

    ''' <summary>
    ''' Snapshot of menus taken at the start of each MenuActions call; after a selection it is
    ''' restored, so whatever the nested dialogs do to the shared menus object is undone before
    ''' redrawing.
    ''' </summary>
    Private backupmenus As New classmenu
    ''' <summary>
    ''' Same 480x78 size as picHeader in SetupForm; the one bitmap is reused on every timer tick.
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Subroutine that should be executed after a menu action has been performed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MenuActions()

        ' Stops header redraws while a modal numeric, calibration or list dialog may be open.
        timerUpdateHeader.Enabled = False
        Me.lastkeydownobject = Nothing

        menus.backupto(backupmenus)

        If menus.action = classmenu.menuaction.selected Then

            With filtertoedit

                ' The cases match the item indexes built in SetupMenuItems: 0 Wavelength, 1
                ' Position, 2 Steps, 3 Calibration, 4 Linearisation.
                Select Case menus.curpos
                    Case 0 ' wavelength
                        ' Wavelength input is limited to 325 to 589.
                        numin.showdialoglimitedrange("Wavelength", lang.names(101), .wavelength, , , False, False, False, 325, 589)
                    Case 1 ' Position
                        ' Position input is limited to -300 to 0.
                        numin.showdialoglimitedrange("Position", lang.names(101), .position, , , False, True, False, (-300), 0)
                    Case 2 ' steps  
                        ' Steps input is limited to 203 to 2000, with a hint shown in the dialog.
                        numin.showdialoglimitedrange("Steps", lang.names(101), .steps, , "Step in Med and High resol (low=steps-200).", False, False, False, 203, 2000)
                    Case 3
                        frmMenuServiceCalibrationFilterCalib.ShowDialog()
                    Case 4
                        Call viewlinearisation()
                End Select

            End With

            ' Clears the action so a later event starts from a neutral state.
            menus.action = classmenu.menuaction.none

            ' Restore, refresh the value texts from filtertoedit, redraw and restart the timer, in
            ' that order, so the buttons show the edited values under the original menu.
            menus.restorefrom(backupmenus)
            UpdateMenuValues()
            menus.drawbuttons(picQuit, picHome, picMenuItems)
            timerUpdateHeader.Enabled = True
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then


        End If

        ' The Home click sets quittomeasurementdisplay to 255, so a home request also closes this
        ' form; action is forced to quit so it reads the same as a plain quit.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If

    End Sub

    ''' <summary>
    ''' Shows the points for the filter's wavelength in the alist dialog, rebuilding the list on
    ''' each pass. Each pass handles one add, edit or delete. The loop ends only when the list is
    ''' quit, and only then are the points saved.
    ''' </summary>
    Public Sub viewlinearisation()

        Dim linearistionwavelen As classlinearisation.classlinwavelen
        Dim currentitem As classalist.classitem

        linearistionwavelen = modpolarimeter.linearisation.returnlinwavelen(filtertoedit.wavelength)

        Do

            alist.title = "Wavelength " & linearistionwavelen.wavelength.ToString & " nm - Linearisation"
            alist.items.Clear()

            For a As Integer = 0 To linearistionwavelen.points.Count - 1
                ' Each row is "angle / correction" with a forced sign, e.g. angle 1.5 and
                ' correction -0.25 give "+01.500 / -00.250"; zero uses the first section, giving
                ' "+00.000".
                currentitem = New classalist.classitem(linearistionwavelen.points(a).angle.ToString("+00.000;-00.000") & " / " & linearistionwavelen.points(a).correction.ToString("+00.000;-00.000"), 0, 0)
                alist.items.Add(currentitem)
            Next

            ' Adding is offered only while fewer than 11 points exist: at 10 points one more can
            ' be added, and at 11 the option is disabled.
            alist.optAenabled = linearistionwavelen.points.Count < 11
            alist.optAtext = "Add new..."
            alist.optAkey = "N" 'nieuw / new
            alist.optAicon = 21 'New Icon
            alist.optBtext = ""
            alist.optBenabled = False
            ' The cursor returns to the top on every pass, so after an edit the selection does not
            ' stay on the edited row.
            alist.curpos = 0
            alist.topitem = 0

            alist.showoptdialog("", "", False, False)


            If alist.action = classalist.actionresult.selected Or alist.action = classalist.actionresult.optA Then

                ' Add or change existing linearisation point
                If alist.action = classalist.actionresult.optA Then
                    Dim inputanglelinp As Single = 0
                    Dim inputcorrectionlinp As Single = 0
                    Dim newpoint As classlinearisation.classlinwavelen.classlinearistionpoint

                    ' Add new
                    With numin
                        ' Angle and correction are both limited to -90 to 90.
                        .showdialoglimitedrange("New Linearisation Point", "Angle:", inputanglelinp, , , True, True, True, -90, 90)

                        ' The point is added only when both prompts are confirmed; cancelling
                        ' either one discards it.
                        If numin.action = classnumin.actionresults.entered Then
                            inputanglelinp = .value

                            numin.showdialoglimitedrange("New Linearisation Point", "Correction:", inputcorrectionlinp, , , True, True, True, -90, 90)

                            If numin.action = classnumin.actionresults.entered Then
                                inputcorrectionlinp = .value

                                newpoint = New classlinearisation.classlinwavelen.classlinearistionpoint
                                newpoint.angle = inputanglelinp
                                newpoint.correction = inputcorrectionlinp
                                linearistionwavelen.points.Add(newpoint)
                                ' Re-sorts after adding so the list order, and with it the curpos
                                ' index used for edits, matches the stored order.
                                linearistionwavelen.sort()
                            End If
                        End If
                    End With


                Else ' change / offer delete
                    Dim inputanglelinp As Single
                    Dim inputcorrectionlinp As Single

                    ' curpos indexes points directly because the list rows were added in the same
                    ' order as the points.
                    inputanglelinp = linearistionwavelen.points(alist.curpos).angle
                    inputcorrectionlinp = linearistionwavelen.points(alist.curpos).correction

                    With numin

                        ' The range is widened to -999 to 999 so the delete value 999 can be
                        ' typed; any value outside -90 to 90 other than 999 leaves the point
                        ' unchanged.
                        .showdialoglimitedrange("Edit Linearisation Point", "Angle:", inputanglelinp, , "Set angle to 999 to delete point.", True, True, True, -999, 999)
                        ' Clears the delete hint from numin so it does not carry over to later
                        ' prompts.
                        .note = ""

                        If numin.action = classnumin.actionresults.entered Then

                            If .value = 999 Then
                                ' Deletes at once, without asking for confirmation.
                                linearistionwavelen.points.Remove(linearistionwavelen.points(alist.curpos))

                            ElseIf .value >= -90 And .value <= 90 Then
                                inputanglelinp = numin.value

                                .showdialoglimitedrange("Edit Linearisation Point", "Correction:", inputcorrectionlinp, , , True, True, True, -90, 90)

                                If numin.action = classnumin.actionresults.entered Then
                                    inputcorrectionlinp = .value

                                    ' Angle and correction are written only after both prompts are
                                    ' confirmed, so cancelling the correction prompt leaves the
                                    ' point as it was.
                                    linearistionwavelen.points(alist.curpos).angle = inputanglelinp
                                    linearistionwavelen.points(alist.curpos).correction = inputcorrectionlinp
                                    linearistionwavelen.sort()
                                End If
                            End If
                        End If
                    End With
                End If
            End If

        Loop Until alist.action = classalist.actionresult.quit

        ' Edits made during the loop are persisted only here, after the list is quit.
        linearistionwavelen.save(False)

    End Sub

    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        ' Setup menu items
        menus.clear()

        ' Items 0 to 2 show values filled in by UpdateMenuValues; items 3 and 4 only open dialogs
        ' from MenuActions.
        menus.title = "Wavelength " & filtertoedit.wavelength.ToString & " nm - Settings"
        menus.item(0).setup("Wavelength", 1)
        menus.item(1).setup("Position", 1)
        menus.item(2).setup("Steps", 1)
        menus.item(3).setup("Calibration (Zero/Span)", 0)
        menus.item(4).setup("Linearisation", 0)

        ' The count controls how many of the seven picture boxes are visible and the highest digit
        ' key accepted.
        menus.count = 5

        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Called after every selection so the displayed texts follow the edits made to filtertoedit.
    ''' </summary>
    Public Sub UpdateMenuValues()
        menus.item(0).value = filtertoedit.wavelength.ToString & " nm"
        menus.item(1).value = filtertoedit.position.ToString
        menus.item(2).value = filtertoedit.steps.ToString

    End Sub


    ''' <summary>
    ''' Suberotuine executed when this form has been closed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmMenuServiceCalibrationFilter_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops the timer so it does not keep redrawing the header after the form closes.
        timerUpdateHeader.Enabled = False
    End Sub

    ''' <summary>
    ''' Subroutine executed when the form is first loaded
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmMenuServiceCalibrationFilter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.lastkeydownobject = Nothing
        ' Must run before SetupForm, which uses menus.count for visibility and draws the buttons
        ' from menus.
        SetupMenuItems(True)

        Call SetupForm()
    End Sub

    ''' <summary>
    ''' Lays out a 480-wide screen. Items are 76 high and 84 apart, starting at y 94 (94, 178, ...
    ''' 598); the last ends at 674, above the separator at 696. The Tags give the ids the handlers
    ''' test: 0 to 6 for items, -1 for Quit, -2 for Home.
    ''' </summary>
    Public Sub SetupForm()
        Dim i As Integer

        ' Setup quit button
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)
        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        picQuit.Tag = -1
        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2

        ' Setup Header
        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)
        ' Setup menu items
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

        ' Push supported menu options into the list of PictureBoxes
        Me.picMenuItems.Clear()

        Me.picMenuItems.Add(Me.picMenu0)
        Me.picMenuItems.Add(Me.picMenu1)
        Me.picMenuItems.Add(Me.picMenu2)
        Me.picMenuItems.Add(Me.picMenu3)
        Me.picMenuItems.Add(Me.picMenu4)
        Me.picMenuItems.Add(Me.picMenu5)
        Me.picMenuItems.Add(Me.picMenu6)

        ' With a count of 5, picMenu0 to picMenu4 are shown and picMenu5 and picMenu6 are hidden.
        For i = 0 To Me.picMenuItems.Count - 1
            Me.picMenuItems(i).Visible = (i < menus.count)
        Next

        menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems)

        ' Calls the tick handler directly so the header is painted at once instead of after the
        ' first one-second interval.
        Me.timerUpdateHeader_Tick(New Object, New System.EventArgs)
        Me.timerUpdateHeader.Interval = 1000
        Me.timerUpdateHeader.Enabled = True
    End Sub

#Region "Buttons and menus"


    ''' <summary>
    ''' Subroutine to update the Quit button state
    ''' </summary>
    ''' <param name="buttonstate"></param>
    ''' <remarks></remarks>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        ' The state is 2 for pressed from MouseDown and 1 for released from MouseUp; the parameter
        ' hides the form's picQuit field.
        Dim buttonbitmap As New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(buttonbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt) ' annuleren / cancel
        picQuit.Image = buttonbitmap
    End Sub

    ''' <summary>
    ''' Subroutine to update the Home button state
    ''' </summary>
    ''' <param name="buttonstate"></param>
    ''' <remarks></remarks>
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim buttonbitmap As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(buttonbitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt) 'niveau 1
        picHome.Image = buttonbitmap
    End Sub

    ''' <summary>
    ''' Set in MouseDown when a touch on an item's value already ran MenuActions, so the Click that
    ''' follows does not run it a second time.
    ''' </summary>
    Dim noclickevent As Boolean
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        Dim id As Integer

        id = menus.buttonid(sender)

        noclickevent = False

        ' Id 99 is treated as the separator and gets no pressed drawing.
        If id >= 0 And Not id = 99 Then

            ' A touch on the value area acts on MouseDown itself rather than waiting for Click.
            If menus.valuetouched(e.X, e.Y, sender, id) Then
                MenuActions()
                noclickevent = True
            End If

            ' Draws the item pressed (2); MouseUp draws it released (1).
            menus.picMenuUpDown(sender, 2)

        ElseIf id = -1 Then ' Quit
            updateQuitButton(2, Me.picQuit)
        ElseIf id = -2 Then ' Home
            updateHomeButton(2, Me.picHome)
        End If

    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim id As Integer

        id = menus.buttonid(sender)

        If id >= 0 And Not id = 99 Then
            menus.picMenuUpDown(sender, 1)

        ElseIf id = -1 Then ' Quit
            updateQuitButton(1, Me.picQuit)
        ElseIf id = -2 Then ' Home
            updateHomeButton(1, Me.picHome)

        End If
    End Sub

    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQuit.Click, picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picHome.Click
        If Not noclickevent Then

            Dim id As Integer = menus.buttonid(sender)

            If id = -1 Then ' Quit
                menus.action = classmenu.menuaction.quit
            ElseIf id = -2 Then 'quit to home
                menus.action = classmenu.menuaction.quit
                ' Non-zero marks a home request; MenuActions turns it into closing the form.
                menus.quittomeasurementdisplay = 255
            ElseIf id = 99 Then ' Separator
                ' A separator click only resets the cursor, and MenuActions is skipped below.
                menus.curpos = 0
                menus.action = classmenu.menuaction.none
            Else ' Any other option; the ID corresponds to the menu ID
                menus.curpos = id
                menus.action = classmenu.menuaction.selected
            End If

            If Not id = 99 Then
                MenuActions()
            End If
        End If
    End Sub

#End Region

    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        ' Redrawn on every tick, not only when the title changes.
        drawHeader(headerbitmap, menus.title)
        Me.picHeader.Image = headerbitmap
    End Sub

#Region "Keyboard Control Code"

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The handler is attached to the form, so sender is always Me; every repeated KeyDown
        ' before a KeyUp is ignored, and each key acts once per press.
        If Me.lastkeydownobject IsNot sender Then
            Me.lastkeydownobject = sender
        Else
            Exit Sub
        End If

        showcursor = True

        Select Case e.KeyCode

            Case Keys.Escape

                ' Escape only draws Quit pressed here; the quit itself happens on KeyUp.
                updateQuitButton(2, Me.picQuit)

            ' A digit selects item digit-1 but runs nothing yet; KeyUp then runs MenuActions. For
            ' example, '4' sets curpos 3 and its release opens the calibration dialog, while '7'
            ' is ignored when the count is 5.
            Case Keys.D1 To Keys.D9

                ' Get the key number as an integer
                Dim keynm As Integer = e.KeyCode - Keys.D0

                If keynm <= menus.count Then
                    menus.curpos = keynm - 1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If
        End Select
    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim E1 As New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        ' Clears the repeat guard so the next KeyDown is accepted.
        Me.lastkeydownobject = Nothing

        Select Case e.KeyCode

            Case Keys.Escape
                ' Shows Quit pressed, then quits through MenuActions, which sets DialogResult.
                drawmenuiconquitbutton(Me.picQuit, 2, buttoncolouropt, 1, menus.title, ftmenubutton, 20)
                menus.action = classmenu.menuaction.quit
                MenuActions()

            Case Keys.Enter
                ' Execute the current option...
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                ' Execute the current option...
                If ((menus.item(menus.curpos).flags And 2) <> 0) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)

                End If

            Case Keys.Right
                ' Execute the current option...
                If ((menus.item(menus.curpos).flags And 2) <> 0) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If

            Case Keys.Down
                ' Move the pointer down...
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems)

            Case Keys.Up
                ' Same with this one, but in the opposite way...
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems)


            Case Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                ' Get the key number as an integer
                Dim keynm As Integer = e.KeyCode - Keys.D0

                ' Runs the action and cursor set by the matching KeyDown, as long as the current
                ' item's flag bit 4 is clear.
                If keynm <= menus.count And (Not ((menus.item(menus.curpos).flags And 4) <> 0)) Then
                    MenuActions()
                End If

        End Select
    End Sub

#End Region

End Class
