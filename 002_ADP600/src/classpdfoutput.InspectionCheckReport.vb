' Draws an inspection check report onto the current PDF page: a title, the operator, instrument
' details, optional extra-info rows, application, keyboard and polarimeter versions, the two input
' offsets, the TEC PID values, and a nine-item checklist with an overall PASS or FAIL. Each row is
' drawn at the shared vertical cursor currY, which then advances by pageLineSpacing. The page,
' fonts, brushes and currY must therefore be ready before the call, and outputfooter finishes the
' page afterwards.
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.PDFJob
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts

Partial Public Class classpdfoutput


    ''' <summary>
    ''' status is a bitmask in which bit i set means checklabels(i) was ticked; operintials is
    ''' printed exactly as given.
    ''' </summary>
    Sub outputInspectionCheckReport(ByVal operintials As String, ByVal status As Integer)
        Dim ver As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Dim appname As String = System.Reflection.Assembly.GetExecutingAssembly.GetName().Name
        Dim nowtime As DateTime = Now
        Dim tstatus As String = ""
        Dim labels As String = ""
        Dim adcmodel As Integer
        Dim alphino As Integer
        Dim pidno As Integer
        Dim modlist() As String
        Dim i As Integer
        Dim checklabels() As String = {"Inside clean", _
            "Cables checked", _
            "Connections checked", _
            "Display checked", _
        "Outside clean", _
        "Model labelling", _
        "Base secured", _
        "Service reset", _
        "Backed up"}

        ' Of the three values passed here, only adcmodel is used below, in the keyboard part
        ' number.
        Declare_TX53_RFM340_DLL.KeyBuild(adcmodel, alphino, pidno)

        pdfPage.Canvas.DrawText("Inspection Check Report", fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY)
        ' The underline sits 1.5 * toMM below the title's y position and spans the page width
        ' minus the left margin on each side.
        pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pageWidth - pageLeftMargin, currY + 1.5 * toMM)
        currY += pageLineSpacing
        ' The second advance leaves a blank row under the title.
        currY += pageLineSpacing

        pdfPage.Canvas.DrawText("Operator:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        pdfPage.Canvas.DrawText(operintials, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        currY += pageLineSpacing

        pdfPage.Canvas.DrawText("Instrument:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        pdfPage.Canvas.DrawText(instrument.model + " " + instrument.serialno, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        currY += pageLineSpacing

        ' The text "none" means there is no extra info; otherwise the text is split on tab
        ' characters, so "A<tab>B" prints A beside the label and B on the next row in the same
        ' column.
        If instrument.modlist <> "none" Then
            modlist = instrument.modlist.Split(Chr(&H9))
            pdfPage.Canvas.DrawText("Add. Info:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
            pdfPage.Canvas.DrawText(modlist(0), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
            currY += pageLineSpacing
            If modlist.Length > 1 Then
                For i = 1 To modlist.Length - 1
                    pdfPage.Canvas.DrawText(modlist(i), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
                    currY += pageLineSpacing
                Next
            End If
        End If

        pdfPage.Canvas.DrawText("Application:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        pdfPage.Canvas.DrawText(appname + _
        "-" + _
        ver.Major.ToString("00") + _
        " Rev. " + _
                Strings.Chr(ver.Minor + Asc("A")) + _
                "." + _
                        ver.Revision.ToString + _
                        labels, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        currY += pageLineSpacing

        pdfPage.Canvas.DrawText("Keyboard:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        ' adcmodel is padded to two digits, so 5 prints as "22-672-05".
        pdfPage.Canvas.DrawText("22-672-" + adcmodel.ToString("00"), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        currY += pageLineSpacing

        pdfPage.Canvas.DrawText("Polarimeter:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        pdfPage.Canvas.DrawText(polversion, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        currY += pageLineSpacing

        pdfPage.Canvas.DrawText("Input 1 Offset:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        pdfPage.Canvas.DrawText(digitec.input1offset.ToString(), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        currY += pageLineSpacing
        pdfPage.Canvas.DrawText("Input 2 Offset:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        pdfPage.Canvas.DrawText(digitec.input2offset.ToString(), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        currY += pageLineSpacing

        pdfPage.Canvas.DrawText("TEC PID:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        ' The four pidconfig entries are joined with " / " in index order 0 to 3.
        pdfPage.Canvas.DrawText(digitec.pidconfig(0).ToString() + " / " + digitec.pidconfig(1).ToString() + " / " + digitec.pidconfig(2).ToString() + " / " + digitec.pidconfig(3).ToString(), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        currY += pageLineSpacing

        ' Adds a blank row before the checklist.
        currY += pageLineSpacing
        pdfPage.Canvas.DrawText("Checked:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        For i = 0 To 8
            ' Tests bit i: status 5 (binary 101) marks items 0 and 2 Yes and the rest No; the
            ' label goes in tab column A and the answer in column C.
            If (status And (1 << i)) Then
                tstatus = " Yes"
            Else
                tstatus = " No"
            End If
            pdfPage.Canvas.DrawText(checklabels(i), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
            pdfPage.Canvas.DrawText(tstatus, fntNormal, Nothing, brushBlack, pageTabCPos, currY)

            currY += pageLineSpacing
        Next i
        currY += pageLineSpacing
        pdfPage.Canvas.DrawText("Inspection result...", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
        currY += pageLineSpacing
        ' 511 has all nine low bits set, so any unticked item, or any bit above the ninth, gives
        ' FAIL.
        If status = 511 Then
            pdfPage.Canvas.DrawText("PASS", fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        Else
            pdfPage.Canvas.DrawText("FAIL", fntNormal, Nothing, brushBlack, pageTabAPos, currY)
        End If

        ' Called only after the report body has been drawn.
        outputfooter()

    End Sub

End Class
