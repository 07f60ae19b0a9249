Imports ADP600.classmenu
Public Class frmMenuSetupRecording
    Dim presetmenuindex As Integer = 58
    Dim backuprecord As New classconfig.classrecord
    Dim keypresseddown As Keys
    ''' <summary>
    ''' Upper bounds 2 and 3 give 3 formats and 4 destinations. UpdateMenuValues indexes these with
    ''' limsformat and limsdest directly, so stored values must stay within 0..2 and 0..3.
    ''' </summary>
    Dim valuesLIMSFormat(2) As String
    Dim valuesLIMSDest(3) As String
    Dim lastkeydownobject As Object = Nothing

    ''' <summary>
    ''' Runs the pending menus.action for menus.curpos. Click, touch, keys and idle exit all call
    ''' it. Timers are off while it runs and are restarted only if the screen stays open.
    ''' </summary>
    Private Sub MenuActions()
        Dim backupmenus As New classmenu
        Dim intvalue As Integer
        'Disable time out timer & screen capture timer
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        'Allow key press actions again
        lastkeydownobject = Nothing


        'Backup menus to preserve lastdirectionpressed setting
        globals.menus.backupto(backupmenus)

        If menus.item(menus.curpos).flags And menuitemflaginvisible Then
            'Skip over the non selectable item
        Else
            If menus.action And menuaction.selected Then
                'Menu item selected:
                Select Case menus.curpos
                    'Call function to ask for numeric value
                    'Or select item from list

                    Case 0
                        alist.autolist(config.record.mode, menus.item(menus.curpos).name, 58, 5)

                    Case 1
                        selectprinter(config.record.printer, config.record.printeripaddress, menus.item(menus.curpos).name)

                    Case 2
                        'Lims format selection

                        Do
                            alist.title = lang.names(350)
                            alist.optAsetup(lang.names(409), 7, "S", True)
                            alist.optBsetup("", 0, "", False)
                            ' Preselects the stored format in the list.
                            alist.curpos = config.record.limsformat
                            alist.topitem = 0
                            alist.items.Clear()
                            ' List position equals the format index, so alist.curpos maps straight
                            ' to limsformat: 0 none, 1 and 2 the two formats.
                            For intvalue = 0 To valuesLIMSFormat.Count - 1
                                alist.items.Add(New classalist.classitem(valuesLIMSFormat(intvalue), buttoncolouropt, 17))
                            Next
                            alist.showoptdialog("", "", True, False)

                            If alist.action = classalist.actionresult.selected Then
                                ' The format is stored before a destination is picked. Leaving the
                                ' destination list keeps the new format with the old destination
                                ' and redraws the format list.
                                config.record.limsformat = alist.curpos
                                If config.record.limsformat > 0 Then
                                    alist.autolistfromarray(config.record.limsdest, lang.names(351), valuesLIMSDest, False, True)
                                    If alist.action = classalist.actionresult.selected Then
                                        'If select then exit back to measurement display
                                        menus.action = menuaction.quit
                                    Else
                                        'If quit lims dest then stay in format menu
                                        'Just leave whilst loop to redraw format menu
                                    End If
                                Else
                                    'If none selected then quit
                                    menus.action = menuaction.quit
                                End If
                            ElseIf alist.action = classalist.actionresult.optA Then
                                'Show CSV configuration
                                frmMenuSetupRecordingCSV.ShowDialog()
                                'Stay in format list after config csv
                                menus.action = menuaction.none
                            ElseIf alist.action = classalist.actionresult.quit Then
                                'If quit then quit
                                menus.action = menuaction.quit
                            End If
                        Loop Until menus.action = menuaction.quit Or menus.quittomeasurementdisplay <> 0

                    Case 3
                        alist.autolist(config.record.recordafterread, menus.item(menus.curpos).name, 2, 2)

                    Case 4
                        frmMenuSetupRecordingTrace.ShowDialog()

                    Case 5
                        frmMenuSetupRecordingPorts.ShowDialog()

                End Select
                ' Any quit set inside case 2 only ends that loop. Clearing the action here keeps
                ' this screen open unless quittomeasurementdisplay was set, for example by Home.
                menus.action = menuaction.none


            ElseIf menus.action And (menuaction.left + menuaction.right + menuaction.showhelp) Then
                'Left / Right toggles:
                Select Case menus.curpos
                    Case 0
                        ' Toggle ranges must match the text offsets in UpdateMenuValues. For
                        ' example, mode 0..4 reads lang.values(58..62) and printer 0..3 reads
                        ' lang.values(115..118).
                        menus.togglesetting(config.record.mode, 0, 4, menus.action)

                    Case 1
                        menus.togglesetting(config.record.printer, 0, 3, menus.action)

                    Case 3
                        menus.togglesetting(config.record.recordafterread, 0, 1, menus.action)

                End Select
                menus.action = menuaction.none
            End If
        End If

        If menus.action And menuaction.dma Then
        ElseIf ((menus.action And menuaction.quit) <> 0) Or menus.quittomeasurementdisplay Then
            'If record & auto submit selected
            'Make sure an output setting is set
            If (config.record.mode <> recordmodes.manual) And (config.record.mode <> recordmodes.automatic) And _
                config.record.printer = 0 And config.record.limsformat = 0 Then
                msgpopup.showdialog(lang.titles(57), lang.dialogs(381), lang.keyrefs(16), 1, False, False, False, False, False, True)
                ' Clearing quittomeasurementdisplay also cancels a Home press or idle exit, so the
                ' screen stays on the settings after the warning.
                menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no
            ElseIf (config.record.mode = recordmodes.periodic_short Or config.record.mode = recordmodes.periodic) And config.record.printer = 0 Then
                'If not record on demond and autosubmit selected
                'Make sure an output is enabled
                msgpopup.showdialog(lang.titles(57), lang.dialogs(381), lang.keyrefs(16), 1, False, False, False, False, False, True)
                menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no
            Else
                ' Compares against the snapshot taken at load, so toggling a value and back again
                ' leaves nothing saved or logged.
                If config.record.different(backuprecord) Then
                    'If mode changed then clear record
                    If config.record.mode <> backuprecord.mode Then
                        ' Only a mode change zeroes the stats count. Printer, LIMS or
                        ' record-after-read changes alone leave it.
                        optics.statresults.count = 0
                    End If
                    config.record.save()
                    syslog.add(classsyslog.types.general, "Record settings changed.")
                End If
                menus.action = menuaction.quit
                ' Setting DialogResult closes the modal form. Cancel is returned whether or not
                ' anything was saved.
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        End If

        'Redraw menu
        If menus.action <> menuaction.quit Then
            ' Puts back the shared menus state captured at entry before redrawing. Nested lists
            ' and dialogs run in between.
            globals.menus.restorefrom(backupmenus)
            UpdateMenuValues()
            globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)
            'Enable time out timer & screen capture timer
            timerUpdateHeader.Enabled = True
            'Start disconnect timer
            globals.menus.kickIdleExit(timerIdleExit)
        End If

    End Sub
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        menus.presetmenu(presetmenuindex, init)
        menus.title = lang.titles(57)
        With menus
            .item(2).setup(lang.names(350), 1, "", 0)
            .item(4).setup(lang.names(34), 0, "", 0)
            .item(5).setup(lang.names(302), 0, "", 0)

            ' Six rows, matching cases 0..5 in MenuActions. SetupForm hides picMenu6 because its
            ' index is not below count.
            .count = 6
        End With

        UpdateMenuValues()
    End Sub
    Public Sub UpdateMenuValues()
        With menus
            'Form title menu values
            .item(0).value = lang.values(58 + config.record.mode)
            ' Example: printer 2 shows lang.values(117), and recordafterread 1 shows
            ' lang.values(3).
            .item(1).value = lang.values(115 + config.record.printer)
            If config.record.limsformat > 0 Then
                ' Example: limsformat 2, limsdest 3 gives valuesLIMSFormat(2) & " -> " &
                ' valuesLIMSDest(3).
                .item(2).value = valuesLIMSFormat(config.record.limsformat) & " -> " & valuesLIMSDest(config.record.limsdest)
            Else
                .item(2).value = lang.values(7)
            End If
            .item(3).value = lang.values(2 + config.record.recordafterread)

            'Grey out options
            If config.record.mode = recordmodes.manual Then
                'If manual disable printer, submit
                .item(1).flags = .item(1).flags Or menuitemflaginvisible
                .item(2).flags = .item(2).flags Or menuitemflaginvisible
                .item(3).flags = .item(3).flags Or menuitemflaginvisible

                .item(4).flags = .item(4).flags Or menuitemflaginvisible
            Else
                .item(1).flags = .item(1).flags And Not menuitemflaginvisible
                .item(2).flags = .item(2).flags And Not menuitemflaginvisible
                .item(3).flags = .item(3).flags And Not menuitemflaginvisible

                .item(4).flags = .item(4).flags And Not menuitemflaginvisible
            End If
            ' This must follow the clear-all branch above. Otherwise that branch would unhide the
            ' printer or LIMS row again. Ports (item 5) is never hidden.
            If config.record.mode = recordmodes.automatic Then
                'If auto printout disable printer selection
                .item(1).flags = .item(1).flags Or menuitemflaginvisible
            ElseIf config.record.mode = recordmodes.periodic Or config.record.mode = recordmodes.periodic_short Then
                'If auto submit disable no output selection
                .item(2).flags = .item(2).flags Or menuitemflaginvisible
            End If

        End With
    End Sub
