Imports System.IO
Imports System.Text
Imports System.Xml

''' <summary>
''' Help menu form. Its items live in the shared menus object, and the form closes with DialogResult
''' OK on Quit, Home or idle exit.
''' </summary>
Public Class frmMenuHelp

#Region "Variables and Constants"
    'weather variables
    Dim city As String = ""
    Dim temp As String = ""
    Dim windspeed As String = ""
    Dim winddir As String = ""
    Dim cloudcover As String = ""
    Dim precipitation As String = ""
    Dim searchlocation As String = "Tunbridge Wells,UK"
    Dim lastkeydownobject As Object = Nothing 'used to prevent repeated keydown events
    Dim noclickevent As Boolean 'used to disable the click event on the last pressed button
    WithEvents timerUpdateHeader As New Timer()
    WithEvents timerIdleExit As New Timer() 'Timer for exiting the menu after idle time
    Dim picMenuItems As New List(Of System.Windows.Forms.PictureBox)
    Dim backupmenus As New classmenu 'used for the 'backupto' option value. 

    'header display objects and components
    Dim headerbitmap As New Bitmap(480, 78)
#End Region

#Region "Menu Actions (menu item selected, left/right arrow keys)"
    Private Sub MenuActions()
        ' Both timers stop so the header redraw and idle exit do not fire during nested dialogs.
        ' They restart at the end only if the form stays open.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing 'clear the key currently pressed so it does not repeat

        'save backupmenus.
        menus.backupto(backupmenus)

        '------------------------------------------------------------------------------
        'Actions: perform an action based on the selected menu or menu item.
        'What action is required? Selected menu or menu item? 
        '  -- Left, right or Enter key pressed? 
        '  -- Set an action
        '  -- Allow repeating key presses if required (e.g. increment/decrement)
        If menus.action = classmenu.menuaction.selected Then
            Select Case menus.item(menus.curpos).name
                Case lang.names(4) 'Help Data"
                    frmMenuHelpData.ShowDialog()
                Case lang.names(286) 'Customer Support Contact Information"
                    frmMenuHelpContact.ShowDialog()
                Case lang.names(287) 'User Guides
                    UserGuideMenu()
                Case lang.names(312) 'PC Software
                    PCSoftwareMenu()
                Case "Current Weather"
                    'Need to configure tablet for wireless connection to internet
                    'Build an alpha input dialog requesting user enter location
                    alphain.text = searchlocation
                    alphain.title = "Current Weather"
                    alphain.caption = "Location:"
                    ' The location is limited to 30 characters.
                    alphain.maxtextlen = 30
                    alphain.showdialog()
                    If alphain.action = classalphain.alphainaction.enter Then
                        ' The typed text is kept as the next prompt's default even if the lookup
                        ' fails.
                        searchlocation = alphain.text
                        ' On success the fields hold the values shown. On failure they may be
                        ' partly overwritten, and only the error is shown.
                        If CollectWeatherData(searchlocation, city, temp, windspeed, winddir, cloudcover, precipitation) Then
                            msgpopup.showdialog("Current Weather", "The weather in " & city & " currently..." & vbCrLf & "   Temperature: " & temp & vbCrLf & _
                            "   Rain: " & precipitation & vbCrLf & "   Cloud: " & cloudcover & vbCrLf & "   Wind: " & winddir & " " & windspeed, "OK", classmsgpopup.msgicon.info, False, False, False, False, False, True)
                        Else
                            msgpopup.showdialog("Current Weather", "An error occured whilst collecting weather data.", "OK", classmsgpopup.msgicon.error, False, False, False, False, False, True)
                        End If
                    End If
            End Select

            ' The action is cleared once handled, so the refresh below does not repeat it.
            menus.action = classmenu.menuaction.none
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            'left or right keys pressed over a value field...
            'increase or decrease the current value.
            Select Case menus.item(menus.curpos).name

            End Select

            menus.action = classmenu.menuaction.none
        End If

        '------------------------------------------------------------------------------
        'Quit: quit? 
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = DialogResult.OK
        End If

        '------------------------------------------------------------------------------
        'Refresh current display
        If menus.action <> classmenu.menuaction.quit Then
            menus.action = classmenu.menuaction.none
            ' This restores what was saved before the action ran, and the items are then rebuilt
            ' and drawn from it.
            menus.restorefrom(backupmenus)
            Me.SetupMenuItems()
            menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, 0)
            ' This draws the header at once rather than waiting up to a second for the next tick.
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            ' Restarts the idle timer that was stopped at the start.
            menus.kickIdleExit(Me.timerIdleExit)
        End If
    End Sub
