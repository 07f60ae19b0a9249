' Builds two PDF reports for the instrument and saves them on the SD card. The first is an
' information sheet covering hardware identity, firmware per board, language pack and network
' settings. The second is a maintenance sheet covering the last service inspection and the last
' backup. Both reports follow the same order: set the shared path and filename fields, call
' createnewpdf, and only if that succeeds draw the header, body rows, footer and then
' outputfinished. Rows are laid out through the shared currY cursor, which advances by
' pageLineSpacing after each row, with labels at pageLeftMargin and values at the tab positions.
Imports Rebex.Time
Imports O2S.Components.PDF4NET.Graphics 'libary used to output the pdf
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET
Partial Public Class classpdfoutput

#Region "Public"

#End Region
#Region "Reports"

    ''' <summary>
    ''' Caller passes the network values as ready-made strings, and dhcpenabled and ipaddress are
    ''' drawn exactly as given. The remaining data comes from the shared instrument and lang objects
    ''' and from softwareinfo.
    ''' </summary>
    Public Function outputinstrumentinforeport(ByVal _filename As String, ByVal softwareinfo As classinstrument.classInformation, ByVal dhcpenabled As String, ByVal ipaddress As String) As Boolean

        Dim stringout As String = ""
        ' Now is read once, so the year and month folder parts come from the same instant.
        Dim timedate As DateTime = Now
        ' The output folder is grouped by year and month: month 3 formats as "03", and the year is
        ' padded to four digits. path is a shared field that is also passed to createnewpdf below.
        path = "\SDMemory\ADP600\User\PDFs\" & timedate.Year.ToString("0000") & "\" & timedate.Month.ToString("00") & "\"
        Dim i As Integer
        ' filename is a shared field, so it must be set before createnewpdf and the later output
        ' calls that use the same instance state.
        filename = _filename
        Dim b As Boolean = createnewpdf(path, filename, 0)

        ' Nothing is drawn when the PDF could not be created, so the function returns False
        ' without touching pdfPage.
        If b = True Then

            'output header
            outputheader(New classresult, -1)

            ' Title starts at whatever currY the header left behind, so header height changes
            ' shift the whole body.
            pdfPage.Canvas.DrawText("Instrument Information", fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            ' The rule is drawn at currY + 1.5 * toMM before currY advances, so it sits just under
            ' the title text rather than on the next row.
            pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pageWidth - pageLeftMargin, currY + 1.5 * toMM)
            currY += pageLineSpacing

            ' A second advance leaves a blank row between sections; the same pattern recurs before
            ' Software and Network.
            currY += pageLineSpacing
            pdfPage.Canvas.DrawText("Hardware", fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText("Serial No:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            ' Values are aligned in the pageTabAPos column, opposite their labels at the left
            ' margin.
            pdfPage.Canvas.DrawText(instrument.serialno, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing
            pdfPage.Canvas.DrawText("Model:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(instrument.model, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText("Chassis:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(instrument.chassis, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            ' The literal "none" marks the absence of notes; any other value, including an empty
            ' string, is treated as a tab-separated list.
            If instrument.modlist <> "none" Then
                ' An empty modlist splits into a single empty entry, which still prints the label
                ' with a blank value row.
                Dim modlist() As String = instrument.modlist.Split(vbTab)
                ' The label shares a row with the first entry because currY is not advanced
                ' between them. For "a" & vbTab & "b", "a" appears beside the label and "b" on the
                ' next row.
                pdfPage.Canvas.DrawText("Additional Notes:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
                For i = 0 To modlist.Count - 1
                    pdfPage.Canvas.DrawText(modlist(i), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
                    currY += pageLineSpacing
                Next
            End If

            currY += pageLineSpacing
            pdfPage.Canvas.DrawText("Software", fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText("Application:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            ' Each firmware row is built as code version + " Rev. " + revision taken from the
            ' matching softwareinfo member.
            pdfPage.Canvas.DrawText(softwareinfo.application.outputcodever & " Rev. " & softwareinfo.application.outputrev(True), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText("Hardware:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(softwareinfo.hardware.outputcodever & " Rev. " & softwareinfo.hardware.outputrev(True), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing


            pdfPage.Canvas.DrawText("Keypad:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            ' Keypad is the only firmware row drawn without a revision part.
            pdfPage.Canvas.DrawText(softwareinfo.keypad.outputcodever, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText("Detector:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(softwareinfo.detector.outputcodever & " Rev. " & softwareinfo.detector.outputrev(True), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText("Polarimeter:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(softwareinfo.polboard.outputcodever & " Rev. " & softwareinfo.polboard.outputrev(True), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing


            pdfPage.Canvas.DrawText("Platform:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(softwareinfo.platform.outputcodever & " Rev. " & softwareinfo.platform.outputrev(True), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText("Language:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            ' The language row reads from the shared lang object rather than softwareinfo,
            ' formatted as code-version Rev. revision.
            pdfPage.Canvas.DrawText(lang.code & "-" & lang.version & " Rev. " & lang.revision, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            currY += pageLineSpacing
            pdfPage.Canvas.DrawText("Network", fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing
            pdfPage.Canvas.DrawText("DHCP:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(dhcpenabled, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText("IP Address:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(ipaddress, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing


            ' Footer is drawn after all body rows and before outputfinished, which is the last
            ' call on the document.
            outputfooter()

            outputfinished()

        End If

        ' True only reports that createnewpdf succeeded. Exceptions raised while drawing are not
        ' caught here and propagate to the caller.
        Return b

    End Function

    ''' <summary>
    ''' Every label is looked up by index in the lang tables, so the report text follows the loaded
    ''' language. The values come from the shared maintenance and config objects.
    ''' </summary>
    Public Function outputinstrumentmaintenancereport(ByVal _filename As String) As Boolean

        ' stringout is reused to hold each trimmed free-text value before it is drawn.
        Dim stringout As String = ""
        Dim timedate As DateTime = Now
        path = "\SDMemory\ADP600\User\PDFs\" & timedate.Year.ToString("0000") & "\" & timedate.Month.ToString("00") & "\"
        filename = _filename
        Dim b As Boolean = createnewpdf(path, filename, 0)

        If b = True Then

            'output header
            outputheader(New classresult, -1)

            pdfPage.Canvas.DrawText(lang.names(289), fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pageWidth - pageLeftMargin, currY + 1.5 * toMM)
            currY += pageLineSpacing

            currY += pageLineSpacing
            pdfPage.Canvas.DrawText(lang.dialogs(428), fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing
            pdfPage.Canvas.DrawText(lang.names(136), fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            ' Date and time are split across four columns: date label, date in the configured
            ' format at A, time label at B, and time at C in fixed 24-hour HH:mm:ss.
            pdfPage.Canvas.DrawText(maintenance.serviceinspection.lastservice.timedate.ToString(config.datetime.currentdateformat), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(lang.names(89), fntNormal, Nothing, brushBlack, pageTabBPos, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(maintenance.serviceinspection.lastservice.timedate.ToString("HH:mm:ss"), fntNormal, Nothing, brushBlack, pageTabCPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText(lang.names(292) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            ' The width passed is pageWidth - pageLeftMargin - pageTabAPos, the space from the
            ' value column to the right margin. For example, pageWidth 210, margin 15 and tab 60
            ' gives 135, so long report numbers are cut to fit rather than overrunning the page.
            stringout = trimpdfstring(maintenance.serviceinspection.lastservice.reportno, fntNormal, pageWidth - pageLeftMargin - pageTabAPos)
            pdfPage.Canvas.DrawText(stringout, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText(lang.names(293) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            stringout = trimpdfstring(maintenance.serviceinspection.lastservice.engineer, fntNormal, pageWidth - pageLeftMargin - pageTabAPos)
            pdfPage.Canvas.DrawText(stringout, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText(lang.names(296) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            ' Authorisation maps to three labels: official, authorised, and a fallback text for
            ' any other enum value.
            If maintenance.serviceinspection.lastservice.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.official Then
                pdfPage.Canvas.DrawText(lang.names(308), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            ElseIf maintenance.serviceinspection.lastservice.engineerauthorisation = classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation.authorised Then
                pdfPage.Canvas.DrawText(lang.names(307), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            Else
                pdfPage.Canvas.DrawText(lang.names(306), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            End If
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText(lang.names(294) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            stringout = trimpdfstring(maintenance.serviceinspection.lastservice.engineercompany, fntNormal, pageWidth - pageLeftMargin - pageTabAPos)
            pdfPage.Canvas.DrawText(stringout, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText(lang.names(286) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            stringout = trimpdfstring(maintenance.serviceinspection.lastservice.engineercontact, fntNormal, pageWidth - pageLeftMargin - pageTabAPos)
            pdfPage.Canvas.DrawText(stringout, fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            pdfPage.Canvas.DrawText(lang.names(295) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            ' Frequency text comes from the maintenance object's own formatter rather than being
            ' assembled here.
            pdfPage.Canvas.DrawText(maintenance.serviceinspection.recommendedfrequencystring(99, False), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            ' The due-days text is drawn bold at the left margin with no label, so it stands out
            ' as a summary line.
            pdfPage.Canvas.DrawText(maintenance.serviceinspection.daysuntilnextdue(False), fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing

            '=============================================================================================================================================

            currY += pageLineSpacing
            ' The backup section reuses the same date/time column layout, reading
            ' config.maint.backuplast.
            pdfPage.Canvas.DrawText(lang.dialogs(430), fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing
            pdfPage.Canvas.DrawText(lang.names(136), fntNormal, Nothing, brushBlack, pageLeftMargin, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(config.maint.backuplast.ToString(config.datetime.currentdateformat), fntNormal, Nothing, brushBlack, pageTabAPos, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(lang.names(89), fntNormal, Nothing, brushBlack, pageTabBPos, currY, 0, PDFTextAlign.topLeft)
            pdfPage.Canvas.DrawText(config.maint.backuplast.ToString("HH:mm:ss"), fntNormal, Nothing, brushBlack, pageTabCPos, currY, 0, PDFTextAlign.topLeft)
            currY += pageLineSpacing


            ' Same closing order as the information report: footer first, then outputfinished.
            outputfooter()

            outputfinished()

        End If

        ' Returns only the creation result from createnewpdf.
        Return b

    End Function

#End Region
End Class