#Region " screen items "
    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer

    Dim picMenuItems As New List(Of PictureBox)

    Dim backupmenus As New classmenu

    ''' <summary>
    ''' Same size as picHeader, so the header image fills it exactly.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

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

#Region " picturebox stuff "

    ''' <summary>
    ''' Stops both timers so an idle tick cannot simulate a Home click on a closing form.
    ''' </summary>
    Private Sub frmMenuSetupRecording_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'Disable time out timer & screen capture timer
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub
    Private Sub frmMenuSetupRecording_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Store values for quitting tosaved values
        config.record.copycontents(backuprecord)
        lastkeydownobject = Nothing

        'Setup LIMS name list values
        valuesLIMSFormat(0) = lang.values(7)
        valuesLIMSFormat(1) = lang.values(173)
        valuesLIMSFormat(2) = lang.values(172)
        valuesLIMSDest(0) = lang.values(116)
        valuesLIMSDest(1) = lang.values(119)
        valuesLIMSDest(2) = lang.values(158)
        valuesLIMSDest(3) = lang.values(174)

        'Setup menu settings
        SetupMenuItems(True)

        'Setup form layout
        SetupForm()

        ' Start disconnect timer
        menus.setupIdleExit(timerIdleExit, 0)

    End Sub
    Sub SetupForm()
        Dim intvalue As Integer

        'Position menu widgets
        picSeparator.Location = New Point(0, 696) : picSeparator.Size = New Size(480, 4)
        ' Quit and Home carry -1 and -2, the ids the click handlers test for.
        picQuit.Location = New Point(16, 708) : picQuit.Size = New Size(216, 76) : picQuit.Tag = -1
        picHome.Location = New Point(248, 708) : picHome.Size = New Size(216, 76) : picHome.Tag = -2
        picHeader.Location = New Point(0, 0) : picHeader.Size = New Size(480, 78)

        ' Rows sit 84 pixels apart: 76 high plus an 8 pixel gap, starting at y 94.
        picMenu0.Location = New Point(16, 94) : picMenu0.Size = New Size(448, 76) : picMenu0.Tag = 0
        picMenu1.Location = New Point(16, 178) : picMenu1.Size = New Size(448, 76) : picMenu1.Tag = 1
        picMenu2.Location = New Point(16, 262) : picMenu2.Size = New Size(448, 76) : picMenu2.Tag = 2
        picMenu3.Location = New Point(16, 346) : picMenu3.Size = New Size(448, 76) : picMenu3.Tag = 3
        picMenu4.Location = New Point(16, 430) : picMenu4.Size = New Size(448, 76) : picMenu4.Tag = 4
        picMenu5.Location = New Point(16, 514) : picMenu5.Size = New Size(448, 76) : picMenu5.Tag = 5
        picMenu6.Location = New Point(16, 598) : picMenu6.Size = New Size(448, 76) : picMenu6.Tag = 6

        'Add items to form
        Me.Controls.Add(picHeader)
        Me.Controls.Add(picMenu0) : Me.Controls.Add(picMenu1) : Me.Controls.Add(picMenu2)
        Me.Controls.Add(picMenu3) : Me.Controls.Add(picMenu4) : Me.Controls.Add(picMenu5)
        Me.Controls.Add(picMenu6)
        Me.Controls.Add(picSeparator) : Me.Controls.Add(picQuit) : Me.Controls.Add(picHome)

        'Apply system colours
        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        'Read menu struture & Setup screen accordingly--------------
        With menus
            'Pointer to "real" items
            picMenuItems.Clear()
            picMenuItems.Add(picMenu0) : picMenuItems.Add(picMenu1) : picMenuItems.Add(picMenu2)
            picMenuItems.Add(picMenu3) : picMenuItems.Add(picMenu4) : picMenuItems.Add(picMenu5)
            picMenuItems.Add(picMenu6)

            For intvalue = 0 To picMenuItems.Count - 1
                picMenuItems(intvalue).Visible = intvalue < .count
            Next

            .drawbuttons(picQuit, picHome, picMenuItems, 0)
        End With

        'Show title, Quit & Home button
        timerUpdateHeader_Tick(New Object, New EventArgs)

        'Setup time out timer & screen capture timer
        timerUpdateHeader.Interval = 1000 : timerUpdateHeader.Enabled = True

    End Sub

    ''' <summary>
    ''' buttonstate 2 draws the pressed image and 1 the released one, as the mouse handlers use
    ''' them.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        'Draws the quit button
        'Creates a bitmap field the same size as the button
        Dim buttonimage As New Bitmap(picQuit.Width, picQuit.Height)

        'Draw button border & fill
        drawiconbutton(buttonimage, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        menus.showimage(picQuit, buttonimage)

    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        'Draws the home button
        'Creates a bitmap field the same size as the button
        Dim buttonimage As New Bitmap(picHome.Width, picHome.Height)

        'Draw button border & fill
        drawiconbutton(buttonimage, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        menus.showimage(picHome, buttonimage)

    End Sub
    ''' <summary>
    ''' Set when MouseDown has already run MenuActions for a touch on the value area, so the Click
    ''' that follows does not run it a second time.
    ''' </summary>
    Dim noclickevent As Boolean

    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown, picQuit.MouseDown, _
                picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown
        Dim buttonid As Integer

        buttonid = menus.buttonid(sender)

        'Reset idle time out
        menus.kickIdleExit(timerIdleExit)

        noclickevent = False

        If buttonid >= 0 And buttonid <> 99 Then
            'Normal menu item selected
            If menus.valuetouched(e.X, e.Y, sender, buttonid) Then
                MenuActions()
                noclickevent = True
            End If
            'Redraw button down
            menus.picMenuUpDown(sender, 2)
        ElseIf buttonid = -1 Then
            'Quit pressed:
            'redraw picbox with graphic
            updateQuitButton(2, picQuit)
        ElseIf buttonid = -2 Then
            'Home pressed:
            'redraw picbox with graphic
            updateHomeButton(2, picHome)
        End If

    End Sub
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles picHome.MouseUp, picQuit.MouseUp, picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp
        Dim buttonid As Integer

        buttonid = menus.buttonid(sender)

        'Disable idle time out:
        timerIdleExit.Enabled = False

        If buttonid >= 0 And buttonid <> 99 Then
            'Normal menu item selected
            'Redraw button up
            menus.picMenuUpDown(sender, 1)

            ' Start idle exit timer:
            menus.kickIdleExit(timerIdleExit)

        ElseIf buttonid = -1 Then
            'Quit released:
            'redraw picbox with graphic
            updateQuitButton(1, picQuit)

        ElseIf buttonid = -2 Then
            'Home released:
            'redraw picbox with graphic
            updateHomeButton(1, picHome)
        End If

    End Sub
    ''' <summary>
    ''' Id 99 resets to row 0 and never runs MenuActions.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHome.Click, picQuit.Click, _
    picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click
        Dim buttonid As Integer
        If noclickevent = True Then Exit Sub
        buttonid = menus.buttonid(sender)

        If buttonid = -1 Then
            'Quit selected:
            menus.action = menuaction.quit
        ElseIf buttonid = -2 Then
            'Home selected:
            menus.action = menuaction.quit
            ' The homepress bit makes the quit check in MenuActions fire and asks callers to
            ' return to the measurement display.
            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        ElseIf buttonid <> 99 Then
            'Menu item selected:
            menus.curpos = buttonid
            menus.action = menuaction.selected
        Else
            'Do nothing
            menus.curpos = 0
            menus.action = menuaction.none
        End If

        If buttonid <> 99 Then
            MenuActions()
        End If
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick

        'Draw form title showing current menu name 

        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap


    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Auto-repeat sends KeyDown again without KeyUp. Ignoring repeats until KeyUp clears this
        ' field makes a held key act once.
        If lastkeydownobject Is sender Then Exit Sub
        lastkeydownobject = sender

        timerIdleExit.Enabled = False
        showcursor = True

        keypresseddown = e.KeyCode

        Select Case e.KeyCode
            Case Keys.Escape
                'Show quit picbox down image
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If

            Case Keys.D1 To Keys.D9
                'Select menu item:
                If (e.KeyCode - 48) <= menus.count Then 'minus 48 converts from keys to values
                    menus.curpos = e.KeyCode - 49 'minus 49 sets 1 = item 0 etc...
                    menus.action = classmenu.menuaction.selected
                    'Draw the menu item all selected coloured
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Else
                 '(hint: menu.action will be set once key is up)
        End Select

        'Kick idle timer (if menu not quit)
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim menumouseeventargs As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        'Allow next key stroke
        lastkeydownobject = Nothing

        'Kick idle timer
        menus.kickIdleExit(timerIdleExit)

        'If key up event doesnt corespond to key down event then
        'then a key has just closed this menu so exit sub
        If e.KeyCode <> keypresseddown Then Exit Sub

        Select Case e.KeyCode
            Case Keys.Escape
                'Home selected
                If e.Shift Then
                    picMenuItems_Click(picHome, Nothing)
                Else
                    'Quit selected
                    picMenuItems_Click(picQuit, Nothing)
                End If

            Case Keys.Enter
                'Enter pressed - Record selected:
                If (menus.item(menus.curpos).flags And menuitemflaginvisible) = 0 Then
                    'Enter:
                    menus.action = menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                    ' Only rows with bit 2 set in their flags react to Left and Right, and never
                    ' while hidden.
                    If (menus.item(menus.curpos).flags And 2) <> 0 And _
                        (menus.item(menus.curpos).flags And menuitemflaginvisible) = 0 Then
                        menus.action = menuaction.left
                        MenuActions()
                        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                    End If

            Case Keys.Right
                    If (menus.item(menus.curpos).flags And 2) <> 0 And _
                        (menus.item(menus.curpos).flags And menuitemflaginvisible) = 0 Then
                        menus.action = menuaction.right
                        MenuActions()
                        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                    End If

            Case Keys.Down
                    '(returns menu.action)
                    menus.Menu_Down()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.Up
                    '(returns menu.action)
                    menus.Menu_Up()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            ' Runs on release what KeyDown selected, so the action happens once per press.
            Case Keys.D0 To Keys.D9
                    'Process numbers:
                    If (e.KeyCode - 48) <= menus.count Then
                        If (menus.item(menus.curpos).flags And menuitemflaginvisible) = 0 Then
                            MenuActions()
                        End If
                    End If
            Case Else
                'Other key has been pressed which is not implemented..

        End Select

    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick

        'End this menu if no keys have been pressed:

        menus.actionIdleExit(timerIdleExit)

        ' Cleared so the simulated Home click below is never skipped by a leftover touch flag.
        noclickevent = False
        ' Exits as if Home were pressed, so the same output check and save happen as on a manual
        ' exit.
        picMenuItems_Click(picHome, Nothing)

    End Sub

#End Region

End Class
