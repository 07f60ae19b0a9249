' Shows a five-item data menu: viewing saved results and the system log, copying or moving files
' to a USB disk, and exporting saved results plus the system log as CSV files to a single USB
' disk. SetupMenuItems fills the shared menus object and SetupForm lays out fixed picture-box
' buttons over it. The mouse, click, key and idle-timer handlers turn input into menus.curpos and
' menus.action and then call MenuActions. MenuActions snapshots menus into backupmenus and
' performs the action. It then either closes the form with OK or restores the snapshot, rebuilds
' the items and redraws. The noclickevent and lastkeydownobject fields coordinate the paired
' MouseDown/Click and KeyDown/KeyUp events so one press does not act twice.
Imports colourandconnect

Public Class frmMenuData

    Dim presetmenuindex As Integer = 75
    ''' <summary>
    ''' Sender of the last KeyDown not yet matched by a KeyUp; menu_KeyDown ignores further KeyDown
    ''' events from the same sender until menu_KeyUp clears this, so a held key acts only once.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set when MouseDown has already run MenuActions for a touched value, so the Click raised by
    ''' the same press does nothing; cleared at the start of every MouseDown and by the idle timer
    ''' before it simulates Home.
    ''' </summary>
    Dim noclickevent As Boolean

    ''' <summary>
    ''' Carries out whatever menus.action holds; callers must set menus.action, and menus.curpos for
    ''' a selection, before calling, and this routine always leaves the action either quit or none.
    ''' </summary>
    Private Sub MenuActions()
        ' --------------------------------------------------------------------------------
        ' Act on Menu selections
        ' --------------------------------------------------------------------------------
        Dim descr As String
        ' Button code returned by the export confirmation popup; only the values 1 and 32 are
        ' treated specially below.
        Dim warningchoice As Byte
        Dim doit As Boolean
        ' Sixteen-byte buffer, the size of an MD5 digest, filled by Md5HashCalcAndWriteFile and
        ' reused for both exported CSV files.
        Dim Md5Hash(15) As Byte

        ' Message text used by the failure popups of the copy and move cases.
        descr = lang.dialogsnext(227, 1)
        doit = True

        ' --------------------------------------------------------------------------------
        ' Disable Timer while poosing a selection
        ' --------------------------------------------------------------------------------
        timerUpdateHeader.Enabled = False
        ' Both timers stop so the header redraw and the idle exit cannot fire while a modal
        ' subform or a long USB operation runs; they are restarted only on the non-closing path at
        ' the end.
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing
        ' Snapshot of the menu state, restored on the non-closing path so anything the chosen
        ' action changed in menus is undone before the redraw.
        menus.backupto(backupmenus)
        globalheadericon = 34

        ' --------------------------------------------------------------------------------
        ' Perform requested menu action
        ' --------------------------------------------------------------------------------
        If menus.action = classmenu.menuaction.selected Then
            ' Dispatch compares the selected item's displayed name with language strings, so the
            ' lang.names indices here must match those used in SetupMenuItems; a name that matches
            ' no case does nothing.
            Select Case menus.item(menus.curpos).name
                        ' ----------------------------------------------------------------------------------------
                        ' Menu: Tools > Data > Saved Results
                        ' ----------------------------------------------------------------------------------------
                    Case lang.names(13)         ' Saved Results
                        frmMenuDataSaved.ShowDialog()

                        ' ----------------------------------------------------------------------------------------
                        ' Menu: Tools > Data > System Log
                        ' ----------------------------------------------------------------------------------------
                    Case lang.names(196)        ' System Log
                        frmMenuDataSyslog.ShowDialog()

                        ' ----------------------------------------------------------------------------------------
                        ' Menu: Tools > Data > Copy Files to USB
                        ' ----------------------------------------------------------------------------------------
                    Case lang.names(423)        ' Copy Files to USB
                        ' The wait popup is drawn before the blocking copy call and hidden again
                        ' after either outcome.
                        picPopup.Visible = True
                        drawPopupPicBox(picPopup, lang.dialogs(661) & " -> " & lang.names(215) & "...", ftmenubutton)
                        ' On success the action is set to quit and a log entry is added; on
                        ' failure a popup shows the copy failure text.
                        If usbdisk.copyfiles() Then
                            menus.action = classmenu.menuaction.quit
                            syslog.add(classsyslog.types.empty, "Files copied to USB.")
                        Else
                            msgpopup.showdialog(lang.names(283), descr, "", 7, False, False, False, False, False, True)
                        End If
                        picPopup.Visible = False

                        ' ----------------------------------------------------------------------------------------
                        ' Menu: Tools > Data > Move Files to USB
                        ' ----------------------------------------------------------------------------------------
                    Case lang.names(424)        ' Move Files to USB
                        picPopup.Visible = True
                        drawPopupPicBox(picPopup, lang.dialogs(662) & " -> " & lang.names(215) & "...", ftmenubutton)
                        ' Same pattern as the copy case, with the move call and its own failure
                        ' title.
                        If usbdisk.movefiles() Then
                            menus.action = classmenu.menuaction.quit
                            syslog.add(classsyslog.types.empty, "Files moved to USB.")
                        Else
                            msgpopup.showdialog(lang.names(284), descr, "", 7, False, False, False, False, False, True)
                        End If
                        picPopup.Visible = False

                        ' ----------------------------------------------------------------------------------------
                        ' Menu: Tools > Data > Export Saved to CSV
                        ' ----------------------------------------------------------------------------------------
                    Case lang.names(285)        ' Export Saved to CSV
                        doit = True
                        Dim clearexported As Boolean = False
                        ' A return of 1 also clears the exported records afterwards, 32 cancels
                        ' the whole export, and any other value exports while keeping the records.
                        warningchoice = msgpopup.showdialog(menus.selecteditem.name, lang.dialogsnext(663, 1), lang.keyrefsmuli(18, 19), 4, True, False, False, False, False, True)
                        ' Repaints the form where the popup was before the export work starts.
                        Me.Refresh()
                        If warningchoice = 1 Then
                            clearexported = True
                        ElseIf warningchoice = 32 Then
                            doit = False
                        End If

                        If doit Then
                            ' Separate filter objects for saved results and for the system log,
                            ' both with the exported option set to all; the results filter is
                            ' reused by clearfiltered so the same set of records that was exported
                            ' is cleared.
                            Dim filter As New classconfig.classlogoptions.classfilteroptions
                            Dim filtersyslog As New classconfig.classlogoptions.classfilteroptions
                            Dim filename As String = ""
                            Dim usbdiskname As String = ""
                            ' Captured once so the folder and both file names share one timestamp.
                            Dim tijd As Date = Now

                            filter.exported = classconfig.classlogoptions.classfilteroptions.binaryoption.all
                            filtersyslog.exported = classconfig.classlogoptions.classfilteroptions.binaryoption.all

                            ' ---------------------------------------------------------------------------------------------
                            ' Prepare and check file to write
                            ' ---------------------------------------------------------------------------------------------
                            If usbdisk.noofusbdisks(True) = 1 Then
                                If usbdisk.singleusbdiskname(usbdiskname) Then
                                    ' Builds the target folder as disk name, serial number,
                                    ' Exported, four-digit year and two-digit month (month 3
                                    ' becomes 03), ending in a backslash so a file name can be
                                    ' appended directly.
                                    usbdiskname &= "\" & instrument.serialno & "\Exported\" & tijd.Year.ToString("0000") & "\" & tijd.Month.ToString("00") & "\"
                                Else
                                    doit = False
                                End If
                            Else
                                doit = False
                            End If

                            ' ---------------------------------------------------------------------------------------------
                            ' Export to CSV
                            ' ---------------------------------------------------------------------------------------------
                            If doit Then
                                ' filename is empty here, so this yields
                                ' serial_yyMMdd_HHmmss_savedresults.csv, for example a serial and
                                ' the capture time joined by underscores.
                                filename &= instrument.serialno & "_" & tijd.ToString("yyMMdd_HHmmss") & "_savedresults.csv"
                                doit = result.exporttocsv(picExporting, PictureBoxWait, filename, usbdiskname, filter)
                                ' AndAlso computes the hash only after a successful export; a hash
                                ' failure merely skips the log entry, and doit stays True so
                                ' clearing and the system log export still run.
                                If doit AndAlso Md5HashCalcAndWriteFile(usbdiskname & filename, Md5Hash) Then
                                    syslog.add(classsyslog.types.info, "Saved results exported (File " & filename & ", MD5 " & Md5HashFormat(Md5Hash) & ")")
                                End If
                            Else
                                ' Counts the disks again to choose the message: one text for no
                                ' disk, another for several disks or an unreadable name.
                                If usbdisk.noofusbdisks(True) = 0 Then
                                    msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(218, 1), "", 1, False, False, False, False, False, True)
                                Else
                                    msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(224, 2), "", 1, False, False, False, False, False, True)
                                End If
                            End If

                            ' ---------------------------------------------------------------------------------------------
                            ' Clear filtered records
                            ' ---------------------------------------------------------------------------------------------
                            If doit And clearexported Then
                                result.clearfiltered(picExporting, PictureBoxWait, filter)
                                syslog.add(classsyslog.types.empty, "Exported saved results cleared.")
                            End If

                            ' ---------------------------------------------------------------------------------------------
                            ' Export System Log to csv
                            ' ---------------------------------------------------------------------------------------------
                            If doit Then
                                ' Replaces rather than appends to filename, giving the system log
                                ' file the same serial, timestamp and folder as the results file.
                                filename = instrument.serialno & "_" & tijd.ToString("yyMMdd_HHmmss") & "_syslog.csv"
                                doit = syslog.exporttocsv(picExporting, PictureBoxWait, filename, usbdiskname, False, filtersyslog)
                            End If

                            ' doit now reflects the system log export, so a failed export skips
                            ' its hash and log entry.
                            If doit Then
                                If Md5HashCalcAndWriteFile(usbdiskname & filename, Md5Hash) Then
                                    syslog.add(classsyslog.types.info, "System Log exported (File " & filename & ", MD5 " & Md5HashFormat(Md5Hash) & ")")
                                End If
                            End If
                        End If
            End Select
            ' Resets the action after any selection, including quit set by the copy or move cases,
            ' so after a selection only a pending quittomeasurementdisplay flag leads to the
            ' closing branch below.
            menus.action = classmenu.menuaction.none

        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            Select Case menus.item(menus.curpos).name
                Case lang.names(50)      ' Instrument setting

            End Select
            menus.action = classmenu.menuaction.none

        End If

        ' --------------------------------------------------------------------------------
        ' process menu actions
        ' --------------------------------------------------------------------------------

        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay <> 0 Then
            setupzerospanmethods()
            menus.action = classmenu.menuaction.quit
            ' Setting DialogResult on a modally shown form closes it and returns OK to the caller.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            ' Alter displayed values
            menus.action = classmenu.menuaction.none
            ' Restores the snapshot, rebuilds the items so the rights check is reapplied, redraws
            ' the buttons and draws the header at once, since its timer was off.
            menus.restorefrom(backupmenus)
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)

            ' Enable timer again
            timerUpdateHeader.Enabled = True
            ' Hands the idle timer back to kickIdleExit, the same call the input handlers use to
            ' keep the idle exit running.
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the five items in fixed order 0 to 4; these indices are what the picMenu Tag
    ''' values, the number keys and UpdateMenuValues refer to.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        ' ----------------------------------------
        ' Setup displayed menu strings
        ' ----------------------------------------
        menus.clear()
        menus.title = lang.titles(55)
        menus.item(0).setup(lang.names(13), 0, "", 0)         ' Saved Results
        menus.item(1).setup(lang.names(196), 0, "", 0)        ' System Log
        menus.item(2).setup(lang.names(423), 0, "", 0)        ' Copy Files to USB
        menus.item(3).setup(lang.names(424), 0, "", 0)        ' Move Files to USB
        menus.item(4).setup(lang.names(285), 0, "", 0)        ' Export Saved to CSV
        ' The count decides how many of the seven row boxes SetupForm shows and bounds the
        ' number-key checks.
        menus.count = 5
        globalheadericon = 34
        globalheadercolour = COLOUR_HEADER_BROWN
        ' Called last so the readonly flags are added on top of the freshly set up items.
        UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()
        ' Bitmask test on the logged-in user's rights: without the DATA bit, items 1 to 4 become
        ' readonly while item 0, Saved Results, stays usable.
        If (users.member(users.loggedin).rights And classusers.enumrights.DATA) = 0 Then
            menus.item(1).flags = menus.item(1).flags Or classmenu.menuitem.readonly
            menus.item(2).flags = menus.item(2).flags Or classmenu.menuitem.readonly
            menus.item(3).flags = menus.item(3).flags Or classmenu.menuitem.readonly
            menus.item(4).flags = menus.item(4).flags Or classmenu.menuitem.readonly
        End If
    End Sub

    ''' <summary>
    ''' The header timer redraws once a second; the idle timer's interval is left to
    ''' menus.setupIdleExit.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer
    ''' <summary>
    ''' Row boxes in menu-item order, so list index equals menu item index.
    ''' </summary>
    Dim picMenuItems As New System.Collections.Generic.List(Of PictureBox)

    Dim backupmenus As New classmenu
    ''' <summary>
    ''' Same size as picHeader, 480 by 78, and reused by every header tick.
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

    ''' <summary>
    ''' Stops both timers so neither tick handler runs while the form closes.
    ''' </summary>
    Private Sub frmMenuData_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' ----------------------------------------
        ' Close all timers
        ' ----------------------------------------
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' SetupMenuItems must run before SetupForm, because SetupForm reads menus.count for row
    ''' visibility and draws buttons from the menu state.
    ''' </summary>
    Private Sub frmMenuData_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ----------------------------------------
        ' Setup menu variables, set display layout
        ' ----------------------------------------
        picPopup.Visible = False
        picExporting.Visible = False
        lastkeydownobject = Nothing
        SetupMenuItems(True)
        SetupForm()
        menus.setupIdleExit(timerIdleExit, 0)
    End Sub

    ''' <summary>
    ''' Lays out a 480-pixel-wide screen: header at the top, seven 76-pixel rows spaced 84 pixels
    ''' apart from y 94 (94 + 6 × 84 = 598, ending at 674), a separator at 696, and Quit and Home
    ''' side by side at 708; each Tag carries the row index or the quit or home choice.
    ''' </summary>
    Public Sub SetupForm()
        Dim i As Integer

        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        picQuit.Tag = classmenu.choice.quit
        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = classmenu.choice.home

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

        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)
        For i = 0 To picMenuItems.Count - 1
            ' Rows exist for seven items but only those below menus.count are shown; with five
            ' items, rows 5 and 6 are hidden.
            picMenuItems(i).Visible = i < menus.count
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        ' Draws the header once right away, then every 1000 ms through the timer.
        timerUpdateHeader_Tick(New Object, New System.EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    ''' <summary>
    ''' Draws the Quit button into a new bitmap of the box's size in the given state (2 from
    ''' MouseDown, 1 from MouseUp) and shows it through menus.showimage.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        ' --------------------------------------------------------------------------------
        ' Update Quit button state
        ' --------------------------------------------------------------------------------
        Dim bitmap As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(bitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, bitmap)
    End Sub

    ''' <summary>
    ''' Same as updateQuitButton, with the Home caption and icon.
    ''' </summary>
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        ' --------------------------------------------------------------------------------
        ' Update Home button state
        ' --------------------------------------------------------------------------------
        Dim bitmap As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(bitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, bitmap)
    End Sub

    ''' <summary>
    ''' For a menu row, a touch that menus.valuetouched accepts runs MenuActions immediately and
    ''' marks the Click to be skipped; for Quit and Home only the pressed look is drawn, and the
    ''' action waits for Click.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown, picHome.MouseDown, _
        picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown


        Dim id As Integer

        id = menus.buttonid(sender)

        ' --------------------------------------------------------------------------------
        ' Disable idle timer while clicking buttons
        ' --------------------------------------------------------------------------------
        menus.kickIdleExit(timerIdleExit)
        noclickevent = False

        ' --------------------------------------------------------------------------------
        ' Sensor button selected
        ' --------------------------------------------------------------------------------
        If id >= 0 And id <> classmenu.choice.none Then
            If menus.valuetouched(e.X, e.Y, sender, id) Then
                MenuActions()
                noclickevent = True
            End If
            menus.picMenuUpDown(sender, 2)

            ' --------------------------------------------------------------------------------
            ' Quit button selected
            ' --------------------------------------------------------------------------------
        ElseIf id = classmenu.choice.quit Then
            updateQuitButton(2, picQuit)

            ' --------------------------------------------------------------------------------
            ' Home button selected
            ' --------------------------------------------------------------------------------
        ElseIf id = classmenu.choice.home Then
            updateHomeButton(2, picHome)
        End If
    End Sub

    ''' <summary>
    ''' Stops the idle timer, then redraws the released state; it is restarted here only for menu
    ''' rows, while Quit and Home rely on the Click and MenuActions that follow.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQuit.MouseUp, picHome.MouseUp, _
        picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp

        Dim id As Integer

        id = menus.buttonid(sender)
        timerIdleExit.Enabled = False

        ' --------------------------------------------------------------------------------
        ' Sensor button selected
        ' --------------------------------------------------------------------------------
        If id >= 0 And id <> classmenu.choice.none Then
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(timerIdleExit)

            ' --------------------------------------------------------------------------------
            ' Quit button selected
            ' --------------------------------------------------------------------------------
        ElseIf id = classmenu.choice.quit Then
            updateQuitButton(1, picQuit)

            ' --------------------------------------------------------------------------------
            ' Home button selected
            ' --------------------------------------------------------------------------------
        ElseIf id = classmenu.choice.home Then
            updateHomeButton(1, picHome)
        End If
    End Sub

    ''' <summary>
    ''' Skipped when MouseDown already acted; Quit and Home both request quit, and Home also sets
    ''' the homepress bit so MenuActions closes through the quittomeasurementdisplay test.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQuit.Click, picHome.Click, _
        picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click


        Dim id As Integer

        If Not noclickevent Then
            id = menus.buttonid(sender)
            If id = classmenu.choice.quit Then
                menus.action = classmenu.menuaction.quit
            ElseIf id = classmenu.choice.home Then
                menus.action = classmenu.menuaction.quit
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf id <> classmenu.choice.none Then
                menus.curpos = id
                menus.action = classmenu.menuaction.selected
            Else
                menus.curpos = 0
                menus.action = classmenu.menuaction.none
            End If

            If id <> classmenu.choice.none Then
                MenuActions()
            End If
        End If
    End Sub


    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        ' Redraws into the same bitmap and reassigns it so the picture box shows the new header.
        drawHeader(headerbitmap, menus.title, False, False)
        Me.picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' KeyDown only prepares: Escape draws Quit or, with Shift, Home in the pressed state, and
    ''' digits move the highlight; the actual action runs in menu_KeyUp.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' --------------------------------------------------------------------------------
        ' Disable idle timer while handling keydown
        ' --------------------------------------------------------------------------------
        If sender Is lastkeydownobject Then Exit Sub
        lastkeydownobject = sender
        timerIdleExit.Enabled = False
        showcursor = True

        ' --------------------------------------------------------------------------------
        ' Set any requested menu action
        ' --------------------------------------------------------------------------------
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Escape  ' Escape or Esc, exit menu
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If
            ' Digit n selects item n − 1 when n ≤ count: with five items, key 5 gives curpos 4,
            ' and key 6 is ignored.
            Case Windows.Forms.Keys.D1 To Windows.Forms.Keys.D9
                If e.KeyCode - Windows.Forms.Keys.D0 <= menus.count Then
                    menus.curpos = e.KeyCode - Windows.Forms.Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select

        ' --------------------------------------------------------------------------------
        ' Kick idle timer
        ' --------------------------------------------------------------------------------
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' Clears the repeat guard and restarts the idle timer, then performs the action prepared by
    ''' KeyDown or handled here directly.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' --------------------------------------------------------------------------------
        ' Kick idle timer
        ' --------------------------------------------------------------------------------
        Dim dummyargs As New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        lastkeydownobject = Nothing
        menus.kickIdleExit(timerIdleExit)

        ' --------------------------------------------------------------------------------
        ' Set any requested menu action
        ' --------------------------------------------------------------------------------
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Escape  ' Exit menu
                If e.Shift Then
                    ' Routes Escape through the click handler, so Shift+Escape behaves like Home
                    ' and plain Escape like Quit.
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If

            Case Windows.Forms.Keys.Enter   ' Enter value edit
                ' Enter runs the current item unless it is readonly.
                If (menus.item(menus.curpos).flags And classmenu.menuitem.readonly) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Windows.Forms.Keys.Left    ' Change value left
                ' Left and right act only on items flagged as choice lists that are not readonly.
                If ((menus.item(menus.curpos).flags And classmenu.menuitem.choicelist) <> 0) And Not ((menus.item(menus.curpos).flags And classmenu.menuitem.readonly) <> 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Windows.Forms.Keys.Right   ' Change value right
                If ((menus.item(menus.curpos).flags And classmenu.menuitem.choicelist) <> 0) And Not ((menus.item(menus.curpos).flags And classmenu.menuitem.readonly) <> 0) Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Windows.Forms.Keys.Down    ' Scroll down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Windows.Forms.Keys.Up      ' Scroll up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            ' Runs the action KeyDown prepared: pressing 3 with five items sets curpos 2 on
            ' KeyDown, and here 3 ≤ 5 and item 2 not readonly runs Copy Files to USB; key 0 always
            ' passes the bound but KeyDown set no action for it.
            Case Windows.Forms.Keys.D0 To Windows.Forms.Keys.D9    ' Choice list jump
                If e.KeyCode - Windows.Forms.Keys.D0 <= menus.count And Not ((menus.item(menus.curpos).flags And classmenu.menuitem.readonly) <> 0) Then
                    MenuActions()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Lets menus handle the idle expiry, clears noclickevent so the simulated Click is not
    ''' suppressed, then simulates a Home press, which closes the form through the homepress bit.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub
    
End Class
