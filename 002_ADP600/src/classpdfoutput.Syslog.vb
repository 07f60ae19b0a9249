' Exports the system log entries that match a filter into a paginated PDF table, then either
' deletes each exported entry or flags it as exported. It counts matching entries first, builds
' the document with createnewpdf and draws an instrument summary block. It then opens the log
' database and walks the entries one at a time by id, drawing one row per entry plus an optional
' grey line parsed from its comment. Footers go on every page only after all rows exist, so the
' page total is known. The progress picture, the database connection and outputfinished are reset
' in a Finally block on any exit.
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.Graphics
Partial Public Class classpdfoutput


#Region " Variables "

#End Region


    ''' <summary>
    ''' Returns True when nothing matches or every entry was drawn and then cleared or marked, and
    ''' False when createnewpdf fails or any row throws. It relies on shared class state such as
    ''' pdfDoc, pdfPage, currY and the margins, which createnewpdf sets up and the drawing calls
    ''' read.
    ''' </summary>
    Public Function outputsyslog(ByVal _filename As String, ByVal _path As String, ByRef picprogress As PictureBox, ByRef picboxIcon As PictureBox, ByVal autoclear As Boolean, ByVal filteroptions As classconfig.classlogoptions.classfilteroptions) As Boolean
        ' Stored in class fields rather than locals because createnewpdf receives them and the
        ' footer prints filename on each page.
        path = _path
        filename = _filename
        Dim starttime As Date = Now()
        Dim total_entries As Long
        ' The count decides whether a PDF is created at all and bounds the loop; with zero entries
        ' no file is made and True is returned.
        total_entries = syslog.count(filteroptions, False)
        Dim status As Boolean = True

        If total_entries > 0 Then
            status = createnewpdf(path, filename, 1)

            ' Six column left edges are given in millimetres and converted in place to page units
            ' by rescaleArrayFromMM, so later X positions use them directly; the summary rules
            ' span column 0 to column 5.
            Dim parametercolumnX(5) As Integer
            parametercolumnX(0) = 20
            parametercolumnX(1) = 35
            parametercolumnX(2) = 50
            parametercolumnX(3) = 65
            parametercolumnX(4) = 80
            parametercolumnX(5) = 110
            rescaleArrayFromMM(parametercolumnX)

            If status Then
                currY = pageTopMargin
                Dim fntHeader As Object = createpdffont(fntNormalType, fntNormalFace, 13)
                Dim fntTextCentred As Object = createpdffont(fntNormalType, fntNormalFace, 8)
                Dim fntTextBold As Object = createpdffont(fntNormalType, fntNormalFace, 8, True)
                Dim fntFooter As Object = createpdffont(fntNormalType, fntNormalFace, 6.5, , True)
                Dim fntUnderline As Object = createpdffont(fntNormalType, fntNormalFace, 8, , True)
                Dim brushgreen As New PDFBrush(New PDFRgbColor(&HCC, &HFF, &HCC))
                Dim brushGrey As New PDFBrush(New PDFRgbColor(&H80, &H80, &H80))
                Dim commentline As Byte = 0

                ' The title is centred at half the page width and underlined by a margin-to-margin
                ' rule 1.5 mm below it.
                pdfPage.Canvas.DrawText(instrument.model + " " + lang.names(196), fntHeader, Nothing, brushBlack, pdfPage.Width / 2, currY, 0, PDFTextAlign.BottomCenter)
                pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pdfPage.Width - pageLeftMargin, currY + 1.5 * toMM)
                currY = currY + pageLineSpacing
                currY = currY + pageLineSpacing
                Dim y1 As Double = currY
                Dim y2 As Double = currY - 2.25 * toMM

                ' The summary block puts each label in column 0 and its value in column 2, with
                ' rules 2.25 mm below each row and rows 4.5 mm apart.
                pdfPage.Canvas.DrawLine(penBlack, parametercolumnX(0), y2, parametercolumnX(5), y2)
                pdfPage.Canvas.DrawText(lang.names(388), fntTextBold, Nothing, brushBlack, parametercolumnX(0), currY, 0, PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawText(instrument.model, fntTextCentred, Nothing, brushBlack, parametercolumnX(2), currY, 0, PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawLine(penBlack, parametercolumnX(0), currY + 2.25 * toMM, parametercolumnX(5), currY + 2.25 * toMM)
                currY = currY + 4.5 * toMM
                pdfPage.Canvas.DrawText(trimendofstring(lang.dialogs(352), 1), fntTextBold, Nothing, brushBlack, parametercolumnX(0), currY, 0, PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawText(instrument.serialno, fntTextCentred, Nothing, brushBlack, parametercolumnX(2), currY, 0, PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawLine(penBlack, parametercolumnX(0), currY + 2.25 * toMM, parametercolumnX(5), currY + 2.25 * toMM)

                currY = currY + 4.5 * toMM
                pdfPage.Canvas.DrawText(lang.names(389), fntTextBold, Nothing, brushBlack, parametercolumnX(0), currY, 0, PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawText(config.glp.instrlocation, fntTextCentred, Nothing, brushBlack, parametercolumnX(2), currY, 0, PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawLine(penBlack, parametercolumnX(0), currY + 2.1 * toMM, parametercolumnX(5), currY + 2.1 * toMM)
                y2 = currY

                currY = currY + 4.2 * toMM
                currY = currY + 4.2 * toMM
                y2 = currY - 2.25 * toMM

                Dim str1 As String = ""
                Dim sqlstring As String = ""

                Dim currentline As Long = 0
                Dim stopnow As Boolean = False
                Dim currentdateColumn As Integer = 31
                Dim currentdateColumn2 As Integer = 39
                Dim startat As Long
                Try
                If stopnow = False Then
                    DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<db-password>")
                    ' startat is a cursor on the id column i; starting at -1 or Int64.MaxValue
                    ' makes the first min or max query take in every matching id.
                    If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                        startat = -1
                    Else
                        startat = Int64.MaxValue
                    End If

                End If

                currY = currY + 4.5 * toMM

                picprogress.Visible = True
                Dim firstpage As Boolean = True
                Dim currentpagenumber As Integer = 1

                ' The loop runs at most total_entries times and ends early once a row's drawing,
                ' clearing or marking throws.
                While currentline < total_entries And stopnow = False

                    ' The progress text shows a one-based position out of the total.
                    drawprogress(picprogress, picboxIcon, lang.names(120), lang.names(303) + lang.names(196), (currentline + 1).ToString() + lang.names(88) + total_entries.ToString())
                    If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                        ' The next entry is the smallest matching id at or above the cursor, or
                        ' for newest-first the largest at or below it. Example with ids 3, 7, 9
                        ' oldest-first: cursor -1 gives 3, then cursor 4 gives 7, then cursor 8
                        ' gives 9.
                        sqlstring = syslog.wheretext(filteroptions) + " and i >= " + startat.ToString
                        Get_Text_Generic("min(i)", "syslog", sqlstring, str1)
                    Else
                        sqlstring = "(" + syslog.wheretext(filteroptions) + ") and i <= " + startat.ToString
                        Get_Text_Generic("max(i)", "syslog", sqlstring, str1)
                    End If
                    ' This conversion sits outside the inner Try, so a failure here leaves the
                    ' function through the Finally instead of setting stopnow.
                    startat = Convert.ToInt64(str1)
                    ' The fields come back as one tab-separated string whose order matches this
                    ' column list; the exported field is fetched but not displayed.
                    Get_Text_Generic("datetime,exported,type,username,text,comment", "syslog", "i=" + startat.ToString, str1)
                    Dim splitstring() As String = str1.Split(vbTab)
                    Dim Formatteddatetime As Date = splitstring(0)
                    ' Row cells are the date in the configured format, the 24-hour time, the type
                    ' text, the user name and the message.
                    Dim sorteddatakarray() As String = {Formatteddatetime.ToString(config.datetime.currentdateformat), Formatteddatetime.ToString("HH:mm:ss"), syslog.typetext(splitstring(2), True), splitstring(3), splitstring(4)}
                    Dim whatstring As String
                    ' commentline reserves room for the extra grey line in the page-fit check
                    ' below.
                    If splitstring(5) <> "" Then
                        commentline = 1
                    Else
                        commentline = 0
                    End If

                    ' A new page starts when the next row and one more row height would pass 200
                    ' mm, where the footer sits. Example: with a comment, 3 × 4.5 = 13.5 mm is
                    ' needed, so a break happens once currY is beyond 186.5 mm. The column header
                    ' is drawn on every page, the first included.
                    If firstpage Or currY + (2 + commentline) * (4.5 * toMM) > 200 * toMM Then
                        If Not firstpage Then 'This does a page break for every page after the first page.
                            pdfPage = pdfDoc.AddPage()
                            pdfPage.Size = PDFPageSize.A4
                            pdfPage.Orientation = PDFPageOrientation.Portrait
                            currY = pageTopMargin
                            currentpagenumber = currentpagenumber + 1
                        End If
                        pdfPage.Canvas.DrawText(lang.names(419), fntTextBold, Nothing, brushBlack, parametercolumnX(0), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(trimendofstring(lang.names(136), 1), fntTextBold, Nothing, brushBlack, parametercolumnX(1), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(trimendofstring(lang.names(89), 1), fntTextBold, Nothing, brushBlack, parametercolumnX(2), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(199), fntTextBold, Nothing, brushBlack, parametercolumnX(3), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(200), fntTextBold, Nothing, brushBlack, parametercolumnX(4), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(201), fntTextBold, Nothing, brushBlack, parametercolumnX(5), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pdfPage.Width - pageLeftMargin, currY + 1.5 * toMM)
                        firstpage = False
                    End If

                    Try

                        currY = currY + 4.5 * toMM
                        ' The row number is the zero-based currentline, so the first row prints 0.
                        pdfPage.Canvas.DrawText(currentline.ToString(), fntTextCentred, Nothing, brushBlack, parametercolumnX(0), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(sorteddatakarray(0), fntTextCentred, Nothing, brushBlack, parametercolumnX(1), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(sorteddatakarray(1), fntTextCentred, Nothing, brushBlack, parametercolumnX(2), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(sorteddatakarray(2), fntTextCentred, Nothing, brushBlack, parametercolumnX(3), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(sorteddatakarray(3), fntTextCentred, Nothing, brushBlack, parametercolumnX(4), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(sorteddatakarray(4), fntTextCentred, Nothing, brushBlack, parametercolumnX(5), currY, 0, PDFTextAlign.MiddleLeft)
                        ' The comment is expected as one leading character, text up to the first
                        ' comma, text up to the next space, text up to "]", then the rest. Example
                        ' "[A,B C]D" gives fredist A, freqstring B, real C and whatstring D. A
                        ' missing separator makes IndexOf return -1 and Substring throw, which the
                        ' Catch turns into stopnow.
                        If splitstring.Length = 6 Then
                            If splitstring(5) <> "" Then
                                whatstring = splitstring(5)
                                whatstring = whatstring.Substring(1)
                                Dim fredist As String = whatstring.Substring(0, whatstring.IndexOf(","))
                                whatstring = whatstring.Substring(whatstring.IndexOf(",") + 1)
                                Dim freqstring As String = whatstring.Substring(0, whatstring.IndexOf(" "))
                                whatstring = whatstring.Substring(whatstring.IndexOf(" ") + 1)
                                Dim real As String = whatstring.Substring(0, whatstring.IndexOf("]"))
                                whatstring = whatstring.Substring(whatstring.IndexOf("]") + 1)
                                currY = currY + 4.5 * toMM
                                ' The parsed parts are drawn in grey under the date, time, type,
                                ' user and text columns, with freqstring formatted by
                                ' datestrformat and a fixed label under the type column.
                                pdfPage.Canvas.DrawText(config.datetime.datestrformat(freqstring), fntUnderline, Nothing, brushGrey, parametercolumnX(1), currY, 0, PDFTextAlign.MiddleLeft)
                                pdfPage.Canvas.DrawText(real, fntUnderline, Nothing, brushGrey, parametercolumnX(2), currY, 0, PDFTextAlign.MiddleLeft)
                                pdfPage.Canvas.DrawText(lang.names(379), fntUnderline, Nothing, brushGrey, parametercolumnX(3), currY, 0, PDFTextAlign.MiddleLeft)
                                pdfPage.Canvas.DrawText(fredist, fntUnderline, Nothing, brushGrey, parametercolumnX(4), currY, 0, PDFTextAlign.MiddleLeft)
                                pdfPage.Canvas.DrawText(whatstring, fntUnderline, Nothing, brushGrey, parametercolumnX(5), currY, 0, PDFTextAlign.MiddleLeft)
                            End If
                        End If
                        ' This happens after the row is drawn, so an entry whose drawing throws is
                        ' left uncleared and unmarked.
                        If autoclear = True Then
                            ' startat still holds the id of the row just drawn here; the cursor is
                            ' only stepped after the Try.
                            syslog.clearindividual(startat, True)
                        Else
                            'Marks the individual items with the exported field so they won't be exported again.
                            Set_Text_Generic("exported", "syslog", "i=" + startat.ToString, 1)
                        End If
                    Catch ex As Exception
                        ' The loop stops after this entry, but the cursor still advances and
                        ' footers are still drawn before False is returned.
                        stopnow = True
                    End Try
                    currentline = currentline + 1
                    If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                        ' Stepping one past the current id keeps the next min or max query from
                        ' returning the same row, whether it was cleared or only marked.
                        startat = startat + 1
                    Else
                        startat = startat - 1
                    End If
                End While

                ' Footers sit at a fixed 200 mm on every page, with a rule 2.5 mm above. Page
                ' numbers are one-based, while the Pages index is zero-based.
                currY = 200 * toMM
                For i As Integer = 1 To pdfDoc.Pages.Count
                    pdfDoc.Pages(i - 1).Canvas.DrawLine(penBlack, pageLeftMargin, currY - 2.5 * toMM, pdfPage.Width - pageLeftMargin, currY - 2.5 * toMM)
                    pdfDoc.Pages(i - 1).Canvas.DrawText(lang.names(392) + " " + starttime.ToString(config.datetime.currentdateformat + " HH:mm:ss"), fntFooter, Nothing, brushBlack, parametercolumnX(0), currY, 0, PDFTextAlign.BaselineLeft)
                    pdfDoc.Pages(i - 1).Canvas.DrawText(filename, fntFooter, Nothing, brushBlack, pdfPage.Width / 2, currY, 0, PDFTextAlign.BaselineCenter)
                    pdfDoc.Pages(i - 1).Canvas.DrawText(lang.names(337) + " " + i.ToString + lang.names(88) + pdfDoc.Pages.Count.ToString, fntFooter, Nothing, brushBlack, pdfPage.Width - pageLeftMargin, currY, 0, PDFTextAlign.BaselineRight)
                Next

                status = Not stopnow

                Finally
                    ' This runs on normal exit and also when the header, query or footer steps
                    ' throw, so the progress picture is hidden, the database closed and
                    ' outputfinished called either way.
                    picprogress.Visible = False
                    DB_Open(False, "", "")
                    outputfinished()
                End Try

            End If
        End If
        ' Still True from its initial value when no entries matched.
        Return status
    End Function
End Class
