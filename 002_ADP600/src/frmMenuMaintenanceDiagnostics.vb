' Runs the service diagnostics menu screen. It lays out seven item buttons plus quit and home,
' fills six of them from the shared menus object, and turns taps and key presses into a
' menus.curpos and menus.action pair. MenuActions then carries out that action. It snapshots menus
' around any dialog it opens, and then either closes the form with OK or rebuilds and redraws the
' items. A one-second timer redraws the header. The log transfer copies the log folder tree into a
' timestamped folder on a single USB disk and can then delete the logs.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data.SqlServerCe
Imports System.IO
Public Class frmMenuMaintenanceDiagnostics
    ''' <summary>
    ''' Sender of the last KeyDown that was handled. KeyDown ignores further events from the same
    ''' sender until KeyUp clears it, so a held key acts once.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set by MouseDown when a press on an item's value has already run MenuActions. The Click
    ''' raised by the same press then exits early, so the action does not run twice.
    ''' </summary>
    Dim noclickevent As Boolean
    ''' <summary>
    ''' Fires every 1000 ms once SetupForm enables it. MenuActions disables it while an action runs
    ''' and re-enables it only when the form is not quitting.
    ''' </summary>
    WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' The seven item boxes in row order. Each box's list index equals its Tag, which is the menus
    ''' item index.
    ''' </summary>
    Dim picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Copy of menus taken at the start of MenuActions and restored before the redraw, so whatever
    ''' the opened dialogs leave in menus is replaced.
    ''' </summary>
    Dim backupmenus As New classmenu
    ''' <summary>
    ''' Same size as picHeader and reused on every tick rather than allocated each time.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Performs the pending menus.action for the item at menus.curpos, then either closes the form
    ''' or rebuilds the menu. Mouse and key handlers set the action first and call this.
    ''' </summary>
    Private Sub MenuActions()
        timerUpdateHeader.Enabled = False
        lastkeydownobject = Nothing
        ' The snapshot must come before any dialog below opens, because it is restored in the
        ' redraw step.
        menus.backupto(backupmenus)
        'Menu Actions
        If menus.action = classmenu.menuaction.selected Then

            ' Dispatch is by item name, so these strings must match SetupMenuItems exactly,
            ' including the spelling "Diagnotics".
            Dim menuname As String = menus.item(menus.curpos).name
            If menuname = "Log Diagnostic Data" Then
                'Log Diagnostic Data
                alist.autolistnextsetting(config.service.recordrawdata, "Log Reading Data", 0, 2, "Next Setting...")
                If alist.action = classalist.actionresult.selected Then
                    'numeric value has been changed
                    alist.autolistnextsetting(config.service.recordtempdata, "Log Temperature Data", 0, 2, "Next Setting...")
                End If
                config.service.save()
            ElseIf menuname = "Run Diagnotics Check" Then
                'Run Diagnotics Check
                frmMenuServiceToolsDiagnostic.ShowDialog()
            ElseIf menuname = "Temperature Probes" Then
                'Temperature Probes
                frmMenuServiceCalibrationProbe.disablesettings = True
                ' disablesettings is set before ShowDialog so the probe dialog sees it when it
                ' opens.
                frmMenuServiceCalibrationProbe.ShowDialog()
            ElseIf menuname = "Record Service / Inspection" Then
                'Record Service / Inspection
                frmMenuServiceToolsRecordservice.ShowDialog()
            ElseIf menuname = "Transfer Logs to USB" Then
                movelogfilestousb()
            ElseIf menuname = "Default Settings..." Then
                frmMenuServiceToolsDefault.ShowDialog()


            End If
            ' Cleared so the quit test below does not see a stale selection.
            menus.action = classmenu.menuaction.none
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            Dim menuname As String = menus.item(menus.curpos).name
            If menuname = lang.names(50) Then

            End If
            menus.action = classmenu.menuaction.none
        End If

        'Menu quit/exit
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            menus.action = classmenu.menuaction.quit
            ' Setting DialogResult on a form shown with ShowDialog closes it. The header timer is
            ' left disabled.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

        'Menu redraw
        If (menus.action <> classmenu.menuaction.quit) Then
            menus.action = classmenu.menuaction.none
            ' SetupMenuItems after the restore re-applies labels and current values. For example,
            ' after reading logging is turned on, item 3 shows "reading".
            menus.restorefrom(backupmenus)
            SetupMenuItems(False)
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            ' Draws the header immediately instead of waiting up to a second for the timer.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Names the six items and sets menus.count to 6, so the seventh box stays hidden. It then
    ''' refreshes the values shown beside the items.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        'Update menu item names etc here.
        menus.title = "Diagnostics Menu"
        menus.item(0).setup("Record Service / Inspection", 0, "", 0)
        menus.item(1).setup("Run Diagnotics Check", 0, "", 0)
        menus.item(2).setup("Temperature Probes", 0, "", 0)
        menus.item(3).setup("Log Diagnostic Data", 1, "", 0)
        menus.item(4).setup("Transfer Logs to USB", 0, "", 0)
        menus.item(5).setup("Default Settings...", 0, "", 0)
        menus.count = 6
        UpdateMenuValues()
    End Sub

    ''' <summary>
    ''' Derives item 3's text from the two logging settings and item 4's enabled state from the log
    ''' folder.
    ''' </summary>
    Public Sub UpdateMenuValues()
        'Update menu item values here.

        'If they can longer be selected then set the menus.item(?).flags = 4
        'Else set it to zero

        If (config.service.recordrawdata <> 0 And config.service.recordtempdata <> 0) Then
            menus.item(3).value = "reading + temp"
        ElseIf config.service.recordrawdata <> 0 Then
            menus.item(3).value = "reading"
        ElseIf config.service.recordtempdata <> 0 Then
            menus.item(3).value = "temp"
        Else
            menus.item(3).value = "none"
        End If

        ' Flag 4 marks the item as not selectable. The Enter, digit, Left and Right key paths
        ' check it, so the transfer cannot be started from the keyboard when the log folder is
        ' absent.
        If System.IO.Directory.Exists("\SDMemory\ADP600\User\Logs") Then
            menus.item(4).flags = 0
        Else
            menus.item(4).flags = 4
        End If
    End Sub


    ''' <summary>
    ''' Created in code rather than by a designer; SetupForm places them and adds them to the form.
    ''' </summary>
    Friend WithEvents picHeader As New System.Windows.Forms.PictureBox
    Friend WithEvents picQuit As New System.Windows.Forms.PictureBox
    Friend WithEvents picHome As New System.Windows.Forms.PictureBox
    Friend WithEvents picSeparator As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu0 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu1 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu2 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu3 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu4 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu5 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu6 As New System.Windows.Forms.PictureBox


    ''' <summary>
    ''' Stops the timer so no header redraw runs after the form starts closing.
    ''' </summary>
    Private Sub frmMenuMaintenanceDiagnostics_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
    End Sub

    ''' <summary>
    ''' SetupMenuItems runs before SetupForm because SetupForm uses menus.count to decide which
    ''' boxes are visible.
    ''' </summary>
    Private Sub frmMenuMaintenanceDiagnostics_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        picProgress.Visible = False
        picProgress.BackColor = mainbackcolour
        PictureBoxWait.Visible = False
        lastkeydownobject = Nothing
        SetupMenuItems(True)
        SetupForm()
    End Sub


    Public Sub SetupForm()
        Dim i As Integer
        'Create menu items here.

        picSeparator.Location = New Point(0, 8 * 87)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(8 * 2, (8 * 88) + 4)
        picQuit.Size = New Size(8 * 27, 76)
        ' Tags -1 and -2 are the ids the handlers test for quit and home. Items use their index.
        picQuit.Tag = -1

        picHome.Location = New Point(8 * 31, (8 * 88) + 4)
        picHome.Size = New Size(8 * 27, 76)
        picHome.Tag = -2

        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)


        picMenu0.Location = New Point(8 * 2, 94)
        picMenu0.Size = New Size(8 * 56, 76)
        picMenu0.Tag = 0

        picMenu1.Location = New Point(8 * 2, 178)
        picMenu1.Size = New Size(8 * 56, 76)
        picMenu1.Tag = 1

        picMenu2.Location = New Point(8 * 2, 262)
        picMenu2.Size = New Size(8 * 56, 76)
        picMenu2.Tag = 2

        picMenu3.Location = New Point(8 * 2, 346)
        picMenu3.Size = New Size(8 * 56, 76)
        picMenu3.Tag = 3

        picMenu4.Location = New Point(8 * 2, 430)
        picMenu4.Size = New Size(8 * 56, 76)
        picMenu4.Tag = 4

        picMenu5.Location = New Point(8 * 2, 514)
        picMenu5.Size = New Size(8 * 56, 76)
        picMenu5.Tag = 5

        picMenu6.Location = New Point(8 * 2, 598)
        picMenu6.Size = New Size(8 * 56, 76)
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


        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        ' With menus.count 6, boxes 0 to 5 are shown and picMenu6 is hidden.
        For i = 0 To picMenuItems.Count - 1
            picMenuItems(i).Visible = i < menus.count
        Next


        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        ' Header is drawn once now because the first tick comes only after the 1000 ms interval.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    ''' <summary>
    ''' Redraws the quit button in the given state: MouseDown passes 2 and MouseUp passes 1.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bitmap As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(bitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, bitmap)
    End Sub
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bitmap As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(bitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, bitmap)
    End Sub

    ''' <summary>
    ''' Shows the pressed look on press. A press that lands on an item's value runs the action at
    ''' once and marks the Click to be ignored.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown, picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picHome.MouseDown
        Dim buttonid As Integer = menus.buttonid(sender)
        noclickevent = False
        ' Id 99 is treated as no usable item and gets no pressed drawing.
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
    Private Sub picMenuItems_MouseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picQuit.MouseUp, picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picHome.MouseUp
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
    ''' Turns a completed tap into an action. Quit sets quit; home sets quit plus the
    ''' return-to-measurement flag; an item sets curpos and selected. Id 99 resets curpos to 0 and
    ''' runs nothing.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picQuit.Click, picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picHome.Click
        If noclickevent Then Exit Sub
        Dim buttonid As Integer = menus.buttonid(sender)
        If buttonid = -1 Then
            menus.action = classmenu.menuaction.quit
        ElseIf buttonid = -2 Then
            menus.action = classmenu.menuaction.quit
            menus.quittomeasurementdisplay = True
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

    End Sub

    ''' <summary>
    ''' Called by the timer and directly after setup and redraws. It repaints the title into the
    ''' shared bitmap and reassigns it to the header box.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' Key presses only show feedback or choose an item. The action itself runs in KeyUp.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If lastkeydownobject Is sender Then Exit Sub
        lastkeydownobject = sender
        showcursor = True
        If e.KeyCode = Keys.Escape Then
            If e.Shift Then
                ' Shift+Escape maps to home; plain Escape maps to quit. Only the pressed look is
                ' drawn here.
                picMenuItems_MouseDown(picHome, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            Else
                picMenuItems_MouseDown(picQuit, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            End If

        ElseIf e.KeyCode >= Keys.D1 And e.KeyCode <= Keys.D9 Then
            ' Example: D3 gives 3, which is at most 6, so curpos becomes 2 and "Temperature
            ' Probes" is highlighted. D7 gives 7, which exceeds 6, so nothing changes.
            If e.KeyCode - Keys.D1 + 1 <= menus.count Then
                menus.curpos = e.KeyCode - Keys.D1 + 1 - 1
                menus.action = classmenu.menuaction.selected
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Completes the key gestures started in KeyDown and clears the repeat guard.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim me2 As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        lastkeydownobject = Nothing
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If

            Case Keys.Enter
                ' Enter runs the current item only if flag 4 is clear.
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                ' Left and Right need flag 2 set and flag 4 clear. The buttons are redrawn after
                ' MenuActions.
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) <> 0 And (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)


            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
                ' Runs MenuActions with the curpos and action chosen in KeyDown, for example D3
                ' runs item 2. D0 gives 0, which passes the count test, but KeyDown set no action
                ' for it.
                If e.KeyCode - Keys.D0 <= menus.count And (menus.item(menus.curpos).flags And 4) = 0 Then
                    MenuActions()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Copies the instrument's log folder to USB, then optionally deletes it. Nothing is copied
    ''' unless exactly one USB disk is found or the user stops retrying.
    ''' </summary>
    Private Sub movelogfilestousb()
        Dim usbfound As Boolean
        Dim retry As Boolean
        Dim usbname As String = ""

        ' Repeats while no single USB disk is found and the user chooses Retry, the button that
        ' returns 1. Any other answer ends the loop with usbfound False.
        Do
            If colourandconnect.usbdisk.singleusbdiskname(usbname) = False Then
                usbfound = False
                If msgpopup.showdialog("Transfer Log Files to USB", _
                                    "Please ensure that a single USB removable storage device is connected to this instrument.", _
                                    "Retry,Cancel", 7, False, False, False, False, False, True) = 1 Then
                    retry = True
                Else
                    retry = False
                End If
                Refresh()
            Else
                usbfound = True
            End If
        Loop Until usbfound Or (usbfound = False And retry = False)


        If usbfound Then
            ' copy log folders to the usb.
            Dim savestate As Byte = config.service.recordtempdata
            config.service.recordtempdata = 0

            picProgress.Visible = True
            drawprogress(picProgress, PictureBoxWait, lang.names(120), "Prepairing...", "")
            Dim startTimer As Stopwatch
            startTimer = New Stopwatch()
            startTimer.Start()
            ' A fixed wait of about two seconds on the calling thread before copying starts.
            Do
                System.Threading.Thread.Sleep(100)
            Loop While startTimer.ElapsedMilliseconds <= 2000

            ' Destination is the USB root, the serial number, Logs, then a yyMMdd_HHmmss
            ' timestamp, so each transfer gets a new folder.
            usbfound = movefilestousb("\SDMemory\ADP600\User\Logs", usbname & "\" & instrument.serialno & "\Logs\" & Now.ToString("yyMMdd_HHmmss"))
            If usbfound Then
                ' Deletion is offered only when the whole copy returned True. Answering Yes (1)
                ' removes the entire log tree, and any delete error is ignored.
                If msgpopup.showdialog("Transfer Log Files to USB", _
                                       "Files transferred to USB." & vbCrLf & vbCrLf & _
                                       "Clear the logs from the instrument?", "Yes,No", 4, False, False, False, False, False, True) = 1 Then
                    Try
                        Directory.Delete("\SDMemory\ADP600\User\Logs", True)
                    Catch ex As Exception
                    End Try
                End If
            End If

            config.service.recordtempdata = savestate
            picProgress.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Recursively copies folder into usbpath, each subfolder's contents before the folder's own
    ''' files. It returns True only if every step it checks succeeds, and stops at the first
    ''' failure. Source files are left in place.
    ''' </summary>
    Private Function movefilestousb(ByVal folder As String, ByVal usbpath As String) As Boolean
        Dim ok As Boolean = True
        Dim d As IO.DirectoryInfo
        Dim subdirs() As IO.DirectoryInfo
        d = New IO.DirectoryInfo(folder)

        subdirs = Nothing
        Try
            ' An unreadable source folder returns False without copying anything.
            subdirs = d.GetDirectories
        Catch ex As Exception
            ok = False
        End Try

        If ok Then
            Dim i As Integer
            For i = 0 To subdirs.Count - 1
                If System.IO.Directory.Exists(usbpath & "\" & subdirs(i).Name) = False Then
                    Try
                        IO.Directory.CreateDirectory(usbpath & "\" & subdirs(i).Name)
                    Catch ex As Exception
                        ok = False
                    End Try
                End If
                ' The result of the recursive call decides whether the loop continues.
                ok = movefilestousb(subdirs(i).FullName, usbpath & "\" & subdirs(i).Name)
                If ok = False Then Exit For
            Next
        End If
        If ok Then
            Dim files() As IO.FileInfo = d.GetFiles
            Try
                ' Creates the destination even for a folder with no subfolders, so empty source
                ' folders still appear on the USB disk.
                If System.IO.Directory.Exists(usbpath) = False Then IO.Directory.CreateDirectory(usbpath)
            Catch ex As Exception
                ok = False
            End Try
            Dim i As Integer
            For i = 0 To files.Count - 1
                Try
                    drawprogress(picProgress, PictureBoxWait, lang.names(120), files(i).Name, "")
                    ' File.Copy without the overwrite argument throws if the target exists, which
                    ' sets ok False and ends the loop.
                    IO.File.Copy(files(i).FullName, usbpath & "\" & files(i).Name)
                Catch ex As Exception
                    ok = False

                End Try
                If ok = False Then Exit For
            Next
        End If

        Return ok
    End Function


End Class
