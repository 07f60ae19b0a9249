' Draws polarimeter result sections onto a PDF page: a detailed block for one result with an
' optional signature table, a per-scan source data table with standard deviations, and a compact
' layout with one row per result. Every method draws on the shared pdfPage canvas at the shared
' vertical cursor currY and moves currY down by pageLineSpacing after each row. The sections
' therefore stack in the order they are called, each starting where the previous one stopped.
' Columns sit at pageLeftMargin and the pageTabAPos, pageTabBPos and pageTabCPos tab positions,
' and most labels come from the globals.lang tables. outputcompactresultheader draws the column
' headings that the rows from outputsingleresultcompact line up under.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.PDFMerge
Imports O2S.Components.PDF4NET.Forms
Imports Rebex.Time

Partial Public Class classpdfoutput

	'page layout

	'fonts

	'brushes

	'pens

	'Positions

#Region "export results"
	''' <summary>
	''' Writes the full block for one result at currY: a title marked with the read type, then date
	''' and time, extra rows chosen by scale equation, reading and temperature with limit alarms,
	''' and finally the signature table when any signature is present.
	''' </summary>
	Function outputsingleresult(ByRef result As modpolarimeter.classresult) As Boolean
		Dim tempstring As String
		Dim suffix As String

		suffix = ""

		'' Header
		If result.readtype = modpolarimeter.resultreadtypes.zero Then
			' Zero and span reads add a suffix to the section title, and any other read type keeps
			' the plain title.
			suffix = " - Zero"
		ElseIf result.readtype = modpolarimeter.resultreadtypes.span Then
			suffix = " - Span"
		Else
			'default
			suffix = ""
		End If
		pdfPage.Canvas.DrawText(globals.lang.dialogs(359) & suffix, fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY)

		' horizontal line
		pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pageWidth - pageLeftMargin, currY + 1.5 * toMM)

		' The underline sits 1.5*toMM below the title's y position and is drawn before the cursor
		' moves, so it stays attached to the title row.
		currY = currY + pageLineSpacing

		'date
		pdfPage.Canvas.DrawText(globals.lang.names(136), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
		pdfPage.Canvas.DrawText(globals.config.datetime.datestrformat(result.average.vdate), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
		currY = currY + pageLineSpacing

		'time
		pdfPage.Canvas.DrawText(globals.lang.names(89), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
		pdfPage.Canvas.DrawText(result.average.time, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
		currY = currY + pageLineSpacing

		' The scale equation decides which extra rows appear above the reading. 102, 103, 105, 106
		' and 107 add one "Angle" row taken from misc(0). 104 adds a °Z row from misc(0) and a POL
		' row from misc(1). Any other value adds nothing. Each added row moves currY down one
		' line.
		Select Case result.method.scaleequation
			Case 102, 107
				' angle
				tempstring = globals.formatreading(result.average.misc(0), result.average.numformat)
				pdfPage.Canvas.DrawText("Angle:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
				pdfPage.Canvas.DrawText(tempstring, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
				currY += pageLineSpacing
			Case 103
				' angle
				tempstring = globals.formatreading(result.average.misc(0), result.average.numformat)
				pdfPage.Canvas.DrawText("Angle:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
				pdfPage.Canvas.DrawText(tempstring, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
				currY += pageLineSpacing
			Case 104
				' click deg 1
				tempstring = globals.formatreading(result.average.misc(0), result.average.numformat)
				pdfPage.Canvas.DrawText("°Z:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
				pdfPage.Canvas.DrawText(tempstring, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
				currY += pageLineSpacing
				'
				' calc deg 2
				tempstring = globals.formatreading(result.average.misc(1), result.average.numformat)
				pdfPage.Canvas.DrawText("POL:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
				pdfPage.Canvas.DrawText(tempstring, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
				currY += pageLineSpacing
				'
				'Show sucrose value
				If (result.method.scaleequation = 104 And _
				 globals.config.service.purityequ = 2) Then
					' This case only runs for 104, so the purityequ setting of 2 alone decides
					' whether the Sucrose row appears. eqconsts(5) uses a fixed three-decimal
					' format instead of numformat, so 12.3456 prints as "12.346".
					pdfPage.Canvas.DrawText("Sucrose:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
					pdfPage.Canvas.DrawText(result.average.eqconsts(5).ToString("0.000"), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
					currY += pageLineSpacing
				End If
			Case 105
				tempstring = globals.formatreading(result.average.misc(0), result.average.numformat)
				pdfPage.Canvas.DrawText("Angle:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
				pdfPage.Canvas.DrawText(tempstring, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
				currY += pageLineSpacing
			Case 106
				tempstring = globals.formatreading(result.average.misc(0), result.average.numformat)
				pdfPage.Canvas.DrawText("Angle:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
				pdfPage.Canvas.DrawText(tempstring, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
				currY += pageLineSpacing
		End Select

		' reading
		tempstring = globals.formatreading(result.average.reading, result.average.numformat)
		pdfPage.Canvas.DrawText(globals.lang.names(17) & ":", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
		pdfPage.Canvas.DrawText(tempstring, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
		' The alarm text goes at half the page width on the same row, and only for measurement
		' reads. Zero and span reads never show it even when the limit check failed. And does not
		' short-circuit, so limitfailed is called in every case.
		If (result.average.limitfailed(classmethods.classmethod.classlimits.parameters.reading) And result.readtype = modpolarimeter.resultreadtypes.measurement) Then 'alarm for reading
			pdfPage.Canvas.DrawText("*** " & globals.lang.dialogs(360) & " ***", fntNormal, Nothing, brushBlack, pageWidth / 2, currY)
		End If
		currY += pageLineSpacing

		' temp
		pdfPage.Canvas.DrawText("Temperature:", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
		' Only the first temperature value, temp(0), is printed, formatted with the method's
		' resoltempstring and followed by "°C".
		pdfPage.Canvas.DrawText(result.average.temp(0).ToString(result.method.resoltempstring) & "°C", fntNormal, Nothing, brushBlack, pageTabAPos, currY)
		If (result.average.limitfailed(classmethods.classmethod.classlimits.parameters.temp) And result.readtype = modpolarimeter.resultreadtypes.measurement) Then 'alarm for temperature
			pdfPage.Canvas.DrawText("*** " & globals.lang.dialogs(360) & " ***", fntNormal, Nothing, brushBlack, pageWidth / 2, currY)
		End If
		currY += pageLineSpacing

		' Advance to section
		currY += pageSectionSpacing

		' The three signature result bytes are added together, so one nonzero signer is enough to
		' print the whole table, including the rows of signers who have not signed.
		If (CByte(result.signaturesubmitter.result) + CByte(result.signaturereviewer.result) + CByte(result.signatureapprover.result)) > 0 Then
			'Determine signature start pos
			Dim signaturestartpos As Integer
			' The detail column starts halfway between tab A and tab B. For example, tab A at 40
			' and tab B at 100 gives 70. Assigning the value to an Integer rounds any fractional
			' midpoint.
			signaturestartpos = pageTabAPos + ((pageTabBPos - pageTabAPos) / 2)

			pdfPage.Canvas.DrawText(globals.lang.names(380), fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY)
			' This heading names the fields that each signer row writes in the same column below
			' it.
			pdfPage.Canvas.DrawText(globals.trimendofstring(globals.lang.names(136), 1) & " " & globals.trimendofstring(globals.lang.names(89), 1) & ", " & globals.lang.names(396) & ", " & globals.lang.names(395), fntNormal, Nothing, brushBlack, signaturestartpos, currY)

			' horizontal line
			pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pageWidth - pageLeftMargin, currY + 1.5 * toMM)

			' submitter
			currY = currY + pageLineSpacing
			pdfPage.Canvas.DrawText(globals.lang.names(381), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
			' Each signer row always shows the status text at tab A. Only when that signer's
			' result is nonzero does it add the signing time (configured date format plus
			' HH:mm:ss), the name and the type at the midpoint column.
			pdfPage.Canvas.DrawText(result.signaturesubmitter.resultstring(False), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
			If CByte(result.signaturesubmitter.result) > 0 Then
				pdfPage.Canvas.DrawText(result.signaturesubmitter.datetime.ToString(globals.config.datetime.currentdateformat & " HH:mm:ss") & ", " & result.signaturesubmitter.name & ", " & result.signaturesubmitter.type, fntNormal, Nothing, brushBlack, signaturestartpos, currY)
			End If
			currY = currY + pageLineSpacing


			'reviewer
			pdfPage.Canvas.DrawText(globals.lang.names(382), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
			pdfPage.Canvas.DrawText(result.signaturereviewer.resultstring(False), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
			If CByte(result.signaturereviewer.result) > 0 Then
				pdfPage.Canvas.DrawText(result.signaturereviewer.datetime.ToString(globals.config.datetime.currentdateformat & " HH:mm:ss") & ", " & result.signaturereviewer.name & ", " & result.signaturereviewer.type, fntNormal, Nothing, brushBlack, signaturestartpos, currY)
			End If
			currY = currY + pageLineSpacing


			'approver
			pdfPage.Canvas.DrawText(globals.lang.names(383), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
			pdfPage.Canvas.DrawText(result.signatureapprover.resultstring(False), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
			If CByte(result.signatureapprover.result) > 0 Then
				pdfPage.Canvas.DrawText(result.signatureapprover.datetime.ToString(globals.config.datetime.currentdateformat & " HH:mm:ss") & ", " & result.signatureapprover.name & ", " & result.signatureapprover.type, fntNormal, Nothing, brushBlack, signaturestartpos, currY)
			End If
			currY += pageLineSpacing

			' add additional spacing to end
			currY += pageSectionSpacing
		End If
	End Function

	''' <summary>
	''' Prints per-scan source data only when the method has more than one scan. A single-scan
	''' result draws nothing and leaves currY unchanged. Rows are read from source(0) through
	''' source(scans-1), so source must hold at least scans entries.
	''' </summary>
	Sub outputsinglesource(ByRef result As modpolarimeter.classresult)
		Dim scancount As Integer
		Dim optionalscales() As Byte
		Dim formattedreading As String
		Dim stddevdform As String

		' These scale equations get an Angle column. 104 is not in the list, so its misc values
		' are not tabulated here.
		optionalscales = New Byte() {102, 107, 103, 105, 106}

		If result.method.scans > 1 Then
			''Source data
			pdfPage.Canvas.DrawText("Source Data (" & result.method.scans.ToString & " scans)", fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY)

			' horizontal line
			pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pageWidth - pageLeftMargin, currY + 1.5 * toMM)

			currY += pageLineSpacing

			' headers
			pdfPage.Canvas.DrawText("Time", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
			pdfPage.Canvas.DrawText("Reading", fntNormal, Nothing, brushBlack, pageTabAPos, currY)
			pdfPage.Canvas.DrawText("Temp °C", fntNormal, Nothing, brushBlack, pageTabBPos, currY)
			' The same test is repeated for the header, each scan row and the Std Dev row so the
			' Angle column appears in all three or none. Zero reads never get it.
			If optionalscales.Contains(CByte(result.method.scaleequation)) And result.readtype <> modpolarimeter.resultreadtypes.zero Then
				pdfPage.Canvas.DrawText("Angle", fntNormal, Nothing, brushBlack, pageTabCPos, currY)
			End If
			currY += pageLineSpacing

			' scans
			For scancount = 0 To result.method.scans - 1
				'format reading
				formattedreading = globals.formatreading(result.source(scancount).reading, result.source(scancount).numformat)

				pdfPage.Canvas.DrawText(result.source(scancount).time, fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
				pdfPage.Canvas.DrawText(formattedreading, fntNormal, Nothing, brushBlack, pageTabAPos, currY)
				pdfPage.Canvas.DrawText(result.source(scancount).temp(0).ToString(result.method.resoltempstring), fntNormal, Nothing, brushBlack, pageTabBPos, currY)
				If optionalscales.Contains(CByte(result.method.scaleequation)) And result.readtype <> modpolarimeter.resultreadtypes.zero Then
					' format reading
					formattedreading = globals.formatreading(result.source(scancount).misc(0), result.source(scancount).numformat)
					pdfPage.Canvas.DrawText(formattedreading, fntNormal, Nothing, brushBlack, pageTabCPos, currY)
				End If
				currY += pageLineSpacing
			Next

			'std dev
			stddevdform = globals.dformToStringFormat(result.average.numformat)
			If stddevdform = "0" Then
				stddevdform &= "."
			End If
			stddevdform &= "0"

			pdfPage.Canvas.DrawText("Std Dev", fntNormal, Nothing, brushBlack, pageLeftMargin, currY)
			'reading
			pdfPage.Canvas.DrawText("±" & result.stats(0).stddev.ToString(stddevdform), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
			'temp
			pdfPage.Canvas.DrawText("±" & result.stats(1).stddev.ToString(result.method.resoltempstring & "0"), fntNormal, Nothing, brushBlack, pageTabBPos, currY)
			If optionalscales.Contains(CByte(result.method.scaleequation)) And result.readtype <> modpolarimeter.resultreadtypes.zero Then
				'angle
				pdfPage.Canvas.DrawText("±" & result.stats(3).stddev.ToString(stddevdform), fntNormal, Nothing, brushBlack, pageTabCPos, currY)
			End If
			currY += pageLineSpacing
		End If
	End Sub
#End Region

#Region "Compact page"
	''' <summary>
	''' Returns the x positions of the column starts, spread across the printable width (pageWidth
	''' minus both margins). With four or fewer columns the width is split into quarters: width 210
	''' and margin 15 give a spacing of 45, so 3 columns sit at 15, 60, 105 and 150. With more
	''' columns the divisor becomes noofcolumns + 3, so 5 columns divide 180 by 8 for a spacing of
	''' 22.5. The loop fills noofcolumns+1 entries of a six-slot array, so noofcolumns must be at
	''' most 5.
	''' </summary>
	Function calccolumnpos(ByVal noofcolumns As Integer) As Single()
		Dim tempresult(5) As Single
		' calc column spacing
		For colcounter As Integer = 0 To noofcolumns

			If noofcolumns > 4 Then
				'create more column space if required
				tempresult(colcounter) = pageLeftMargin + ((pageWidth - (pageLeftMargin * 2)) / (4 + (noofcolumns - 1)) * colcounter)
			Else
				tempresult(colcounter) = pageLeftMargin + ((pageWidth - (pageLeftMargin * 2)) / 4 * colcounter)
			End If

		Next colcounter

		Return tempresult
	End Function

	''' <summary>
	''' Draws the compact section title, its underline and three headings at the same left margin
	''' and tab A and tab B positions that the compact rows use, then leaves currY on the first data
	''' row.
	''' </summary>
	Function outputcompactresultheader() As Boolean
		pdfPage.Canvas.DrawText(globals.lang.dialogs(359), fntNormalBold, Nothing, brushBlack, pageLeftMargin, currY)

		' horizontal line
		pdfPage.Canvas.DrawLine(penBlack, pageLeftMargin, currY + 1.5 * toMM, pageWidth - pageLeftMargin, currY + 1.5 * toMM)

		currY += pageLineSpacing

		'column headers
		pdfPage.Canvas.DrawText(globals.lang.names(32), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)

		pdfPage.Canvas.DrawText(globals.lang.names(17), fntNormal, Nothing, brushBlack, pageTabAPos, currY)
		pdfPage.Canvas.DrawText(globals.lang.names(22) & " (°C)", fntNormal, Nothing, brushBlack, pageTabBPos, currY)
		currY = currY + pageLineSpacing
	End Function

    ''' <summary>
    ''' Writes one compact row: time followed by the formatted date, the reading formatted with
    ''' numformat at tab A, and the temperature at tab B. The temperature format is taken from
    ''' optics.statresults.method, not from a parameter, so it follows whatever method that shared
    ''' object holds when the row is drawn.
    ''' </summary>
    Function outputsingleresultcompact(ByVal time As String, ByVal vdate As String, ByVal selectedscale As String, ByVal reading As Single, ByVal numformat As Integer, ByVal temp As Single) As Boolean
		Dim tempstring As String

		''Data
		'cell 1 - datetime
		' Concat date and time
		pdfPage.Canvas.DrawText(time & " " & globals.config.datetime.datestrformat(vdate), fntNormal, Nothing, brushBlack, pageLeftMargin, currY)

		'cell 2 - reading
		tempstring = globals.formatreading(reading, numformat)
		pdfPage.Canvas.DrawText(tempstring, fntNormal, Nothing, brushBlack, pageTabAPos, currY)

		'cell 3 - temp
		pdfPage.Canvas.DrawText(temp.ToString(optics.statresults.method.resoltempstring), fntNormal, Nothing, brushBlack, pageTabBPos, currY)

		' Each call advances exactly one line, so consecutive rows stack directly under the
		' header.
		currY += pageLineSpacing
	End Function
#End Region

End Class
