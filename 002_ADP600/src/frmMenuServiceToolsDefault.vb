' Lets a service user tick which groups of instrument settings to reset to factory defaults, then
' resets them on leaving the form. The ticked groups live as bits 0 to 5 of one byte, one bit per
' menu row. Touch, click and key handlers turn input into an action on the shared globals.menus
' object and then call MenuActions. MenuActions flips or asks for a bit and redraws the rows, or,
' on quit, confirms and runs carryoutdefault for every set bit. Load must build the menu rows
' before SetupForm lays out and draws the controls.
Imports System.ComponentModel
Imports System.Drawing

Public Class frmMenuServiceToolsDefault

    ''' <summary>
    ''' Row labels, indexed the same as the bit positions and the DEF_ flags below; carryoutdefault
    ''' also uses these labels to build its confirmation text.
    ''' </summary>
    Private items As String() = New String() {"Calibration", "Mode / Methods", "Users", "Reading (UDS/TC etc)", "System", "Data (Logs etc)"}
    ''' <summary>
    ''' Choices offered when a row is selected; the chosen index, 0 or 1, is written straight into
    ''' that row's bit.
    ''' </summary>
    Private noyes As String() = New String() {"no", "yes"}
    ''' <summary>
    ''' Bit i is set when row i is ticked; rows 0 to 5 give values 1 to 63.
    ''' </summary>
    Private selecteditems As Byte

    ''' <summary>
    ''' Holds the sender of the key press now down, so auto-repeat KeyDown events are ignored until
    ''' KeyUp clears it.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    Const DEF_CALIB As Byte = 1
    Const DEF_METHOD As Byte = 2
    Const DEF_USERS As Byte = 4
    Const DEF_READING As Byte = 8
    Const DEF_SYSTEM As Byte = 16
    Const DEF_DATA As Byte = 32

    ''' <summary>
    ''' Set when MouseDown has already run MenuActions, so the Click that follows the same press
    ''' does not run it a second time.
    ''' </summary>
    Private noclickevent As Boolean ' used when arrow keys are used

#Region "Data"
    Private WithEvents timerUpdateHeader As New Windows.Forms.Timer
    Private picMenuItems As New List(Of PictureBox)
    ''' <summary>
    ''' Snapshot of the shared menu state, taken at the start of MenuActions and put back when the
    ''' form stays open.
    ''' </summary>
    Private backupmenus As New classmenu

    Private headerbitmap As New Bitmap(480, 78)

#End Region

