' Lays out report sections on a shared PDF page: a statistics block for two value columns, a page
' footer, and two complete reports (a numbered list of method names and a per-wavelength
' calibration summary). All members share the partial class's state: `pdfDoc` and `pdfPage`
' receive the drawing, `currY` is the running vertical position that each row advances by
' `pageLineSpacing`, and `path` and `filename` choose where the file is written. A complete report
' must run in this order: set `path` and `filename`, call `createnewpdf`, call `outputheader`,
' draw the body, call `outputfooter`, then call `outputfinished`. `outputfinished` saves and
' disposes the document, so nothing can be drawn after it.
Imports System.IO
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.PDFFile
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts

Partial Public Class classpdfoutput


    ' fonts

    ' brush and pens

    ' current y position

   
    ' path (for file upload)

    ' filename (for file upload)


    Public Function outputanalysis(ByVal noofresults As Integer, ByVal dforms() As Integer, ByVal mean() As Double, ByVal min() As Double, ByVal max() As Double, ByVal spread() As Double, ByVal stddev() As Double) As Boolean

        ' next line
        currY = currY + pageLineSpacing

        '  save y position for column B
        Dim ycolumnB As Single
        ' Keeps the starting row of this block, although later rows place column B by tab position
        ' on the same `currY`.
        ycolumnB = currY

        pdfPage.Canvas.DrawText(lang.names(117), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)

        ' ave
        Dim reading As String
        ' Each statistic row puts its label at the left margin, the first series (index 0) at tab
        ' A and the second series (index 1) at tab B, each formatted with its own `dforms` entry.
        reading = formatreading(mean(0), dforms(0))
        pdfPage.Canvas.DrawText(reading, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        reading = formatreading(mean(1), dforms(1))
        pdfPage.Canvas.DrawText(reading, fntNormal, Nothing, brushBlack, pageTabBPos, currY)

        currY = currY + pageLineSpacing

        ' std dev max
        pdfPage.Canvas.DrawText(lang.names(118), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        ' A standard deviation needs at least two results, so with zero or one result both columns
        ' show "-" instead of a value.
        If noofresults > 1 Then
            reading = formatreading(stddev(0), dforms(0) + 16)
            pdfPage.Canvas.DrawText(reading, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
            reading = formatreading(stddev(1), dforms(1) + 16)
            pdfPage.Canvas.DrawText(reading, fntNormal, Nothing, brushBlack, pageTabBPos, currY)
        Else
            pdfPage.Canvas.DrawText("-", fntNormal, Nothing, brushBlack, pageTabAPos, currY)
            pdfPage.Canvas.DrawText("-", fntNormal, Nothing, brushBlack, pageTabBPos, currY)
        End If

        currY = currY + pageLineSpacing

        ' min
        pdfPage.Canvas.DrawText(lang.names(115), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        reading = formatreading(min(0), dforms(0))
        pdfPage.Canvas.DrawText(reading, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        reading = formatreading(min(1), dforms(1))
        pdfPage.Canvas.DrawText(reading, fntNormal, Nothing, brushBlack, pageTabBPos, currY)

        currY = currY + pageLineSpacing

        ' max
        pdfPage.Canvas.DrawText(lang.names(116), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        reading = formatreading(max(0), dforms(0))
        pdfPage.Canvas.DrawText(reading, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        reading = formatreading(max(1), dforms(1))
        pdfPage.Canvas.DrawText(reading, fntNormal, Nothing, brushBlack, pageTabBPos, currY)

        currY = currY + pageLineSpacing

        ' spread
        pdfPage.Canvas.DrawText(lang.names(124), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        reading = formatreading(spread(0), dforms(0))
        pdfPage.Canvas.DrawText(reading, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        reading = formatreading(spread(1), dforms(1))
        pdfPage.Canvas.DrawText(reading, fntNormal, Nothing, brushBlack, pageTabBPos, currY)

        currY = currY + pageLineSpacing

    End Function

  

    ''' <summary>
    ''' Draws the footer at a fixed place near the bottom of the page, whatever `currY` was before,
    ''' so body content that ran that far down would overlap it.
    ''' </summary>
    Public Function outputfooter() As Boolean

        currY = pageHeight - pageTopMargin - pageLineSpacing

        ' draw line
        pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY, pageWidth - pageLeftMargin, currY)

        ' Date and filename sit 5 mm below the rule; the filename is right-aligned to the right
        ' margin, mirroring the date at the left margin.
        currY = currY + (5 * toMM)

        ' draw dateandtime

        pdfPage.Canvas.DrawText(Now.ToString(config.datetime.currentdateformat & " HH:mm:ss"), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)


        ' draw filename
        pdfPage.Canvas.DrawText(filename, fntNormal, Nothing, brushBlack, pageWidth - pageLeftMargin, currY, 0, PDFTextAlign.TopRight)


    End Function

    ''' <summary>
    ''' Writes the document to `path` plus `filename` and then releases it; callers must have
    ''' created the document with `createnewpdf` first.
    ''' </summary>
    Public Function outputfinished() As Boolean

        ' add final slash to path
        Dim strPath As String
        strPath = path
        ' Adds a trailing backslash only when one is missing, so "...\PDFs\yyyy\03" and
        ' "...\PDFs\yyyy\03\" both give the same full file name. `path` must not be empty, because
        ' `Substring` on an empty string throws.
        If strPath.Substring(strPath.Length - 1, 1) <> "\" Then
            strPath = strPath & "\"
        End If

        ' save file
        Try
            ' `Dispose` in the `Finally` block runs even when `Save` throws, and the exception
            ' still reaches the caller. In both cases `pdfDoc` is unusable afterwards.
            pdfDoc.Save(strPath & filename)
        Finally
            'release memory
            pdfDoc.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Builds a two-column PDF listing method names. It returns `False` without creating a file
    ''' when more than 64 entries would be listed, because each column holds 32 rows.
    ''' </summary>
    Public Function outputmethodlist(ByVal _filename As String) As Boolean

        Dim i As Integer
        Dim index As Integer

        Dim list(2, 200) As String
        index = 0

        ' When `hidenom` is nonzero, the first two items of `methods.items` are left out.
        ' Numbering then starts at 1 from the third item, so item index 2 is stored as "001".
        If methods.hidenom = 0 Then
            For i = 0 To methods.items.Count - 1
                list(0, index) = (i + 1).ToString("000")
                list(1, index) = methods.items(i).name
                index = index + 1
            Next
        Else
            For i = 2 To methods.items.Count - 1
                list(0, index) = (i - 1).ToString("000")
                list(1, index) = methods.items(i).name
                index = index + 1
            Next
        End If

        ' 64 is the capacity of the two 32-row columns drawn below.
        If index > 64 Then
            Return False
        End If


        'detect current path for saving
        ' temp folder variables
        Dim currentdate As Date
        currentdate = Now
        ' The file goes into a year and month folder; for example, March gives a month part of
        ' "03" because of the "00" format.
        path = "\SDMemory\ADP600\User\PDFs\" & currentdate.Year.ToString("0000") & "\" & currentdate.Month.ToString("00") & "\"
        ' temp folder variables
        filename = _filename

        Dim blnPDF As Boolean = createnewpdf(path, filename, 0)

        If blnPDF = True Then

            '''''''''''''
            'output title

            Dim result As New classresult
            ' The header is drawn from a new, empty `classresult`.
            outputheader(result, -1)

            'output test details
            pdfPage.Canvas.DrawText(lang.names(140), fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY)

            pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + (1.5 * toMM), pageWidth - pageLeftMargin, currY + (1.5 * toMM))

            currY = currY + pageLineSpacing
            pdfPage.Canvas.DrawText(lang.names(266), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)

            ' The column caption is `lang.names(76)` with its last character dropped, so that
            ' string must not be empty.
            pdfPage.Canvas.DrawText(lang.names(76).Substring(0, lang.names(76).Length - 1), fntNormal, Nothing, brushBlack, pageTabAPos - (20 * toMM), currY)



            ' Captions for a second column appear only when there are more than 32 entries.
            If index > 32 Then
                pdfPage.Canvas.DrawText(lang.names(266), fntNormal, Nothing, brushBlack, pageTabBPos, currY)

                pdfPage.Canvas.DrawText(lang.names(76).Substring(0, lang.names(76).Length - 1), fntNormal, Nothing, brushBlack, pageTabCPos - (20 * toMM), currY)

            End If

            currY = currY + pageLineSpacing

            Dim x As Single
            Dim xname As Single
            Dim y As Single
            y = currY

            ' Entries 0–31 go in the left column. From entry 32 onward, x moves to tab B and
            ' `currY` resets to the saved first row, so entries 33–64 line up beside entries 1–32.
            ' For example, 40 methods give 32 rows on the left and 8 on the right. The number
            ' drawn is the row position i+1, not the formatted number in `list(0, …)`.
            For i = 0 To (index - 1)
                If i < 32 Then
                    x = pageLeftMargin
                    xname = pageTabAPos - (20 * toMM)
                Else
                    x = pageTabBPos
                    xname = pageTabCPos - (20 * toMM)
                End If
                If i = 32 Then
                    currY = y
                End If
                pdfPage.Canvas.DrawText((i + 1).ToString, fntNormal, Nothing, brushBlack, x, currY)
                pdfPage.Canvas.DrawText(list(1, i), fntNormal, Nothing, brushBlack, xname, currY)

                currY = currY + pageLineSpacing
            Next

            outputfooter()

            outputfinished()

        End If

        ' `True` is returned here whether or not `createnewpdf` succeeded.
        Return True

    End Function


    ''' <summary>
    ''' Produces a calibration report with one block per available filter wavelength and returns
    ''' whether the PDF was created.
    ''' </summary>
    Public Function outputcalibreport(ByVal _filename As String) As Boolean

        Dim listWaves() As String
        ' Every entry must be a numeric string, because each one is converted with `CInt` in the
        ' loop.
        listWaves = digipol.filters.available

        'detect current path for saving
        ' temp folder variables
        Dim currentdate As Date
        currentdate = Now
        path = "\SDMemory\ADP600\User\PDFs\" & currentdate.Year.ToString("0000") & "\" & currentdate.Month.ToString("00") & "\"
        ' temp folder variables
        filename = _filename

        'get input value
        Dim offset As Single = (15 * toMM)

        Dim blnPDF As Boolean = createnewpdf(path, filename, 0)

        If blnPDF = True Then

            '''''''''''''
            'output title

            Dim result As New classresult
            outputheader(result, -1)

            'output test details
            pdfPage.Canvas.DrawText(lang.dialogs(96), fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY)

            pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + (1.5 * toMM), pageWidth - pageLeftMargin, currY + (1.5 * toMM))

            currY = currY + pageLineSpacing

            currY = currY + pageLineSpacing
            pdfPage.Canvas.DrawText(lang.names(234), fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY)
            pdfPage.Canvas.DrawText(lang.dialogs(97), fntNormalBold, Nothing, brushBlack, pageTabAPos - offset, currY)
            pdfPage.Canvas.DrawText(lang.dialogs(98), fntNormalBold, Nothing, brushBlack, pageTabBPos + offset, currY)
            currY = currY + pageLineSpacing
            ' Each wavelength row shows the zero calibration date. The span part depends on
            ' whether the span date reads "factory set" (compared case-insensitively).
            For i As Integer = 0 To listWaves.Count - 1
                Dim wavlen As Integer = CInt(listWaves(i))
                Dim cal As optics.classcalib.classcalibwavelen = newcalib.returncalibwavelen(wavlen)
                Dim span_user As String
                Dim span_date As String

                pdfPage.Canvas.DrawText(wavlen.ToString & " nm", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
                pdfPage.Canvas.DrawText(cal.current_zero_date_regional, fntNormal, Nothing, brushBlack, pageTabAPos - offset, currY)
                span_date = cal.current_span_date
                ' A user span calibration also shows span details at tab C and, when GLP batch or
                ' user logging is on, extra rows of user or batch data under the date columns.
                If span_date.ToLower <> "factory set" Then
                    pdfPage.Canvas.DrawText(cal.current_span_date_regional, fntNormal, Nothing, brushBlack, pageTabBPos + offset, currY)
                    pdfPage.Canvas.DrawText(cal.current_span_details, fntNormal, Nothing, brushBlack, pageTabCPos, currY)
                    currY = currY + pageLineSpacing
                    ' GLP rows are drawn when the sum of the two flags is positive. With both
                    ' flags on, the block uses four line advances: the date row, a user row, a
                    ' batch row and a spacer.
                    If config.glp.batch + config.glp.loguser > 0 Then
                        If config.glp.batch > 0 And config.glp.loguser > 0 Then
                            pdfPage.Canvas.DrawText(cal.current_zero_user, fntNormal, Nothing, brushBlack, pageTabAPos - offset, currY)
                            pdfPage.Canvas.DrawText(cal.current_span_user, fntNormal, Nothing, brushBlack, pageTabBPos + offset, currY)
                            currY = currY + pageLineSpacing
                            pdfPage.Canvas.DrawText(cal.current_zero_batch, fntNormal, Nothing, brushBlack, pageTabAPos - offset, currY)
                            pdfPage.Canvas.DrawText(cal.current_span_batch, fntNormal, Nothing, brushBlack, pageTabBPos + offset, currY)
                        Else
                            ' With only one flag on, a single row shows either batch or user
                            ' values for zero and span. `span_user` holds whichever span value was
                            ' chosen.
                            Dim detail As String
                            If config.glp.batch > 0 Then
                                detail = cal.current_zero_batch
                                span_user = cal.current_span_batch
                            Else
                                detail = cal.current_zero_user
                                span_user = cal.current_span_user
                            End If
                            pdfPage.Canvas.DrawText(detail, fntNormal, Nothing, brushBlack, pageTabAPos - offset, currY)
                            pdfPage.Canvas.DrawText(span_user, fntNormal, Nothing, brushBlack, pageTabBPos + offset, currY)
                        End If
                        currY = currY + pageLineSpacing
                    End If
                Else
                    ' A factory-set span shows only its date, with no details or GLP rows, giving
                    ' two line advances: the row and the spacer.
                    pdfPage.Canvas.DrawText(cal.current_span_date_regional, fntNormal, Nothing, brushBlack, pageTabBPos + offset, currY)
                    currY = currY + pageLineSpacing
                End If
                currY = currY + pageLineSpacing
            Next

            ' Two blank lines separate the table from the two signature fields, and each field is
            ' a label followed by a dotted line at the zero-date column.
            currY = currY + pageLineSpacing
            currY = currY + pageLineSpacing
            pdfPage.Canvas.DrawText(lang.dialogs(99), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
            pdfPage.Canvas.DrawText("..................................", fntNormal, Nothing, brushBlack, pageTabAPos - offset, currY)
            currY = currY + pageLineSpacing
            currY = currY + pageLineSpacing
            pdfPage.Canvas.DrawText(lang.names(136), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
            pdfPage.Canvas.DrawText("..................................", fntNormal, Nothing, brushBlack, pageTabAPos - offset, currY)
            currY = currY + pageLineSpacing

            outputfooter()

            outputfinished()

        End If

        Return blnPDF

    End Function

End Class
