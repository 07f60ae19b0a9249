''' <summary>
''' Runs a touch-and-keyboard settings menu for method options, where each press or key becomes a
''' menus.action that MenuActions carries out and then redraws the buttons from the shared menus
''' object. Mouse and key handlers only set menus.curpos and menus.action, and MenuActions opens a
''' value list, toggles a setting, prints the method list, or on quit validates and saves the method
''' settings. The usemethods value captured at load is compared on quit to decide whether statistics
''' are reset and which extra setup runs. Two timers run alongside: one redraws the header every
''' second, and an idle timer forces a home exit.
''' </summary>
Public Class frmMenuSetupMethodSettings
  ''' <summary>
  ''' Preset number passed to menus.presetmenu, which builds this menu's items.
  ''' </summary>
  Dim presetmenuindex As Integer = 16
#Region "controls"
  Private WithEvents timerUpdateHeader As New Timer
  Private WithEvents timerIdleExit As New Timer
  Private picMenuItems As New List(Of PictureBox)
#End Region

#Region "EventHandlers and custom functions"
  ''' <summary>
  ''' Snapshot of the menu state, taken at the start of each MenuActions call and restored
  ''' afterwards so the rebuilt items keep their position.
  ''' </summary>
  Private backupmenus As New classmenu
    ''' <summary>
    ''' usemethods as it was when the form loaded; the quit path compares against it to detect a
    ''' change made in this menu.
    ''' </summary>
    Private backupusemethods As Byte
  Private headerbitmap As New Bitmap(480, 78)
  ''' <summary>
  ''' Set on KeyDown and cleared on KeyUp, so repeated KeyDown events from a held key are ignored
  ''' until the key is released.
  ''' </summary>
  Private lastkeydownobject As Object = Nothing
  ''' <summary>
  ''' Set when MouseDown has already run MenuActions for a value touch, so the Click that follows
  ''' does not act a second time.
  ''' </summary>
  Private noclickevent As Boolean

  ''' <summary>
  ''' Carries out the pending menus.action. Timers are stopped first so no tick or idle exit fires
  ''' while an action or dialog is running.
  ''' </summary>
  Private Sub MenuActions()
    Me.timerUpdateHeader.Enabled = False
    Me.timerIdleExit.Enabled = False
    Me.lastkeydownobject = Nothing
    menus.backupto(backupmenus)
    ' A selection opens a value list for the current item. Its base index matches
    ' UpdateMenuValues: 2 for the first two items and 64 for the third.
    If menus.action = classmenu.menuaction.selected Then
      ' list items
      Select Case menus.item(menus.curpos).name
        Case lang.names(55)
          alist.autolist(methods.usemethods, menus.item(menus.curpos).name, 2, 2)
        Case lang.names(56)
          alist.autolist(methods.hidenom, menus.item(menus.curpos).name, 2, 2)
        Case lang.names(57)
          alist.autolist(methods.selectmeth, menus.item(menus.curpos).name, 64, 2)
        Case lang.names(58)
          Me.printmethodlist()

      End Select
      menus.action = classmenu.menuaction.none
    ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
      Select Case menus.item(menus.curpos).name
        Case lang.names(55)
          menus.togglesetting(methods.usemethods, 0, 1, menus.action)
        Case lang.names(56)
          menus.togglesetting(methods.hidenom, 0, 1, menus.action)
        Case lang.names(57)
          menus.togglesetting(methods.selectmeth, 0, 1, menus.action)
      End Select
      menus.action = classmenu.menuaction.none
    End If

        ' On quit, a selected method that fails validation is reset before saving, so the saved
        ' settings always hold a valid selection.
        If menus.action = classmenu.menuaction.quit Or menus.quittomeasurementdisplay Then
            If Not (methods.validateselectedmethod()) Then
                methods.initselectedmethod()
            End If
            ' Any change to usemethods in this menu clears the accumulated statistics count.
            If Not (methods.usemethods = backupusemethods) Then optics.statresults.count = 0

            ' Switching from methods on to off runs the zero-span setup, and an applcorrection of
            ' 2 is reset to 0 and saved.
            If (methods.usemethods = 0) And (backupusemethods <> 0) Then
                setupzerospanmethods() ' call zerospan code
                If config.read.applcorrection = 2 Then
                    config.read.applcorrection = 0
                    config.read.save()
                End If
            ElseIf (methods.usemethods <> 0) And (backupusemethods = 0) Then ' from no methods to 2 module methods, set the scale of method 2 to be different from scale of method 1 since that is the only scale they'll see first before text box memory. 
                ' Set when method 1 gets a new scale or tc, so it is saved only if something
                ' changed.
                Dim usepropertymethod As Boolean = False
                If scales.findindex(methods.items(0).scale, True) > 1 Then methods.items(1).scale = scales.items(0).name : usepropertymethod = True
                If tcs.findindex(methods.items(0).tc) > 2 Then methods.items(1).tc = tcs.items(2).name : usepropertymethod = True
                If usepropertymethod Then methods.items(1).save()
            End If

            methods.savesettingstodatabase()

      ' Forced to quit so the block below does not rebuild the menu when the exit came through
      ' quittomeasurementdisplay.
      menus.action = classmenu.menuaction.quit

      Me.DialogResult = Windows.Forms.DialogResult.OK

    End If

    ' Any action other than quit leaves the form open, so the items are rebuilt to show the new
    ' values and the idle timer is restarted.
    If menus.action <> classmenu.menuaction.quit Then
      menus.action = classmenu.menuaction.none
      ' reload in case items have changed
      menus.restorefrom(backupmenus)
      Me.SetupMenuItems()
      menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems)

      Me.timerUpdateHeader_Tick(Nothing, Nothing)
            Me.timerUpdateHeader.Enabled = True
            menus.kickIdleExit(Me.timerIdleExit)
    End If
  End Sub

  ''' <summary>
  ''' Prints the method list, either as a PDF file when the printer setting is 3 or line by line
  ''' over a printer connection. On success it shows a confirmation dialog.
  ''' </summary>
  Private Sub printmethodlist()
    Dim l As New Text.StringBuilder
    Dim timestamp As DateTime = Now
    Dim datestring As String, i As Integer
    Dim printfailed As Boolean = False

    Dim printsuccessful As Boolean = True

    If config.record.printer = 3 Then
      Dim filename As String = instrument.serialno & "_" & Now.ToString("yyMMdd_HHmmss") & "_MethodList.pdf"
      ' A filename made from serial number and second-resolution timestamp, e.g.
      ' 123_240105_093012_MethodList.pdf.
      printsuccessful = pdfoutput.outputmethodlist(filename)
      If printsuccessful Then
        Dim md5sum(15) As Byte 'result array will have the MD5 checksum 
        ' A log entry is written only when the MD5 of the written PDF could be computed and
        ' stored.
        If Md5HashCalcAndWriteFile(pdfoutput.path & filename, md5sum) Then
          syslog.add(classsyslog.types.log, "Method List created (File " & filename & ", MD5 " & Md5HashFormat(md5sum) & ")")
        End If
      Else
        msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(246, 3), "", 1, False, False, False, False, False, True)
      End If
    ElseIf openprinterconnection() Then
      sendstringtoprinter(" \r\n")
      sendstringtoprinter("Method List\r\n")
      sendstringtoprinter("------------------------\r\n")
      l.AppendFormat("{0} Serial No {1}\r\n", instrument.model.Substring(0, 6), instrument.serialno)
      sendstringtoprinter(l.ToString)
      l.Length = 0

      ' The location line is printed only when a real value is set, not when it is empty or "-".
      If Not (config.glp.instrlocation = "-" Or config.glp.instrlocation = "") Then
        sendstringtoprinter(format24coldata("Location:", config.glp.instrlocation, 0, 10))
      End If
      datestring = timestamp.ToString(config.datetime.currentdateformat) & " " & timestamp.ToString("HH:mm")
      l.AppendFormat("Printed {0}\r\n\r\n", datestring)
      sendstringtoprinter(l.ToString)
      l.Length = 0
      sendstringtoprinter("No. Name\r\n")
      sendstringtoprinter("--- --------------------\r\n")
      ' With hidenom at 0 all methods are listed from 001. Otherwise the first two entries are
      ' skipped and numbering restarts, so items(2) prints as 001 and items(3) as 002.
      If methods.hidenom = 0 Then
        For i = 0 To (methods.items.Count - 1)
          l.AppendFormat("{0:000} {1}\r\n", (i + 1), methods.items(i).name)
          sendstringtoprinter(l.ToString)
          l.Length = 0
        Next
      Else
        For i = 2 To (methods.items.Count - 1)
          l.AppendFormat("{0:000} {1}\r\n", (i - 1), methods.items(i).name)
          sendstringtoprinter(l.ToString)
          l.Length = 0
        Next
      End If
      sendstringtoprinter("\r\n\r\n")
      If config.service.usezebraprinter Then


      Else
        sendstringtoprinter("\r\n")
      End If
      sendformfeedtoprinter()
      ' Printer setting 4 uses a network connection, which is closed after the form feed.
      If config.record.printer = 4 Then
        closenetworkprinterconnection()
      End If
    Else
      printsuccessful = False
    End If

    If printsuccessful Then
      msgpopup.showdialog(menus.title, lang.dialogs(431), lang.keyrefs(16), 2, False, False, False, False, False, True)
    End If

    If menus.quittomeasurementdisplay Then
      Me.DialogResult = Windows.Forms.DialogResult.OK
      ' should already be set to quit
    End If


  End Sub

  ''' <summary>
  ''' Rebuilds the items from the preset, then fills in their current values and availability flags.
  ''' </summary>
  Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
    menus.presetmenu(presetmenuindex, init)


    Me.UpdateMenuValues()
  End Sub


  Public Sub UpdateMenuValues()
    ' Any nonzero usemethods counts as True. "And 251" clears the 4 bit (251 = 255 - 4) and "Or 4"
    ' sets it, so items 1 to 3 are unavailable while methods are off; the Enter, Left, Right and
    ' digit-key handlers check this bit.
    If methods.usemethods Then
      menus.item(1).flags = menus.item(1).flags And 251
      menus.item(2).flags = menus.item(2).flags And 251
      menus.item(3).flags = menus.item(3).flags And 251
    Else
      menus.item(1).flags = menus.item(1).flags Or 4
      menus.item(2).flags = menus.item(2).flags Or 4
      menus.item(3).flags = menus.item(3).flags Or 4
    End If
    ' The print item (3) is also made unavailable when the record mode is 0 or 2 or no printer is
    ' set, even with methods on.
    If config.record.mode = 0 Or config.record.mode = 2 Or config.record.printer = 0 Then menus.item(3).flags = menus.item(3).flags Or 4
        ' The setting value picks the display text by offset, e.g. usemethods 1 shows
        ' lang.values(3) and selectmeth 0 shows lang.values(64).
        menus.item(0).value = lang.values(2 + methods.usemethods)
        menus.item(1).value = lang.values(2 + methods.hidenom)
        menus.item(2).value = lang.values(64 + methods.selectmeth)
    End Sub
#End Region

#Region "form load"
  ''' <summary>
  ''' Stops both timers so no header redraw or idle exit runs while the form closes.
  ''' </summary>
  Private Sub frmMenuSetupMethodSettings_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    Me.timerUpdateHeader.Enabled = False
    Me.timerIdleExit.Enabled = False
  End Sub

  Private Sub frmMenuSetupMethodSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Captured before any change so the quit path in MenuActions can detect whether usemethods
        ' was altered.
        backupusemethods = methods.usemethods
    Me.lastkeydownobject = Nothing

    Me.SetupMenuItems(True)
    Me.SetupForm()
    menus.setupIdleExit(Me.timerIdleExit, 0) ' setup only, initialisation is done at start of each menu action timer ticks, and ends when form closes with menu item selected or timer tick
  End Sub

  ''' <summary>
  ''' Places the header, seven menu rows spaced 84 px apart, a separator and the quit and home
  ''' buttons on a 480-wide layout. Only as many rows as the menu has items are shown.
  ''' </summary>
  Public Sub SetupForm()
    Dim i As Integer
    Me.picSeparator.Location = New Point(0, 696)
    Me.picSeparator.Size = New Size(480, 4)

    Me.picQuit.Location = New Point(16, 708)
    Me.picQuit.Size = New System.Drawing.Size(216, 76)
    ' The handlers treat id -1 as quit and -2 as home.
    Me.picQuit.Tag = -1

    Me.picHome.Location = New Point(248, 708)
    Me.picHome.Size = New System.Drawing.Size(216, 76)
    Me.picHome.Tag = -2


    Me.picHeader.Location = New Point(0, 0)
    Me.picHeader.Size = New System.Drawing.Size(480, 78)

    Me.picMenu0.Location = New System.Drawing.Point(16, 94)
    Me.picMenu0.Size = New System.Drawing.Size(448, 76)
    Me.picMenu0.Tag = 0
    Me.picMenu1.Location = New System.Drawing.Point(16, 178)
    Me.picMenu1.Size = New System.Drawing.Size(448, 76)
    Me.picMenu1.Tag = 1
    Me.picMenu2.Location = New System.Drawing.Point(16, 262)
    Me.picMenu2.Size = New System.Drawing.Size(448, 76)
    Me.picMenu2.Tag = 2
    Me.picMenu3.Location = New System.Drawing.Point(16, 346)
    Me.picMenu3.Size = New System.Drawing.Size(448, 76)
    Me.picMenu3.Tag = 3
    Me.picMenu4.Location = New System.Drawing.Point(16, 430)
    Me.picMenu4.Size = New System.Drawing.Size(448, 76)
    Me.picMenu4.Tag = 4
    Me.picMenu5.Location = New System.Drawing.Point(16, 514)
    Me.picMenu5.Size = New System.Drawing.Size(448, 76)
    Me.picMenu5.Tag = 5
    Me.picMenu6.Location = New System.Drawing.Point(16, 598)
    Me.picMenu6.Size = New System.Drawing.Size(448, 76)
    Me.picMenu6.Tag = 6

    Me.Controls.Add(Me.picHeader)
    Me.Controls.Add(Me.picMenu0)
    Me.Controls.Add(Me.picMenu1)
    Me.Controls.Add(Me.picMenu2)
    Me.Controls.Add(Me.picMenu3)
    Me.Controls.Add(Me.picMenu4)
    Me.Controls.Add(Me.picMenu5)
    Me.Controls.Add(Me.picMenu6)
    Me.Controls.Add(Me.picSeparator)
    Me.Controls.Add(Me.picQuit)
    Me.Controls.Add(Me.picHome)
    Me.BackColor = mainbackcolour
    Me.picSeparator.BackColor = separatorcolor

    Me.picMenuItems.Clear()
    Me.picMenuItems.Add(Me.picMenu0)
    Me.picMenuItems.Add(Me.picMenu1)
    Me.picMenuItems.Add(Me.picMenu2)
    Me.picMenuItems.Add(Me.picMenu3)
    Me.picMenuItems.Add(Me.picMenu4)
    Me.picMenuItems.Add(Me.picMenu5)
    Me.picMenuItems.Add(Me.picMenu6)

    For i = 0 To Me.picMenuItems.Count - 1
      ' Rows past menus.count are hidden, e.g. with 4 items only picMenu0 to picMenu3 are visible.
      Me.picMenuItems(i).Visible = (i < menus.count)
    Next

    menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems)

    ' Draws the header at once so it is visible before the first one-second tick.
    Me.timerUpdateHeader_Tick(New Object(), New EventArgs())
    Me.timerUpdateHeader.Interval = 1000
    Me.timerUpdateHeader.Enabled = True
  End Sub

  Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
    Dim aBitmap As New Bitmap(picQuit.Width, picQuit.Height)
    drawiconbutton(aBitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
    picQuit.Image = aBitmap
  End Sub

  Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
    Dim aBitmap As New Bitmap(picHome.Width, picHome.Height)
    drawiconbutton(aBitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
    picHome.Image = aBitmap
  End Sub

  ''' <summary>
  ''' Draws buttons in their pressed state (2). A touch on a row's value area acts at once through
  ''' MenuActions, and noclickevent then suppresses the Click that follows.
  ''' </summary>
  Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
    Dim id As Integer = menus.buttonid(sender)
    menus.kickIdleExit(Me.timerIdleExit)
    Me.noclickevent = False
    If id >= 0 And id <> 99 Then
      If menus.valuetouched(e.X, e.Y, sender, id) Then
        MenuActions()
        Me.noclickevent = True
      End If

            menus.picMenuUpDown(sender, 2)
        ElseIf id = -1 Then
            updateQuitButton(2, picQuit)
        ElseIf id = -2 Then
            updateHomeButton(2, picHome)
        End If
    End Sub

    ''' <summary>
    ''' Draws buttons back in state 1. The idle timer is restarted only for menu rows, so after
    ''' releasing quit or home it stays off while Click handles the exit.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim id As Integer = menus.buttonid(sender)

        Me.timerIdleExit.Enabled = False
        If id >= 0 And id <> 99 Then
            menus.picMenuUpDown(sender, 1)
      menus.kickIdleExit(Me.timerIdleExit)
        ElseIf id = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf id = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

  ''' <summary>
  ''' Turns a click into a menu action: -1 quits, -2 quits and sets the home flag in
  ''' quittomeasurementdisplay, and any other id except 99 selects that row. Id 99 resets curpos to
  ''' 0 without running MenuActions.
  ''' </summary>
  Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
    If Not (Me.noclickevent) Then
      Dim sel As Integer = menus.buttonid(sender)
      If sel = -1 Then
        menus.action = classmenu.menuaction.quit
      ElseIf sel = -2 Then
        menus.action = classmenu.menuaction.quit
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
      ElseIf sel <> 99 Then
        menus.curpos = sel
        menus.action = classmenu.menuaction.selected
      Else
        menus.curpos = 0
        menus.action = classmenu.menuaction.none
      End If
      If sel <> 99 Then
        MenuActions()
      End If
    End If

  End Sub

  ''' <summary>
  ''' Redraws the header bitmap with the current menu title; it runs every second and also on direct
  ''' calls after actions.
  ''' </summary>
  Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
    drawHeader(headerbitmap, menus.title)
    picHeader.Image = headerbitmap
  End Sub

  ''' <summary>
  ''' KeyDown only shows pressed states or sets the selection; the matching KeyUp does the action.
  ''' Escape simulates a press on quit, or on home with Shift.
  ''' </summary>
  Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If lastkeydownobject Is sender Then Exit Sub



    lastkeydownobject = sender
    Me.timerIdleExit.Enabled = False
    showcursor = True
    Select Case e.KeyCode
      Case Keys.Escape
        If e.Shift Then
          picMenuItems_MouseDown(picHome, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
        Else
          picMenuItems_MouseDown(picQuit, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
        End If
      Case Keys.D1 To Keys.D9
        ' Keys 1 to 9 select a row by position, e.g. key 3 sets curpos 2, accepted only when the
        ' digit is no greater than menus.count.
        If (e.KeyCode - Keys.D0) <= menus.count Then
          ' if 3 items, but user keys 4 then ignore.
          menus.curpos = (e.KeyCode - Keys.D1)
          menus.action = classmenu.menuaction.selected
          menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems)
        End If
    End Select
    ' After a quit the idle timer stays off, because the form is about to close.
    If Not (menus.action = classmenu.menuaction.quit) Then
      menus.kickIdleExit(Me.timerIdleExit)
    End If
  End Sub

  ''' <summary>
  ''' Releasing the key performs the action. Escape clicks quit or home, and Enter, Left, Right and
  ''' digits act only on an available item (4 bit clear).
  ''' </summary>
  Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
    Dim empty_me As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
    lastkeydownobject = Nothing
    menus.kickIdleExit(Me.timerIdleExit)
    Select Case e.KeyCode
      Case Keys.Escape
        If e.Shift Then
          picMenuItems_Click(picHome, Nothing)
        Else
          picMenuItems_Click(picQuit, Nothing)
        End If
      Case Keys.Enter
        If (menus.item(menus.curpos).flags And 4) = 0 Then
          ' not invisible
          menus.action = classmenu.menuaction.selected
          MenuActions()
        End If
      Case Keys.Left
        ' Left and right also require the 2 bit, so only items with that flag respond to stepping.
        If (menus.item(menus.curpos).flags And 2) <> 0 And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then
          ' not invisible
          menus.action = classmenu.menuaction.left
          MenuActions()
          menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems)
        End If
      Case Keys.Right
        If (menus.item(menus.curpos).flags And 2) <> 0 And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then
          ' not invisible
          menus.action = classmenu.menuaction.right
          MenuActions()
          menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems)
        End If
      Case Keys.Down
        menus.Menu_Down()
        menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems)
      Case Keys.Up
        menus.Menu_Up()
        menus.drawbuttons(Me.picQuit, Me.picHome, Me.picMenuItems)
      Case Keys.D0 To Keys.D9
        If (e.KeyCode - Keys.D0) <= menus.count And Not ((menus.item(menus.curpos).flags And 4) <> 0) Then
          ' if 3 items, but user keys 4 then ignore.
          ' and not invisible
          MenuActions()
        End If
    End Select
  End Sub

    ''' <summary>
    ''' On idle timeout, noclickevent is cleared so the simulated home click is not suppressed by an
    ''' earlier value touch, and the form exits as if home were pressed.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        ' timeout from idle exit, exit dialog
        menus.actionIdleExit(Me.timerIdleExit)
        Me.noclickevent = False
        picMenuItems_Click(picHome, Nothing)
    End Sub

#End Region
End Class