#End Region

#Region "User Guide/TDS Menu"
#End Region

#Region "PC Software Menu"

#End Region

#Region "Menu Object Definitions and Updates"
    'Menu Object Definitions:
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        menus.clear()

        'Set menu title, buttons
        menus.title = lang.names(5)
        ' Item order sets the index, so keys 1 to 4 and Tags 0 to 3 map to these items. A count of
        ' 4 hides picMenu4 to picMenu6.
        menus.item(0).setup(lang.names(4), 0, "", 0) 'Help Data"
        menus.item(1).setup(lang.names(286), 0, "", 0) 'Customer Support Contact Information"
        menus.item(2).setup(lang.names(287), 0, "", 0) 'User Guide/TDS"
        menus.item(3).setup(lang.names(312), 0, "", 0) 'PC Software"
        menus.count = 4
        globalheadericon = 9

        UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()
    End Sub

#End Region

#Region "Form and event Handlers"
    'Form and event Handlers
    Private Sub frmMenuHelp_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops both timers so neither ticks after the form closes.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub


    Private Sub frmMenuHelp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.lastkeydownobject = Nothing
        ' Items must be set up before SetupForm, which uses menus.count to hide unused rows.
        SetupMenuItems(True)
        SetupForm()
        menus.setupIdleExit(Me.timerIdleExit, 0)
    End Sub

    'Form Setup:
    '   Layout Menu Items
    '   Backcolor
    '   Buttons

    Public Sub SetupForm()
        ' The layout is fixed in pixels for the 480 x 800 client area.
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)
        picQuit.Location = New Point(16, 708)
        picQuit.Size = New Size(216, 76)
        ' Tags -1 and -2 are the ids the handlers test for Quit and Home. Menu Tags 0 to 6 match
        ' item indices.
        picQuit.Tag = -1
        picHome.Location = New Point(248, 708)
        picHome.Size = New Size(216, 76)
        picHome.Tag = -2


        'Setup main interface
        picHeader.Location = New Point(0, 0)
        picHeader.Size = New Size(480, 78)
        ' Rows are 84 px apart (76 high plus an 8 px gap). The seventh row at 598 ends at 674,
        ' above the separator at 696.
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


        'Add menu controls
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

        'Pick up background colours and setup controls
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
        Dim i As Integer
        For i = 0 To picMenuItems.Count - 1
            ' Only the first menus.count boxes are shown.
            picMenuItems(i).Visible = (i < menus.count)
        Next


        'setup buttons
        menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, 0)

        'setup timer for updating the title display
        timerUpdateHeader_Tick(New Object(), New EventArgs())
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
    End Sub

    'update the quit button
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim buttonbitmap As New Bitmap(picQuit.Width, picQuit.Height)

        ' State 2 is passed on press and 1 on release.
        drawiconbutton(buttonbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, buttonbitmap)
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim buttonbitmap As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(buttonbitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, buttonbitmap)
    End Sub

    'Interface controls!!
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picHome.MouseDown, picQuit.MouseDown
        Dim buttonid As Integer = menus.buttonid(sender)
        menus.kickIdleExit(Me.timerIdleExit)
        ' A touch on a value control runs the action at once, and noclickevent then stops the
        ' following Click from running it a second time. Id 99 is excluded here and in the other
        ' handlers.
        noclickevent = False

        'Touch checks for increasing/decreasing value controls
        'Call MenuActions if touched one is touched.
        If buttonid >= 0 And buttonid <> 99 Then
            If menus.valuetouched(e.X, e.Y, sender, buttonid) Then
                MenuActions()
                noclickevent = True
            End If

            'update the background
            menus.picMenuUpDown(sender, 2)
        ElseIf buttonid = -1 Then
            updateQuitButton(2, Me.picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(2, Me.picHome)
        End If

    End Sub

    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picHome.MouseUp, picQuit.MouseUp
        Dim buttonid As Integer = menus.buttonid(sender)
        ' The idle timer stops on release and restarts only for menu items, since Quit and Home
        ' lead to closing.
        timerIdleExit.Enabled = False

        If buttonid >= 0 And buttonid <> 99 Then
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(Me.timerIdleExit)
        ElseIf buttonid = -1 Then
            updateQuitButton(1, Me.picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(1, Me.picHome)
        End If
    End Sub

    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        If noclickevent = False Then
            Dim buttonid As Integer = menus.buttonid(sender) 'get the button id
            If buttonid = -1 Then
                menus.action = classmenu.menuaction.quit
            ElseIf buttonid = -2 Then
                menus.action = classmenu.menuaction.quit
                ' Home quits like Quit but also sets the homepress flag, ORed in so flags already
                ' set are kept.
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf buttonid <> 99 Then
                menus.curpos = buttonid
                menus.action = classmenu.menuaction.selected
            Else
                ' Id 99 only resets the cursor and runs no action.
                menus.curpos = 0  'reset for narrow screen devices
                menus.action = classmenu.menuaction.none
            End If
            If buttonid <> 99 Then
                MenuActions()
            End If
        End If
    End Sub

    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(Me.headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        'repeat detection is a bit crude, but it works
        If lastkeydownobject IsNot sender Then
            lastkeydownobject = sender

            menus.kickIdleExit(Me.timerIdleExit)
            showcursor = True
            Select Case e.KeyCode
                Case Keys.Escape 'Exit
                    If e.Shift Then
                        ' On key press, Escape only shows Quit (or Home with Shift) as pressed.
                        ' The quit itself happens on release through the Click handler.
                        picMenuItems_MouseDown(Me.picHome, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                    Else
                        picMenuItems_MouseDown(Me.picQuit, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                    End If
                Case Keys.D1 To Keys.D9 'all other keys... so what if anything do we do with them?
                    ' Keys.D1 is 49, so subtracting 48 gives the digit and subtracting 49 gives a
                    ' zero-based index. Pressing 3 (code 51) passes 3 <= count 4 and selects item
                    ' 2.
                    If e.KeyCode - 48 <= menus.count Then  'little bit of coding trickery here...
                        menus.curpos = e.KeyCode - 49
                        menus.action = classmenu.menuaction.selected
                        menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, 0)
                    End If
            End Select
        End If
    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim m As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        Me.lastkeydownobject = Nothing
        menus.kickIdleExit(Me.timerIdleExit)

        'auto-repeat keys - currently left and right...
        Select Case e.KeyCode
            Case Keys.Escape 'Exit
                If e.Shift Then
                    picMenuItems_Click(Me.picHome, Nothing)
                Else
                    picMenuItems_Click(Me.picQuit, Nothing)
                End If
            Case Keys.Enter 'select menu...
                ' Items with flag value 4 set take no Enter, Left, Right or digit action from the
                ' keyboard.
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            ' Left and Right act only on items with flag 2 set and flag 4 clear.
            Case Keys.Left
                'can't use left/right as shortcuts when an advanced input key is required
                If (menus.item(menus.curpos).flags And 2) <> 0 _
                    And (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()

                    'refresh info entry/menu item buttons 
                    menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, 0)
                End If
            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) <> 0 _
                    And (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    'refresh info entry/menu item buttons 
                    menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, 0)
                End If
            'Direction keys
            Case Keys.Down
                menus.Menu_Down()
                menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, 0)
            Case Keys.Up
                menus.Menu_Up()
                menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems, 0)
            Case Keys.D0 To Keys.D9 'all other keys... so what if anything do we do with them?
                ' For digits 1 to 9, KeyDown only stores the selection and this runs it on
                ' release. Key 0 also passes the count test, so MenuActions then runs with
                ' whatever action is pending.
                If (e.KeyCode - 48 <= menus.count) And ((menus.item(menus.curpos).flags And 4) = 0) Then  'little bit of coding trickery here...
                    MenuActions()
                End If
        End Select
    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(Me.timerIdleExit)
        noclickevent = False
        ' The idle timeout acts as a Home press. noclickevent is cleared first so the click is not
        ' suppressed.
        picMenuItems_Click(Me.picHome, Nothing)
    End Sub

    ''' <summary>
    ''' Loops between the guide folder list and the per-guide options. Result is never reset inside
    ''' the loop and quit is only set at the end, so this returns True only when it ends because
    ''' quittomeasurementdisplay is set.
    ''' </summary>
    Public Function UserGuideMenu() As Boolean 'allows for .PDF's or more than 1, or not .PDF (no viewer for those formats on 
        Dim dirinfo As IO.DirectoryInfo
        Dim manufolder As String = "", manufoldername As String = "", manufolderlist As IO.DirectoryInfo() = Nothing
        Dim singlefolder As Boolean
        Dim result As Boolean = True, guiderequired As Boolean = False
        Dim selectedmanuguide As String = ""
        Dim listpos As Integer = 0

        Dim quit As Boolean
        Dim selectnone As Integer = 0
        Dim selectview As Integer = 1
        Dim selectsend As Integer = 2
        Dim selection As Integer = selectnone


        '1: if multiple manufolders found display the list.
        '2: if a single manufolder is found, check if there's a subfolder named Bitmaps. If not, list the PDF's in the folder. If there are more than 1 at the 
        Do
            selection = selectnone
            singlefolder = False
            'select the directory and manuguide to view from the list.
            quit = False

            'if the Manuals folder exists, select the manufolder.
            If Directory.Exists("\SDMemory\ADP600\User Guides") Then
                dirinfo = New IO.DirectoryInfo("\SDMemory\ADP600\User Guides")
                ' Only subfolders whose names start with the first three characters of the model
                ' are listed, so a model "XYZ123" matches "XYZ*". The model must be at least three
                ' characters long, or Substring throws.
                manufolderlist = dirinfo.GetDirectories(globals.instrument.model.Substring(0, 3) & "*")
            Else
                result = False
            End If

            selectedmanuguide = ""
            'is there more than 1 folder with manufiles?
            If result AndAlso manufolderlist.Length > 0 Then
                If manufolderlist.Length = 1 Then
                    'if there's 1, then that's the folder we want...
                    manufoldername = manufolderlist(0).Name
                    manufolder = manufolderlist(0).FullName
                    singlefolder = True
                ElseIf manufolderlist.Length > 1 Then
                    'if there's 2 or more, provide a selection list.
                    Dim manufolders As String() = New String(manufolderlist.Length - 1) {}
                    For i As Integer = 0 To manufolderlist.Length - 1
                        manufolders(i) = manufolderlist(i).Name
                    Next
                    'call up the autolist
                    alist.autolistfromarray(listpos, lang.dialogs(418), manufolders, False, False, False) '"Select the user guides to view"
                    If alist.action = classalist.actionresult.selected Then
                        manufoldername = manufolderlist(listpos).Name
                        manufolder = manufolderlist(listpos).FullName
                    Else
                        'don't bother proceeding if no folder is selected.
                        result = False
                    End If
                End If
            Else
                msgpopup.showdialog(lang.dialogs(9), lang.dialogs(419), lang.keyrefs(16), classmsgpopup.msgicon.none, False, False, False, False, False, True)
                result = False
            End If

            'next level
            If result Then
                Dim haspdf As Boolean = False, folderok As Boolean = True

                'check folder validity
                dirinfo = New IO.DirectoryInfo(manufolder)
                Dim manusubfolders As IO.DirectoryInfo() = dirinfo.GetDirectories()
                ' The on-screen view needs exactly one subfolder, named Bitmaps with
                ' case-sensitive matching, and haspdf records this.
                If manusubfolders.Length = 1 Then
                    If manusubfolders(0).Name = "Bitmaps" Then
                        haspdf = True
                    End If
                End If
                'check for .pdf file in the folder
                Dim manufiles As IO.FileInfo() = dirinfo.GetFiles("*.pdf")
                ' The USB copy needs exactly one PDF. With none or several, selectedmanuguide
                ' stays empty.
                If manufiles.Length = 1 Then
                    selectedmanuguide = manufiles(0).FullName
                End If

                'are there two files? (eg a .txt file and a .pdf file?)
                If haspdf And (selectedmanuguide = "") Then
                    selection = selectview
                    folderok = False
                End If

                'check folder, only process if the folder is gucci
                If folderok Then
                    'display information on the manumodels
                    Dim menuitemcount As Integer = 0
                    ' This has room for at most two options. The ReDim trims unused slots, and
                    ' with neither option the array becomes empty.
                    Dim menuitems As String() = New String(2) {}
                    If selectedmanuguide <> "" Then
                        menuitems(menuitemcount) = lang.dialogs(420) 'view PDF guide
                        menuitemcount += 1
                    End If
                    If haspdf Then
                        menuitems(menuitemcount) = lang.dialogs(421)
                        menuitemcount += 1
                    End If
                    'resize the array and redisplay

                    ReDim Preserve menuitems(menuitemcount - 1)

                    'call up the menu system..""
                    alist.autolistfromarray(listpos, manufoldername, menuitems, False, False, False)
                    ' Quitting this list ends the loop only for a single folder. Otherwise the
                    ' folder list is shown again.
                    If alist.action = classalist.actionresult.selected Then
                        Dim selalistitem As classalist.classitem = CType(alist.items(listpos), classalist.classitem)
                        ' Options are matched by their displayed text, so lang.dialogs(420) and
                        ' (421) must differ. The 421 text opens the viewer and the 420 text copies
                        ' the PDF to USB.
                        If selalistitem.value = lang.dialogs(421) Then
                            selection = selectview
                        ElseIf selalistitem.value = lang.dialogs(420) Then
                            selection = selectsend
                        End If
                    ElseIf alist.action = classalist.actionresult.quit And singlefolder Then
                        'geez this is all so messy...  
                        result = False
                    End If
                End If 'folder check

                'the 'view' option
                If selection = selectview Then
                    frmMenuHelpUserguide.userguidepath = manufolder
                    frmMenuHelpUserguide.ShowDialog()
                ElseIf selection = selectsend Then
                    copyPDFToUSB(selectedmanuguide)
                End If

                'avoid loops - if quit is hit and can't monkey with manuals, drop out.
                If singlefolder And folderok = False Then
                    result = False
                End If

            End If

            If result = False Or menus.quittomeasurementdisplay Then
                quit = True
            End If
        Loop Until quit = True

        Return result
    End Function


    ''' <summary>
    ''' Copies one file to the single attached USB disk, looping until it is copied, skipped or the
    ''' user gives up.
    ''' </summary>
    Private Function copyPDFToUSB(ByVal filename As String) As Boolean
        Dim drivename As String = ""
        Dim doquitq As Boolean = False
        Dim msgresult As Byte

        ' msg first holds the text shown when no disk is found, then the copy-error text once a
        ' disk is found. These are the same texts PCSoftwareMenu uses.
        Dim msg As String = lang.dialogsnext(218, 1)
        ' This stays True when the disk has no file of that name, so the copy goes ahead without
        ' asking.
        Dim dooverwrite As Boolean = True

        'Keep connected... 
        Do
            If usbdisk.singleusbdiskname(drivename) Then
                'started copying the file
                msg = lang.dialogsnext(227, 1)
                Try
                    ' From here drivename holds the full target path.
                    drivename = drivename & "\" & Path.GetFileName(filename)
                    'check that the file isn't present, and if it is, is it a problem?
                    If File.Exists(drivename) Then
                        ' The first key overwrites. Any other answer skips the copy and leaves the
                        ' loop with no further message.
                        msgresult = msgpopup.showdialog(lang.dialogs(420), lang.dialogsnext(304, 1), lang.keyrefsmuli(16, 17), classmsgpopup.msgicon.question, False, False, False, False, False, True)
                        If msgresult = classmsgpopup.msgresult.key1 Then
                            'write the file over the top
                            dooverwrite = True
                        Else
                            'send elsewhere. 
                            dooverwrite = False
                        End If
                    End If

                    'should we copy? 
                    If dooverwrite Then
                        File.Copy(filename, drivename, True)
                        msgpopup.showdialog(lang.dialogs(420), lang.dialogs(422), lang.keyrefs(16), classmsgpopup.msgicon.info, False, False, False, False, False, True)
                    End If
                    doquitq = True
                Catch ex As Exception
                    ' The second key of the pair retries from disk detection, and any other answer
                    ' gives up.
                    If msgpopup.showdialog(lang.dialogs(420), msg, lang.keyrefsmuli(17, 24), classmsgpopup.msgicon.warning, False, False, False, False, False, True) <> classmsgpopup.msgresult.key2 Then
                        doquitq = True
                    End If
                End Try
            Else
                If msgpopup.showdialog(lang.dialogs(420), msg, lang.keyrefsmuli(17, 24), classmsgpopup.msgicon.warning, False, False, False, False, False, True) <> classmsgpopup.msgresult.key2 Then
                    doquitq = True
                End If
            End If
        Loop Until doquitq = True
    End Function

    ''' <summary>
    ''' On any exception this returns False, and any ByRef fields assigned before the failure keep
    ''' their new values.
    ''' </summary>
    Private Function CollectWeatherData(ByVal location As String, ByRef city As String, ByRef temperature As String, ByRef windspeed As String, ByRef winddir As String, ByRef cloudcover As String, ByRef precipitation As String) As Boolean
        'It would be better to do it more cleancode, but as an emergency method, getting the weather data for use on site. 
        Dim result As Boolean = True
        Dim responseString As String

        ' units=metric asks for metric values, and mode=xml asks for the XML reply parsed below.
        Try
            'for international and pressure development in the future I'll need a way to turn locations into postcodes.
            Dim httpReq As Net.HttpWebRequest = CType(Net.WebRequest.Create("http://api.openweathermap.org/data/2.5/weather?q=" & Uri.EscapeDataString(location) & _
            "&units=metric&mode=xml&APPID=YOUR_OPENWEATHERMAP_APP_ID"), Net.HttpWebRequest)
            httpReq.Accept = "text/xml, image/gif, image/x-xbitmap, image/jpeg, image/pjpeg, */*"
            ' The timeout is in milliseconds: one second for the request, after which it throws
            ' and the function returns False.
            httpReq.Timeout = 1000
            Dim httpResp As Net.HttpWebResponse = CType(httpReq.GetResponse(), Net.HttpWebResponse)
            Dim data As IO.StreamReader = Nothing
            Try
                data = New IO.StreamReader(httpResp.GetResponseStream)
                responseString = data.ReadToEnd()
            Finally
                If data IsNot Nothing Then data.Close()
                httpResp.Close()
            End Try



            'Now parse the XML.... the way this is dealt with will depend on 
            Dim xmlout As New XmlDocument
            ' With no resolver, LoadXml fetches no external DTDs or entities referenced by the
            ' response.
            xmlout.XmlResolver = Nothing
            xmlout.LoadXml(responseString)
            Dim elemlist As XmlNodeList

            'city
            elemlist = xmlout.GetElementsByTagName("city")
            city = elemlist.Item(0).Attributes.GetNamedItem("name").Value
            'temperature
            temperature = xmlout.GetElementsByTagName("temperature").Item(0).Attributes.GetNamedItem("value").Value.ToString
            'windspeed
            windspeed = xmlout.GetElementsByTagName("wind").Item(0).ChildNodes(0).Attributes.Item(1).Value
            ' Wind values are read by child and attribute position, not by name, so they depend on
            ' the exact element order of the reply. A missing node throws and is caught below.
            winddir = xmlout.GetElementsByTagName("wind").Item(0).ChildNodes(2).Attributes.Item(2).Value
            'cloud
            cloudcover = xmlout.GetElementsByTagName("clouds").Item(0).Attributes.GetNamedItem("name").Value.ToString
            'precipitation
            precipitation = xmlout.GetElementsByTagName("precipitation").Item(0).Attributes.GetNamedItem("mode").Value.ToString
        Catch ex As Exception
            result = False
        End Try

        Return result
    End Function


    'menu intro:
    Public Function PCSoftwareMenu() As Boolean 'allows for .PDF's or more than 1, or not .PDF (no viewer for those formats on 
        ' Loops over the subfolders of User Software, showing each one's details with an optional
        ' USB copy. Returns True when a single folder has been shown or quittomeasurementdisplay
        ' is set, and False otherwise.
        Dim dirinfo As IO.DirectoryInfo
        Dim manufolder As String = "", manufoldername As String = "", manufolderlist As IO.DirectoryInfo() = Nothing
        Dim singlefolder As Boolean
        Dim result As Boolean = True, guiderequired As Boolean = False
        Dim selectedmanuguide As String = ""
        Dim listpos As Integer = 0

        Dim quit As Boolean
        Dim selectnone As Integer = 0
        Dim selectview As Integer = 1
        Dim selectsend As Integer = 2
        Dim selection As Integer = selectnone


        '1: if multiple manufolders found display the list.
        '2: if a single manufolder is found, check if there's a subfolder named Bitmaps. If not, list the PDF's in the folder. If there are more than 1 at the 
        Do
            selection = selectnone
            singlefolder = False
            'select the directory and manuguide to view from the list.
            quit = False

            'if the Manuals folder exists, select the manufolder.
            If Directory.Exists("\SDMemory\ADP600\User Software") Then
                dirinfo = New IO.DirectoryInfo("\SDMemory\ADP600\User Software")
                ' Every subfolder is listed here, with no model filter.
                manufolderlist = dirinfo.GetDirectories()
            Else
                result = False
            End If

            selectedmanuguide = ""
            If result Then
                'is there more than 1 folder with manufiles?
                If manufolderlist.Length = 1 Then
                    'if there's 1, then that's the folder we want...
                    manufoldername = manufolderlist(0).Name
                    manufolder = manufolderlist(0).FullName
                    singlefolder = True
                ElseIf manufolderlist.Length > 1 Then
                    'if there's 2 or more, provide a selection list.
                    Dim manufolders As String() = New String(manufolderlist.Length - 1) {}
                    For i As Integer = 0 To manufolderlist.Length - 1
                        manufolders(i) = manufolderlist(i).Name
                    Next
                    'call up the autolist
                    alist.autolistfromarray(listpos, lang.names(312), manufolders, False, False, False) '"Select the PC Software to view"
                    If alist.action = classalist.actionresult.selected Then 'to OK button should have been pressed.
                        manufoldername = manufolderlist(listpos).Name
                        manufolder = manufolderlist(listpos).FullName
                    Else
                        'don't bother proceeding if no folder is selected.
                        result = False
                    End If
                End If
            Else
                msgpopup.showdialog(lang.dialogs(9), "No PC software installed.", lang.keyrefs(16), classmsgpopup.msgicon.none, False, False, False, False, False, True)
                result = False
            End If

            'next level
            If result Then
                'check folder has a filesdetails.dat file.
                Dim detailsfilename As String = manufolder & "\filedetails.dat"
                ' On the first pass, if User Software has no subfolders, manufolder is still empty
                ' and the path checked is "\filedetails.dat".
                If File.Exists(detailsfilename) Then
                    'parse the filedetails.dat file and fill out the info.
                    frmMenuHelpPCSoftware.title = "-"
                    frmMenuHelpPCSoftware.code = "-"
                    frmMenuHelpPCSoftware.issuedate = "-"
                    frmMenuHelpPCSoftware.description = "-"
                    ' The file is read as UTF-16 (Encoding.Unicode). Each line holds a key, a tab
                    ' and a value, and keys are matched ignoring case.
                    Dim sr As New StreamReader(detailsfilename, System.Text.Encoding.Unicode)
                    Dim linestr As String
                    Dim linearray As String()
                    Do
                        linestr = sr.ReadLine
                        If linestr Is Nothing Then Exit Do
                        linearray = linestr.Split(CChar(vbTab))
                        ' A line with more than one tab stops parsing. Fields already read stay,
                        ' and the rest keep "-".
                        If linearray.Length > 2 Then
                            'error, exit loop
                            Exit Do
                        ElseIf linearray.Length = 2 Then
                            'decode the line
                            Select Case linearray(0).ToLower
                                Case "title"
                                    frmMenuHelpPCSoftware.title = linearray(1)
                                Case "code"
                                    frmMenuHelpPCSoftware.code = linearray(1)
                                Case "issue date"
                                    frmMenuHelpPCSoftware.issuedate = linearray(1)
                                ' Version is appended to whatever code holds at this point, so its
                                ' line must come after the code line, and a later code line
                                ' replaces both. For example code<TAB>ABC then version<TAB>2 gives
                                ' "ABC Version 2".
                                Case "version" 'double linked..
                                    frmMenuHelpPCSoftware.code &= " Version " & linearray(1)

                                    'Match the language and set a description.
                                Case Else
                                    'check if there's a part of the word that matches the current language (description xx?)
                                    'the split point is tricky because multiple items
                                    'description is en_UK thus this test is as simple as comparing the lang.loaded with
                                    'but it would be smarter than the above check.
                                    If linearray(0).ToLower.Contains("description") Then
                                        ' A plain "description" line sets the default text.
                                        ' "description xx" replaces it only when xx equals
                                        ' lang.loaded ignoring case. Later lines win, so the plain
                                        ' line must come first.
                                        If linearray(0).ToLower = "description" Then
                                            frmMenuHelpPCSoftware.description = linearray(1)
                                        Else

                                            Dim mincodecheck As String() = linearray(0).Split(" "c)
                                            If mincodecheck.Length > 1 Then
                                                If lang.loaded.ToLower = mincodecheck(1).ToLower Then
                                                    frmMenuHelpPCSoftware.description = linearray(1)
                                                End If
                                            End If
                                        End If

                                    End If
                            End Select
                        End If
                    Loop Until sr.EndOfStream Or linestr = Nothing
                    sr.Close()
                Else
                    result = False
                End If


                If result Then
                    'Display info on the PC Software, first found.
                    If frmMenuHelpPCSoftware.ShowDialog() = Windows.Forms.DialogResult.Yes Then 'did we specify to write the files to a disk?
                        Dim drivename As String = ""
                        Try
                            If usbdisk.singleusbdiskname(drivename) Then

                                'USB disk has been attached.
                                'copy stuff from the manual folder to an attached usb drive... cap'n!
                                Dim softwaredir As New DirectoryInfo(manufolder)
                                Dim softwarefiles As FileInfo() = softwaredir.GetFiles("*.*")

                                'identify file 1
                                If softwarefiles.Length = 2 Then
                                    Dim softwarefile As FileInfo
                                    'if there's only 2 files one of them is the filesdetail file, so grab the one that's not.
                                    If softwarefiles(0).Name.ToLower = "filedetails.dat" Then
                                        softwarefile = softwarefiles(1)
                                    Else
                                        softwarefile = softwarefiles(0)
                                    End If


                                    ' An existing file of the same name is overwritten without
                                    ' asking.
                                    File.Copy(softwarefile.FullName, drivename & "\" & softwarefile.Name, True)
                                    msgpopup.showdialog(lang.names(312), lang.dialogs(422) & vbCrLf & vbCrLf & softwarefile.Name, "", classmsgpopup.msgicon.none, False, False, False, False, False, True)
                                End If
                            Else
                                msgpopup.showdialog(lang.names(312), lang.dialogsnext(218, 1), "", classmsgpopup.msgicon.none, False, False, False, False, False, True) '"USB Disk not detected.")
                            End If

                        Catch ex As Exception
                            msgpopup.showdialog(lang.names(312), lang.dialogsnext(227, 1), "", classmsgpopup.msgicon.none, False, False, False, False, False, True) ' "Error saving software file.")
                        End Try
                    End If

                    ' A single folder has no list to return to, so one pass ends the menu. With
                    ' several folders the list reappears.
                    If singlefolder Then
                        quit = True
                    End If
                End If

            End If

            If result = False Or menus.quittomeasurementdisplay Then
                quit = True
            End If
        Loop Until quit = True

        Return result
    End Function

#End Region

End Class
