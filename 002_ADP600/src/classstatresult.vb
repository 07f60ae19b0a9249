''' <summary>
''' Holds one batch's statistics input: its batch, user, method, up to eleven readings and a count.
''' </summary>
Public Class classstatresult
    Public batch As String
    Public user As String
    Public method As classmethods.classmethod
    Public measurement(10) As modpolarimeter.classresult.classreading
    Public count As Byte
End Class
