' Runs a list picker over the shared alist object, showing at most six rows at a time with an
' optional scrollbar, one or two option buttons, Quit and Home. Each outcome is reported by
' setting alist.action, and where relevant alist.curpos, then setting DialogResult to OK. Load
' checks alist.curpos and topitem, sizes the controls in arrangeListObjects, and only then draws,
' because that step creates the row bitmaps. Keys, row touches, arrow buttons and scrollbar all
' change the same topitem and cursor values and repaint through drawListItems, which clamps
' topitem first. Timers turn long presses into a held result or auto-repeat, redraw the header and
' time the form out as a Home press.
Imports ADP600.globals

Public Class frm_UIListOptDialog

    Private Const NOOFLISTITEMS = 6 'the number of list items visible in the display at any time
    ''' <summary>
    ''' Declared with an upper bound of 6, so there are seven slots; arrangeListObjects fills slots
    ''' 0 to 5 and each one is the image of the matching picList box.
    ''' </summary>
    Private bmListItems(6) As Bitmap
    Private headerbitmap As New Bitmap(480, 78)
    Private bmquit As Bitmap
    Private bmhome As Bitmap
    Private bmup As Bitmap
    Private bmdown As Bitmap
    Private bmscrollbar As Bitmap
    ''' <summary>
    ''' Each one-second tick redraws the header with alist.title for as long as the form is open.
    ''' </summary>
    Private WithEvents timerUpdateHeader As New Timer
    ''' <summary>
    ''' One-shot timer: when it fires the current press becomes a held action and the form closes.
    ''' </summary>
    Private WithEvents timerButtonHeld As New Timer
    ''' <summary>
    ''' Auto-repeat for the up arrow: the first tick comes after 1000 ms and later ticks every 200
    ''' ms until the button is released.
    ''' </summary>
    Private WithEvents timerUpHeld As New Timer
    Private WithEvents timerDownHeld As New Timer
    Private WithEvents timerIdleExit As New Timer
    ''' <summary>
    ''' Index of the last visible row, min(items, 6) - 1; it is -1 for an empty list, so the row
    ''' loop in drawListItems draws nothing.
    ''' </summary>
    Private lastlistitem As Integer
    ''' <summary>
    ''' Highlighted cursor position as an absolute item index, kept apart from alist.curpos;
    ''' keyboard moves change only this until Enter or a digit key copies it across.
    ''' </summary>
    Private curpos As Integer 'tracks the row too!
    ''' <summary>
    ''' Set by a row MouseDown so that the matching MouseUp only acts on a press that began on a
    ''' row.
    ''' </summary>
    Private itemisdown As Boolean = False
    Private scrolldrag As Boolean = False
    ''' <summary>
    ''' Vertical offset in pixels from the top of the scroll handle to the point where it was
    ''' grabbed, so dragging moves the handle without it jumping to the pointer.
    ''' </summary>
    Private scrolldragholdpos As Integer

    ''' <summary>
    ''' Result of hit-testing a press on the scrollbar against the current handle position.
    ''' </summary>
    Private Enum Areatouched
        nowhere
        abovehandle
        handle
        belowhandle
    End Enum

    ''' <summary>
    ''' Stops the timers that could still tick and then frees the button bitmaps made in Load. This
    ''' only runs if Load completed, since these bitmaps are created there.
    ''' </summary>
    Private Sub frm_UIListOptDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        timerUpdateHeader.Enabled = False
        timerIdleExit.Enabled = False

        bmscrollbar.Dispose()
        bmquit.Dispose()
        bmhome.Dispose()
        bmup.Dispose()
        bmdown.Dispose()

    End Sub


    ''' <summary>
    ''' Key presses act like presses on the on-screen controls. Escape presses Quit, or Home with
    ''' Shift. Enter and the digit keys start the 2-second hold timer, and the matching KeyUp either
    ''' stops it and selects or lets it fire as a held action. Up and Down are handled on KeyUp
    ''' instead.
    ''' </summary>
    Private Sub frm_UIListOptDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Dim fakemouseargs As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        Dim findkey As Integer

        ' Any key press turns on the cursor highlight that drawListItems paints on the curpos row.
        showcursor = True
        menus.kickIdleExit(timerIdleExit)

        Select Case e.KeyCode
            Case Keys.Escape
                If e.Shift Then
                    Call picHome_MouseDown(sender, fakemouseargs)
                Else
                    Call picQuit_MouseDown(sender, fakemouseargs)
                End If
            Case Keys.Enter
                ' The cursor is committed here so that a hold timeout reports the highlighted
                ' item.
                alist.curpos = curpos
                Call drawListItems()
                timerButtonHeld.Interval = 2000
                timerButtonHeld.Enabled = True
            Case Keys.D0 To Keys.D9
                ' Maps the number keys to the on-screen row labels. D1 gives 0 and D9 gives 8,
                ' while D0 gives -1 and is remapped to 9, matching the label 0 that drawListItems
                ' shows for the tenth item.
                findkey = e.KeyCode - Keys.D1
                If findkey = -1 Then findkey = 9
                If findkey < alist.items.Count Then
                    curpos = findkey
                    alist.curpos = curpos
                    ' Scrolls so the chosen item is in view. For example, with topitem 0, pressing
                    ' 9 (index 8) sets topitem to 8 - 6 + 1 = 3, showing items 3 to 8.
                    If alist.curpos < alist.topitem Then
                        alist.topitem = alist.curpos
                    ElseIf alist.curpos >= alist.topitem + 6 Then
                        alist.topitem = alist.curpos - 6 + 1
                    End If
                    timerButtonHeld.Interval = 2000
                    timerButtonHeld.Enabled = True
                    Call drawListItems()
                End If
            Case Else
                ' do nothing
        End Select

        ' An option key is matched by comparing the key code with the character code of the first
        ' character of optAkey; the same check runs for optBkey below.
        If Not alist.optAkey = "" Then
            If e.KeyCode = Asc(alist.optAkey) Then
                Call picOptA_MouseDown(Nothing, Nothing)
            End If
        End If

        If Not alist.optBkey = "" Then
            If e.KeyCode = Asc(alist.optBkey) Then
                Call picOptB_MouseDown(Nothing, Nothing)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Completes what KeyDown began. Releasing Enter or a valid digit key stops the hold timer and
    ''' reports a selection, releasing Escape quits, and the cursor moves only on release of Up or
    ''' Down.
    ''' </summary>
    Private Sub frm_UIListOptDialog_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim fakemouseargs As New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0)
        Dim findkey As Integer

        menus.kickIdleExit(timerIdleExit)


        Select Case e.KeyCode
            Case Keys.Escape
                timerButtonHeld.Enabled = False
                If e.Shift Then
                    Call picHome_MouseUp(sender, fakemouseargs)
                Else
                    Call picQuit_MouseUp(sender, fakemouseargs)
                End If
            Case Keys.Enter
                timerButtonHeld.Enabled = False
                alist.action = classalist.actionresult.selected
                ' An empty list still closes with a selection, but curpos -1 marks that no item
                ' was picked.
                If alist.items.Count = 0 Then
                    alist.curpos = -1
                End If
                Me.DialogResult = DialogResult.OK
            Case Keys.Up
                ' Up from the first entry wraps to the last one, with topitem set so the last six
                ' entries show. For example, 10 items gives curpos 9 and topitem 4.
                If curpos > 0 Then
                    curpos = curpos - 1
                Else
                    curpos = alist.items.Count - 1
                    If alist.items.Count <= 6 Then
                        alist.topitem = 0
                    Else
                        alist.topitem = alist.items.Count - 6
                    End If
                End If
                ' The same keep-in-view rule as elsewhere: topitem is moved only when curpos has
                ' left the window of six rows that starts at topitem.
                If curpos < alist.topitem Then
                    alist.topitem = curpos
                ElseIf curpos >= alist.topitem + 6 Then
                    alist.topitem = curpos - 6 + 1
                End If
                Call drawListItems()
            Case Keys.Down
                If curpos < alist.items.Count - 1 Then
                    curpos = (curpos + 1)
                Else
                    ' Down from the last entry wraps to the top. Otherwise the cursor moves by
                    ' one, and topitem is moved as needed to keep it in view.
                    curpos = 0
                    alist.topitem = 0
                End If
                If curpos < alist.topitem Then
                    alist.topitem = curpos
                ElseIf curpos >= alist.topitem + 6 Then
                    alist.topitem = curpos - 6 + 1
                End If
                Call drawListItems()
            Case Keys.D0 To Keys.D9
                timerButtonHeld.Enabled = False
                findkey = e.KeyCode - Keys.D1
                If findkey = -1 Then findkey = 9
                ' The item index comes from the same key mapping as KeyDown. Only a digit within
                ' the list closes the form, and alist.curpos was already set on KeyDown.
                If findkey < alist.items.Count Then
                    alist.action = classalist.actionresult.selected
                    Me.DialogResult = DialogResult.OK
                End If
            Case Else
                'do nothing
        End Select

        If Not alist.optAkey = "" Then
            If e.KeyCode = Asc(alist.optAkey) Then
                Call picOptA_MouseUp(Nothing, Nothing)
            End If
        End If

        If Not alist.optBkey = "" Then
            If e.KeyCode = Asc(alist.optBkey) Then
                Call picOptB_MouseUp(Nothing, Nothing)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Order matters here. The bounds are fixed first, the bitmaps exist before arrangeListObjects
    ''' and drawListItems use them, and the buttons are drawn in their normal state (1) before the
    ''' timers start.
    ''' </summary>
    Private Sub frm_UIListOptDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = mainbackcolour
        picSeparator.BackColor = separatorcolor

        ' For example, 4 items gives lastlistitem 3, and 20 items gives 5.
        If alist.items.Count < 6 Then
            lastlistitem = alist.items.Count - 1
        Else
            lastlistitem = 5
        End If

        ' make sure alist.curpos if valid, i.e. not out of bounds
        If alist.curpos >= alist.items.Count Or alist.curpos < 0 Then
            alist.curpos = 0
        End If

        ' bring current item into view (note this may not be the case on first display!)
        If alist.curpos < alist.topitem Then
            alist.topitem = alist.curpos
        ElseIf alist.curpos >= alist.topitem + 6 Then
            alist.topitem = alist.curpos - 6 + 1
        End If

        ' The scrollbar, Quit and Home bitmaps take the size of their picture boxes as laid out,
        ' while the arrow bitmaps use a fixed 76 by 76.
        bmscrollbar = New Bitmap(picScrollbar.Width, picScrollbar.Height)
        bmquit = New Bitmap(picQuit.Width, picQuit.Height)
        bmhome = New Bitmap(picHome.Width, picHome.Height)

        bmup = New Bitmap(76, 76)
        bmdown = New Bitmap(76, 76)

        curpos = alist.curpos
        itemisdown = False

        Call arrangeListObjects()
        Call drawListItems()

        Call updateOptA(1, picOptA)
        Call updateOptB(1, picOptB)
        Call updateQuit(1, picQuit)
        Call updateHome(1, picHome)
        Call updateUp(1)
        Call updateDown(1)

        ' update header
        Call timerUpdateHeader_Tick(sender, e)
        timerUpdateHeader.Interval = 1000
        timerUpdateHeader.Enabled = True

        ' Starts the idle timeout; the key and mouse handlers call kickIdleExit on this timer, and
        ' when it ticks the form exits as if Home were pressed.
        menus.setupIdleExit(timerIdleExit, 0)

    End Sub


    ''' <summary>
    ''' Repaints every visible row from alist.items starting at topitem, and the scrollbar when
    ''' there are more than six items. The row state is 2 (highlighted) only for the curpos row when
    ''' showcursor is on, and 1 otherwise.
    ''' </summary>
    Private Sub drawListItems()

        Dim curstate As Integer ' 1 = normal, 2 = selected
        Dim curfont As Font

        curfont = ftmenuvalue
        If alist.fontbutton Then curfont = ftmenubutton

        ' Clamps topitem to the range 0 to count - 6 before indexing, so the loop never reads past
        ' the end. For example, 8 items with topitem 5 is pulled back to 2.
        If alist.items.Count <= 6 Then 'just in case items were deleted off the end of the list after it was last displayed
            alist.topitem = 0
        ElseIf alist.topitem > alist.items.Count - 6 Then
            alist.topitem = alist.items.Count - 6
        End If

        If alist.topitem < 0 Then alist.topitem = 0 'just in case!

        For i As Integer = 0 To lastlistitem

            Dim curitem As classalist.classitem = alist.items(alist.topitem + i)

            If showcursor And i + alist.topitem = curpos Then
                curstate = 2
            Else
                curstate = 1
            End If

            ' Row labels are 1-based absolute positions, and the tenth item is shown as 0 to match
            ' the 0 key. Items past the tenth keep their full number.
            Dim val As Integer = i + 1 + alist.topitem
            If val = 10 Then ' wraparound so first item is always 1
                val = 0
            End If

            ' When showprevcurpos is set, the row at the committed alist.curpos is drawn with icon
            ' code &H12S in place of its own icon, which sets it apart from curpos, the moving
            ' cursor.
            If alist.showprevcurpos Then
                If i + alist.topitem = alist.curpos Then
                    Call drawmenuiconbutton(bmListItems(i), &H12S, curitem.colour, curstate, curitem.value, val, curfont, 20, curitem.idbitmap)
                Else
                    Call drawmenuiconbutton(bmListItems(i), curitem.icon, curitem.colour, curstate, curitem.value, val, curfont, 20, curitem.idbitmap)
                End If
            Else
                Call drawmenuiconbutton(bmListItems(i), curitem.icon, curitem.colour, curstate, curitem.value, val, curfont, 20, curitem.idbitmap)
            End If
            returnpicMenu(i).Image = bmListItems(i)
            returnpicMenu(i).Tag = i ' required to permit the lookup of which menu item is in which array element involved in this item
        Next

        If alist.items.Count > 6 Then
            If scrolldrag Then
                ' State 2 draws the scrollbar as pressed while the handle is being dragged.
                Call updateScrollbar(2)
            Else
                Call updateScrollbar(1)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Pressing only draws the Quit button in the pressed state (2); the action happens on release.
    ''' </summary>
    Private Sub picQuit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseDown
        updateQuit(2, picQuit)
    End Sub


    Private Sub picQuit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQuit.MouseUp
        alist.action = classalist.actionresult.quit
        Me.DialogResult = DialogResult.OK
    End Sub


    Private Sub picHome_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseDown
        updateHome(2, picHome)
    End Sub


    ''' <summary>
    ''' Same as Quit, but it also ORs the home-press flag into menus.quittomeasurementdisplay so any
    ''' other bits already set are kept.
    ''' </summary>
    Private Sub picHome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHome.MouseUp
        alist.action = classalist.actionresult.quit
        menus.quittomeasurementdisplay = menus.quittomeasurementdisplay Or classmenu.enumquittomeasdisplay.homepress
        Me.DialogResult = DialogResult.OK
    End Sub


    ''' <summary>
    ''' Pressing a row works out its item as Tag + topitem, makes it the committed alist.curpos and
    ''' repaints it as pressed. When allowhold is set it also arms the 1-second hold timer, so
    ''' holding the row reports a held action in place of a selection.
    ''' </summary>
    Private Sub picMenu_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picList5.MouseDown, picList4.MouseDown, picList3.MouseDown, picList2.MouseDown, picList1.MouseDown, picList0.MouseDown


        Dim index As Integer ' which array element is referenced
        Dim curfont As Font

        Dim pic As PictureBox = CType(sender, PictureBox)
        ' Tag holds the row number 0 to 5 set in drawListItems, not an item index.
        index = CInt(pic.Tag)
        curfont = ftmenuvalue
        If alist.fontbutton Then curfont = ftmenubutton

        itemisdown = True
        menus.kickIdleExit(timerIdleExit)


        If index < alist.items.Count Then

            ' When the previous committed item is on screen, its row is repainted in the normal
            ' state (1) with icon code 17, and then curpos is moved to the pressed row.
            If alist.showprevcurpos Then
                If alist.curpos >= alist.topitem And alist.curpos < alist.topitem + 6 Then 'see if the screen can show the cursor item
                    Dim tempitem As classalist.classitem = alist.items(alist.curpos)
                    drawmenuiconbutton(bmListItems(alist.curpos - alist.topitem), 17, tempitem.colour, 1, tempitem.value, alist.curpos + 1, curfont, 20, tempitem.idbitmap)
                    returnpicMenu(alist.curpos - alist.topitem).Image = bmListItems(alist.curpos - alist.topitem)
                    returnpicMenu(alist.curpos - alist.topitem).Refresh()
                End If
            End If
            alist.curpos = index + alist.topitem ' this normally works except when an entry is put on the top and exceeds the allowable number of 6 screen entries -eek

            Dim curitem As classalist.classitem = CType(alist.items(alist.curpos), classalist.classitem)
            ' Items whose icon is 17 or 18 are the ones drawn with a previous-position marker; the
            ' pressed row is redrawn with code &H12S so it takes the marker.
            If (curitem.icon = 17 Or curitem.icon = 18) And alist.showprevcurpos Then
                Call drawmenuiconbutton(bmListItems(index), &H12S, curitem.colour, 2, curitem.value, index + 1 + alist.topitem, curfont, 20, curitem.idbitmap)
            Else
                Call drawmenuiconbutton(bmListItems(index), curitem.icon, curitem.colour, 2, curitem.value, index + 1 + alist.topitem, curfont, 20, curitem.idbitmap)
            End If
            returnpicMenu(index).Image = bmListItems(index)
            ' Refresh paints the pressed look right away, since the handler then returns with the
            ' button still held.
            returnpicMenu(index).Refresh()

            timerButtonHeld.Interval = 1000 ' confirmation is required after holding it down, usually
            If alist.allowhold Then
                timerButtonHeld.Enabled = True
            End If

        End If
    End Sub


    ''' <summary>
    ''' Releasing a row that was pressed on this form stops the hold timer, redraws the row in the
    ''' normal state and closes with a selection of the item at Tag + topitem.
    ''' </summary>
    Private Sub picMenu_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picList5.MouseUp, picList4.MouseUp, picList3.MouseUp, picList2.MouseUp, picList1.MouseUp, picList0.MouseUp

        Dim index As Integer ' which array element is referenced
        Dim curfont As Font

        Dim pic As PictureBox = CType(sender, PictureBox)
        index = CInt(pic.Tag)
        curfont = ftmenuvalue
        If alist.fontbutton Then curfont = ftmenubutton

        If itemisdown Then
            timerButtonHeld.Enabled = False
            If index < alist.items.Count Then
                Dim curitem As classalist.classitem = alist.items(index + alist.topitem)
                ' Marker icons are redrawn by position: &H12S if this row is the committed
                ' alist.curpos, otherwise 17.
                If curitem.icon = 17 Or curitem.icon = &H12S Then
                    If alist.curpos = index + alist.topitem Then
                        Call drawmenuiconbutton(bmListItems(index), &H12S, curitem.colour, 1, curitem.value, index + 1 + alist.topitem, curfont, 20, curitem.idbitmap)
                    Else
                        Call drawmenuiconbutton(bmListItems(index), 17, curitem.colour, 1, curitem.value, index + 1 + alist.topitem, curfont, 20, curitem.idbitmap)
                    End If
                Else
                    Call drawmenuiconbutton(bmListItems(index), curitem.icon, curitem.colour, 1, curitem.value, index + 1 + alist.topitem, curfont, 20, curitem.idbitmap)
                End If
                returnpicMenu(index).Image = bmListItems(index)
                alist.action = classalist.actionresult.selected
                alist.curpos = index + alist.topitem
                Me.DialogResult = DialogResult.OK
            End If
            itemisdown = False
        End If
        ' The idle timeout is kicked only when no selection was made.
        If Not alist.action = classalist.actionresult.selected Then ' as is done at the end of an initial hold period, unlikely to be a real problem but just in case
            menus.kickIdleExit(timerIdleExit)
        End If
    End Sub


    ''' <summary>This function is passed a list index and returns the mapped array element - these arrays 
    ''' hold the picture buttons, the bitmaps and the menu item definitions.</summary>
    ''' <param name="index">Index into the current 6-item display</param>
    ''' <returns>Picture box corresponding to the specified item's displayed location.</returns>
    Private Function returnpicMenu(ByVal index As Integer) As PictureBox
        ' Any index other than 0 to 4, including negative numbers and values above 5, gives
        ' picList5.
        Select Case index
            Case 0 : Return picList0
            Case 1 : Return picList1
            Case 2 : Return picList2
            Case 3 : Return picList3
            Case 4 : Return picList4
            Case Else : Return picList5
        End Select
    End Function


    ''' <summary>
    ''' Redraws the header bitmap and puts it on picHeader again on every tick.
    ''' </summary>
    Private Sub timerUpdateHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpdateHeader.Tick
        Call colourandconnect.drawHeader(headerbitmap, alist.title, False, False)
        picHeader.Image = headerbitmap
    End Sub


    ''' <summary>
    ''' The handle's length is 6 / count of the track (bitmap height minus a 4-pixel margin), but
    ''' never less than width minus 4. For example, 12 items on a 204-pixel bar gives a 100-pixel
    ''' handle; with topitem 3 its top is 3 / 12 * 200 = 50. A press at Y 160 then counts as below
    ''' the handle, and one at Y 30 as above it.
    ''' </summary>
    Private Function touchedScrollHandle(ByVal e As MouseEventArgs) As Areatouched
        Dim handlelength, handletop, handlebottom As Integer

        Dim ratio As Single = 6 / alist.items.Count

        handlelength = ratio * (bmscrollbar.Height - 4)
        If handlelength < bmscrollbar.Width - 4 Then
            handlelength = bmscrollbar.Width - 4
            ' When the length is raised to the minimum, topitem / (count - 6) is mapped onto the
            ' track that remains, so the last topitem puts the handle at the bottom.
            handletop = (alist.topitem / (alist.items.Count - 6)) * (bmscrollbar.Height - 4 - handlelength)
        Else
            handletop = (alist.topitem / alist.items.Count) * (bmscrollbar.Height - 4)
        End If
        handlebottom = handletop + 2

        If e.Y >= handletop And e.Y <= handletop + handlelength Then
            Return Areatouched.handle
        ElseIf e.Y > handletop Then
            Return Areatouched.belowhandle
        ElseIf e.Y < handletop + handlelength Then
            Return Areatouched.abovehandle
        Else
            Return Areatouched.nowhere
        End If

    End Function


    ''' <summary>
    ''' Repeats the handle geometry from touchedScrollHandle and returns how far into the handle the
    ''' press landed, such as 20 for a press at Y 70 on a handle whose top is 50. It is only called
    ''' once that hit test has returned handle.
    ''' </summary>
    Private Function touchedScrollHoldPos(ByVal e As MouseEventArgs) As Integer
        Dim handlelength, handletop, handlebottom As Integer

        Dim ratio As Single = 6 / alist.items.Count

        handlelength = ratio * (bmscrollbar.Height - 4)
        If handlelength < bmscrollbar.Width - 4 Then
            handlelength = bmscrollbar.Width - 4
            handletop = (alist.topitem / (alist.items.Count - 6)) * (bmscrollbar.Height - 4 - handlelength)
        Else
            handletop = (alist.topitem / alist.items.Count) * (bmscrollbar.Height - 4)
        End If
        handlebottom = handletop + 2

        If e.Y >= handletop And e.Y <= handletop + handlelength Then
            Return e.Y - handletop
        End If

    End Function


    ''' <summary>
    ''' A new bitmap is drawn each time, in the given state (1 normal, 2 pressed), and passed to
    ''' menus.showimage.
    ''' </summary>
    Private Sub updateQuit(ByVal buttonstate As Integer, ByVal picQuit As PictureBox)
        Dim buttonbitmap As New Bitmap(picQuit.Width, picQuit.Height)
        drawiconbutton(buttonbitmap, buttonstate, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        menus.showimage(picQuit, buttonbitmap)
    End Sub


    Private Sub updateHome(ByVal buttonstate As Integer, ByVal picHome As PictureBox)
        Dim buttonbitmap As New Bitmap(picHome.Width, picHome.Height)
        drawiconbutton(buttonbitmap, buttonstate, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        menus.showimage(picHome, buttonbitmap)
    End Sub


    ''' <summary>
    ''' The label is the option key followed by a full stop when optAkey is set. A disabled option
    ''' is always drawn in state 0 whatever state is asked for.
    ''' </summary>
    Private Sub updateOptA(ByVal buttonstate As Integer, ByVal pic As PictureBox)
        Dim buttonbitmap As New Bitmap(pic.Width, pic.Height)

        Dim tempstring As String = ""
        If alist.optAkey <> "" Then tempstring = alist.optAkey & "."

        If alist.optAenabled Then
            drawmenuiconbutton(buttonbitmap, alist.optAicon, buttoncolouropt, buttonstate, alist.optAtext, tempstring, ftmenuvalue, 20)
        Else
            drawmenuiconbutton(buttonbitmap, alist.optAicon, buttoncolouropt, 0, alist.optAtext, tempstring, ftmenuvalue, 20)
        End If

        menus.showimage(pic, buttonbitmap)
    End Sub


    Private Sub updateOptB(ByVal buttonstate As Integer, ByVal pic As PictureBox)
        ' With no text for option B nothing is drawn; arrangeListObjects has already hidden the
        ' box in that case.
        If alist.optBtext = "" Then Exit Sub

        Dim buttonbitmap As New Bitmap(pic.Width, pic.Height)

        Dim tempstring As String = ""
        If alist.optBkey <> "" Then tempstring = alist.optBkey & "."

        If alist.optBenabled Then
            drawmenuiconbutton(buttonbitmap, alist.optBicon, buttoncolouropt, buttonstate, alist.optBtext, tempstring, ftmenuvalue, 20)
        Else
            drawmenuiconbutton(buttonbitmap, alist.optBicon, buttoncolouropt, 0, alist.optBtext, tempstring, ftmenuvalue, 20)
        End If

        menus.showimage(pic, buttonbitmap)
    End Sub


    ''' <summary>Assesses whether the list can move up or down in action. It will move then returns true, else does nothing as at top or bottom of list
    ''' and returns false.</summary>
    ''' <param name="direction">The direction to move if possible - either "up" or "down" required for action.</param>
    ''' <returns>True if it is actually possible to move, false if it could not move.</returns>
    ''' <remarks>This function actually allows the list to move if possible before returning true. Otherwise
    ''' it just returns false.</remarks>
    Private Function cursorbutpressed(ByVal direction As String) As Boolean
        Dim canscroll As Boolean = False
        If direction = "up" Then
            If alist.topitem > 0 Then
                alist.topitem = alist.topitem - 1
                canscroll = True
            End If
        Else
            If alist.topitem < alist.items.Count - 6 Then
                alist.topitem = alist.topitem + 1
                canscroll = True
            End If
        End If
        If canscroll Then drawListItems()
        Return canscroll
    End Function


    Private Sub picButScroll_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButUp.MouseDown, picButDown.MouseDown
        Dim pic As PictureBox = CType(sender, PictureBox)
        ' The arrow boxes are told apart by their Tag text. The first step happens at once, and
        ' the repeat timer is started only if that step moved the list.
        If pic.Tag.ToString = "up" Then
            Call updateUp(2)
            If cursorbutpressed("up") Then
                timerUpHeld.Interval = 1000
                timerUpHeld.Enabled = True
            End If
        Else
            Call updateDown(2)
            If cursorbutpressed("down") Then
                timerDownHeld.Interval = 1000
                timerDownHeld.Enabled = True
            End If
        End If
    End Sub

    Private Sub picButScroll_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picButDown.MouseUp, picButUp.MouseUp
        Dim pic As PictureBox = CType(sender, PictureBox)
        ' Both repeat timers are stopped whichever arrow is released.
        timerUpHeld.Enabled = False
        timerDownHeld.Enabled = False
        If pic.Tag.ToString = "up" Then
            Call updateUp(1)
        Else
            Call updateDown(1)
        End If
    End Sub


    ''' <summary>
    ''' Lays out the controls for the current item count. The scrollbar and arrows appear only above
    ''' six items, and then the rows narrow from 448 to 366 pixels. Option A fills the width alone
    ''' or shares it with B at 216 each. The bitmap for each visible row is recreated at the row
    ''' size.
    ''' </summary>
    Public Sub arrangeListObjects()
        Dim numitems As Integer

        Dim scrollbarvisible As Boolean = alist.items.Count > 6
        picButUp.Visible = scrollbarvisible
        picButDown.Visible = scrollbarvisible
        picScrollbar.Visible = scrollbarvisible

        If alist.optBtext = "" Then
            picOptA.Width = 448
            picOptB.Visible = False
        Else
            picOptA.Width = 216
            picOptB.Width = 216
            picOptB.Visible = True
        End If

        ' Above six items the loop goes past row 5, and returnpicMenu sends those indexes to
        ' picList5 again. Bitmaps are only made for indexes below 6.
        For numitems = 0 To alist.items.Count - 1
            returnpicMenu(numitems).Visible = True
            If scrollbarvisible Then
                returnpicMenu(numitems).Width = 366
            Else
                returnpicMenu(numitems).Width = 448
            End If
            If numitems < 6 Then
                If bmListItems(numitems) IsNot Nothing Then bmListItems(numitems).Dispose()
                bmListItems(numitems) = New Bitmap(picList0.Width, picList0.Height)
            End If
        Next

        ' Hides unused rows. The loop does not run when there are six or more items.
        For numitems = alist.items.Count To 5
            returnpicMenu(numitems).Visible = False
        Next

    End Sub


    ''' <summary>
    ''' A press on the handle starts a drag. A press above or below it pages by six items, clamped
    ''' to 0 and count - 6. The explicit Refresh calls repaint at once while the pointer is still
    ''' down.
    ''' </summary>
    Private Sub picScrollbar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseDown

        Dim hit As Areatouched = touchedScrollHandle(e)

        If hit = Areatouched.handle Then
            Call updateScrollbar(2)
            scrolldrag = True
            scrolldragholdpos = touchedScrollHoldPos(e)
        ElseIf hit = Areatouched.abovehandle Or hit = Areatouched.belowhandle Then
            If hit = Areatouched.abovehandle Then
                alist.topitem -= 6
                If alist.topitem < 0 Then alist.topitem = 0
            Else
                alist.topitem += 6
                If alist.topitem > alist.items.Count - 6 Then alist.topitem = alist.items.Count - 6
            End If
            Call drawListItems()
            picScrollbar.Refresh()
            picList0.Refresh()
            picList1.Refresh()
            picList2.Refresh()
            picList3.Refresh()
            picList4.Refresh()
            picList5.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' While dragging, the handle top (pointer Y minus the grab offset) is mapped linearly onto 0
    ''' to count - 6. With 12 items, a 204-pixel bar, a 100-pixel handle and an offset of 20, a
    ''' pointer at Y 70 gives 50 * 6 / 100 = 3. Values below 0 are clamped here, and values above
    ''' count - 6 are clamped by drawListItems.
    ''' </summary>
    Private Sub picScrollbar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseMove
        If scrolldrag Then
            Dim handlelength As Integer
            Dim ptrmovement As Integer = e.Y - scrolldragholdpos
            Dim ratio As Single = 6 / alist.items.Count
            handlelength = ratio * (bmscrollbar.Height - 4)
            If handlelength < bmscrollbar.Width - 4 Then handlelength = bmscrollbar.Width - 4
            alist.topitem = (ptrmovement * (alist.items.Count - 6)) / (bmscrollbar.Height - handlelength - 4)
            If alist.topitem < 0 Then alist.topitem = 0
            Call drawListItems()
            picScrollbar.Refresh()
            picList0.Refresh()
            picList1.Refresh()
            picList2.Refresh()
            picList3.Refresh()
            picList4.Refresh()
            picList5.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' Ends any drag and redraws the bar in its normal state.
    ''' </summary>
    Private Sub picScrollbar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScrollbar.MouseUp
        Call updateScrollbar(1)
        menus.kickIdleExit(timerIdleExit)
        scrolldrag = False
    End Sub


    ''' <summary>
    ''' Fires once after a row, Enter or digit key has been held for the set interval, and reports a
    ''' held action in place of a selection.
    ''' </summary>
    Private Sub timerButtonHeld_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerButtonHeld.Tick
        timerButtonHeld.Enabled = False
        alist.action = classalist.actionresult.held
        Me.DialogResult = DialogResult.OK
    End Sub


    Private Sub picOptA_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picOptA.MouseDown
        ' A disabled option ignores the press and is not drawn as pressed.
        If alist.optAenabled Then updateOptA(2, picOptA)
    End Sub


    Private Sub picOptB_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picOptB.MouseDown
        If alist.optBtext <> "" And alist.optBenabled Then updateOptB(2, picOptB)
    End Sub


    Private Sub picOptA_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picOptA.MouseUp
        If alist.optAenabled Then
            alist.action = classalist.actionresult.optA
            Me.DialogResult = DialogResult.OK
        End If
    End Sub


    ''' <summary>
    ''' Option B acts only when it has text and is enabled, matching the check in its MouseDown.
    ''' </summary>
    Private Sub picOptB_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picOptB.MouseUp
        If alist.optBtext <> "" And alist.optBenabled Then
            alist.action = classalist.actionresult.optB
            Me.DialogResult = DialogResult.OK
        End If
    End Sub


    Private Sub timerUpHeld_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerUpHeld.Tick
        Call cursorbutpressed("up")
        ' After the first 1000 ms delay the interval drops so the list keeps stepping while the
        ' arrow is held. Each tick scrolls whether or not the list can still move.
        timerUpHeld.Interval = 200 ' 1/5s
    End Sub


    Private Sub timerDownHeld_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerDownHeld.Tick
        Call cursorbutpressed("down")
        timerDownHeld.Interval = 200 ' 1/5s
    End Sub


    Private Sub timerIdleExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerIdleExit.Tick
        menus.actionIdleExit(timerIdleExit) ' timer is disabled in this call
        ' An idle timeout leaves the form the same way as a Home press, including the home-press
        ' flag.
        Call picHome_MouseUp(Nothing, Nothing) 'quit the display in the normal way when it comes to idle quitting
    End Sub



    ''' <summary>
    ''' Redraws the up arrow in the given state (1 normal, 2 pressed) into a new bitmap.
    ''' </summary>
    Private Sub updateUp(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picButUp.Width, picButUp.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_UP, True, buttoncolouropt)
        picButUp.Image = bm
    End Sub

    Private Sub updateDown(ByVal buttonstate As Integer)
        Dim bm As New Bitmap(picButDown.Width, picButDown.Height)
        drawiconbutton(bm, buttonstate, "", MENUICONS_DOWN, True, buttoncolouropt)
        picButDown.Image = bm
    End Sub

    ''' <summary>
    ''' Six rows show at a time.
    ''' </summary>
    Private Sub updateScrollbar(ByVal buttonstate As Integer)
        ' The last argument is the number of visible rows, which sets the handle size as the hit
        ' tests above do.
        drawscrollbar(bmscrollbar, buttonstate, alist.topitem, alist.items.Count, 6)
        ' A copy: Closing disposes bmscrollbar while the box may still be painted.
        picScrollbar.Image = New Bitmap(bmscrollbar)
    End Sub
End Class
