' Builds encrypted PDF reports of instrument results by drawing text, rules and a logo onto one
' page. createnewpdf must run first: it sets the page size and tab stops for the orientation,
' loads fonts for the current language, checks the output folder and opens the document with its
' security settings. The output routines then draw in sequence and share currY as a vertical
' cursor in points. outputheader resets that cursor to the top margin, and each later section
' moves it down. createsingle and multiheader wrap this sequence and pick a year/month folder from
' the result's average timestamp.
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports System.IO
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.Security
Imports O2S.Components.PDF4NET.Graphics.Shapes

Partial Public Class classpdfoutput

    'private vars
    Private pdfDoc As PDFDocument
    Private pdfPage As PDFPage

    'page Position info
    Private toMM As Single = 2.834646 ' millimeters * calc = points
    ''' <summary>
    ''' All positions are in PDF points, and toMM converts millimetres to points, so A4 portrait at
    ''' 210 x 297 mm is about 595 x 842 points.
    ''' </summary>
    Private pageWidth As Single = 210 * toMM
    Private pageHeight As Single = 297 * toMM
    Private pageLeftMargin As Single = 12 * toMM
    Private pageLineSpacing As Single = 6 * toMM
    ''' <summary>
    ''' Section spacing is a third of a line, about 2 mm or 5.7 points.
    ''' </summary>
    Private pageSectionSpacing As Single = pageLineSpacing * 0.333
    Private pageTopMargin As Single = 10 * toMM
    ''' <summary>
    ''' Tab B sits at the page centre, tab A midway between the left margin and the centre, and tab
    ''' C the same distance past the centre; in portrait that gives about 165.8, 297.6 and 429.5
    ''' points.
    ''' </summary>
    Private pageTabAPos As Single = pageLeftMargin + ((pageWidth / 2 - pageLeftMargin) / 2)
    Private pageTabBPos As Single = (pageWidth / 2)
    Private pageTabCPos As Single = pageTabBPos + ((pageWidth / 2 - pageLeftMargin) / 2)

    'Fonts
    Private fntNormalType As enumFntType = enumFntType.western
    ''' <summary>
    ''' These defaults are overwritten in createnewpdf, where face and size are cast to the
    ''' library's font face enums.
    ''' </summary>
    Private fntNormalFace As Integer = 3
    Private fntNormalSize As Integer = 11
    Private fntNormal As PDFFontBase
    Private fntNormalBold As PDFFontBase
    ''' <summary>
    ''' createnewpdf points this at the same object as fntNormal rather than a separate font.
    ''' </summary>
    Private fntNormalNonProp As PDFFontBase

    'pens & brushes
    Private brushBlack As New PDFBrush(New PDFRgbColor(0, 0, 0))
    Private penBlack As New PDFPen(New PDFRgbColor(0, 0, 0), 0.5)

    'vars for position tracking
    Private currY As Single = pageTopMargin

    ''' <summary>
    ''' Both are set by createnewpdf; filename keeps its previous value when no new name is passed.
    ''' </summary>
    Public path As String
    Public filename As String

    Public Const MAXFILES As Integer = 999

    Public Function createfilename(ByVal _datenum As Date, ByVal batch As String) As String
        'first make sure filename will be valid
        Dim illegalchars() As String = {"<", ">", "/", "\", "|", "?", "*", """", ":"}

        'create from filename from datenum and test for presence of illegal chars
        Dim _filename As String = ""
        ' Serial number plus a yyMMdd_HHmmss timestamp keeps names unique per second for one
        ' instrument.
        _filename = globals.instrument.serialno & "_" & _datenum.ToString("yyMMdd_HHmmss")
        ' The batch text is appended only when the batch setting is above zero, and only then are
        ' illegal characters replaced; a batch of "A/B:1" becomes "A#B#1", while the serial number
        ' part is not checked.
        If globals.config.glp.batch > 0 Then
            _filename &= "_" & batch
            'If batch included, check for illegal chars and replace if found
            For Each _s As String In illegalchars
                If _filename.Contains(_s) Then
                    _filename = _filename.Replace(_s, "#")
                End If
            Next
        End If
        'now finish filename
        _filename &= ".pdf"

        Return _filename
    End Function

    Public Function createnewpdf(Optional ByVal _path As String = "", Optional ByVal _filename As String = "", Optional ByVal _orientation As Integer = 0) As Boolean
        ' Static keeps the last loaded language across calls on this instance, so fonts are
        ' rebuilt only when the language changes.
        Static cn As String = ""
        Dim success As Boolean = True

        'calculate page height & width
        If _orientation = 0 Then
            ' Orientation 0 is portrait; any other value swaps width and height, which moves the
            ' tab stops below to about 227.5, 420.9 and 614.4 points.
            pageWidth = 210 * toMM
            pageHeight = 297 * toMM
        Else
            pageWidth = 297 * toMM
            pageHeight = 210 * toMM
        End If

        'position trackers
        pageTabAPos = pageLeftMargin + ((pageWidth / 2 - pageLeftMargin) / 2)
        pageTabBPos = (pageWidth / 2)
        pageTabCPos = pageTabBPos + ((pageWidth / 2 - pageLeftMargin) / 2)

        'load fonts
        If cn <> globals.lang.loaded.ToLower Then
            ' The outer test already ensures the language changed. Chinese and Japanese use CJK
            ' face 6, Korean uses CJK face 2, Russian also takes the CJK path with face 2 at size
            ' 8, and every other language gets western face 3 at size 11.
            If globals.lang.loaded.ToLower = "chinese" And cn <> "chinese" Then
                'chinese setup
                fntNormalType = enumFntType.cjk
                fntNormalFace = 6
                fntNormalSize = 11
            ElseIf globals.lang.loaded.ToLower = "japanese" And cn <> "japanese" Then
                fntNormalType = enumFntType.cjk
                fntNormalFace = 6
                fntNormalSize = 11
            ElseIf globals.lang.loaded.ToLower = "korean" And cn <> "korean" Then
                fntNormalType = enumFntType.cjk
                fntNormalFace = 2
                fntNormalSize = 11
            ElseIf globals.lang.loaded.ToLower = "russian" And cn <> "russian" Then
                fntNormalType = enumFntType.cjk
                fntNormalFace = 2
                fntNormalSize = 8
            ElseIf globals.lang.loaded.ToLower <> cn Then
                fntNormalType = enumFntType.western
                fntNormalFace = 3
                fntNormalSize = 11
            End If

            ' Bold is a second font object of the same face and size with its Bold flag set.
            If fntNormalType = enumFntType.western Then
                fntNormal = New PDFFont(CType(fntNormalFace, PDFFontFace), fntNormalSize)
                fntNormalBold = New PDFFont(CType(fntNormalFace, PDFFontFace), fntNormalSize)
                CType(fntNormalBold, PDFFont).Bold = True
            Else
                fntNormal = New CJKFont(CType(fntNormalFace, CJKFontFace), fntNormalSize)
                fntNormalBold = New CJKFont(CType(fntNormalFace, CJKFontFace), fntNormalSize)
                CType(fntNormalBold, CJKFont).Bold = True
            End If
            fntNormalNonProp = fntNormal

            ' Recorded only after the fonts are built, so a later call with the same language
            ' skips this block.
            cn = globals.lang.loaded.ToLower
        End If

        'test/set path
        If _path <> "" Then
            path = _path
        Else
            ' An empty path always falls back to the default user folder, ignoring any path from
            ' an earlier call.
            path = "\SDMemory\ADP600\User\"
        End If

        If _filename <> "" Then
            filename = _filename
        End If

        'make sure path exists
        If Not Directory.Exists(path) Then
            Directory.CreateDirectory(path)
            ' Existence is checked again after creation; on failure a popup is shown and false is
            ' returned before any document is opened.
            If Not Directory.Exists(path) Then
                globals.msgpopup.showdialog(globals.lang.dialogs(9), globals.lang.dialogsnext(345, 1), "", 7, False, False, False, False, False, True)
                success = False
                Return success
            End If
        End If

        'test directory for too many files
        Dim dirinfo As String() = Directory.GetFiles(path)
        ' Only files directly in the folder are counted; reaching 999 shows a popup and skips
        ' opening the document, but the function still runs to its final return.
        If dirinfo.Length >= classpdfoutput.MAXFILES Then
            globals.msgpopup.showdialog(globals.lang.dialogs(9), globals.lang.dialogsnext(347, 3), "", 7, False, False, False, False, False, True)
            success = False
        End If

        If success Then
            'open new document and set options
            pdfDoc = New PDFDocument()
            pdfPage = pdfDoc.AddPage
            pdfPage.Size = PDFPageSize.A4
            pdfPage.Orientation = _orientation


            ' create security manager and set some properties
            pdfDoc.SecurityManager = New PDFSecurityManager
            pdfDoc.SecurityManager.EncryptionAlgorithm = EncryptionAlgorithm.RC4
            pdfDoc.SecurityManager.KeySize = EncryptionKeySize.Key128Bit
            pdfDoc.SecurityManager.UserPassword = System.Text.Encoding.ASCII.GetBytes("")
            ' An upper bound of 15 gives 16 random bytes, which Base64 turns into a 24-character
            ' ASCII owner password that is not kept anywhere.
            Dim ownerbytes(15) As Byte
            Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            rng.GetBytes(ownerbytes)
            pdfDoc.SecurityManager.OwnerPassword = System.Text.Encoding.ASCII.GetBytes(Convert.ToBase64String(ownerbytes))
            ' Printing, extraction, interactive editing and assembly are allowed, while document
            ' modification and form filling are blocked.
            pdfDoc.SecurityManager.AllowPrint = True
            pdfDoc.SecurityManager.FullQualityPrint = True
            pdfDoc.SecurityManager.AllowModifyDocument = False
            pdfDoc.SecurityManager.AllowExtractContent = True
            pdfDoc.SecurityManager.AllowInteractiveEdit = True
            pdfDoc.SecurityManager.AllowFormsFill = False
            pdfDoc.SecurityManager.AllowAccessibilityExtractContent = True
            pdfDoc.SecurityManager.AllowAssembleDocument = True

            ' create document information
            Dim _docInfo As PDFDocumentInformation = New PDFDocumentInformation
            _docInfo.Creator = instrument.model
            _docInfo.Author = instrument.serialno & " " & users.member(users.loggedin).name
            _docInfo.Producer = "Example Instruments"
            ' set the document information
            pdfDoc.DocumentInformation = _docInfo
        End If

        Return success
    End Function
    Public Function outputheader(ByRef result As classresult, Optional ByVal sectionendspacing As Single = -1) As Boolean

        Dim s As String = ""

        ' A negative value means use a full line; createsingle passes the smaller section spacing
        ' for a tighter layout.
        If sectionendspacing < 0 Then
            sectionendspacing = pageLineSpacing
        End If

        ' Resetting the cursor here means this must be the first section drawn on a new page.
        currY = pageTopMargin
        'output headerlogo
        If Not globals.config.glp.instrlocation = "-" And Not globals.config.glp.instrlocation = "" Then
            ' When an instrument location is set (not empty or "-"), model and location are
            ' stacked at 7 and 13 mm; otherwise the model alone sits at 10 mm.
            pdfPage.Canvas.DrawText(instrument.model, fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY + 7 * toMM, , PDFTextAlign.MiddleLeft)
            pdfPage.Canvas.DrawText(globals.config.glp.instrlocation, fntNormal, Nothing, brushBlack, pageLeftMargin, currY + 13 * toMM, , PDFTextAlign.MiddleLeft)
        Else
            pdfPage.Canvas.DrawText(instrument.model, fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY + 10 * toMM, , PDFTextAlign.MiddleLeft)
        End If

        Dim _pic As New PDFImage(headerbitmap())
        ' The logo is 47 mm wide and right-aligned to the margin, and its height follows the
        ' bitmap's aspect ratio.
        pdfPage.Canvas.DrawImage(_pic, pageWidth - (47 * toMM) - pageLeftMargin, currY, 47 * toMM, 1, 0, PDFKeepAspectRatio.X, PDFContentMirroring.None)

        ' Text is drawn middle-aligned on currY, so this 25 mm drop clears the logo band before
        ' the heading.
        currY += 25 * toMM

        'heading, with service status note if overdue
        s = globals.lang.dialogs(351)
        ' An overdue status is expected to hold a comma, and the second comma field is shown
        ' between asterisks.
        If result.servicestatus.ToLower.Contains("overdue") Then
            Dim b() As String = result.servicestatus.Split(","c)
            s &= "  " & "*** " & b(1) & " ***"
        End If

        pdfPage.Canvas.DrawText(s, fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, , PDFTextAlign.MiddleLeft)
        ' The rule sits 1.5 mm below the heading's vertical centre and spans margin to margin.
        pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pageWidth - pageLeftMargin, currY + 1.5 * toMM)

        currY += pageLineSpacing
        ' The row uses four columns: serial label at the margin, serial at tab A, software label
        ' at tab B and software version at tab C.
        pdfPage.Canvas.DrawText(globals.lang.dialogs(352), fntNormal, Nothing, brushBlack, pageLeftMargin, currY, , PDFTextAlign.MiddleLeft)
        pdfPage.Canvas.DrawText(result.serialno, fntNormal, Nothing, brushBlack, pageTabAPos, currY, , PDFTextAlign.MiddleLeft)
        pdfPage.Canvas.DrawText(globals.lang.names(406) & ":", fntNormal, Nothing, brushBlack, pageTabBPos, currY, , PDFTextAlign.MiddleLeft)
        pdfPage.Canvas.DrawText(result.software, fntNormal, Nothing, brushBlack, pageTabCPos, currY, , PDFTextAlign.MiddleLeft)


        currY += pageLineSpacing

        ' The default gap is one line, so the next section starts two lines below the serial row.
        currY += sectionendspacing

    End Function

    Public Function createsingle(ByRef result As classresult, Optional ByVal _path As String = "", Optional ByVal _filename As String = "") As Boolean

        If _path = "" Then
            ' Year and month are zero-padded, so each month's reports land in their own subfolder.
            _path = "\SDMemory\ADP600\User\PDFs\" & result.average.datenum.Year.ToString("0000") & "\" & result.average.datenum.Month.ToString("00") & "\"
        End If

        createsingle = createnewpdf(_path, _filename)

        If createsingle Then
            ' The order matters because each section draws at the cursor left by the previous one.
            outputheader(result, pageSectionSpacing)
            outputreadinfo(result, pageSectionSpacing)
            outputsingleresult(result)
            outputsinglesource(result)
            outputfooter()
            outputfinished()
        End If

    End Function

    Public Function multiheader(ByRef result As classresult) As Boolean

        ' Only the document, header and read info are produced here; the remaining output is left
        ' to later calls.
        Dim _path As String = "\SDMemory\ADP600\User\PDFs\" & result.average.datenum.Year.ToString("0000") & "\" & result.average.datenum.Month.ToString("00") & "\"
        Dim success = createnewpdf(_path)

        If success Then
            outputheader(result)
            outputreadinfo(result)

        End If

        Return success

    End Function


    Private Function headerbitmap() As Bitmap
        ' A user-supplied logo file takes priority over the built-in resource image.
        If File.Exists("\SDMemory\ADP600\User\Pictures\pdfheaderlogo.bmp") Then
            Return New Bitmap("\SDMemory\ADP600\User\Pictures\pdfheaderlogo.bmp")
        Else
            Return My.Resources.bm_defaultheaderlogo
        End If
    End Function

    '####################### functions for outputting results to pdf ###############################

    Public Sub outputdiagnosticdata()
        Dim s As String = digipolDiagnotic.reply

        pdfPage.Canvas.DrawText("Diagnostic Data", fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, , PDFTextAlign.MiddleLeft)
        pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pageWidth - pageLeftMargin, currY + 1.5 * toMM)
        currY += pageLineSpacing

        'create array of strings to output each line of 
        Dim lines() As String = s.Split(Chr(10))
        ' Each line-feed-separated line of the reply goes on its own row, one line spacing apart.
        For i As Integer = 0 To lines.Length - 1
            'split line in case \r encountered.
            Dim part() As String = lines(i).Split(Chr(13))
            ' Only the text before any carriage return is drawn, so CRLF endings leave no stray
            ' character.
            pdfPage.Canvas.DrawText(part(0), fntNormalNonProp, Nothing, brushBlack, pageLeftMargin, currY, , PDFTextAlign.MiddleLeft)
            currY += pageLineSpacing
        Next

        ' An extra blank line separates the listing from the overall verdict.
        currY += pageLineSpacing

        'notify of overall pass/fail
        If digipolDiagnotic.status = modpolarimeter.classThreadPolDiagnostics.STATUSES.passed Then
            pdfPage.Canvas.DrawText("Tests PASSED.", fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, , PDFTextAlign.MiddleLeft)
        ElseIf digipolDiagnotic.status = modpolarimeter.classThreadPolDiagnostics.STATUSES.failed Then
            pdfPage.Canvas.DrawText("Tests FAILED. (Fail code " & digipolDiagnotic.result.ToString & ")", fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, , PDFTextAlign.MiddleLeft)
        Else
            ' Any status other than passed or failed is printed as its numeric code.
            pdfPage.Canvas.DrawText("Test returned status code " & CByte(digipolDiagnotic.status).ToString & ".", fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, , PDFTextAlign.MiddleLeft)
        End If


    End Sub

End Class
