' Drives a shared pick-list dialog. Callers load a title, a list of classitem entries and a
' starting index, then show frm_UIListDialog or frm_UIListOptDialog, which work from these fields.
' Each show method and autolist helper resets action to none and sets curpos as the preselected
' index. After an OK result, the helpers copy curpos back as the chosen index. Items come from a
' delimited string, a string array or a run of consecutive lang.values entries; the helpers
' configure alist, while clear and the string loading in the show methods use Me.
Imports System.Data.SqlServerCe
Imports System

Public Class classalist
    Public title As String
    Public items As New ArrayList
    ''' <summary>
    ''' Zero-based index into items. It is set before the dialog opens as the preselected entry and
    ''' read after OK as the user's choice.
    ''' </summary>
    Public curpos As Integer
    ''' <summary>
    ''' Reset to none before each dialog opens, so a value left from an earlier dialog is not read
    ''' as this one's result.
    ''' </summary>
    Public action As actionresult
    ''' <summary>
    ''' Reset to 0 by clear and by the Byte autolist overload.
    ''' </summary>
    Public topitem As Integer
    ''' <summary>
    ''' The array helpers store CByte of a Boolean here, which in Visual Basic gives 255 for True
    ''' and 0 for False.
    ''' </summary>
    Public allowhold As Byte
    Public showprevcurpos As Boolean
    Public fontbutton As Boolean
#Region "Dynamic button extensions"
    Public optAtext As String
    Public optAicon As Integer
    Public optAenabled As Boolean
    Public optAkey As String
    Public optBtext As String
    Public optBicon As Integer
    Public optBenabled As Boolean
    Public optBkey As String

    ''' <summary>
    ''' Records label, icon, key and enabled state for option button A. If omitted, icon is 0, key
    ''' is empty and enabled is True.
    ''' </summary>
    Public Sub optAsetup(ByVal text As String, Optional ByVal icon As Integer = 0, Optional ByVal key As String = "", Optional ByVal enabled As Boolean = True)
        Me.optAtext = text
        Me.optAicon = icon
        Me.optAenabled = enabled
        Me.optAkey = key
    End Sub
    Public Sub optBsetup(ByVal text As String, Optional ByVal icon As Integer = 0, Optional ByVal key As String = "", Optional ByVal enabled As Boolean = True)
        Me.optBtext = text
        Me.optBicon = icon
        Me.optBenabled = enabled
        Me.optBkey = key
    End Sub
#End Region

    ''' <summary>
    ''' Returns selection and scroll position to the first entry and empties items before a new list
    ''' is loaded.
    ''' </summary>
    Public Shadows Sub clear(Optional ByVal _title As String = "", Optional ByVal _showprevcurpos As Boolean = True)
        topitem = 0
        curpos = 0
        items.Clear()
        title = _title
        showprevcurpos = _showprevcurpos
    End Sub
    ''' <summary>
    ''' _items is tab-separated, so "Red" &amp; vbTab &amp; "Blue" gives two items at indices 0 and
    ''' 1. An empty _title skips clear, so the previous title, curpos and topitem stay. An empty
    ''' _items keeps the current items.
    ''' </summary>
    Public Function showdialog(Optional ByVal _title As String = "", Optional ByVal _items As String = "", Optional ByVal _showprevcurpos As Boolean = True, Optional ByVal _fontbutton As Boolean = False) As DialogResult
        alist.action = actionresult.none
        If _title <> "" Then Me.clear(_title, _showprevcurpos)
        alist.fontbutton = _fontbutton
        alist.showprevcurpos = _showprevcurpos
        If _items <> "" Then
            Dim listitems() As String
            Dim newitem As classitem
            Dim currentitem As String
            listitems = _items.Split(vbTab)
            Me.items.Clear()
            Dim icon As Integer = 17
            ' The icon is 17 while the previous position is shown and 0 otherwise. It reads this
            ' instance's showprevcurpos.
            If showprevcurpos = False Then
                icon = 0
            End If

            For Each currentitem In listitems
                newitem = New classitem(currentitem, buttoncolouropt, icon)
                Me.items.Add(newitem)
            Next
        End If
        Dim qry As DialogResult = frm_UIListDialog.ShowDialog
        ' Reset after the dialog closes so the setting does not carry into the next dialog.
        alist.fontbutton = False
        Return qry
    End Function
    ''' <summary>
    ''' Works like showdialog, but splits _items on commas ("Yes,No" gives two items) and shows
    ''' frm_UIListOptDialog. It leaves fontbutton as set.
    ''' </summary>
    Public Function showoptdialog(Optional ByVal _title As String = "", Optional ByVal _items As String = "", Optional ByVal _showprevcurpos As Boolean = True, Optional ByVal _fontbutton As Boolean = False) As DialogResult
        alist.action = actionresult.none
        If _title <> "" Then Me.clear(_title, _showprevcurpos)
        alist.fontbutton = _fontbutton
        alist.showprevcurpos = _showprevcurpos
        If _items <> "" Then
            Dim listitems() As String
            Dim newitem As classitem
            Dim currentitem As String
            listitems = _items.Split(",")
            Me.items.Clear()
            Dim icon As Integer = 17
            If showprevcurpos = False Then
                icon = 0
            End If

            For Each currentitem In listitems
                newitem = New classitem(currentitem, buttoncolouropt, icon)
                Me.items.Add(newitem)
            Next
        End If
        Return frm_UIListOptDialog.ShowDialog
    End Function
    ''' <summary>
    ''' Lists count consecutive lang.values entries starting at valuepos. For example, valuepos 10
    ''' and count 3 put lang.values(10), (11) and (12) at indices 0 to 2. variable supplies the
    ''' preselected index and receives the chosen one only on OK. A count of 0 gives an empty list.
    ''' </summary>
    Friend Shadows Sub autolist(ByRef variable As Object, ByVal intitle As String, ByVal valuepos As Integer, ByVal count As Integer)
        Dim qry As DialogResult
        alist.action = actionresult.none
        alist.items.Clear()
        Dim idx As Integer
        For idx = 0 To (count - 1)
            alist.items.Add(New classitem(lang.values(valuepos + idx), buttoncolouropt))
        Next
        alist.title = intitle
        ' The Object overload converts the boxed value with CInt before using it as the index.
        alist.curpos = CInt(variable)
        alist.allowhold = 0
        alist.showprevcurpos = True
        qry = frm_UIListDialog.ShowDialog
        If qry = Windows.Forms.DialogResult.OK Then variable = alist.curpos
    End Sub
    Friend Shadows Sub autolist(ByRef variable As Integer, ByVal intitle As String, ByVal valuepos As Integer, ByVal count As Integer)
        Dim qry As DialogResult
        alist.action = actionresult.none
        alist.items.Clear()
        Dim idx As Integer
        For idx = 0 To (count - 1)
            alist.items.Add(New classitem(lang.values(valuepos + idx), buttoncolouropt))
        Next
        alist.title = intitle
        alist.curpos = variable
        alist.allowhold = 0
        alist.showprevcurpos = True
        qry = frm_UIListDialog.ShowDialog
        If qry = Windows.Forms.DialogResult.OK Then variable = alist.curpos
    End Sub
    Friend Shadows Sub autolist(ByRef variable As Byte, ByVal intitle As String, ByVal valuepos As Integer, ByVal count As Integer)
        Dim qry As DialogResult
        alist.action = actionresult.none
        alist.items.Clear()
        Dim idx As Integer
        For idx = 0 To (count - 1)
            alist.items.Add(New classitem(lang.values(valuepos + idx), buttoncolouropt))
        Next
        alist.title = intitle
        alist.curpos = variable
        ' Only this overload also returns the scroll position to the top.
        alist.topitem = 0
        alist.allowhold = 0
        alist.showprevcurpos = True
        qry = frm_UIListDialog.ShowDialog
        ' CByte raises an OverflowException if the chosen index exceeds 255.
        If qry = Windows.Forms.DialogResult.OK Then variable = CByte(alist.curpos)
    End Sub
    ''' <summary>
    ''' Adds one item per array element, in order, so the returned index matches the array position.
    ''' An empty array gives an empty list.
    ''' </summary>
    Friend Shadows Sub autolistfromarray(ByRef variable As Object, ByVal intitle As String, ByVal values() As String, Optional ByVal allowhold As Boolean = False, Optional ByVal _showprevcurpos As Boolean = True)
        Dim qry As DialogResult
        alist.action = actionresult.none
        alist.items.Clear()
        Dim idx As Integer
        Dim icon As Integer
        For idx = 0 To (values.Length - 1)
            ' Every item gets icon 17 when the previous position is shown and 0 otherwise.
            If _showprevcurpos = True Then
                icon = 17
            Else
                icon = 0
            End If
            alist.items.Add(New classitem(values(idx), buttoncolouropt, icon))
        Next
        alist.title = intitle
        alist.curpos = CInt(variable)
        alist.allowhold = CByte(allowhold)
        alist.showprevcurpos = _showprevcurpos
        qry = frm_UIListDialog.ShowDialog
        If qry = Windows.Forms.DialogResult.OK Then variable = alist.curpos
    End Sub
    ''' <summary>
    ''' Integer overload with the same flow: the index is preselected from variable and replaced
    ''' only on OK.
    ''' </summary>
    Friend Shadows Sub autolistfromarray(ByRef variable As Integer, ByVal intitle As String, ByVal values() As String, Optional ByVal _allowhold As Boolean = False, Optional ByVal _showprevcurpos As Boolean = True, Optional ByVal _allowrfid As Boolean = False)
        Dim qry As DialogResult
        alist.action = actionresult.none
        alist.items.Clear()
        Dim idx As Integer
        Dim icon As Integer
        For idx = 0 To (values.Length - 1)
            If _showprevcurpos = True Then
                icon = 17
            Else
                icon = 0
            End If
            alist.items.Add(New classitem(values(idx), buttoncolouropt, icon))
        Next
        alist.title = intitle
        alist.curpos = variable
        alist.allowhold = CByte(_allowhold)
        alist.showprevcurpos = _showprevcurpos
        qry = frm_UIListDialog.ShowDialog
        If qry = Windows.Forms.DialogResult.OK Then variable = alist.curpos
    End Sub
    Friend Shadows Sub autolistfromarray(ByRef variable As Byte, ByVal intitle As String, ByVal values() As String, Optional ByVal allowhold As Boolean = False, Optional ByVal _showprevcurpos As Boolean = True)
        Dim qry As DialogResult
        alist.action = actionresult.none
        alist.items.Clear()
        Dim idx As Integer
        Dim icon As Integer
        For idx = 0 To (values.Length - 1)
            If _showprevcurpos = True Then
                icon = 17
            Else
                icon = 0
            End If
            alist.items.Add(New classitem(values(idx), buttoncolouropt, icon))
        Next
        alist.title = intitle
        alist.curpos = variable
        alist.allowhold = CByte(allowhold)
        alist.showprevcurpos = _showprevcurpos
        qry = frm_UIListDialog.ShowDialog
        If qry = Windows.Forms.DialogResult.OK Then variable = CByte(alist.curpos)
    End Sub
    ''' <summary>
    ''' Prepends a "next setting" entry at index 0, so each lang.values entry sits one place above
    ''' its setting value.
    ''' </summary>
    Friend Shadows Sub autolistnextsetting(ByRef variable As Byte, ByVal intitle As String, ByVal valuepos As Integer, ByVal count As Integer, Optional ByVal nextsettingtext As String = "Next Setting...")
        Dim qry As DialogResult
        Dim idx, oldvalue As Integer
        ' Shifts past the extra first entry. For example, a setting of 2 preselects index 3, which
        ' holds lang.values(valuepos + 2).
        oldvalue = variable + 1
        Dim tmplist(count) As String
        alist.action = actionresult.none
        alist.items.Clear()
        ' The extra entry gets colour 2 and icon 0, unlike the value items.
        alist.items.Add(New classitem(nextsettingtext, 2, 0))
        For idx = 0 To (count - 1)
            alist.items.Add(New classitem(lang.values(valuepos + idx), buttoncolouropt))
        Next
        alist.title = intitle
        alist.curpos = oldvalue
        alist.allowhold = CByte(0)
        alist.showprevcurpos = True
        qry = frm_UIListDialog.ShowDialog
        ' Picking index 0, the "next setting" entry, or cancelling leaves variable unchanged.
        ' Index 1 stores setting 0.
        If qry = Windows.Forms.DialogResult.OK AndAlso alist.curpos > 0 Then
            variable = CByte(alist.curpos - 1)
        End If
    End Sub
    ''' <summary>
    ''' One list entry: display text, colour code, icon number and an optional bitmap. The colour
    ''' defaults to 0 and the icon to 17.
    ''' </summary>
    Public Class classitem
        Public value As String
        Public colour As Integer
        Public icon As Integer
        Public idbitmap As Bitmap
        Public Sub New(ByVal _value As String, Optional ByVal _colour As Integer = 0, Optional ByVal _icon As Integer = 17)
            Me.value = _value
            Me.colour = _colour
            Me.icon = _icon
        End Sub
        ''' <summary>
        ''' Returns the text so that any list control showing the item displays value.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return value
        End Function
    End Class
    ''' <summary>
    ''' Apart from none, each result is a distinct bit (1, 2, 4 and so on), so values can be tested
    ''' or combined with bitwise operators.
    ''' </summary>
    Public Enum actionresult As Byte
        none = 0
        quit = 1
        selected = 2
        held = 4
        quitheld = 8
        optA = 16
        optB = 32
    End Enum
End Class
