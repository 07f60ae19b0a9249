' Stands in for O2S.Components.PDF4NET.Security (PDF4NET): the document security settings 002_ADP600 sets.
' They are handed on to PDFsharp's security settings when the document is saved (RC4, 128-bit key).

Namespace O2S.Components.PDF4NET.Security

    Public Class PDFSecurityManager
        Public Property EncryptionAlgorithm As EncryptionAlgorithm
        Public Property KeySize As EncryptionKeySize
        Public Property UserPassword As Byte()
        Public Property OwnerPassword As Byte()
        Public Property AllowPrint As Boolean
        Public Property FullQualityPrint As Boolean
        Public Property AllowModifyDocument As Boolean
        Public Property AllowExtractContent As Boolean
        Public Property AllowInteractiveEdit As Boolean
        Public Property AllowFormsFill As Boolean
        Public Property AllowAccessibilityExtractContent As Boolean
        Public Property AllowAssembleDocument As Boolean

        Friend Sub apply(doc As PdfSharp.Pdf.PdfDocument)
            Dim s As PdfSharp.Pdf.Security.PdfSecuritySettings = doc.SecuritySettings
            If UserPassword IsNot Nothing Then s.UserPassword = System.Text.Encoding.ASCII.GetString(UserPassword)
            If OwnerPassword IsNot Nothing Then s.OwnerPassword = System.Text.Encoding.ASCII.GetString(OwnerPassword)
            s.PermitPrint = AllowPrint
            s.PermitFullQualityPrint = FullQualityPrint
            s.PermitModifyDocument = AllowModifyDocument
            s.PermitExtractContent = AllowExtractContent
            s.PermitAnnotations = AllowInteractiveEdit
            s.PermitFormsFill = AllowFormsFill
            s.PermitAssembleDocument = AllowAssembleDocument
            ' RC4 with a 128-bit key is the one algorithm the code asks for
            doc.SecurityHandler.SetEncryptionToV2With128Bits()
        End Sub
    End Class

    Public Enum EncryptionAlgorithm
        RC4
    End Enum

    Public Enum EncryptionKeySize
        Key128Bit
    End Enum

End Namespace
