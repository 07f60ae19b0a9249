Option Explicit On

Public Class frmMenuServiceToolsRecordservice

    Public newserviceevent As New classMaintenance.classServiceInspection.classEvent
    ''' <summary>
    ''' Holds the sender of the last KeyDown until its KeyUp, so key auto-repeat does not fire the
    ''' same action again; KeyUp and MenuActions both reset it to Nothing.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing
    ''' <summary>
    ''' Set by MouseDown when a touch on an item's value already ran MenuActions. The Click that
    ''' follows the same press then does nothing, so the action does not run twice.
    ''' </summary>
    Private noclickevent As Boolean

    ''' <summary>
    ''' Redraws the header once a second. MenuActions stops it while a dialog is open, and Closing
    ''' stops it for good.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New System.Windows.Forms.Timer
    Private picMenuItems As New List(Of PictureBox)
    Dim backupmenus As New classmenu
    ''' <summary>
    ''' Reused by every header redraw. Its 480 by 78 size matches picHeader as laid out in
    ''' SetupForm.
    ''' </summary>
    Dim headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Carries out whatever globals.menus.action holds for item curpos. The click and key handlers
    ''' set that action first and then call here. Menu state is backed up on entry and restored at
    ''' the end unless the action has become quit, so the dialogs opened here cannot leave the
    ''' shared menu changed.
    ''' </summary>
    Private Sub MenuActions()

        ' This local copy hides the field of the same name, so the backup and restore below use
        ' this instance.
        Dim backupmenus As New classmenu
        Dim doquit As Boolean
        Dim quitstring As String
        Dim quitwait As Boolean

        quitstring = ""
        doquit = False

        ' The header timer stays off while the modal dialogs below are open. It is only turned
        ' back on in the final block, when the form is not quitting.
        timerUpdateHeader.Enabled = False
        lastkeydownobject = Nothing

        globals.menus.backupto(backupmenus)

        ' Hidden items ignore every action. The action then falls through to the quit checks
        ' unchanged.
        If (globals.menus.item(globals.menus.curpos).flags And classmenu.enumitemflags.hide) = 0 Then
            If (globals.menus.action And classmenu.menuaction.selected) <> 0 Then
                globals.alphain.title = globals.menus.title
                globals.alphain.caption = globals.menus.item(globals.menus.curpos).name
                globals.alphain.note = ""
                globals.alphain.allowcase = True
                globals.alphain.maxtextlen = 50
                Select Case globals.menus.curpos
                    Case 0  ' Engineer
                        ' The engineer, company and contact cases work the same way. The dialog
                        ' starts with the current value, and the value is stored only if the user
                        ' confirms with enter. Typing any of them by hand lowers the authorisation
                        ' to joepublic, so hand-entered details never keep a USB-granted level.
                        globals.alphain.text = newserviceevent.engineer
                        globals.alphain.showdialog()
                        If (globals.alphain.action = classalphain.alphainaction.enter) Then
                            newserviceevent.engineer = globals.alphain.text
                            newserviceevent.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.joepublic
                        End If
                    Case 1  ' Company
                        globals.alphain.text = newserviceevent.engineercompany
                        globals.alphain.showdialog()
                        If (globals.alphain.action = classalphain.alphainaction.enter) Then
                            newserviceevent.engineercompany = globals.alphain.text
                            newserviceevent.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.joepublic
                        End If
                    Case 2  ' Contact Details
                        globals.alphain.text = newserviceevent.engineercontact
                        globals.alphain.showdialog()
                        If (globals.alphain.action = classalphain.alphainaction.enter) Then
                            newserviceevent.engineercontact = globals.alphain.text
                            newserviceevent.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.joepublic
                        End If
                    Case 3  ' Report No
                        globals.alphain.text = newserviceevent.reportno
                        globals.alphain.showdialog()
                        ' The report number is stored without touching the authorisation level.
                        If (globals.alphain.action = classalphain.alphainaction.enter) Then
                            newserviceevent.reportno = globals.alphain.text
                        End If
                    Case 4  ' Authorisation from USB
                        ' On success, validateengineerbyusb has already filled the engineer fields
                        ' and authorisation in newserviceevent. UpdateMenuValues below shows them.
                        If Not (validateengineerbyusb()) Then
                            globals.msgpopup.showdialog(globals.lang.dialogs(9), "Unable to load Service Engineer Authorisation file.", "", 1, False, False, False, False, False, True)
                        End If
                    Case 5  ' Record this service
                        ' Copies the event being edited into the last-service record and saves it.
                        ' It then sets quit with doquit True, so the quit block below closes the
                        ' form without asking for confirmation.
                        globals.maintenance.serviceinspection.lastservice.Copy(newserviceevent)
                        globals.maintenance.serviceinspection.lastservice.save()
                        globals.menus.action = classmenu.menuaction.quit
                        doquit = True
                    Case 6  ' Service interval
                        Dim tempnum As Integer
                        ' Eight entries, indices 0 to 7, each the lower-case text of one frequency
                        ' choice. tempnum starts at the current frequency and comes back as the
                        ' chosen index.
                        Dim templist(7) As String
                        tempnum = 0
                        For count As Integer = 0 To 7
                            templist(count) = globals.maintenance.serviceinspection.recommendedfrequencystring(count, False).ToLower
                        Next
                        tempnum = globals.maintenance.serviceinspection.recommendedfrequency
                        globals.alist.autolistfromarray(tempnum, "Service Interval", templist, False, True, False)
                        If globals.alist.action = classalist.actionresult.selected Then
                            globals.maintenance.serviceinspection.recommendedfrequency = tempnum
                        End If
                End Select
                ' Refreshes the displayed values before the menu backup is restored, so the rows
                ' show the edited event.
                UpdateMenuValues()
                ' Need to ask if they wish to exit
                If globals.menus.action <> classmenu.menuaction.quit Then globals.menus.action = classmenu.menuaction.none
            ElseIf (globals.menus.action And (classmenu.menuaction.up Or classmenu.menuaction.down)) <> 0 Then
                ' Up and down on a non-hidden item are cleared here, so they never reach the quit
                ' handling.
                globals.menus.action = classmenu.menuaction.none
            End If
        End If
        ' Both a quit from the Quit button and a home-press flag in quittomeasurementdisplay lead
        ' to closing. A dma action skips this whole block.
        If (globals.menus.action And classmenu.menuaction.dma) <> 0 Then
            ' Do nothing
        ElseIf ((globals.menus.action And classmenu.menuaction.quit) <> 0) Or globals.menus.quittomeasurementdisplay Then
            quitwait = True
            If Not doquit Then
                ' Only the first button (Yes, returned as 1) keeps quitwait True. Any other answer
                ' cancels the quit.
                If (globals.msgpopup.showdialog(globals.lang.dialogs(9), "Are you sure you want to quit? This service will not be recorded!", "Yes,No", 3, False, False, False, False, False, True) <> 1) Then
                    quitwait = False
                End If
                ' When a quit-to-measurement flag is set, the form closes whatever the user
                ' answered.
                If globals.menus.quittomeasurementdisplay Then quitwait = True    ' Auto quit (End of Msoffit)
            End If

            If (quitwait) Then
                ' The service interval is saved on every close, whether or not a service was
                ' recorded. The form always closes with DialogResult Cancel, even after recording.
                globals.maintenance.serviceinspection.save_recommendedfrequency()
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        End If
        ' The menu is only restored and redrawn, and the timer only restarted, when the action is
        ' not quit.
        If globals.menus.action <> classmenu.menuaction.quit Then
            globals.menus.restorefrom(backupmenus)
            UpdateMenuValues()
            globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Reads an engineer authorisation file from a single inserted USB disk and fills the engineer
    ''' fields of newserviceevent from it. Each stage below runs only if the function result is
    ''' still True, so the first failure skips all the later stages. Stages: find exactly one disk,
    ''' list the .sea files (the user picks one if there are several), DES-decrypt it, check its
    ''' layout and MD5 checksum, then parse the key=value lines.
    ''' </summary>
    Public Function validateengineerbyusb() As Boolean
        Dim authfilename As String = ""
        Dim authfile As System.IO.FileStream
        Dim d As System.Security.Cryptography.DESCryptoServiceProvider
        Dim cs As System.Security.Cryptography.CryptoStream
        Dim b As Integer
        Dim bytearray() As Byte
        Dim found As Boolean
        Dim authdata As String
        Dim ae As Exception
        Dim checksum As String
        Dim authentication As String
        Dim authsecret As String
        Dim count As Integer

        validateengineerbyusb = True

        ' Get USB Path
        Dim aussbdriveno As Integer = colourandconnect.usbdisk.noofusbdisks(True)
        Dim usbpath As String = ""
        Dim rootdirectory As System.IO.DirectoryInfo
        Dim seafiles() As System.IO.FileInfo = Nothing

        ' Check for insertion of only 1 USB Flash
        If aussbdriveno <> 1 Then
            ' Zero disks and two or more disks both fail, so the source of the file is never
            ' ambiguous.
            validateengineerbyusb = False
        Else
            If Not (colourandconnect.usbdisk.singleusbdiskname(usbpath)) Then
                validateengineerbyusb = False
            End If

        End If

        ' Get Authentication Files
        If validateengineerbyusb Then
            rootdirectory = New System.IO.DirectoryInfo(usbpath)
            Try
                seafiles = rootdirectory.GetFiles("*.sea")
            Catch ae
                validateengineerbyusb = False
            End Try
        End If


        ' If more than one authentication file, produce a list for the user.
        If validateengineerbyusb Then
            Dim tempnum As Integer
            Dim templist() As String
            tempnum = 0
            ' With several files the user picks one by name without extension. tempnum then
            ' indexes back into seafiles, because templist is built in the same order.
            If seafiles.Length > 1 Then
                ReDim templist(seafiles.Length - 1)
                For count = 0 To seafiles.Length - 1
                    templist(count) = System.IO.Path.GetFileNameWithoutExtension(seafiles(count).FullName)
                Next
                globals.alist.autolistfromarray(tempnum, "Select File...", templist, False, False, False)
                If (globals.alist.action = classalist.actionresult.selected) Then
                    authfilename = seafiles(tempnum).FullName
                Else
                    validateengineerbyusb = False
                End If
            ElseIf seafiles.Length = 1 Then
                authfilename = seafiles(0).FullName
            Else
                ' No .sea files in the root directory is a failure.
                validateengineerbyusb = False
            End If
        End If

        ' Attempt to open the license file
        If validateengineerbyusb Then
            authdata = ""
            authentication = ""
            authsecret = ""

            Try
                authfile = New System.IO.FileStream(authfilename, IO.FileMode.Open, IO.FileAccess.Read)
                ' Decrypt the license file
                ' Set DES Encryption
                d = New System.Security.Cryptography.DESCryptoServiceProvider
                ' A fixed key and IV are taken as ASCII bytes, so the file must have been
                ' encrypted with the same pair.
                d.Key = (System.Text.ASCIIEncoding.ASCII.GetBytes("KEY_HERE"))
                d.IV = (System.Text.ASCIIEncoding.ASCII.GetBytes("IV__HERE"))

                cs = New System.Security.Cryptography.CryptoStream(authfile, d.CreateDecryptor, System.Security.Cryptography.CryptoStreamMode.Read)

                ' Reads the decrypted bytes one at a time until ReadByte returns -1. Exceptions
                ' from opening, decrypting or reading are caught below and only make the result
                ' False.
                bytearray = New Byte(1024) {}
                found = False
                count = 0
                Do
                    b = cs.ReadByte
                    If b <> -1 Then
                        bytearray(count) = CType(b, Byte)
                    Else
                        found = True
                    End If
                    count += 1
                Loop Until (found)
                ' count ends at the number of bytes read plus one, because it is also incremented
                ' on the -1 read. Example: three bytes read leave count at 4, so ReDim to index 2
                ' keeps exactly those three bytes. An empty stream gives an empty array.
                ReDim Preserve bytearray(count - 2)
                authdata = System.Text.Encoding.ASCII.GetString(bytearray, 0, bytearray.Length)

            Catch ae
                validateengineerbyusb = False
            End Try
        End If

        ' Is it a valid length
        If validateengineerbyusb Then
            ' Anything under 80 characters is rejected before the fixed offsets below are read.
            If authdata.Length < 80 Then
                validateengineerbyusb = False
            End If
        End If

        ' Is it long enough to contain a checksum and secret
        If validateengineerbyusb Then
            ' The layout is "[checksum=" (indices 0 to 9), a 32-character checksum (10 to 41) and
            ' "]" at index 42. The secret text starts at index 45, skipping the two characters
            ' after the bracket.
            If authdata.Substring(0, 10) <> "[checksum=" Then
                validateengineerbyusb = False
            End If
        End If

        ' Check if closing bracket in correct place
        If validateengineerbyusb Then
            ' Without "]" at 42, authentication and authsecret keep their empty starting values,
            ' and the checksum comparison then decides the result.
            If authdata.Substring(42, 1) = "]" Then
                authentication = authdata.Substring("[checksum=".Length, 32)
                authsecret = authdata.Substring(42 + 1 + 2)
            End If
        End If

        ' Form checksum
        If validateengineerbyusb Then
            ' The 32-character checksum must equal globals.Md5HashGet of the secret text exactly,
            ' as a case-sensitive string comparison.
            checksum = globals.Md5HashGet(authsecret)
            If checksum <> authentication Then
                validateengineerbyusb = False
            End If
        End If

        ' Save to application variables
        If validateengineerbyusb Then
            Dim validateheader As String = authsecret
            Dim validatetokens() As String
            Dim tokens() As String
            ' The secret is split on carriage returns. The first four lines are read as name=value
            ' in the order engineer, company, contact, authorisation, and each value is trimmed.
            ' Only the text between the first and second "=" is kept.
            validatetokens = validateheader.Split(Chr(13))
            tokens = validatetokens(0).Split("=")
            newserviceevent.engineer = tokens(1).Trim
            tokens = validatetokens(1).Split("=")
            newserviceevent.engineercompany = tokens(1).Trim
            tokens = validatetokens(2).Split("=")
            newserviceevent.engineercontact = tokens(1).Trim
            tokens = validatetokens(3).Split("=")
            ' The authorisation word is matched without regard to case. A word other than public,
            ' authorised or official leaves the previous authorisation level unchanged.
            If tokens(1).Trim.ToLower = "public" Then
                newserviceevent.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.joepublic
            ElseIf tokens(1).Trim.ToLower = "authorised" Then
                newserviceevent.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.authorised
            ElseIf tokens(1).Trim.ToLower = "official" Then
                newserviceevent.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.official
            End If
        End If

    End Function

    ''' <summary>
    ''' Rebuilds the shared menu as seven fixed items. Their indices are the curpos values
    ''' MenuActions switches on, and the tags SetupForm gives the picture boxes. The init argument
    ''' is not used here.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        ' Add items to menu...
        globals.menus.clear()
        globals.menus.title = "Record Service"

        globals.menus.item(0).setup("Name", 1, "", 0)
        globals.menus.item(1).setup("Company", 1, "", 0)
        globals.menus.item(2).setup("Contact Details", 1, "", 0)
        globals.menus.item(3).setup("Report No", 1, "", 0)

        globals.menus.item(4).setup("Validate Engineer by USB", 0, "", 0)

        globals.menus.item(5).setup("Record This Service/Inspection", 0, "", 0)
        globals.menus.item(6).setup("Service Interval", 1, "", 0)

        ' Seven items, matching picMenu0 to picMenu6. SetupForm hides any picture box at or above
        ' this count.
        globals.menus.count = 7
        UpdateMenuValues()

    End Sub

    ''' <summary>
    ''' Copies newserviceevent and the current service interval into the menu item values for
    ''' drawing. Items 4 and 5 are actions and get no value.
    ''' </summary>
    Public Sub UpdateMenuValues()
        globals.menus.item(0).value = newserviceevent.engineer
        globals.menus.item(1).value = newserviceevent.engineercompany
        globals.menus.item(2).value = newserviceevent.engineercontact
        globals.menus.item(3).value = newserviceevent.reportno

        globals.menus.item(6).value = globals.maintenance.serviceinspection.recommendedfrequencystring(99, False).ToLower
    End Sub

    Private Sub frmMenuServiceToolsRecordservice_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops header redraws once the form is closing.
        timerUpdateHeader.Enabled = False
    End Sub

    ''' <summary>
    ''' Starts a new event stamped with the current time. Details from the last service are reused
    ''' only if that service was entered by hand (joepublic); otherwise the fields start as "-", so
    ''' details loaded from a USB authorisation are not carried over. The menu must be set up before
    ''' SetupForm, because SetupForm uses menus.count to choose the visible rows.
    ''' </summary>
    Private Sub frmMenuServiceToolsRecordservice_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If globals.maintenance.serviceinspection.lastservice.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.joepublic Then
            newserviceevent = New classMaintenance.classServiceInspection.classEvent(Now, globals.maintenance.serviceinspection.lastservice.engineer, 0, globals.maintenance.serviceinspection.lastservice.engineercompany, globals.maintenance.serviceinspection.lastservice.engineercontact, "None")
        Else
            newserviceevent = New classMaintenance.classServiceInspection.classEvent(Now, "-", 0, "-", "-", "-")
        End If
        lastkeydownobject = Nothing
        SetupMenuItems(True)
        SetupForm()
    End Sub

    ''' <summary>
    ''' Lays out a 480-wide screen. Menu rows start at y 94 and are 84 apart (94, 178 … 598). The
    ''' separator sits at 696, and Quit and Home at 708 (&amp;H2C4). Tag values match the ids the
    ''' handlers below branch on: -1 is quit, -2 is home, and 0 to 6 are the menu rows.
    ''' </summary>
    Public Sub SetupForm()
        ' Create background
        picSeparator.Location = New Point(0, 696)
        picSeparator.Size = New Size(480, 4)
        picQuit.Location = New Point(16, &H2C4)
        picQuit.Size = New Size(216, 76)
        picQuit.Tag = -1
        picHome.Location = New Point(248, &H2C4)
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
        Me.Controls.Add(Me.picHome)

        Me.BackColor = globals.mainbackcolour
        picSeparator.BackColor = globals.separatorcolor

        picMenuItems.Clear()
        picMenuItems.Add(picMenu0)
        picMenuItems.Add(picMenu1)
        picMenuItems.Add(picMenu2)
        picMenuItems.Add(picMenu3)
        picMenuItems.Add(picMenu4)
        picMenuItems.Add(picMenu5)
        picMenuItems.Add(picMenu6)
        ' Only rows that have a menu item are shown; with count 7 all seven are visible.
        For count As Integer = 0 To picMenuItems.Count - 1
            picMenuItems(count).Visible = (count < globals.menus.count)
        Next

        globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
        ' Draws the header once straight away, so it does not stay blank for the first one-second
        ' interval.
        timerUpdateHeader_Tick(New Object, New System.EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

    End Sub

    ''' <summary>
    ''' Draws the Quit button in the given state into a fresh bitmap and shows it. The mouse
    ''' handlers pass 2 on press and 1 on release.
    ''' </summary>
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bitmap As New System.Drawing.Bitmap(picQuit.Width, picQuit.Height)
        Dim graphics As System.Drawing.Graphics
        graphics = System.Drawing.Graphics.FromImage(bitmap)
        globals.drawiconbutton(bitmap, buttonstate, globals.lang.keyrefs(1), globals.MENUICONS_REDQUIT, True, globals.buttoncolouropt)
        graphics.Dispose()
        globals.menus.showimage(picQuit, bitmap)
    End Sub

    ''' <summary>
    ''' Same as updateQuitButton but for Home, with its own label and icon.
    ''' </summary>
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bitmap As New System.Drawing.Bitmap(picHome.Width, picHome.Height)
        Dim graphics As System.Drawing.Graphics
        graphics = System.Drawing.Graphics.FromImage(bitmap)
        globals.drawiconbutton(bitmap, buttonstate, globals.lang.keyrefs(35), globals.MENUICONS_HOME, True, globals.buttoncolouropt)
        graphics.Dispose()
        globals.menus.showimage(picHome, bitmap)
    End Sub

    ''' <summary>
    ''' Shows menu rows and the Quit and Home buttons as pressed. A touch on a row's value area runs
    ''' MenuActions right away and suppresses the following Click. Id 99 is ignored. The Escape key
    ''' reuses this handler with a zero-position event.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown
        Dim buttonid As Integer
        buttonid = globals.menus.buttonid(sender)
        noclickevent = False
        ' And here is not short-circuit in VB, but both operands are plain comparisons, so
        ' evaluating both is harmless.
        If (buttonid >= 0) And Not (buttonid = 99) Then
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

    ''' <summary>
    ''' Returns the pressed picture to its normal state. Id 99 is ignored, as in MouseDown.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp
        Dim buttonid As Integer
        buttonid = globals.menus.buttonid(sender)
        If (buttonid >= 0) And Not (buttonid = 99) Then
            globals.menus.picMenuUpDown(sender, 1)
        ElseIf buttonid = -1 Then
            updateQuitButton(1, picQuit)
        ElseIf buttonid = -2 Then
            updateHomeButton(1, picHome)
        End If
    End Sub

    ''' <summary>
    ''' Turns a completed click into a menu action and runs it. Quit and Home both set quit. Home
    ''' also ORs in the homepress flag, which makes MenuActions close without asking. Id 99 resets
    ''' the selection to item 0 with no action and does not call MenuActions.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click
        If Not noclickevent Then
            Dim buttonid As Integer
            buttonid = globals.menus.buttonid(sender)
            If buttonid = -1 Then
                globals.menus.action = classmenu.menuaction.quit
            ElseIf buttonid = -2 Then
                globals.menus.action = classmenu.menuaction.quit
                globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf buttonid <> 99 Then
                globals.menus.curpos = buttonid
                globals.menus.action = classmenu.menuaction.selected
            Else
                globals.menus.curpos = 0
                globals.menus.action = classmenu.menuaction.none
            End If
            If buttonid <> 99 Then MenuActions()
        End If
    End Sub

    ''' <summary>
    ''' Redraws the header title into the shared bitmap. It is also called directly with Nothing or
    ''' dummy arguments, which it ignores.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(headerbitmap, globals.menus.title, False, False)
        picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' Key presses mirror touch: Escape shows Quit (Home with Shift) as pressed, and digits select
    ''' and highlight an item. The matching action runs in KeyUp.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If lastkeydownobject Is sender Then Exit Sub
        lastkeydownobject = sender
        showcursor = True
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape    ' Quit         EscapeIcon
                If e.Shift Then
                    picMenuItems_MouseDown(picHome, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Else
                    picMenuItems_MouseDown(picQuit, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If
            Case System.Windows.Forms.Keys.D1 To System.Windows.Forms.Keys.D9
                ' Select and depress the option
                If ((e.KeyCode - &H30) <= globals.menus.count) Then
                    globals.menus.curpos = (e.KeyCode - &H31)
                    globals.menus.action = classmenu.menuaction.selected
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
        End Select
    End Sub

    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' This dummy event is not passed anywhere below.
        Dim dummy As New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        ' Clearing this lets the next KeyDown from the same sender be handled.
        lastkeydownobject = Nothing
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape    ' Quit         EscapeIcon
                If e.Shift Then
                    ' Escape finishes the press begun in KeyDown by running the same Click path as
                    ' the on-screen Quit or Home button.
                    picMenuItems_Click(picHome, Nothing)
                Else
                    picMenuItems_Click(picQuit, Nothing)
                End If
            Case System.Windows.Forms.Keys.Enter
                ' Enter runs the highlighted item unless it is hidden.
                If (globals.menus.item(globals.menus.curpos).flags And classmenu.enumitemflags.hide) = 0 Then
                    globals.menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If
            Case System.Windows.Forms.Keys.Left
                ' Left and Right act only on an item flagged as a range that is also not hidden.
                ' The redraw after MenuActions shows the item's new state.
                If (((globals.menus.item(globals.menus.curpos).flags And classmenu.enumitemflags.range) <> 0) _
                            And ((globals.menus.item(globals.menus.curpos).flags And classmenu.enumitemflags.hide) = 0)) Then
                    globals.menus.action = classmenu.menuaction.left
                    MenuActions()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case System.Windows.Forms.Keys.Right
                If (((globals.menus.item(globals.menus.curpos).flags And classmenu.enumitemflags.range) <> 0) _
                            And ((globals.menus.item(globals.menus.curpos).flags And classmenu.enumitemflags.hide) = 0)) Then
                    globals.menus.action = classmenu.menuaction.right
                    MenuActions()
                    globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If
            Case System.Windows.Forms.Keys.Down
                ' Moves the selection and redraws. MenuActions is not run.
                globals.menus.Menu_Down()
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            Case System.Windows.Forms.Keys.Up
                globals.menus.Menu_Up()
                globals.menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            ' Relies on KeyDown having already set curpos and action selected for keys 1 to 9.
            ' Example: key 7 gives 7 ≤ 7, selecting item 6 (Service Interval).
            Case System.Windows.Forms.Keys.D0 To System.Windows.Forms.Keys.D9
                If ((e.KeyCode - &H30) <= globals.menus.count) And ((globals.menus.item(globals.menus.curpos).flags And classmenu.enumitemflags.hide) = 0) Then
                    MenuActions()
                End If
        End Select
    End Sub
End Class
