''' <summary>
''' Collects a number from the user through frm_UINumericEntry. Callers set the public fields, the
''' form is shown modally, and then action and value are read back as the result. The range-limited
''' overloads re-show the form in a loop until an entered value passes the min/max and zero checks
''' or the user quits. A rejected value is replaced by the nearest bound or the prior value, so the
''' next showing starts from an acceptable value.
''' </summary>
Public Class classnumin
    Public title As String
    Public caption As String
    Public allowdecimal As Boolean
    Public allowpolarity As Boolean
    Public allowexponent As Boolean
    Public action As actionresults
    Public value As Double
    Public dform As Integer
    Public note As String
    Public Enum actionresults As Byte
        quit
        entered
    End Enum
    Public Enum displayformatEnum As Integer ' dform bits the entry form shows the value by
        displaydecimal = 128 : showexp6 = 256
    End Enum
    ''' <summary>
    ''' Shows the form with whatever the fields already hold; no field is set here.
    ''' </summary>
    Public Function showdialog() As DialogResult
        Return frm_UINumericEntry.ShowDialog
    End Function
    ''' <summary>
    ''' Copies every argument into its field before showing, so none of these settings carries over
    ''' from an earlier call.
    ''' </summary>
    Public Function showdialog(_title As String, _caption As String, _value As Double, _dform As Integer, _note As String, _allowdecimal As Boolean, _allowpolarity As Boolean, _allowexponent As Boolean) As DialogResult
        title = _title
        caption = _caption
        dform = _dform
        value = _value
        note = _note
        allowdecimal = _allowdecimal
        allowpolarity = _allowpolarity
        allowexponent = _allowexponent
        Return frm_UINumericEntry.ShowDialog
    End Function
    'here value is limited.. but if the value it chaged by the dialog... the prior value is ignored ...
    Public Function showdialoglimitedrange(min As Double, max As Double, Optional dontallowzero As Boolean = False, Optional allowzeroaswell As Boolean = False) As DialogResult
        ' Works on the fields as they are already set. priorvalue is what a zero is put back to
        ' when dontallowzero is set.
        Dim priorvalue As Double = value
        Dim error1 As Boolean
        Dim valuechanged As Boolean = False
        Dim priornote As String = note
        Do
            showdialoglimitedrange = showdialog()
            If action = actionresults.entered Then
                error1 = False
                ' Zero is tested first, so with allowzeroaswell a zero is kept even when it lies
                ' outside min..max. For example, with min 5, max 10 and an entry of 0, the value
                ' stays 0 and the loop ends.
                If allowzeroaswell And value = 0 Then
                    'do nothing
                ElseIf value < min Then
                    ' For example, with min 5 and an entry of 3, the value becomes 5, error1 is
                    ' set and the form is shown again starting at 5.
                    value = min
                    error1 = True
                ElseIf value > max Then
                    value = max
                    error1 = True
                ElseIf value = 0 And dontallowzero Then
                    value = priorvalue
                    error1 = True
                End If
                ' valuechanged limits the range message to the first rejection in this call, so
                ' repeated rejections do not stack copies in the note.
                If error1 And Not valuechanged Then
                    Dim sb As New System.Text.StringBuilder()
                    sb.AppendFormat(globals.lang.dialogs(298), min.ToString, max.ToString)
                    globals.numin.note = sb.ToString & vbNewLine & globals.numin.note
                    valuechanged = True
                End If
            End If
        Loop While (error1 And action = actionresults.entered)
        ' Puts back the note that was held before the loop began.
        note = priornote
    End Function
    Public Function showdialoglimitedrange(_title As String, _caption As String, ByRef _value As Double, Optional _dform As Integer = displayformatEnum.displaydecimal, Optional _note As String = "", Optional _allowdecimal As Boolean = False, Optional _allowpolarity As Boolean = False, Optional _allowexponent As Boolean = False, Optional min As Double = Double.MinValue, Optional max As Double = Double.MaxValue, Optional dontallowzero As Boolean = False) As DialogResult
        ' priornote keeps the caller's note for the range message and for the final restore.
        Dim priorvalue As Double = _value
        Dim error1 As Boolean
        Dim valuechanged As Boolean = False
        Dim priornote As String = _note
        title = _title
        caption = _caption
        dform = _dform
        value = _value
        note = _note
        allowdecimal = _allowdecimal
        allowpolarity = _allowpolarity
        allowexponent = _allowexponent
        ' Clamps the starting value before the first showing, so the form opens with a value
        ' inside min..max.
        If value < min Then
            value = min
        ElseIf value > max Then
            value = max
        End If
        Do
            showdialoglimitedrange = showdialog()
            If action = actionresults.entered Then
                error1 = False
                If value < min Then
                    value = min
                    error1 = True
                ElseIf value > max Then
                    value = max
                    error1 = True
                ElseIf value = 0 And dontallowzero Then
                    value = priorvalue
                    error1 = True
                End If
                If error1 And Not valuechanged Then
                    Dim sb As New System.Text.StringBuilder()
                    sb.AppendFormat(globals.lang.dialogs(298), min.ToString, max.ToString)
                    ' The range message replaces the note, and the caller's note follows on a new
                    ' line if it is not empty.
                    globals.numin.note = sb.ToString
                    If _note <> "" Then
                        globals.numin.note &= vbNewLine & _note
                    End If
                    valuechanged = True
                End If
            End If
        Loop While (error1 And action = actionresults.entered)
        ' The ByRef argument changes only when a value was entered. On quit, the caller keeps its
        ' own value.
        If action = actionresults.entered Then _value = value
        note = priornote
    End Function
End Class
