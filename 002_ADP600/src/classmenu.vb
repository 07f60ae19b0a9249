''' <summary>
''' Holds one menu's state (title, item slots, item count, cursor row, first visible row, pending
''' action and an optional key sequence) and turns key presses, touches and timer ticks into changes
''' of that state. Most methods work through menus rather than Me; backupto and restorefrom copy
''' between two instances, and drawbuttons mixes both. A screen calls presetmenu to load items from
''' the lang tables, then drawbuttons to paint up to seven rows, starting at toppos, into picture
''' boxes tagged with their slot. Menu_KeyPress, Menu_Up, Menu_Down, buttonid and valuetouched move
''' curpos and toppos and leave their result in action. The idle-exit timer methods keep
''' quittomeasurementdisplay in step with the user's login settings.
''' </summary>
Public Class classmenu
    Public title As String
    ''' <summary>
    ''' Index into item of the highlighted row; drawbuttons draws this row in state 2 when
    ''' showcursor is set.
    ''' </summary>
    Public curpos As Integer
    ''' <summary>
    ''' Index of the item shown in the first picture box; the row tags set by drawbuttons are
    ''' offsets from it.
    ''' </summary>
    Public toppos As Integer
    Public action As menuaction
    ''' <summary>
    ''' Number of slots in use; presetmenu blanks the slots from count up to the end of item.
    ''' </summary>
    Public count As Integer
    ''' <summary>
    ''' Thirteen slots (0 to 12), but backupto and restorefrom copy only the first ten.
    ''' </summary>
    Public item(12) As structuremenuitem
    ''' <summary>
    ''' Key sequence that Menu_KeyPress matches character by character; an empty string turns the
    ''' matching off.
    ''' </summary>
    Public dma As String
    Public quittomeasurementdisplay As enumquittomeasdisplay = enumquittomeasdisplay.no
    ''' <summary>
    ''' Twelve reusable row bitmaps, created on the first drawbuttons call and replaced only when a
    ''' picture box changes size.
    ''' </summary>
    Public bmitems() As Bitmap = New Bitmap() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing}
    ''' <summary>
    ''' Kept across redraws and shared with showimage, which must not dispose them.
    ''' </summary>
    Public bmquit As Bitmap = Nothing
    Public bmhome As Bitmap = Nothing
    ''' <summary>
    ''' Each action is its own bit, so callers can test a single action with And, as togglesetting
    ''' and incrementsetting do with right.
    ''' </summary>
    Public Enum menuaction As Byte
        none = 0
        quit = 1
        selected = 2
        left = 4
        right = 8
        dma = 16
        up = 32
        down = 64
        showhelp = 128
    End Enum

    ''' <summary>
    ''' Reads the shared menus instance, not Me, at its current cursor row.
    ''' </summary>
    Public Function selecteditem() As structuremenuitem
        Return menus.item(menus.curpos)
    End Function

    ''' <summary>
    ''' Shows a newly drawn image (a button's, a chart's) in a picture box and releases the one it
    ''' replaces, unless that is bmquit or bmhome, which drawbuttons shares between every menu.
    ''' </summary>
    Public Sub showimage(ByVal pic As PictureBox, ByVal bm As Image)
        Dim oldimage As Image = pic.Image
        pic.Image = bm
        If oldimage IsNot Nothing AndAlso oldimage IsNot bmquit AndAlso oldimage IsNot bmhome Then oldimage.Dispose()
    End Sub

    Public Sub drawbuttons(ByRef picQuit As PictureBox, ByRef picHome As PictureBox, ByRef picMenuItems As List(Of PictureBox), Optional ByVal topitem As Integer = 0)
        Dim next_display_pos As Integer, i As Integer, finalpos As Integer, iconstate As Integer

        ' A Static local in an instance method lives once per classmenu object, so each instance
        ' allocates its bitmaps on its own first call.
        Static s_firstpass As Boolean = True

        If s_firstpass Then
            bmquit = New Bitmap(picQuit.Width, picQuit.Height)
            bmhome = New Bitmap(picHome.Width, picHome.Height)

            ' item has 13 elements, so Count - 2 is 11 and this fills all twelve bmitems, each
            ' sized to the first row's picture box.
            For i = 0 To menus.item.Count - 2
                bmitems(i) = New Bitmap(picMenuItems(0).Width, picMenuItems(0).Height)
            Next
            s_firstpass = False ' Might be more sensible to renew all bitmaps wherever these lines of code are called in the displays, but this'll do...
        Else
            ' Later calls redraw into the same bitmaps, creating new ones only when a picture box
            ' has been resized.
            If bmquit.Size <> picQuit.Size Then bmquit = New Bitmap(picQuit.Width, picQuit.Height)
            If bmhome.Size <> picHome.Size Then bmhome = New Bitmap(picHome.Width, picHome.Height)
            For i = 0 To picMenuItems.Count - 1
                If bmitems(i).Size <> picMenuItems(i).Size Then bmitems(i) = New Bitmap(picMenuItems(0).Width, picMenuItems(0).Height)
            Next
        End If
        ' Quit and home get tags -1 and -2 so that buttonid can tell them apart from the row
        ' slots, which are tagged 0 upward.
        drawiconbutton(bmquit, 1, lang.keyrefs(1), MENUICONS_REDQUIT, True, buttoncolouropt)
        picQuit.Image = bmquit
        picQuit.Tag = -1
        drawiconbutton(bmhome, 1, lang.keyrefs(35), MENUICONS_HOME, True, buttoncolouropt)
        picHome.Image = bmhome
        picHome.Tag = -2

        ' At most seven rows are drawn. With count 10 and topitem 3, slots 0 to 6 show items 3 to
        ' 9, labelled 4 to 10.
        finalpos = menus.count - 1
        If finalpos > 6 Then finalpos = 6
        For i = 0 To finalpos
            next_display_pos = i + topitem
            Dim b_button As Bitmap = bmitems(i)
            ' Flag bit 4 draws the row in icon state 0 and otherwise in state 1; the cursor row
            ' overrides both with state 2.
            If (menus.item(next_display_pos).flags And 4) <> 0 Then
                iconstate = 0
            Else
                iconstate = 1
            End If
            ' Flag bit 1 draws a value button showing name and value, and bit 2 is passed on as
            ' its boolean; other rows get an icon button.
            If (menus.item(next_display_pos).flags And 1) <> 0 Then
                ' value with button
                If showcursor And next_display_pos = menus.curpos Then
                    drawmenuvaluebutton(b_button, buttoncolouropt, 2, item(next_display_pos).name, item(next_display_pos).value, next_display_pos + 1, (menus.item(next_display_pos).flags And 2) <> 0)
                Else
                    drawmenuvaluebutton(b_button, buttoncolouropt, iconstate, item(next_display_pos).name, item(next_display_pos).value, next_display_pos + 1, (menus.item(next_display_pos).flags And 2) <> 0)
                End If
            Else
                If showcursor And next_display_pos = menus.curpos Then
                    ' highlighted for lrdu
                    drawmenuiconbutton(b_button, item(next_display_pos).icon, buttoncolouropt, 2, item(next_display_pos).name, next_display_pos + 1, ftmenubutton, 20, Nothing)
                Else
                    drawmenuiconbutton(b_button, item(next_display_pos).icon, buttoncolouropt, iconstate, item(next_display_pos).name, next_display_pos + 1, ftmenubutton, 20, Nothing)
                End If
            End If
            ' The tag is the slot, not the item index; picMenuUpDown and buttonid add toppos to
            ' get back to the item.
            picMenuItems(i).Image = b_button
            picMenuItems(i).Tag = i
        Next

    End Sub

    ''' <summary>
    ''' Uses buttonid both as the picture box index and as the item index, with no toppos added, and
    ''' always draws into a fresh bitmap.
    ''' </summary>
    Public Sub redrawmenubutton(ByVal buttonid As Integer, ByRef picMenuItems As List(Of PictureBox))
        Dim b_button As Bitmap = New Bitmap(picMenuItems(buttonid).Width, picMenuItems(buttonid).Height)
        Dim iconstate As Integer

        If (menus.item(buttonid).flags And 4) <> 0 Then
            iconstate = 0
        Else
            iconstate = 1
        End If
        If (menus.item(buttonid).flags And 1) <> 0 Then
            drawmenuvaluebutton(b_button, buttoncolouropt, iconstate, item(buttonid).name, item(buttonid).value, buttonid + 1, (menus.item(buttonid).flags And 2) <> 0)
        Else
            drawmenuiconbutton(b_button, item(buttonid).icon, buttoncolouropt, iconstate, item(buttonid).name, buttonid + 1, ftmenubutton, 20, Nothing)
        End If
        picMenuItems(buttonid).Image = b_button
    End Sub

    ''' <summary>
    ''' Redraws one row in a caller-given state, for example pressed while a finger is down. The tag
    ''' is the slot, so with toppos 2 and tag 1 it draws item 3 with label 4.
    ''' </summary>
    Public Sub picMenuUpDown(ByVal picMenuObj As PictureBox, ByVal buttonstate As Integer)
        Dim buttonid As Integer = CInt(picMenuObj.Tag)
        Dim b_button As New Bitmap(picMenuObj.Width, picMenuObj.Height)
        If (menus.item(buttonid + menus.toppos).flags And 1) <> 0 Then
            drawmenuvaluebutton(b_button, buttoncolouropt, buttonstate, item(buttonid + menus.toppos).name, item(buttonid + menus.toppos).value, buttonid + 1 + menus.toppos, (menus.item(buttonid + menus.toppos).flags And 2) <> 0)
        Else
            drawmenuiconbutton(b_button, item(buttonid + menus.toppos).icon, buttoncolouropt, buttonstate, item(buttonid + menus.toppos).name, buttonid + 1 + menus.toppos, ftmenubutton, 20, Nothing)
        End If
        picMenuObj.Image = b_button

    End Sub

    ''' <summary>
    ''' Ticks once a second and starts the timer straight away.
    ''' </summary>
    Public Sub setupUpdateHeaderTimer(ByRef timerupdateheader As Timer)
        timerupdateheader.Interval = 1000
        timerupdateheader.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns -1 or -2 unchanged for quit and home; a row tag becomes an item index. With toppos 3
    ''' and tag 2 the result is 5, or 99 if item 5 has flag bit 4 set.
    ''' </summary>
    Public Function buttonid(ByRef obj As Object) As Integer
        Dim tmp As PictureBox = obj
        buttonid = CInt(tmp.Tag)
        If buttonid > -1 Then
            buttonid += menus.toppos
            If (menus.item(buttonid).flags And 4) <> 0 Then
                buttonid = 99
            End If
        End If
    End Function

    ''' <summary>
    ''' lang.menusetup row menuno holds the title index in column 0 and the count in column 1. Name
    ''' indices follow from column 2 and flag words from column 12, so up to ten items fit without
    ''' the two ranges overlapping.
    ''' </summary>
    Public Sub presetmenu(ByVal menuno As Integer, Optional ByVal resetpreservepos As Boolean = True)
        menus.title = lang.titles(lang.menusetup(menuno, 0))
        menus.count = lang.menusetup(menuno, 1)
        For j As Integer = 0 To menus.count - 1    ' items
            menus.item(j).name = lang.names(lang.menusetup(menuno, j + 2))
            menus.item(j).flags = lang.menusetup(menuno, j + 12)
            menus.item(j).icon = 0
        Next
        ' Clears the slots beyond count so that no earlier menu's names or flags remain to be
        ' drawn or matched.
        For j As Integer = menus.count To menus.item.Count - 1
            menus.item(j).name = ""
            menus.item(j).flags = 0
            menus.item(j).icon = 0
        Next
        ' Passing False keeps the old cursor and scroll, for example when reloading the same menu
        ' after a value change.
        If resetpreservepos Then
            menus.toppos = 0
            menus.curpos = 0
        End If
        ' Clears the action so that no press handled before the reload is acted on again.
        menus.action = menuaction.none
    End Sub

    ''' <summary>
    ''' Wraps around at the ends. With min 0 and max 3, stepping right from 3 gives 0 and stepping
    ''' left from 0 gives 3. Any action without the right bit counts as left. An omitted min is 0.
    ''' </summary>
    Friend Sub togglesetting(ByRef variable As VariantType, Optional ByVal min As VariantType = 0, Optional ByVal max As VariantType = 0, Optional ByVal action As classmenu.menuaction = menuaction.none)
        Dim tmpint As Integer = variable

        If (action And menuaction.right) <> 0 Then
            tmpint += 1
        Else
            tmpint -= 1
        End If
        ' Wraps rather than clamps. With both bounds omitted, min and max are 0, so every step
        ' gives 0.
        If tmpint > max Then
            tmpint = min
        ElseIf tmpint < min Then
            tmpint = max
        End If
        variable = tmpint

    End Sub

    ''' <summary>
    ''' Steps by change and clamps at the bounds rather than wrapping. change must be nonzero, or
    ''' Mod raises an exception.
    ''' </summary>
    Public Sub incrementsetting(ByRef variable As VariantType, ByVal min As VariantType, ByVal max As VariantType, ByVal change As VariantType, ByVal action As Integer)
        Dim tmpint As Integer = variable
        ' An off-grid value first snaps to a multiple of change. With change 5 and value 7, right
        ' gives 10 and left gives 5; from 10, right gives 15 and left gives 5. \ truncates toward
        ' zero, so a negative value snaps upward.
        If tmpint Mod change <> 0 Then
            tmpint = (tmpint \ change) * change
            If (action And menuaction.right) <> 0 Then
                tmpint += change
            End If
        Else
            If (action And menuaction.right) <> 0 Then
                tmpint += change
            Else
                tmpint -= change
            End If
        End If
        ' With max 12, stepping right from 10 gives 15, which is held at 12.
        If tmpint > max Then
            tmpint = max
        ElseIf tmpint < min Then
            tmpint = min
        End If
        variable = tmpint
    End Sub

    ''' <summary>
    ''' buttonid here is an item index, as buttonid returns. The value area is measured from the
    ''' right edge: with the picture box 300 wide and the value text 40 wide, touches past x 207
    ''' count.
    ''' </summary>
    Public Function valuetouched(ByVal x As Integer, ByVal y As Integer, ByRef picMenu As PictureBox, ByVal buttonid As Integer) As Boolean
        Dim bmdummy As New Bitmap(1, 1)
        Dim graphdummy As Graphics = Graphics.FromImage(bmdummy)
        valuetouched = False

        Dim tmpSize As SizeF
        tmpSize = graphdummy.MeasureString(menus.item(buttonid).value, ftmenubutton)

        ' Only rows with flag bit 2 react; the constant margins are subtracted along with the
        ' measured text width.
        If x > (picMenu.Width - 13 - tmpSize.Width - 13 - 1 - 26) AndAlso (menus.item(buttonid).flags And 2) <> 0 Then
            menus.curpos = buttonid
            ' The lower half of the button steps the value left and the upper half steps it right,
            ' and the cursor moves to the touched row.
            If y > (picMenu.Height / 2) Then
                menus.action = menuaction.left
            Else
                menus.action = menuaction.right
            End If
            valuetouched = True
        End If
    End Function

    Public Sub HighLight_Menu_Text(ByVal g As Graphics, ByVal HighLight As Boolean, ByVal Text As String, ByVal XStart As Integer, ByVal YStart As Integer, ByVal Forecolor As Color, ByVal Backcolor As Color, ByVal FontDetails As Font)
    End Sub

    Friend Sub HighLight_Menu_Value(ByVal g As Graphics, ByVal Highlight As Boolean, ByVal Text As String, ByVal XStart As Integer, ByVal YStart As Integer, ByVal Forecolor As Color, ByVal Backcolor As Color, ByVal FontDetails As Font, ByVal SelectionOption As Integer)
    End Sub

    Public Sub Menu_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Static s_keybuffer As String = ""
        Static s_keypos As Byte = 0

        ' Each character that matches the next expected one in dma is consumed, so digits in the
        ' sequence don't also select items. Typing the whole sequence sets action to dma and
        ' starts matching over.
        If menus.dma <> "" Then
            s_keybuffer = s_keybuffer & e.KeyChar
            If s_keybuffer.Length > 4 Then
                s_keybuffer = s_keybuffer.Substring(1, s_keybuffer.Length - 1)
            End If
            If e.KeyChar = menus.dma.Substring(s_keypos, 1) Then
                e.Handled = True
                menus.action = menuaction.none
                s_keypos += 1
                If s_keypos = menus.dma.Length Then
                    s_keypos = 0
                    menus.action = menuaction.dma
                End If
            Else
                ' A mismatch restarts matching but is not tried again as the first character. With
                ' dma "123", typing 1 then 1 leaves the second 1 unmatched, so it selects item 0.
                s_keypos = 0
            End If
        End If


        ' Digits map to items in the same 1-based numbering drawbuttons prints: 1 to 9 select
        ' items 0 to 8 and 0 selects item 9.
        If (e.KeyChar >= "0") And (e.KeyChar <= "9") And (e.Handled = False) Then
            ' Byte arithmetic: '0' gives 0, which becomes 10 and then 9 after the decrement.
            Dim tmpitem As Byte = Asc(e.KeyChar) - Asc("0")
            If tmpitem = 0 Then
                tmpitem = 10
            End If
            tmpitem -= 1
            If tmpitem < menus.count Then
                menus.curpos = tmpitem
                ' Scrolls so that the chosen item lies within five rows of toppos. With toppos 0,
                ' pressing 8 gives curpos 7 and toppos 3.
                If menus.curpos < menus.toppos Then
                    menus.toppos = menus.curpos
                ElseIf menus.curpos > menus.toppos + 4 Then
                    menus.toppos = menus.curpos - 4
                End If
                menus.action = menuaction.selected
            Else
                menus.action = menuaction.none
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves the cursor up one row, wrapping from the first item to the last. With count 10 at
    ''' curpos 0 the result is curpos 9 and toppos 3, so the last seven rows show.
    ''' </summary>
    Public Sub Menu_Up()
        If menus.curpos > 0 Then
            menus.curpos -= 1
        Else
            menus.curpos = menus.count - 1
            If menus.count > 7 Then
                menus.toppos = menus.count - 7
            Else
                menus.toppos = 0
            End If
            If menus.toppos < 0 Then
                menus.toppos = 0
            End If
        End If
        ' Scrolls one row when the cursor moves above the window.
        If menus.curpos < menus.toppos Then
            menus.toppos -= 1
        End If
        ' curpos wrap
        If menus.count > 7 Then
            ' Past seven items the cursor is held inside the seven-row window; with seven or fewer
            ' items nothing scrolls.
            If menus.curpos < menus.toppos Then
                menus.curpos = menus.toppos
            ElseIf menus.curpos > menus.toppos + 6 Then
                menus.curpos = menus.toppos + 6
            End If
        Else
            menus.toppos = 0
        End If
    End Sub

    ''' <summary>
    ''' Moves the cursor down one row, wrapping from the last item to the first and scrolling back
    ''' to the top.
    ''' </summary>
    Public Sub Menu_Down()
        If menus.curpos < (menus.count - 1) Then
            menus.curpos += 1
        Else
            menus.curpos = 0
            menus.toppos = 0
        End If
        ' Scrolls one row when the cursor passes the seventh visible row. With toppos 0, moving
        ' from curpos 6 to 7 gives toppos 1.
        If menus.curpos > menus.toppos + 6 Then
            menus.toppos += 1
        End If
        If menus.count > 7 Then
            If menus.curpos < menus.toppos Then
                menus.curpos = menus.toppos
            ElseIf menus.curpos > menus.toppos + 6 Then
                menus.curpos = menus.toppos + 6
            End If
        Else
            menus.toppos = 0
        End If
    End Sub

    ''' <summary>
    ''' Copies Me, not menus, into the target; bitmaps and quittomeasurementdisplay are not copied.
    ''' </summary>
    Public Sub backupto(ByRef targetclass As classmenu)
        targetclass.title = title
        targetclass.curpos = curpos
        targetclass.toppos = toppos
        targetclass.action = action
        targetclass.count = count
        ' Only slots 0 to 9 are copied, so slots 10 to 12 of the target keep their own contents.
        For i As Byte = 0 To 9
            targetclass.item(i) = item(i)
        Next
        targetclass.dma = dma
    End Sub

    ''' <summary>
    ''' The reverse of backupto, except that the action is cleared, and slots 10 to 12 of Me are
    ''' left as they were.
    ''' </summary>
    Public Sub restorefrom(ByRef sourceclass As classmenu)
        title = sourceclass.title
        curpos = sourceclass.curpos
        toppos = sourceclass.toppos
        action = menuaction.none ' sourceclass.action - not sure if this is odd, but it seems to stop some odd stuff where menu processing is only supposed to occur after a keypress by resource menu or similar such thing
        count = sourceclass.count
        For i As Byte = 0 To 9
            item(i) = sourceclass.item(i)
        Next
        dma = sourceclass.dma
    End Sub

    ''' <summary>
    ''' Resets names and flags in all thirteen slots; title, dma, icons and values are left as they
    ''' are.
    ''' </summary>
    Public Sub clear()
        menus.curpos = 0
        menus.toppos = 0
        menus.count = 0
        For i As Integer = 0 To menus.item.Length - 1
            menus.item(i).name = ""
            menus.item(i).flags = 0
        Next
        menus.action = menuaction.none
    End Sub

    ''' <summary>
    ''' Only 0, 1, 2 and 255 are distinct; the other names are aliases of no or homepress, so
    ''' comparisons can't tell them apart.
    ''' </summary>
    Public Enum enumquittomeasdisplay As Byte
        no = 0
        homepress = 1
        idleexit = 2
        none = no
        yes = homepress
        homebutton = homepress
        allversions = homepress
        gocalibrationmenu = homepress
        ''' <summary>
        ''' Every bit set, the same as the literal 255 other screens store.
        ''' </summary>
        all = 255
    End Enum

    ''' <summary>
    ''' Names the screens use for the item flag bits. There is one set of values, MENU_FLAGS_VALUE
    ''' (1), MENU_FLAGS_QUICKSEL (2) and MENU_FLAGS_DISABLED (4), which drawbuttons, buttonid and
    ''' valuetouched test.
    ''' </summary>
    Public Const flagreadonly As Integer = MENU_FLAGS_DISABLED
    Public Const menuitemflaginvisible As Integer = MENU_FLAGS_DISABLED
    ''' <summary>
    ''' Each of these enums maps its members onto only the quick-select or disabled bit, so members
    ''' with different names compare equal.
    ''' </summary>
    Public Enum itemflags
        valueadjust = MENU_FLAGS_QUICKSEL
        slider = MENU_FLAGS_QUICKSEL
        toggle = MENU_FLAGS_QUICKSEL
        disabled = MENU_FLAGS_DISABLED
        greyed = MENU_FLAGS_DISABLED
        flagsubmenu = MENU_FLAGS_DISABLED
    End Enum
    Public Enum menuitemflags
        isstep = MENU_FLAGS_QUICKSEL
        toggle = MENU_FLAGS_QUICKSEL
        usable = MENU_FLAGS_QUICKSEL
        disabled = MENU_FLAGS_DISABLED
        greyed = MENU_FLAGS_DISABLED
    End Enum
    Public Enum menuflags
        leftrightexcluded = MENU_FLAGS_QUICKSEL
        haschoices = MENU_FLAGS_QUICKSEL
        disabled = MENU_FLAGS_DISABLED
        invisible = MENU_FLAGS_DISABLED
    End Enum
    Public Enum flags
        cursorleftright = MENU_FLAGS_QUICKSEL
        disable = MENU_FLAGS_DISABLED
    End Enum
    Public Enum menuitem
        choicelist = MENU_FLAGS_QUICKSEL
        [readonly] = MENU_FLAGS_DISABLED
    End Enum
    Public Enum enumflag
        rightselect = MENU_FLAGS_QUICKSEL
        greyout = MENU_FLAGS_DISABLED
    End Enum
    Public Enum enummenuitemflags
        adjustable = MENU_FLAGS_QUICKSEL
        menuitem_control = MENU_FLAGS_QUICKSEL
        selectable = MENU_FLAGS_DISABLED
        menuitem_disabled = MENU_FLAGS_DISABLED
    End Enum
    Public Enum structuremenuflags
        issettable = MENU_FLAGS_QUICKSEL
        disabled = MENU_FLAGS_DISABLED
    End Enum
    Public Enum enumitemflags
        value = MENU_FLAGS_QUICKSEL
        leftright = MENU_FLAGS_QUICKSEL
        range = MENU_FLAGS_QUICKSEL
        disabled = MENU_FLAGS_DISABLED
        editing = MENU_FLAGS_DISABLED
        hide = MENU_FLAGS_DISABLED
    End Enum
    Public Enum flagitem
        changeable = MENU_FLAGS_QUICKSEL
        noreturnclick = MENU_FLAGS_DISABLED
    End Enum
    ''' <summary>
    ''' The network page sets whole flag words: its rows always show a value, and hidden rows
    ''' (the addresses while DHCP is on) ignore selection.
    ''' </summary>
    Public Enum tMenuitemFlags
        disabled = MENU_FLAGS_VALUE
        left_right = MENU_FLAGS_QUICKSEL
        hidden = MENU_FLAGS_DISABLED
    End Enum

    ''' <summary>
    ''' Button states as drawn: 1 released, 2 pressed.
    ''' </summary>
    Public Enum buttonstate
        Up = BUTTON_UP
        Down = BUTTON_DOWN
    End Enum
    Public Enum buttonstates
        upnotsel = BUTTON_UP
        downsel = BUTTON_DOWN
    End Enum
    Public Enum tMenuupDownState
        up = BUTTON_UP
        down = BUTTON_DOWN
    End Enum

    ''' <summary>
    ''' Values buttonid returns: the fixed-button tags set in drawbuttons, and 99 for a disabled
    ''' row.
    ''' </summary>
    Public Enum choice
        quit = MENU_BUTTONID_QUIT
        home = MENU_BUTTONID_HOME
        none = MENU_BUTTONID_DISABLED
    End Enum
    ''' <summary>
    ''' none is 0; the other three members reuse the values that buttonid returns.
    ''' </summary>
    Public Enum menuoption
        none = 0
        returntopreviousmenu = MENU_BUTTONID_QUIT
        returntohomescreen = MENU_BUTTONID_HOME
        picpopup = MENU_BUTTONID_DISABLED
    End Enum
    Public Enum tMenuItemLevels
        quit = MENU_BUTTONID_QUIT
        home = MENU_BUTTONID_HOME
        toprow = MENU_BUTTONID_DISABLED
    End Enum

    ''' <summary>
    ''' Resets the quit state, then arms the timer according to the user's protection level and
    ''' keep-logged-in setting. A nonzero forcetimeoutms replaces either default interval.
    ''' </summary>
    Public Sub setupIdleExit(ByRef timerobject As Timer, Optional ByVal forcetimeoutms As Integer = 0)
        menus.quittomeasurementdisplay = enumquittomeasdisplay.no
        ' The cfr level always gets an idle exit, after 60000 ms unless forced otherwise.
        If users.protectionlevel = classusers.protectionlevels.cfr Then
            If forcetimeoutms = 0 Then
                timerobject.Interval = 60000
            Else
                timerobject.Interval = forcetimeoutms
            End If
            timerobject.Enabled = True
        ElseIf users.keeploggedin > 0 Then
            If forcetimeoutms = 0 Then
                timerobject.Interval = users.keeploggedin * 1000
            Else
                timerobject.Interval = forcetimeoutms
            End If
            timerobject.Enabled = True
        Else
            ' Left stopped: a stopped timer marks an idle exit not set up (a desktop timer's Interval can't be 0).
            timerobject.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Does nothing once an exit is pending or when no idle policy applies, so activity can't
    ''' restart a timer that actionIdleExit has stopped.
    ''' </summary>
    Public Sub kickIdleExit(ByRef timerobject As Timer)
        If menus.quittomeasurementdisplay = enumquittomeasdisplay.no AndAlso (users.keeploggedin > 0 Or users.protectionlevel = classusers.protectionlevels.cfr) Then
            ' A stopped timer was never set up (see setupIdleExit), so it is set up here first.
            If Not timerobject.Enabled Then
                setupIdleExit(timerobject)
            End If
            ' Turning the timer off and on restarts its countdown from the full interval.
            timerobject.Enabled = False
            timerobject.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Marks the exit reason and stops the timer so it can't fire again. kickIdleExit then leaves
    ''' the timer stopped, because the quit state is no longer no.
    ''' </summary>
    Public Sub actionIdleExit(ByRef timerobject As Timer)
        menus.quittomeasurementdisplay = enumquittomeasdisplay.idleexit
        timerobject.Enabled = False
    End Sub

End Class
