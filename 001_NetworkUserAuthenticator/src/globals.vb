''' <summary>
''' Process-wide state. The instruments array holds the client addresses allowed to connect and is
''' filled when the service starts.
''' </summary>
Public Module globals

    Public frmmode As Integer
    Public Const FRMMODE_ADD As Integer = 0
    Public Const FRMMODE_EDIT As Integer = 1

    Public instruments() As String
    Public Const MAXIMUMINSTRUMENTS As Integer = 10
    Public stoprequested As Boolean = False
End Module
