' Stands in for O2S.Components.PDF4NET (PDF4NET, the PDF library of the instrument's firmware): only the
' document, page and document-information members 002_ADP600 calls. The work is handed on to PDFsharp.
Imports O2S.Components.PDF4NET.Graphics

Namespace O2S.Components.PDF4NET

    Public Class PDFDocument
        Implements IDisposable

        Private doc As New PdfSharp.Pdf.PdfDocument()
        Public ReadOnly Property Pages As New List(Of PDFPage)
        Public Property SecurityManager As Security.PDFSecurityManager
        Public Property DocumentInformation As PDFDocumentInformation

        Public Function AddPage() As PDFPage
            Dim page As New PDFPage(doc.AddPage())
            Pages.Add(page)
            Return page
        End Function

        Public Sub Save(path As String)
            ' a page's canvas stays open for drawing until the document is written
            For Each page As PDFPage In Pages
                page.closecanvas()
            Next
            If DocumentInformation IsNot Nothing Then
                doc.Info.Creator = DocumentInformation.Creator
                doc.Info.Author = DocumentInformation.Author
            End If
            If SecurityManager IsNot Nothing Then SecurityManager.apply(doc)
            Using fs As New System.IO.FileStream(path, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                doc.Save(fs)
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            doc.Dispose()
        End Sub
    End Class

    Public Class PDFPage
        Private page As PdfSharp.Pdf.PdfPage
        Private gfx As PDFCanvas

        Friend Sub New(_page As PdfSharp.Pdf.PdfPage)
            page = _page
        End Sub

        Public WriteOnly Property Size As PDFPageSize
            Set(value As PDFPageSize)
                page.Size = PdfSharp.PageSize.A4
            End Set
        End Property

        Public WriteOnly Property Orientation As PDFPageOrientation
            Set(value As PDFPageOrientation)
                page.Orientation = If(value = PDFPageOrientation.Landscape, PdfSharp.PageOrientation.Landscape, PdfSharp.PageOrientation.Portrait)
            End Set
        End Property

        ' in points, across the page as it is drawn on (landscape included)
        Public ReadOnly Property Width As Single
            Get
                Return CSng(page.Width.Point)
            End Get
        End Property

        ' one canvas per page, kept, as footers are drawn on earlier pages once all pages exist
        Public ReadOnly Property Canvas As PDFCanvas
            Get
                If gfx Is Nothing Then gfx = New PDFCanvas(PdfSharp.Drawing.XGraphics.FromPdfPage(page))
                Return gfx
            End Get
        End Property

        Friend Sub closecanvas()
            If gfx IsNot Nothing Then gfx.close()
            gfx = Nothing
        End Sub
    End Class

    Public Enum PDFPageSize
        A4
    End Enum

    Public Enum PDFPageOrientation
        Portrait = 0
        Landscape = 1
    End Enum

    Public Class PDFDocumentInformation
        Public Property Creator As String
        Public Property Author As String
        ' PDFsharp writes its own producer entry, so this one is only kept
        Public Property Producer As String
    End Class

End Namespace
