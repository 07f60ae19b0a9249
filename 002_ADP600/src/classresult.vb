' Holds one measurement result: a list of individual readings in source, their averaged reading in
' average, the method used, and instrument, audit and signature fields. calcaverage rebuilds
' average and the statistics from source, and recalc first reprocesses every reading through the
' method before averaging. The same data leaves through printresult, outputresulttoserial, and
' output, which writes a column list and a matching value list for the results table.
' savetodatabase, loadfromdatabase and the clear and count methods each open that database
' themselves and close it again unless keepopen is set; clearfiltered relies on clearindividual
' leaving it open between deletes.
Partial Public Module modpolarimeter
    Partial Public Class classresult

        ''' <summary>
        ''' Row key in the results table; savetodatabase sets it to one more than the largest stored
        ''' i before the row is written.
        ''' </summary>
        Public i As Long
        ''' <summary>
        ''' Written as 0 by savetodatabase; clearfiltered can restrict deletion to rows whose
        ''' exported column is set.
        ''' </summary>
        Public exported As Byte                     'Added v2.0.12
        Public readtype As resultreadtypes
        ''' <summary>
        ''' Set to 1 by calcaverage; savetodatabase sets the module-level result's value to 2 after
        ''' an insert.
        ''' </summary>
        Public saved As Byte                        'v3.0.30
        Public peltierstatus As Byte
        ''' <summary>
        ''' lastzero and lastspan are refreshed by calcaverage from the calibration dates for the
        ''' method's wavelength, only for zero and span reads respectively.
        ''' </summary>
        Public lastzero As String
        Public lastspan As String
        Public software As String           'added for csv output consistency
        Public serialno As String           'added for csv output consistency
        Public scaleid As String            'added for csv output consistency
        Public tcid As String               'added for csv output consistency
        Public model As String           'added for csv output consistency
        Public location As String           'added for csv output consistency
        ''' <summary>
        ''' The three signature objects must already exist before copycontents runs, because their
        ''' contents are copied into them rather than replaced.
        ''' </summary>
        Public signaturesubmitter As classsignature         'added for csv output consistency
        Public signaturereviewer As classsignature          'added for csv output consistency
        Public signatureapprover As classsignature          'added for csv output consistency
        Public usertype As String           'added for csv output consistency
        Public method As classmethods.classmethod
        ''' <summary>
        ''' Rebuilt from scratch by every calcaverage call, so references to the old average object
        ''' are not updated.
        ''' </summary>
        Public average As classreading
        ''' <summary>
        ''' Individual readings behind the average; output stores at most the first ten of them.
        ''' </summary>
        Public source As List(Of classreading)
        ''' <summary>
        ''' Printer code 4 takes the IP address: a connection is opened first, nothing is printed if
        ''' that fails, and the connection is closed after the form feed; other codes skip straight
        ''' to printing.
        ''' </summary>
        Public Function printresult(ByRef printer As Byte, ByRef printeripaddress As Net.IPAddress) As Boolean
            Dim success As Boolean = True
            If printer = 4 Then
                success = openprinterconnection(printer, printeripaddress)
            End If
            If success Then
                print24columnheader(True, Me, printer)
                print24columndata(Me, printer)

                ' A Zebra printer gets nothing extra here; otherwise the spacing string is sent
                ' only when alwaysprintheader is set.
                If config.service.usezebraprinter <> 0 Then
                Else

                    If config.service.alwaysprintheader Then sendstringtoprinter("\r\n\r\n", printer)
                End If
                sendformfeedtoprinter(printer)
                If printer = 4 Then
                    closenetworkprinterconnection()
                End If
            Else
                success = False
            End If
            Return success
        End Function
        'had to break out calc average - v3.0.30
        Public Sub calcaverage(ByVal recalcmisc As Boolean, ByVal newtimestamp As Boolean, ByVal calcnumformat As Boolean)
            ' Six-slot arrays cover indices 0 to 5; temp and misc are summed per index and divided
            ' by the reading count. The old timestamp, date and number format are captured first
            ' because average is replaced below and the flags decide whether to reuse them.
            Dim temp(6) As Double
            Dim tempmisc(6) As Double
            Dim oldmisc(6) As Double
            Dim time As String = average.time
            Dim vDate As String = average.vdate
            Dim datenum As DateTime = average.datenum
            Dim numformat As Integer = average.numformat
            ' Scale equation codes for which misc slot 0 is summed as its formatted text instead
            ' of the raw value.
            Dim unitsnotsubtracttc() As Byte = {102, 107, 103, 105, 106}

            Dim i As Integer
            Dim j As Integer
            Dim sum As Double
            errors = ""
            ' Misc values are kept so they can be restored unchanged when recalcmisc is False.
            If Not (average Is Nothing) Then
                For i = 0 To 5
                    oldmisc(i) = average.misc(i)
                Next
            End If
            average = New classreading
            sum = 0
            For i = 0 To 5
                temp(i) = 0
                tempmisc(i) = 0
            Next
            For i = 0 To source.Count - 1
                ' Each reading is turned into text with its own display format and implicitly
                ' converted back to Double, so the sum uses rounded values; e.g. 12.3456 shown
                ' with two decimals contributes 12.35.
                sum += source.Item(i).reading.ToString(dformToStringFormat(source(i).numformat))
                For j = 0 To 5
                    ' Temperatures are rounded the same way, to the method's temperature
                    ' resolution, before summing.
                    temp(j) += source.Item(i).temp(j).ToString(method.resoltempstring)
                    If recalcmisc Then
                        ' This test uses the module-level result's method, not this instance's
                        ' method field.
                        If unitsnotsubtracttc.Contains(result.method.scaleequation) And j = 0 Then 'scale equation constants have been added to the settings on new load, going to undo the subtract here
                            tempmisc(j) += source(i).misc(0).ToString(dformToStringFormat(source(i).numformat))
                        Else
                            tempmisc(j) += source.Item(i).misc(j)
                        End If
                    End If
                Next
            Next
            ' Average reading is the plain mean: readings 10.00, 10.20 and 10.40 give 30.60 / 3 =
            ' 10.20.
            average.reading = sum / source.Count
            For j = 0 To 5
                average.temp(j) = temp(j) / source.Count
                If recalcmisc Then
                    average.misc(j) = tempmisc(j) / source.Count
                Else
                    average.misc(j) = oldmisc(j)
                End If
            Next
            ' calcdform picks a number format from the new average; otherwise the format captured
            ' before the rebuild is kept.
            If calcnumformat Then
                average.numformat = calcdform(method, average)
            Else
                average.numformat = numformat
            End If
            ' Optical density and equation code are taken from the current instrument and method
            ' state, not from the readings.
            average.od = pol.od
            average.equation = method.scaleequation
            ' A new timestamp uses the same date format string that recorddates parses with;
            ' otherwise the captured time, date and DateTime are put back.
            If newtimestamp Then
                Dim d As DateTime = Now
                average.time = d.Hour.ToString("00") & ":" & d.Minute.ToString("00") & ":" & d.Second.ToString("00")
                average.vdate = d.ToString(config.datetime.dateformatstring(0))

                average.datenum = d
            Else
                average.time = time
                average.vdate = vDate
                average.datenum = datenum
            End If
            saved = 1
            ' Only measurements are checked against the method limits; zero and span reads have
            ' their limit count and bounds cleared.
            If readtype = resultreadtypes.measurement Then
                optics.checklimits(average, method)
            Else
                average.limitcount = 0
                average.limlo = 0
                average.limhi = 0
                If readtype = resultreadtypes.zero Then
                    lastzero = optics.newcalib.returncalibwavelen(method.wavelength).current_zero_date_regional
                Else
                    lastspan = optics.newcalib.returncalibwavelen(method.wavelength).current_span_date_regional
                End If
            End If
            ' Statistics are built from Me after average is in place; output later writes the
            ' stddev of slots 0 and 1 as stddevread and stddevtemp.
            stats(0) = New classstat(Me, classstat.stat_paramters.reading)              'v3.0.30
            stats(1) = New classstat(Me, classstat.stat_paramters.tempprobe)          'v3.0.30
            stats(2) = New classstat(Me, classstat.stat_paramters.tempchamber)      'v3.0.30
            stats(3) = New classstat(Me, classstat.stat_paramters.angle)       'v3.0.30
            ' Phase is averaged separately from the workings of each reading, after the
            ' statistics.
            average.workings.phase = 0
            For i = 0 To source.Count - 1
                average.workings.phase += source(i).workings.phase         'v3.0.86
            Next
            average.workings.phase /= source.Count
        End Sub
        ''' <summary>
        ''' Deep copy: method, average and every reading become new objects, so later edits to
        ''' sourceresult do not reach this result.
        ''' </summary>
        Public Sub copycontents(ByVal sourceresult As classresult)
            i = sourceresult.i
            readtype = sourceresult.readtype
            saved = sourceresult.saved
            batch = sourceresult.batch
            user = sourceresult.user
            software = sourceresult.software
            lastzero = sourceresult.lastzero
            lastspan = sourceresult.lastspan
            serialno = sourceresult.serialno
            scaleid = sourceresult.scaleid
            tcid = sourceresult.tcid
            Dim j As Integer
            For j = 0 To UBound(eqconsts) - 1       'v3.0.122
                eqconsts(j) = sourceresult.eqconsts(j)
            Next
            method = New classmethods.classmethod
            ' Note the direction: the source method copies itself into the new target, unlike the
            ' reading copies below, which pull from their argument.
            sourceresult.method.copycontents(method)
            average = New classreading
            average.copycontents(sourceresult.average)
            source = New List(Of classreading)
            Dim tempsource As classreading
            For j = 0 To sourceresult.source.Count - 1
                tempsource = New classreading
                tempsource.copycontents(sourceresult.source(j))
                source.Add(tempsource)
            Next
            signaturesubmitter.copycontents(sourceresult.signaturesubmitter)    'sig - v2.0.19
            signaturereviewer.copycontents(sourceresult.signaturereviewer)    'sig - v2.0.19g
            signatureapprover.copycontents(sourceresult.signatureapprover)    'sig - v2.0.19g
        End Sub
        ''' <summary>
        ''' Works on the module-level result, not necessarily this instance: each reading's degree
        ''' and reading are recomputed with that result's method, then the average is rebuilt with
        ''' new misc values and number format but the original timestamp kept.
        ''' </summary>
        Public Sub recalc(ByVal readtype As readtypes)
            For Each individualread As classresult.classreading In result.source
                individualread.workings.calcdegree(result.method)
                individualread.calcreading(result.method, readtype)
            Next
            result.calcaverage(True, False, True)
        End Sub
        ''' <summary>
        ''' The columnsonly and dataonly branches must list the same fields in the same order,
        ''' because savetodatabase pairs them in one insert and loadfromdatabase uses the column
        ''' list to select the fields that fromstring parses.
        ''' </summary>
        Public Function output(ByVal outputmode As outputmodes, ByVal fulldata As Boolean, Optional ByVal includeindex As Boolean = True) As String
            Dim j As Byte
            output = ""
            ' Header text depends only on the flags, apart from the names that method and the
            ' signatures supply.
            If outputmode = outputmodes.columnsonly Then
                If includeindex Then output = "i,"
                output &= "reading,numformat,temp_0,temp_1,temp_2,temp_3,temp_4,od,datetime,time,date,batch,[user],exported,"
                If fulldata Then
                    output &= "peltierstatus,serialno,software,lastzero,lastspan,servicestatus,secreading,secnumformat,equation,"
                    'tc added - v3.0.7
                    output &= "model,location,usertype,stddevread,stddevtemp, misc_0,misc_1,misc_2,misc_3,misc_4,"
                    ' The method's own column list is split on commas and each name prefixed, e.g.
                    ' name becomes method_name, so it cannot clash with result columns.
                    Dim tempstring As String = method.output(classmethods.classmethod.outputmodes.columnsonly, True, False)
                    Dim sa As String() = tempstring.Split(",")  'sa for stringarray
                    For j = 0 To sa.Length - 1
                        sa(j) = "method_" & sa(j)
                    Next
                    tempstring = String.Join(",", sa)
                    output &= tempstring & ","
                    'v3.0.122
                    output &= "eqconsts_0,eqconsts_1,eqconsts_2,eqconsts_3,eqconsts_4,eqconsts_5,eqconsts_6,"
                    ' Ten fixed source slots of four columns each; Chr(48 + j) yields the digit
                    ' characters 0 to 9, giving sourcetime_0 through sourcedform_9.
                    For j = 0 To 9
                        output &= "sourcetime_" & Chr(48 + j) & ",sourceread_" & Chr(48 + j) & ",sourcetemp_" & Chr(48 + j) & ",sourcedform_" & Chr(48 + j) & ","
                    Next
                    output &= signaturesubmitter.output(outputmodes.columnsonly, "submitter") & ","    'v2.0.19
                    output &= signaturereviewer.output(outputmodes.columnsonly, "reviewer") & ","
                    output &= signatureapprover.output(outputmodes.columnsonly, "approver") & ","
                    output &= "readtype"
                Else
                    output &= "method_name,method_scale,method_tc,method_resoltemp,method_wavelength,method_tubelength,method_scans"
                End If
            ElseIf outputmode = outputmodes.dataonly Then
                ' Text values are wrapped in single quotes; only batch, user and the method name,
                ' scale and tc pass through SQL.formatstring.
                If includeindex Then output = i.ToString & ","
                output = output & average.reading.ToString & ","
                output = output & average.numformat.ToString & ","
                For j = 0 To 4
                    output = output & average.temp(j).ToString & ","
                Next
                output = output & average.od.ToString & ","
                ' datenum is stored as the DateTime's default text, alongside the separate time
                ' and date strings.
                output = output & "'" & average.datenum.ToString & "',"
                output = output & "'" & average.time & "',"
                output = output & "'" & average.vdate & "',"
                output = output & "'" & SQL.formatstring(batch) & "',"
                output = output & "'" & SQL.formatstring(user) & "',"
                output = output & exported.ToString & ","

                If fulldata Then
                    output = output & peltierstatus.ToString & ","
                    output = output & "'" & serialno & "',"     'serial no added v2.0.12
                    output = output & "'" & software & "',"     'software revision added - v2.0.19
                    output = output & "'" & lastzero & "',"
                    output = output & "'" & lastspan & "',"
                    output = output & "'" & servicestatus & "'," 'v2.2.0
                    output = output & average.secreading.ToString & ","
                    output = output & average.secnumformat.ToString & ","
                    output = output & average.equation.ToString & ","
                    output = output & "'" & model & "',"
                    output = output & "'" & location & "',"
                    output = output & "'" & usertype & "',"

                    ' These two standard deviations come from the statistics built in calcaverage,
                    ' so that must have run first.
                    output = output & stats(0).stddev.ToString & ","
                    output = output & stats(1).stddev.ToString & ","

                    For j = 0 To 4
                        output = output & average.misc(j).ToString & ","
                    Next
                    output = output & method.output(classmethods.classmethod.outputmodes.dataonly, True, False) & ","

                    'v3.0.122
                    For j = 0 To 6
                        output = output & eqconsts(j).ToString & ","
                    Next

                    ' Readings past the tenth are dropped; missing slots are padded with four
                    ' zeros so the value count still matches the 40 source columns.
                    For j = 0 To 9
                        If j < source.Count Then
                            output = output & "'" & source(j).time & "',"
                            output = output & source(j).reading.ToString & ","
                            output = output & source(j).temp(0).ToString & ","
                            output = output & source(j).numformat.ToString & ","
                        Else
                            output &= "0,"
                            output &= "0,"
                            output &= "0,"
                            output &= "0,"
                        End If
                    Next
                    'sig added after s_s added - v2.0.21
                    output = output & signaturesubmitter.output(outputmodes.dataonly, "") & ","        'should really change the outputmodes so that will always give the date which is what we need for that part of the table (sig)
                    output = output & signaturereviewer.output(outputmodes.dataonly, "") & ","        'v2.0.19g
                    output = output & signatureapprover.output(outputmodes.dataonly, "")        'v2.0.19g
                    ' The last field has no trailing comma, matching the header, which ends with
                    ' readtype.
                    output = output & "," & CByte(readtype).ToString    'note everything saved as an override - should just be the average type save, don't save standards or zeros!
                Else
                    ' The short form stores seven method fields, quoted, matching the seven
                    ' method_ header names.
                    output = output & "'" & SQL.formatstring(method.name) & "',"
                    output = output & "'" & SQL.formatstring(method.scale) & "',"
                    output = output & "'" & SQL.formatstring(method.tc) & "',"
                    'additioncal fields added for reading stats - v3.0.7    'no method number
                    output = output & "'" & method.resoltemp.ToString & "',"
                    output = output & "'" & method.wavelength.ToString & "',"
                    output = output & "'" & method.tubelength.ToString & "',"
                    output = output & "'" & method.scans.ToString & "'"
                End If
            End If
        End Function
        ''' <summary>
        ''' One value per line in a fixed order, so a receiver reads fields by position; adding or
        ''' moving a line shifts every later field.
        ''' </summary>
        Public Function outputresulttoserial() As String
            Dim i As Byte
            ' E6 is scientific notation with six decimals, e.g. 12.5 is sent as 1.250000E+001.
            outputresulttoserial = average.reading.ToString("E6") & vbNewLine
            outputresulttoserial &= average.numformat.ToString & vbNewLine
            outputresulttoserial &= average.od.ToString("0.0") & vbNewLine
            outputresulttoserial &= method.tubelength.ToString("E6") & vbNewLine
            outputresulttoserial &= "-" & vbNewLine     'equation type goes here
            ' Six equation constants come from the average reading, not from this result's
            ' eqconsts array used by output.
            For i = 0 To 5
                outputresulttoserial &= average.eqconsts(i).ToString("0.0") & vbNewLine
            Next
            outputresulttoserial &= "0" & vbNewLine         'conv here should be read from the scale or returned as zero perhaps
            ' Only temperature slots 0 to 3 are sent, formatted to the method's temperature
            ' resolution.
            For i = 0 To 3
                outputresulttoserial &= average.temp(i).ToString(method.resoltempstring) & vbNewLine
            Next
            outputresulttoserial &= method.wavelength.ToString & vbNewLine
            For i = 0 To 4
                outputresulttoserial &= average.misc(i).ToString("E6") & vbNewLine
            Next
            outputresulttoserial &= batch & vbNewLine
            outputresulttoserial &= user & vbNewLine
            outputresulttoserial &= average.time & vbNewLine
            outputresulttoserial &= config.datetime.datestrformat(average.vdate) & vbNewLine
            outputresulttoserial &= method.name & vbNewLine
            outputresulttoserial &= method.scale & vbNewLine
            outputresulttoserial &= method.tc & vbNewLine
            outputresulttoserial &= average.limitcount.ToString & vbNewLine
            outputresulttoserial &= average.limlo.ToString & vbNewLine
            outputresulttoserial &= average.limhi.ToString & vbNewLine
        End Function
        ''' <summary>
        ''' Appends this result as a new row and returns False if opening, reading the largest index
        ''' or inserting fails; the database is closed at the end in every case.
        ''' </summary>
        Public Function savetodatabase() As Boolean
            Dim tempstr As String = ""
            savetodatabase = SQL.DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "DATABASE_PASSWORD_PLACEHOLDER")
            ' An empty text result means the table has no rows, so indexing starts at 0; a stored
            ' maximum of 41 gives i = 42.
            If savetodatabase Then savetodatabase = SQL.Get_Text_Generic("max(i)", "results", "", tempstr)
            If savetodatabase Then
                If tempstr <> "" Then
                    i = CLng(tempstr) + 1
                Else
                    i = 0
                End If
                exported = 0                    'sets the default state as not exported
                ' Model and location are stamped before output is built so they are written into
                ' the row.
                model = instrument.model            'v3.0.7
                location = config.glp.instrlocation      'v3.0.7
                savetodatabase = SQL.Add_To_Table("results", output(outputmodes.columnsonly, True), output(outputmodes.dataonly, True))
                result.saved = 2
            End If
            SQL.DB_Open(False, "", "")
        End Function
        ''' <summary>
        ''' Deletes the row with the given key; keepopen defaults to True so repeated calls inside
        ''' clearfiltered do not reopen the database.
        ''' </summary>
        Public Function clearindividual(ByVal i As Integer, Optional ByVal keepopen As Boolean = True) As Boolean
            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "DATABASE_PASSWORD_PLACEHOLDER")
            clearindividual = SQL.Delete("results", "i=" & i.ToString)
            If keepopen = False Then SQL.DB_Open(False, "", "")
        End Function
        ''' <summary>
        ''' Deletes every row of the results table.
        ''' </summary>
        Public Function clearall() As Boolean
            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "DATABASE_PASSWORD_PLACEHOLDER")
            SQL.Delete_All("results")
            SQL.DB_Open(False, "", "")
        End Function
        ''' <summary>
        ''' Deletes each record matching the filter one at a time with a progress display, and
        ''' returns False if any delete fails or the log entry throws.
        ''' </summary>
        Public Function clearfiltered(ByRef picprogress As PictureBox, ByRef picboxIcon As PictureBox, Optional ByVal filteroptions As classconfig.classlogoptions.classfilteroptions = Nothing) As Boolean
            Dim success As Boolean = True
            Dim abort As Boolean = False
            Dim index As Integer = 0
            Dim where As String = ""
            Dim returndata As String = ""
            Dim lastindex As Long = 0
            If filteroptions Is Nothing Then filteroptions = New classconfig.classlogoptions.classfilteroptions
            ' The caller's exported setting is saved and restored before returning, because the
            ' cfr protection level overrides it to delete only exported records.
            Dim temp As classconfig.classlogoptions.classfilteroptions.binaryoption = filteroptions.exported       ';essentially restores the situation to the way it was when we enetered this sub - v3.0.45
            If users.protectionlevel = classusers.protectionlevels.cfr Then
                filteroptions.exported = classconfig.classlogoptions.classfilteroptions.binaryoption.yes
            End If
            ' The number of matching records is fixed here and bounds the loop, so it runs exactly
            ' that many rounds.
            Dim recordcount As Long = result.count(filteroptions, False)
            If recordcount > 0 Then

                picprogress.Visible = True
                drawprogress(picprogress, picboxIcon, lang.names(120), lang.names(130), "")
                SQL.DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "DATABASE_PASSWORD_PLACEHOLDER")
                ' lastindex is a cursor: oldest first starts below any key and takes min(i),
                ' newest first starts above any key and takes max(i).
                If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                    lastindex = -1
                Else
                    lastindex = Long.MaxValue
                End If
                Dim j As Integer = 0
                ' Each round takes the extreme key still matching and deletes it; with matches 3,
                ' 7 and 9 oldest first, the rounds find 3 with i >= -1, 7 with i >= 0 and 9 with i
                ' >= 1.
                Do While j < recordcount And Not abort
                    drawprogress(picprogress, picboxIcon, lang.names(120), lang.names(418), (j + 1).ToString & lang.names(88) & recordcount.ToString)
                    ' The filter condition is bracketed so the added key bound is ANDed with the
                    ' whole filter.
                    where = result.wheretext(filteroptions)
                    If where <> "" Then where = "(" & where & ") and "
                    If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                        where = where & "(i >= " & lastindex.ToString & ")"
                        SQL.Get_Text_Generic("min(i)", "results", where, returndata)
                    Else
                        where = where & "(i <= " & lastindex.ToString & ")"
                        SQL.Get_Text_Generic("max(i)", "results", where, returndata)
                    End If
                    index = Convert.ToInt32(returndata)
                    ' After the first failed delete no further deletes are tried, but the loop
                    ' still runs its remaining rounds.
                    If success Then
                        success = result.clearindividual(index, True)
                    End If
                    j += 1
                    If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                        lastindex += 1
                    Else
                        lastindex -= 1
                    End If
                Loop
                SQL.DB_Open(False, "", "")
                Try
                    ' abort is only set here, so it reflects a failure to write the log entry, not
                    ' a failed delete.
                    syslog.add(classsyslog.types.resultdeleted, "Exported items cleared from result log.")
                Catch ex As Exception
                    abort = True
                End Try
                SQL.DB_Open(False, "", "")
                If abort Or success = False Then
                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(282), "", 9, False, False, False, False, False, True)
                    success = False
                End If
                picprogress.Visible = False
            End If
            filteroptions.exported = temp
            Return success
        End Function
        ''' <summary>
        ''' Returns the distinct stored dates as strings in the current date format, sorted by
        ''' actual date rather than by text.
        ''' </summary>
        Public Function recorddates(ByVal newestfirst As Boolean) As String()
            Dim returnedarray(1, 2000) As String
            Dim index As Integer = 0
            Dim success As Boolean
            Dim datearray() As String
            Dim dates() As DateTime
            Dim i As Integer
            Dim numberofrows As Integer = 0
            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "DATABASE_PASSWORD_PLACEHOLDER")
            ' The buffer holds up to 2000 rows in its second dimension; each date comes back in
            ' column 0.
            success = SQL.Get_Table("results", returnedarray, index, numberofrows, "", "DISTINCT date", "")
            SQL.DB_Open(False, "", "")
            ' At most 366 dates are kept, taken in the order the query returns them, before
            ' sorting.
            If numberofrows > 366 Then numberofrows = 366
            ReDim datearray(numberofrows - 1)
            ReDim dates(numberofrows - 1)

            For i = 0 To numberofrows - 1
                ' Dates are parsed with the same format string used when a result is timestamped,
                ' using the current culture, which is the culture the dates were written with.
                dates(i) = DateTime.ParseExact(returnedarray(0, i), config.datetime.dateformatstring(0), Globalization.CultureInfo.CurrentCulture)
            Next
            ' Sorting DateTime values gives true chronological order; reversing gives newest
            ' first.
            Array.Sort(dates)
            If newestfirst Then Array.Reverse(dates)
            For i = 0 To numberofrows - 1
                datearray(i) = dates(i).ToString(config.datetime.currentdateformat)
            Next
            Return datearray
        End Function
        ''+++
        ''Initializes a classreadings and a classmethod if they are currently empty
        ''Opens the database
        ''Gets the result in string format
        ''Converts string format result to actual result
        ''Keep database open or closes it at the end
        Public Function loadfromdatabase(ByVal i As Long, ByVal fulldata As Boolean, Optional ByVal keepopen As Boolean = False) As Boolean
            Dim success As Integer
            Dim currentline As String = ""

            If average Is Nothing Then average = New classreading
            If method Is Nothing Then method = New classmethods.classmethod
            success = SQL.DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "DATABASE_PASSWORD_PLACEHOLDER")

            ' The select list is the same column list that output writes, so the returned
            ' tab-separated fields arrive in the order fromstring expects.
            If success Then success = SQL.Get_Text_Generic(output(outputmodes.columnsonly, fulldata), "results", "i=" & i.ToString, currentline)
            If success Then
                Dim fromdatabaseresult() As String = currentline.Split(vbTab)
                fromstring(fromdatabaseresult, fulldata)
                ' Limits are recalculated only for a full load, since the short form has no method
                ' limit fields.
                If fulldata Then average.calclimits(method)
            End If
            If keepopen = False Then SQL.DB_Open(False, "", "")
            loadfromdatabase = success
        End Function
        Public Sub closedatabase()
            SQL.DB_Open(False, "", "")
        End Sub
        ''' <summary>
        ''' Counts rows in the results table, optionally filtered by user, date or both; with no
        ''' filters every row is counted.
        ''' </summary>
        Public Function noofsavedresults(Optional ByVal keepopen As Boolean = False, Optional ByVal filterdate As String = "", Optional ByVal filterusername As String = "") As Long
            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "DATABASE_PASSWORD_PLACEHOLDER")
            Dim wherechoice As String = ""
            ' Single quotes inside the filter values are doubled so they stay inside the quoted
            ' SQL literals.
            If filterusername <> "" And filterdate <> "" Then
                wherechoice = "[user]='" & filterusername.Replace("'", "''") & "' and date='" & filterdate.Replace("'", "''") & "'"
            ElseIf filterusername <> "" Then
                wherechoice = "[user]='" & filterusername.Replace("'", "''") & "'"
            ElseIf filterdate <> "" Then
                wherechoice = wherechoice & " date='" & filterdate.Replace("'", "''") & "'"
            End If
            noofsavedresults = SQL.Count("results", "i", wherechoice)
            If keepopen = False Then SQL.DB_Open(False, "", "")
        End Function

        'Fairly redundent - used to convert to string for the printer.  Currently out of print24columndata.  v3.0.30
        Public Sub tostringarray(ByRef stringarray() As String, ByVal includeod As Boolean)
            ' The caller's array needs seven slots, or eight with the od column, because the
            ' method text goes in the slot after the last filled column.
            Dim nextcolumn As Integer = 6
            stringarray(0) = config.datetime.datestrformat(average.vdate)
            stringarray(1) = average.time
            stringarray(2) = batch
            stringarray(3) = user
            stringarray(4) = formatreading(average.reading, average.numformat)  'reading with scale limits applied for od readings - v3.0.7
            stringarray(5) = average.temp(0).ToString(method.resoltempstring)
            ' Including od shifts the method text from slot 6 to slot 7.
            If includeod Then
                stringarray(6) = average.od.ToString("0.0")
                nextcolumn = 7
            End If
            ' With methods in use the method name is shown; otherwise scale, tc and wavelength are
            ' joined with single spaces.
            If methods.usemethods Then
                stringarray(nextcolumn) = method.name
            Else
                stringarray(nextcolumn) = method.scale & " " & method.tc & " " & method.wavelength.ToString
            End If
        End Sub
    End Class
End Module
