' Draws the reading-information block of one result's PDF report onto the current page, moving the
' shared vertical cursor currY down one line at a time. The block has up to three sections. The
' first is a header with the last zero and span times. The second covers the method: scale, TC,
' temperature and wavelength, an optional multiplier/range row, equation-specific constants,
' stability and limits. The third is an optional GLP section with user and batch. The canvas,
' fonts, tab positions and currY must already be set up on the class before the call. currY is
' left below the last section, so later output carries on from there.
Option Strict On
Imports Microsoft.VisualBasic
Imports System.Data.Common
Imports System.Math
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports O2S.Components.PDF4NET.PDFFile

Partial Public Class classpdfoutput

    ''' <summary>
    ''' sectionendspacing is the extra vertical gap added after each section; the default of -1
    ''' means "use the normal line spacing".
    ''' </summary>
    Public Function outputreadinfo(ByRef result As classresult, Optional ByVal sectionendspacing As Single = -1) As Boolean
        Dim failed As Boolean
        Dim usedscale As String

        Dim mode() As String = {"low", "medium", "high", "auto"}
        Dim extrainfo As String = ""
        Dim wavelength As Integer = result.method.wavelength
        Dim usedtc As String

        ' Any negative value, not just the default, is replaced by pageLineSpacing. A value of
        ' zero is kept and gives no extra gap between sections.
        If sectionendspacing < 0 Then sectionendspacing = pageLineSpacing

        ' Each section heading is bold text with a rule 1.5 mm below it. The rule runs from the
        ' left margin to the same distance from the right edge.
        pdfPage.Canvas.DrawText(lang.dialogs(354), fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
        pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + (1.5 * toMM), pageWidth - pageLeftMargin, currY + (1.5 * toMM))

        currY = currY + pageLineSpacing

        pdfPage.Canvas.DrawText(lang.dialogs(355), fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
        ' Labels go at the left margin and values at tab A. Both timestamps go through the
        ' configured date formatter.
        pdfPage.Canvas.DrawText(config.datetime.datestrformat(result.lastzero), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)

        currY = currY + pageLineSpacing

        pdfPage.Canvas.DrawText(lang.dialogs(358), fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
        pdfPage.Canvas.DrawText(config.datetime.datestrformat(result.lastspan), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)

        currY = currY + pageLineSpacing
        currY = currY + sectionendspacing

        pdfPage.Canvas.DrawText(lang.names(25), fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
        pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + (1.5 * toMM), pageWidth - pageLeftMargin, currY + (1.5 * toMM))
        currY = currY + pageLineSpacing

        ' The method name row appears only when method support is switched on in the
        ' configuration.
        If methods.usemethods <> 0 Then
            pdfPage.Canvas.DrawText(lang.dialogs(81), fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
            pdfPage.Canvas.DrawText(result.method.name, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
            currY = currY + pageLineSpacing
        End If

        pdfPage.Canvas.DrawText(lang.names(102), fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)

        ' The scale text is fitted to a 190-unit width. If the full name is wider than that, only
        ' its short id is printed. Otherwise the id is appended as " (id)", unless the name
        ' already has a parenthesis. If that combined text is too wide, the bare name is used. For
        ' example, a 150-wide name whose combined text measures 210 is printed bare, while a
        ' 200-wide name becomes just the id.
        usedscale = result.method.scale
        ' A 1×1 bitmap exists only to provide a GDI+ Graphics for MeasureString. Widths are
        ' measured in the ftmenubutton font, not the PDF font used to draw the text.
        Dim testbitmap As New Bitmap(1, 1)
        Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(testbitmap)

        If g.MeasureString(usedscale, ftmenubutton).Width > 190 Then
            usedscale = result.method.returnscale.id
        Else
            If Not (usedscale.Contains("(") Or usedscale.Contains(")")) Then
                usedscale = usedscale & " (" & result.method.returnscale.id & ")"
            End If
            If g.MeasureString(usedscale, ftmenubutton).Width > 190 Then
                usedscale = result.method.scale
            End If
        End If

        pdfPage.Canvas.DrawText(usedscale, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)

        ' TC shares the scale's row, with its label at tab B and its value at tab C. It is fitted
        ' by the same 190-width rule as the scale.
        pdfPage.Canvas.DrawText("TC:", fntNormal, Nothing, brushBlack, pageTabBPos, currY, 0, PDFTextAlign.vbaLeft)
        usedtc = result.method.tc

        If g.MeasureString(usedtc, ftmenubutton).Width > 190 Then
            usedtc = result.method.returntc.id
        Else
            If Not (usedtc.Contains("(") Or usedtc.Contains(")")) Then
                usedtc = usedtc & " (" & result.method.returntc.id & ")"
            End If
            If g.MeasureString(usedtc, ftmenubutton).Width > 190 Then
                usedtc = result.method.tc
            End If
        End If
        ' The Graphics and bitmap are released only after both scale and TC have been measured.
        ' Neither may be used after this point.
        g.Dispose()
        testbitmap.Dispose()
        pdfPage.Canvas.DrawText(usedtc, fntNormal, Nothing, brushBlack, pageTabCPos, currY, 0, PDFTextAlign.vbaLeft)

        currY = currY + pageLineSpacing

        ' When temperature mode is 0, a bracketed note is added after the set temperature, which
        ' is printed with one decimal.
        If config.temp.mode = 0 Then extrainfo = " (" & lang.names(131) & ")"

        pdfPage.Canvas.DrawText(lang.names(52) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
        pdfPage.Canvas.DrawText(result.method.settemp.ToString("0.0") & "°C" & extrainfo, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)

        pdfPage.Canvas.DrawText(lang.names(244), fntNormal, Nothing, brushBlack, pageTabBPos, currY, 0, PDFTextAlign.vbaLeft)
        pdfPage.Canvas.DrawText(result.method.wavelength.ToString & " nm", fntNormal, Nothing, brushBlack, pageTabCPos, currY, 0, PDFTextAlign.vbaLeft)

        currY = currY + pageLineSpacing

        Dim tabpos As Single = pageLeftMargin
        Dim tab2 As Boolean = False
        ' The multiplier is shown only for equations 1, 100 and 101, and only when it differs from
        ' 1 by more than 0.01. For example, 1.005 is hidden, while 1.02 is shown as "1.02" and 1.5
        ' as "1.5". tabpos records whether anything has been drawn on this row.
        If (result.method.scaleequation = 100 Or result.method.scaleequation = 101 Or result.method.scaleequation = 1) AndAlso (result.method.multi > 1.01 Or result.method.multi < 0.99) Then
            pdfPage.Canvas.DrawText(lang.names(175) & ":", fntNormal, Nothing, brushBlack, tabpos, currY, 0, PDFTextAlign.vbaLeft)
            pdfPage.Canvas.DrawText(result.method.multi.ToString("0.0#"), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
            tabpos = pageTabBPos
        End If

        ' The range is shown only for equation 100 with a range other than 3. Its text is
        ' lang.values(90 + range), so range 1 uses entry 91. If the multiplier already fills the
        ' left half of the row, the range label starts at tab B. Its value is then offset by the
        ' same label-to-value gap as tab A has from the margin.
        If result.method.scaleequation = 100 AndAlso result.method.range <> 3 Then
            pdfPage.Canvas.DrawText(lang.names(176) & ":", fntNormal, Nothing, brushBlack, tabpos, currY, 0, PDFTextAlign.vbaLeft)
            pdfPage.Canvas.DrawText(lang.values(90 + result.method.range), fntNormal, Nothing, brushBlack, tabpos + (pageTabAPos - pageLeftMargin), currY, 0, PDFTextAlign.vbaLeft)
            tabpos = pageTabBPos
        End If

        ' The positions are compared as two-decimal strings rather than as raw Singles. The row is
        ' advanced only if the multiplier or the range was drawn.
        If tabpos.ToString("0.00") <> pageLeftMargin.ToString("0.00") Then
            currY = currY + pageLineSpacing
        End If

        ' Equations 102 to 107 each print their own constant from eqconsts, with four decimals
        ' except 104, which uses two. Most of them also print the tube length with three decimals.
        ' Equation 103 reads index 2, and the others read index 3. Equation 107 adds a second row
        ' with index 4. Equation 106 has no tube length. Other values of 102 or above print
        ' nothing here.
        If result.method.scaleequation >= 102 Then
            Select Case result.method.scaleequation
                Case 102
                    pdfPage.Canvas.DrawText(lang.names(177) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(result.eqconsts(3).ToString("0.0000"), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(lang.names(275), fntNormal, Nothing, brushBlack, pageTabBPos, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(result.method.tubelength.ToString("0.000"), fntNormal, Nothing, brushBlack, pageTabCPos, currY, 0, PDFTextAlign.vbaLeft)
                    currY = currY + pageLineSpacing
                Case 107
                    pdfPage.Canvas.DrawText(lang.names(177) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(result.eqconsts(3).ToString("0.0000"), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(lang.names(275), fntNormal, Nothing, brushBlack, pageTabBPos, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(result.method.tubelength.ToString("0.000"), fntNormal, Nothing, brushBlack, pageTabCPos, currY, 0, PDFTextAlign.vbaLeft)
                    currY = currY + pageLineSpacing
                    pdfPage.Canvas.DrawText(lang.names(309), fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(result.eqconsts(4).ToString("0.0000"), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
                    currY = currY + pageLineSpacing
                Case 103
                    pdfPage.Canvas.DrawText(lang.names(193), fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(result.eqconsts(2).ToString("0.0000"), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(lang.names(275), fntNormal, Nothing, brushBlack, pageTabBPos, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(result.method.tubelength.ToString("0.000"), fntNormal, Nothing, brushBlack, pageTabCPos, currY, 0, PDFTextAlign.vbaLeft)
                    currY = currY + pageLineSpacing
                Case 104
                    pdfPage.Canvas.DrawText(lang.names(188), fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(result.eqconsts(3).ToString("0.00"), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(lang.names(275), fntNormal, Nothing, brushBlack, pageTabBPos, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(result.method.tubelength.ToString("0.000"), fntNormal, Nothing, brushBlack, pageTabCPos, currY, 0, PDFTextAlign.vbaLeft)
                    currY = currY + pageLineSpacing
                Case 105
                    pdfPage.Canvas.DrawText(lang.names(184) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(result.eqconsts(3).ToString("0.0000"), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(lang.names(275), fntNormal, Nothing, brushBlack, pageTabBPos, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(result.method.tubelength.ToString("0.000"), fntNormal, Nothing, brushBlack, pageTabCPos, currY, 0, PDFTextAlign.vbaLeft)
                    currY = currY + pageLineSpacing
                Case 106
                    pdfPage.Canvas.DrawText(lang.names(184) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
                    pdfPage.Canvas.DrawText(result.eqconsts(3).ToString("0.0000"), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
                    currY = currY + pageLineSpacing
            End Select
        End If

        ' The stability summary row appears only when a stability mode is set.
        If result.method.stability.mode <> 0 Then
            pdfPage.Canvas.DrawText(lang.names(53) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
            pdfPage.Canvas.DrawText(result.method.stabilitysummary, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
            currY = currY + pageLineSpacing
        End If

        ' Limits are printed only for measurement reads whose method has at least one limit item.
        ' With the non-short-circuit And, both conditions are always evaluated.
        If result.method.limits.items.Count > 0 And result.readtype = resultreadtypes.measurement Then
            pdfPage.Canvas.DrawText(lang.names(54) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
            pdfPage.Canvas.DrawText(result.method.limitssummary, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
            currY = currY + pageLineSpacing
        End If

        currY = currY + sectionendspacing

        ' The GLP heading appears when either setting is nonzero, but each row needs its setting
        ' to be positive. A negative setting therefore gives the heading without that row.
        If config.glp.batch <> 0 Or config.glp.loguser <> 0 Then
            pdfPage.Canvas.DrawText(lang.dialogs(357), fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
            pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + (1.5 * toMM), pageWidth - pageLeftMargin, currY + (1.5 * toMM))
            currY = currY + pageLineSpacing

            tabpos = pageLeftMargin

            If config.glp.loguser > 0 Then
                pdfPage.Canvas.DrawText(lang.names(71), fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
                pdfPage.Canvas.DrawText(result.user, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
                currY = currY + pageLineSpacing
            End If

            If config.glp.batch > 0 Then
                pdfPage.Canvas.DrawText(lang.names(70), fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.vbaLeft)
                pdfPage.Canvas.DrawText(result.batch, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.vbaLeft)
                currY = currY + pageLineSpacing
            End If

            ' The trailing gap is added only when the GLP section was drawn. Otherwise currY stays
            ' right after the method section's own gap.
            currY = currY + sectionendspacing
        End If

        Return failed
    End Function


End Class
