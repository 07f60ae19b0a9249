' Runs a touch-screen service settings menu of nine rows, seven shown at a time, drawn into
' picture boxes with a quit button, a home button, up and down buttons and a draggable scrollbar.
' Taps, key presses and held buttons all set menus.action and menus.curpos and then call
' MenuActions, which opens the list, number or message dialogs that edit config.service, digipol
' and instrument values, then restores and redraws the menu. The shared global menus object
' carries the cursor, the scroll position and the row count between the handlers. The noclickevent
' flag stops a Click or key release from running an action a second time after a press has already
' run it or a hold has timed out. Holding rows or typing digits can build a four-character
' sequence that opens the instrument details dialog, and choosing a preset can rewrite a group of
' settings, record an inspection sheet and end the application.
Imports System.ComponentModel

Partial Public Class frmMenuServiceSettings

    ''' <summary>
    ''' The four-character sequence that opens the instrument details dialog when it is entered with
    ''' digit keys or with held rows.
    ''' </summary>
    Private Const HIDDENMENUPASSWORD As String = "9418"
    ''' <summary>
    ''' Characters gathered so far. It is trimmed to the last four and emptied after a mismatch,
    ''' after a menu selection, or when any key other than a digit is released.
    ''' </summary>
    Private hiddenmenuentered As String = ""
    ''' <summary>
    ''' Set by the 9 key. While it is set, digit keys add to hiddenmenuentered instead of selecting
    ''' rows.
    ''' </summary>
    Private hiddenmenuswitch As Boolean = False
    ''' <summary>
    ''' Its interval is set to 2000 ms in Load. A tick means the press lasted that long and is
    ''' treated as a hold instead of a tap.
    ''' </summary>
    Private WithEvents timerButtonHeld As New Timer
    ''' <summary>
    ''' The row or button under the current press, so the held timer knows which control to release
    ''' and which tag to read.
    ''' </summary>
    Private buttonheldobject As Object
    ''' <summary>
    ''' KeyDown is handled at form level, so the sender is always the form. Keeping it here ignores
    ''' auto-repeat KeyDowns until KeyUp clears the field.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Indexed by the 0 to 2 value that checkpresetsetup returns and setpresetsetup takes.
    ''' </summary>
    Private setupnames As String() = {"pre-calibration", "packing cond.", "unknown"}
    Const PRESETSETUP_PRECALIB As Byte = 0
    Const PRESETSETUP_PACKING As Byte = 1
    Const PRESETSETUP_UNKNOWN As Byte = 2


    ''' <summary>
    ''' Set when a press or key has already run the action, or when the held timer has fired, so the
    ''' next Click or digit release does nothing.
    ''' </summary>
    Private noclickevent As Boolean

    ''' <summary>
    ''' Redraws the header every second. It is stopped while MenuActions runs its dialogs and when
    ''' the form closes.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer

    ' Menu layout parameters
    Private picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Snapshot of menus taken before each action and restored afterwards, so the menu returns to
    ''' the state it had before any dialog ran.
    ''' </summary>
    Private backupmenus As New classmenu
    Private headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Tags are set in SetupForm: -1 quit, -2 home, 0 to 6 the row pictures, -3 up, -4 down, -5
    ''' scrollbar.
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
    ''' Created in SetupForm at the scrollbar's size. The drawing and hit-test methods below read
    ''' its height, so SetupForm must run before them.
    ''' </summary>
    Private bmscrollbar As Bitmap
    Private scrolldrag As Boolean = False
    ''' <summary>
    ''' Distance from the top of the handle to where the pointer grabbed it, so dragging does not
    ''' make the handle jump under the pointer.
    ''' </summary>
    Private scrolldragholdpos As Integer



    ''' <summary>
    ''' Acts on whatever menus.action and menus.curpos the mouse, key or timer handlers set.
    ''' Clearing lastkeydownobject lets the first key after a dialog be handled.
    ''' </summary>
    Private Sub MenuActions()
        Dim i As Integer
        Dim presetnow As Byte

        timerUpdateHeader.Enabled = False
        lastkeydownobject = Nothing


        menus.backupto(backupmenus)


        With menus

            ' Rows 6 and 7 are spare and do nothing when selected.
            If .action = classmenu.menuaction.selected Then
                Select Case .curpos
                    Case 0
                        ' The current preset is preselected in the list. It is applied only when
                        ' the list ends with a selection, and choosing "unknown" (2) only makes
                        ' setpresetsetup save the current values.
                        presetnow = checkpresetsetup()
                        alist.autolistfromarray(presetnow, .item(.curpos).name, setupnames, False, True)
                        If alist.action = classalist.actionresult.selected Then
                            Call setpresetsetup(presetnow)
                        End If
                    Case 1
                        alist.autolist(config.service.autocalib, .item(.curpos).name, 0, 2)
                    Case 2
                        alist.autolist(config.service.setupwizard, .item(.curpos).name, 0, 2)
                    Case 3
                        ' The new value is edited in a copy, so a declined confirmation can fall
                        ' back to 0 before it is written. Only switching the lock on asks for
                        ' confirmation.
                        Dim tmplock As Byte = config.service.startuplock
                        alist.autolist(tmplock, .item(.curpos).name, 0, 2)
                        If tmplock = 1 Then
                            ' Any answer other than 1, the first of the "Yes,No" buttons, leaves
                            ' the lock off.
                            If msgpopup.showdialog(.item(.curpos).name, "Are you sure you want to turn ON the STARTUP LOCK?" & vbNewLine & vbNewLine & "If enabled, a keycode will be required to unlock the instrument.", "Yes,No", 6, False, False, False, False, False, True) <> 1 Then
                                tmplock = 0
                            End If
                        End If
                        config.service.startuplock = tmplock
                    Case 4
                        MiscellaneosSettings()
                    Case 5
                        MeasurementSettings()
                    Case 8
                        ' Row 8 only opens instrument details for a factory engineer. For anyone
                        ' else it is the "Spare 9" row and does nothing.
                        If users.factoryengineerloggedin = True Then
                            frmMenuServiceSettingsInstr.ShowDialog()
                        End If
                End Select
                .action = classmenu.menuaction.none
                ' A completed selection abandons any partly entered sequence.
                hiddenmenuentered = ""

            ' Left and right have no per-row effect on this menu and are only cleared.
            ElseIf .action = classmenu.menuaction.left Or .action = classmenu.menuaction.right Then

                i = .curpos

                .action = classmenu.menuaction.none
            End If

            ' Quit and home both end here. Home sets quittomeasurementdisplay in the Click
            ' handler. Service settings are saved, and switching autocalib off also clears
            ' optics.autozero.
            If .action = classmenu.menuaction.quit Or .quittomeasurementdisplay <> 0 Then
                config.service.save()
                If config.service.autocalib = 0 Then
                    optics.autozero = 0
                End If
                ' Forcing quit makes the redraw block below skip, and the Abort result closes this
                ' modal form.
                .action = classmenu.menuaction.quit
                Me.DialogResult = DialogResult.Abort    'Set parent form exit dialog result
            End If

            If .action <> classmenu.menuaction.quit Then


                .action = classmenu.menuaction.none

                Call .restorefrom(backupmenus)

                ' SetupMenuItems sets toppos and curpos back to 0 after the restore, so the list
                ' is redrawn from the top after every action.
                Call SetupMenuItems()
                Call .drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, menus.toppos)

                updateScrollbar(1)
                timerUpdateHeader_Tick(Nothing, Nothing)
                timerUpdateHeader.Enabled = True

            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds a list whose entry 0 is "Next Setting..." followed by count labels from lang.values
    ''' starting at valuepos. Entry n stands for value n-1. For example, variable 1 preselects entry
    ''' 2, and choosing entry 1 writes 0. Choosing entry 0 leaves the value unchanged, so it moves
    ''' on without editing.
    ''' </summary>
    Private Sub autolistspecial(ByRef variable As Byte, ByVal intitle As String, ByVal valuepos As Integer, ByVal count As Integer)

        Dim i As Integer
        Dim presetitems(count) As String
        With alist

            ' Clearing action first means the callers' chains continue only when the dialog leaves
            ' it at selected.
            .action = classalist.actionresult.none
            .items.Clear()
            .items.Add(New classalist.classitem("Next Setting...", 2, 0))
            For i = 0 To count - 1
                .items.Add(New classalist.classitem(lang.values(valuepos + i), buttoncolouropt, 17))
            Next

            .title = intitle
            .curpos = variable + 1
            .allowhold = False
            .showprevcurpos = True
            ' Only an OK result writes back through the ByRef argument. Any other result keeps the
            ' old value.
            If frm_UIListDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If .curpos > 0 Then
                    variable = .curpos - 1
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' A chain of prompts in which each step runs only if the step before ended with a selection,
    ''' so the first cancel skips everything after it. Service values changed here stay in memory
    ''' until the save at the end or the save MenuActions makes on quitting.
    ''' </summary>
    Private Sub MiscellaneosSettings()

        Dim setb As Byte
        ' The first two prompts use the label pair at lang.values(0), and the rest use the pair at
        ' lang.values(2).
        autolistspecial(config.service.disablesetupwhenreading, "Disable Setup When Reading", 0, 2)
        If alist.action = classalist.actionresult.selected Then
            autolistspecial(config.service.activesyncenabled, "Active Sync USB", 0, 2)
            ' Runs right after the Active Sync step, so the registry follows the chosen value
            ' before the chain goes on.
            config.service.activesyncenableupdateregistry()
        End If
        If alist.action = classalist.actionresult.selected Then
            autolistspecial(config.service.recordrawdata, "Record Raw Data", 2, 2)
        End If
        If alist.action = classalist.actionresult.selected Then
            autolistspecial(config.service.recordtempdata, "Record Temp Data", 2, 2)
        End If
        If alist.action = classalist.actionresult.selected Then
            autolistspecial(config.service.networkcomms, "Network Comms", 2, 2)
        End If
        If alist.action = classalist.actionresult.selected Then
            autolistspecial(config.service.homeonwavelenchange, "Home On Wave. Change", 2, 2)
        End If
        If alist.action = classalist.actionresult.selected Then
            ' The old value is kept so instrument.save runs only when the setting really changed.
            setb = instrument.useunscaledrange
            autolistspecial(instrument.useunscaledrange, "Use Unscaled Range", 2, 2)
            If instrument.useunscaledrange <> setb Then
                instrument.save()
            End If
        End If
        If alist.action = classalist.actionresult.selected Then
            autolistspecial(config.read.recurrence, "Continuous Reading Mode", 2, 2)
            ' Continuous reading mode belongs to config.read, so it is saved separately from the
            ' service settings.
            config.read.save()
        End If
        If alist.action = classalist.actionresult.selected Then
            ' The lamp timings chain on numin.action instead. When the list chain stopped, action
            ' is forced to quit so none of the number prompts appear, whatever an earlier numin
            ' use left behind.
            numin.showdialog(menus.item(menus.curpos).name, "Lamp off secs:", config.service.lampidleoffsecs, 128, "", False, False, False)
        Else
            numin.action = classnumin.actionresults.quit
        End If
        If numin.action = classnumin.actionresults.entered Then
            config.service.lampidleoffsecs = numin.value
            numin.showdialog(menus.item(menus.curpos).name, "Lamp warm up:", config.service.lamponwarmupvissecs, 128, "In seconds", False, False, False)
            ' The note passed for this prompt is cleared so it does not carry into a later numin
            ' use.
            numin.note = ""
        End If
        If numin.action = classnumin.actionresults.entered Then
            config.service.lamponwarmupvissecs = numin.value
            numin.showdialog(menus.item(menus.curpos).name, "Lamp UV warm up:", config.service.lamponwarmupuvsecs, 128, "In seconds", False, False, False)
            numin.note = ""
        End If
        If numin.action = classnumin.actionresults.entered Then
            config.service.lamponwarmupuvsecs = numin.value
            ' Reached only when all three lamp timings were entered. Each value was already
            ' written to config.service as it was accepted.
            config.service.save()
        End If

    End Sub

    ''' <summary>
    ''' Steps through seven numeric digipol settings, each nested inside the OK of the one before.
    ''' Each accepted value is written straight away, and the first non-OK ends the chain.
    ''' </summary>
    Private Sub MeasurementSettings()

        Dim hasreturnedok As Boolean

        Const tmenuname As String = "Measurement Settings"
        hasreturnedok = True

        If hasreturnedok = True Then
            If numin.showdialog(tmenuname, "Step Averaging:", digipol.measset_stepavg, 128, "", False, False, False) = Windows.Forms.DialogResult.OK Then
                digipol.measset_stepavg = numin.value

                If numin.showdialog(tmenuname, "Anti CW Block:", digipol.measset_acwblock, 128, "", False, False, False) = Windows.Forms.DialogResult.OK Then
                    hasreturnedok = True
                    digipol.measset_acwblock = numin.value

                    If numin.showdialog(tmenuname, "CW Block:", digipol.measset_cwblock, 128, "", False, False, False) = Windows.Forms.DialogResult.OK Then
                        hasreturnedok = True
                        digipol.measset_cwblock = numin.value

                        If numin.showdialog(tmenuname, "Backlash:", digipol.measset_backlash, 128, "", False, False, False) = Windows.Forms.DialogResult.OK Then
                            hasreturnedok = True
                            digipol.measset_backlash = numin.value

                            ' Motor phase is the only prompt given a range, passing 3000 and 6000
                            ' along with the default shown in its note.
                            If numin.showdialoglimitedrange(tmenuname, "Motor Phase Pol:", digipol.motorphasepol, 128, "Default value is 3000.", False, False, False, 3000, 6000, False) = Windows.Forms.DialogResult.OK Then
                                hasreturnedok = True
                                digipol.motorphasepol = numin.value

                                If numin.showdialog(tmenuname, "Motor Phase Filter:", digipol.motorpulsefilter, 128, "", False, False, False) = Windows.Forms.DialogResult.OK Then
                                    hasreturnedok = True
                                    digipol.motorpulsefilter = numin.value

                                    If numin.showdialog(tmenuname, "Read Algorithm:", digipol.readingalgorithm, 128, "0=find min calc both dir, 1=polyfit", False, False, False) = Windows.Forms.DialogResult.OK Then
                                        hasreturnedok = True
                                        digipol.readingalgorithm = numin.value
                                    End If
                                    ' The note given for the read algorithm prompt is cleared
                                    ' after it.
                                    numin.note = ""


                                End If

                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Runs however far the chain got, even after an immediate cancel, so values already
        ' accepted are saved and the motor phase pulse is applied again.
        digipol.save()
        digipol.SetMotorPhasePulse()

    End Sub

    ''' <summary>
    ''' Rebuilds all nine rows and moves the cursor and scroll position back to the top. Row 8's
    ''' label depends on who is logged in, and MenuActions checks the same login before acting on
    ''' that row.
    ''' </summary>
    Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        With menus


            .title = "Service Settings"


            .item(0).setup("Preset Setup", 1, "", 0)
            .item(1).setup("Autocalib", 1, "", 0)
            .item(2).setup("Setup Wizard", 1, "tbc", 0)
            .item(3).setup("Startup Lock", 1, "tbc", 0)
            .item(4).setup("Miscellaneous", 0, "", 0)
            .item(5).setup("Measurement Settings", 0, "", 0)
            .item(6).setup("Spare 7", 0, "", 0)
            .item(7).setup("Spare 8", 0, "", 0)

            If users.factoryengineerloggedin = True Then
                .item(8).setup("*** Instrument Details ***", 0, "", 0)
            Else
                .item(8).setup("Spare 9", 0, "", 0)
            End If

            ' A count of 9 is above the seven visible rows, so arrangeMenuObjects shows the scroll
            ' controls and narrows the rows.
            .count = 9
            .toppos = 0
            .curpos = 0

            Call UpdateMenuValues()

        End With

    End Sub

    ''' <summary>
    ''' Only rows 0 to 3 show a value. Rows 1 to 3 index lang.values directly with their stored 0, 1
    ''' or 2 setting.
    ''' </summary>
    Public Sub UpdateMenuValues()
        With menus

            ' checkpresetsetup returns only 0, 1 or 2, which stays inside setupnames.
            .item(0).value = Me.setupnames(checkpresetsetup())

            .item(1).value = lang.values(config.service.autocalib)
            .item(2).value = lang.values(config.service.setupwizard)
            .item(3).value = lang.values(config.service.startuplock)

        End With
    End Sub

    Private Sub frmMenuServiceSettings_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops header redraws once the form is closing.
        timerUpdateHeader.Enabled = False
    End Sub

    ''' <summary>
    ''' SetupMenuItems must run before SetupForm, because arrangeMenuObjects and the scrollbar
    ''' drawing read menus.count.
    ''' </summary>
    Private Sub frmMenuServiceSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        hiddenmenuentered = ""
        timerButtonHeld.Interval = 2000
        lastkeydownobject = Nothing
        Me.SetupMenuItems(True)
        Call SetupForm()
    End Sub

    ''' <summary>
    ''' Places every control on a 480-pixel-wide layout. The header fills y 0 to 78, and row n sits
    ''' at y = 94 + 84n, so row 6 is at 598 and ends at 674. The separator is at 696 and quit and
    ''' home at 708. The up and down buttons line up with rows 0 and 6, and the scrollbar fills y
    ''' 176 to 590 between them.
    ''' </summary>
    Sub SetupForm()

        With Me

            ' Set component properties
            With picSeparator
                .Location = New Point(0, 696)
                .Size = New Size(480, 4)
            End With
            With picQuit
                .Location = New Point(16, 708)
                .Size = New Size(216, 76)
                .Tag = -1
            End With
            With picHome
                .Location = New Point(248, 708)
                .Size = New Size(216, 76)
                .Tag = -2
            End With
            With picHeader
                .Location = New Point(0, 0)
                .Size = New Size(480, 78)
            End With
            With picMenu0
                .Location = New Point(16, 94)
                .Size = New Size(448, 76)
                .Tag = 0
            End With
            With picMenu1
                .Location = New Point(16, 178)
                .Size = New Size(448, 76)
                .Tag = 1
            End With
            With picMenu2
                .Location = New Point(16, 262)
                .Size = New Size(448, 76)
                .Tag = 2
            End With
            With picMenu3
                .Location = New Point(16, 346)
                .Size = New Size(448, 76)
                .Tag = 3
            End With
            With picMenu4
                .Location = New Point(16, 430)
                .Size = New Size(448, 76)
                .Tag = 4
            End With
            With picMenu5
                .Location = New Point(16, 514)
                .Size = New Size(448, 76)
                .Tag = 5
            End With
            With picMenu6
                .Location = New Point(16, 598)
                .Size = New Size(448, 76)
                .Tag = 6
            End With
            With picButUp
                .Location = New Point(389, 94)
                .Size = New Size(76, 76)
                .Tag = -3
            End With
            With picScrollbar
                .Location = New Point(388, 176)
                .Size = New Size(75, 414)
                .Tag = -5
            End With
            ' Created after the scrollbar's size is set, so the bitmap matches the control and the
            ' hit tests can use its height.
            bmscrollbar = New Bitmap(picScrollbar.Width, picScrollbar.Height)
            With picButDown
                .Location = New Point(389, 598)
                .Size = New Size(76, 76)
                .Tag = -4
            End With


            ' Add components to form
            .Controls.Add(Me.picHeader)
            .Controls.Add(Me.picMenu0)
            .Controls.Add(Me.picMenu1)
            .Controls.Add(Me.picMenu2)
            .Controls.Add(Me.picMenu3)
            .Controls.Add(Me.picMenu4)
            .Controls.Add(Me.picMenu5)
            .Controls.Add(Me.picMenu6)
            .Controls.Add(Me.picSeparator)
            .Controls.Add(Me.picQuit)
            .Controls.Add(Me.picHome)
            .Controls.Add(Me.picButUp)
            .Controls.Add(Me.picButDown)
            .Controls.Add(Me.picScrollbar)

            .BackColor = mainbackcolour
            Me.picSeparator.BackColor = separatorcolor

            Me.picMenuItems.Clear()

            ' Kept in row order 0 to 6 and handed to menus.drawbuttons for every redraw.
            Me.picMenuItems.Add(picMenu0) : Me.picMenuItems.Add(picMenu1) : Me.picMenuItems.Add(picMenu2) : Me.picMenuItems.Add(picMenu3) : Me.picMenuItems.Add(picMenu4) : Me.picMenuItems.Add(picMenu5) : Me.picMenuItems.Add(picMenu6)
            Call Me.arrangeMenuObjects()

            Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, 0)
            Call updateUp(1)
            Call updateDown(1)
            Call updateScrollbar(1)

            ' Draws the header immediately instead of waiting a second for the first tick.
            Call timerUpdateHeader_Tick(New Object, New EventArgs)

            timerUpdateHeader.Interval = 1000
            timerUpdateHeader.Enabled = True

        End With

    End Sub

    ''' <summary>
    ''' Maps a row index to its picture. Every index outside 0 to 5, negatives included, returns
    ''' picMenu6.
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
    ''' More than seven rows switches on scroll mode. The visible rows are 0 to min(count - 1, 6).
    ''' With 9 rows, all seven are visible at 366 wide, so their right edge at x 382 clears the
    ''' scrollbar at x 388. With 4 rows, rows 0 to 3 are 448 wide and rows 4 to 6 are hidden.
    ''' </summary>
    Sub arrangeMenuObjects()

        Dim is2lines As Boolean

        Dim setcnt As Integer

        Dim i As Integer

        is2lines = (menus.count > 7)

        setcnt = menus.count - 1

        If setcnt > 6 Then setcnt = 6

        Me.picButUp.Visible = is2lines
        Me.picButDown.Visible = is2lines
        Me.picScrollbar.Visible = is2lines

        For i = 0 To setcnt
            returnpicMenu(i).Visible = True

            If is2lines = True Then
                returnpicMenu(i).Width = 366
            Else
                returnpicMenu(i).Width = 448
            End If
        Next

        For i = menus.count To 6
            returnpicMenu(i).Visible = False
        Next

    End Sub

    ''' <summary>
    ''' State 2 draws the button pressed and state 1 draws it normal, as the mouse handlers use
    ''' them. The parameter hides the field of the same name.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)

        Dim bm As Bitmap

        bm = New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(bm, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)

        menus.showimage(picQuit, bm)

    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)

        Dim bm As Bitmap

        bm = New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(bm, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)

        menus.showimage(picHome, bm)

    End Sub

    ''' <summary>
    ''' Every press arms the held timer. On a row, a press on the value area runs the action at once
    ''' and sets noclickevent, so the Click that follows does nothing. Quit and home are only drawn
    ''' pressed here, and their action runs on Click.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown

        Dim thistag As Integer = menus.buttonid(sender)

        buttonheldobject = sender
        timerButtonHeld.Enabled = True

        noclickevent = False

        If thistag >= 0 And thistag <> 99 Then
            If menus.valuetouched(e.X, e.Y, sender, thistag) = True Then
                Call Me.MenuActions()
                noclickevent = True
            End If
            menus.picMenuUpDown(sender, 2)
        ElseIf thistag = -1 Then
            Call updateQuitButton(2, picQuit)
        ElseIf thistag = -2 Then
            Call updateHomeButton(2, picHome)
        End If

    End Sub

    ''' <summary>
    ''' Also called by the held timer to release the button visually. Disabling the timer here makes
    ''' it tick once per hold at most.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp

        Dim thistag As Integer = menus.buttonid(sender)

        timerButtonHeld.Enabled = False

        If thistag >= 0 And thistag <> 99 Then
            menus.picMenuUpDown(sender, 1)

        ElseIf thistag = -1 Then
            Call updateQuitButton(1, picQuit)
        ElseIf thistag = -2 Then
            Call updateHomeButton(1, picHome)
        End If


    End Sub

    ''' <summary>
    ''' Tag -1 quits. Tag -2 quits with quittomeasurementdisplay set, which MenuActions treats the
    ''' same way. Tag 99 resets the cursor and runs nothing. Any other tag becomes the cursor row
    ''' and a selection.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click

        ' Action of clicking a picmenu item depends on the index of the item

        If noclickevent = True Then Exit Sub

        With menus

            Dim thistag As Integer

            timerButtonHeld.Enabled = False

            thistag = menus.buttonid(sender)
            If thistag = -1 Then
                .action = classmenu.menuaction.quit

            ElseIf thistag = -2 Then 'home button pressed
                .action = classmenu.menuaction.quit
                .quittomeasurementdisplay = 255
            ElseIf thistag <> 99 Then
                .curpos = thistag
                .action = classmenu.menuaction.selected

            Else

                .curpos = 0
                .action = classmenu.menuaction.none

            End If

            If thistag <> 99 Then

                MenuActions()

            End If

        End With

    End Sub

    ''' <summary>
    ''' Draws the title into the shared header bitmap. It is also called directly, with dummy
    ''' arguments, to repaint at once.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick

        Call drawHeader(headerbitmap, menus.title, False, False)

        Me.picHeader.Image = headerbitmap

    End Sub

    ''' <summary>
    ''' Escape only draws home (with Shift) or quit as pressed, and the action follows on KeyUp.
    ''' Keys 1 to 8 move the cursor and mark a selection that KeyUp runs. Key 9 starts the sequence
    ''' instead of selecting a row.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If lastkeydownobject Is sender Then Exit Sub

        lastkeydownobject = sender

        showcursor = True

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape

                If e.Shift = True Then
                    Call picMenuItems_MouseDown(picHome, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.XButton1, 0, 0, 0, 0))
                Else
                    Call picMenuItems_MouseDown(picQuit, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.XButton1, 0, 0, 0, 0))
                End If

            Case Keys.D1 To Keys.D9

                If hiddenmenuswitch = False Then

                    If e.KeyCode = Keys.D9 Then
                        hiddenmenuswitch = True
                        hiddenmenuentered = "9"
                        noclickevent = True
                    End If

                    ' Keys.D1 to Keys.D9 have codes 49 to 57, so subtracting 48 gives the digit
                    ' and subtracting 49 gives the row. For example, D3 needs at least three rows
                    ' and selects row 2, picMenu2.
                    If menus.count >= e.KeyCode - 48 And e.KeyCode <> Keys.D9 Then
                        ' Arming the timer lets a held digit key count as a hold, just as a held
                        ' row does.
                        timerButtonHeld.Enabled = True
                        noclickevent = False

                        For Each pic As PictureBox In picMenuItems
                            If pic.Tag.ToString = (e.KeyCode - 49).ToString Then
                                buttonheldobject = pic
                            End If
                        Next

                        menus.curpos = (e.KeyCode - 49)

                        menus.action = classmenu.menuaction.selected
                        Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, 0)

                    End If

                Else

                    ' Digit key codes equal their character codes, so Chr gives the typed digit.
                    hiddenmenuentered = hiddenmenuentered & Chr(e.KeyCode)
                    If hiddenmenuentered.Length > 4 Then
                        hiddenmenuentered = hiddenmenuentered.Substring(1)
                    End If

                    ' Each new character is checked against the matching prefix of the sequence.
                    ' For example, three right characters followed by a wrong fourth clear the
                    ' switch and the text.
                    If hiddenmenuentered <> HIDDENMENUPASSWORD.Substring(0, hiddenmenuentered.Length) Then
                        hiddenmenuswitch = False
                        hiddenmenuentered = ""
                    Else
                        noclickevent = True
                    End If

                    ' A full match opens instrument details. If that dialog asked to return to the
                    ' measurement display, this form closes with OK. Otherwise the menu is
                    ' rebuilt.
                    If hiddenmenuentered = HIDDENMENUPASSWORD Then
                        frmMenuServiceSettingsInstr.ShowDialog()


                        If menus.quittomeasurementdisplay <> 0 Then
                            menus.action = classmenu.menuaction.quit
                            Me.DialogResult = DialogResult.OK
                        Else
                            Me.SetupMenuItems()
                            Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, menus.toppos)
                            timerUpdateHeader_Tick(Nothing, Nothing)
                        End If

                        hiddenmenuentered = ""
                        hiddenmenuswitch = False

                    End If

                End If
        End Select
    End Sub

    ''' <summary>
    ''' Clearing lastkeydownobject lets the next KeyDown be handled. Escape calls Click on home or
    ''' quit. Enter, Left and Right act only when bit 4 of the current row's flags is clear, and
    ''' Left and Right also need bit 2.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim simulatedo As New MouseEventArgs(Windows.Forms.MouseButtons.XButton1, 0, 0, 0, 0)

        Me.lastkeydownobject = Nothing

        Select Case e.KeyCode

            Case System.Windows.Forms.Keys.Escape
                Select Case e.Shift
                    Case True
                        Call picMenuItems_Click(picHome, Nothing)
                    Case Else
                        Call picMenuItems_Click(picQuit, Nothing)
                End Select

            Case Keys.Enter
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    Me.MenuActions()
                End If

            Case Keys.Left
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.left
                    Me.MenuActions()
                    Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, menus.toppos)
                End If

            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.right
                    Me.MenuActions()
                    Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, menus.toppos)
                End If

            Case Keys.Down
                menus.Menu_Down()
                Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, menus.toppos)
                Call updateScrollbar(1)
            Case Keys.Up
                menus.Menu_Up()
                Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, menus.toppos)
                Call updateScrollbar(1)

            ' Runs the selection that KeyDown set, unless a hold or the sequence has set
            ' noclickevent.
            Case Keys.D0 To Keys.D9
                If menus.count >= e.KeyCode - 48 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    If noclickevent = False Then
                        timerButtonHeld.Enabled = False
                        MenuActions()
                    End If

                End If

        End Select

        ' Releasing any key that is not a digit abandons the sequence.
        If e.KeyCode < System.Windows.Forms.Keys.D0 Or e.KeyCode > System.Windows.Forms.Keys.D9 Then
            hiddenmenuswitch = False
            hiddenmenuentered = ""

        End If


    End Sub

    ''' <summary>
    ''' The handle's top is toppos / count of the track (height - 4), and its length is 7 / count of
    ''' the track. With height 414, count 9 and toppos 2, the track is 410, the top is CInt(91.1) =
    ''' 91 and the length is CInt(318.9) = 319, so y 91 to 410 counts as the handle.
    ''' </summary>
    Private Function touchedScrollHandle(ByVal e As MouseEventArgs) As Boolean


        Dim handlelength As Integer

        Dim handlepos As Integer

        Dim handlepx As Single

        Dim dispcount As Integer = 7

        handlepx = CSng((dispcount / menus.count))

        handlepos = CInt(menus.toppos / menus.count * (bmscrollbar.Height - 4))

        Dim cury As Integer
        cury = handlepos + 2

        handlelength = CInt(handlepx * (bmscrollbar.Height - 4))

        If e.Y >= handlepos And e.Y <= handlepos + handlelength Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Gives the press's offset from the handle's top using the same geometry. For example, y 150
    ''' with the top at 91 gives 59.
    ''' </summary>
    Private Function touchedScrollHoldPos(ByVal e As MouseEventArgs) As Integer


        Dim handlelength As Integer

        Dim handlepos As Integer

        Dim handlepx As Single

        Dim dispcount As Integer = 7

        handlepx = CSng((dispcount / menus.count))

        handlepos = CInt(menus.toppos / menus.count * (bmscrollbar.Height - 4))

        Dim cury As Integer
        cury = handlepos + 2

        handlelength = CInt(handlepx * (bmscrollbar.Height - 4))

        If e.Y >= handlepos And e.Y <= handlepos + handlelength Then
            Return e.Y - handlepos
        End If

    End Function

    ''' <summary>
    ''' Returns -1 when the press lands above the handle's top and 0 otherwise.
    ''' </summary>
    Private Function touchedScrollHanderAbove(ByVal e As MouseEventArgs) As Integer

        Dim handlelength As Integer

        Dim handlepos As Integer

        Dim handlepx As Single

        Dim dispcount As Integer = 7

        handlepx = CSng((dispcount / menus.count))

        handlepos = CInt(menus.toppos / menus.count * (bmscrollbar.Height - 4))

        Dim cury As Integer
        cury = handlepos + 2

        handlelength = CInt(handlepx * (bmscrollbar.Height - 4))

        If e.Y < handlepos Then
            Return -1
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Returns -1 when the press lands below the handle's end and 0 otherwise.
    ''' </summary>
    Private Function touchedScrollHanderBelow(ByVal e As MouseEventArgs) As Integer

        Dim handlelength As Integer

        Dim handlepos As Integer

        Dim handlepx As Single

        Dim dispcount As Integer = 7

        handlepx = CSng((dispcount / menus.count))

        handlepos = CInt(menus.toppos / menus.count * (bmscrollbar.Height - 4))

        Dim cury As Integer
        cury = handlepos + 2

        handlelength = CInt(handlepx * (bmscrollbar.Height - 4))

        If e.Y > handlepos + handlelength Then
            Return -1
        End If

        Return 0

    End Function

    ''' <summary>
    ''' A press on the handle starts a drag. A press above or below moves a page of seven rows.
    ''' Paging down is clamped so the last page stays full: with 9 rows, 0 + 7 = 7 is cut back to 9
    ''' - 7 = 2.
    ''' </summary>
    Private Sub picScrollbar_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picScrollbar.MouseDown


        If touchedScrollHandle(e) = True Then
            Call updateScrollbar(2)
            scrolldrag = True
            scrolldragholdpos = touchedScrollHoldPos(e)
        ElseIf touchedScrollHanderAbove(e) <> 0 Then

            menus.toppos -= 7
            If menus.toppos < 0 Then menus.toppos = 0
            Call updateScrollbar(1)
            Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, menus.toppos)

        ElseIf touchedScrollHanderBelow(e) <> 0 Then

            menus.toppos += 7
            If menus.toppos + 7 > menus.count Then menus.toppos = menus.count - 7
            Call updateScrollbar(1)
            Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, menus.toppos)

        End If


    End Sub

    ''' <summary>
    ''' The handle's top follows the pointer minus the hold offset and is kept between 2 and height
    ''' - length - 2. Its top is then turned back into a row. With height 414, count 9 and a drag to
    ''' y 200 with offset 59, the top of 141 is clamped to 93, and CInt(93 / 410 * 9) = 2. Redrawing
    ''' happens only when toppos changes.
    ''' </summary>
    Private Sub picScrollbar_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picScrollbar.MouseMove

        Dim diff As Integer
        Dim handlelength As Integer
        Dim handlepos As Integer

        If scrolldrag = True Then
            handlepos = e.Y - scrolldragholdpos
            If handlepos < 2 Then handlepos = 2

            Dim handlepx As Single

            Dim dispcount As Integer = 7

            handlepx = CSng((dispcount / menus.count))

            handlelength = CInt((handlepx * (bmscrollbar.Height - 4)))

            If handlepos + handlelength > picScrollbar.Height - 4 Then
                handlepos = picScrollbar.Height - handlelength - 2
            End If

            diff = menus.toppos
            menus.toppos = CInt(handlepos / (picScrollbar.Height - 4) * menus.count)
            If diff <> menus.toppos Then
                If scrolldrag = True Then
                    updateScrollbar(2)
                Else
                    updateScrollbar(1)
                End If

                Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, menus.toppos)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Ends any drag and draws the scrollbar in its normal state.
    ''' </summary>
    Private Sub picScrollbar_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picScrollbar.MouseUp

        Call updateScrollbar(1)
        scrolldrag = False

    End Sub

    ''' <summary>
    ''' Scrolls one row down until toppos reaches count - 7, which is 2 for nine rows. Leaving early
    ''' keeps the pressed drawing until MouseUp.
    ''' </summary>
    Private Sub picButDown_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picButDown.MouseDown

        Call updateDown(2)

        If menus.count > 7 Then
            If menus.toppos >= menus.count - 7 Then Exit Sub
            menus.toppos += 1

            Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, menus.toppos)
            Call updateScrollbar(1)
        End If

    End Sub

    Private Sub picButDown_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picButDown.MouseUp

        Call updateDown(1)

    End Sub

    ''' <summary>
    ''' Scrolls one row up until toppos reaches 0.
    ''' </summary>
    Private Sub picButUp_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picButUp.MouseDown

        Call updateUp(2)

        If menus.count > 7 Then
            If menus.toppos <= 0 Then Exit Sub
            menus.toppos -= 1

            Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, menus.toppos)
            Call updateScrollbar(1)
        End If

    End Sub

    Private Sub picButUp_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picButUp.MouseUp

        Call updateUp(1)

    End Sub

    ''' <summary>
    ''' A two-second hold releases the control visually and sets noclickevent, so the release does
    ''' not run the action. A held row or digit key adds its row number plus one (row 0 gives "1")
    ''' to the sequence. Quit and home have negative tags and add nothing.
    ''' </summary>
    Private Sub timerButtonHeld_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerButtonHeld.Tick

        picMenuItems_MouseUp(buttonheldobject, e)
        noclickevent = True

        Dim thistag As Integer = menus.buttonid(buttonheldobject)
        If thistag >= 0 And thistag <= 9 Then
            hiddenmenuentered = hiddenmenuentered & (thistag + 1).ToString
            If hiddenmenuentered.Length > 4 Then
                hiddenmenuentered = hiddenmenuentered.Substring(1)
            End If

            If hiddenmenuentered = HIDDENMENUPASSWORD Then
                ' A match opens instrument details and then rebuilds and redraws the menu from the
                ' top.
                frmMenuServiceSettingsInstr.ShowDialog()

                Me.SetupMenuItems()
                Call menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, menus.toppos)
                updateScrollbar(1)
                hiddenmenuentered = ""

            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns 0 when autocalib and the setup wizard are off, Active Sync is on in the registry,
    ''' method 0 uses the angular scale with no tc, and user 2's pin is "000". Returns 1 for the
    ''' opposite autocalib, wizard and Active Sync values plus wavelength 589, one scan and set
    ''' temperature 20. Any other mix returns 2. The string tests are exact matches.
    ''' </summary>
    Public Function checkpresetsetup() As Byte

        If config.service.autocalib = 0 And config.service.setupwizard = 0 And config.service.activesyncenabledinregistry() = True And methods.items(0).scale = "angular (°a)" And methods.items(0).tc = "none" And users.member(2).pin = "000" Then
            Return 0
        ElseIf config.service.autocalib = 1 And config.service.setupwizard = 1 And config.service.activesyncenabledinregistry() = False And methods.items(0).scale = "angular (°a)" And methods.items(0).tc = "none" And users.member(2).pin = "000" And methods.items(0).wavelength = 589 And methods.items(0).scans = 1 And methods.items(0).settemp = 20 Then
            Return 1
        Else
            Return 2
        End If

    End Function

    ''' <summary>
    ''' Any setup value, 2 included, ends by saving service settings, method 0 and user 2. Setup 1
    ''' also resets several settings, records the inspection sheet, makes a factory backup and may
    ''' end the application.
    ''' </summary>
    Public Sub setpresetsetup(ByVal setup As Byte)

        Dim cont As Boolean

        If setup = 0 Then
            config.service.autocalib = 0
            config.service.setupwizard = 0
            methods.items(0).scale = "angular (°a)"
            methods.items(0).tc = "none"
            users.member(2).pin = "000"
            config.service.activesyncenabled = 1
        ElseIf setup = 1 Then
            config.service.autocalib = 1
            config.service.setupwizard = 1
            config.service.recordrawdata = 0
            config.service.recordtempdata = 0
            config.service.tempminitrace = 0

            ' Offers factory calibrations only when not all of them are already factory set.
            If newcalib.allfactoryset() = False Then
                If msgpopup.showdialog(lang.dialogs(9), "Would you like to set the current calibrations to factory calibrations?", lang.keyrefsmuli(18, 19), 6, False, False, False, False, False, True) = 1 Then
                    newcalib.setallfactory()
                End If
            End If

            methods.initialise()
            users.initialise()
            config.initialiseconfig()

            ' Set after config.initialiseconfig, so the value saved below is the one written here.
            config.service.activesyncenabled = 0

            colourandconnect.setftproot("\")

        End If

        config.service.save()

        methods.items(0).save(False)

        users.member(2).save(False)

        ' From here setup 1 also records the inspection sheet, makes the factory backup and asks
        ' before ending the application.
        If setup = 1 Then

            inspchecksheet()

            cont = True

            ' A yes deletes the files in the existing folder and then the folder, so
            ' backupsettings writes a new backup. A no keeps the old backup and skips the new one.
            If System.IO.Directory.Exists("\SDMemory\ADP600\Databases\factory") Then
                If msgpopup.showdialog(lang.dialogs(9), "There is already a factory backup.  Would you like to replace it?", lang.keyrefsmuli(18, 19), 7, False, False, False, False, False, True) = 1 Then
                    Dim d As New IO.DirectoryInfo("\SDMemory\ADP600\Databases\factory")
                    Dim files As IO.FileInfo() = d.GetFiles("*.*")
                    Dim f As IO.FileInfo
                    For Each f In files
                        f.Delete()
                    Next
                    d.Delete()
                Else
                    cont = False
                End If
            End If
            If cont = True Then
                backupsettings("factory")
            End If

            colourandconnect.telnetservicestop()

            ' Only answer 1 ends the application. Any other answer returns to the menu.
            If msgpopup.showdialog(lang.dialogs(9), "Please perform an external backup of this instrument after pressing OK?", lang.keyrefsmuli(16, 17), 1, False, False, False, False, False, True) = 1 Then
                Me.Refresh()
                ' The row pictures are hidden before the shutdown notice is drawn straight onto
                ' the form's graphics.
                Me.picMenu0.Visible = False
                Me.picMenu1.Visible = False
                Me.picMenu2.Visible = False
                Me.picMenu3.Visible = False
                Me.picMenu4.Visible = False
                Me.picMenu5.Visible = False
                Me.picMenu6.Visible = False
                DrawPopupMessage(Me.CreateGraphics, "Application shutdown.", ftmenubutton, "", True, False, False, True, -1)
                dontshutdown = True
                Application.Exit()
            End If


        End If


    End Sub



    ''' <summary>
    ''' A new bitmap is drawn on each call. State 1 is normal and 2 is pressed, as the button
    ''' handlers pass them.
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
        ' The same bitmap is redrawn in place and reassigned, so the touch hit tests keep
        ' measuring against its height.
        drawscrollbar(bmscrollbar, buttonstate, menus.toppos, menus.count, 7)
        picScrollbar.Image = bmscrollbar
    End Sub

    ''' <summary>
    ''' Packing inspection sheet: the operator's initials, then a yes or no for each of the nine
    ''' checks the report lists (a yes sets bit i for check i), written as the inspection check
    ''' report PDF in the user PDF folder for the month.
    ''' </summary>
    Private Sub inspchecksheet()
        ' Check i sets bit i. For example, yes to checks 0 and 2 gives 1 Or 4 = 5, and the nine
        ' checks fit in bits 0 to 8.
        Dim checks() As String = {"Inside clean", "Cables checked", "Connections checked", "Display checked", "Outside clean", "Model labelling", "Base secured", "Service reset", "Backed up"}
        Dim status As Integer = 0
        ' Reports are filed under a folder for the current year and month. The file name adds the
        ' serial number and a timestamp.
        Dim pdfpath As String = "\SDMemory\ADP600\User\PDFs\" & Now.Year.ToString("0000") & "\" & Now.Month.ToString("00") & "\"

        alphain.title = "Inspection Check"
        alphain.caption = "Operator:"
        alphain.note = ""
        alphain.allowcase = True
        alphain.maxtextlen = 8
        alphain.text = ""
        alphain.showdialog()
        ' Mixed case is allowed only for the operator's initials and switched off again for later
        ' alphain uses.
        alphain.allowcase = False
        ' Leaving the initials prompt without entering them skips the checks and writes no PDF.
        If alphain.action <> classalphain.alphainaction.enter Then Exit Sub

        For i As Integer = 0 To checks.Length - 1
            If msgpopup.showdialog("Inspection Check", checks(i) & "?", lang.keyrefsmuli(18, 19), 4, False, False, False, False, False, True) = 1 Then
                status = status Or (1 << i)
            End If
        Next

        ' Nothing is written when the PDF cannot be created.
        If pdfoutput.createnewpdf(pdfpath, instrument.serialno & "_" & Now.ToString("yyMMdd_HHmmss") & "_inspection.pdf", 0) Then
            ' As for the diagnostic report, a result carries the software description into the
            ' header.
            Dim headerresult As New classresult
            headerresult.software = instrument.software(True, True, True)
            pdfoutput.outputheader(headerresult, -1)
            pdfoutput.outputInspectionCheckReport(alphain.text, status)
            pdfoutput.outputfinished()
        End If
    End Sub
End Class
