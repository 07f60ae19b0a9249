Imports System.DirectoryServices

Public Module ldap
    ''' <summary>
    ''' Result of a bind attempt; -1 means no verdict on the credentials was reached.
    ''' </summary>
    Public Enum enum_authenticateresult
        servernotoperational = -1
        testedandfailed = 0
        testedandpassed = 1
    End Enum

    ''' <summary>
    ''' Binds to the directory at path with the given credentials and maps the outcome; exmessage
    ''' receives any exception text.
    ''' </summary>
    Public Function AuthenticateUser(ByVal path As String, ByVal user As String, ByVal pass As String, Optional ByRef exmessage As String = "") As enum_authenticateresult
        Dim de As New DirectoryEntry(path, user, pass, AuthenticationTypes.Secure)
        Try
            Using ds As New DirectorySearcher(de)
                ' FindOne forces the bind, so bad credentials throw here.
                ds.FindOne()
                Return enum_authenticateresult.testedandpassed
            End Using
        Catch ex As Exception
            exmessage = ex.Message
            ' Bad credentials are recognised only by these message texts. Any other exception
            ' falls through to servernotoperational.
            If ex.Message.Contains("unknown user name or bad password.") Or _
                ex.Message.Contains("user name or password is incorrect.") Or _
                ex.Message.Contains("Invalid Credentials") Then
                Return enum_authenticateresult.testedandfailed
            End If
            Return enum_authenticateresult.servernotoperational
        Finally
            ' The entry is disposed on every path, including the early returns.
            de.Dispose()
        End Try
    End Function

End Module