#Region "Menu"
    ''' <summary>
    ''' Handles the action left in globals.menus: select opens a no/yes list for the current row,
    ''' left or right toggles it, and quit resets the ticked groups and closes the form.
    ''' </summary>
    Private Sub MenuActions()
        timerUpdateHeader.Enabled = False
        lastkeydownobject = Nothing

        ' Taken before the list dialog can change the shared menu object.
        globals.menus.backupto(backupmenus)

        If globals.menus.action = classmenu.menuaction.selected Then
            'return from alist with result selected
            globals.alist.title = globals.menus.item(globals.menus.curpos).name
            ' Gets the current row's bit as 0 or 1: with selecteditems = 5 and curpos = 2, (5 And
            ' 4) / 4 = 1.
            Dim bit As Byte = CByte((selecteditems And (1 << globals.menus.curpos)) / (1 << globals.menus.curpos))
            ' The current bit is passed as the preselected index into the no/yes list.
            globals.alist.autolistfromarray(bit, globals.menus.item(globals.menus.curpos).name, noyes, False, True)
            If globals.alist.action = classalist.actionresult.selected Then
                ' Clears the row's bit and then ORs in the chosen index shifted into place: 5 with
                ' curpos 0 and "no" gives (5 And 254) Or 0 = 4.
                selecteditems = (selecteditems And (255 - (1 << globals.menus.curpos))) Or (globals.alist.curpos * (1 << globals.menus.curpos))
            End If
            globals.menus.action = classmenu.menuaction.none

        ElseIf globals.menus.action = classmenu.menuaction.left Or globals.menus.action = classmenu.menuaction.right Then
            'receive keypresses for arrow left and arrows up, down
            Dim bit As Byte = CByte((selecteditems And (1 << globals.menus.curpos)) / (1 << globals.menus.curpos))
            If bit = 0 Then
                bit = 1
            Else
                bit = 0
            End If
            ' Same clear and set as for the list result, but with the toggled bit; 4 with curpos 2
            ' becomes 0.
            selecteditems = (selecteditems And (255 - (1 << globals.menus.curpos))) Or (bit * (1 << globals.menus.curpos))
            globals.menus.action = classmenu.menuaction.none
        End If


        ' Home also leaves through here, via the quit-to-measurement-display flag; nothing is
        ' reset when no row is ticked.
        If globals.menus.action = classmenu.menuaction.quit Or globals.menus.quittomeasurementdisplay Then
            If selecteditems > 0 Then
                carryoutdefault()
            End If
            globals.menus.action = classmenu.menuaction.quit
            DialogResult = Windows.Forms.DialogResult.OK
        End If


        ' Reads as (action = quit) = False, so this branch runs only when the form is staying
        ' open.
        If globals.menus.action = classmenu.menuaction.quit = False Then
            globals.menus.action = classmenu.menuaction.none
            globals.menus.restorefrom(backupmenus)

            SetupMenuItems()
            globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Asks the user to confirm, then reinitialises each group whose bit is set and logs the list;
    ''' call only when selecteditems is nonzero, since the label string is trimmed of its trailing
    ''' ", ".
    ''' </summary>
    Private Sub carryoutdefault()
        'CALIB 1, METHODS 2, USERS 4, READINGS 8, SYSTEM 16, DATA 32

        Dim strmsg As String = ""
        For i = 0 To 7
            If (selecteditems And (1 << i)) Then
                ' Builds e.g. "Calibration, Users, " for selecteditems = 5, which the Substring
                ' below cuts to "Calibration, Users".
                strmsg = strmsg + items(i) & ", "
            End If
        Next
        strmsg = strmsg.Substring(0, strmsg.Length - 2)

        ' Nothing is reset unless the popup returns 1.
        If globals.msgpopup.showdialog(globals.lang.names(96), globals.lang.dialogsnext(21, 1) & vbCrLf & "(" & strmsg & ")", globals.lang.keyrefsmuli(New Integer() {18, 19}), 9, False, False, False, False, False, True) = 1 Then
            If selecteditems And DEF_CALIB Then
                Dim i As Integer
                ' Puts every filter wavelength's calibration back to its factory values.
                For i = 0 To modPolarimeter.digipol.filters.items.Count - 1
                    optics.newcalib.returncalibwavelen(modPolarimeter.digipol.filters.items(i).wavelength).usefactory()
                Next
            End If

            If selecteditems And DEF_METHOD Then
                methods.initialise()
            End If
            If selecteditems And DEF_USERS Then
                users.initialise()
            End If
            ' Besides reinitialising scales, temperature corrections and reading settings,
            ' rewrites any method whose scale or correction is not one of the listed names, so
            ' methods never point at a scale or correction that has just been removed.
            If selecteditems And DEF_READING Then
                scales.initialise()
                tcs.initialise()
                config.read.initialise()

                Dim i As Integer
                For i = 0 To methods.items.Count - 1
                    If methods.items(i).scale <> "angular (°a)" And methods.items(i).scale <> "iss (°z)" Then
                        methods.items(i).scale = "angular (°a)"
                        methods.items(i).save(False)
                    End If
                    If methods.items(i).tc <> "none" And methods.items(i).tc <> "sugar" And methods.items(i).tc <> "quartz" Then
                        methods.items(i).tc = "none"
                        methods.items(i).save(False)
                    End If
                Next
            End If
            If selecteditems And DEF_SYSTEM Then
                config.initialiseconfig()
            End If
            If selecteditems And DEF_DATA Then
                modPolarimeter.result.clearall()
                syslog.clear()
            End If

            ' Logged under the volatile memory type, with the same label list shown in the popup.
            syslog.add(classsyslog.types.volatilememory, "Instrument defaulted (" & strmsg & ").") ' best to by-pass debugmessage since may be disabled
            ' Only when all six groups were reset (selecteditems And 63 = 63) is the setup wizard
            ' flag set and saved.
            If (selecteditems And (DEF_CALIB Or DEF_METHOD Or DEF_USERS Or DEF_READING Or DEF_DATA Or DEF_SYSTEM)) = (DEF_CALIB Or DEF_METHOD Or DEF_USERS Or DEF_READING Or DEF_DATA Or DEF_SYSTEM) Then
                config.service.setupwizard = 1
                config.service.save()
            End If

        End If

    End Sub


    ''' <summary>
    ''' Loads the six labels into the shared menu rows as type 3 items, sets the count and title,
    ''' then fills in each row's yes/no text.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        For i As Integer = 0 To items.Count - 1
            menus.item(i).setup(items(i), 3, "", 0)
        Next
        menus.count = items.Count
        menus.title = "Default Items..."

        UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()
        For i As Integer = 0 To items.Count - 1
            ' Bit set shows language value 3, clear shows value 2.
            If selecteditems And (1 << i) Then
                menus.item(i).value = globals.lang.values(3)
            Else
                menus.item(i).value = globals.lang.values(2)
            End If
        Next
    End Sub
#End Region

#Region "Form"
    ''' <summary>
    ''' Stops the header timer so it does not redraw once the form is closing.
    ''' </summary>
    Private Sub frmMenuServiceToolsDefault_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        timerUpdateHeader.Enabled = False
    End Sub

    Private Sub frmMenuServiceToolsDefault_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lastkeydownobject = Nothing

        ' Every opening starts with nothing ticked.
        selecteditems = 0

        ' Row 2's label depends on the instrument's CFR setting, and that label also appears in
        ' the confirmation and log text.
        If globals.instrument.cfrenabled Then
            items(2) = "Users"
        Else
            items(2) = "Passwords"
        End If

        ' Run before SetupForm, which hides rows past the menu count and draws the buttons from
        ' the menu rows.
        SetupMenuItems(True)
        SetupForm()
    End Sub

    ''' <summary>
    ''' Places the header, seven row boxes, separator and two buttons on a 480-wide layout; each Tag
    ''' is what the handlers below map to a button id (-1 quit, -2 home, 0 to 6 rows).
    ''' </summary>
    Public Sub SetupForm()

        picSeparator.Location = New System.Drawing.Point(0, 696)
        picSeparator.Size = New System.Drawing.Size(480, 4)

        picQuit.Location = New System.Drawing.Point(16, 708)
        picQuit.Size = New System.Drawing.Size(216, 76)
        picQuit.Tag = -1

        picHome.Location = New System.Drawing.Point(248, 708)
        picHome.Size = New System.Drawing.Size(216, 76)
        picHome.Tag = -2

        picHeader.Location = New System.Drawing.Point(0, 0)
        picHeader.Size = New System.Drawing.Size(480, 78)

        picMenu0.Location = New System.Drawing.Point(16, 94)
        picMenu0.Size = New System.Drawing.Size(448, 76)
        picMenu0.Tag = 0

        picMenu1.Location = New System.Drawing.Point(16, 178)
        picMenu1.Size = New System.Drawing.Size(448, 76)
        picMenu1.Tag = 1

        picMenu2.Location = New System.Drawing.Point(16, 262)
        picMenu2.Size = New System.Drawing.Size(448, 76)
        picMenu2.Tag = 2

        picMenu3.Location = New System.Drawing.Point(16, 346)
        picMenu3.Size = New System.Drawing.Size(448, 76)
        picMenu3.Tag = 3

        picMenu4.Location = New System.Drawing.Point(16, 430)
        picMenu4.Size = New System.Drawing.Size(448, 76)
        picMenu4.Tag = 4

        picMenu5.Location = New System.Drawing.Point(16, 514)
        picMenu5.Size = New System.Drawing.Size(448, 76)
        picMenu5.Tag = 5

        picMenu6.Location = New System.Drawing.Point(16, 598)
        picMenu6.Size = New System.Drawing.Size(448, 76)
        picMenu6.Tag = 6

        Controls.Add(picHeader)
        Controls.Add(picMenu0)
        Controls.Add(picMenu1)
        Controls.Add(picMenu2)
        Controls.Add(picMenu3)
        Controls.Add(picMenu4)
        Controls.Add(picMenu5)
        Controls.Add(picMenu6)
        Controls.Add(picSeparator)
        Controls.Add(picQuit)
        Controls.Add(picHome)
        BackColor = globals.mainbackcolour
        picSeparator.BackColor = globals.separatorcolor

        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)

        For i = 0 To picMenuItems.Count - 1
            ' With six items, picMenu6 stays hidden.
            picMenuItems(i).Visible = (i < globals.menus.count)
        Next i

        globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        ' Draws the header once at once, then every second.
        timerUpdateHeader_Tick(New Object, New EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub


    ''' <summary>
    ''' Redraws the quit button in the given state, 2 while pressed and 1 when released.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bit = New Bitmap(picQuit.Width, picQuit.Height)
        globals.drawiconbutton(bit, buttonstate, lang.keyrefs(1), globals.MENUICONS_REDQUIT, True, buttoncolouropt)
        globals.menus.showimage(picQuit, bit)
    End Sub

    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bit = New Bitmap(picHome.Width, picHome.Height)
        globals.drawiconbutton(bit, buttonstate, lang.keyrefs(35), globals.MENUICONS_HOME, True, buttoncolouropt)
        globals.menus.showimage(picHome, bit)
    End Sub


    ''' <summary>
    ''' A press on a row's value area acts at once through MenuActions; otherwise the row is only
    ''' drawn pressed and Click does the work.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown, picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picHome.MouseDown
        Dim buttonid As Integer = globals.menus.buttonid(sender)
        noclickevent = False

        ' Id 99 is ignored here and in Click.
        If buttonid >= 0 And buttonid <> 99 Then
            If globals.menus.valuetouched(e.X, e.Y, sender, buttonid) Then
                MenuActions()
                noclickevent = True
            End If
            globals.menus.picMenuUpDown(sender, 2)
        ElseIf buttonid = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(2, picHome)
        End If

    End Sub


    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim buttonid As Integer = globals.menus.buttonid(sender)
        If buttonid >= 0 And buttonid <> 99 Then
            globals.menus.picMenuUpDown(sender, 1)
        ElseIf buttonid = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(1, picHome)
        End If

    End Sub

    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        ' Skips the Click that follows a MouseDown which has already acted.
        If noclickevent Then Return

        Dim buttonid As Integer = globals.menus.buttonid(sender)

        If buttonid = -1 Then
            globals.menus.action = classmenu.menuaction.quit

        ElseIf buttonid = -2 Then
            ' Home quits like Quit and also sets the flag that makes MenuActions reset and close.
            globals.menus.action = classmenu.menuaction.quit
            globals.menus.quittomeasurementdisplay = classmenu.enumquittomeasdisplay.yes

        ElseIf buttonid <> 99 Then
            globals.menus.curpos = buttonid
            globals.menus.action = classmenu.menuaction.selected
        Else
            globals.menus.curpos = 0
            globals.menus.action = classmenu.menuaction.none
        End If

        If buttonid <> 99 Then
            MenuActions()

        End If

    End Sub

    ''' <summary>
    ''' Redraws the header with the current menu title into one reused bitmap.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(headerbitmap, menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

#End Region

    ''' <summary>
    ''' Escape draws Quit, or Home with Shift, as pressed; digit keys pick a row, and the action
    ''' itself runs on KeyUp.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'Overriding this and not using keyup improves userfriendliness as sends messagebox before user releases key
        If lastkeydownobject Is sender Then Return
        lastkeydownobject = sender
        showcursor = True

        Select Case e.KeyCode

            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If

            ' Key "3" has KeyCode 51: 51 - 48 = 3 is within six rows, so curpos becomes 2.
            Case Keys.D1 To Keys.D9
                If CInt(e.KeyCode - 48) <= menus.count Then
                    globals.menus.curpos = CInt(e.KeyCode - 49) ' keycode 49 = key "1"
                    globals.menus.action = classmenu.menuaction.selected
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Clears the repeat guard, then carries out the action for the released key.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim eclick As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        lastkeydownobject = Nothing
        Select Case e.KeyCode

            Case Keys.Escape
                If e.Shift Then
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If

            Case Keys.Enter
                ' Flag 4 marks a read-only row, which Enter, arrows and digits leave alone.
                If (menus.item(menus.curpos).flags And 4) = 0 Then      ' added 2.2.0.1 (18 oct 2011) check readonlyvalue
                    globals.menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left
                ' Left and right toggle only rows that have flag 2 and are not read-only.
                If (menus.item(menus.curpos).flags And 2) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    globals.menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Right
                If (menus.item(menus.curpos).flags And 2) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    globals.menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Down
                globals.menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.Up
                globals.menus.Menu_Up()
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.D0 To Keys.D9
                ' Runs the selection set by the matching KeyDown.
                If CInt(e.KeyCode - 48) <= menus.count And ((menus.item(menus.curpos).flags And 4) = 0) Then      ' added 2.2.0.1 (18 oct 2011) check readonlyvalue
                    MenuActions()
                End If

        End Select

    End Sub


End Class
