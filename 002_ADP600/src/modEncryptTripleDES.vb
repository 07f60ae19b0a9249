Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Imports System.text
Imports System.IO
Imports System.Security.Cryptography
Imports System.Convert

Module modEncryptTripleDES

    ' Class used to encrypt and decrypt
    ' Takes line in plain text format and encrypts to Base 64 ascii
    Public NotInheritable Class classSimple3Des
        Private TripleDes As New TripleDESCryptoServiceProvider

        ' Initialize the crypto algorithm with a hash key:
        Sub New(ByVal key As String)
            TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
            TripleDes.IV = TruncateHash("mivovex", TripleDes.BlockSize \ 8)
        End Sub

        Private Function TruncateHash(ByVal key As String, _
                                   ByVal length As Integer) As Byte()

            Dim sha1 As New SHA1CryptoServiceProvider

            ' Hash the key
            Dim keyBytes() As Byte
            keyBytes = System.Text.Encoding.Unicode.GetBytes(key)
            Dim hash() As Byte
            hash = sha1.ComputeHash(keyBytes)

            ' Truncate or pad the hash
            ReDim Preserve hash(length - 1)
            Return hash

        End Function

        ' Encrypt the passed string
        Public Function EncryptData(ByVal plaintext As String) As String

            ' Convert the plaintext string to a byte array
            Dim plaintextBytes() As Byte
            plaintextBytes = System.Text.Encoding.Unicode.GetBytes(plaintext)

            ' Create the stream
            Dim ms As New System.IO.MemoryStream
            ' Create the encoder to write to the stream
            Dim encStream As New CryptoStream(ms, _
                        TripleDes.CreateEncryptor(), _
                        System.Security.Cryptography.CryptoStreamMode.Write)

            ' Encrypt the data
            encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
            encStream.FlushFinalBlock()

            ' Return as Base64
            Return System.Convert.ToBase64String(ms.ToArray)

        End Function

        ' Decrypt the hash string back to plain text
        Public Function DecryptData(ByVal encryptedtext As String) As String

            Try
                ' Convert the encrypted text string to a byte array
                Dim encryptedBytes() As Byte
                encryptedBytes = System.Convert.FromBase64String(encryptedtext)

                ' Create the stream
                Dim ms As New System.IO.MemoryStream
                ' Create the decoder to write to the stream
                Dim decStream As New CryptoStream(ms, _
                            TripleDes.CreateDecryptor(), _
                            System.Security.Cryptography.CryptoStreamMode.Write)

                ' Decrypt the data
                decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
                decStream.FlushFinalBlock()

                ' Convert the plaintext string to a byte array 
                Dim plaintextBytes() As Byte = ms.ToArray

                ' Return as Unicode 
                Return System.Text.Encoding.Unicode.GetString(plaintextBytes, 0, plaintextBytes.Length)

            Catch ex As Exception
                Return ""
            End Try

        End Function

    End Class


End Module
