''' <summary>
''' Shows the items in globals.alist as a modal pick list, seven rows at a time, with up and down
''' buttons and a draggable scrollbar when there are more than seven items. The user's choice goes
''' back through globals.alist.action and globals.alist.curpos, and the dialog closes by setting
''' DialogResult to OK. Load clamps the cursor and the first visible row (globals.alist.topitem),
''' sizes the row controls and paints them through drawListItems. Every key, touch and scroll path
''' changes that shared topitem or cursor and then calls drawListItems again. A press held until
''' timerButtonHeld fires ends with a held result instead of a selection, while quit, home, Escape
''' and the idle timer end with a quit result.
''' </summary>
Public Class frm_UIListDialog

    ''' <summary>
    ''' Upper bound of bmListItems; the visible row count itself appears as the literal 7 throughout
    ''' the code.
    ''' </summary>
    Private Const NOOFLISTITEMS As Integer = 7

    ''' <summary>
    ''' One bitmap per row, indexed like picList0 to picList6; arrangeListObjects allocates them and
    ''' drawListItems paints into them.
    ''' </summary>
    Private bmListItems(NOOFLISTITEMS) As Bitmap
    ''' <summary>
    ''' Reused on every header timer tick rather than reallocated.
    ''' </summary>
    Private headerbitmap As Bitmap = New Bitmap(480, 78)
    Private bmquit As Bitmap
    Private bmhome As Bitmap
    Private bmup As Bitmap
    Private bmdown As Bitmap
    Private bmscrollbar As Bitmap
    Private WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' Long-press timer: started by a row press, Enter or a digit key, and stopped on release; if
    ''' it fires first, the dialog closes with a held result.
    ''' </summary>
    Private WithEvents timerButtonHeld As New Timer
    ''' <summary>
    ''' Auto-repeat for the up button: the first tick comes after 1000 ms, then ticks come every 200
    ''' ms while it is held.
    ''' </summary>
    Private WithEvents timerUpHeld As New Timer
    Private WithEvents timerDownHeld As New Timer
    Private WithEvents timerIdleExit As New Timer    'for FR37 idle quit

    ''' <summary>
    ''' Index of the last row drawn: item count minus one when fewer than seven items, otherwise 6.
    ''' </summary>
    Private lastlistitem As Integer

    ''' <summary>
    ''' Keyboard cursor as an absolute item index. Arrow keys move only this value;
    ''' globals.alist.curpos is updated from it on Enter or a digit key.
    ''' </summary>
    Private curpos As Integer

    ''' <summary>
    ''' Set by a key press or row press, so a release whose press this form never saw is ignored.
    ''' </summary>
    Private keydown As Boolean = False
    Private scrolldrag As Boolean = False
    ''' <summary>
    ''' Offset in pixels from the handle's top to where it was grabbed, so dragging keeps that point
    ''' under the finger.
    ''' </summary>
    Private scrolldragholdpos As Integer

    Private Enum areatouched
        nowhere = 0
        abovehandle = 1
        handle = 2
        belowhandle = 3
    End Enum

    Private Sub frm_UIListDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stops the header redraw and idle exit so neither fires while the form is closing.
        Me.timerUpdateHeader.Enabled = False
        Me.timerIdleExit.Enabled = False 'idle timer for FR37
        ' These bitmaps were created in Load; the row bitmaps in bmListItems are not disposed
        ' here.
        bmscrollbar.Dispose()
        bmquit.Dispose()
        bmhome.Dispose()
        bmup.Dispose()
        bmdown.Dispose()
    End Sub

    Private Sub frm_UIListDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'note: this is a really added-on thing for 600-9n; don't do too many things in this code

        Dim mouseevent As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        ' drawListItems highlights the cursor row only while showcursor is set, so the highlight
        ' appears once keys are used.
        globals.showcursor = True

        keydown = True
        ' Any key press restarts the idle-exit countdown.
        globals.menus.kickIdleExit(Me.timerIdleExit)

        Select Case e.KeyCode

            Case Keys.Escape

                ' Escape reuses the button press handlers to draw the pressed state; KeyUp then
                ' finishes the quit or home action.
                If e.Shift Then
                    Me.picHome_MouseDown(sender, mouseevent)
                Else
                    Me.picQuit_MouseDown(sender, mouseevent)
                End If

            Case Keys.Enter

                ' Enter commits the keyboard cursor now, so the held-timer path also reports that
                ' item.
                globals.alist.curpos = Me.curpos
                Me.drawListItems()
                ' Holding Enter for 2000 ms ends with a held result; releasing sooner in KeyUp
                ' cancels the timer and selects.
                Me.timerButtonHeld.Interval = 2000
                Me.timerButtonHeld.Enabled = True

            Case Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9

                ' Keys.D1 has code 49, so 1 to 9 give indexes 0 to 8, and D0 (48) gives -1, which
                ' becomes 9, the tenth item, shown as 0 on screen.
                Dim keyitem As Integer = CInt(e.KeyCode) - 49
                If keyitem = -1 Then keyitem = 9
                ' Digits beyond the item count are ignored. With ten items, pressing 0 gives index
                ' 9; with topitem 0, 9 >= 7, so topitem becomes 3.
                If keyitem < globals.alist.items.Count Then

                    Me.curpos = keyitem
                    globals.alist.curpos = Me.curpos

                    If globals.alist.curpos < globals.alist.topitem Then
                        globals.alist.topitem = globals.alist.curpos
                    ElseIf globals.alist.curpos >= (globals.alist.topitem + 7) Then
                        globals.alist.topitem = globals.alist.curpos - 7 + 1
                    End If

                    Me.timerButtonHeld.Interval = 2000
                    Me.timerButtonHeld.Enabled = True

                    Me.drawListItems()

                End If

        End Select
    End Sub

    Private Sub frm_UIListDialog_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim mouseevent As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

        globals.menus.kickIdleExit(Me.timerIdleExit)

        ' Ignores releases whose press was not seen here, such as a key still held from a previous
        ' screen.
        If Me.keydown = False Then Exit Sub
        Select Case e.KeyCode

            Case Keys.Escape

                ' Cancels any pending held result before quitting.
                Me.timerButtonHeld.Enabled = False

                If e.Shift Then
                    Me.picHome_MouseUp(sender, mouseevent)
                Else
                    Me.picQuit_MouseUp(sender, mouseevent)
                End If

            Case Keys.Enter

                Me.timerButtonHeld.Enabled = False
                ' A release before the 2000 ms held timer fires counts as a plain selection of
                ' globals.alist.curpos, set on KeyDown.
                globals.alist.action = classalist.actionresult.selected
                Me.DialogResult = Windows.Forms.DialogResult.OK

            Case Keys.Up

                ' Up from the first item wraps to the last. With twelve items, the cursor goes
                ' from 0 to 11 and topitem to 5, which shows rows 5 to 11.
                If Me.curpos > 0 Then
                    Me.curpos -= 1
                Else
                    Me.curpos = globals.alist.items.Count - 1
                    If globals.alist.items.Count <= 7 Then
                        globals.alist.topitem = 0
                    Else
                        globals.alist.topitem = globals.alist.items.Count - 7
                    End If
                End If

                ' Scrolls the window only as far as needed to keep the cursor among the seven
                ' visible rows.
                If Me.curpos < globals.alist.topitem Then
                    globals.alist.topitem = Me.curpos
                ElseIf Me.curpos >= (globals.alist.topitem + 7) Then
                    globals.alist.topitem = Me.curpos - 7 + 1
                End If

                Me.drawListItems()

            Case Keys.Down

                ' Down from the last item wraps to the first and resets the window to the top.
                If Me.curpos < globals.alist.items.Count - 1 Then
                    Me.curpos += 1
                Else
                    Me.curpos = 0
                    globals.alist.topitem = 0
                End If

                ' The list may have been scrolled away from the cursor, so scroll just enough to
                ' bring it back into view.
                If Me.curpos < globals.alist.topitem Then
                    globals.alist.topitem = Me.curpos
                ElseIf Me.curpos >= (globals.alist.topitem + 7) Then
                    globals.alist.topitem = Me.curpos - 7 + 1
                End If

                Me.drawListItems()


            Case Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9

                ' Stops the held timer started on KeyDown; the same digit-to-index mapping as
                ' KeyDown decides which item was meant.
                Me.timerButtonHeld.Enabled = False
                Dim keyitem As Integer = CInt(e.KeyCode) - 49
                If keyitem = -1 Then keyitem = 9
                ' Digit releases past the item count do nothing, so the dialog stays open.
                If keyitem < globals.alist.items.Count Then
                    globals.alist.action = classalist.actionresult.selected
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                End If
        End Select

    End Sub

    Private Sub frm_UIListDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = globals.mainbackcolour
        Me.picSeparator.BackColor = globals.separatorcolor

        ' lastlistitem bounds the drawing loop, so lists shorter than seven never index past their
        ' end.
        If globals.alist.items.Count < 7 Then
            lastlistitem = globals.alist.items.Count - 1
        Else
            lastlistitem = 6
        End If

        ' An out-of-range saved position, negative or past the end, falls back to the first item.
        If globals.alist.curpos >= globals.alist.items.Count Or globals.alist.curpos < 0 Then
            globals.alist.curpos = 0
        End If

        ' Moves topitem so the saved position lies inside the seven-row window. For example,
        ' curpos 9 with topitem 0 gives topitem 3.
        If globals.alist.curpos < globals.alist.topitem Then
            globals.alist.topitem = globals.alist.curpos
        ElseIf globals.alist.curpos >= (globals.alist.topitem + 7) Then
            globals.alist.topitem = globals.alist.curpos - 7 + 1
        End If

        ' Must exist before drawListItems, which draws the scrollbar into bmscrollbar when there
        ' are more than seven items.
        bmscrollbar = New Bitmap(Me.picScrollbar.Width, Me.picScrollbar.Height)
        bmquit = New Bitmap(Me.picQuit.Width, Me.picQuit.Height)
        bmhome = New Bitmap(Me.picHome.Width, Me.picHome.Height)
        bmup = New Bitmap(76, 76)
        bmdown = New Bitmap(76, 76)

        ' The keyboard cursor starts on the already clamped saved position.
        curpos = globals.alist.curpos
        keydown = False

        ' Sets row widths and allocates row bitmaps, which drawListItems needs before it draws.
        Me.arrangeListObjects()

        Me.drawListItems()
        updateQuit(1, Me.picQuit)
        updateHome(1, Me.picHome)
        updateUp(1)
        updateDown(1)

        ' Draws the header once immediately; the timer then redraws it every second.
        Me.timerUpdateHeader_Tick(sender, e)
        Me.timerUpdateHeader.Interval = 1000
        Me.timerUpdateHeader.Enabled = True

        ' Starts the idle countdown that timerIdleExit_Tick acts on.
        globals.menus.setupIdleExit(Me.timerIdleExit, 0)   'for FR37

    End Sub

    Private Sub drawListItems()

        'this draws the items into the listitem bitmap.
        'this also highlights operator selected items in a colour, and the
        'item that the user is selecting now if there is one by drawing it
        'with a different colour background. generally call after changing an item.

        'this also does the scrollbar
        Dim buttonstate As Integer

        Dim buttonfont As Font = globals.ftmenuvalue
        If globals.alist.fontbutton Then buttonfont = globals.ftmenubutton

        ' Clamps topitem to the range 0 to items minus 7. With five items, the second test gives
        ' -2 and the third restores 0; with 20 items, topitem 18 is cut to 13.
        If globals.alist.items.Count <= 7 Then globals.alist.topitem = 0
        If globals.alist.topitem > globals.alist.items.Count - 7 Then globals.alist.topitem = globals.alist.items.Count - 7
        If globals.alist.topitem < 0 Then globals.alist.topitem = 0

        Dim i As Integer
        For i = 0 To Me.lastlistitem

            Dim item As classalist.classitem
            ' topitem + i stays within the list because topitem is at most the count minus seven
            ' and i stops at lastlistitem.
            item = CType(globals.alist.items(globals.alist.topitem + i), classalist.classitem)

            ' Compares the absolute item index with the keyboard cursor, so the highlight follows
            ' scrolling.
            If globals.showcursor And i + globals.alist.topitem = Me.curpos Then
                buttonstate = 2
            Else
                buttonstate = 1
            End If

            'work out the button number to display
            Dim itemnumber As Integer
            ' Labels count from 1 across the whole list. With topitem 3, row 6 shows 10, which is
            ' displayed as 0 to match the 0 key; items past ten keep their number.
            itemnumber = i + 1 + globals.alist.topitem
            If itemnumber = 10 Then itemnumber = 0

            ' With showprevcurpos, the row holding globals.alist.curpos (the committed choice, not
            ' the keyboard cursor) is drawn with icon 18 in place of its own icon.
            If globals.alist.showprevcurpos Then
                If i + globals.alist.topitem = globals.alist.curpos Then
                    drawmenuiconbutton(Me.bmListItems(i), 18, item.colour, buttonstate, item.value, itemnumber, buttonfont, 20, item.idbitmap)
                Else
                    drawmenuiconbutton(Me.bmListItems(i), item.icon, item.colour, buttonstate, item.value, itemnumber, buttonfont, 20, item.idbitmap)
                End If
            Else
                drawmenuiconbutton(Me.bmListItems(i), item.icon, item.colour, buttonstate, item.value, itemnumber, buttonfont, 20, item.idbitmap)
            End If
            ' Tag holds the row index (0 to 6); the picMenu handlers read it back and add topitem
            ' to get the item.
            returnpicMenu(i).Image = Me.bmListItems(i)
            returnpicMenu(i).Tag = i

        Next

        ' The scrollbar exists only above seven items, matching the visibility set in
        ' arrangeListObjects.
        If globals.alist.items.Count > 7 Then
            If scrolldrag = True Then
                updateScrollbar(2)
            Else
                updateScrollbar(1)    ' 1 = unpressed or 2 = pressed
            End If
        End If
    End Sub

    Private Sub picQuit_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2, Me.picQuit)
    End Sub

    Private Sub picQuit_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        ' Quit leaves globals.alist.curpos as it was, and only the action tells the caller nothing
        ' was picked.
        globals.alist.action = classalist.actionresult.quit
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picHome_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2, Me.picHome)
    End Sub

    Private Sub picHome_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        globals.alist.action = classalist.actionresult.quit
        ' ORs in the homepress flag, keeping any flags already set on quittomeasurementdisplay.
        globals.menus.quittomeasurementdisplay = globals.menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picMenu_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picList0.MouseDown, picList1.MouseDown, picList2.MouseDown, picList3.MouseDown, picList4.MouseDown, picList5.MouseDown, picList6.MouseDown
        Dim item As classalist.classitem
        Dim temppic As PictureBox
        Dim tag As Integer

        temppic = CType(sender, PictureBox)
        tag = CType(temppic.Tag, Integer)

        Dim buttonfont As Font = globals.ftmenuvalue
        If globals.alist.fontbutton Then buttonfont = globals.ftmenubutton

        keydown = True
        globals.menus.kickIdleExit(Me.timerIdleExit)    'for FR37 idle exit
        ' Guards against presses on rows that have no item.
        If tag < globals.alist.items.Count Then
            If globals.alist.showprevcurpos Then
                ' Redraws the previously chosen row as unpressed with icon 17, but only if it lies
                ' within the visible window; its row is curpos minus topitem.
                If globals.alist.curpos >= globals.alist.topitem And globals.alist.curpos < globals.alist.topitem + 7 Then
                    item = CType(globals.alist.items.Item(globals.alist.curpos), classalist.classitem)
                    drawmenuiconbutton(Me.bmListItems(globals.alist.curpos - globals.alist.topitem), 17, item.colour, 1, item.value, globals.alist.curpos + 1, buttonfont, 20, item.idbitmap)
                    returnpicMenu(globals.alist.curpos - globals.alist.topitem).Image = Me.bmListItems(globals.alist.curpos - globals.alist.topitem)
                    returnpicMenu(globals.alist.curpos - globals.alist.topitem).Refresh()
                End If
            End If

            ' The choice is committed on press; MouseUp sets the same value again before closing.
            globals.alist.curpos = tag + globals.alist.topitem
            item = CType(globals.alist.items.Item(globals.alist.curpos), classalist.classitem)
            ' Items whose icon is 17 or 18 show icon 18 while pressed when showprevcurpos is on;
            ' other items keep their own icon.
            If (item.icon = 17 Or item.icon = 18) And globals.alist.showprevcurpos Then
                drawmenuiconbutton(Me.bmListItems(tag), 18, item.colour, 2, item.value, tag + 1 + globals.alist.topitem, buttonfont, 20, item.idbitmap)
            Else
                drawmenuiconbutton(Me.bmListItems(tag), item.icon, item.colour, 2, item.value, tag + 1 + globals.alist.topitem, buttonfont, 20, item.idbitmap)
            End If
            returnpicMenu(tag).Image = Me.bmListItems(tag)
            returnpicMenu(tag).Refresh()

            Me.timerButtonHeld.Interval = 1000
            ' A row press reports held after 1000 ms, but only when the list allows it.
            If globals.alist.allowhold Then Me.timerButtonHeld.Enabled = True

        End If
    End Sub

    Private Sub picMenu_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picList0.MouseUp, picList1.MouseUp, picList2.MouseUp, picList3.MouseUp, picList4.MouseUp, picList5.MouseUp, picList6.MouseUp
        Dim item As classalist.classitem
        Dim temppic As PictureBox
        Dim tag As Integer

        temppic = CType(sender, PictureBox)
        tag = CType(temppic.Tag, Integer)

        Dim buttonfont As Font = globals.ftmenuvalue
        If globals.alist.fontbutton Then buttonfont = globals.ftmenubutton

        ' Acts only if a press was recorded, so releasing over a row after pressing elsewhere
        ' selects nothing.
        If keydown = True Then

            Me.timerButtonHeld.Enabled = False

            If tag < globals.alist.items.Count Then
                item = CType(globals.alist.items.Item(tag + globals.alist.topitem), classalist.classitem)

                ' Icon 17/18 items are redrawn as unpressed, using 18 for the committed choice and
                ' 17 otherwise.
                If (item.icon = 17 Or item.icon = 18) Then
                    If globals.alist.curpos = tag + globals.alist.topitem Then
                        drawmenuiconbutton(Me.bmListItems(tag), 18, item.colour, 1, item.value, tag + 1 + globals.alist.topitem, buttonfont, 20, item.idbitmap)
                    Else
                        drawmenuiconbutton(Me.bmListItems(tag), 17, item.colour, 1, item.value, tag + 1 + globals.alist.topitem, buttonfont, 20, item.idbitmap)
                    End If
                Else
                    drawmenuiconbutton(Me.bmListItems(tag), item.icon, item.colour, 1, item.value, tag + 1 + globals.alist.topitem, buttonfont, 20, item.idbitmap)
                End If

                returnpicMenu(tag).Image = Me.bmListItems(tag)
                globals.alist.action = classalist.actionresult.selected
                ' Recomputed from this row, so the item released on is the one reported.
                globals.alist.curpos = tag + globals.alist.topitem
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
            keydown = False

        End If

        ' A selection closes the dialog, so only releases that did not select restart the idle
        ' countdown.
        If globals.alist.action <> classalist.actionresult.selected Then globals.menus.kickIdleExit(Me.timerIdleExit)    'menu acts have the kick


    End Sub

    Private Function returnpicMenu(ByVal index As Integer) As PictureBox
        ' Maps row indexes to controls; any index other than 0 to 5 gives picList6, which
        ' arrangeListObjects relies on for lists longer than seven.
        Select Case index
            Case 0
                Return picList0
            Case 1
                Return picList1
            Case 2
                Return picList2
            Case 3
                Return picList3
            Case 4
                Return picList4
            Case 5
                Return picList5
            Case Else
                Return picList6
        End Select
    End Function

    Private Sub timerUpdateHeader_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        ' Redrawn every second with the list title; the last argument depends on whether
        ' frmBlankScreen's info-header timer is running.
        colourandconnect.drawHeader(headerbitmap, globals.alist.title, False, Not (frmBlankScreen.timerDrawInfoHeader.Enabled))
        Me.picHeader.Image = headerbitmap
    End Sub

    Private Function touchedScrollHandle(ByVal e As System.Windows.Forms.MouseEventArgs) As areatouched
        Dim drawheight As Integer
        Dim drawtop As Integer
        Dim ratio As Single

        ' Handle length is 7/count of the track (height minus 4), but never shorter than width
        ' minus 4. With a 404 by 44 bar, 14 items give 200 pixels and 100 items give 28, raised to
        ' 40.
        ratio = 7 / globals.alist.items.Count
        drawheight = CInt(ratio * (Me.bmscrollbar.Height - 4))
        If drawheight < Me.bmscrollbar.Width - 4 Then
            drawheight = Me.bmscrollbar.Width - 4
            ' A minimum-length handle is placed by topitem/(count-7) over the free track, so it
            ' reaches the bottom at the last page; otherwise its top is topitem/count of the
            ' track. With 14 items and topitem 7, the top is 200.
            drawtop = CInt(globals.alist.topitem / (globals.alist.items.Count - 7) * (Me.bmscrollbar.Height - 4 - drawheight))
        Else
            drawtop = CInt(globals.alist.topitem / globals.alist.items.Count * (Me.bmscrollbar.Height - 4))
        End If

        ' Inside the handle counts as handle; otherwise a point past the top is below it, and
        ' anything left is above it.
        If e.Y >= drawtop And e.Y <= drawtop + drawheight Then Return areatouched.handle
        If e.Y > drawtop Then Return areatouched.belowhandle
        If e.Y < drawtop + drawheight Then Return areatouched.abovehandle

        Return areatouched.nowhere

    End Function

    Private Function touchedScrollHoldPos(ByVal e As System.Windows.Forms.MouseEventArgs) As Integer
        'this should return the number of pixels ins the handle
        'that must be held down on to move the handle
        'e.g. if the handle is touched 30 pixels from the top,
        'it should return 30

        Dim drawheight As Integer
        Dim drawtop As Integer
        Dim ratio As Single

        ratio = 7 / globals.alist.items.Count
        drawheight = CInt(ratio * (Me.bmscrollbar.Height - 4))
        If drawheight < Me.bmscrollbar.Width - 4 Then
            drawheight = Me.bmscrollbar.Width - 4
            drawtop = CInt(globals.alist.topitem / (globals.alist.items.Count - 7) * (Me.bmscrollbar.Height - 4 - drawheight))
        Else
            drawtop = CInt(globals.alist.topitem / globals.alist.items.Count * (Me.bmscrollbar.Height - 4))
        End If

        ' Only called after touchedScrollHandle reported the handle, so the zero fallback is not
        ' expected.
        If e.Y >= drawtop And e.Y <= drawtop + drawheight Then
            'return the offset in pixels from the top of the scrollbar handle
            Return e.Y - drawtop
        End If

        Return 0

    End Function

    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim bm As New Bitmap(picQuit.Width, picQuit.Height)

        drawiconbutton(bm, buttonstate, globals.lang.keyrefs(1), MENUICONS_REDQUIT, True, globals.buttoncolouropt)

        menus.showimage(picQuit, bm)
    End Sub

    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim bm As New Bitmap(picHome.Width, picHome.Height)

        drawiconbutton(bm, buttonstate, globals.lang.keyrefs(35), MENUICONS_HOME, True, globals.buttoncolouropt)

        menus.showimage(picHome, bm)

    End Sub

    ''' <summary>
    ''' Scrolls the window by one row without moving the cursor. It returns True only if topitem
    ''' changed; at either end it returns False and skips the redraw.
    ''' </summary>
    Private Function cursorbutpressed(ByVal direction As String) As Boolean
        'this function simulates when the user presses the cursor button
        'and is called by both a touch and when you click and hold
        Dim rtnvalue As Boolean

        rtnvalue = False

        If direction = "up" Then
            If globals.alist.topitem > 0 Then
                globals.alist.topitem -= 1
                rtnvalue = True
            End If
        Else
            ' The last valid topitem is the count minus seven; with ten items, down stops at 3.
            If (globals.alist.topitem < (globals.alist.items.Count - 7)) Then
                globals.alist.topitem += 1
                rtnvalue = True
            End If
        End If

        If rtnvalue = True Then Me.drawListItems()
        Return rtnvalue

    End Function

    Private Sub picButScroll_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButUp.MouseDown, picButDown.MouseDown
        Dim temppic As PictureBox
        Dim direction As String
        temppic = CType(sender, PictureBox)
        ' The button's Tag string "up" picks the direction; any other tag scrolls down.
        direction = temppic.Tag.ToString

        If direction = "up" Then
            updateUp(2)
            ' Auto-repeat starts only if the first step moved, so a press at the top edge does not
            ' start a useless timer.
            If cursorbutpressed(direction) = True Then
                'when you have first pressed on the cursor, pause before repeat presses
                Me.timerUpHeld.Interval = 1000
                Me.timerUpHeld.Enabled = True

            End If
        Else
            updateDown(2)
            If cursorbutpressed(direction) = True Then
                'for a down button we call the same function for the initial up press
                Me.timerDownHeld.Interval = 1000
                Me.timerDownHeld.Enabled = True
            End If
        End If

    End Sub

    Private Sub picButScroll_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButUp.MouseUp, picButDown.MouseUp
        Dim temppic As PictureBox
        Dim direction As String
        temppic = CType(sender, PictureBox)
        direction = temppic.Tag.ToString

        ' Both repeat timers stop on any release, whichever button was pressed.
        Me.timerUpHeld.Enabled = False
        Me.timerDownHeld.Enabled = False

        If direction = "up" Then
            updateUp(1)
        Else
            updateDown(1)
        End If

    End Sub

    Public Sub arrangeListObjects()
        'arranges the listitem objects
        If globals.alist.items.Count > 7 Then
            Me.picButUp.Visible = True
            Me.picButDown.Visible = True
            Me.picScrollbar.Visible = True
        Else
            Me.picButUp.Visible = False
            Me.picButDown.Visible = False
            Me.picScrollbar.Visible = False
        End If


        Dim counter As Integer
        For counter = 0 To globals.alist.items.Count - 1
            returnpicMenu(counter).Visible = True
            If globals.alist.items.Count > 7 Then
                ' Rows are narrower when the scroll buttons and scrollbar are shown beside them.
                returnpicMenu(counter).Width = 366
            Else
                returnpicMenu(counter).Width = 448
            End If
            ' Loop indexes of seven or more all map to picList6 and allocate no bitmap. Old
            ' bitmaps are disposed so repeated calls replace rather than add.
            If counter < 7 Then
                If Me.bmListItems(counter) IsNot Nothing Then Me.bmListItems(counter).Dispose()
                ' Sized after the width was set for row 0 in this same pass, so the bitmaps match
                ' the new row width.
                Me.bmListItems(counter) = New Bitmap(Me.picList0.Width, Me.picList0.Height)
            End If
        Next

        ' Hides rows with no item; the loop is empty when there are seven or more items.
        For counter = globals.alist.items.Count To 6
            returnpicMenu(counter).Visible = False
        Next

    End Sub

    Private Sub picScrollbar_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseDown
        Dim whatpressed As areatouched

        whatpressed = touchedScrollHandle(e)
        ' Pressing the handle starts a drag and records the grab offset used by MouseMove.
        If whatpressed = areatouched.handle Then
            updateScrollbar(2)
            scrolldrag = True
            scrolldragholdpos = touchedScrollHoldPos(e)
        ElseIf whatpressed = areatouched.abovehandle Or whatpressed = areatouched.belowhandle Then
            If whatpressed = areatouched.abovehandle Then
                ' Pressing the track away from the handle pages by seven rows, clamped to 0 and to
                ' the count minus seven.
                globals.alist.topitem -= 7
                If globals.alist.topitem < 0 Then globals.alist.topitem = 0
            Else
                globals.alist.topitem += 7
                If globals.alist.topitem > globals.alist.items.Count - 7 Then globals.alist.topitem = globals.alist.items.Count - 7
            End If
            Me.drawListItems()
            ' Refresh repaints at once rather than waiting for the message loop, so the change
            ' shows while the finger is still down.
            Me.picScrollbar.Refresh()
            Me.picList0.Refresh()
            Me.picList1.Refresh()
            Me.picList2.Refresh()
            Me.picList3.Refresh()
            Me.picList4.Refresh()
            Me.picList5.Refresh()
            Me.picList6.Refresh()

        End If
    End Sub

    Private Sub picScrollbar_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseMove
        Dim diff As Integer
        Dim drawheight As Integer
        Dim ratio As Single

        If scrolldrag Then
            ' diff is where the handle's top should be. With 14 items on a 404-pixel bar, the free
            ' track is 200 pixels, so diff 100 gives 100 × 7 / 200 = 3.5, which CInt rounds to 4.
            diff = e.Y - scrolldragholdpos
            ratio = 7 / globals.alist.items.Count
            drawheight = CInt(ratio * (Me.bmscrollbar.Height - 4))
            If drawheight < Me.bmscrollbar.Width - 4 Then drawheight = Me.bmscrollbar.Width - 4
            globals.alist.topitem = CInt((diff * (globals.alist.items.Count - 7) / (Me.bmscrollbar.Height - drawheight - 4)))
            ' Only the lower bound is clamped here; drawListItems caps topitem at the count minus
            ' seven.
            If globals.alist.topitem < 0 Then globals.alist.topitem = 0
            Me.drawListItems()
            Me.picScrollbar.Refresh()
            Me.picList0.Refresh()
            Me.picList1.Refresh()
            Me.picList2.Refresh()
            Me.picList3.Refresh()
            Me.picList4.Refresh()
            Me.picList5.Refresh()
            Me.picList6.Refresh()
        End If

    End Sub

    Private Sub picScrollbar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseUp
        updateScrollbar(1)
        globals.menus.kickIdleExit(Me.timerIdleExit)    'for FR37 idle exit
        ' Ends any drag; later moves over the bar no longer scroll.
        scrolldrag = False
    End Sub

    Private Sub timerButtonHeld_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerButtonHeld.Tick
        Me.timerButtonHeld.Enabled = False  'so you don't get continual ticks
        ' Reports a long press; globals.alist.curpos already holds the pressed or Enter item.
        globals.alist.action = classalist.actionresult.held
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub timerUpHeld_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpHeld.Tick
        cursorbutpressed("up")
        ' The first tick comes after the 1000 ms set on press; later ticks repeat every 200 ms.
        Me.timerUpHeld.Interval = 200
    End Sub

    Private Sub timerDownHeld_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerDownHeld.Tick
        cursorbutpressed("down")
        Me.timerDownHeld.Interval = 200
    End Sub

    Private Sub timerIdleExit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick  'for FR 37
        ' Closes through the home path, so the caller sees a quit with the homepress flag set;
        ' picHome_MouseUp ignores its arguments, so Nothing is passed.
        globals.menus.actionIdleExit(Me.timerIdleExit)
        Me.picHome_MouseUp(Nothing, Nothing)
    End Sub


    Private Sub updateUp(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picButUp.Width, picButUp.Height)
        ' Redrawn into a new bitmap on every call, with no caption.
        drawiconbutton(bm, buttonstate, "", MENUICONS_UP, True, buttoncolouropt)
        picButUp.Image = bm
    End Sub

    Private Sub updateDown(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picButDown.Width, picButDown.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_DOWN, True, buttoncolouropt)
        picButDown.Image = bm
    End Sub

    ''' <summary>
    ''' Seven rows show at a time.
    ''' </summary>
    Private Sub updateScrollbar(ByVal buttonstate As Integer)
        ' Draws into the shared bmscrollbar, whose size the touch and drag code also use to place
        ' the handle.
        drawscrollbar(bmscrollbar, buttonstate, globals.alist.topitem, globals.alist.items.Count, 7)
        ' A copy: Closing disposes bmscrollbar while the box may still be painted.
        picScrollbar.Image = New Bitmap(bmscrollbar)
    End Sub
End Class
