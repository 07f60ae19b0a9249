' Stands in for O2S.Components.PDF4NET.Graphics.Fonts (PDF4NET): the report fonts 002_ADP600 makes
' (PDFFont for western languages, CJKFont for Chinese, Japanese, Korean and Russian). PDFsharp draws them
' from fonts of Debian's packages: Liberation Sans (fonts-liberation2) and WenQuanYi Zen Hei
' (fonts-wqy-zenhei, which covers Latin, Cyrillic, Han, Kana and Hangul; bold and italic are simulated).
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts

Namespace O2S.Components.PDF4NET.Graphics.Fonts

    Public MustInherit Class PDFFontBase
        Private ReadOnly family As String
        Private ReadOnly size As Double
        Private _xfont As XFont
        Private Shared measure As XGraphics

        Shared Sub New()
            GlobalFontSettings.FontResolver = New fontresolver()
            ' text in any script the font holds, not only the WinAnsi characters
            GlobalFontSettings.DefaultFontEncoding = PdfSharp.Pdf.PdfFontEncoding.Unicode
        End Sub

        Protected Sub New(_family As String, _size As Double)
            family = _family
            size = _size
        End Sub

        Public Property Bold As Boolean
        Public Property Italic As Boolean

        ' width of the text in points
        Public Function MeasureString(text As String) As Double
            If measure Is Nothing Then measure = XGraphics.CreateMeasureContext(New XSize(2000, 2000), XGraphicsUnit.Point, XPageDirection.Downwards)
            Return measure.MeasureString(text, xfont).Width
        End Function

        Friend ReadOnly Property xfont As XFont
            Get
                Dim style As XFontStyleEx = If(Bold, XFontStyleEx.Bold, XFontStyleEx.Regular) Or If(Italic, XFontStyleEx.Italic, XFontStyleEx.Regular)
                If _xfont Is Nothing OrElse _xfont.Style <> style Then _xfont = New XFont(family, size, style)
                Return _xfont
            End Get
        End Property
    End Class

    Public Class PDFFont
        Inherits PDFFontBase

        Public Sub New(face As PDFFontFace, size As Single)
            MyBase.New(fontresolver.western, size)
        End Sub
    End Class

    Public Class CJKFont
        Inherits PDFFontBase

        Public Sub New(face As CJKFontFace, size As Single)
            MyBase.New(fontresolver.cjk, size)
        End Sub
    End Class

    ' every face the code asks for is drawn with Liberation Sans
    Public Enum PDFFontFace
        Sans = 3
    End Enum

    ' both faces the code asks for are drawn with WenQuanYi Zen Hei
    Public Enum CJKFontFace
        KoreanRussian = 2
        ChineseJapanese = 6
    End Enum

    Friend Class fontresolver
        Implements IFontResolver

        Friend Const western As String = "western"
        Friend Const cjk As String = "cjk"
        Private Const fontfolder As String = "/usr/share/fonts"
        Private Shared ReadOnly cache As New Dictionary(Of String, Byte())

        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            If familyName = cjk Then Return New FontResolverInfo("wqy-zenhei.ttc", bold, italic)
            Dim style As String = If(bold, "Bold", "") & If(italic, "Italic", "")
            Return New FontResolverInfo("LiberationSans-" & If(style = "", "Regular", style) & ".ttf")
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            SyncLock cache
                If Not cache.ContainsKey(faceName) Then
                    Dim files() As String = IO.Directory.GetFiles(fontfolder, faceName, IO.SearchOption.AllDirectories)
                    If files.Length = 0 Then Throw New IO.FileNotFoundException("font not installed: " & faceName, faceName)
                    Dim data() As Byte = IO.File.ReadAllBytes(files(0))
                    If faceName.EndsWith(".ttc") Then data = firstface(data)
                    cache(faceName) = data
                End If
                Return cache(faceName)
            End SyncLock
        End Function

        ' PDFsharp reads single TrueType files only: copy the first face of a collection into one
        Private Shared Function firstface(ttc() As Byte) As Byte()
            Dim face As Integer = be32(ttc, 12)
            Dim tables As Integer = (CInt(ttc(face + 4)) << 8) Or ttc(face + 5)
            Dim header(12 + 16 * tables - 1) As Byte
            Array.Copy(ttc, face, header, 0, header.Length)
            Dim pos As Integer = header.Length
            For i As Integer = 0 To tables - 1
                Dim length As Integer = be32(header, 12 + 16 * i + 12)
                Dim b() As Byte = BitConverter.GetBytes(pos)
                Array.Reverse(b)
                Array.Copy(b, 0, header, 12 + 16 * i + 8, 4)
                pos += (length + 3) And Not 3
            Next
            Dim ttf(pos - 1) As Byte
            Array.Copy(header, ttf, header.Length)
            For i As Integer = 0 To tables - 1
                Array.Copy(ttc, be32(ttc, face + 12 + 16 * i + 8), ttf, be32(header, 12 + 16 * i + 8), be32(header, 12 + 16 * i + 12))
            Next
            Return ttf
        End Function

        Private Shared Function be32(b() As Byte, i As Integer) As Integer
            Return (CInt(b(i)) << 24) Or (CInt(b(i + 1)) << 16) Or (CInt(b(i + 2)) << 8) Or b(i + 3)
        End Function
    End Class

End Namespace
