''' <summary>
''' Wraps a modal date/time entry form and uses it to set the clock. showdialog stores the title,
''' caption, starting value, note and date-only flag in public fields, opens the form, and copies
''' the edited value back through its ByRef argument only on OK. setinstrumenttimedate starts the
''' dialog at the current time and passes the chosen time to the configuration's clock setter. It
''' logs success with the time taken before the dialog, or logs a fault and shows an error popup.
''' </summary>
Public Class classdatetimein
    '//
    '//	ENUM
    '//  actionresults
    '//
    Public Enum actionresults As Byte
        quit = 0
        ''' <summary>
        ''' Value 1 equals DialogResult.OK, so comparing a DialogResult against entered tests for
        ''' OK.
        ''' </summary>
        entered = 1
    End Enum

    '//
    '//	Fields
    '//
    Public title As String
    Public caption As String
    Public dateonly As Boolean
    Public min As DateTime
    Public max As DateTime
    Public action As System.Windows.Forms.DialogResult
    Public value As DateTime
    Public note As String

    '//
    '//	Subs and Functions
    '//
    Public Sub setinstrumenttimedate()
        'setting the instrument time and date
        Dim currenttime As DateTime = Now
        Dim nochange As DateTime
        Dim newtime As DateTime = Now
        nochange = New DateTime

        Me.action = Me.showdialog(globals.lang.names(38), _
                                  globals.lang.dialogs(16) & globals.lang.dialogs(17), _
                                  currenttime, _
                                  "", False)
        If (Me.action = actionresults.entered) Then
            If globals.config.datetime.setclockfromdate(currenttime) = True Then
                ' newtime was read before the dialog opened, so the log records the clock as it
                ' was before the change.
                globals.syslog.add(classsyslog.types.information, "Clock set (previous time/date " & newtime.ToString(globals.config.datetime.dateformatstring(0) & " HH:mm:ss") & ")")
            Else
                globals.syslog.add(classsyslog.types.fault, "An error occurred whilst setting the clock.")
                globals.msgpopup.showdialogicons(globals.lang.dialogs(9), globals.lang.dialogsnext(19, 1), "", 9, False, False, False, 25, 0, 0, 0)
            End If
        End If
    End Sub


    Public Function showdialog() As System.Windows.Forms.DialogResult
        Return frm_UIDateTimeEntry.ShowDialog()
    End Function

    Public Function showdialog(ByVal _title As String, ByVal _caption As String, ByRef _value As DateTime, ByVal _note As String, ByVal _dateonly As Boolean) As System.Windows.Forms.DialogResult
        'The class acts as a wrapper, storing the settings before opening the form.
        Me.title = _title
        Me.caption = _caption
        Me.value = _value
        Me.note = _note
        Me.dateonly = _dateonly
        Dim result As System.Windows.Forms.DialogResult = frm_UIDateTimeEntry.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            ' Only OK writes back, so on cancel the caller's variable keeps the value it passed
            ' in.
            _value = Me.value
        End If
        Return result
    End Function

End Class
