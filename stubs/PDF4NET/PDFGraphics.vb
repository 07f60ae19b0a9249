' Stands in for O2S.Components.PDF4NET.Graphics (PDF4NET): the page canvas (DrawText, DrawLine, DrawImage),
' colours, brushes, pens, images and text alignment as 002_ADP600 calls them. Drawing is handed on to
' PDFsharp's XGraphics; coordinates are points from the top-left corner of the page.
Imports PdfSharp.Drawing
Imports O2S.Components.PDF4NET.Graphics.Fonts

Namespace O2S.Components.PDF4NET.Graphics

    Public Class PDFCanvas
        Private gfx As XGraphics

        Friend Sub New(_gfx As XGraphics)
            gfx = _gfx
        End Sub

        Public Sub DrawText(text As String, font As PDFFontBase, pen As PDFPen, brush As PDFBrush, x As Double, y As Double, Optional angle As Double = 0, Optional align As PDFTextAlign = PDFTextAlign.TopLeft)
            If angle <> 0 Then
                gfx.Save()
                gfx.RotateAtTransform(-angle, New XPoint(x, y))
            End If
            gfx.DrawString(text, font.xfont, brush.xbrush, x, y, stringformat(align))
            If angle <> 0 Then gfx.Restore()
        End Sub

        Public Sub DrawLine(pen As PDFPen, x1 As Double, y1 As Double, x2 As Double, y2 As Double)
            gfx.DrawLine(pen.xpen, x1, y1, x2, y2)
        End Sub

        Public Sub DrawImage(image As PDFImage, x As Double, y As Double, width As Double, height As Double, angle As Double, keepaspectratio As PDFKeepAspectRatio, mirroring As PDFContentMirroring)
            Dim ximg As XImage = image.ximage
            If keepaspectratio = PDFKeepAspectRatio.X Then height = width * ximg.PixelHeight / ximg.PixelWidth
            If angle <> 0 Then
                gfx.Save()
                gfx.RotateAtTransform(-angle, New XPoint(x, y))
            End If
            gfx.DrawImage(ximg, x, y, width, height)
            If angle <> 0 Then gfx.Restore()
        End Sub

        Private Shared Function stringformat(align As PDFTextAlign) As XStringFormat
            Select Case align
                Case PDFTextAlign.TopRight : Return XStringFormats.TopRight
                Case PDFTextAlign.MiddleLeft : Return XStringFormats.CenterLeft
                Case PDFTextAlign.BaselineLeft : Return XStringFormats.BaseLineLeft
                Case PDFTextAlign.BaselineCenter : Return XStringFormats.BaseLineCenter
                Case PDFTextAlign.BaselineRight : Return XStringFormats.BaseLineRight
                Case PDFTextAlign.BottomCenter : Return XStringFormats.BottomCenter
                Case Else : Return XStringFormats.TopLeft
            End Select
        End Function

        Friend Sub close()
            gfx.Dispose()
        End Sub
    End Class

    Public Enum PDFTextAlign
        TopLeft
        TopRight
        MiddleLeft
        BaselineLeft
        BaselineCenter
        BaselineRight
        BottomCenter
        ' the report sections of classpdfoutput.ReadInfo.vb put a heading at currY and its rule 1.5 mm below it,
        ' as the other reports do with MiddleLeft
        vbaLeft = MiddleLeft
    End Enum

    Public Enum PDFKeepAspectRatio
        ' the height follows from the width given
        X
    End Enum

    Public Enum PDFContentMirroring
        None
    End Enum

    Public Class PDFRgbColor
        Friend color As XColor

        Public Sub New(r As Integer, g As Integer, b As Integer)
            color = XColor.FromArgb(r, g, b)
        End Sub
    End Class

    Public Class PDFBrush
        Friend xbrush As XSolidBrush

        Public Sub New(color As PDFRgbColor)
            xbrush = New XSolidBrush(color.color)
        End Sub
    End Class

    Public Class PDFPen
        Friend xpen As XPen

        Public Sub New(color As PDFRgbColor, width As Double)
            xpen = New XPen(color.color, width)
        End Sub
    End Class

    Public Class PDFImage
        Friend ximage As XImage

        Public Sub New(bitmap As System.Drawing.Bitmap)
            ' PDFsharp reads the bitmap as PNG
            Dim ms As New IO.MemoryStream()
            bitmap.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            ms.Position = 0
            ximage = XImage.FromStream(ms)
        End Sub
    End Class

End Namespace
