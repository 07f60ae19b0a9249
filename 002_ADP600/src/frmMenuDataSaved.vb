' Lists the saved measurement results from the results database, filtered and sorted by the
' saved-results filter, and lets the user step through them, view one in full, export them or
' clear them. The list view never holds more than maxnoofitemsshown rows. populatelist fills it
' from the first matching row, and uppressed and downpressed slide that window one row at a time
' by querying the next or previous matching key. icursor holds the selected row's position in the
' whole filtered set for the status line, and SelectedIndexChanged recomputes it from the database
' unless ignoreindexchange is set. Timers redraw the header, poll the RFID reader, repeat held Up
' and Down presses and trigger the idle exit.
Imports Microsoft.WindowsCE.Forms

Public Class frmMenuDataSaved

    Dim _noofitems As Long   'total number of data items 
    Dim istart As Long  'index of first item displayed in listview
    Dim iend As Long    'index of last item displayed in listview
    ''' <summary>
    ''' Unlike a list view index, this is the 0-based position of the selected row within all
    ''' _noofitems filtered rows, so it can be larger than the number of visible rows.
    ''' </summary>
    Dim icursor As Long 'index of the selected item
    ''' <summary>
    ''' The number of rows the list view holds at once, set in Load from the language: 28 for
    ''' Chinese or Japanese, otherwise 32. Scrolling assumes a full window holds exactly this many
    ''' rows.
    ''' </summary>
    Dim maxnoofitemsshown As Byte

    ''' <summary>
    ''' All five timers are stopped in Closing so that no tick runs against a closing form.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    Private WithEvents timerIdleExit As New Timer
    Private WithEvents timerUpHeld As New Timer
    Private WithEvents timerDownHeld As New Timer
    Private WithEvents timerCheckRFID As New Timer

    ''' <summary>
    ''' Copy of the filter as last loaded or saved. picOption_MouseUp compares the filter against it
    ''' to decide whether the settings need saving.
    ''' </summary>
    Dim backupfilteropts As New classconfig.classlogoptions.classfilteroptions

    ''' <summary>
    ''' Reused as the row loader for every list entry. picView_MouseUp loads the chosen row into it
    ''' just before showing frmMenuDataSavedResult.
    ''' </summary>
    Public Shared loadeditem As New classresult

    ''' <summary>
    ''' While True, SelectedIndexChanged skips its database count. That count reopens and then
    ''' closes the connection, which would close the database under populatelist, uppressed or
    ''' downpressed while they still use it.
    ''' </summary>
    Dim ignoreindexchange As Boolean

    ''' <summary>
    ''' The column widths recorded in Load. timerUpdateHeader_Tick puts them back each second if a
    ''' column has been resized.
    ''' </summary>
    Dim correctcolumnwidths As New List(Of Integer)

    ''' <summary>
    ''' Set to Keys.Escape by picHome_MouseDown and reset to -1 in Load. picHome_MouseUp exits only
    ''' when a matching press came first, so a key release left over from another form does not
    ''' trigger Home.
    ''' </summary>
    Dim keydownvalue As Integer = -1

    ''' <summary>
    ''' Holds the user's full filter while a user without DATA rights works under a temporary
    ''' filter. Closing copies it back.
    ''' </summary>
    Dim backupfilter As New classconfig.classlogoptions.classfilteroptions

    ''' <summary>
    ''' Stops every timer before restoring the filter, so no tick can reload the list under the
    ''' restored filter.
    ''' </summary>
    Private Sub frmMenuDataSaved_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    
        timerUpdateHeader.Enabled = False
        timerCheckRFID.Enabled = False
        timerIdleExit.Enabled = False
        timerUpHeld.Enabled = False
        timerDownHeld.Enabled = False

        If (users.member(users.loggedin).rights And classusers.enumrights.DATA) = 0 Then
            backupfilter.copycontents(config.savedresultsopts.filter)
        End If

    End Sub

    ''' <summary>
    ''' Builds the columns, fills the list, draws the buttons and starts the timers. The filter swap
    ''' must come before populatelist, because populatelist counts and queries with the current
    ''' filter.
    ''' </summary>
    Private Sub frmMenuDataSaved_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim thisfont As Font
        Dim colindex As Long = 0


        ' a.copycontents(b) copies a into b here, so this takes a baseline snapshot for the change
        ' check in picOption_MouseUp.
        config.savedresultsopts.filter.copycontents(backupfilteropts)

        ' Without DATA rights, the user gets a fresh filter that keeps only the sort order. It
        ' restricts the list to their own name and sets the three signed options to no.
        If (users.member(users.loggedin).rights And classusers.enumrights.DATA) = 0 Then
            config.savedresultsopts.filter.copycontents(backupfilter)
            config.savedresultsopts.filter = New classconfig.classlogoptions.classfilteroptions
            config.savedresultsopts.filter.order = backupfilter.order
            config.savedresultsopts.filter.user = users.member(users.loggedin).actualname
            config.savedresultsopts.filter.signedsubmitter = classconfig.classlogoptions.classfilteroptions.binaryoption.no
            config.savedresultsopts.filter.signedreviewer = classconfig.classlogoptions.classfilteroptions.binaryoption.no
            config.savedresultsopts.filter.signedapprover = classconfig.classlogoptions.classfilteroptions.binaryoption.no
        End If

        ' Keeps selection events from querying the database while the list is being rebuilt.
        ignoreindexchange = True

        listviewItems.Items.Clear()
        listviewItems.Columns.Clear()
        ' Column widths for Chinese/Japanese sum to 455 and the western ones to 342. The last
        ' column gets whatever width is left.
        If lang.loaded.ToLower = "chinese" Or lang.loaded.ToLower = "japanese" Then
            listviewItems.Columns.Add(lang.names(136), 75, HorizontalAlignment.Center)
            listviewItems.Columns.Add(lang.names(89), 80, HorizontalAlignment.Center)
            listviewItems.Columns.Add(lang.names(70), 60, HorizontalAlignment.Center)
            listviewItems.Columns.Add(lang.names(19), 50, HorizontalAlignment.Center)
            listviewItems.Columns.Add(lang.names(17), 70, HorizontalAlignment.Center)
            listviewItems.Columns.Add(lang.names(91), 70, HorizontalAlignment.Center)
            listviewItems.Columns.Add(lang.names(92), 50, HorizontalAlignment.Center)
            thisfont = CreateFont(stdchinfontface, 11, LogFontWeight.Normal, LogFontQuality.ClearType)
            maxnoofitemsshown = 28
        Else
            listviewItems.Columns.Add(lang.names(136), 60, HorizontalAlignment.Center)
            listviewItems.Columns.Add(lang.names(89), 62, HorizontalAlignment.Center)
            listviewItems.Columns.Add(lang.names(70), 60, HorizontalAlignment.Center)
            listviewItems.Columns.Add(lang.names(19), 50, HorizontalAlignment.Center)
            listviewItems.Columns.Add(lang.names(17), 60, HorizontalAlignment.Center)
            listviewItems.Columns.Add(lang.names(91), 50, HorizontalAlignment.Center)
            thisfont = CreateFont(stdwestfontface, 10, LogFontWeight.Normal, LogFontQuality.ClearType)
            maxnoofitemsshown = 32
        End If
        listviewItems.Font = thisfont

        Dim s As String = lang.names(135)
        ' Drops the last character of the header text. The colon loop below strips colons from
        ' every header.
        s = s.Substring(0, s.Length - 1)

        Dim totalwidth As Integer = 0

        For colindex = 0 To listviewItems.Columns.Count - 1
            totalwidth += listviewItems.Columns(CInt(colindex)).Width
        Next
        ' Fills the remaining width less 2 pixels. For a western layout on a list W pixels wide,
        ' that is W - 342 - 2 = W - 344.
        listviewItems.Columns.Add(s, listviewItems.Width - totalwidth - 2, HorizontalAlignment.Left)

        'remove colons
        For colindex = 0 To listviewItems.Columns.Count - 1
            listviewItems.Columns(CInt(colindex)).Text = listviewItems.Columns(CInt(colindex)).Text.Replace(":", "")
            ' Records the final widths, including the filler column, for timerUpdateHeader_Tick to
            ' enforce.
            correctcolumnwidths.Add(listviewItems.Columns(CInt(colindex)).Width)
        Next
        
        populatelist()

        picExporting.BackColor = mainbackcolour
        picExporting.Visible = False
        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        labStatus.Font = thisfont
        labStatus.ForeColor = sbtextonform.Color

        updatelabStatus()

        ' Button state 1 draws a button released and 2 draws it pressed, as the MouseDown and
        ' MouseUp handlers show.
        updateQuit(1, picQuit)
        updateHome(1, picHome)
        updateUp(1)
        updateDown(1)
        updateOption(1)
        updateView(1)

        ' Draws the header once straight away rather than waiting a second for the first tick.
        timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True
        timerCheckRFID.Interval = 250
        timerCheckRFID.Enabled = True

        menus.setupIdleExit(timerIdleExit, 0)

        ' Clears any Escape left from an earlier press so that the first Home release is ignored
        ' unless Home is pressed on this form.
        keydownvalue = -1
        ignoreindexchange = False

    End Sub

    ''' <summary>
    ''' Besides redrawing the header, this resets any column whose width differs from the width
    ''' recorded in Load.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerUpdateHeader.Tick

        drawHeader(headerbitmap, lang.names(13), False, False)
        picHeader.Image = headerbitmap

        Dim i As Integer

        For i = 0 To listviewItems.Columns.Count - 1
            If listviewItems.Columns(i).Width <> correctcolumnwidths(i) Then
                listviewItems.Columns(i).Width = correctcolumnwidths(i)
            End If
        Next

    End Sub

    ''' <summary>
    ''' The first tick comes 1000 ms after picDown_MouseDown. Shortening the interval to 200 here
    ''' makes a held button repeat every 200 ms after that first delay.
    ''' </summary>
    Private Sub timerDownHeld_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerDownHeld.Tick

        timerIdleExit.Enabled = False
        timerDownHeld.Interval = 200
        downpressed()
        menus.kickIdleExit(timerIdleExit)

    End Sub

    Private Sub timerUpHeld_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerUpHeld.Tick

        timerIdleExit.Enabled = False
        timerUpHeld.Interval = 200
        uppressed()
        menus.kickIdleExit(timerIdleExit)

    End Sub

    ''' <summary>
    ''' Polls the RFID reader every 250 ms. The timer stays off during the read and the list reload,
    ''' so ticks cannot overlap.
    ''' </summary>
    Private Sub timerCheckRFID_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerCheckRFID.Tick

        Dim returnstring As String = ""
        Dim usercheckpassed As Boolean = False
        Dim thisuser As Integer
        Dim hasdatarights As Boolean

        timerCheckRFID.Enabled = False
        If ftdi.ReadRFID(ftdi_rfid_handle, returnstring) Then

            timerIdleExit.Enabled = False

            'we have a returned string from the RFID

            If (users.member(users.loggedin).rights And classusers.enumrights.DATA) <> 0 Then

                hasdatarights = True
                thisuser = 0
                users.findtagid(returnstring, thisuser)
                If thisuser > 0 Then

                    thisuser -= 1   'findtagid output is one-based
                    ' Presenting the same user's tag twice toggles: the first scan filters to that
                    ' user, and the second clears the user filter.
                    If config.savedresultsopts.filter.user = users.member(thisuser).actualname Then
                        config.savedresultsopts.filter.user = ""
                    Else
                        config.savedresultsopts.filter.user = users.member(thisuser).actualname
                    End If
                    populatelist()
                End If

            End If

            menus.kickIdleExit(timerIdleExit)

        End If

        timerCheckRFID.Enabled = True

    End Sub

    ''' <summary>
    ''' Closes the form as if Home were pressed. Setting keydownvalue first satisfies the check in
    ''' picHome_MouseUp, which flags homepress and returns OK.
    ''' </summary>
    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit)
        keydownvalue = Keys.Escape
        picHome_MouseUp(picHome, Nothing)
    End Sub

    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)

        ' The Graphics object is created and disposed without being used. The drawing itself is
        ' done by drawiconbutton.
        Dim btnbmp As New Bitmap(picQuit.Width, picQuit.Height) ' drawing area
        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(btnbmp)

        drawiconbutton(btnbmp, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        g.Dispose()
        menus.showimage(picQuit, btnbmp)

    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)

        Dim btnbmp As New Bitmap(picHome.Width, picHome.Height) ' drawing area
        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(btnbmp)

        drawiconbutton(btnbmp, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        g.Dispose()
        menus.showimage(picHome, btnbmp)

    End Sub

    ''' <summary>
    ''' Moves the selection one row earlier in the current sort order. At the top of the window it
    ''' scrolls by dropping the bottom row and inserting the preceding matching row at the top.
    ''' icursor is adjusted by hand while ignoreindexchange suppresses the database recount.
    ''' </summary>
    Private Sub uppressed()

        ' *** UP button - select the previous data measurement...

        Static busy As Boolean = False
        Dim icurrent As Long = 0
        Dim thisindex As String
        Dim wheretext As String = ""
        Dim selectvaluestr As String

        thisindex = ""
        selectvaluestr = ""

        ignoreindexchange = True
        If Not busy Then
            busy = True             'lock this resource

            If _noofitems > 0 Then

                icurrent = selecteditem()
                ' A selection below the top row just moves up within the window, with no database
                ' access.
                If icurrent > 0 Then

                    'unselect current item and select an item higher up
                    listviewItems.Items.Item(CInt(icurrent - 1)).Selected = True
                    listviewItems.Items.Item(CInt(icurrent)).Selected = False
                    icursor -= 1

                ElseIf icurrent = 0 Then

                    ' icursor > 0 means matching rows exist before the top visible row, so the
                    ' window scrolls. At icursor 0 nothing happens.
                    If icursor > 0 Then

                        icursor -= 1

                        'scroll down
                        listviewItems.Items.RemoveAt(maxnoofitemsshown - 1)
                        ' Starts one step beyond the top row's key, toward earlier rows. For
                        ' example, with newest first and a top key of 50, it searches for min(i)
                        ' where i >= 51. With oldest first and a top key of 50, it searches for
                        ' max(i) where i <= 49.
                        icurrent = CLng(listviewItems.Items.Item(0).Tag)
                        If config.savedresultsopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                            icurrent -= 1
                        Else
                            icurrent += 1
                        End If
                        DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "<database-password>")

                        wheretext = loadeditem.wheretext(config.savedresultsopts.filter)
                        If wheretext <> "" Then wheretext = "(" & wheretext & ") and "

                        If config.savedresultsopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                            wheretext += "i <= " & icurrent.ToString
                            Get_Text_Generic("max(i)", "results", wheretext, selectvaluestr)
                        Else
                            wheretext += "i >= " & icurrent.ToString
                            Get_Text_Generic("min(i)", "results", wheretext, selectvaluestr)
                        End If

                        ' The matching key found by the query. It is the row shown at the top of
                        ' the scrolled window.
                        icurrent = Convert.ToInt64(selectvaluestr)
                        loadeditem.loadfromdatabase(icurrent, False, True)

                        AddResultToListView(listviewItems, loadeditem, icurrent, False)

                        DB_Open(False, "", "")

                        'select newly added item...
                        listviewItems.Items.Item(0).Selected = True

                    End If


                Else
                    'no item is currently selected...
                    If listviewItems.Items.Count > 0 Then
                        ' With nothing selected, this selects the top row and lets
                        ' SelectedIndexChanged count icursor from the database, because icursor
                        ' cannot be derived by hand here.
                        listviewItems.Items.Item(0).Selected = True
                        ignoreindexchange = False
                        listviewItems_SelectedIndexChanged(Nothing, Nothing)
                    End If

                End If
                updatelabStatus()

            End If


            busy = False              'release the lock.
        End If

        ignoreindexchange = False

    End Sub

    ''' <summary>
    ''' Mirrors uppressed toward later rows. At the bottom of the window it drops the top row and
    ''' appends the next matching row, and with nothing selected it selects the last visible row.
    ''' </summary>
    Private Sub downpressed()

        ' *** DOWN button - select the next data measurement...

        Static busy As Boolean = False
        Dim icurrent As Long = 0
        Dim thisindex As String
        Dim wheretext As String = ""
        Dim selectvaluestr As String

        thisindex = ""
        selectvaluestr = ""

        ignoreindexchange = True
        If Not busy Then
            busy = True             'lock this resource

            If _noofitems > 0 Then

                icurrent = selecteditem()
                ' The index is below the last row and not -1, so the selection just moves down
                ' within the window.
                If icurrent < listviewItems.Items.Count - 1 And icurrent >= 0 Then

                    listviewItems.Items.Item(CInt(icurrent)).Selected = False
                    listviewItems.Items.Item(CInt(icurrent + 1)).Selected = True
                    icursor += 1

                ElseIf icurrent = listviewItems.Items.Count - 1 Then

                    ' Scrolls only while matching rows remain beyond the selected one. For
                    ' example, with 40 matches the last row has icursor 39, and the press does
                    ' nothing there.
                    If icursor < _noofitems - 1 Then

                        icursor += 1

                        listviewItems.Items.RemoveAt(0)
                        ' Starts one step past the bottom row's key in sort order. For example,
                        ' with oldest first and a bottom key of 80, it searches for min(i) where i
                        ' >= 81.
                        icurrent = CLng(listviewItems.Items.Item(listviewItems.Items.Count - 1).Tag)
                        If config.savedresultsopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                            icurrent += 1
                        Else
                            icurrent -= 1
                        End If
                        DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "<database-password>")

                        wheretext = loadeditem.wheretext(config.savedresultsopts.filter)
                        If wheretext <> "" Then wheretext = "(" & wheretext & ") and "

                        If config.savedresultsopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                            wheretext += "i >= " & icurrent.ToString
                            Get_Text_Generic("min(i)", "results", wheretext, selectvaluestr)
                        Else
                            wheretext += "i <= " & icurrent.ToString
                            Get_Text_Generic("max(i)", "results", wheretext, selectvaluestr)
                        End If
                        icurrent = Convert.ToInt64(selectvaluestr)

                        loadeditem.loadfromdatabase(icurrent, False, True)

                        AddResultToListView(listviewItems, loadeditem, icurrent, True)

                        DB_Open(False, "", "")

                        'select newly added item...
                        listviewItems.Items.Item(maxnoofitemsshown - 1).Selected = True

                    End If


                Else
                    'no item is currently selected...

                    If listviewItems.Items.Count > 0 Then
                        listviewItems.Items.Item(listviewItems.Items.Count - 1).Selected = True
                        ignoreindexchange = False
                        listviewItems_SelectedIndexChanged(Nothing, Nothing)
                    End If

                End If

                updatelabStatus()

            End If

            busy = False              'release the lock.
        End If

        ignoreindexchange = False

    End Sub

    ''' <summary>
    ''' Refills the window from the first matching row. Each pass fetches the next key beyond the
    ''' previous one, until maxnoofitemsshown rows or every match has been added. Selecting the
    ''' first row with events suppressed agrees with icursor = 0.
    ''' </summary>
    Private Sub populatelist()

        Dim tmpindex As Long = 0
        Dim wheretext As String = ""
        Dim selectvaluestr As String = ""
        Dim haschanges As Boolean = False
        Dim nadd As Long = 0

        ignoreindexchange = True

        icursor = 0

        DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "<database-password>")

        ' The total used for the status line and as a loop bound. A count of zero leaves the list
        ' empty.
        _noofitems = loadeditem.count(config.savedresultsopts.filter, True)

        listviewItems.Items.Clear()

        If config.savedresultsopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
            ' These start values sit below or above every key, so the first query returns the
            ' first row in sort order.
            tmpindex = -1
        Else
            tmpindex = Long.MaxValue
        End If

        Do While nadd < _noofitems And nadd < maxnoofitemsshown

            wheretext = loadeditem.wheretext(config.savedresultsopts.filter)
            If wheretext <> "" Then wheretext = "(" & wheretext & ") and "

            If config.savedresultsopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                wheretext += "i >= " & tmpindex.ToString
                Get_Text_Generic("min(i)", "results", wheretext, selectvaluestr)
            Else
                wheretext += "i <= " & tmpindex.ToString
                Get_Text_Generic("max(i)", "results", wheretext, selectvaluestr)
            End If

            ' For example, with oldest first and matching keys 3, 7 and 9, the queries are i >= -1
            ' (returns 3), then i >= 4 (returns 7), then i >= 8 (returns 9).
            tmpindex = Convert.ToInt64(selectvaluestr)
            loadeditem.loadfromdatabase(tmpindex, False, True)

            AddResultToListView(listviewItems, loadeditem, tmpindex, True)

            nadd += 1
            ' Stepping one past the key just added keeps the next min(i) or max(i) query from
            ' returning the same row again.
            If config.savedresultsopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                tmpindex += 1
            Else
                tmpindex -= 1
            End If

        Loop

        DB_Open(False, "", "")

        If listviewItems.Items.Count > 0 Then
            listviewItems.Items.Item(0).Selected = True
        End If

        updatelabStatus()
        ignoreindexchange = False

    End Sub

    ''' <summary>
    ''' Tag stores the row's database key i, which scrolling, viewing and position counting all read
    ''' back. A Tag of 0 inserts the row at the top, and any other Tag appends it at the bottom.
    ''' </summary>
    Private Sub AddResultToListView(ByRef listviewobject As ListView, ByRef result As classresult, ByVal i As Long, ByVal addtobottom As Boolean)

        ' Nine slots, indices 0 to 8, for tostringarray to fill. ListViewItem uses them as the
        ' first column and its subitems.
        Dim s(8) As String
        Dim itmp As ListViewItem

        result.tostringarray(s, False)
        itmp = New ListViewItem(s)
        itmp.Tag = i
        If addtobottom Then
            listviewobject.Items.Add(itmp)
        Else
            listviewobject.Items.Insert(0, itmp)
        End If

    End Sub

    Private Sub updatelabStatus()

        If _noofitems > 0 Then
            ' Shows a 1-based position, so icursor 0 of 25 matching rows is shown as 1 and 25.
            labStatus.Text = lang.dialogs(202) & String.Format(lang.dialogs(206).ToString, icursor + 1, _noofitems)
        Else
            labStatus.Text = lang.dialogs(202) & lang.dialogs(203)
        End If
        If config.savedresultsopts.filter.isfiltered Then
            labStatus.Text &= " (filtered)"
        End If

        labStatus.Refresh()

    End Sub

    ''' <summary>
    ''' Returns the index of the first selected visible row. It returns -1 when the list is empty or
    ''' nothing is selected.
    ''' </summary>
    Private Function selecteditem() As Integer

        Dim i As Integer = 0

        If listviewItems.Items.Count = 0 Then

            Return -1   'no selected item

        End If

        ' The scan stops on the last row even if that row is unselected, so the check after the
        ' loop tells "last row selected" apart from "none selected".
        Do While Not listviewItems.Items.Item(i).Selected _
                And i < listviewItems.Items.Count - 1
            i += 1
        Loop
        If Not listviewItems.Items.Item(i).Selected Then 'nothing selected
            i = -1
        End If
        Return i


    End Function

    Private Sub picQuit_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown

        updateQuit(2, picQuit)

    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp

        ' Setting DialogResult ends the modal form.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub picHome_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown

        updateHome(2, picHome)
        keydownvalue = Keys.Escape

    End Sub

    Private Sub picHome_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp

        ' Home exits only after a matching press. Otherwise the release just restarts the idle
        ' countdown.
        If keydownvalue = Keys.Escape Then
            menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            menus.kickIdleExit(timerIdleExit)
        End If

    End Sub

    ''' <summary>
    ''' Arms the auto-repeat with a 1000 ms first delay. The step itself happens on release in
    ''' picUp_MouseUp.
    ''' </summary>
    Private Sub picUp_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picUp.MouseDown

        timerIdleExit.Enabled = False
        timerUpHeld.Interval = 1000
        timerUpHeld.Enabled = True

        updateUp(2)

        menus.kickIdleExit(timerIdleExit)

    End Sub

    ''' <summary>
    ''' Stops the repeat before taking the step, so a short press moves exactly once and a held
    ''' press takes one more step on release.
    ''' </summary>
    Private Sub picUp_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picUp.MouseUp

        timerIdleExit.Enabled = False
        timerUpHeld.Enabled = False

        uppressed()

        updateUp(1)

        menus.kickIdleExit(timerIdleExit)


    End Sub

    Private Sub picDown_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDown.MouseDown

        timerIdleExit.Enabled = False
        timerDownHeld.Interval = 1000
        timerDownHeld.Enabled = True

        updateDown(2)

        menus.kickIdleExit(timerIdleExit)

    End Sub

    ''' <summary>
    ''' Same release pattern as picUp_MouseUp, for the Down button.
    ''' </summary>
    Private Sub picDown_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDown.MouseUp

        timerIdleExit.Enabled = False
        timerDownHeld.Enabled = False

        downpressed()
        updateDown(1)

        menus.kickIdleExit(timerIdleExit)

    End Sub

    Private Sub picOption_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picOption.MouseDown

        updateOption(2)

        menus.kickIdleExit(timerIdleExit)

    End Sub

    ''' <summary>
    ''' Runs the options dialog with the timers paused, then acts on its flags: it saves a changed
    ''' filter, exits to the measurement display, reloads the list, exports or clears. The list is
    ''' rebuilt afterwards whenever an export was attempted or a clear succeeded.
    ''' </summary>
    Private Sub picOption_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picOption.MouseUp
        Dim doaction As Boolean = True
        ' Sixteen bytes, which is the size of an MD5 digest.
        Dim md5result(15) As Byte
        Dim updatedisplay As Boolean = False
        Dim doupdate As Boolean = False
        Dim msg As String

        timerUpdateHeader.Enabled = False
        timerCheckRFID.Enabled = False
        timerIdleExit.Enabled = False
        frmMenuDataSavedOptions.ShowDialog()
        menus.action = classmenu.menuaction.none
        timerUpdateHeader.Enabled = True
        ' Only DATA-rights users have filter changes saved. Other users work under the temporary
        ' filter from Load, which Closing discards.
        If (users.member(users.loggedin).rights And classusers.enumrights.DATA) <> 0 Then
            If config.savedresultsopts.filter.different(backupfilteropts, True) Then
                config.savedresultsopts.save(False)
                config.savedresultsopts.filter.copycontents(backupfilteropts)
            End If
        End If
        timerCheckRFID.Enabled = True

        If menus.quittomeasurementdisplay <> 0 Then
            DialogResult = Windows.Forms.DialogResult.OK
            Exit Sub
        End If

        If frmMenuDataSavedOptions.repopulatelist Then
            populatelist()
        End If
        Me.Refresh()

        updateOption(1)

        ' Export is attempted only when at least one row matches the filter. If none match, the
        ' clear request is checked instead.
        If frmMenuDataSavedOptions.exportdata And result.count(config.savedresultsopts.filter, False) > 0 Then
            Dim filename As String = instrument.serialno & "_" & Now.ToString("yyMMdd_HHmmss") & "_savedresults"
            Dim labelpath As String = ""
            ' Destination 1 writes to SD memory under year\month folders. Otherwise exactly one
            ' USB disk must be present, and the path goes under its name, then the instrument
            ' serial number, then Exported\year\month.
            If config.savedresultsopts.destination = 1 Then
                labelpath = "\SDMemory\ADP600\User\Exported\" & Now.Year.ToString("0000") & "\" & Now.Month.ToString("00") & "\"
            ElseIf usbdisk.noofusbdisks(True) = 1 Then
                If usbdisk.singleusbdiskname(labelpath) Then
                    labelpath &= "\" & instrument.serialno & "\Exported\" & Now.Year.ToString("0000") & "\" & Now.Month.ToString("00") & "\"
                Else
                    doaction = False
                End If
            Else
                doaction = False
                ' Zero disks and more than one disk each show their own message, and no export is
                ' made.
                If usbdisk.noofusbdisks(True) = 0 Then
                    msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(218, 1), "", 1, False, False, False, False, False, True)
                Else
                    msgpopup.showdialog(lang.dialogs(9), lang.dialogsnext(224, 2), "", 1, False, False, False, False, False, True)
                End If
            End If

            If doaction Then
                ' Format 1 writes a PDF, and any other value writes CSV. Both are named
                ' serialno_yyMMdd_HHmmss_savedresults.
                If config.savedresultsopts.format = 1 Then
                    filename &= ".pdf"
                    doaction = pdfoutput.outputsavedresultlist(filename, labelpath, picExporting, PictureBoxWait, config.savedresultsopts.filter)
                Else
                    filename &= ".csv"
                    doaction = result.exporttocsv(picExporting, PictureBoxWait, filename, labelpath, config.savedresultsopts.filter)
                End If
            End If

            ' The MD5 of the written file goes into the system log. If the hash fails, rows are
            ' still marked exported.
            If doaction AndAlso Md5HashCalcAndWriteFile(labelpath & filename, md5result) Then
                syslog.add(classsyslog.types.RESULTSEXPORTED, "Saved results exported (File " & filename & ", MD5 " & Md5HashFormat(md5result) & ")")
            End If

            If doaction Then
                ' Rows are marked exported only after a successful write. The export time is
                ' recorded and settings are saved only if marking succeeds too.
                doaction = result.markasexported(picExporting, PictureBoxWait, config.savedresultsopts.filter)
            End If

            If doaction Then
                config.savedresultsopts.lastexported = Now
                config.savedresultsopts.save(True) 'save all user settings
            End If

            doupdate = True

        ElseIf frmMenuDataSavedOptions.cleardata Then

            If result.clearfiltered(picExporting, PictureBoxWait, config.savedresultsopts.filter) Then
                msg = lang.dialogs(611)
                ' The confirmation text depends on whether a filter was active during the clear.
                If config.savedresultsopts.filter.isfiltered Then msg = lang.dialogs(612)
                msgpopup.showdialog(lang.dialogs(9), msg, lang.keyrefs(16), 2, False, False, False, False, False, True)
                doupdate = True
            End If

        End If

        If doupdate Then
            populatelist()
        End If
        Me.Refresh()

        menus.kickIdleExit(timerIdleExit)

    End Sub

    Private Sub picView_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picView.MouseDown

        updateView(2)

        menus.kickIdleExit(timerIdleExit)

    End Sub

    ''' <summary>
    ''' Opens the selected row in full and then restores the selection by key, because the list may
    ''' have been rebuilt. Tags read while the detail form was open are purged.
    ''' </summary>
    Private Sub picView_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picView.MouseUp

        Dim countdown As Integer
        Dim haslock As Boolean
        Dim tmpindex As Long

        timerIdleExit.Enabled = False

        If _noofitems > 0 And selecteditem() >= 0 Then

            'display item in more detail

            timerCheckRFID.Enabled = False


            tmpindex = CLng(listviewItems.Items.Item(selecteditem()).Tag)

            ' Loads the row into the shared loadeditem just before frmMenuDataSavedResult is
            ' shown, with different flags from the list loads.
            loadeditem.loadfromdatabase(tmpindex, True, False)
            frmMenuDataSavedResult.ShowDialog()
            ' With a filter active, the list is rebuilt from the first matching row. The loop
            ' below then reselects the viewed row if it is still in the window.
            If config.savedresultsopts.filter.isfiltered Then populatelist()

            haslock = False
            For countdown = 0 To listviewItems.Items.Count - 1
                If CLng(listviewItems.Items.Item(countdown).Tag) = tmpindex Then
                    ' Selecting here raises SelectedIndexChanged without suppression, which
                    ' recounts icursor for the reselected row.
                    listviewItems.Items.Item(countdown).Selected = True
                    haslock = True
                Else
                    listviewItems.Items.Item(countdown).Selected = False
                End If
            Next
            If Not haslock Then
                If listviewItems.Items.Count > 0 Then
                    listviewItems.Items.Item(0).Selected = True
                End If
            End If

            ftdi.PurgeRFID(ftdi_rfid_handle)
            timerCheckRFID.Enabled = True

        End If

        If menus.quittomeasurementdisplay <> 0 Then
            DialogResult = Windows.Forms.DialogResult.OK
        Else

            updateView(1)
            menus.kickIdleExit(timerIdleExit)

        End If


    End Sub

    ''' <summary>
    ''' Maps keys onto the on-screen buttons: Escape is Quit, Shift+Escape is Home, Up and Down
    ''' step, Enter is View and Space is Options. The handlers never read their sender or event
    ''' arguments, so Nothing is passed.
    ''' </summary>
    Private Sub frmMenuDataSaved_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        menus.kickIdleExit(timerIdleExit)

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

            Case Keys.Enter
                picView_MouseDown(Nothing, Nothing)

            Case Keys.Space
                picOption_MouseDown(Nothing, Nothing)

        End Select

        e.Handled = True
    End Sub

    ''' <summary>
    ''' The release half of the key mapping in frmMenuDataSaved_KeyDown, so each key acts on
    ''' release, as the buttons do.
    ''' </summary>
    Private Sub frmMenuDataSaved_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

        menus.kickIdleExit(timerIdleExit)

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

            Case Keys.Enter
                picView_MouseUp(Nothing, Nothing)

            Case Keys.Space
                picOption_MouseUp(Nothing, Nothing)

        End Select

        e.Handled = True
    End Sub

    ''' <summary>
    ''' The keys are the form's (KeyPreview): an input key skips the list's own navigation (Mono's ListView
    ''' moves its selection before the form sees the key), so only uppressed and downpressed move it.
    ''' </summary>
    Private Sub listviewItems_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles listviewItems.PreviewKeyDown
        e.IsInputKey = True
    End Sub

    ''' <summary>
    ''' Keeps the selected row visible and, unless suppressed, sets icursor by counting the matching
    ''' rows that sort before it.
    ''' </summary>
    Private Sub listviewItems_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listviewItems.SelectedIndexChanged

        timerIdleExit.Enabled = False
        If selecteditem() >= 0 Then listviewItems.Items.Item(selecteditem()).EnsureVisible()

        Dim itemcount As Long
        Dim itemindex As Integer
        Dim tmpindex As Long
        Dim wheretext As String

        If Not ignoreindexchange Then

            itemindex = selecteditem()
            If itemindex = -1 Then Exit Sub

            tmpindex = CLng(listviewItems.Items.Item(itemindex).Tag)

            wheretext = ""

            ' Reuses the connection if it is already open on the results file. Otherwise it closes
            ' whatever is open and opens the results file.
            If Not (SQL_Database_Filename = "\SDMemory\ADP600\Databases\results.sdf" And SQL_Connection.State = ConnectionState.Open) Then
                DB_Open(False, "", "")
                DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "<database-password>")
            End If

            wheretext = loadeditem.wheretext(config.savedresultsopts.filter)
            If wheretext <> "" Then wheretext = "(" & wheretext & ") and "


            ' Oldest first counts smaller keys, and newest first counts larger ones. For example,
            ' with newest first, a selected key of 40 and 5 matching rows above 40, icursor
            ' becomes 5 and the status line shows 6.
            If config.savedresultsopts.filter.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                wheretext += "i < " & tmpindex.ToString
                itemcount = Count("results", "i", wheretext)
            Else
                wheretext += "i > " & tmpindex.ToString
                itemcount = Count("results", "i", wheretext)
            End If

            ' Closes the connection even if it was already open before this handler ran.
            DB_Open(False, "", "")

            icursor = itemcount

            updatelabStatus()

        End If

        menus.kickIdleExit(timerIdleExit)

    End Sub



    ''' <summary>
    ''' Redraws the Up button for the given state. It is called with 2 on press and 1 on release.
    ''' </summary>
    Private Sub updateUp(ByVal buttonstate As Integer)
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
        ' Only draws the Options button image. picOption_MouseUp opens the dialog.
        Dim bm As New Bitmap(picOption.Width, picOption.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_OPTIONONORANGE, True, buttoncolouropt)
        picOption.Image = bm
    End Sub

    ''' <summary>
    ''' Shows the selected entry in full.
    ''' </summary>
    Private Sub updateView(ByVal buttonstate As Integer)
        ' Only draws the View button image. picView_MouseUp shows the row.
        Dim bm As New Bitmap(picView.Width, picView.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_INFO, True, buttoncolouropt)
        picView.Image = bm
    End Sub
End Class
