' Renders the instrument's user list as a paginated PDF report. outputuserlist opens a new
' document through createnewpdf in a year/month folder and draws a title and an instrument
' metadata block. It then writes one table row per user, starting at member index 2, and begins a
' new landscape page with repeated column headings whenever the next row would pass the 200 mm
' line. A footer with the report time, filename and page numbering is added to every page only
' after all rows are placed, because the page total is not known until then. createpdffont
' supplies the western or CJK font objects that every draw call uses, and the shared fields
' filename, path, pdfPage, pdfDoc and currY carry state between these steps.
Imports System.IO
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts

Partial Public Class classpdfoutput

    Public Function outputuserlist(ByVal _filename As String) As Boolean
        ' Stored in the shared field first so the footer loop can print it on every page.
        filename = _filename

        Dim ft As DateTime
        Dim rownum As Long
        Dim rmore As Boolean
        Dim mytime As DateTime

        ' Captured once so every page footer shows the same generation time, even if rendering
        ' takes long enough to cross a second boundary.
        mytime = Now()

        ' This is Count minus 3. With fewer than four members rownum is at most 0, so the whole
        ' body is skipped and the function returns True without writing any file.
        rownum = users.member.Count - 2 - 1

        outputuserlist = True
        If rownum > 0 Then
            ft = Now
            ' The output folder is split by generation year and month, as ...\PDFs\YYYY\MM\, with
            ' the month zero-padded to two digits.
            path = "\SDMemory\ADP600\User\\PDFs\" & ft.Year.ToString("0000") & "\" & ft.Month.ToString("00") & "\"
            ' A False result here becomes the return value and skips all drawing.
            outputuserlist = createnewpdf(path, filename, 1)
            Dim headerpos() As Integer
            ' Nine column x positions are given in millimetres. They hold name, actualname,
            ' usertype, PIN, tag, active, dob, lastpinchange and lockout, and columns 0 to 2 also
            ' lay out the metadata block. All of them pass through rescaleArrayFromMM before any
            ' drawing reads them.
            ReDim headerpos(8)
            headerpos(0) = 20
            headerpos(1) = 55
            headerpos(2) = 110
            headerpos(3) = 145
            headerpos(4) = 180
            headerpos(5) = 195
            headerpos(6) = 210
            headerpos(7) = 235
            headerpos(8) = 260
            rescaleArrayFromMM(headerpos)
            If outputuserlist = True Then
                currY = pageTopMargin
                ' The 13-size font is for the title, the 8-size regular and bold fonts are for the
                ' metadata and table, and the 6.5-size italic font is for the footer.
                Dim fnt As Object = createpdffont(fntNormalType, fntNormalFace, 13)
                Dim fntmetadata As Object = createpdffont(fntNormalType, fntNormalFace, 8)
                Dim fntmetadataw As Object = createpdffont(fntNormalType, fntNormalFace, 8, True)
                Dim fntmetadataill As Object = createpdffont(fntNormalType, fntNormalFace, 6.5, False, True)
                Dim brushHighLight As O2S.Components.PDF4NET.Graphics.PDFBrush
                Dim brushNotMeasured As O2S.Components.PDF4NET.Graphics.PDFBrush
                Dim tsep As Double
                brushHighLight = New O2S.Components.PDF4NET.Graphics.PDFBrush(New O2S.Components.PDF4NET.Graphics.PDFRgbColor(204, 255, 204))
                brushNotMeasured = New O2S.Components.PDF4NET.Graphics.PDFBrush(New O2S.Components.PDF4NET.Graphics.PDFRgbColor(128, 128, 128))
                ' The title is centred horizontally with its bottom edge on currY, and the rule
                ' 1.5 mm lower underlines it across the page margins.
                pdfPage.Canvas.DrawText(globals.lang.names(390), fnt, Nothing, brushBlack, pdfPage.Width / 2, currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BottomCenter)
                pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + (1.5 * toMM), pdfPage.Width - pageLeftMargin, currY + (1.5 * toMM))
                currY = currY + pageLineSpacing
                currY = currY + pageLineSpacing
                Dim yb, ye As Double
                ye = currY
                yb = currY - (2.25 * toMM)
                pdfPage.Canvas.DrawLine(penBlack, headerpos(0), yb, headerpos(2), yb)

                ' The metadata block has three label/value rows: model, serial number and
                ' location. Bold labels sit at column 0 and values at column 1, each row is
                ' underlined from column 0 to column 2, and the rows are spaced 4.5 mm apart.
                pdfPage.Canvas.DrawText(globals.lang.names(388), fntmetadataw, Nothing, brushBlack, headerpos(0), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawText(instrument.model, fntmetadata, Nothing, brushBlack, headerpos(1), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawLine(penBlack, headerpos(0), currY + (2.25 * toMM), headerpos(2), currY + (2.25 * toMM))
                currY = currY + (2 * 2.25 * toMM)
                pdfPage.Canvas.DrawText(trimendofstring(globals.lang.dialogs(352), 1), fntmetadataw, Nothing, brushBlack, headerpos(0), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawText(instrument.serialno, fntmetadata, Nothing, brushBlack, headerpos(1), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawLine(penBlack, headerpos(0), currY + (2.25 * toMM), headerpos(2), currY + (2.25 * toMM))
                currY = currY + (2 * 2.25 * toMM)
                pdfPage.Canvas.DrawText(globals.lang.names(389), fntmetadataw, Nothing, brushBlack, headerpos(0), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawText(globals.config.glp.instrlocation, fntmetadata, Nothing, brushBlack, headerpos(1), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawLine(penBlack, headerpos(0), currY + (2.1 * toMM), headerpos(2), currY + (2.1 * toMM))
                tsep = currY
                currY = currY + (2 * 2.1 * toMM)
                currY = currY + (2 * 2.1 * toMM)
                yb = currY - (2.25 * toMM)
                Dim userinit As Integer = 31
                Dim useractive As Integer = 39


                ' Leaves a gap below the metadata block before the first table headings.
                currY = currY + (2 * 2.25 * toMM)
                ' rmore forces the headings on the first row without adding a page. After that it
                ' stays False, so only the space test can start a new page.
                rmore = True
                Dim pages As Integer
                pages = 1
                For i = 2 To users.member.Count - 1
                    ' A page break happens when currY plus two row heights (9 mm) passes 200 mm,
                    ' that is, when currY is above 191 mm. A row added at 191 mm ends at 195.5 mm,
                    ' which keeps it above the footer rule drawn at 197.5 mm.
                    If rmore = True Or currY + (2.0 * (4.5 * toMM)) > (200.0 * toMM) Then
                        If rmore <> True Then
                            ' Added pages are set to A4 landscape and restart at the top margin.
                            pdfPage = pdfDoc.AddPage()
                            pdfPage.Size = O2S.Components.PDF4NET.PDFPageSize.A4
                            pdfPage.Orientation = O2S.Components.PDF4NET.PDFPageOrientation.Landscape
                            currY = pageTopMargin
                            pages = pages + 1
                        End If

                        ' Column headings are repeated at the top of every page so each page reads
                        ' on its own. The rule under them spans the full margin width.
                        pdfPage.Canvas.DrawText(globals.lang.names(160), fntmetadataw, Nothing, brushBlack, headerpos(0), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(globals.lang.names(396), fntmetadataw, Nothing, brushBlack, headerpos(1), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(globals.lang.names(395), fntmetadataw, Nothing, brushBlack, headerpos(2), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(globals.lang.names(397), fntmetadataw, Nothing, brushBlack, headerpos(3), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(globals.lang.names(398), fntmetadataw, Nothing, brushBlack, headerpos(4), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BaselineLeft)

                        pdfPage.Canvas.DrawText(globals.lang.names(391), fntmetadataw, Nothing, brushBlack, headerpos(5), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(globals.lang.names(392), fntmetadataw, Nothing, brushBlack, headerpos(6), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(globals.lang.names(394), fntmetadataw, Nothing, brushBlack, headerpos(7), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(globals.lang.names(393), fntmetadataw, Nothing, brushBlack, headerpos(8), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + (1.5 * toMM), pdfPage.Width - pageLeftMargin, currY + (1.5 * toMM))
                        rmore = False
                    End If
                    ' Each row advances currY before drawing. Any exception inside the row is
                    ' swallowed, so one bad entry leaves a partial row and the loop continues with
                    ' the next user.
                    Try
                        currY = currY + (4.5 * toMM)
                        pdfPage.Canvas.DrawText(users.member(i).name, fntmetadata, Nothing, brushBlack, headerpos(0), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(users.member(i).actualname, fntmetadata, Nothing, brushBlack, headerpos(1), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(users.member(i).usertype, fntmetadata, Nothing, brushBlack, headerpos(2), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                        ' The PIN itself is never printed. Under cfr protection every row shows
                        ' the names(400) marker. Otherwise an empty PIN shows names(401) and any
                        ' other PIN shows four asterisks.
                        If users.protectionlevel = classusers.protectionlevels.cfr Then
                            pdfPage.Canvas.DrawText("* " + globals.lang.names(400) + " *", fntmetadata, Nothing, brushBlack, headerpos(3), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                        Else
                            If users.member(i).pin = "" Then
                                pdfPage.Canvas.DrawText("* " + globals.lang.names(401) + " *", fntmetadata, Nothing, brushBlack, headerpos(3), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                            Else
                                pdfPage.Canvas.DrawText("****", fntmetadata, Nothing, brushBlack, headerpos(3), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                            End If
                        End If
                        Dim strtagid As String
                        strtagid = lang.values(7)
                        ' The column reports only whether a tag id exists, never the tag value
                        ' itself.
                        If users.member(i).tagid <> "" Then strtagid = lang.values(80)
                        pdfPage.Canvas.DrawText(strtagid, fntmetadata, Nothing, brushBlack, headerpos(4), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                        ' The active value plus 2 is used as the lang.values index, so the field
                        ' must hold a value that gives a valid index after adding 2.
                        pdfPage.Canvas.DrawText(lang.values(users.member(i).active + 2), fntmetadata, Nothing, brushBlack, headerpos(5), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                        ' Both dates use the configured date format followed by a 24-hour time
                        ' with seconds.
                        pdfPage.Canvas.DrawText(users.member(i).dob.ToString(config.datetime.currentdateformat + " HH:mm:ss"), fntmetadata, Nothing, brushBlack, headerpos(6), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(users.member(i).lastpinchange.ToString(config.datetime.currentdateformat + " HH:mm:ss"), fntmetadata, Nothing, brushBlack, headerpos(7), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                        ' A userlockout of 0 or less disables lockout, so no user shows as locked.
                        ' Otherwise a user counts as locked once failed logins reach the limit;
                        ' for example, a limit of 3 with 3 failures prints values(3).
                        If users.userlockout > 0 And users.member(i).failedlogin >= users.userlockout Then
                            pdfPage.Canvas.DrawText(lang.values(3), fntmetadata, Nothing, brushBlack, headerpos(8), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                        Else
                            pdfPage.Canvas.DrawText(lang.values(2), fntmetadata, Nothing, brushBlack, headerpos(8), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft)
                        End If
                    Catch ex As Exception

                    End Try
                Next
                ' The footer baseline is fixed at 200 mm on every page, the same limit used by the
                ' page break test.
                currY = 200 * toMM

                ' Pages are walked 1-based so i doubles as the printed page number, while Pages(i
                ' - 1) picks the zero-based page. All horizontal positions use the width of the
                ' last page added.
                For i = 1 To pdfDoc.Pages.Count
                    pdfDoc.Pages(i - 1).Canvas.DrawLine(penBlack, pageLeftMargin, currY - (2.5 * toMM), pdfPage.Width - pageLeftMargin, currY - (2.5 * toMM))
                    pdfDoc.Pages(i - 1).Canvas.DrawText(lang.names(392) + " " + mytime.ToString(config.datetime.currentdateformat + " HH:mm:ss"), fntmetadataill, Nothing, brushBlack, headerpos(0), currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BaselineLeft)
                    pdfDoc.Pages(i - 1).Canvas.DrawText(filename, fntmetadataill, Nothing, brushBlack, pdfPage.Width / 2, currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BaselineCenter)
                    ' Prints as names(337), a space, then i, names(88) and the total page count,
                    ' aligned right at the margin.
                    pdfDoc.Pages(i - 1).Canvas.DrawText(lang.names(337) + " " + i.ToString + lang.names(88) + pdfDoc.Pages.Count.ToString, fntmetadataill, Nothing, brushBlack, pdfPage.Width - pageLeftMargin, currY, 0, O2S.Components.PDF4NET.Graphics.PDFTextAlign.BaselineRight)
                Next

                ' Reached only when createnewpdf succeeded.
                outputuserlist = True

                outputfinished()
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns Object because the result is either a PDF4NET PDFFont, for the western type, or a
    ''' CJKFont for any other type. Callers pass it straight to DrawText. Bold and italic are off
    ''' unless requested.
    ''' </summary>
    Private Function createpdffont(ByVal fonttype As classpdfoutput.enumFntType, ByVal fontface As Integer, ByVal fontsize As Single, Optional ByVal bold As Boolean = False, Optional ByVal italic As Boolean = False) As Object
        Dim fnt As Object
        If fonttype = enumFntType.western Then
            fnt = New O2S.Components.PDF4NET.Graphics.Fonts.PDFFont(fontface, fontsize)
            CType(fnt, O2S.Components.PDF4NET.Graphics.Fonts.PDFFont).Bold = bold
            CType(fnt, O2S.Components.PDF4NET.Graphics.Fonts.PDFFont).Italic = italic
        Else
            fnt = New CJKFont(fontface, fontsize)
            CType(fnt, CJKFont).Bold = bold
            CType(fnt, CJKFont).Italic = italic
        End If
        Return fnt
    End Function


End Class
