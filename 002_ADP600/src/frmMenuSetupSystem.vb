' Builds and runs the system setup menu (language, remote display, brightness, screensaver, time
' submenu and clone/restore) on a fixed 480-wide touch layout. Touch and key handlers turn input
' into a row position and an action on the shared menus object, then call MenuActions, which
' disables both timers, backs up the menu state, runs the chosen dialog and saves config.disp.
' Afterwards MenuActions either closes the form with DialogResult.OK or restores the menu,
' rebuilds the items through SetupMenuItems and UpdateMenuValues, redraws the buttons and restarts
' the timers. SetupMenuItems must run before SetupForm, because SetupForm hides rows beyond
' menus.count and draws from the items. The idle timer ends the form by simulating a Home click.
Imports System.ComponentModel
Imports ADP600.colourandconnect
Imports ADP600.AdditionalFormFunctions

Public Class frmMenuSetupSystem
    ''' <summary>
    ''' Preset list number passed to menus.presetmenu whenever the item list is rebuilt.
    ''' </summary>
    Dim presetmenuindex As Integer = 8
    ''' <summary>
    ''' Set on the first KeyDown and cleared on KeyUp, so auto-repeated KeyDown events from the same
    ''' sender are ignored until the key is released.
    ''' </summary>
    Dim lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set when MouseDown has already run the action for a touched value, so the Click that follows
    ''' the same press does not run it a second time.
    ''' </summary>
    Dim noclickevent As Boolean

    Dim WithEvents timerUpdateHeader As New Timer
    Dim WithEvents timerIdleExit As New Timer

    Dim picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Holds a copy of the shared menus state while a dialog opened from MenuActions runs, so it
    ''' can be restored afterwards.
    ''' </summary>
    Dim backupmenus As New classmenu

    ''' <summary>
    ''' Same size as picHeader and reused on every header tick instead of allocating a new bitmap.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)
    Friend WithEvents picHeader As New PictureBox
    Friend WithEvents picQuit As New PictureBox
    Friend WithEvents picHome As New PictureBox

    Friend WithEvents picSeparator As New PictureBox
    Friend WithEvents picMenu0 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu1 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu2 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu3 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu4 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu5 As New System.Windows.Forms.PictureBox
    Friend WithEvents picMenu6 As New System.Windows.Forms.PictureBox

    Private Sub MenuActions()
        Dim tx As String
        Dim oldindex As Integer, newindex As Integer
        Dim listchoices() As String

        Dim smallfontstep(10) As Integer

        ' The timers are stopped while modal dialogs are open, so the header redraw and the idle
        ' exit cannot fire underneath them.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        ' menus is shared, and dialogs such as the time submenu run while it is in use, so its
        ' state is saved here and restored near the end of this method.
        menus.backupto(backupmenus)

        If menus.action = classmenu.menuaction.selected Then
            'selected items from list
            Select Case menus.item(menus.curpos).name
                Case lang.names(31)        'language
                    ' langcodes and listchoices are parallel arrays: entry i of the list shows the
                    ' language whose code is langcodes(i).
                    Dim langcodes() As Integer = lang.selectablelanguages_index
                    listchoices = lang.selectablelanguages_string()

                    ' Finds the row of the currently loaded language in the selectable list, so
                    ' the list opens with the current language highlighted.
                    oldindex = Array.IndexOf(langcodes, lang.englishtoindex(lang.loaded))
                    ' newindex keeps the starting row, so the confirm and reload below run only
                    ' when oldindex differs from it after the list dialog returns.
                    newindex = oldindex
                    alist.autolistfromarray(oldindex, menus.item(menus.curpos).name, _
                                            listchoices, False, True, False)
                    If alist.action = classalist.actionresult.selected Then

                        ' tx is the English name of the chosen entry, which is the form
                        ' loadlanguage takes; config.disp.language is then saved from lang.loaded
                        ' once loading has finished.
                        tx = lang.languagesinenglish(langcodes(oldindex))
                        If newindex <> oldindex Then
                            ' The language is reloaded, logged and saved only when the
                            ' confirmation popup returns 1.
                            If msgpopup.showdialogicons(menus.item(menus.curpos).name, lang.dialogsnext(7, 1), lang.keyrefsmuli(18, 19), 5, False, False, False, 25, 26, 0, 0) = 1 Then
                                lang.loadlanguage(tx)
                                syslog.add(classsyslog.types.ADP600_4_6, "Language changed to " & lang.loaded.ToLower & ".")
                                config.disp.language = lang.loaded
                                config.disp.save(True)
                            End If

                        End If
                    End If
                Case lang.names(224)   'remote display
                    ' Edits config.disp.remotedisp in the range 0 to 2, where 0 switches the
                    ' remote display off and 1 or 2 switch it on.
                    alist.autolist(config.disp.remotedisp, menus.item(menus.curpos).name, _
                         0, 2)
                    If config.disp.remotedisp = 0 Then
                        ' Kill is followed by WaitForExit so the process has really ended before
                        ' its reference is dropped; setting it to Nothing lets a later ON choice
                        ' launch it again.
                        If process_remotedisp IsNot Nothing Then
                            If Not process_remotedisp.HasExited Then
                                process_remotedisp.Kill()
                                process_remotedisp.WaitForExit()
                            End If
                            process_remotedisp = Nothing
                            syslog.add(classsyslog.types.ADP600_4_6, "Remote Display set OFF.")
                        End If
                    Else
                        'launch remote display program
                        If process_remotedisp Is Nothing Then      'do not try to relaunch if process is alreaded launched
                            'config.disp.remotedisp>=1 And process is nothing then lauch dislay
                            process_remotedisp = New System.Diagnostics.Process
                            ' The returned Process is kept so that a later OFF can kill it;
                            ' because launching only happens when the reference is Nothing, a
                            ' change between 1 and 2 does not start a second copy.
                            process_remotedisp = process_remotedisp.Start("\Windows\cerdisp.exe", "-c")
                            syslog.add(classsyslog.types.ADP600_4_6, "Remote Display set ON.")
                        End If
                    End If

                    ' Saved after both branches, so the chosen value persists whether or not a
                    ' process was started or stopped.
                    config.disp.save(True)

                Case lang.names(305) 'display brightness
                    ' Limits the entry to 1 to 100 percent and writes it straight into
                    ' config.disp.backlight.
                    numin.showdialoglimitedrange(menus.item(menus.curpos).name, lang.names(101), _
                        config.disp.backlight, , "", False, False, False, 1, 100, False)
                    ' Maps the percentage into the range 10 to 100 before applying it: 50% gives
                    ' 10 + 0.5 * 90 = 55, and 1% gives 10.9, so the screen is never driven below
                    ' 10.
                    BackLight(10 + config.disp.backlight / 100 * 90)
                    config.disp.save(True)
                    syslog.add(classsyslog.types.ADP600_4_6, "Display brightness set to " _
                          & config.disp.backlight.ToString & ".")

                Case lang.names(428) 'screensaver
                    ' Accepts 0 to 180; UpdateMenuValues shows 0 as lang.values(0) and any other
                    ' value as the number followed by the unit text lang.names(332).
                    numin.showdialoglimitedrange(menus.item(menus.curpos).name, lang.names(101), _
                            config.disp.screensaver, , lang.dialogs(665), False, False, False, 0, 180, False)
                    syslog.add(classsyslog.types.ADP600_4_6, "Screensaver set to " _
                        & config.disp.screensaver.ToString & ".")
                    config.disp.save(True)

                ' Opens the time submenu modally; when it closes, the restore at the end of this
                ' method rebuilds this menu.
                Case lang.names(32) 'system time and menu
                    'call second menu
                    frmMenuSetupSystemTime.ShowDialog()

                ' The Boolean that clonesetup returns is not used here.
                Case lang.names(219)
                    'Clone & Setup
                    clonesetup()

            End Select
            'process the action from the menu
            menus.action = classmenu.menuaction.none
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            'flip value in certain menu items
            Dim sitem As String = menus.item(menus.curpos).name
            ' Left and right presses are consumed here and fall through to the rebuild and redraw
            ' below.
            menus.action = classmenu.menuaction.none
        End If

        'break and return
        If (menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay) Then
            ' Runs when Quit or Home was chosen, or when a quit to the measurement display has
            ' been flagged, for example by the Home button through its homepress bit.
            setupzerospanmethods()
            menus.action = classmenu.menuaction.quit
            ' Setting DialogResult on a modal form closes it, which ends the ShowDialog call that
            ' opened this menu.
            Me.DialogResult = DialogResult.OK
        End If

        ' On any path other than quit, the menu is restored from the backup and rebuilt, so values
        ' changed by a dialog are shown at once.
        If menus.action <> classmenu.menuaction.quit Then
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)

            'run the SetupMenuItems to refill the menu and all its world
            SetupMenuItems()
            menus.drawbuttons(picQuit, picHome, picMenuItems)
            ' Redraws the header immediately instead of waiting up to a second for the next tick.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' Restores a configuration from a USB backup after a confirmation, in two list steps: first a
    ''' backup folder, then an entry inside it, followed by an appended cancel entry. It requires
    ''' exactly one USB disk; with zero or several, or when no folders or entries can be read, it
    ''' shows the lang.dialogsnext(227, 1) error. Before the clone runs it checks that the folder is
    ''' compatible and writes a backout point through usbdisk.backup(). It returns True on every
    ''' path.
    ''' </summary>
    Private Function clonesetup() As Boolean
        Dim backupoptions() As String
        Dim curindex As Integer, newindex As Integer
        Dim userokay As Boolean, breakfromall As Boolean
        Dim errormessage As String

        errormessage = lang.dialogsnext(227, 1)
        userokay = False
        breakfromall = False
        ' The whole procedure runs only when the confirmation popup returns 1.
        If msgpopup.showdialog(menus.item(menus.curpos).name, lang.dialogsnext(229, 2), lang.keyrefsmuli(18, 19), 9) = 1 Then
            ' Exactly one USB disk is required, so the folder path built later is unambiguous;
            ' zero or several disks lead to the error near the end of this method.
            If usbdisk.noofusbdisks() = 1 Then
                backupoptions = usbdisk.restoreoptionsinstr
                'check if there are any backups
                If backupoptions.Length > 0 Then
                    'select the backup to restore from
                    Dim newfineoption() As String = {""}
                    Dim newfineoption_index As Integer = 0
                    newindex = 0
                    curindex = 0
                    userokay = False
                    ' Repeats the folder and entry lists until an entry is confirmed, the folder
                    ' list is quit, or reading a folder fails; choosing the cancel entry goes back
                    ' to the folder list.
                    Do
                        alist.autolistfromarray(curindex, lang.dialogs(235) & "...", backupoptions, False, False, False)
                        If alist.action = classalist.actionresult.selected Then
                            ' Fills newfineoption with the entries inside the chosen folder; a
                            ' False return shows the error and ends the loop through breakfromall.
                            If colourandconnect.usbdisk.restoreoptionsbackup(backupoptions(curindex), newfineoption) Then
                                ' Grows the array by one slot for the cancel label: with three
                                ' entries the upper bound becomes 3, making four slots, and index
                                ' 3 receives lang.keyrefs(26).
                                ReDim Preserve newfineoption(newfineoption.Length)
                                newfineoption(newfineoption.Length - 1) = lang.keyrefs(26)
                                newfineoption_index = 0
                                alist.autolistfromarray(newfineoption_index, backupoptions(curindex), newfineoption, False, False, False)
                                If alist.action = classalist.actionresult.selected Then
                                    ' The cancel row is recognised by its text, so the folder list
                                    ' is shown again with userokay still False.
                                    If alist.items(newfineoption_index).ToString = lang.keyrefs(26) Then
                                        'not up do, just escape  back to the main setup page..
                                        userokay = False
                                    Else
                                        userokay = True
                                    End If
                                End If
                            Else
                                msgpopup.showdialog(lang.dialogs(9), errormessage, "", 9)
                                breakfromall = True
                            End If
                        End If

                    Loop Until userokay Or alist.action = classalist.actionresult.quit Or breakfromall
                    ' curindex and newfineoption_index still hold the confirmed choices, so the
                    ' path is usbdiskname\folder\Backups\entry\ for the folder and entry that were
                    ' picked.
                    If userokay Then
                        Dim usbdiskname As String
                        usbdiskname = ""
                        usbdisk.singleusbdiskname(usbdiskname) 'should not occur, need to do error check just-in-case
                        picPopup.Visible = True
                        drawPopupPicBox(picPopup, lang.dialogs(470), ftmenubutton)
                        ' The compatibility check runs before the backout point is written, so an
                        ' incompatible folder changes nothing and only shows lang.dialogs(474).
                        If usbdisk.clonefoldercompatible(usbdiskname & "\" & backupoptions(curindex) & "\Backups\" & newfineoption(newfineoption_index) & "\") Then
                            'create backup restore point
                            drawPopupPicBox(picPopup, lang.dialogsnext(236, 1), ftmenubutton)
                            'create the backout point
                            usbdisk.backup()
                            ' The backout point has already been written at this step, before
                            ' clonefromfolder runs; a successful clone is logged with the folder
                            ' name.
                            drawPopupPicBox(picPopup, lang.dialogs(238) & backupoptions(curindex) & "...", ftmenubutton)
                            If usbdisk.clonefromfolder(usbdiskname & "\" & backupoptions(curindex) & "\Backups\" & newfineoption(newfineoption_index) & "\") Then
                                syslog.add(classsyslog.types.ADP600_4_10, "Configuration cloned from " & _
                                           backupoptions(curindex) & ".")
                            Else
                                msgpopup.showdialog(lang.dialogs(9), errormessage, "", 7)
                            End If
                        Else
                            msgpopup.showdialog(lang.dialogs(9), lang.dialogs(474), "", 7)
                        End If
                        ' The progress popup is hidden on both the success and the failure path.
                        picPopup.Visible = False
                        'should not occur, need to do error check just-in-case
                    End If

                Else
                    ' No backup folders were found on the single disk.
                    msgpopup.showdialog(lang.dialogs(9), errormessage, "", 7)
                    breakfromall = True
                End If
            Else
                ' Reached when the number of USB disks is not exactly one.
                msgpopup.showdialog(lang.dialogs(9), errormessage, "", 7)
                breakfromall = True
            End If
        End If

        ' Returns True on every path, including cancellation and errors, so the result carries no
        ' success information.
        Return True
    End Function

    ''' <summary>
    ''' init is passed to presetmenu; Load calls this with True, and MenuActions calls it with the
    ''' default False when rebuilding.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        ' tell us which preset list that you want
        ' zero to tell us to restart and update the values only
        menus.presetmenu(presetmenuindex, init)

        ' Rows are referenced by index elsewhere: MenuActions matches them by name, and
        ' UpdateMenuValues writes values and flags to indexes 0 to 5.
        menus.item(0).setup(lang.names(31), 1, globals.selectedlanguageinlocal)    'language
        menus.item(1).setup(lang.names(224), 1, "")    'remotedisplay
        menus.item(2).setup(lang.names(305), 1, "")    'display backlight
        menus.item(3).setup(lang.names(428), 1, "")    'screensaver
        menus.item(4).setup(lang.names(32), 0, "")     'system time and menu
        menus.item(5).setup(lang.names(219), 0, "")    'cloneandrestore

        ' Six items for seven row boxes, so SetupForm hides picMenu6.
        menus.count = 6

        'set menu values
        UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()

        menus.item(0).value = selectedlanguageinlocal        'language
        ' remotedisp lies between 0 and 2, so it picks one of lang.values(0) to lang.values(2) as
        ' its label.
        menus.item(1).value = lang.values(0 + config.disp.remotedisp)

        menus.item(2).value = config.disp.backlight.ToString + "%"

        If config.disp.screensaver = 0 Then

            menus.item(3).value = lang.values(0)
        Else

            menus.item(3).value = config.disp.screensaver.ToString + lang.names(332)

        End If

        ' Greys out clone/restore when usbdisk reports that no restore is available; this code
        ' only ever adds the flag and never clears it.
        If Not colourandconnect.usbdisk.restoreavailable Then
            menus.item(5).flags = classmenu.enumflag.greyout
        End If
    End Sub

    Private Sub frmMenuSetupSystem_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
            Handles MyBase.Closing
        ' Stops both timers so neither ticks against a form that is closing.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    Private Sub frmMenuSetupSystem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'run the setupmenuofrms

        picPopup.Visible = False
        lastkeydownobject = Nothing
        ' Must come before SetupForm, because SetupForm uses menus.count for row visibility and
        ' draws the buttons from the items.
        SetupMenuItems(True)    'to initialize the menu with the objects
        SetupForm()

        ' Arms the idle timer, which ends in timerIdleExit_Tick simulating a Home click.
        menus.setupIdleExit(timerIdleExit)

    End Sub

    Public Sub SetupForm()
        Dim i As Integer

        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)

        ' The tags identify the boxes: quit is -1, home is -2 and the rows use 0 to 6.
        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        picQuit.Tag = -1

        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2

        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)

        ' Rows start at y 94 and are spaced 84 pixels apart with a height of 76, which leaves an 8
        ' pixel gap: 94, 178, 262 and so on up to 598.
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
        ' Only the first menus.count rows are shown; with six items, picMenu6 (index 6) is hidden.
        For i = 0 To picMenuItems.Count - 1
            picMenuItems(i).Visible = i < menus.count
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems)

        'Initialize header
        timerUpdateHeader_Tick(New Object, New EventArgs)
        ' Redraws the header once a second after the immediate draw above.
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    Private Sub updateQuitButton(ByVal buttonstate As Int32, ByVal picQuit As PictureBox)
        Dim quitbitmap As New Bitmap(picQuit.Width, picQuit.Height)

        ' Redraws the quit button in the given pressed or released state into a new bitmap that
        ' fills the box.
        drawiconbutton(quitbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, quitbitmap)
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Int32, ByVal picHome As PictureBox)
        Dim homebitmap As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(homebitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, homebitmap)
    End Sub

    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
            Handles picMenu1.MouseDown, _
                picMenu0.MouseDown, _
                picMenu2.MouseDown, _
                picMenu3.MouseDown, _
                picMenu4.MouseDown, _
                picMenu5.MouseDown, _
                picMenu6.MouseDown, _
                picHome.MouseDown, _
                picQuit.MouseDown

        ' menuitem is a row index, or one of the classmenu.menuoption values for quit, home or the
        ' popup.
        Dim menuitem As Integer = menus.buttonid(sender)
        menus.kickIdleExit(timerIdleExit)
        noclickevent = False
        ' Popup presses are excluded from the row handling here, and Click ignores them as well.
        If menuitem >= classmenu.menuoption.none And menuitem <> classmenu.menuoption.picpopup Then
            ' when it is a true touch
            If menus.valuetouched(e.X, e.Y, CType(sender, PictureBox), menuitem) Then
                MenuActions()
                noclickevent = True
            End If
            menus.picMenuUpDown(CType(sender, PictureBox), classmenu.buttonstate.DOWN)
        ElseIf menuitem = classmenu.menuoption.returntopreviousmenu Then        'back button
            ' Quit and Home only draw their pressed image here; their action runs later in Click.
            updateQuitButton(classmenu.buttonstate.DOWN, picQuit)
        ElseIf menuitem = classmenu.menuoption.returntohomescreen Then        'home button
            updateHomeButton(classmenu.buttonstate.Down, picHome)
        End If
    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As EventArgs) Handles picMenu1.MouseUp, _
    picMenu0.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, _
                picMenu6.MouseUp, picHome.MouseUp, picQuit.MouseUp
        Dim menuitem As Integer = menus.buttonid(sender)

        ' The idle timer is stopped and, for rows, restarted through kickIdleExit; for Quit and
        ' Home it stays stopped until Click decides whether the form closes.
        timerIdleExit.Enabled = False

        If menuitem >= classmenu.menuoption.none And menuitem <> classmenu.menuoption.picpopup Then
            menus.picMenuUpDown(CType(sender, PictureBox), classmenu.buttonstate.Up)
            menus.kickIdleExit(timerIdleExit)
        ElseIf menuitem = classmenu.menuoption.returntopreviousmenu Then
            updateQuitButton(classmenu.buttonstate.Up, picQuit)
        ElseIf menuitem = classmenu.menuoption.returntohomescreen Then
            updateHomeButton(classmenu.buttonstate.Up, picHome)
        End If
    End Sub

    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles picQuit.Click, _
                    picHome.Click, _
                    picMenu0.Click, _
                    picMenu2.Click, _
                    picMenu3.Click, _
                    picMenu4.Click, _
                    picMenu5.Click, _
                    picMenu6.Click, _
                    picMenu1.Click

        ' Skipped when MouseDown has already run the action for this press.
        If Not noclickevent Then
            Dim menuitem As Integer = menus.buttonid(sender)

            If menuitem = classmenu.menuoption.returntopreviousmenu Then
                'when the user touches 'up'
                menus.action = classmenu.menuaction.quit
            ElseIf menuitem = classmenu.menuoption.returntohomescreen Then
                'when the user touches 'home'
                menus.action = classmenu.menuaction.quit
                ' ORs the homepress bit into the flags so that MenuActions, and possibly the menus
                ' that opened this one, return straight to the measurement display.
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf menuitem <> classmenu.menuoption.picpopup Then
                menus.curpos = menuitem
                menus.action = classmenu.menuaction.selected
            Else
                ' A popup click clears the position and the action, and MenuActions is not run for
                ' it.
                menus.curpos = classmenu.menuoption.none
                menus.action = classmenu.menuaction.none
            End If
            'run the menu actions
            If menuitem <> classmenu.menuoption.picpopup Then MenuActions()
        End If
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        ' Redraws the title into the shared bitmap on each tick and shows it in picHeader.
        drawHeader(headerbitmap, menus.title)

        picHeader.Image = headerbitmap
    End Sub
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If lastkeydownobject Is sender Then Exit Sub
        lastkeydownobject = sender
        timerIdleExit.Enabled = False
        'show the cursor if a key is pressed
        showcursor = True

        Select Case e.KeyCode

            Case Keys.Escape
                If e.Shift Then
                    ' Escape shows the pressed state of Quit, and Shift+Escape that of Home; the
                    ' matching Click is sent on KeyUp.
                    picMenuItems_MouseDown(picHome, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case Keys.D1 To Keys.D9
                ' Keys 1 to 9 highlight a row only if it exists: key 3 gives curpos 2 when at
                ' least three items exist, while key 7 is ignored with six items; the action
                ' itself runs on KeyUp.
                If (e.KeyCode - Keys.D0) <= menus.count Then
                    menus.curpos = e.KeyCode - Keys.D1
                    menus.action = classmenu.menuaction.selected
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If

            Case Else
                'add cases above if you want to add more special effects for certain keys

        End Select

        ' The idle timer is only re-armed when no quit is pending.
        If menus.action <> classmenu.menuaction.quit Then menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim me1 As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)

        ' Clearing this allows the next KeyDown of the same key to be handled again.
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
                ' Greyed-out rows, such as clone/restore when no restore is available, cannot be
                ' activated with Enter.
                If (menus.item(menus.curpos).flags And classmenu.enumflag.greyout) = 0 Then
                    'function changes only when it is not greyed out (mostly the log pages.
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                ' Left and right only act on rows flagged rightselect and not greyed out.
                If ((menus.item(menus.curpos).flags And classmenu.enumflag.rightselect) <> 0 And _
                    ((menus.item(menus.curpos).flags And classmenu.enumflag.greyout) <> 0) = False) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If
            Case Keys.Right
                If ((menus.item(menus.curpos).flags And classmenu.enumflag.rightselect) <> 0 And _
                    ((menus.item(menus.curpos).flags And classmenu.enumflag.greyout) <> 0) = False) Then

                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems)
                End If

            Case Keys.Down
                ' Moves the highlight and redraws the buttons without running any action.
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems)
            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems)
            Case Keys.D0 To Keys.D9
                ' Runs the action that KeyDown stored for the digit; MenuActions acts only when
                ' that action is selected, left or right, and otherwise just rebuilds the menu.
                If (e.KeyCode - Keys.D0) <= menus.count And _
                    ((menus.item(menus.curpos).flags And classmenu.enumflag.greyout) <> 0) = False Then

                    MenuActions()
                End If
            Case Else
                'add cases above if you want to add more special effects for certain keys

        End Select
    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        ' noclickevent is cleared before the simulated Home click, so a suppression left over from
        ' an earlier touch cannot block the idle exit.
        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)

    End Sub

End Class
