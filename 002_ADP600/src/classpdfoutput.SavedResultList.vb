' Writes the saved measurement results that match a filter into a table PDF, one row per result,
' under a header box of instrument details and above a footer on each page. outputsavedresultlist
' counts the matches and opens a document through createnewpdf. It then walks the results database
' one id at a time, loading each result into a single reused classresult and drawing its columns
' at fixed tab stops that rescaleArrayFromMM converts from millimetres. It shares the class fields
' path, filename, pdfDoc, pdfPage and currY with the rest of classpdfoutput, moving currY down the
' page and starting a new page when a row would pass the 200 mm footer line. Footers are drawn
' only after every row, so each one can print the final page count.
Imports ADP600.filemanagement
Imports ADP600.classconfig.classlogoptions
Imports ADP600.modpolarimeter
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Fonts
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports System.Drawing.Color

Partial Public Class classpdfoutput

    Private Enum enumFntType As Integer
        western = 0
        cjk = 1
    End Enum

#Region " Output Saved Result List "
    ''' <summary>
    ''' Returns True without creating any file when no result matches, and False when createnewpdf
    ''' fails. Exceptions from the database calls are not caught here: they leave the method after
    ''' the Finally block has run.
    ''' </summary>
    Public Function outputsavedresultlist(ByVal _filename As String, ByVal _path As String, ByRef picprogress As PictureBox, _
                                          ByRef picboxIcon As PictureBox, ByVal filteroptions As classfilteroptions) As Boolean

        'Load and count results.               
        Dim rescount As Long = modpolarimeter.result.count(filteroptions, False)
        Dim datetext As String = ""
        path = _path
        filename = _filename

        ' Taken once, so every page footer shows the same creation time.
        Dim datestamp As DateTime = Now

        outputsavedresultlist = True

        Dim result As New classresult

        If rescount > 0 Then

            ' createnewpdf works with the path and filename fields set above. If it returns False,
            ' everything below is skipped, including opening the database and calling
            ' outputfinished.
            outputsavedresultlist = createnewpdf(path, filename, 1)

            Dim i As Integer
            ' Column x positions in millimetres: the row counter plus eleven result columns. They
            ' are converted in place to canvas units before any drawing.
            Dim tab(11) As Integer
            tab(0) = 20
            tab(1) = 35
            tab(2) = 50
            tab(3) = 65
            tab(4) = 90
            tab(5) = 115
            tab(6) = 130
            tab(7) = 145
            tab(8) = 200
            tab(9) = 215
            tab(10) = 235
            tab(11) = 255
            rescaleArrayFromMM(tab)

            If outputsavedresultlist = True Then

                currY = pageTopMargin

                Dim fntheader As Object = createpdffont(fntNormalType, fntNormalFace, 13)
                Dim fntsmaller As Object = createpdffont(fntNormalType, fntNormalFace, 8)
                Dim fntbold As Object = createpdffont(fntNormalType, fntNormalFace, 8, True)
                Dim fntsmallest As Object = createpdffont(fntNormalType, fntNormalFace, 6.5, , True)

                Dim brushlightgreen As New PDFBrush(New PDFRgbColor(204, 255, 204))
                Dim brushgray As New PDFBrush(New PDFRgbColor(128, 128, 128))

                ' The title is centred on the page width and bottom-aligned on currY, with an
                ' underline 1.5 mm below it.
                pdfPage.Canvas.DrawText(instrument.model + " " + lang.names(13), fntheader, Nothing, brushBlack, pdfPage.Width / 2, currY, 0, PDFTextAlign.BottomCenter)

                pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pdfPage.Width - pageLeftMargin, currY + 1.5 * toMM)

                currY += pageLineSpacing
                currY += pageLineSpacing

                Dim startofbox As Double = currY
                ' The band lines sit 2.25 mm above and below each middle-aligned text line, so the
                ' detail rows 4.5 mm apart each sit between two separators.
                Dim startofband As Double = currY - 2.25 * toMM

                pdfPage.Canvas.DrawLine(penBlack, tab(0), startofband, tab(5), startofband)

                pdfPage.Canvas.DrawText(lang.names(388), fntbold, Nothing, brushBlack, tab(0), currY, 0, PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawText(instrument.model, fntsmaller, Nothing, brushBlack, tab(2), currY, 0, PDFTextAlign.MiddleLeft)

                pdfPage.Canvas.DrawLine(penBlack, tab(0), currY + 2.25 * toMM, tab(5), currY + 2.25 * toMM)

                currY += 4.5 * toMM

                pdfPage.Canvas.DrawText(trimendofstring(lang.dialogs(352), 1), fntbold, Nothing, brushBlack, tab(0), currY, 0, PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawText(instrument.serialno, fntsmaller, Nothing, brushBlack, tab(2), currY, 0, PDFTextAlign.MiddleLeft)

                pdfPage.Canvas.DrawLine(penBlack, tab(0), currY + 2.25 * toMM, tab(5), currY + 2.25 * toMM)

                currY += 4.5 * toMM

                pdfPage.Canvas.DrawText(lang.names(389), fntbold, Nothing, brushBlack, tab(0), currY, 0, PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawText(config.glp.instrlocation, fntsmaller, Nothing, brushBlack, tab(2), currY, 0, PDFTextAlign.MiddleLeft)

                pdfPage.Canvas.DrawLine(penBlack, tab(0), currY + 2.1 * toMM, tab(5), currY + 2.1 * toMM)

                Dim endofbox As Double = currY

                currY += 4.2 * toMM

                currY += 4.2 * toMM

                startofband = currY - 2.25 * toMM

                Dim sqlresponse As String = ""

                Dim rowpointer As Long = 0
                Dim abortoperation As Boolean = False
                Dim limitplace As Integer = 31
                Dim wheretextlengthlimit As Integer = 39
                Dim hitlistend As Long

                Try
                If Not abortoperation Then
                    SQL.DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "<database-password>")
                    ' Oldest first walks ids upward from the lowest. Newest first walks them
                    ' downward from Long.MaxValue, so the first max(i) query finds the highest id.
                    If filteroptions.order = classfilteroptions.sortorder.oldestfirst Then
                        'Start at -1 so that the first result has an ID of 0.
                        hitlistend = -1
                    Else
                        hitlistend = Long.MaxValue
                    End If
                End If

                currY += 4.5 * toMM

                picprogress.Visible = True
                Dim firstpage As Boolean = True
                Dim pagenumber As Integer = 1
                Dim columnarray(11) As String

                ' Each pass fetches exactly one result. The loop therefore ends after rescount
                ' rows, or sooner when drawing a row fails.
                While rowpointer < rescount And abortoperation = False

                    drawprogress(picprogress, picboxIcon, lang.names(120), lang.names(303) + lang.names(13), (rowpointer + 1).ToString + lang.names(88) + rescount.ToString)

                    datetext = result.wheretext(filteroptions)

                    ' The filter is wrapped in parentheses so that any "or" inside it cannot bind
                    ' with the id bound added after "and".
                    If datetext <> "" Then
                        datetext = "(" + datetext + ") and "
                    End If

                    ' The query asks for the nearest matching id at or beyond hitlistend, which
                    ' skips ids that the filter excludes or that no longer exist.
                    If filteroptions.order = classfilteroptions.sortorder.oldestfirst Then
                        datetext = datetext + "(i >= " + hitlistend.ToString + ")"
                        SQL.Get_Text_Generic("min(i)", "results", datetext, sqlresponse)
                    Else
                        datetext = datetext + "(i <= " + hitlistend.ToString + ")"
                        SQL.Get_Text_Generic("max(i)", "results", datetext, sqlresponse)
                    End If

                    ' hitlistend now holds the id actually found, and the step at the end of the
                    ' loop moves past it. Example: with matching ids 3, 7 and 9 oldest first, -1
                    ' finds 3, then 4 finds 7, then 8 finds 9. Newest first, Long.MaxValue finds
                    ' 9, then 8 finds 7, then 6 finds 3. A response that is not an integer makes
                    ' Convert.ToInt64 throw.
                    hitlistend = Convert.ToInt64(sqlresponse)

                    'Load the next resultset.
                    result.loadfromdatabase(hitlistend, True, True)
                    ' columnarray is overwritten on every pass. Columns 7 to 10 are replaced
                    ' below, and column 11 is never drawn.
                    result.tostringarray(columnarray, False)

                    ' When the method has limits, column 7 shows one of two key strings, chosen by
                    ' whether limlo plus limhi converts to zero. Without limits it shows "-".
                    If result.method.limits.items.Count > 0 Then
                        If CByte(result.average.limlo + result.average.limhi) = 0 Then
                            columnarray(7) = lang.keyrefs(50).ToLower
                        Else
                            columnarray(7) = lang.keyrefs(51).ToLower
                        End If
                    Else
                        columnarray(7) = "-"
                    End If

                    columnarray(8) = result.signaturesubmitter.resultstring(False)
                    columnarray(9) = result.signaturereviewer.resultstring(False)
                    columnarray(10) = result.signatureapprover.resultstring(False)

                    ' A row needs 4.5 mm below currY, so a new page starts when two row heights
                    ' would cross the 200 mm footer line. Example: currY at 192 mm gives 201 mm,
                    ' so a page break happens. The first page also gets the column header here.
                    If firstpage Or (currY + (2 * (4.5 * toMM)) > 200 * toMM) Then

                        If firstpage = False Then
                            ' Each added page is A4 landscape. currY restarts at the top margin
                            ' and the column header is drawn again.
                            pdfPage = pdfDoc.AddPage()
                            pdfPage.Size = PDFPageSize.A4
                            pdfPage.Orientation = PDFPageOrientation.Landscape
                            currY = pageTopMargin
                            pagenumber += 1
                        End If

                        pdfPage.Canvas.DrawText(lang.names(419), fntbold, Nothing, brushBlack, tab(0), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(trimendofstring(lang.names(136), 1), fntbold, Nothing, brushBlack, tab(1), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(trimendofstring(lang.names(89), 1), fntbold, Nothing, brushBlack, tab(2), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(trimendofstring(lang.names(70), 1), fntbold, Nothing, brushBlack, tab(3), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(trimendofstring(lang.names(71), 1), fntbold, Nothing, brushBlack, tab(4), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(17), fntbold, Nothing, brushBlack, tab(5), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(trimendofstring(lang.names(91), 1), fntbold, Nothing, brushBlack, tab(6), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(323), fntbold, Nothing, brushBlack, tab(7), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(54), fntbold, Nothing, brushBlack, tab(8), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(381), fntbold, Nothing, brushBlack, tab(9), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(382), fntbold, Nothing, brushBlack, tab(10), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(383), fntbold, Nothing, brushBlack, tab(11), currY, 0, PDFTextAlign.BaselineLeft)

                        pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pdfPage.Width - pageLeftMargin, currY + 1.5 * toMM)

                        firstpage = False
                    End If

                    ' Any drawing failure aborts the whole list rather than skipping one row. Rows
                    ' already drawn stay, and the footer pass still runs.
                    Try
                        currY += 4.5 * toMM

                        ' The first column is the zero-based position in the list, not the
                        ' database id.
                        pdfPage.Canvas.DrawText(rowpointer.ToString, fntsmaller, Nothing, brushBlack, tab(0), currY, 0, PDFTextAlign.MiddleLeft)

                        pdfPage.Canvas.DrawText(columnarray(0), fntsmaller, Nothing, brushBlack, tab(1), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(columnarray(1), fntsmaller, Nothing, brushBlack, tab(2), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(columnarray(2), fntsmaller, Nothing, brushBlack, tab(3), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(columnarray(3), fntsmaller, Nothing, brushBlack, tab(4), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(columnarray(4), fntsmaller, Nothing, brushBlack, tab(5), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(columnarray(5), fntsmaller, Nothing, brushBlack, tab(6), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(columnarray(6), fntsmaller, Nothing, brushBlack, tab(7), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(columnarray(7), fntsmaller, Nothing, brushBlack, tab(8), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(columnarray(8), fntsmaller, Nothing, brushBlack, tab(9), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(columnarray(9), fntsmaller, Nothing, brushBlack, tab(10), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(columnarray(10), fntsmaller, Nothing, brushBlack, tab(11), currY, 0, PDFTextAlign.MiddleLeft)

                    Catch ex As Exception
                        abortoperation = True
                    End Try

                    rowpointer = rowpointer + 1

                    ' Steps past the id just printed, in the direction of the sort order.
                    If filteroptions.order = classfilteroptions.sortorder.oldestfirst Then
                        hitlistend = hitlistend + 1
                    Else
                        hitlistend = hitlistend - 1
                    End If
                End While
                ' Footers sit on a fixed 200 mm baseline, the same limit the page-break test uses.
                currY = 200 * toMM

                ' Pages are indexed from zero, while i counts from 1 for the "page i of n" text.
                For i = 1 To pdfDoc.Pages.Count
                    ' The line and text positions take their width from pdfPage, which is the last
                    ' page added.
                    pdfDoc.Pages(i - 1).Canvas.DrawLine(penBlack, pageLeftMargin, currY - 2.5 * toMM, pdfPage.Width - pageLeftMargin, currY - 2.5 * toMM)
                    pdfDoc.Pages(i - 1).Canvas.DrawText(lang.names(392) + " " + datestamp.ToString(config.datetime.currentdateformat + " HH:mm:ss"), fntsmallest, Nothing, brushBlack, tab(0), currY, 0, PDFTextAlign.BaselineLeft)
                    pdfDoc.Pages(i - 1).Canvas.DrawText(filename, fntsmallest, Nothing, brushBlack, pdfPage.Width / 2, currY, 0, PDFTextAlign.BaselineCenter)
                    pdfDoc.Pages(i - 1).Canvas.DrawText(lang.names(337) + " " + i.ToString + lang.names(88) + pdfDoc.Pages.Count.ToString, fntsmallest, Nothing, brushBlack, pdfPage.Width - pageLeftMargin, currY, 0, PDFTextAlign.BaselineRight)
                Next

                ' A run stopped by abortoperation still reaches this line and reports True.
                outputsavedresultlist = True

                Finally
                    ' Runs after success, abort or an exception: it hides the progress box, closes
                    ' the database and calls outputfinished.
                    picprogress.Visible = False

                    SQL.DB_Open(False, "", "")

                    outputfinished()
                End Try
            End If

        End If

    End Function

#End Region

    ''' <summary>
    ''' Multiplies each stop by toMM and rounds it with CInt, which rounds to the nearest integer
    ''' with halves going to even. The caller's array is changed in place, so it must hold
    ''' millimetres and be passed only once.
    ''' </summary>
    Public Sub rescaleArrayFromMM(ByRef array() As Integer)
        For i As Integer = 0 To array.Length - 1
            array(i) = CInt(array(i) * toMM)
        Next
    End Sub

End Class
