''' <summary>
''' Gives names to single-byte control-code values, plus a carriage-return/line-feed string, as
''' public constants that other code can use without qualifying the module name.
''' </summary>
Module ascii_constants
    Public Const SOH As Byte = 1
    Public Const STX As Byte = 2
    Public Const ETX As Byte = 3
    Public Const ENQ As Byte = 5
    Public Const FF As Byte = 12
    Public Const CR As Byte = 13
    Public Const LF As Byte = 10
    Public Const DC1 As Byte = 17
    Public Const ESC As Byte = 27
    Public Const RS As Byte = 36
    Public Const DEL As Byte = 127
    Public Const CRLF As String = vbCrLf
End Module
