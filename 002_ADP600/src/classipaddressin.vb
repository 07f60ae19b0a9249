''' <summary>
''' Holds an IP address entry's title, caption, address, action and note, and shows the IP entry
''' form modally, returning how it was closed.
''' </summary>
Public Class classipaddressin

    Public title As String
    Public caption As String
    Public address As System.Net.IPAddress
    Public action As ipaddressinaction
    Public note As String

    Enum ipaddressinaction As Byte
        quit = 0
        enter = 1
    End Enum

    Public Function showdialog() As System.Windows.Forms.DialogResult
        ' My.Forms gives the project's default form instance rather than a new one.
        Dim b As System.Windows.Forms.DialogResult = My.Forms.frm_UIIPEntry.ShowDialog
        Return b
    End Function
End Class
