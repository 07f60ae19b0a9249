''' <summary>
''' Named ASCII byte values. Incoming messages are matched against ENQ and STX, and reply fields are
''' joined with TAB.
''' </summary>
Module ascii_constants

    'ascii constants
    Public Const STX As Byte = 2
    Public Const ETX As Byte = 3
    Public Const EOT As Byte = 4
    Public Const ENQ As Byte = 5
    Public Const TAB As Byte = 9
    Public Const CR As Byte = 13
    Public Const LF As Byte = 10
    Public Const DC1 As Byte = 17
    Public Const DOUBLEQUOTE As Byte = 34

End Module
