''' <summary>
''' Holds one menu entry's name, icon, value and flags, all set together by setup, where omitted
''' flags and icon become 0 and value "".
''' </summary>
Public Structure structuremenuitem
    Public name As String
    Public icon As Integer
    Public value As String
    Public flags As Integer

    Public Sub setup(ByRef newname As String, Optional ByRef newflags As Integer = Nothing, Optional ByVal newvalue As String = "", Optional ByVal newicon As Integer = Nothing)
        name = newname
        flags = newflags
        value = newvalue
        icon = newicon
    End Sub
End Structure
