' Edits one TC record (its name, a two-character id and its first constant), either as a new entry
' or as an existing one, on a fixed 480x800 touch/keyboard menu screen built on the shared menus
' object. Before showing the form the caller must set alteredtc, mode and ignoreitem, because Load
' reads alteredtc right away. Mouse, key and idle-timer handlers only set menus.curpos and
' menus.action and then call MenuActions. MenuActions opens the alphain or numin dialog, checks
' the new name or id against tcs.items, writes accepted values straight into alteredtc, and then
' either closes the form with OK or rebuilds the menu. The menus state is backed up at the start
' of each MenuActions call and restored afterwards, and both timers are stopped while dialogs are
' open.
Imports System.Drawing.Color
Imports System.ComponentModel
Public Class frmMenuSetupReadingTCAlter
    ''' <summary>
    ''' Record being edited; accepted input is written directly into this object, so the caller
    ''' reads the results from it after the form returns OK.
    ''' </summary>
    Public alteredtc As classtcs.classtc
    ''' <summary>
    ''' Index in tcs.items of the record being altered; in MODE_ALTER a name or id match at this
    ''' index is not counted as a clash, in MODE_NEW it is not consulted.
    ''' </summary>
    Public ignoreitem As Integer
    Public Const MODE_NEW As Byte = 0
    Public Const MODE_ALTER As Byte = 1
    ''' <summary>
    ''' Either MODE_NEW or MODE_ALTER; picks the title and how duplicates and unfinished records are
    ''' handled.
    ''' </summary>
    Public mode As Byte
    Private constantschangedalready As Boolean
    ''' <summary>
    ''' Sender of the last KeyDown, used to ignore key auto-repeat until KeyUp clears it.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set when a MouseDown already ran MenuActions through a value touch, so the Click that
    ''' follows the same press does not run it a second time.
    ''' </summary>
    Private noclickevent As Boolean

    ''' <summary>
    ''' Redraws the header once a second (interval set in SetupForm).
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' Idle timeout timer configured through menus; when it fires it acts like a home press.
    ''' </summary>
    Private WithEvents timerIdleExit As New Timer

    ''' <summary>
    ''' The five row picture boxes in display order; list index equals menu position and the Tag set
    ''' in SetupForm.
    ''' </summary>
    Private picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Snapshot of the shared menus state taken at the start of MenuActions and restored afterwards
    ''' when the form stays open.
    ''' </summary>
    Dim backupmenus As New classmenu

    ''' <summary>
    ''' Same size as picHeader; reused on every header redraw.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)


    ''' <summary>
    ''' Stops both timers so neither can fire while a modal dialog is open, and clears
    ''' lastkeydownobject so the first key press after a dialog is not treated as a repeat.
    ''' </summary>
    Private Sub MenuActions()
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing
        menus.backupto(backupmenus)

        Dim a As Integer
        Dim b As Integer
        Dim okay As Boolean
        Dim popupresult As Byte
        If menus.action = classmenu.menuaction.selected Then
            'figure out what was changed

            If mode = MODE_NEW Then
                alphain.title = lang.names(82)
            Else
                alphain.title = lang.names(81)
            End If
            ' Matches the item names built in SetupMenuItems, so the labels must be produced the
            ' same way (trimendofstring(..., 1)) in both places or no case will match.
            Select Case menus.item(menus.curpos).name
                    'alter name
                Case trimendofstring(lang.names(76), 1)
                    ' True means the typed name is free; the scan below sets it to False on any
                    ' counted clash.
                    Dim newnamealreadyused As Boolean
                    newnamealreadyused = True
                    ' Reopens the keyboard while the user confirms an empty name; a quit leaves
                    ' the loop with the name unchanged.
                    Do
                        alphain.caption = lang.names(76)
                        alphain.maxtextlen = 16
                        alphain.allowcase = False
                        alphain.lcase = True
                        alphain.allowfilerestricted = False
                        alphain.text = alteredtc.name
                        alphain.showdialog()
                        ' alphain is shared, so the restricted-file setting is switched back on
                        ' after every use.
                        alphain.allowfilerestricted = True
                    Loop While alphain.action = classalphain.alphainaction.enter And alphain.text = ""
                    If alphain.action = classalphain.alphainaction.enter Then
                        ' An unchanged name skips the duplicate scan entirely.
                        If alteredtc.name <> alphain.text Then
                            'check name isn't a duplicate
                            For a = 0 To tcs.items.Count - 1
                                If alphain.text = tcs.items(a).name Then
                                    If mode = MODE_NEW Then
                                        newnamealreadyused = False
                                    Else
                                        If ignoreitem <> a Then
                                            newnamealreadyused = False
                                        End If
                                    End If
                                End If
                            Next
                            If newnamealreadyused Then
                                ' "-" is treated as the unset value (see the quit check below), so
                                ' giving a name for the first time, or any naming in MODE_NEW, is
                                ' not logged.
                                If alteredtc.name <> "-" And mode = MODE_ALTER Then
                                    syslog.add(classsyslog.types.component, "TC " & alteredtc.name & " renamed to " & alphain.text & ".")
                                End If
                                alteredtc.name = alphain.text
                            Else
                                ' Duplicate warning; alteredtc.name keeps its old value.
                                msgpopup.showdialog(lang.dialogs(9), lang.dialogs(4), lang.keyrefs(16), 8, False, False, False, False, False, True)
                            End If
                        End If
                    End If
                    'alter id number
                Case trimendofstring(lang.names(248), 1)
                    ' Same duplicate rule as the name, but here the check runs inside the loop and
                    ' the loop ends on quit or on any non-empty text.
                    Dim newnamealreadyused As Boolean
                    newnamealreadyused = True
                    Do
                        alphain.caption = lang.names(248)
                        ' Ids are limited to two characters.
                        alphain.maxtextlen = 2
                        alphain.allowcase = False
                        alphain.lcase = True
                        alphain.allowfilerestricted = False
                        alphain.text = alteredtc.id
                        alphain.showdialog()
                        alphain.allowfilerestricted = True
                        If alphain.action = classalphain.alphainaction.enter Then
                            If alteredtc.id <> alphain.text Then
                                'check no is not a duplicate
                                For b = 0 To tcs.items.Count - 1
                                    ' Worked case: in MODE_NEW with "05" already used by item 2,
                                    ' the warning is shown, the loop ends because the text is
                                    ' non-empty, and the id stays unchanged.
                                    If alphain.text = tcs.items(b).id Then
                                        If mode = MODE_NEW Then
                                            newnamealreadyused = False
                                        Else
                                            If ignoreitem <> b Then
                                                newnamealreadyused = False
                                            End If
                                        End If
                                    End If
                                Next
                                If newnamealreadyused Then
                                    ' As with renaming, an id change is logged only for an
                                    ' existing record whose id was not "-".
                                    If alteredtc.id <> "-" And mode = MODE_ALTER Then
                                        syslog.add(classsyslog.types.component, "TC " & alteredtc.name & " ID changed from " & alteredtc.id & " to " & alphain.text & ".")
                                    End If
                                    alteredtc.id = alphain.text
                                Else
                                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(4), lang.keyrefs(16), 8, False, False, False, False, False, True)
                                End If
                            End If
                        End If
                    Loop Until alphain.action = classalphain.alphainaction.quit Or alphain.text.Length > 0
                    'alter const
                Case lang.names(77)
                    ' Opens the number entry dialog with the current first constant as its
                    ' starting value.
                    numin.showdialog(menus.title, lang.names(77), alteredtc.consts(0), 256, "", True, True, True)
                    If numin.action = classnumin.actionresults.entered Then
                        ' An infinite result is discarded and the previous constant kept.
                        If Not Single.IsInfinity(numin.value) Then
                            alteredtc.consts(0) = numin.value
                        End If
                    End If
            End Select
            ' Cleared so the quit check below does not run after an edit.
            menus.action = classmenu.menuaction.none

        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            Select Case menus.item(menus.curpos).name
            End Select
            menus.action = classmenu.menuaction.none
        End If


        ' Quit (or a pending home request) with the name or id still "-" warns the user; okay =
        ' True means the form stays open.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            okay = False
            If alteredtc.name = "-" Or alteredtc.id = "-" Then
                If mode = MODE_NEW Then
                    popupresult = msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(436, 2), lang.keyrefsmuli(16, 17), 4, False, False, False, False, False, True)
                    ' In MODE_NEW the form stays open on popup result 2, or on 32 when no home
                    ' request is pending; any other result lets the form close with "-" values.
                    If popupresult = 2 Or (popupresult = 32 And menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no) Then
                        okay = True
                    End If
                Else
                    ' In MODE_ALTER the popup result is not used: the form stays open unless a
                    ' home request is pending.
                    popupresult = msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(439, 1), lang.keyrefs(16), 4, False, False, False, False, False, True)
                    If menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.no Then
                        okay = True
                    End If
                End If
            End If
            ' Closing always returns OK, so the caller cannot tell from the result whether
            ' anything changed.
            If okay = False Then
                menus.action = classmenu.menuaction.quit
                DialogResult = Windows.Forms.DialogResult.OK
            Else
                menus.action = classmenu.menuaction.none
            End If
        End If

        ' When staying open, restore the menu state and then rebuild the items so the rows show
        ' the values now in alteredtc, redraw the rows, and restart the header and idle timers.
        If menus.action <> classmenu.menuaction.quit Then
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            ' Direct call so the header is redrawn at once instead of up to a second later.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the three rows from scratch; their labels must stay in step with the Case labels in
    ''' MenuActions.
    ''' </summary>
    Sub SetupMenuItems(Optional ByVal init As Boolean = False)

        menus.clear()

        If mode = MODE_NEW Then
            menus.title = lang.names(82)
        Else
            menus.title = lang.names(81)
        End If
        menus.item(0).setup(trimendofstring(lang.names(76), 1), 1, "", 0)
        menus.item(1).setup(trimendofstring(lang.names(248), 1), 1, "", 0)
        menus.item(2).setup(lang.names(77), 1, "", 0)
        ' With count = 3, SetupForm hides picMenu3 and picMenu4.
        menus.count = 3
        UpdateMenuValues()

    End Sub

    Sub UpdateMenuValues()
        menus.item(0).value = alteredtc.name
        menus.item(1).value = alteredtc.id
        ' Shown in scientific form with six decimals, e.g. 1234.5 is displayed as 1.234500E+003.
        menus.item(2).value = alteredtc.consts(0).ToString("E06")
    End Sub

    ''' <summary>
    ''' Stops both timers so no tick runs against a closing form.
    ''' </summary>
    Private Sub frmMenuSetupReadingTCAlter_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' SetupMenuItems must run before SetupForm, which reads menus.count to decide which rows are
    ''' visible and then draws them.
    ''' </summary>
    Private Sub frmMenuSetupReadingTCAlter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        constantschangedalready = False
        lastkeydownobject = Nothing
        SetupMenuItems(True)
        SetupForm()
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    ''' <summary>
    ''' Lays out the fixed 480x800 screen: header at the top, rows 84 px apart (76 high with an 8 px
    ''' gap) starting at y = 94, separator at y = 696, and quit/home at y = 800 - 16 - 76 = 708.
    ''' </summary>
    Sub SetupForm()

        Dim a As Integer

        'set up positions

        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 800 - 16 - 76)
        picQuit.Size = New Size(216, 76)
        ' Tags use the same numbering the handlers test buttonid against: -1 quit, -2 home, 0 to 4
        ' for the rows.
        picQuit.Tag = -1
        picHome.Location = New Point(480 - 16 - 216, 800 - 16 - 76)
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

        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)

        For a = 0 To picMenuItems.Count - 1
            ' Only rows below menus.count are shown; here rows 0 to 2.
            picMenuItems(a).Visible = (a < menus.count)
        Next
        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        ' Draws the header once before the timer starts; the handler ignores its arguments.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    ''' <summary>
    ''' Draws the quit button into a new bitmap in the given state; the handlers pass 2 on press and
    ''' 1 on release.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim tempbitmap As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(tempbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = tempbitmap
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim tempbitmap As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(tempbitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = tempbitmap
    End Sub

    ''' <summary>
    ''' Shows the pressed look and restarts the idle timeout; buttonid 99 gets no pressed drawing
    ''' and is treated as "no button" by the Click handler too.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu4.MouseDown, picMenu3.MouseDown, picMenu2.MouseDown, picMenu1.MouseDown, picMenu0.MouseDown, _
        picQuit.MouseDown, picHome.MouseDown
        Dim buttonid As Integer
        buttonid = menus.buttonid(sender)
        menus.kickIdleExit(timerIdleExit)
        noclickevent = False
        If buttonid >= 0 And buttonid <> 99 Then
            ' A touch on the value area runs MenuActions at once, and noclickevent stops the Click
            ' for the same press from repeating it.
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
    ''' The idle timer is switched off and restarted only for rows; after quit/home it stays off
    ''' until the Click path runs MenuActions, which restarts it if the form stays open.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu4.MouseUp, picMenu3.MouseUp, picMenu2.MouseUp, picMenu1.MouseUp, picMenu0.MouseUp, _
        picQuit.MouseUp, picHome.MouseUp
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
    ''' Turns a press into a menu action unless MouseDown already handled it; home also adds
    ''' homepress to quittomeasurementdisplay, which changes how the unfinished-record check in
    ''' MenuActions decides.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu4.Click, picMenu3.Click, picMenu2.Click, picMenu1.Click, picMenu0.Click, _
        picQuit.Click, picHome.Click
        Dim buttonid As Integer
        If Not noclickevent Then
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

            If buttonid <> 99 Then
                MenuActions()
            End If
        End If
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        ' Redraws the title into the shared header bitmap and reassigns it so the picture box
        ' shows the new content.
        drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        ' Auto-repeat KeyDown events come from the same sender, so they are ignored until KeyUp
        ' resets this.
        If lastkeydownobject Is sender Then Exit Sub

        lastkeydownobject = sender
        timerIdleExit.Enabled = False
        showcursor = True
        Select Case e.KeyCode
            Case Keys.Escape
                ' Escape only shows the pressed quit/home look here; the actual quit or home
                ' action comes from KeyUp.
                If e.Shift Then
                    ' is quit/home shift pressed, press home button
                    picMenuItems_MouseDown(picHome, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case Keys.D1 To Keys.D9
                ' Digit keys select rows counted from 1, e.g. with 3 rows D3 gives 3 <= 3 and
                ' curpos 2, while D4 is ignored; MenuActions runs on KeyUp.
                If e.KeyCode - Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            ' Up and Down do nothing on key down; they move the selection on KeyUp.
            Case Keys.Down
            Case Keys.Up
        End Select
        ' The idle timer is not restarted when a quit is already pending.
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim dummymouseup As New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        ' Cleared so the next KeyDown, even from the same sender, is handled.
        lastkeydownobject = Nothing
        menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    ' is quit/home shift pressed, press home button
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If
            Case Keys.Enter
                ' Enter opens the current row unless that row carries the noreturnclick flag.
                If (menus.item(menus.curpos).flags And classmenu.flagitem.noreturnclick) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case Keys.Left
                ' Left/right act only on rows flagged changeable, and never on rows flagged
                ' noreturnclick.
                If (menus.item(menus.curpos).flags And classmenu.flagitem.changeable) Then
                    If (menus.item(menus.curpos).flags And classmenu.flagitem.noreturnclick) = 0 Then
                        menus.action = classmenu.menuaction.left
                        MenuActions()
                        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                    End If
                End If
            Case Keys.Right
                If (menus.item(menus.curpos).flags And classmenu.flagitem.changeable) Then
                    If (menus.item(menus.curpos).flags And classmenu.flagitem.noreturnclick) = 0 Then
                        menus.action = classmenu.menuaction.right
                        MenuActions()
                        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                    End If
                End If
            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            ' Completes a digit selection made in KeyDown, using the curpos and selected action
            ' set there.
            Case Keys.D0 To Keys.D9
                If e.KeyCode - Keys.D0 <= menus.count Then
                    If (menus.item(menus.curpos).flags And classmenu.flagitem.noreturnclick) = 0 Then
                        MenuActions()
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' After the menus idle handling, simulates a home click; noclickevent is cleared first so that
    ''' click is not skipped.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub

End Class
