''' <summary>
''' Blank screen behind the dialogs. While timerDrawInfoHeader runs it keeps the information part of
''' the header (clock and temperature, headerinfobitmap) drawn, and the dialogs then draw their
''' header with that part instead of the title alone.
''' </summary>
Public Class frmBlankScreen
    Inherits System.Windows.Forms.Form

    Friend WithEvents timerDrawInfoHeader As New System.Windows.Forms.Timer With {.Interval = 1000}

    Private Sub timerDrawInfoHeader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerDrawInfoHeader.Tick
        drawHeaderTime(headerinfographic, COLOUR_HEADER_SUCCESS)
        drawHeaderPeltierData(headerinfographic)
    End Sub
End Class
