' Renders the user-type rights table as a landscape PDF report, and checks the SD card for stored
' PDF reports. outputusertypelist sets the shared filename and path fields and calls createnewpdf.
' It then draws a title, a device-information block and one row per user type, repeating the
' heading on each page, and finally stamps a footer on every page. It depends on class state
' shared with the rest of the class, such as pdfDoc, pdfPage, currY, the margins and the toMM
' scale. localfilesavailable searches the same year/month folder layout that the report is written
' into, and trimpdfstring shortens text to a width for either kind of font.
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.Elements
Imports O2S.Components.PDF4NET.Shading
Imports O2S.Components.PDF4NET.Security
Imports O2S.Components.PDF4NET.Optimization
Imports O2S.Components.PDF4NET.PDFJob

Imports System.Collections
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.IO

Partial Public Class classpdfoutput

    ''' <summary>
    ''' Returns False only when createnewpdf fails; when the member check below skips the report,
    ''' nothing is written and the initial True is returned.
    ''' </summary>
    Public Function outputusertypelist(ByVal _filename As String) As Boolean
        filename = _filename
        ' Captured once so every page footer shows the same creation time, even when the table
        ' spans several pages.
        Dim dtFi As DateTime = Now
        ' lngDiv is users.member.Count minus three, so the report is produced only when there are
        ' at least four members; with three or fewer the function returns True without creating a
        ' file.
        Dim lngDiv As Long = users.member.Count - 2 - 1
        Dim success As Boolean = True

        If lngDiv > 0 Then
            Dim str As String
            Dim ColX() As Integer
            ' Column left edges in millimetres for the ten table columns: name, approval string,
            ' then the eight rights columns.
            Dim falseArray As Integer() = {20, 55, 80, 105, 130, 155, 180, 205, 230, 255}

            Dim d As DateTime = Now
            ' Reports go into a year/month subfolder with the month zero-padded to two digits
            ' (month 3 gives "03"); localfilesavailable searches this same two-level layout.
            path = "\SDMemory\ADP600\User\" & "\PDFs\" & d.Year.ToString("0000") & "\" & d.Month.ToString("00") & "\"
            success = createnewpdf(path, filename, 1)

            ' ColX and falseArray refer to the same array object, so rescaleArrayFromMM works on
            ' the literal's elements and every later ColX lookup sees its result.
            ColX = falseArray
            rescaleArrayFromMM(ColX)

            If success Then
                ' currY is the shared vertical cursor; each block below advances it by a row
                ' height scaled through toMM.
                currY = pageTopMargin

                ' Create the fonts
                Dim fntTitle_Report = createpdffont(fntNormalType, fntNormalFace, 13, False, False)
                Dim fntTitle_param = createpdffont(fntNormalType, fntNormalFace, 8, False, False)
                Dim fntHead = createpdffont(fntNormalType, fntNormalFace, 8, True, False)
                Dim fntFoot = createpdffont(fntNormalType, fntNormalFace, 6.5, False, True)

                Dim brushGreyed As New PDFBrush(New PDFRgbColor(CByte(204), CByte(255), CByte(204)))
                Dim brushGrey As New PDFBrush(New PDFRgbColor(CByte(128), CByte(128), CByte(128)))

                ' The title is centred horizontally with its bottom edge on currY, so the rule
                ' drawn 1.5 mm lower sits just beneath it.
                pdfPage.Canvas.DrawText(lang.names(399), fntTitle_Report, Nothing, brushBlack, pdfPage.Width / 2, currY, 0, PDFTextAlign.BottomCenter)

                pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pdfPage.Width - pageLeftMargin, currY + 1.5 * toMM)
                currY = currY + pageLineSpacing
                currY = currY + pageLineSpacing

                Dim currLine As Double = currY
                ' linepos sits half a 4.5 mm row above the cursor and gives the top rule of the
                ' device block, because text rows are vertically centred on currY.
                Dim linepos As Double = currY - 0.5 * 4.5 * toMM

                '-----------------------------------------
                ' device info
                '-----------------------------------------
                pdfPage.Canvas.DrawLine(penBlack, ColX(0), linepos, ColX(3), linepos)

                pdfPage.Canvas.DrawText(lang.names(388), fntHead, Nothing, brushBlack, ColX(0), currY, 0, PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawText(instrument.model, fntTitle_param, Nothing, brushBlack, ColX(1), currY, 0, PDFTextAlign.MiddleLeft)

                ' Each device row gets a rule half a row below its centre line, spanning ColX(0)
                ' to ColX(3), and then the cursor moves one 4.5 mm row down.
                pdfPage.Canvas.DrawLine(penBlack, ColX(0), currY + 0.5 * 4.5 * toMM, ColX(3), currY + 0.5 * 4.5 * toMM)
                currY = currY + 4.5 * toMM

                pdfPage.Canvas.DrawText(trimendofstring(lang.dialogs(352), 1), fntHead, Nothing, brushBlack, ColX(0), currY, 0, PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawText(instrument.serialno, fntTitle_param, Nothing, brushBlack, ColX(1), currY, 0, PDFTextAlign.MiddleLeft)

                pdfPage.Canvas.DrawLine(penBlack, ColX(0), currY + 0.5 * 4.5 * toMM, ColX(3), currY + 0.5 * 4.5 * toMM)
                currY = currY + 4.5 * toMM

                pdfPage.Canvas.DrawText(lang.names(389), fntHead, Nothing, brushBlack, ColX(0), currY, 0, PDFTextAlign.MiddleLeft)
                pdfPage.Canvas.DrawText(config.glp.instrlocation, fntTitle_param, Nothing, brushBlack, ColX(1), currY, 0, PDFTextAlign.MiddleLeft)

                ' The location row uses a 4.2 mm step instead of 4.5 mm, and two such steps leave
                ' a blank gap before the table starts.
                pdfPage.Canvas.DrawLine(penBlack, ColX(0), currY + 0.5 * 4.2 * toMM, ColX(3), currY + 0.5 * 4.2 * toMM)

                Dim hspace As Double = currY
                currY = currY + 4.2 * toMM

                currY = currY + 4.2 * toMM

                '-----------------------------------------
                ' Param header
                '-----------------------------------------
                linepos = currY - 0.5 * 4.5 * toMM

                Dim truncname As Integer = 31
                Dim truncvalue As Integer = 39

                currY = currY + 4.5 * toMM

                Dim firstpage As Boolean = True
                Dim pagenum As Integer = 1

                ' Indices 0 and 1 of users.usertype are skipped, so only user types from index 2
                ' onward get a row.
                For i As Integer = 2 To users.usertype.Count - 1
                    ' A heading is drawn on the first pass and again whenever two more rows would
                    ' pass the 200 mm line where the footer goes, which keeps table rows clear of
                    ' the footer area.
                    If firstpage Or currY + 2 * 4.5 * toMM > 200 * toMM Then
                        If Not firstpage Then ' add a page if not first page
                            ' Continuation pages are added to pdfDoc and become the shared
                            ' pdfPage, set to A4 landscape, with the cursor reset to the top
                            ' margin.
                            pdfPage = pdfDoc.AddPage()
                            pdfPage.Size = PDFPageSize.A4
                            pdfPage.Orientation = PDFPageOrientation.Landscape
                            currY = pageTopMargin
                            pagenum = pagenum + 1
                        End If

                        ' Headings use baseline alignment while data rows use middle alignment;
                        ' the rule 1.5 mm below the baseline separates the heading from the first
                        ' row.
                        pdfPage.Canvas.DrawText(trimendofstring(lang.names(76), 1), fntHead, Nothing, brushBlack, ColX(0), currY, 0, PDFTextAlign.BaselineLeft)

                        ' heading
                        pdfPage.Canvas.DrawText(lang.names(402), fntHead, Nothing, brushBlack, ColX(1), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.keyrefs(4), fntHead, Nothing, brushBlack, ColX(2), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(403), fntHead, Nothing, brushBlack, ColX(3), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(404), fntHead, Nothing, brushBlack, ColX(4), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(6), fntHead, Nothing, brushBlack, ColX(5), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(247), fntHead, Nothing, brushBlack, ColX(6), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(278), fntHead, Nothing, brushBlack, ColX(7), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(3), fntHead, Nothing, brushBlack, ColX(8), currY, 0, PDFTextAlign.BaselineLeft)
                        pdfPage.Canvas.DrawText(lang.names(279), fntHead, Nothing, brushBlack, ColX(9), currY, 0, PDFTextAlign.BaselineLeft)

                        pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pdfPage.Width - pageLeftMargin, currY + 1.5 * toMM)

                        firstpage = False
                    End If

                    ' An exception while drawing a row is discarded and the loop goes on with the
                    ' next user type; the cursor has already moved down by then, so that row stays
                    ' blank or partly drawn.
                    Try

                        currY = currY + 4.5 * toMM


                        pdfPage.Canvas.DrawText(users.usertype(i).name, fntTitle_param, Nothing, brushBlack, ColX(0), currY, 0, PDFTextAlign.MiddleLeft)
                        pdfPage.Canvas.DrawText(users.usertype(i).approvalstring, fntTitle_param, Nothing, brushBlack, ColX(1), currY, 0, PDFTextAlign.MiddleLeft)

                        ' Each of the eight low bits of rights maps to one column from ColX(2) to
                        ' ColX(9): a set bit ii shows lang.values(3), a clear bit shows
                        ' lang.values(2). For rights = 5, bits 0 and 2 are set, so ColX(2) and
                        ' ColX(4) show values(3) and the other six show values(2).
                        For ii As Integer = 0 To 7
                            str = lang.values(2)
                            If (users.usertype(i).rights And CLng(2 ^ ii)) <> 0 Then
                                str = lang.values(3)
                            End If
                            pdfPage.Canvas.DrawText(str, fntTitle_param, Nothing, brushBlack, ColX(2 + ii), currY, 0, PDFTextAlign.MiddleLeft)
                        Next
                    Catch ex As Exception
                    End Try
                Next

                ' Footers are drawn at the fixed 200 mm line only after all rows are laid out, so
                ' the total page count is already known.
                currY = 200 * toMM

                ' Pages are numbered from 1 for display while the collection is indexed from 0;
                ' horizontal positions use the width of the current pdfPage.
                For i As Integer = 1 To pdfDoc.Pages.Count
                    pdfDoc.Pages(i - 1).Canvas.DrawLine(penBlack, pageLeftMargin, currY - 2.5 * toMM, pdfPage.Width - pageLeftMargin, currY - 2.5 * toMM)

                    pdfDoc.Pages(i - 1).Canvas.DrawText(lang.names(392) & " " & dtFi.ToString(config.datetime.currentdateformat() & " HH:mm:ss"), fntFoot, Nothing, brushBlack, ColX(0), currY, 0, PDFTextAlign.BaselineLeft)
                    pdfDoc.Pages(i - 1).Canvas.DrawText(filename, fntFoot, Nothing, brushBlack, pdfPage.Width / 2, currY, 0, PDFTextAlign.BaselineCenter)
                    ' The page label is built from names(337), the page number, names(88) and the
                    ' total, with no space added around names(88).
                    pdfDoc.Pages(i - 1).Canvas.DrawText(lang.names(337) & " " & i.ToString & lang.names(88) & pdfDoc.Pages.Count.ToString, fntFoot, Nothing, brushBlack, pdfPage.Width - pageLeftMargin, currY, 0, PDFTextAlign.BaselineRight)
                Next

                success = True
                ' outputfinished is reached only when the file was created and every page has its
                ' footer.
                outputfinished()
            End If
        End If
        Return success
    End Function

    '''''''''''''''''''''''''''''''
    'SD Analyze if any files are available
    '''''''''''''''''''''''''''''''
    Public Function localfilesavailable() As Boolean
        'Directory info
        Dim diPDFsRoot As System.IO.DirectoryInfo
        Dim diPDFsYearList As System.IO.DirectoryInfo()
        Dim diPDFsMonthList As System.IO.DirectoryInfo()
        Dim fiFiles As System.IO.FileInfo()
        Dim fileavailable As Boolean = False


        Dim i As Integer             'generic counter for year/month loop
        Dim ii As Integer            'generic counter for year/month loop

        'Test if directory exists
        diPDFsRoot = New DirectoryInfo("\SDMemory\ADP600\User\")
        ' The User folder is created if missing, so calling this also prepares the root that
        ' outputusertypelist writes below.
        If diPDFsRoot.Exists = False Then
            diPDFsRoot.Create()
        End If

        'Check PDF directory
        If System.IO.Directory.Exists("\SDMemory\ADP600\User\PDFs") Then
            'Open PDF directory
            diPDFsRoot = New DirectoryInfo("\SDMemory\ADP600\User\PDFs")
            'Open Year subdirs in PDF folder
            diPDFsYearList = diPDFsRoot.GetDirectories
            'Loop all PDF subdirs
            For i = 0 To diPDFsYearList.Length - 1
                'Open Month subdirs
                diPDFsMonthList = diPDFsYearList(i).GetDirectories
                ' Only PDFs exactly two levels below the PDFs folder, in a year folder and then a
                ' month folder, are counted; files placed directly in PDFs or in a year folder are
                ' ignored.
                For ii = 0 To diPDFsMonthList.Length - 1
                    fiFiles = diPDFsMonthList(ii).GetFiles("*.pdf")
                    If fiFiles.Length > 0 Then
                        fileavailable = True
                        ' Exit For leaves only the month loop; the check after it also leaves the
                        ' year loop, so the search stops at the first month folder holding a .pdf
                        ' file.
                        Exit For
                    End If
                Next
                If fileavailable Then Exit For
            Next
        End If
        ' Returns False when the PDFs folder does not exist or no month folder in it holds a PDF.
        Return fileavailable
    End Function

    ''' <summary>
    ''' font is typed as Object so either a PDFFont or a CJKFont can be passed; anything that is not
    ''' a PDFFont goes down the CJKFont branch.
    ''' </summary>
    Private Function trimpdfstring(ByVal source As String, ByRef font As Object, ByVal maxwidth As Double) As String
        If TypeOf font Is PDFFont Then
            Dim pdffnt As PDFFont = CType(font, PDFFont)
            If pdffnt.MeasureString(source) > maxwidth Then
                ' Characters are removed from the end one at a time until the text plus "..." fits
                ' maxwidth, so a too-wide "Supervisor" might become "Supervi...". Text that
                ' already fits is returned unchanged, without an ellipsis.
                Do While pdffnt.MeasureString(source & "...") > maxwidth
                    source = source.Substring(0, source.Length - 1)
                Loop
                source = source & "..."
            End If
        Else
            ' Same trimming as the PDFFont branch, but measured with the CJK font's own metrics.
            Dim cjkfnt As CJKFont = CType(font, CJKFont)
            If cjkfnt.MeasureString(source) > maxwidth Then
                Do While cjkfnt.MeasureString(source & "...") > maxwidth
                    source = source.Substring(0, source.Length - 1)
                Loop
                source = source & "..."
            End If
        End If
        Return source
    End Function

End Class
