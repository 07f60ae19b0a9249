''' <summary>
''' Runs a touch-and-key setup menu for reading configuration: it lays out seven menu picture boxes
''' plus quit and home buttons, loads a preset menu, and sends taps and keys through MenuActions.
''' MenuActions hands the two selectable items to scalelisting and tclisting, which loop on the
''' shared alist dialog to add, delete, edit or export scales and TCs, with added items coming from
''' a library, a USB disk, an SD transfer folder or an editor form. The global menus object is
''' shared with the nested dialogs, so MenuActions backs it up before dispatching and restores it
''' afterwards. On quit, config.read is compared with the snapshot taken in Load; when it differs it
''' is saved and logged and the polarimeter result is cleared. One timer redraws the header every
''' second, and an idle timer closes the form as if Home had been pressed.
''' </summary>
Public Class frmMenuSetupReading

    ''' <summary>
    ''' Index passed to menus.presetmenu in SetupMenuItems to pick the menu layout this form shows.
    ''' </summary>
    Dim presetmenuindex As Integer = 73
    ''' <summary>
    ''' Copy of config.read taken in Load before anything can change it. On quit, MenuActions
    ''' compares the live settings against it to decide whether to save, log and clear results.
    ''' </summary>
    Private backupread As New classconfig.classread
    ''' <summary>
    ''' Sender of the last KeyDown, so auto-repeated KeyDowns are ignored until KeyUp resets it to
    ''' Nothing.
    ''' </summary>
    Private lastkeydownobject As Object = Nothing

    ''' <summary>
    ''' Redraws the header; SetupForm sets its interval to 1000 ms and starts it.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Windows.Forms.Timer
    ''' <summary>
    ''' Configured by menus.setupIdleExit in Load and restarted by kickIdleExit after each input.
    ''' Its Tick closes the form through a simulated Home click.
    ''' </summary>
    Private WithEvents timerIdleExit As New Windows.Forms.Timer
    ''' <summary>
    ''' Holds picMenu0 to picMenu6 in order, so list index i, the box's Tag i and menu item i all
    ''' line up when menus.drawbuttons paints them.
    ''' </summary>
    Private picMenuItems As New List(Of PictureBox)

    ''' <summary>
    ''' Set in MouseDown when the touch has already run MenuActions, so the Click that follows the
    ''' same touch does not run the action a second time.
    ''' </summary>
    Private noclickevent As Boolean

    ''' <summary>
    ''' Snapshot of the menu state taken at the start of MenuActions. The listing dialogs reuse the
    ''' global menus object, so this copy is restored before the menu is redrawn.
    ''' </summary>
    Private backupmenus As New classmenu

    ''' <summary>
    ''' Reused for every header redraw and sized to match picHeader (480 x 78).
    ''' </summary>
    Private headerbitmap As New Bitmap(480, 78)

    ''' <summary>
    ''' Central dispatcher for every tap, key and idle event. It stops both timers while nested
    ''' modal dialogs run, acts on menus.action, and then either closes the form with DialogResult
    ''' OK or restores the menu and restarts the timers. Callers set menus.action, and curpos where
    ''' needed, before calling it.
    ''' </summary>
    Private Sub MenuActions()

        ' Stopping the timers keeps header redraws and the idle exit from firing while the nested
        ' list dialogs are open.
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
        lastkeydownobject = Nothing

        ' Taken before dispatch because scalelisting and tclisting show dialogs that overwrite the
        ' shared menus state.
        menus.backupto(backupmenus)

        If menus.action = classmenu.menuaction.selected Then
            ' Items are matched by their localized display name rather than by position, so
            ' dispatch follows the menu text whatever order the preset gives.
            Select Case menus.item(menus.curpos).name
                Case lang.names(29)
                    scalelisting()
                Case lang.names(30)
                    tclisting()
            End Select
            ' Cleared so the quit checks below do not see a stale selection.
            menus.action = classmenu.menuaction.none
        ElseIf menus.action = classmenu.menuaction.left Or menus.action = classmenu.menuaction.right Then
            ' No item in this menu handles left or right, so the action is simply cleared.
            Select Case menus.item(menus.curpos).name
            End Select
            menus.action = classmenu.menuaction.none
        End If

        If menus.action = classmenu.menuaction.quit Then
            ' Saves only when a reading setting actually differs from the snapshot taken at load.
            ' The stored measurement result is cleared along with it.
            If config.read.different(backupread) Then
                config.read.save()
                syslog.add(classsyslog.types.LOGENTRY_CONFIG, "Reading configuration changed.")
                modpolarimeter.result.clear()
            End If
            Me.DialogResult = DialogResult.OK
        End If

        ' Home sets a bit in quittomeasurementdisplay, either through Click with id -2 or inside a
        ' nested dialog. That path also counts as a quit: setupzerospanmethods runs and action is
        ' forced to quit so the redraw block below is skipped.
        If (menus.action = classmenu.menuaction.quit) Or menus.quittomeasurementdisplay Then
            setupzerospanmethods()
            menus.action = classmenu.menuaction.quit
            Me.DialogResult = DialogResult.OK
        End If

        ' When the form stays open, the menu saved at entry is restored and rebuilt, the buttons
        ' are redrawn, and the header is painted at once by calling its Tick handler directly,
        ' which ignores its arguments. The timers restart only after that.
        If menus.action <> classmenu.menuaction.quit Then
            menus.action = classmenu.menuaction.none
            menus.restorefrom(backupmenus)
            SetupMenuItems(False)
            menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            timerUpdateHeader_Tick(Nothing, Nothing)
            timerUpdateHeader.Enabled = True
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    ''' <summary>
    ''' Runs the scale list editor until the list dialog returns quit. Only scales from index 2
    ''' upward are listed; index 0 is used as the fallback secondary scale when a scale is deleted.
    ''' Each pass rebuilds the list, shows it, handles either the add option or the chosen scale,
    ''' and then restores the scroll position for the next pass.
    ''' </summary>
    Private Function scalelisting() As Integer
        Dim lastcurpos, lasttopitem As Integer
        Dim scaleadded As Boolean
        Dim scaleindex As Integer
        Dim oktosave As Boolean = True
        Dim n As Integer
        Dim options, librarylist As String
        Dim filelist() As String
        Dim filenames As String
        Dim usbpath As String
        Dim newscale As classscales.classscale
        Dim unique As Boolean
        Dim msg As System.Text.StringBuilder
        Dim inuse As Boolean
        Dim method As classmethods.classmethod
        Dim editscale As classscales.classscale
        Dim exportfolder, exportfile As String

        ' lastcurpos and lasttopitem bring the list back to where the user was, because the nested
        ' dialogs overwrite alist's cursor.
        scaleadded = False
        lastcurpos = 0
        lasttopitem = 0

        Do
            alist.title = lang.titles(16)
            alist.showprevcurpos = False
            alist.items.Clear()
            ' Starting at 2 means list position p maps to scales.items(p + 2); scaleindex undoes
            ' this offset below.
            For n = 2 To scales.items.Count - 1
                alist.items.Add(New classalist.classitem(scales.items(n).name, buttoncolouropt, 0))
            Next
            ' After an add, the cursor moves to the last entry, which is where scales.add is
            ' expected to put the new scale, with up to five rows above it. For example, 12 listed
            ' items give curpos 11 and topitem 6, while 3 items give topitem -3, which is clamped
            ' to 0.
            If scaleadded Then
                alist.curpos = alist.items.Count - 1
                alist.topitem = alist.curpos - 5
                If alist.topitem < 0 Then
                    alist.topitem = 0
                End If
            Else
                alist.curpos = lastcurpos
                alist.topitem = lasttopitem
            End If
            ' Reset so the next pass restores the saved position unless another scale is added.
            scaleadded = False
            alist.optAtext = lang.values(35)
            alist.optAkey = "N"
            alist.optAicon = 21
            alist.optBtext = ""
            ' Adding is enabled only while the total count is below 100. That count includes the
            ' two entries not listed, so at most 98 scales can appear in the list.
            alist.optAenabled = scales.items.Count < 100
            My.Forms.frm_UIListOptDialog.ShowDialog()

            ' Both outcomes save the position first, because alist is reused by every nested
            ' dialog below and its cursor is overwritten.
            If alist.action = classalist.actionresult.selected Or alist.action = classalist.actionresult.optA Then
                lastcurpos = alist.curpos
                lasttopitem = alist.topitem

                If alist.action = classalist.actionresult.optA Then 'add a new scale
                    ' The source choices form a tab-separated list: the library and the new-scale
                    ' entries are always present, while USB and SD appear only when files are
                    ' available. The choice is identified by comparing the selected text with the
                    ' same lang.names strings.
                    options = lang.names(62) & vbTab & lang.names(63)
                    If scales.availableonUSB() Then
                        options = options & vbTab & lang.names(250)
                    End If
                    If scales.availableonSD() Then
                        options = options & vbTab & lang.names(251)
                    End If
                    alist.showdialog(lang.titles(19), options, False, True)
                    If alist.action = classalist.actionresult.selected Then
                        If alist.items(alist.curpos).ToString() = lang.names(62) Then 'from the scale library
                            librarylist = ""
                            ' librarylist is passed to loadlibraryscales and then shown as the
                            ' tab-separated list of library scales.
                            scales.loadlibraryscales(librarylist)
                            alist.showdialog(lang.names(62), librarylist, False, False)
                            If alist.action = classalist.actionresult.selected Then
                                ' The selected text is used as the library scale name. A failed
                                ' load shows the dialogs(4) message, the same one used below for
                                ' duplicates.
                                If scales.loadlibraryscale(alist.items(alist.curpos).ToString()) Then
                                    syslog.add(classsyslog.types.LOGENTRY_CONFIG, "Scale " & alist.items(alist.curpos).ToString() & " added from the scale library.")
                                    msgpopup.showdialog(lang.dialogs(9), lang.names(72), lang.keyrefs(1) & ",,,", 2, False, False, False, False, False, True)
                                    scaleadded = True
                                Else
                                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(4), lang.keyrefs(1) & ",,,", 8, False, False, False, False, False, True)
                                End If
                            End If

                        ElseIf alist.items(alist.curpos).ToString() = lang.names(250) Then 'from USB
                            ' filelist starts with one empty string and is passed to
                            ' availabeonUSB, which must succeed before the names are used.
                            filelist = New String() {""}
                            If scales.availabeonUSB(filelist) Then
                                If filelist.Length > 0 Then
                                    filenames = ""
                                    For n = 0 To filelist.Length - 1
                                        filenames = filenames & filelist(n) & vbTab
                                    Next
                                    ' Joins the names with tabs and then drops the trailing tab.
                                    ' For example, {"a","b"} gives "a<tab>b<tab>" and then
                                    ' "a<tab>b". The Length > 0 check ensures there is a tab to
                                    ' drop.
                                    filenames = filenames.Substring(0, filenames.Length - 1)
                                    alist.showdialog(lang.names(253), filenames, False, False)
                                    If alist.action = classalist.actionresult.selected Then
                                        usbpath = ""
                                        ' usbpath receives the disk root from singleusbdiskname;
                                        ' the import continues only when that call returns True.
                                        If colourandconnect.usbdisk.singleusbdiskname(usbpath) Then
                                            newscale = New classscales.classscale
                                            ' alist.curpos indexes filelist directly because the
                                            ' dialog list was built from filelist in the same
                                            ' order.
                                            If newscale.loadfromfile(usbpath & "\Scales\" & filelist(alist.curpos)) Then
                                                ' A file is accepted only if both its name and its
                                                ' id differ from every existing scale, including the
                                                ' two hidden entries. The id loop runs only after
                                                ' the name check has passed.
                                                unique = True
                                                For n = 0 To scales.items.Count - 1
                                                    If newscale.name = scales.items(n).name Then
                                                        unique = False
                                                    End If
                                                Next
                                                If unique Then
                                                    For n = 0 To scales.items.Count - 1
                                                        If newscale.id = scales.items(n).id Then
                                                            unique = False
                                                        End If
                                                    Next
                                                End If
                                                If unique Then
                                                    msg = New System.Text.StringBuilder
                                                    ' lang.dialogsnext(300, 1) serves as a format
                                                    ' string, with the scale name filling placeholder
                                                    ' {0}.
                                                    msg.AppendFormat(lang.dialogsnext(300, 1), newscale.name)
                                                    scales.add(newscale)
                                                    syslog.add(classsyslog.types.LOGENTRY_CONFIG, "Scale " & newscale.name & " added from USB.")
                                                    msgpopup.showdialog(lang.dialogs(9), msg.ToString(), lang.keyrefs(16), 8, False, False, False, False, False, True)
                                                    scaleadded = True
                                                Else
                                                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(4), lang.keyrefs(16), 8, False, False, False, False, False, True)
                                                End If
                                            Else
                                                ' A file that fails to load gets a different message
                                                ' and icon (9) from a duplicate (icon 8).
                                                msgpopup.showdialog(lang.dialogs(9), lang.dialogs(299), lang.keyrefs(16), 9, False, False, False, False, False, True)
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        ElseIf alist.items(alist.curpos).ToString() = lang.names(251) Then 'from network transfer
                            ' Same flow as the USB import, but it reads from the fixed SD transfer
                            ' folder and needs no disk lookup.
                            filelist = New String() {""}
                            If scales.availabeonSD(filelist) Then
                                If filelist.Length > 0 Then
                                    filenames = ""
                                    For n = 0 To filelist.Length - 1
                                        filenames = filenames & filelist(n) & vbTab
                                    Next
                                    filenames = filenames.Substring(0, filenames.Length - 1)
                                    alist.showdialog(lang.names(253), filenames, False, False)
                                    If alist.action = classalist.actionresult.selected Then
                                        newscale = New classscales.classscale
                                        If newscale.loadfromfile("\SDMemory\ADP600\User\Scales\" & filelist(alist.curpos)) Then
                                            unique = True
                                            For n = 0 To scales.items.Count - 1
                                                If newscale.name = scales.items(n).name Then
                                                    unique = False
                                                End If
                                            Next
                                            If unique Then
                                                For n = 0 To scales.items.Count - 1
                                                    If newscale.id = scales.items(n).id Then
                                                        unique = False
                                                    End If
                                                Next
                                            End If
                                            If unique Then
                                                scales.add(newscale)
                                                syslog.add(classsyslog.types.LOGENTRY_CONFIG, "Scale " & newscale.name & " added from Network Transfer.")
                                                scaleadded = True
                                                msg = New System.Text.StringBuilder
                                                msg.AppendFormat(lang.dialogsnext(302, 1), newscale.name)
                                                msgpopup.showdialog(lang.dialogs(9), msg.ToString(), lang.keyrefs(16), 8, False, False, False, False, False, True)
                                                ' Only a successfully imported file is deleted from
                                                ' the transfer folder, so it is not offered again.
                                                ' Duplicate or unreadable files are left in place.
                                                System.IO.File.Delete("\SDMemory\ADP600\User\Scales\" & filelist(alist.curpos))
                                            Else
                                                msgpopup.showdialog(lang.dialogs(9), lang.dialogs(4), lang.keyrefs(16), 8, False, False, False, False, False, True)
                                            End If
                                        Else
                                            msgpopup.showdialog(lang.dialogs(9), lang.dialogs(299), lang.keyrefs(16), 9, False, False, False, False, False, True)
                                        End If
                                    End If
                                End If
                            End If

                        Else 'create a new scale
                            ' Mode 0 hands a fresh scale to the editor form, which fills it in
                            ' place. The scale is added only if neither its name nor its id is "-"
                            ' after the editor closes.
                            newscale = New classscales.classscale
                            My.Forms.frmMenuSetupReadingScaleAlter.mode = 0
                            My.Forms.frmMenuSetupReadingScaleAlter.alteredscale = newscale
                            My.Forms.frmMenuSetupReadingScaleAlter.ShowDialog()
                            If Not (newscale.name = "-") And Not (newscale.id = "-") Then
                                scales.add(newscale)
                                syslog.add(classsyslog.types.LOGENTRY_CONFIG, "Scale " & newscale.name & " added.")
                                scaleadded = True
                            End If
                        End If
                    End If

                ElseIf alist.items.Count > 0 Then 'existing scale selected
                    ' Adds back the two hidden entries to reach the real scales index; for
                    ' example, list position 0 is scales.items(2).
                    scaleindex = alist.curpos + 2
                    ' Choices are identified by position: 0 is delete, 1 is edit and 2 is export.
                    ' Edit is offered when equation is 104 or codeno is empty. Export needs an
                    ' empty codeno, which already adds edit, and exactly one USB disk, so export
                    ' always lands at position 2.
                    options = lang.names(61)
                    If scales.items(scaleindex).equation = 104 Or scales.items(scaleindex).codeno = "" Then
                        options = options & vbTab & lang.names(60)
                    End If
                    If scales.items(scaleindex).codeno = "" AndAlso colourandconnect.usbdisk.noofusbdisks(True) = 1 Then
                        options = options & vbTab & lang.names(232)
                    End If
                    alist.showdialog(lang.titles(20) & scales.items(scaleindex).name, options, False, True)
                    If alist.action = classalist.actionresult.selected Then
                        If alist.curpos = 0 Then 'delete
                            ' Delete needs confirmation; a result of 1 is the first key,
                            ' keyrefs(18).
                            msgpopup.showdialog(lang.dialogs(9), lang.dialogs(2) & lang.dialogs(3), lang.keyrefs(18) & "," & lang.keyrefs(19), 6, False, False, False, False, False, True)
                            If msgpopup.result = 1 Then
                                ' Deletion is blocked if any method uses the scale as its primary
                                ' scale, or as its secondary scale with a secondary mode other
                                ' than none. A method that names it only as an unused secondary is
                                ' switched to scales.items(0) and saved, even if another method
                                ' then blocks the deletion.
                                inuse = False
                                For Each method In methods.items
                                    If method.scale = scales.items(scaleindex).name Then
                                        inuse = True
                                    End If
                                    If method.secscale = scales.items(scaleindex).name Then
                                        If method.secmode <> classmethods.classmethod.secomodes.none Then
                                            inuse = True
                                        Else
                                            method.secscale = scales.items(0).name
                                            method.save(False)
                                        End If
                                    End If
                                Next
                                If inuse Then
                                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(76) & lang.dialogs(77) & lang.dialogs(78), lang.keyrefs(16), 8, False, False, False, False, False, True)
                                Else
                                    syslog.add(classsyslog.types.LOGENTRY_CONFIG, "Scale " & scales.items(scaleindex).name & " deleted.")
                                    ' Removal is by name, so the scale at scaleindex goes through
                                    ' scales.remove rather than by position.
                                    scales.remove(scales.items(scaleindex).name)
                                End If
                            End If

                        ElseIf alist.curpos = 1 Then 'edit
                            ' For equation 104, only consts(2) is edited, through a numeric dialog
                            ' limited to -1,000,000 to 1,000,000. On models whose name starts with
                            ' "ADS", an entered value leads to a choice of entry method stored in
                            ' rfmport. The value is written to the scale and saved only when
                            ' rfmport ends up as 2, and only then is an RFM IP address asked for.
                            ' On other models rfmport is set to 0. config.read is saved in every
                            ' case.
                            If scales.items(scaleindex).equation = 104 Then
                                numin.showdialoglimitedrange(lang.titles(46), lang.names(77) & ":", scales.items(scaleindex).consts(2), 128, "", True, True, True, -1000000.0, 1000000.0, True)
                                If instrument.model.Substring(0, 3) = "ADS" Then
                                    If numin.action = classnumin.actionresults.entered Then
                                        ' autolistfromarray writes the chosen index into
                                        ' config.read.rfmport: 0 is manual entry, 1 is serial port
                                        ' and 2 is network.
                                        alist.autolistfromarray(config.read.rfmport, "Brix Entry Method", New String() {"manual entry", "serial port", "network"}, False, True)
                                    End If
                                    If alist.action = classalist.actionresult.selected And config.read.rfmport = 2 Then
                                        ' numin.value is narrowed to Single to fit the scale's
                                        ' constant array.
                                        scales.items(scaleindex).consts(2) = CSng(numin.value)
                                        scales.items(scaleindex).save()
                                        ipaddressin.title = "RFM IP Address"
                                        ipaddressin.caption = "Value:"
                                        ipaddressin.note = ""
                                        ipaddressin.address = config.read.rfmipaddress
                                        ipaddressin.showdialog()
                                        ' The address is stored only when the IP dialog ends with
                                        ' enter; it is written to disk by the config.read.save
                                        ' call below.
                                        If ipaddressin.action = classipaddressin.ipaddressinaction.enter Then
                                            config.read.rfmipaddress = ipaddressin.address
                                        End If
                                    End If
                                Else
                                    config.read.rfmport = 0
                                End If
                                config.read.save()
                            ElseIf scales.items(scaleindex).codeno = "" Then
                                ' The edit works on a copy so that a cancelled edit leaves the
                                ' stored scale untouched. ignoreitem tells the editor which index
                                ' is being edited, and scales.edit is called only if the copy
                                ' differs from the original.
                                editscale = New classscales.classscale
                                scales.copycontents(scales.items(scaleindex), editscale)
                                My.Forms.frmMenuSetupReadingScaleAlter.mode = 1
                                My.Forms.frmMenuSetupReadingScaleAlter.ignoreitem = scaleindex
                                My.Forms.frmMenuSetupReadingScaleAlter.alteredscale = editscale
                                My.Forms.frmMenuSetupReadingScaleAlter.ShowDialog()
                                If editscale.different(scales.items(scaleindex), False) Then
                                    scales.edit(editscale, scaleindex)
                                End If
                            End If

                        ElseIf alist.curpos = 2 Then 'export to USB
                            ' alphain is shared, so each setting used here is set beforehand. The
                            ' file name starts as the scale name, and the note shows the target
                            ' folder. allowfilerestricted and note are restored right after the
                            ' dialog so other callers get their usual values.
                            alphain.title = lang.names(232)
                            alphain.caption = lang.names(252)
                            alphain.text = scales.items(scaleindex).name
                            alphain.allowcase = False
                            alphain.lcase = True
                            alphain.maxtextlen = 64
                            alphain.note = lang.dialogs(307) & "\Scales"
                            alphain.allowfilerestricted = False
                            alphain.showdialog()
                            alphain.allowfilerestricted = True
                            alphain.note = ""
                            If alphain.action = classalphain.alphainaction.enter Then
                                ' The folder is the single USB disk's root plus \Scales, created
                                ' if missing. The file gets the .usc extension, for example a name
                                ' "brix" becomes "<disk>\Scales\brix.usc".
                                If colourandconnect.validatefilename(alphain.text) Then
                                    exportfolder = ""
                                    colourandconnect.usbdisk.singleusbdiskname(exportfolder)
                                    exportfolder &= "\Scales"
                                    If Not System.IO.Directory.Exists(exportfolder) Then
                                        System.IO.Directory.CreateDirectory(exportfolder)
                                    End If
                                    exportfile = exportfolder & "\" & alphain.text & ".usc"
                                    oktosave = True
                                    If System.IO.File.Exists(exportfile) Then
                                        ' If the file already exists, the user is asked before
                                        ' overwriting; a return of 2 (the second key) cancels the
                                        ' export.
                                        If msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(304, 1), lang.keyrefsmuli(New Integer() {18, 19}), 6, False, False, False, False, False, True) = 2 Then
                                            oktosave = False
                                        End If
                                    End If
                                    If oktosave Then
                                        ' A confirmation showing the full path appears only when
                                        ' savetofile returns True; a failed save shows no message.
                                        If scales.items(scaleindex).savetofile(exportfile) Then
                                            msgpopup.showdialog(lang.dialogs(9), lang.dialogs(306) & vbCrLf & exportfile, lang.keyrefs(16), 2, False, False, False, False, False, True)
                                        End If
                                    End If
                                Else
                                    ' A file name that fails validation shows the dialogs(282)
                                    ' message and nothing is written.
                                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(282), ",,," & lang.keyrefs(16), 7, False, False, False, False, False, True)
                                End If
                            End If
                        End If
                    End If
                End If

                ' After any handled choice, the list loop goes on unless Home was pressed inside a
                ' nested dialog. In that case quit is forced so the loop ends and MenuActions can
                ' close the form. Setting selected overrides any cancel result left by a nested
                ' dialog.
                If menus.quittomeasurementdisplay <> 0 Then
                    alist.action = classalist.actionresult.quit
                Else
                    alist.action = classalist.actionresult.selected
                End If
            End If
        Loop While alist.action <> classalist.actionresult.quit

    End Function

    ''' <summary>
    ''' Runs the TC list editor and follows the same loop as scalelisting, with three differences.
    ''' Only TCs from index 3 upward are listed. There is no library source. The source choice is
    ''' shown only when USB or SD files exist; otherwise the new-TC editor opens directly.
    ''' </summary>
    Private Function tclisting() As Integer
        Dim lastcurpos, lasttopitem As Integer
        Dim tcadded As Boolean
        Dim tcindex As Integer
        Dim oktosave As Boolean = True
        Dim n As Integer
        Dim fromsd, fromusb As Boolean
        Dim options As String
        Dim filelist() As String
        Dim filenames As String
        Dim usbpath As String
        Dim newtc As classtcs.classtc
        Dim unique As Boolean
        Dim msg As System.Text.StringBuilder
        Dim inuse As Boolean
        Dim method As classmethods.classmethod
        Dim edittc As classtcs.classtc
        Dim exportfile, exportfolder As String

        tcadded = False
        lastcurpos = 0
        lasttopitem = 0

        Do
            alist.title = lang.names(51)
            alist.showprevcurpos = False
            alist.items.Clear()
            ' Starting at 3 means list position p maps to tcs.items(p + 3); tcindex undoes this
            ' offset below.
            For n = 3 To tcs.items.Count - 1
                alist.items.Add(New classalist.classitem(tcs.items(n).name, buttoncolouropt, 0))
            Next
            ' After an add, the cursor moves to the last entry with up to five rows above it,
            ' clamped at 0; for example, 4 listed items give curpos 3 and topitem 0.
            If tcadded Then
                alist.curpos = alist.items.Count - 1
                alist.topitem = alist.curpos - 5
                If alist.topitem < 0 Then
                    alist.topitem = 0
                End If
            Else
                alist.curpos = lastcurpos
                alist.topitem = lasttopitem
            End If
            tcadded = False
            alist.optAtext = lang.values(35)
            ' Adding is enabled only while the total TC count, hidden entries included, is below
            ' 100.
            alist.optAenabled = tcs.items.Count < 100
            alist.optAkey = "N"
            alist.optAicon = 21
            alist.optBtext = ""
            My.Forms.frm_UIListOptDialog.ShowDialog()

            If alist.action = classalist.actionresult.selected Or alist.action = classalist.actionresult.optA Then
                lastcurpos = alist.curpos
                lasttopitem = alist.topitem

                If alist.action = classalist.actionresult.optA Then 'add a new TC
                    fromusb = False
                    fromsd = False
                    ' If neither USB nor SD has files, action is forced to selected with both
                    ' flags false, which goes straight to the new-TC editor. Picking names(63) in
                    ' the choice list has the same effect.
                    If tcs.availableonUSB() Or tcs.availableonSD() Then
                        options = lang.names(63)
                        If tcs.availableonUSB() Then
                            options = options & vbTab & lang.names(250)
                        End If
                        If tcs.availableonSD() Then
                            options = options & vbTab & lang.names(251)
                        End If
                        alist.showdialog(lang.names(255), options, False, True)
                        If alist.action = classalist.actionresult.selected Then
                            If alist.items(alist.curpos).ToString() = lang.names(250) Then
                                fromusb = True
                            ElseIf alist.items(alist.curpos).ToString() = lang.names(251) Then
                                fromsd = True
                            End If
                        End If
                    Else
                        alist.action = classalist.actionresult.selected
                    End If

                    If alist.action = classalist.actionresult.selected Then
                        If fromusb Then
                            ' filelist starts with one empty string and is passed to
                            ' availabeonUSB, which must succeed before the names are shown.
                            filelist = New String() {""}
                            If tcs.availabeonUSB(filelist) Then
                                If filelist.Length > 0 Then
                                    filenames = ""
                                    For n = 0 To filelist.Length - 1
                                        filenames = filenames & filelist(n) & vbTab
                                    Next
                                    ' Joins the names with tabs and drops the trailing tab; for
                                    ' example, {"x","y"} gives "x<tab>y".
                                    filenames = filenames.Substring(0, filenames.Length - 1)
                                    alist.showdialog(lang.names(254), filenames, False, False)
                                    If alist.action = classalist.actionresult.selected Then
                                        usbpath = ""
                                        If colourandconnect.usbdisk.singleusbdiskname(usbpath) Then
                                            newtc = New classtcs.classtc
                                            ' The file is loaded from the TCs folder of the single
                                            ' USB disk, with alist.curpos indexing filelist in the
                                            ' order it was listed.
                                            If newtc.loadfromfile(usbpath & "\TCs\" & filelist(alist.curpos)) Then
                                                ' A TC is accepted only if both its name and its id
                                                ' differ from every existing TC, the hidden ones
                                                ' included.
                                                unique = True
                                                For n = 0 To tcs.items.Count - 1
                                                    If newtc.name = tcs.items(n).name Then
                                                        unique = False
                                                    End If
                                                Next
                                                If unique Then
                                                    For n = 0 To tcs.items.Count - 1
                                                        If newtc.id = tcs.items(n).id Then
                                                            unique = False
                                                        End If
                                                    Next
                                                End If
                                                If unique Then
                                                    tcs.add(newtc)
                                                    tcadded = True
                                                    msg = New System.Text.StringBuilder
                                                    msg.AppendFormat(lang.dialogsnext(300, 1), newtc.name)
                                                    msgpopup.showdialog(lang.dialogs(9), msg.ToString(), lang.keyrefs(16), 8, False, False, False, False, False, True)
                                                    syslog.add(classsyslog.types.LOGENTRY_CONFIG, "File " & newtc.name & " added from USB.")
                                                Else
                                                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(4), lang.keyrefs(16), 8, False, False, False, False, False, True)
                                                End If
                                            Else
                                                msgpopup.showdialog(lang.dialogs(9), lang.dialogs(299), lang.keyrefs(16), 9, False, False, False, False, False, True)
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        ElseIf fromsd Then
                            ' Same as the USB import but from the fixed SD transfer folder. Only a
                            ' successfully added file is deleted afterwards; duplicates and
                            ' unreadable files stay.
                            filelist = New String() {""}
                            If tcs.availabeonSD(filelist) Then
                                If filelist.Length > 0 Then
                                    filenames = ""
                                    For n = 0 To filelist.Length - 1
                                        filenames = filenames & filelist(n) & vbTab
                                    Next
                                    filenames = filenames.Substring(0, filenames.Length - 1)
                                    alist.showdialog(lang.names(254), filenames, False, False)
                                    If alist.action = classalist.actionresult.selected Then
                                        newtc = New classtcs.classtc
                                        If newtc.loadfromfile("\SDMemory\ADP600\User\TCs\" & filelist(alist.curpos)) Then
                                            unique = True
                                            For n = 0 To tcs.items.Count - 1
                                                If newtc.name = tcs.items(n).name Then
                                                    unique = False
                                                End If
                                            Next
                                            If unique Then
                                                For n = 0 To tcs.items.Count - 1
                                                    If newtc.id = tcs.items(n).id Then
                                                        unique = False
                                                    End If
                                                Next
                                            End If
                                            If unique Then
                                                tcs.add(newtc)
                                                tcadded = True
                                                msg = New System.Text.StringBuilder
                                                msg.AppendFormat(lang.dialogsnext(302, 1), newtc.name)
                                                msgpopup.showdialog(lang.dialogs(9), msg.ToString(), lang.keyrefs(16), 8, False, False, False, False, False, True)
                                                syslog.add(classsyslog.types.LOGENTRY_CONFIG, "TC " & newtc.name & " added from Network Transfer.")
                                                System.IO.File.Delete("\SDMemory\ADP600\User\TCs\" & filelist(alist.curpos))
                                            Else
                                                msgpopup.showdialog(lang.dialogs(9), lang.dialogs(4), lang.keyrefs(16), 8, False, False, False, False, False, True)
                                            End If
                                        Else
                                            msgpopup.showdialog(lang.dialogs(9), lang.dialogs(299), lang.keyrefs(16), 9, False, False, False, False, False, True)
                                        End If
                                    End If
                                End If
                            End If

                        Else 'create a new TC
                            ' Mode 0 fills a fresh TC in the editor form. It is added only if
                            ' neither its name nor its id is "-" when the form closes.
                            newtc = New classtcs.classtc
                            My.Forms.frmMenuSetupReadingTCAlter.mode = 0
                            My.Forms.frmMenuSetupReadingTCAlter.alteredtc = newtc
                            My.Forms.frmMenuSetupReadingTCAlter.ShowDialog()
                            If Not (newtc.name = "-") And Not (newtc.id = "-") Then
                                tcs.add(newtc)
                                syslog.add(classsyslog.types.LOGENTRY_CONFIG, "TC " & newtc.name & " added.")
                                tcadded = True
                            End If
                        End If
                    End If

                ElseIf alist.items.Count > 0 Then 'existing TC selected
                    ' Adds back the three hidden entries, so list position 0 is tcs.items(3).
                    tcindex = alist.curpos + 3
                    ' Delete (0) and edit (1) are always offered. Export (2) is added only when
                    ' exactly one USB disk is present.
                    options = lang.names(61) & vbTab & lang.names(60)
                    If colourandconnect.usbdisk.noofusbdisks(True) = 1 Then
                        options = options & vbTab & lang.names(232)
                    End If
                    alist.showdialog(lang.names(80) & tcs.items(tcindex).name, options, False, True)
                    If alist.action = classalist.actionresult.selected Then
                        If alist.curpos = 0 Then 'delete
                            ' Delete needs confirmation; a result of 1 is the first key.
                            msgpopup.showdialog(lang.dialogs(9), lang.dialogs(2) & lang.dialogs(3), lang.keyrefs(18) & "," & lang.keyrefs(19), 6, False, False, False, False, False, True)
                            If msgpopup.result = 1 Then
                                ' Blocked if any method uses the TC as its primary TC, or as its
                                ' secondary TC with a secondary mode other than none. Methods that
                                ' name it only as an unused secondary are moved to tcs.items(0)
                                ' and saved, even if deletion is later blocked.
                                inuse = False
                                For Each method In methods.items
                                    If method.tc = tcs.items(tcindex).name Then
                                        inuse = True
                                    End If
                                    If method.sectc = tcs.items(tcindex).name Then
                                        If method.secmode <> classmethods.classmethod.secomodes.none Then
                                            inuse = True
                                        Else
                                            method.sectc = tcs.items(0).name
                                            method.save(False)
                                        End If
                                    End If
                                Next
                                If inuse Then
                                    msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(83, 2), lang.keyrefs(16), 8, False, False, False, False, False, True)
                                Else
                                    syslog.add(classsyslog.types.LOGENTRY_CONFIG, "TC " & tcs.items(tcindex).name & " deleted.")
                                    tcs.remove(tcs.items(tcindex).name)
                                End If
                            End If

                        ElseIf alist.curpos = 1 Then 'edit
                            ' The edit works on a copy; the editor is told the edited index
                            ' through ignoreitem, and tcs.edit is called only if the copy differs
                            ' from the stored TC.
                            edittc = New classtcs.classtc
                            tcs.copycontents(tcs.items(tcindex), edittc)
                            My.Forms.frmMenuSetupReadingTCAlter.mode = 1
                            My.Forms.frmMenuSetupReadingTCAlter.ignoreitem = tcindex
                            My.Forms.frmMenuSetupReadingTCAlter.alteredtc = edittc
                            My.Forms.frmMenuSetupReadingTCAlter.ShowDialog()
                            If edittc.different(tcs.items(tcindex), False) Then
                                tcs.edit(edittc, tcindex)
                            End If

                        ElseIf alist.curpos = 2 Then 'export to USB
                            ' Same export flow as for scales, except that case changes are allowed
                            ' in the name and the file goes to the TCs folder with the .utc
                            ' extension. note and allowfilerestricted are restored after the
                            ' dialog.
                            alphain.title = lang.names(232)
                            alphain.caption = lang.names(252)
                            alphain.text = tcs.items(tcindex).name
                            alphain.allowcase = True
                            alphain.lcase = True
                            alphain.note = lang.dialogs(307) & "\TCs"
                            alphain.allowfilerestricted = False
                            alphain.maxtextlen = 64
                            alphain.showdialog()
                            alphain.note = ""
                            alphain.allowfilerestricted = True
                            If alphain.action = classalphain.alphainaction.enter Then
                                If colourandconnect.validatefilename(alphain.text) Then
                                    exportfolder = ""
                                    colourandconnect.usbdisk.singleusbdiskname(exportfolder)
                                    exportfolder &= "\TCs"
                                    If Not System.IO.Directory.Exists(exportfolder) Then
                                        System.IO.Directory.CreateDirectory(exportfolder)
                                    End If
                                    exportfile = exportfolder & "\" & alphain.text & ".utc"
                                    oktosave = True
                                    If System.IO.File.Exists(exportfile) Then
                                        ' An existing file is overwritten only if the user does
                                        ' not pick the second key (return value 2).
                                        If msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(304, 1), lang.keyrefsmuli(New Integer() {18, 19}), 6, False, False, False, False, False, True) = 2 Then
                                            oktosave = False
                                        End If
                                    End If
                                    If oktosave Then
                                        ' A success message with the path appears only when
                                        ' savetofile returns True.
                                        If tcs.items(tcindex).savetofile(exportfile) Then
                                            msgpopup.showdialog(lang.dialogs(9), lang.dialogs(306) & vbCrLf & exportfile, lang.keyrefs(16), 2, False, False, False, False, False, True)
                                        End If
                                    End If
                                Else
                                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(282), ",,," & lang.keyrefs(16), 7, False, False, False, False, False, True)
                                End If
                            End If
                        End If
                    End If
                End If

                ' Ends the loop when Home was pressed in a nested dialog; otherwise selected keeps
                ' the list open for another pass.
                If menus.quittomeasurementdisplay <> 0 Then
                    alist.action = classalist.actionresult.quit
                Else
                    alist.action = classalist.actionresult.selected
                End If
            End If
        Loop While alist.action <> classalist.actionresult.quit

    End Function

    ''' <summary>
    ''' Loads the preset menu chosen by presetmenuindex; init is True only on the first call from
    ''' Load. UpdateMenuValues is empty, so the preset alone defines the items.
    ''' </summary>
    Public Sub SetupMenuItems(Optional ByVal init As Boolean = False)
        menus.presetmenu(presetmenuindex, init)
        UpdateMenuValues()
    End Sub

    Public Sub UpdateMenuValues()

    End Sub

    ''' <summary>
    ''' Stops both timers so neither ticks against a form that is closing.
    ''' </summary>
    Private Sub frmMenuSetupReading_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False
    End Sub

    ''' <summary>
    ''' The order matters: the settings snapshot comes first, and the menu is loaded before
    ''' SetupForm because SetupForm uses menus.count to decide which boxes are visible.
    ''' </summary>
    Private Sub frmMenuSetupReading_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        config.read.copycontents(backupread)

        lastkeydownobject = Nothing

        SetupMenuItems(True)

        SetupForm()

        menus.setupIdleExit(timerIdleExit, 0)

    End Sub

    ''' <summary>
    ''' Places every control for a 480-pixel-wide screen, fills picMenuItems, shows only the boxes
    ''' the menu needs, draws the buttons and starts the header timer.
    ''' </summary>
    Sub SetupForm()

        Dim i As Integer

        With picSeparator
            .Location = New Point(0, 696)
            .Size = New Size(480, 4)
        End With

        With picQuit
            ' Tags -1 and -2 are the ids the mouse handlers treat as quit and home.
            .Location = New Point(16, 708) '1st column 
            .Size = New Size(216, 76)
            .Tag = -1
        End With

        With picHome
            .Location = New Point(248, 708) '2nd Column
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
            ' Items are 76 pixels tall on an 84-pixel pitch starting at y = 94. Item 6 sits at 94
            ' + 504 = 598 and ends at 674, above the separator at 696.
            .Location = New Point(16, 94 + (84 * 1))
            .Size = New Size(448, 76)
            .Tag = 1
        End With

        With picMenu2
            .Location = New Point(16, 94 + (84 * 2))
            .Size = New Size(448, 76)
            .Tag = 2
        End With

        With picMenu3
            .Location = New Point(16, 94 + (84 * 3))
            .Size = New Size(448, 76)
            .Tag = 3
        End With

        With picMenu4
            .Location = New Point(16, 94 + (84 * 4))
            .Size = New Size(448, 76)
            .Tag = 4
        End With

        With picMenu5
            .Location = New Point(16, 94 + (84 * 5))
            .Size = New Size(448, 76)
            .Tag = 5
        End With

        With picMenu6
            .Location = New Point(16, 94 + (84 * 6))
            .Size = New Size(448, 76)
            .Tag = 6
        End With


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
        ' Only the first menus.count boxes are shown; for example, a two-item menu hides picMenu2
        ' through picMenu6.
        For i = 0 To picMenuItems.Count - 1
            picMenuItems(i).Visible = (i < menus.count)
        Next

        menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

        ' Calling the Tick handler directly paints the header immediately instead of one interval
        ' later.
        timerUpdateHeader_Tick(New System.Object, New System.EventArgs)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True


    End Sub

    'Draws the quit button (icon + text label) 
    Private Sub updateQuitButton(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        ' buttonstate 2 is sent from MouseDown and 1 from MouseUp. The parameter shadows the field
        ' of the same name.
        Dim bmp As New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(bmp, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, bmp)

    End Sub

    'Draws the main menu button (icon + text label) 
    Private Sub updateHomeButton(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        ' Uses the same state values as updateQuitButton, with the home icon and keyrefs(35) as
        ' the label.
        Dim bmp As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(bmp, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, bmp)

    End Sub

    ''' <summary>
    ''' Handles the pressed look for all nine buttons. For a menu item, a touch that
    ''' menus.valuetouched accepts runs MenuActions immediately and sets noclickevent so the
    ''' following Click is ignored. Id 99 from buttonid gets no press handling.
    ''' </summary>
    Private Sub picMenuItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMenu0.MouseDown, picMenu1.MouseDown, picMenu2.MouseDown, picMenu3.MouseDown, picMenu4.MouseDown, picMenu5.MouseDown, picMenu6.MouseDown, picQuit.MouseDown, picHome.MouseDown

        Dim i As Integer
        i = menus.buttonid(sender)
        ' Restarts the idle countdown on every touch.
        menus.kickIdleExit(timerIdleExit)
        noclickevent = False
        If (i >= 0 And i <> 99) Then
            If menus.valuetouched(e.X, e.Y, sender, i) Then
                MenuActions()
                noclickevent = True
            End If
            ' Drawn in state 2 even after MenuActions has run.
            menus.picMenuUpDown(sender, 2)

        ElseIf i = -1 Then 'cancel/back button touched
            updateQuitButton(2, picQuit)

        ElseIf i = -2 Then 'Home Page button touched
            updateHomeButton(2, picHome)

        End If

    End Sub


    ''' <summary>
    ''' Redraws the released state. The idle timer is stopped first and restarted only for menu
    ''' items; for quit and home it stays off, since the Click that follows sets the quit action.
    ''' </summary>
    Private Sub picMenuItems_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.MouseUp, picMenu1.MouseUp, picMenu2.MouseUp, picMenu3.MouseUp, picMenu4.MouseUp, picMenu5.MouseUp, picMenu6.MouseUp, picQuit.MouseUp, picHome.MouseUp

        Dim i As Integer
        i = menus.buttonid(sender)
        timerIdleExit.Enabled = False
        If (i >= 0 And i <> 99) Then
            menus.picMenuUpDown(sender, 1)
            menus.kickIdleExit(timerIdleExit)
        ElseIf i = -1 Then 'quit button touched
            updateQuitButton(1, picQuit)
        ElseIf i = -2 Then 'main button touched
            updateHomeButton(1, picHome)
        End If

    End Sub

    ''' <summary>
    ''' Turns a tap into a menu action unless MouseDown already handled it. -1 quits. -2 quits and
    ''' also ORs in the home-press bit that MenuActions checks. Any other id except 99 selects that
    ''' item. For 99, curpos is reset to 0 and MenuActions is not called.
    ''' </summary>
    Private Sub picMenuItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMenu0.Click, picMenu1.Click, picMenu2.Click, picMenu3.Click, picMenu4.Click, picMenu5.Click, picMenu6.Click, picQuit.Click, picHome.Click

        Dim i As Integer

        If Not noclickevent Then
            i = menus.buttonid(sender)
            If i = -1 Then
                menus.action = classmenu.menuaction.quit
            ElseIf i = -2 Then
                menus.action = classmenu.menuaction.quit
                ' The OR keeps any bits already set in quittomeasurementdisplay.
                menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            ElseIf (i <> 99) Then
                menus.curpos = i
                menus.action = classmenu.menuaction.selected
            Else
                menus.curpos = 0
                menus.action = classmenu.menuaction.none
            End If
            If i <> 99 Then
                MenuActions()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Repaints the shared header bitmap with the current menu title and assigns it to picHeader.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        drawHeader(headerbitmap, menus.title, False, False)
        Me.picHeader.Image = headerbitmap
    End Sub

    ''' <summary>
    ''' Gives only press feedback; the actions themselves run in KeyUp. Escape draws quit pressed,
    ''' and Shift+Escape draws home pressed. A digit key selects the matching item.
    ''' </summary>
    Private Sub menu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown 'button haptic feel only

        ' Auto-repeat sends KeyDown again with the same sender, so these repeats are ignored until
        ' KeyUp clears lastkeydownobject.
        If lastkeydownobject Is sender Then
            Exit Sub
        Else
            lastkeydownobject = sender
        End If

        timerIdleExit.Enabled = False
        showcursor = True
        If e.KeyCode = Keys.Escape Then 'Back 
            If e.Shift Then
                picMenuItems_MouseDown(picHome, New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
            Else
                picMenuItems_MouseDown(picQuit, New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
            End If

        ElseIf (e.KeyCode >= Keys.D1) And (e.KeyCode <= Keys.D9) Then

            ' Keys.D1 is 49, so KeyCode - 48 is the digit and KeyCode - 49 is the item index. For
            ' example, '3' gives 51 - 48 = 3; if the menu has at least three items, curpos becomes
            ' 2.
            If (e.KeyCode - 48) <= menus.count Then
                menus.curpos = e.KeyCode - 49
                menus.action = classmenu.menuaction.selected
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
            End If

        End If

        ' The idle countdown restarts unless a quit is already pending.
        If menus.action <> classmenu.menuaction.quit Then
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    ''' <summary>
    ''' Performs key actions when the key is released. Bit 4 of an item's flags blocks Enter,
    ''' left/right and digits; bit 2 must be set for left and right to act. Up and Down only move
    ''' the cursor and redraw.
    ''' </summary>
    Private Sub menu_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim me_e As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        ' Clearing this lets the next KeyDown give feedback again.
        lastkeydownobject = Nothing

        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode

            Case Keys.Escape 'Back 
                If e.Shift Then
                    ' Reuses the Click path so keyboard quit and home set the same action and flag
                    ' as a tap.
                    picMenuItems_Click(picHome, Nothing)
                Else
                    Me.picMenuItems_Click(picquit, Nothing)
                End If

            Case Keys.Enter 'Next Page
                If (menus.item(menus.curpos).flags And 4) = 0 Then
                    menus.action = classmenu.menuaction.selected
                    MenuActions()
                End If

            Case Keys.Left 'Decrease Value
                If ((menus.item(menus.curpos).flags And 2) <> 0) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    menus.action = classmenu.menuaction.left
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Right 'Increase Value
                If ((menus.item(menus.curpos).flags And 2) <> 0) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    menus.action = classmenu.menuaction.right
                    MenuActions()
                    menus.drawbuttons(picQuit, picHome, picMenuItems, 0)
                End If

            Case Keys.Down 'Down
                menus.Menu_Down()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.Up 'Up
                menus.Menu_Up()
                menus.drawbuttons(picQuit, picHome, picMenuItems, 0)

            Case Keys.D0 To Keys.D9

                ' The digit key selected the item in KeyDown; MenuActions runs only if that digit
                ' is within the item count and the current item does not have bit 4 set.
                If ((e.KeyCode - 48) <= menus.count) And ((menus.item(menus.curpos).flags And 4) = 0) Then
                    MenuActions()
                End If

        End Select

    End Sub

#Region "timerIdleExit"
    ''' <summary>
    ''' menus.actionIdleExit is given the timer first. noclickevent is then cleared so the simulated
    ''' Home click is not swallowed, and that click sets quit with the home-press bit, which makes
    ''' MenuActions close the form.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick

        menus.actionIdleExit(timerIdleExit)
        noclickevent = False
        picMenuItems_Click(picHome, Nothing)

    End Sub
#End Region

End Class
