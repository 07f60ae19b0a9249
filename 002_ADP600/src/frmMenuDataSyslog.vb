' Shows the system log as a scrolling window of at most 28 rows drawn from a filtered database
' query, with buttons and keys to move, view an entry, change filters, export or clear. The list
' never holds more than that window: populatelist fills it from the start of the filtered order,
' and uppressed and downpressed move the highlight or, at an edge, drop one row and fetch the
' neighbouring entry by asking for the min or max i beyond the edge row's i. icursor tracks the
' highlight's position among all _noofitems matches and feeds the status label, while
' ignoreindexchange stops the list's selection event from recounting it whenever code changes the
' selection. Timers redraw the header, poll an RFID reader that toggles a user filter, repeat held
' arrows and leave the menu after idling.
Imports System.ComponentModel
Imports Microsoft.WindowsCE.Forms

''' <summary>
''' Each list row carries a tab-joined string tag holding the entry's i value, comment and exported
''' flag, built by tag_create and read back by tag_i, tag_comment and tag_exported; the i value is
''' what the paging queries and the position recount start from.
''' </summary>
Public Class frmMenuDataSyslog
    Private _noofitems As Int64 'total number of items in syslog, given the current filter set
    Private icursor As Int64 '0 to _noofitems-1, position of the selected item
    Private maxnoofitemsshown As Byte 'maximum numbers of items to show in the list
    Private loadeditem As New classsyslog
    Private WithEvents timerUpdateHeader As New Timer 'timer to refresh the header
    Private WithEvents timerIdleExit As New Timer     'timer to idle and exit the menu if idling for too long
    Private WithEvents timerUpHeld As New Timer       'timer to detect up arrow being held down
    Private WithEvents timerDownHeld As New Timer     'timer to detect down arrow being held down
    Private WithEvents timerCheckRFID As New Timer    'timer to check and scan for RFID card inputs
    ''' <summary>
    ''' Filter snapshot taken on load and refreshed after each save; picOption_MouseUp compares
    ''' against it so the log options are written only when the options dialog actually changed the
    ''' filter.
    ''' </summary>
    Private backupfilteropts As New classconfig.classlogoptions.classfilteroptions 'backup of filter options on load
    ''' <summary>
    ''' Set while code itself changes the selection so listviewItems_SelectedIndexChanged skips its
    ''' database recount of icursor; every method that sets it clears it again before returning.
    ''' </summary>
    Private ignoreindexchange As Boolean 'boolean to ignore selectindexchange events
    ''' <summary>
    ''' Width of each column as built on load, indexed like Columns; the header timer sets any
    ''' column that differs back to this width.
    ''' </summary>
    Private correctcolumnwidths As New List(Of Integer) 'list storing the correct column widths
    ''' <summary>
    ''' Holds Keys.Escape between a home press (or an idle timeout) and the release handler;
    ''' picHome_MouseUp only returns home when it finds this value, and -1 means no home press is
    ''' pending.
    ''' </summary>
    Private keydownvalue As Integer = -1

    ''' <summary>
    ''' Disables every timer so no header, RFID, idle or repeat tick runs against the list or
    ''' database once the form starts closing.
    ''' </summary>
    Private Sub frmMenuDataSyslog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'stop the timers so that we can get out

        timerUpdateHeader.Enabled = False
        timerCheckRFID.Enabled = False
        timerIdleExit.Enabled = False
        timerDownHeld.Enabled = False
        timerUpHeld.Enabled = False
    End Sub

    ''' <summary>
    ''' Builds the columns for the loaded language, fills the list, draws the buttons and then
    ''' starts the timers; ignoreindexchange stays True throughout so filling the list and selecting
    ''' row 0 do not trigger a recount.
    ''' </summary>
    Private Sub frmMenuDataSyslog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim fb As Drawing.Font

        'make a backup (copy) of the filter option from when the menu loads
        globals.config.syslogopts.filter.copycontents(backupfilteropts)

        ignoreindexchange = True
        listviewItems.Items.Clear()
        listviewItems.Columns.Clear()
        ' Chinese and Japanese use the Chinese font face at size 11 and fixed columns of 75, 80,
        ' 80 and 80 (315 pixels); other languages use the western face at size 12 and 60, 65, 60
        ' and 80 (265 pixels). Both show 28 rows.
        If globals.lang.loaded.ToLower = "chinese" Or globals.lang.loaded.ToLower = "japanese" Then
            'load fonts
            fb = globals.CreateFont(globals.stdchinfontface, 11, LogFontWeight.Normal, LogFontQuality.ClearType)

            maxnoofitemsshown = 28
            ' Trim removes a leading or trailing ASCII or full-width colon from the type and date
            ' labels.
            listviewItems.Columns.Add(globals.lang.names(136).Trim(":", "："), 75, HorizontalAlignment.Center) 'type
            listviewItems.Columns.Add(globals.lang.names(89).Trim(":", "："), 80, HorizontalAlignment.Center) 'date
            listviewItems.Columns.Add(globals.lang.names(199), 80, HorizontalAlignment.Center) 'time
            listviewItems.Columns.Add(globals.lang.names(200), 80, HorizontalAlignment.Center) 'user
        Else
            'load fonts
            fb = globals.CreateFont(globals.stdwestfontface, 12, LogFontWeight.Normal, LogFontQuality.ClearType)

            maxnoofitemsshown = 28
            listviewItems.Columns.Add(globals.lang.names(136).Trim(":", "："), 60, HorizontalAlignment.Center) 'type
            listviewItems.Columns.Add(globals.lang.names(89).Trim(":", "："), 65, HorizontalAlignment.Center) 'date
            listviewItems.Columns.Add(globals.lang.names(199), 60, HorizontalAlignment.Center) 'time
            listviewItems.Columns.Add(globals.lang.names(200), 80, HorizontalAlignment.Center) 'user

        End If
        listviewItems.Font = fb
        'add smaller header so that there is no black space on the list (which makes it looks annoying)
        Dim commentcolwidth As Integer = 0
        Dim i As Int64
        For i = 0 To listviewItems.Columns.Count - 1
            commentcolwidth = commentcolwidth + listviewItems.Columns(CInt(i)).Width
        Next i
        listviewItems.Columns.Add(globals.lang.names(201), listviewItems.Width - commentcolwidth - 2, HorizontalAlignment.Left)

        'remove : at end of header columns and store actual column widths
        For i = 0 To listviewItems.Columns.Count - 1
            listviewItems.Columns(CInt(i)).Text = listviewItems.Columns(CInt(i)).Text.Replace(":", "")
            correctcolumnwidths.Add(listviewItems.Columns(CInt(i)).Width)
        Next i

        ' Must run after the columns exist, since each row supplies its subitems in column order.
        populatelist()

        'repaint bitmaps
        picExporting.BackColor = globals.mainbackcolour
        picExporting.Visible = False
        Me.BackColor = globals.mainbackcolour
        picSeparator.BackColor = globals.separatorcolor

        labStatus.Font = fb
        labStatus.ForeColor = globals.sbtextonform.Color
        updatelabStatus()
        updateQuit(1, picQuit)
        updateHome(1, picHome)
        updateUp(1)
        updateDown(1)
        updateOption(1)
        updateView(1)

        ' Called once directly so the header and column widths are right before the first
        ' one-second tick.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        ' The reader is polled every 250 ms; each tick disables the timer while it works and
        ' re-enables it at the end.
        timerCheckRFID.Interval = 250
        timerCheckRFID.Enabled = True

        ' timerIdleExit_Tick ends the menu; the handlers below call kickIdleExit on this timer
        ' after each user action.
        globals.menus.setupIdleExit(timerIdleExit, 0)
        keydownvalue = -1
        ignoreindexchange = False
    End Sub

    ''' <summary>
    ''' Redraws the shared header bitmap once a second and restores any column width that differs
    ''' from correctcolumnwidths, so a dragged column snaps back within a second.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        colourandconnect.drawHeader(globals.headerbitmap, globals.lang.names(196), False, False)
        Me.picHeader.Image = globals.headerbitmap

        Dim i As Integer

        For i = 0 To listviewItems.Columns.Count - 1
            If listviewItems.Columns(i).Width <> correctcolumnwidths(i) Then
                listviewItems.Columns(i).Width = correctcolumnwidths(i)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' picDown_MouseDown starts this timer at 1000 ms; the first tick drops the interval to 200 ms,
    ''' so a held button or key steps down five rows a second until release disables the timer.
    ''' </summary>
    Private Sub timerDownHeld_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerDownHeld.Tick
        timerIdleExit.Enabled = False
        timerDownHeld.Interval = 200
        downpressed()
        globals.menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Same repeat scheme as timerDownHeld_Tick, stepping up instead.
    ''' </summary>
    Private Sub timerUpHeld_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpHeld.Tick
        timerIdleExit.Enabled = False
        timerUpHeld.Interval = 200
        uppressed()
        globals.menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Disables itself and sets ignoreindexchange for the whole read, so the next 250 ms tick
    ''' cannot start while a repopulate runs and selection changes made by populatelist cause no
    ''' recount.
    ''' </summary>
    Private Sub timerCheckRFID_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerCheckRFID.Tick
        Dim isdone As Boolean = False
        Dim tagid As String = ""
        ignoreindexchange = True
        timerCheckRFID.Enabled = False

        If ftdi.ReadRFID(ftdi_rfid_handle, tagid) Then
            timerIdleExit.Enabled = False

            'found a tagid!

            Dim i As Integer
            Dim usercanview As Boolean = True

            i = 0
            ' Only a result above 0 is acted on, and it is reduced by 1 before it indexes
            ' globals.users.member.
            globals.users.findtagid(tagid, i)
            If i > 0 Then
                i = i - 1

                ' Scanning the card of the user already filtered on clears the user filter, and
                ' any other user's card switches the filter to that user: filter empty, scan user
                ' A gives A, scan A again gives empty.
                If globals.config.syslogopts.filter.user = globals.users.member(i).name Then
                    globals.config.syslogopts.filter.user = ""
                Else
                    globals.config.syslogopts.filter.user = globals.users.member(i).name
                End If

                'update the list
                populatelist()
            End If

            globals.menus.kickIdleExit(timerIdleExit)
        End If
        timerCheckRFID.Enabled = True
        ignoreindexchange = False
    End Sub

    ''' <summary>
    ''' Sets keydownvalue to Escape before the simulated release so it passes picHome_MouseUp's
    ''' check and leaves with the home-press flag, the same as a Shift+Escape press.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        globals.menus.actionIdleExit(timerIdleExit)
        keydownvalue = Keys.Escape
        picHome_MouseUp(picHome, Nothing)
    End Sub

    ''' <summary>
    ''' Renders a new bitmap the size of the given picture box with the quit icon and its key label
    ''' in the given state (the handlers pass 2 while pressed and 1 otherwise) and hands it to
    ''' menus.showimage.
    ''' </summary>
    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bitmap As Bitmap
        Dim graphic As System.Drawing.Graphics
        bitmap = New Bitmap(picQuit.Width, picQuit.Height)
        graphic = Drawing.Graphics.FromImage(bitmap)
        globals.drawiconbutton(bitmap, buttonstate, globals.lang.keyrefs(1), globals.MENUICONS_REDQUIT, True, globals.buttoncolouropt)
        graphic.Dispose()
        menus.showimage(picQuit, bitmap)
    End Sub

    ''' <summary>
    ''' Same as updateQuit but with the home icon and its key label.
    ''' </summary>
    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bitmap As Bitmap
        Dim graphic As System.Drawing.Graphics
        bitmap = New Bitmap(picHome.Width, picHome.Height)
        graphic = Drawing.Graphics.FromImage(bitmap)
        globals.drawiconbutton(bitmap, buttonstate, globals.lang.keyrefs(35), globals.MENUICONS_HOME, True, globals.buttoncolouropt)
        graphic.Dispose()
        menus.showimage(picHome, bitmap)
    End Sub

    ''' <summary>
    ''' Moves the highlight up one row, or from the top row scrolls the window by one entry fetched
    ''' from the database; the static bBusy makes a call that arrives while another is still running
    ''' return without doing anything.
    ''' </summary>
    Private Sub uppressed()
        Dim lastuserinputtime As Int64
        Dim icode As Int64

        Dim sql As String = ""

        Dim sn As String = ""

        Static bBusy As Boolean
        ignoreindexchange = True
        If Not bBusy Then
            bBusy = True
            ' With no matching entries there is nothing to move and the status label is left
            ' unchanged.
            If Not _noofitems <= 0 Then
                'which item in the list is highlighted?
                'if no items selected, then select item 0 in the list
                'if item 0 is selected in the list, scroll up one item if possible
                'if items besides item 0 are selected, then move up one item
                icode = selecteditem()
                ' A row above exists in the window, so only the highlight and icursor shift and
                ' the database is not touched.
                If icode > 0 Then
                    listviewItems.Items().Item(CInt(icode - 1)).Selected = True
                    listviewItems.Items().Item(CInt(icode)).Selected = False
                    icursor = icursor - 1
                ElseIf icode = 0 Then
                    'only needs to scroll if it is not at the top of the list
                    If icursor > 0 Then
                        icursor = icursor - 1

                        ' Dropping the bottom row assumes the window is full at maxnoofitemsshown
                        ' rows, so it keeps that size once the new top row is inserted.
                        listviewItems.Items.RemoveAt(maxnoofitemsshown - 1)
                        lastuserinputtime = tag_i(listviewItems.Items(0).Tag)

                        'find the time of the item before this one
                        If globals.config.syslogopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                            lastuserinputtime = lastuserinputtime - 1
                        Else
                            lastuserinputtime = lastuserinputtime + 1
                        End If

                        DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<database-password>")
                        If globals.config.syslogopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                            sql = "(" & globals.syslog.wheretext(globals.config.syslogopts.filter) & ")" & " and i <= " & lastuserinputtime.ToString
                            Get_Text_Generic("max(i)", "syslog", sql, sn)
                        Else
                            sql = "(" & globals.syslog.wheretext(globals.config.syslogopts.filter) & ")" & " and i >= " & lastuserinputtime.ToString
                            Get_Text_Generic("min(i)", "syslog", sql, sn)
                        End If
                        lastuserinputtime = Convert.ToInt64(sn)

                        'get the parameters for that item
                        Get_Text_Generic("datetime,exported,type,username,text,comment", "syslog", "i=" & lastuserinputtime.ToString, sn)
                        DB_Open(False, "", "")

                        Dim snsplit() As String = sn.Split(Chr(9))
                        Dim date1 As Date = CType(snsplit(0), Date)
                        ' Visible subitems are date in the configured format, time as HH:mm:ss,
                        ' type text, user and text, matching the Load column order; comment and
                        ' exported go only into the tag.
                        Dim itemdefn() As String = {date1.ToString(globals.config.datetime.currentdateformat), _
                                                    date1.ToString("HH:mm:ss"), _
                                                    globals.syslog.typetext(snsplit(2), True), _
                                                    snsplit(3), snsplit(4)}

                        Dim itm As New ListViewItem(itemdefn)
                        itm.Tag = tag_create(lastuserinputtime, snsplit(5), snsplit(1))
                        listviewItems.Items.Insert(0, itm)
                        listviewItems.Items(0).Selected = True
                    End If
                Else
                    ' No row is selected: select the first row and run the selection handler with
                    ' ignoreindexchange cleared so it recounts icursor from the database.
                    If listviewItems.Items.Count > 0 Then
                        listviewItems.Items(0).Selected = True
                        ignoreindexchange = False
                        listviewItems_SelectedIndexChanged(Nothing, Nothing)
                    End If
                End If
                updatelabStatus()
            End If
            bBusy = False
        End If
        ignoreindexchange = False
    End Sub

    ''' <summary>
    ''' Mirror of uppressed going down: moves the highlight, or from the bottom row drops the top
    ''' row and appends the next matching entry, guarded the same way by a static bBusy.
    ''' </summary>
    Private Sub downpressed()
        Dim lastuserinputtime As Int64
        Dim icode As Int64

        Dim sql As String = ""

        Dim sn As String = ""

        Static bBusy As Boolean
        ignoreindexchange = True
        If Not bBusy Then
            bBusy = True
            If Not _noofitems <= 0 Then
                'the maximum item in the list is listviewItems.Items.Count-1
                'so what is the index of the selected item?
                'if it is less than maximum, then move down 1 item by highlighting the next item and removing the highlight
                'if highlighting is already at the last item in the list, scroll the list down 1 item if possible
                icode = selecteditem()
                ' selecteditem gives -1 when nothing is selected; the icode >= 0 test sends that
                ' case past the row-shift branch to the final branch.
                If icode < listviewItems.Items.Count - 1 And icode >= 0 Then
                    listviewItems.Items().Item(CInt(icode)).Selected = False
                    listviewItems.Items().Item(CInt(icode + 1)).Selected = True
                    icursor = icursor + 1
                ElseIf icode = listviewItems.Items.Count - 1 Then
                    'only needs to scroll if it is not at the end of the list
                    If icursor < _noofitems - 1 Then
                        icursor = icursor + 1

                        listviewItems.Items.RemoveAt(0)
                        lastuserinputtime = tag_i(listviewItems.Items(listviewItems.Items.Count - 1).Tag)

                        'find the time of the item after this one
                        If globals.config.syslogopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                            lastuserinputtime = lastuserinputtime + 1
                        Else
                            lastuserinputtime = lastuserinputtime - 1
                        End If

                        DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<database-password>")
                        If globals.config.syslogopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                            sql = "(" & globals.syslog.wheretext(globals.config.syslogopts.filter) & ")" & " and i >= " & lastuserinputtime.ToString
                            Get_Text_Generic("min(i)", "syslog", sql, sn)
                        Else
                            sql = "(" & globals.syslog.wheretext(globals.config.syslogopts.filter) & ")" & " and i <= " & lastuserinputtime.ToString
                            Get_Text_Generic("max(i)", "syslog", sql, sn)
                        End If
                        lastuserinputtime = Convert.ToInt64(sn)

                        'get the parameters for that item
                        Get_Text_Generic("datetime,exported,type,username,text,comment", "syslog", "i=" & lastuserinputtime.ToString, sn)
                        DB_Open(False, "", "")

                        Dim snsplit() As String = sn.Split(Chr(9))
                        Dim date1 As Date = CType(snsplit(0), Date)
                        Dim itemdefn() As String = {date1.ToString(globals.config.datetime.currentdateformat), _
                                                    date1.ToString("HH:mm:ss"), _
                                                    globals.syslog.typetext(snsplit(2), True), _
                                                    snsplit(3), snsplit(4)}
                        Dim itm As New ListViewItem(itemdefn)
                        itm.Tag = tag_create(lastuserinputtime, snsplit(5), snsplit(1))
                        listviewItems.Items.Add(itm)
                        ' The appended row sits at maxnoofitemsshown - 1 because one row was
                        ' removed from the full window before it was added.
                        listviewItems.Items(maxnoofitemsshown - 1).Selected = True
                    End If
                Else
                    If listviewItems.Items.Count > 0 Then
                        listviewItems.Items(listviewItems.Items.Count - 1).Selected = True
                        ignoreindexchange = False
                        listviewItems_SelectedIndexChanged(Nothing, Nothing)
                    End If
                End If
                updatelabStatus()
            End If
            bBusy = False
        End If
        ignoreindexchange = False
    End Sub

    ''' <summary>
    ''' Recounts the matches, resets icursor to 0 and refills the window from the start of the
    ''' filtered order with one min/max query and one detail query per row, all on one open
    ''' connection that is closed before row 0 is selected.
    ''' </summary>
    Private Sub populatelist()
        Dim lastuserinputtime As Int64
        Dim sql As String
        Dim loopdone As Boolean
        Dim sn As String

        Dim itemsloaded As Int64

        sql = ""

        sn = ""

        loopdone = False
        itemsloaded = 0

        ignoreindexchange = True

        'start from the first item (and initialise number of items)
        icursor = 0
        DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<database-password>")
        ' _noofitems bounds the loop below and the scroll checks in uppressed and downpressed.
        _noofitems = globals.syslog.count(globals.config.syslogopts.filter, True)
        listviewItems.Items.Clear()

        'based on sort order, create search filter
        If globals.config.syslogopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
            ' -1 for oldest first and Int64.MaxValue for newest first let the first query consider
            ' every row in the chosen direction, so it finds the first match in sort order.
            lastuserinputtime = -1
        Else
            lastuserinputtime = Int64.MaxValue
        End If
        ' Stops at whichever is smaller, the match count or maxnoofitemsshown: 5 matches load 5
        ' rows, 300 matches load 28.
        Do While Not (itemsloaded >= _noofitems Or itemsloaded >= maxnoofitemsshown)
            'find the next item which satisfies the filter
            If globals.config.syslogopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                sql = "(" & globals.syslog.wheretext(globals.config.syslogopts.filter) & ")" & " and i >= " & lastuserinputtime.ToString
                Get_Text_Generic("min(i)", "syslog", sql, sn)
            Else
                sql = "(" & globals.syslog.wheretext(globals.config.syslogopts.filter) & ")" & " and i <= " & lastuserinputtime.ToString
                Get_Text_Generic("max(i)", "syslog", sql, sn)
            End If
            lastuserinputtime = Convert.ToInt64(sn)

            'get the details of that item
            Get_Text_Generic("datetime,exported,type,username,text,comment", "syslog", "i=" & lastuserinputtime.ToString, sn)

            Dim snsplit() As String = sn.Split(Chr(9))
            Dim date1 As Date = CType(snsplit(0), Date)
            Dim itemdefn() As String = {date1.ToString(globals.config.datetime.currentdateformat), _
                                        date1.ToString("HH:mm:ss"), _
                                        globals.syslog.typetext(snsplit(2), True), _
                                        snsplit(3), snsplit(4)}
            Dim itm As New ListViewItem(itemdefn)
            itm.Tag = tag_create(lastuserinputtime, snsplit(5), snsplit(1))

            listviewItems.Items.Add(itm)
            itemsloaded += 1
            ' Steps past the row just added so the next min or max query returns the following
            ' match rather than the same row again.
            If globals.config.syslogopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                lastuserinputtime = lastuserinputtime + 1
            Else
                lastuserinputtime = lastuserinputtime - 1
            End If
        Loop
        DB_Open(False, "", "")
        ' Selecting row 0 causes no recount because ignoreindexchange is still True, and icursor 0
        ' already matches that row.
        If listviewItems.Items.Count > 0 Then
            listviewItems.Items(0).Selected = True
        End If
        updatelabStatus()
        ignoreindexchange = False
    End Sub

    ''' <summary>
    ''' The label is the prefix text plus either the position format filled with icursor + 1 and
    ''' _noofitems (icursor 4 of 120 gives 5 and 120) or the empty-list text; " (filtered)" is
    ''' appended whenever the filter is active, and Refresh paints it at once.
    ''' </summary>
    Private Sub updatelabStatus()
        If _noofitems > 0 Then
            labStatus.Text = globals.lang.dialogs(204) & String.Format(globals.lang.dialogs(206).ToString, icursor + 1, _noofitems)
        Else
            labStatus.Text = globals.lang.dialogs(204) & globals.lang.dialogs(205)
        End If

        If globals.config.syslogopts.filter.isfiltered Then
            labStatus.Text &= " (filtered)"
        End If
        labStatus.Refresh()
    End Sub

    'return which item in the listview has selection
    'if none selected, return -1
    Private Function selecteditem() As Integer
        ' Scans to the first selected row; the loop halts at the last row, so the final check
        ' decides between that row and -1. With three rows and none selected the scan stops at 2,
        ' row 2 is not selected, and -1 is returned.
        Dim itemchk As Integer = 0
        If listviewItems.Items.Count = 0 Then
            Return -1
        End If
        While Not listviewItems.Items.Item(itemchk).Selected And itemchk < listviewItems.Items.Count - 1
            itemchk = itemchk + 1
        End While
        If Not listviewItems.Items.Item(itemchk).Selected Then
            itemchk = -1
        End If
        Return itemchk
    End Function

    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2, picQuit)
    End Sub

    ''' <summary>
    ''' Closes with OK without adding the home-press flag that picHome_MouseUp sets.
    ''' </summary>
    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        globals.menus.kickIdleExit(timerIdleExit)
        updateHome(2, picHome)
        keydownvalue = Keys.Escape
    End Sub

    ''' <summary>
    ''' Or keeps any flags already set in quittomeasurementdisplay and adds the home press before
    ''' closing.
    ''' </summary>
    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        If keydownvalue = Keys.Escape Then
            globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            globals.menus.kickIdleExit(timerIdleExit)
        End If
    End Sub

    ''' <summary>
    ''' The held timer's first tick comes after 1000 ms, so a release before then disables it and
    ''' the press moves exactly one row, performed in picUp_MouseUp.
    ''' </summary>
    Private Sub picUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picUp.MouseDown
        timerIdleExit.Enabled = False
        timerUpHeld.Interval = 1000
        timerUpHeld.Enabled = True
        updateUp(2)
        globals.menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' A release always performs one more step, whether or not the held timer has already repeated.
    ''' </summary>
    Private Sub picUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picUp.MouseUp
        timerIdleExit.Enabled = False
        timerUpHeld.Enabled = False
        uppressed()
        updateUp(1)
        globals.menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDown.MouseDown
        timerIdleExit.Enabled = False
        timerDownHeld.Interval = 1000
        timerDownHeld.Enabled = True
        updateDown(2)
        globals.menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDown.MouseUp
        timerIdleExit.Enabled = False
        timerDownHeld.Enabled = False
        downpressed()
        updateDown(1)
        globals.menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picOption_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picOption.MouseDown
        timerDownHeld.Enabled = False
        updateOption(2)
        globals.menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Header, RFID and idle timers are stopped while the options dialog is modal so none of them
    ''' can change the filter or close this form behind it; the header timer restarts right after
    ''' the dialog, RFID after the save check, and the idle timer only at the end.
    ''' </summary>
    Private Sub picOption_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picOption.MouseUp
        Dim success As Boolean = True

        timerUpdateHeader.Enabled = False
        timerCheckRFID.Enabled = False
        timerIdleExit.Enabled = False
        frmMenuDataSyslogOptions.ShowDialog()
        globals.menus.action = classmenu.menuaction.none 'need to reset action
        timerUpdateHeader.Enabled = True

        ' Saves the log options only when the dialog changed the filter, then refreshes the backup
        ' so the next comparison starts from the saved state.
        If globals.config.syslogopts.filter.different(backupfilteropts, True) Then
            globals.config.syslogopts.save(False)
            globals.config.syslogopts.filter.copycontents(backupfilteropts)
        End If

        timerCheckRFID.Enabled = True
        ' The options dialog can request a return to the measurement display; this form then
        ' closes without refreshing, exporting or clearing.
        If globals.menus.quittomeasurementdisplay Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Exit Sub
        End If
        If frmMenuDataSyslogOptions.repopulatelist Then
            populatelist()
        End If
        Me.Refresh()
        updateOption(1)
        Me.Refresh()
        'export items
        If frmMenuDataSyslogOptions.exportdata Then
            ' The name is the serial number, the time as yyMMdd_HHmmss and _syslog, with .pdf for
            ' format 1 or .csv otherwise; destination 1 writes under the SD card's Exported folder
            ' by year and month, while any other destination needs exactly one USB disk, whose
            ' path gets serial, Exported, year and month folders.
            Dim userfile As String = globals.instrument.serialno & "_" & Now.ToString("yyMMdd_HHmmss") & "_syslog"
            Dim userpath As String = ""
            'develop the path
            If globals.config.syslogopts.destination = 1 Then
                userpath = "\SDMemory\ADP600\User\Exported\" & Now.Year.ToString("0000") & "\" & Now.Month.ToString("00") & "\"
            Else
                'check if one usb is inserted
                If colourandconnect.usbdisk.noofusbdisks(True) = 1 Then
                    If colourandconnect.usbdisk.singleusbdiskname(userpath) Then
                        userpath &= "\" & globals.instrument.serialno & "\Exported\" & Now.Year.ToString("0000") & "\" & Now.Month.ToString("00") & "\"
                    Else
                        success = False
                    End If
                Else
                    'give error message if a usb stick is not inserted as a valid medium
                    success = False
                    ' Zero disks and more than one disk show different messages; success stays
                    ' False, so no export, hash or lastexported update follows.
                    If colourandconnect.usbdisk.noofusbdisks(True) = 0 Then
                        globals.msgpopup.showdialog(globals.lang.dialogs(9), globals.lang.dialogsnext(218, 1), "", 1, False, False, False, False, False, True)
                    Else
                        globals.msgpopup.showdialog(globals.lang.dialogs(9), globals.lang.dialogsnext(224, 2), "", 1, False, False, False, False, False, True)
                    End If
                End If
            End If

            If success Then
                If globals.config.syslogopts.format = 1 Then
                    userfile &= ".pdf"
                    'save picexporting before exiting with success
                    success = colourandconnect.pdfoutput.outputsyslog(userfile, userpath, picExporting, PictureBoxWait, False, globals.config.syslogopts.filter)
                Else
                    'export to csv
                    userfile &= ".csv"
                    success = globals.syslog.exporttocsv(picExporting, PictureBoxWait, userfile, userpath, False, globals.config.syslogopts.filter)

                End If
            End If

            'get a hashcheck of this file
            If success Then
                ' Only a successful export is hashed; the MD5 of the written file is logged as a
                ' new syslog entry naming the file.
                Dim hash(15) As Byte
                Dim hashStr As String

                If globals.Md5HashCalcAndWriteFile(userpath & userfile, hash) Then
                    hashStr = globals.Md5HashFormat(hash)
                    globals.syslog.add(classsyslog.types.haschecksumoffile_exported_sent, "System Log exported (File " & userfile & ", MD5 " & hashStr & ")")
                End If
            End If

            'repopulate our list with a filter by not exported so that exported entries disappear  
            populatelist()

            'add a record that items have been exported
            If success Then
                ' lastexported and the save with True run only on success, so a failed export
                ' leaves the previous export time in place.
                globals.config.syslogopts.lastexported = Now
                globals.config.syslogopts.save(True)
            End If
        ElseIf frmMenuDataSyslogOptions.cleardata Then
            'remove the exported ones from list so up/down scrolling works and the 'current selected member' does not increment erratically
            'store filter opts
            Dim filterexported As classconfig.classlogoptions.classfilteroptions.binaryoption = globals.config.syslogopts.filter.exported
            'change filter opts and remove all selected
            globals.config.syslogopts.filter.exported = classconfig.classlogoptions.classfilteroptions.binaryoption.yes
            ' With exported forced to yes, clearfiltered removes only entries already exported
            ' that also match the rest of the filter; the user's exported setting is put back
            ' before the list is refilled.
            success = globals.syslog.clearfiltered(picExporting, PictureBoxWait, globals.config.syslogopts.filter)
            'restore filter opts
            globals.config.syslogopts.filter.exported = filterexported
            populatelist()
        End If
        Me.Refresh()
        globals.menus.kickIdleExit(timerIdleExit)
    End Sub

    Private Sub picView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picView.MouseDown
        timerIdleExit.Enabled = False
        updateView(2)
        globals.menus.kickIdleExit(timerIdleExit)
    End Sub


    ''' <summary>
    ''' Copies the selected row's shown fields and tag values into frmMenuDataSyslogEvent, shows it
    ''' modally, then rebuilds the row's tag from the values that form holds afterwards, so a
    ''' changed comment or exported flag is kept for the next view.
    ''' </summary>
    Private Sub picView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picView.MouseUp
        timerIdleExit.Enabled = False

        Dim icode As Integer = -1
        ' Requires a highlighted row; without one no entry opens, but the quit check and the
        ' button redraw still run.
        If listviewItems.Items.Count > 0 And selecteditem() >= 0 Then
            timerCheckRFID.Enabled = False
            'find where that item is in the list by going through items in the listview
            icode = selecteditem()
            frmMenuDataSyslogEvent.eventi = tag_i(listviewItems.Items(icode).Tag)
            frmMenuDataSyslogEvent.eventdate = listviewItems.Items(icode).SubItems(0).Text
            frmMenuDataSyslogEvent.eventtime = listviewItems.Items(icode).SubItems(1).Text
            frmMenuDataSyslogEvent.eventtype = listviewItems.Items(icode).SubItems(2).Text
            frmMenuDataSyslogEvent.eventuser = listviewItems.Items(icode).SubItems(3).Text
            frmMenuDataSyslogEvent.eventtext = listviewItems.Items(icode).SubItems(4).Text
            frmMenuDataSyslogEvent.eventcomment = tag_comment(listviewItems.Items(icode).Tag)
            frmMenuDataSyslogEvent.eventexported = tag_exported(listviewItems.Items(icode).Tag)
            frmMenuDataSyslogEvent.ShowDialog()
            listviewItems.Items(icode).Tag = tag_create(frmMenuDataSyslogEvent.eventi, frmMenuDataSyslogEvent.eventcomment, frmMenuDataSyslogEvent.eventexported)
        End If

        timerCheckRFID.Enabled = True
        If globals.menus.quittomeasurementdisplay Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Exit Sub
        End If

        ' A changed comment triggers a full refill, which also moves the highlight back to the
        ' first row and icursor to 0.
        If frmMenuDataSyslogEvent.commentchanged Then
            populatelist()
        End If

        updateView(1)
        globals.menus.kickIdleExit(timerIdleExit)
    End Sub

    ''' <summary>
    ''' Maps keys onto the button press handlers: Escape quits, Shift+Escape goes home, Up and Down
    ''' move, Return views and Space opens the options; the actions themselves happen in the
    ''' matching release handlers called from the KeyUp handler.
    ''' </summary>
    Private Sub frmMenuDataSyslog_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'kick idle timer
        globals.menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseDown(Nothing, Nothing)
                Else
                    picQuit_MouseDown(Nothing, Nothing)
                End If
            Case Keys.Up
                picUp_MouseDown(Nothing, Nothing)
            Case Keys.Down
                picDown_MouseDown(Nothing, Nothing)
            Case Keys.Return
                picView_MouseDown(Nothing, Nothing)
            Case Keys.Space
                picOption_MouseDown(Nothing, Nothing)
        End Select
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Calls the release handlers for the same keys, so holding Up or Down repeats through the held
    ''' timers and releasing adds a final step.
    ''' </summary>
    Private Sub frmMenuDataSyslog_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        'kick idle timer
        globals.menus.kickIdleExit(timerIdleExit)
        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    picHome_MouseUp(Nothing, Nothing)
                Else
                    picQuit_MouseUp(Nothing, Nothing)
                End If
            Case Keys.Up
                picUp_MouseUp(Nothing, Nothing)
            Case Keys.Down
                picDown_MouseUp(Nothing, Nothing)
            Case Keys.Return
                picView_MouseUp(Nothing, Nothing)
            Case Keys.Space
                picOption_MouseUp(Nothing, Nothing)
        End Select
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Joins i, comment and exported with tabs, so 42, "ok" and 1 give "42", tab, "ok", tab, "1";
    ''' the readers pick fields by position, so the comment must not contain a tab.
    ''' </summary>
    Private Function tag_create(ByVal i As Int64, ByVal comment As String, ByVal exported As Byte) As String
        Return i.ToString & vbTab & comment & vbTab & exported
    End Function

    ''' <summary>
    ''' Returns field 0 of the tag, converted from String to Int64 on return.
    ''' </summary>
    Private Function tag_i(ByVal tag As Object) As Int64
        Dim tagstr As String
        Dim tagsplit() As String

        tagstr = CType(tag, String)
        tagsplit = tagstr.Split(vbTab)
        Return tagsplit(0)
    End Function

    Private Function tag_comment(ByVal tag As Object) As String
        Dim tagstr As String
        Dim tagsplit() As String

        tagstr = CType(tag, String)
        tagsplit = tagstr.Split(vbTab)
        Return tagsplit(1)
    End Function

    ''' <summary>
    ''' Returns field 2 of the tag, converted from String to Byte on return.
    ''' </summary>
    Private Function tag_exported(ByVal tag As Object) As Byte
        Dim tagstr As String
        Dim tagsplit() As String

        tagstr = CType(tag, String)
        tagsplit = tagstr.Split(vbTab)
        Return tagsplit(2)
    End Function

    ''' <summary>
    ''' The keys are the form's (KeyPreview): an input key skips the list's own navigation (Mono's ListView
    ''' moves its selection before the form sees the key), so only uppressed and downpressed move it.
    ''' </summary>
    Private Sub listviewItems_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles listviewItems.PreviewKeyDown
        e.IsInputKey = True
    End Sub

    ''' <summary>
    ''' EnsureVisible runs on every change, including code-driven ones, so the highlight stays on
    ''' screen; the recount below runs only for selections made by the user.
    ''' </summary>
    Private Sub listviewItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listviewItems.SelectedIndexChanged
        If selecteditem() >= 0 Then listviewItems.Items(selecteditem()).EnsureVisible()
        If Not ignoreindexchange Then
            globals.menus.kickIdleExit(timerIdleExit)
            Dim count As Int64
            Dim lastdbid As Int64

            'User has selected item, so update the status label
            Dim i As Integer = selecteditem()
            If i = -1 Then
                Exit Sub
            End If
            lastdbid = tag_i(listviewItems.Items(i).Tag)
            Dim sqlwhere As String = ""

            ' Reuses a connection already open on the syslog file, otherwise closes whatever is
            ' open and opens it; it is closed after counting either way.
            If Not (SQL.SQL_Database_Filename = "\SDMemory\ADP600\Databases\syslog.sdf" And SQL.SQL_Connection.State = ConnectionState.Open) Then
                DB_Open(False, "", "")
                DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<database-password>")
            End If
            ' icursor becomes the number of matches ahead of the selected row in sort order,
            ' counting smaller i when oldest first and larger i when newest first: oldest first,
            ' with selected i=57 and 12 matches below it, icursor is 12 and the label shows 13.
            If globals.config.syslogopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                sqlwhere = "(" & globals.syslog.wheretext(globals.config.syslogopts.filter) & ")" & " and i < " & lastdbid.ToString
                count = SQL.Count("syslog", "i", sqlwhere)
            Else
                sqlwhere = "(" & globals.syslog.wheretext(globals.config.syslogopts.filter) & ")" & " and i > " & lastdbid.ToString
                count = SQL.Count("syslog", "i", sqlwhere)
            End If
            'close db
            DB_Open(False, "", "")
            icursor = count
            updatelabStatus()
        End If
    End Sub


    Private Sub updateUp(ByVal buttonstate As Integer)
        ' Arrow buttons are drawn without a key label, in the state passed in (2 while pressed, 1
        ' otherwise).
        Dim bm As New Bitmap(picUp.Width, picUp.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_UP, True, buttoncolouropt)
        picUp.Image = bm
    End Sub

    Private Sub updateDown(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picDown.Width, picDown.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_DOWN, True, buttoncolouropt)
        picDown.Image = bm
    End Sub

    ''' <summary>
    ''' Opens the options (filter, export, clear).
    ''' </summary>
    Private Sub updateOption(ByVal buttonstate As Integer)
        ' Draws the option button bitmap in the given state; the options dialog itself is opened
        ' by picOption_MouseUp.
        Dim bm As New Bitmap(picOption.Width, picOption.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_OPTIONONORANGE, True, buttoncolouropt)
        picOption.Image = bm
    End Sub

    ''' <summary>
    ''' Shows the selected entry in full.
    ''' </summary>
    Private Sub updateView(ByVal buttonstate As Integer)
        ' Draws the view button with the info icon in the given state; the entry itself is opened
        ' by picView_MouseUp.
        Dim bm As New Bitmap(picView.Width, picView.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_INFO, True, buttoncolouropt)
        picView.Image = bm
    End Sub
End Class
