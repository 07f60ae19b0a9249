' Rebuilds a saved result from an array of fields in fixed positions, writes it as CSV for LIMS
' export, warns when the saved-result store nears capacity and widens text columns in the results
' database. Nested classsignature holds one sign-off record for the submitter, reviewer or
' approver. It renders that record as SQL column and value lists or as CSV text, or writes it into
' the matching results row. Nested classreading holds one measurement, copies itself field by
' field, and turns the raw degree value in its workings into the final reading using the selected
' method's scale equation. Several members use shared module state instead of this instance:
' limitfailed, capacitywarnings and calcreading touch modpolarimeter.result, and limitfailed and
' calcreading consult the globally selected method. The scan columns in outputcsv read the source
' list that the full layout of fromstring builds.
Imports Microsoft.WindowsCE.Forms

Partial Module modpolarimeter

    Partial Public Class classresult

        ''' <summary>
        ''' Fills this result from one record already split into fields by position. Fields 0 to 14
        ''' are shared by both layouts. When fulldata is False, fields 15 to 21 hold only a method
        ''' summary; otherwise fields 15 to 131 are read in the order below. Most fields go through
        ''' Convert calls that throw on malformed text, so one bad field ends the load partway and
        ''' leaves the earlier fields assigned.
        ''' </summary>
        Public Sub fromstring(ByRef stringarray() As String, ByVal fulldata As Boolean)
            ' These containers are created only when missing, so a reused instance keeps its
            ' objects and has their fields overwritten rather than replaced.
            If average Is Nothing Then average = New classreading
            If method Is Nothing Then method = New classmethods.classmethod

            ' Four stat slots are ensured, though only slots 0 and 1 receive values in the full
            ' layout.
            For i As Integer = 0 To 3
                If stats(i) Is Nothing Then stats(i) = New classstat
            Next

            ' Me is needed because the loop variables in this method are also named i and would
            ' otherwise shadow the field.
            Me.i = Convert.ToInt64(stringarray(0))
            ' Only the average reading has a fallback: unparsable text becomes 999999.0 instead of
            ' aborting the load.
            Try
                average.reading = Convert.ToSingle(stringarray(1))
            Catch ex As Exception
                average.reading = 999999.0
            End Try
            average.numformat = Convert.ToInt16(stringarray(2))
            ' Fields 3 to 7 fill temp(0) to temp(4); temp(5) keeps whatever it held.
            For i As Integer = 0 To 4
                average.temp(i) = Convert.ToSingle(stringarray(3 + i))
            Next
            average.od = Convert.ToSingle(stringarray(8))
            average.datenum = Convert.ToDateTime(stringarray(9))
            average.time = stringarray(10)
            average.vdate = stringarray(11)
            batch = stringarray(12)
            user = stringarray(13)
            exported = CByte(stringarray(14))

            ' From index 15 on, the two layouts disagree: full records carry instrument details
            ' there, while short records carry a compact method description. The flag must
            ' therefore match the layout of stringarray.
            If fulldata Then
                peltierstatus = Convert.ToByte(stringarray(15))
                serialno = stringarray(16)
                software = stringarray(17)
                lastzero = stringarray(18)
                lastspan = stringarray(19)
                servicestatus = stringarray(20)
                average.secreading = Convert.ToDouble(stringarray(21))
                average.secnumformat = Convert.ToByte(stringarray(22))
                ' The text is parsed as a signed byte and then narrowed with CByte, which throws
                ' for a negative value.
                average.equation = CByte(Convert.ToSByte(stringarray(23)))
                model = stringarray(24)
                location = stringarray(25)
                usertype = stringarray(26)

                'stats
                stats(0).stddev = Convert.ToSingle(stringarray(27))
                ' Only two standard deviations are stored; slots 2 and 3 are left as they were.
                stats(1).stddev = Convert.ToSingle(stringarray(28))

                'misc added here
                For i As Integer = 0 To 4
                    Try
                        average.misc(i) = Convert.ToDouble(stringarray(29 + i))
                    Catch ex As Exception
                    End Try
                Next

                'method next!
                method.name = stringarray(34)
                ' Fields 34 to 43 carry the method identity and stability settings.
                ' method.stability must already exist, because it is not created here.
                method.active = Convert.ToByte(stringarray(35))
                method.scale = stringarray(36)
                method.tc = stringarray(37)
                method.settemp = Convert.ToSingle(stringarray(38))
                method.resol = Convert.ToByte(stringarray(39))
                method.stability.mode = Convert.ToByte(stringarray(40))
                method.stability.parameter = Convert.ToByte(stringarray(41))
                method.stability.value = Convert.ToSingle(stringarray(42))
                method.stability.noof = Convert.ToInt16(stringarray(43))

                'now limits
                method.limits.items.Clear()
                ' There are three limit slots of three fields each, starting at 44 (44-46, 47-49,
                ' 50-52). Unset slots are skipped, so the list keeps only set limits.
                For i As Integer = 0 To 2
                    ' A new item is built for each slot, so each added limit is a separate object.
                    ' For an unset slot, the lower and upper fields are never parsed.
                    Dim Fred As New classmethods.classmethod.classlimits.classlimititem
                    Fred.parameter = Convert.ToByte(stringarray(44 + (i * 3)))
                    If Fred.parameter <> classmethods.classmethod.classlimits.parameters.notset Then
                        Fred.lower = Convert.ToSingle(stringarray(45 + (i * 3)))
                        Fred.upper = Convert.ToSingle(stringarray(46 + (i * 3)))
                        method.limits.items.Add(Fred)
                    End If
                Next

                'equation constants
                For i As Integer = 0 To 5
                    ' Fields 53 to 58 are parsed as Double and narrowed to Single. A field that
                    ' fails to parse leaves that method constant unchanged instead of stopping the
                    ' load.
                    Try
                        method.eqconsts(i) = CSng(Convert.ToDouble(stringarray(53 + i)))
                    Catch ex As Exception
                    End Try
                Next
                ' Fields 59 to 68 follow. method.scans, assigned from field 68, bounds the source
                ' loop further down, so it must be set before that loop runs.
                method.secmode = Convert.ToByte(stringarray(59))
                method.secscale = stringarray(60)
                method.sectc = stringarray(61)
                method.secresol = Convert.ToByte(stringarray(62))
                method.resoltemp = Convert.ToByte(stringarray(63))
                method.multi = Convert.ToSingle(stringarray(64))
                method.tubelength = Convert.ToSingle(stringarray(65))
                method.range = Convert.ToInt16(stringarray(66))
                method.wavelength = Convert.ToInt16(stringarray(67))
                method.scans = Convert.ToInt16(stringarray(68))

                'result constants (gram volts)
                For i As Integer = 0 To 5
                    Try
                        ' These are the result's own constants, fields 69 to 74, kept as Double.
                        ' Bad text is skipped here just as it is for the method constants.
                        eqconsts(i) = Convert.ToDouble(stringarray(69 + i))
                    Catch ex As Exception
                    End Try
                Next

                'source readings (u to n)
                If source Is Nothing Then source = New List(Of classreading)
                ' Clearing stops a reused instance from appending to readings left over from an
                ' earlier load.
                source.Clear()
                For i As Integer = 0 To 9
                    ' Each scan has a fixed slot of four fields from 76 on: time, reading,
                    ' temperature and number format. With scans = 3, only fields 76 to 87 are
                    ' read, yet the signatures still start at 116 because every slot keeps its
                    ' width. For example, scan 2 (i = 1) reads fields 80 to 83.
                    If i < method.scans Then 'if we want to read a reading then
                        Dim Alistair As New classreading
                        Alistair.time = stringarray(76 + (i * 4))
                        ' reading, temp(0) and numformat take the text directly and rely on Visual
                        ' Basic's implicit conversion to the field types.
                        Alistair.reading = stringarray(77 + (i * 4))
                        Alistair.temp(0) = stringarray(78 + (i * 4))
                        Alistair.numformat = stringarray(79 + (i * 4))
                        source.Add(Alistair)
                    End If
                Next
                'at last we have finished!!!!

                'signatures
                signaturesubmitter.name = stringarray(116)
                ' Each signature takes five fields (name, type, result, comment, date and time),
                ' starting at 116, 121 and 126. The three signature objects must already exist,
                ' since they are not created here.
                signaturesubmitter.type = stringarray(117)
                signaturesubmitter.result = Convert.ToByte(stringarray(118))
                signaturesubmitter.comment = stringarray(119)
                signaturesubmitter.datetime = Convert.ToDateTime(stringarray(120))
                signaturereviewer.name = stringarray(121)
                signaturereviewer.type = stringarray(122)
                signaturereviewer.result = Convert.ToByte(stringarray(123))
                signaturereviewer.comment = stringarray(124)
                signaturereviewer.datetime = Convert.ToDateTime(stringarray(125))
                signatureapprover.name = stringarray(126)
                signatureapprover.type = stringarray(127)
                signatureapprover.result = Convert.ToByte(stringarray(128))
                signatureapprover.comment = stringarray(129)
                signatureapprover.datetime = Convert.ToDateTime(stringarray(130))
                ' Field 131 is cast straight to resultreadtypes with no range check.
                readtype = CType(Convert.ToByte(stringarray(131)), resultreadtypes)

                'image
                method.loadpicture(False)
            Else 'got to the actual fast reading
                ' The short layout restores only these method fields. Other method settings,
                ' source readings, signatures and instrument details keep their previous values.
                method.name = stringarray(15)
                method.scale = stringarray(16)
                method.tc = stringarray(17)
                method.resoltemp = Convert.ToByte(stringarray(18))
                method.wavelength = Convert.ToInt16(stringarray(19))
                method.tubelength = CSng(stringarray(20))
                method.scans = Convert.ToInt16(stringarray(21))
            End If
        End Sub

        ''' <summary>
        ''' The parameter's own bit of limlo/limhi (reading 1, temperature 2, quality 4) is tested when
        ''' the selected method has a limit on that parameter. This checks the module-level result's
        ''' average and the globally selected method, not this instance. With an empty list the loop
        ''' does not run and the function returns False.
        ''' </summary>
        Public Function limitfailed(ByVal parameter As classmethods.classmethod.classlimits.parameters) As Boolean
            ' Every limit entry for the parameter is examined and the loop does not stop early, so
            ' duplicate entries give the same answer as a single one.
            limitfailed = False
            For i As Byte = 1 To methods.items(methods.selected).limits.items.Count
                If methods.items(methods.selected).limits.items(i - 1).parameter = parameter Then
                    If ((modpolarimeter.result.average.limlo And (1 << parameter)) <> 0) Or ((modpolarimeter.result.average.limhi And (1 << parameter)) <> 0) Then
                        limitfailed = True
                    End If
                End If
            Next
        End Function

        'this returns the result structure in CSV (either column headings or values
        Public Function outputcsv(ByVal header As Boolean, ByVal outputfields As Integer) As String
            ' Each field selected in outputfields appends either its column name or its value,
            ' plus a comma, in a fixed order. A header line and a value line built with the same
            ' mask therefore have matching columns. For example, with serialnumber and user set,
            ' the header is serialno,user once the trailing comma is stripped.
            Dim output As String = ""
            Dim temp As String = ""

            If (outputfields And globals.lims.serialnumber) <> 0 Then
                If header Then
                    output &= "serialno,"
                Else
                    output &= serialno & ","
                End If
            End If
            If (outputfields And globals.lims.model) <> 0 Then
                If header Then
                    output &= "model,"
                Else
                    output &= model & ","
                End If
            End If
            If (outputfields And globals.lims.location) <> 0 Then
                If header Then
                    output &= "location,"
                Else
                    output &= location & ","
                End If
            End If
            If (outputfields And globals.lims.software) <> 0 Then
                If header Then
                    output &= "software,"
                Else
                    output &= software & ","
                End If
            End If
            If (outputfields And globals.lims.lastzero) <> 0 Then
                If header Then
                    output &= "lastzero,"
                Else
                    output &= lastzero & ","
                End If
            End If
            If (outputfields And globals.lims.lastspan) <> 0 Then
                If header Then
                    output &= "lastspan,"
                Else
                    output &= lastspan & ","
                End If
            End If
            If (outputfields And globals.lims.vdate) <> 0 Then
                If header Then
                    output &= "date,"
                Else
                    ' The date and time come from the average reading, not from fields of the
                    ' result itself.
                    output &= average.vdate & ","
                End If
            End If
            If (outputfields And globals.lims.time) <> 0 Then
                If header Then
                    output &= "time,"
                Else
                    output &= average.time & ","
                End If
            End If
            If (outputfields And globals.lims.batch) <> 0 Then
                If header Then
                    output &= "batch,"
                Else
                    output &= batch & ","
                End If
            End If
            If (outputfields And globals.lims.user) <> 0 Then
                If header Then
                    output &= "user,"
                Else
                    output &= user & ","
                End If
            End If
            If (outputfields And globals.lims.usertype) <> 0 Then
                If header Then
                    output &= "usertype,"
                Else
                    output &= usertype & ","
                End If
            End If
            If (outputfields And globals.lims.reading) <> 0 Then
                If header Then
                    output &= "reading,"
                Else
                    ' formatreading applies the average reading's own numformat to the value.
                    output &= globals.formatreading(average.reading, average.numformat) & ","
                End If
            End If
            If (outputfields And globals.lims.tempsample) <> 0 Then
                If header Then
                    output &= "temp,"
                Else
                    ' The temperature uses the method's temperature resolution format string.
                    output &= average.temp(0).ToString(method.resoltempstring) & ","
                End If
            End If
            If (outputfields And globals.lims.scalesitem) <> 0 Then
                If header Then
                    ' The method column appears only when methods are in use, in header and value
                    ' rows alike, so both rows keep the same column count.
                    If globals.methods.usemethods Then
                        output &= "method,"
                    End If
                    output &= "scale,tc,"
                Else
                    If globals.methods.usemethods Then
                        output &= method.name & ","
                    End If
                    ' Degree signs in the scale name become apostrophes in the value row only.
                    output &= method.scale.Replace("°", "'") & "," & method.tc & ","
                End If
            End If
            If (outputfields And globals.lims.limitpassfail) <> 0 Then
                If header Then
                    output &= "limits,"
                Else
                    'need method limits.items.count>0 to tell difference between no limits and limits
                    If method.limits.items.Count > 0 Then
                        ' Any set bit in limlo or limhi makes the sum nonzero, so one failed limit
                        ' is enough for fail. The count of method limits decides between giving a
                        ' verdict and writing none.
                        If (average.limlo + average.limhi) = 0 Then 'easy just test result flags
                            output &= "pass,"
                        Else
                            output &= "fail,"
                        End If
                    Else 'no limits
                        output &= "none,"
                    End If
                End If
            End If
            If (globals.config.record.limsoutputfields And globals.lims.scanreadings) <> 0 Then
                If header Then
                    For i As Integer = 0 To 9
                        output &= "scan" & (i + 1).ToString() & "_time,"
                        output &= "scan" & (i + 1).ToString() & "_reading,"
                        output &= "scan" & (i + 1).ToString() & "_temp,"
                    Next
                Else 'now list out the readings, does not necesarily mirror stats in this case an=1
                    ' There are always ten slots of three columns, 30 in all. Slots at or past
                    ' method.scans become three empty columns, so with scans = 2, slots 3 to 10
                    ' each add ,,, and rows line up across methods. source must hold at least
                    ' method.scans entries.
                    For i As Integer = 0 To 9
                        If i < method.scans Then 'if we want to read a reading then
                            temp = globals.formatreading(source(i).reading, source(i).numformat)
                            output &= source(i).time & ","
                            output &= temp & ","
                            output &= source(i).temp(0).ToString(method.resoltempstring) & ","
                        Else 'nothing there so don't bother
                            output &= ",,,"
                        End If
                    Next
                End If
            End If

            'submitter, reviewer, approver
            If (outputfields And globals.lims.submitter) <> 0 Then
                If header Then
                    ' The header gets a prefix for each role, for example submitresult,
                    ' submitname, submittype, submitcomment and submitdate. The value side also
                    ' yields five columns, including the unsigned case.
                    output &= signaturesubmitter.output(outputmodes.columnsonlycsv, "submit") & ","
                Else
                    output &= signaturesubmitter.output(outputmodes.dataonlycsv) & ","
                End If
            End If
            If (outputfields And globals.lims.reviewer) <> 0 Then
                If header Then
                    output &= signaturereviewer.output(outputmodes.columnsonlycsv, "review") & ","
                Else
                    output &= signaturereviewer.output(outputmodes.dataonlycsv) & ","
                End If
            End If
            If (outputfields And globals.lims.approver) <> 0 Then
                If header Then
                    output &= signatureapprover.output(outputmodes.columnsonlycsv, "approve") & ","
                Else
                    output &= signatureapprover.output(outputmodes.dataonlycsv) & ","
                End If
            End If

            'strip last comma
            If output <> "" Then
                ' Only the final comma is removed. With no bits selected, the empty string is
                ' returned unchanged.
                output = output.Substring(0, output.Length - 1)
            End If

            Return output
        End Function

        'checks number of saved results and warns user before memory full
        Public Function capacitywarnings(Optional ByRef nosaved As Long = 0) As Boolean
            ' The count comes from the module-level result, not this instance, and is handed back
            ' through nosaved even when no dialog appears.
            capacitywarnings = False
            nosaved = modpolarimeter.result.noofsavedresults(False, "", "")

            'if we don't have room for results display the memory full dialog
            If nosaved >= MAXSAVEDRESULTS Then
                ' The full check comes first, so a count at or above MAXSAVEDRESULTS shows only
                ' the full dialog and returns True whatever button is pressed.
                msgpopup.showdialog(lang.names(13), lang.dialogsnext(649, 4) & vbNewLine & vbNewLine & _
                                                lang.dialogsnext(642, 2), _
                                                lang.keyrefs(16), 9, False, False, False, False, False, True)
                syslog.add(classsyslog.types.Alert, "Saved Results full message displayed.")
                capacitywarnings = True
                'else we should warn people their memory is near full
            ElseIf nosaved >= WARNSAVEDRESULTS Then
                ' For the near-full dialog, any answer other than 1 makes the function return
                ' True. Below WARNSAVEDRESULTS, nothing is shown and False is returned.
                If msgpopup.showdialog(lang.names(13), lang.dialogsnext(654, 3) & vbNewLine & vbNewLine & _
                                                lang.dialogsnext(642, 2), _
                                                lang.keyrefs(16), 7, False, False, False, False, False, True) <> 1 Then
                    capacitywarnings = True
                End If
                syslog.add(classsyslog.types.Alert, "Saved Results approaching full message displayed.")
            End If
        End Function

        'updates the table changes if necessary
        Public Function updatedatabaseifrequired() As Boolean
            'just need results right now

            updatedatabaseifrequired = SQL.DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "DATABASE_PASSWORD")

            ' Each assignment keeps any earlier failure, so the function returns True only when
            ' the open and every width check succeed.
            updatedatabaseifrequired = updatedatabaseifrequired And SQL.Ensure_ColumnWidth("results", "location", 24)
            ' And does not short-circuit, so each later width check is still attempted after an
            ' earlier failure.
            updatedatabaseifrequired = updatedatabaseifrequired And SQL.Ensure_ColumnWidth("results", "usertype", 24)

            'v2.1.16 change signature columns from 20 to 24 to handle longer names
            updatedatabaseifrequired = updatedatabaseifrequired And SQL.Ensure_ColumnWidth("results", "submitter", 24)
            ' These names match the columns classsignature.save writes: the role name itself, then
            ' the role name with a type suffix. The result, comment and date columns are not
            ' widened.
            updatedatabaseifrequired = updatedatabaseifrequired And SQL.Ensure_ColumnWidth("results", "submittertype", 24)
            updatedatabaseifrequired = updatedatabaseifrequired And SQL.Ensure_ColumnWidth("results", "reviewer", 24)
            updatedatabaseifrequired = updatedatabaseifrequired And SQL.Ensure_ColumnWidth("results", "reviewertype", 24)
            updatedatabaseifrequired = updatedatabaseifrequired And SQL.Ensure_ColumnWidth("results", "approver", 24)
            updatedatabaseifrequired = updatedatabaseifrequired And SQL.Ensure_ColumnWidth("results", "approvertype", 24)

            ' The connection is closed whatever the outcome of the checks.
            SQL.DB_Open(False, "", "")
        End Function

        ''' <summary>
        ''' Holds one sign-off record. The same class serves the submitter, reviewer and approver
        ''' roles; the role is passed as a column prefix to output and save rather than stored in
        ''' the object.
        ''' </summary>
        Public Class classsignature
            Public name As String
            Public type As String
            Public result As signresult
            Public comment As String
            Public datetime As DateTime

            Public Sub New()
                clear()
            End Sub

            Public Sub clear()
                name = ""
                type = ""
                result = signresult.notsigned
                comment = ""
                ' Clearing stamps the current time, so an unsigned record still carries a valid
                ' DateTime for the date column.
                datetime = Now()
            End Sub

            'outputs either column names or values for signature
            Public Function output(ByVal outputmode As outputmodes, Optional ByVal objectname As String = "") As String
                ' Four modes are handled. columnsonly and dataonly give an SQL column list and a
                ' matching quoted value list, ordered name, type, result, comment, date, with the
                ' result as its byte number (pass gives 2). The CSV pair puts the result text
                ' first. Any other mode returns the empty string.
                output = ""

                If outputmode = outputmodes.columnsonly Then
                    output = objectname & "," & objectname & "type," & _
                             objectname & "result," & objectname & "comment," & _
                             objectname & "date"
                ElseIf outputmode = outputmodes.dataonly Then
                    output = "'" & SQL.FormatString(name) & "','" & SQL.FormatString(type) & "'," & _
                             CByte(result).ToString & ",'" & _
                             SQL.FormatString(comment) & "','" & _
                             SQL.FormatDateAsString(datetime) & "'"
                ElseIf outputmode = outputmodes.columnsonlycsv Then
                    output = objectname & "result," & _
                             objectname & "name," & _
                             objectname & "type," & _
                             objectname & "comment," & _
                             objectname & "date"
                ElseIf outputmode = outputmodes.dataonlycsv Then
                    ' An unsigned record gives the result text plus four empty columns, keeping
                    ' five columns like the header. Name and type are written as they are, while
                    ' the comment passes through SQL.FormatString.
                    If result = signresult.notsigned Then
                        output = resultstring() & ",,,,"
                    Else
                        output = resultstring() & "," & _
                                 name & "," & _
                                 type & "," & _
                                 SQL.FormatString(comment) & "," & _
                                 SQL.FormatDateAsString(datetime)
                    End If
                End If
            End Function

            'gives result as string
            Public Function resultstring(Optional ByVal inenglish As Boolean = False) As String
                ' With inenglish False, the text comes from the language tables, lower-cased. Any
                ' value other than pass or fail is reported as not signed.
                If result = signresult.pass Then
                    If inenglish Then
                        Return "pass"
                    Else
                        Return lang.keyrefs(50).ToLower
                    End If
                ElseIf result = signresult.fail Then
                    If inenglish Then
                        Return "fail"
                    Else
                        Return lang.keyrefs(51).ToLower
                    End If
                Else
                    If inenglish Then
                        Return "not signed"
                    Else
                        Return lang.values(181).ToLower
                    End If
                End If
            End Function

            'saves results to database
            Public Function save(ByVal objectname As String, ByVal i As Int64, ByVal keepopen As Boolean) As Boolean
                ' Updates the existing row whose i matches; it does not insert a row. The five
                ' column names come from objectname, so submitter gives submitter, submittertype,
                ' submitterresult, submittercomment and submitterdate. The result of the open call
                ' is ignored, and the return value is that of Edit_Table.
                save = False
                SQL.DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "DATABASE_PASSWORD")
                save = SQL.Edit_Table("results", _
                                        objectname & "='" & SQL.FormatString(name) & "'," & _
                                        objectname & "type='" & SQL.FormatString(type) & "'," & _
                                        objectname & "result=" & CByte(result).ToString & "," & _
                                        objectname & "comment='" & SQL.FormatString(comment) & "'," & _
                                        objectname & "date='" & SQL.FormatDateAsString(datetime) & "'", _
                                    "i=" & i.ToString)
                ' With keepopen True, several signatures can be saved over one connection, and the
                ' caller must close it afterwards.
                If keepopen = False Then SQL.DB_Open(False, "", "")
            End Function

            'copies the source contents into the destination
            Public Sub copycontents(ByVal sourcesignature As classsignature)
                ' Field-by-field copy. The enum and the DateTime are value types, so later changes
                ' to one signature's result or date do not reach the other.
                comment = sourcesignature.comment
                datetime = sourcesignature.datetime
                name = sourcesignature.name
                result = sourcesignature.result
                type = sourcesignature.type
            End Sub

            ''' <summary>
            ''' Stored as a byte, both in the result column and in fields 118, 123 and 128 of a full
            ''' record. 0 is the cleared state.
            ''' </summary>
            Public Enum signresult As Byte
                notsigned = 0
                fail = 1
                pass = 2
            End Enum
        End Class

        Partial Public Class classreading
            'this is the data they send to us
            Public workings As New classreading.classworkingdata
            Public time As String
            Public vdate As String
            Public datenum As DateTime
            Public reading As Double 'includes secondary temperature compensations etc
            Public numformat As Integer

            Public peltierstatus As Byte
            'multiple temps since result constants tubecal etc...
            Public temp(5) As Single
            Public od As Single
            'misc to be used for DFORM mapping etc... in multimachine
            Public misc(5) As Double
            ''' <summary>
            ''' Written by calcreading from the method's scale equation, and loaded from field 23 of
            ''' a full record.
            ''' </summary>
            Public equation As Byte 'equation used (stored in case we are allowiung multi machine changes on the fly

            ''' <summary>
            ''' limlo and limhi are bit masks with one bit per limit parameter. Any set bit in
            ''' either mask counts as a failure in limitfailed and in outputcsv.
            ''' </summary>
            Public limitcount As Byte = 0
            Public limlo As Byte = 0
            Public limhi As Byte = 0

            Public secreading As Double 'second reading used to do this temp compensation in gold mode
            Public secnumformat As Integer 'new!!! v2.2.0.2

            'result constants added into equation engine from v2.2.0.1
            Public eqconsts(6) As Single

            ''' <summary>
            ''' Like workings, this is created with the reading and filled in place by copycontents.
            ''' </summary>
            Public scandata As New modpolarimeter.classscandata

            Public Sub New()

            End Sub

            'New We pass result constants through into new tyoe object
            Public Sub New(ByVal _eqconsts() As Double)
                ' Copies every input element up to the upper bound of eqconsts. For example, a
                ' 6-element array (0 to 5) fills eqconsts(0) to (5). Extra input elements are not
                ' copied.
                For i As Integer = 0 To Math.Min(UBound(_eqconsts), UBound(eqconsts))
                    eqconsts(i) = _eqconsts(i)
                Next
            End Sub

            'new replace normal date
            Public Function rdate() As String
                ' The configured date format is applied to the stored vdate text on each call;
                ' vdate itself is not changed.
                Return (globals.config.datetime.datestrformat(vdate))
            End Function

            'returns numformat plus extra dp as required for export to LIMS (minimum is 2dp)
            Public Function numformatextradp() As Integer
                ' Bits 4 to 6 (mask 112) hold a count that is raised by one, while bits 0 to 3
                ' pass through. For numformat 35: (35 And 112) >> 4 = 2, plus 1 gives 3, shifted
                ' back gives 48, and Or (35 And 15) = 3 gives 51. A count of 7 becomes 8 and lands
                ' in bit 7, and any bits above 6 in numformat are dropped.
                Dim Freds As Byte = (numformat And 112) >> 4

                Freds += 1
                Freds <<= 4
                Return (numformat And 15) Or Freds
            End Function

            'returns if limits have been failed or not!!!
            Public Function limitfailed(ByVal parameter As classmethods.classmethod.classlimits.parameters) As Boolean
                ' Unlike classresult.limitfailed, this ignores the method's limit list and checks
                ' only this reading's own flags.
                limitfailed = False
                ' The mask is the parameter's own bit, as optics.checklimits and calclimits set it:
                ' reading 1, temperature 2, quality 4.
                If ((limlo And (1 << parameter)) <> 0) Or ((limhi And (1 << parameter)) <> 0) Then
                    limitfailed = True
                End If
            End Function

            'copy source contents into this reading
            Public Sub copycontents(ByRef source As classreading)
                ' Every field is copied. The nested workings and scandata copy through their own
                ' copycontents, and the arrays element by element, so this reading keeps its own
                ' nested objects.
                workings.copycontents(source.workings)
                time = source.time
                vdate = source.vdate
                datenum = source.datenum
                reading = source.reading
                numformat = source.numformat
                peltierstatus = source.peltierstatus
                For i As Integer = 0 To 5
                    temp(i) = source.temp(i)
                Next
                od = source.od
                For i As Integer = 0 To 5
                    misc(i) = source.misc(i)
                Next
                equation = source.equation
                limitcount = source.limitcount
                limlo = source.limlo
                limhi = source.limhi
                secreading = source.secreading
                secnumformat = source.secnumformat
                For i As Integer = 0 To 6
                    eqconsts(i) = source.eqconsts(i)
                Next
                scandata.copycontents(source.scandata)
            End Sub

            'new calculate the actual reading (substracted serum and equation vs concentration/units
            Public Sub calcreading(ByVal methodselected As classmethods.classmethod, ByVal readtype As readtypes)
                'polynomial coefficents fit for SG vs S for air at 1160 nm nominal 1000 nm central
                Dim cff() As Single = New Single() {-0.0003642283, -0.00000459123195, 0.0000000458638279, -0.00000000014258856}

                'Temperature calibration coefficents obtained over 15 to 36 deg C
                Dim SGSO() As Single = New Single() {384.588, 141.97, 12.6678, 51.7883, -37.3002, 998.203}

                Dim FormMap() As Integer = New Integer() {1, 1, 2, 2, 3, 3, 4, 0, 1, 1, 2, 2, 3, 3}
                ' FormN comes from the globally selected method, not from methodselected, and
                ' equals the numformat assigned at the end.
                Dim FormN As Integer

                'find index into equation for this reading
                FormN = globals.calcdform(globals.methods.items(globals.methods.selected), Me)

                'if the reading is a zero then see if it is density or not (if not rescale back to R for writing into H1
                If readtype = readtypes.zero Then

                    'if not scale equation then rescale to R
                    If methodselected.scaleequation = scales.equationtypes.rawdensity Or _
                                    methodselected.scaleequation = scales.equationtypes.rawpower Or _
                                    methodselected.scaleequation = scales.equationtypes.rawconcentration Or _
                                    methodselected.scaleequation = scales.equationtypes.rawpurity Or _
                                    methodselected.scaleequation = scales.equationtypes.rawconc_interferents Or _
                                    methodselected.scaleequation = scales.equationtypes.rawpurity_ils Then
                        ' For zero readings, these raw equation types keep the plain degree value,
                        ' rawrotation multiplies it by the A-to-Z factor, and every other type is
                        ' rescaled through its scale. No equation constants are used in this
                        ' branch.
                        reading = workings.degree
                    ElseIf methodselected.scaleequation = scales.equationtypes.rawrotation Then
                        reading = workings.degree * AtoZ(methodselected.wavelength)
                    Else
                        reading = optics.rescaleri(workings.degree, globals.scales.findindex(methodselected.scale, True))
                    End If

                    'else normal readings
                Else

                    If methodselected.scaleequation = scales.equationtypes.rawdensity Then

                        ' Assigning the formatted string to the Double misc(0) rounds the degree
                        ' to the decimal places of FormN. The reading below still uses the
                        ' unrounded degree.
                        misc(0) = workings.degree.ToString(globals.dformToStringFormat(FormN))
                        If methodselected.tubelength <> 0 And eqconsts(3) <> 0 Then 'avoid division by zero
                            ' For example, degree 2.0, eqconsts(3) = 20 and tube length 2 give 2 /
                            ' (0.2 × 2) = 5. A zero tube length or constant gives the 9999999
                            ' marker instead.
                            reading = (workings.degree / ((eqconsts(3) / 100) * methodselected.tubelength))
                        Else
                            reading = 9999999
                        End If

                    ElseIf methodselected.scaleequation = scales.equationtypes.rawpower Then
                        misc(0) = workings.degree.ToString(globals.dformToStringFormat(FormN))
                        If methodselected.tubelength <> 0 And eqconsts(3) <> 0 Then 'avoid division by zero
                            ' This is the rawdensity formula with an extra (100 − eqconsts(4)) /
                            ' 100 factor. With eqconsts(4) = 10 and the same degree 2.0, constant
                            ' 20 and length 2, the result is 2 / (0.2 × 0.9 × 2) ≈ 5.56.
                            reading = (workings.degree / ((eqconsts(3) / 100) * ((100 - eqconsts(4)) / 100) * methodselected.tubelength))
                        Else
                            reading = 9999999
                        End If

                    ElseIf methodselected.scaleequation = scales.equationtypes.rawconcentration Then
                        misc(0) = workings.degree.ToString(globals.dformToStringFormat(FormN))
                        If methodselected.tubelength <> 0 And eqconsts(2) <> 0 Then 'avoid division by zero
                            ' eqconsts(2) is used directly, with no percentage scaling: degree
                            ' 2.0, constant 0.5 and length 2 give 2.0.
                            reading = (workings.degree / (eqconsts(2) * methodselected.tubelength))
                        Else
                            reading = 9999999
                        End If

                    ElseIf methodselected.scaleequation = scales.equationtypes.rawpurity Then
                        ' purityequ selects among three purity calculations. Values 1 and 2 start
                        ' from the rescaled scale reading, and any other value uses the
                        ' temperature polynomial below.
                        If globals.config.service.purityequ = 1 Then
                            'most recent equation
                            misc(0) = optics.rescaleri(workings.degree, globals.scales.findindex(methodselected.scale, True)) 'undo normalisation of temperature etc...
                            ' This branch keeps misc(0) for reference and takes eqconsts(0) as a
                            ' percentage of eqconsts(3); for example, 12 and 15 give 80.
                            reading = (eqconsts(0) / eqconsts(3)) * 100
                        ElseIf globals.config.service.purityequ = 2 Then
                            'this returns percentage purty given density to the nearest %
                            misc(0) = optics.rescaleri(workings.degree, globals.scales.findindex(methodselected.scale, True)) 'undo normalisation of temperature etc...
                            ' The lookup factor depends on eqconsts(3) and scales the rescaled
                            ' reading. The reading is then misc(5) as a percentage of eqconsts(3),
                            ' or 0 when that constant is zero.
                            misc(5) = optics.sapurityfactorlookup(CSng(eqconsts(3))) * misc(0)
                            If eqconsts(3) <> 0 Then
                                reading = (misc(5) / eqconsts(3)) * 100
                            Else
                                reading = 0.0
                            End If
                        Else
                            'oldest equation
                            Dim z43 As Double
                            Dim t As Single
                            Dim z As Single
                            Dim x As Single
                            Dim P50 As Single
                            Dim i As Integer

                            ' z43 is the third constant of the method's scale entry.
                            z43 = globals.scales.items(globals.scales.findindex(methodselected.scale, True)).consts(2)

                            t = eqconsts(3)
                            ' z is eqconsts(3) divided by 100, so 20 gives 0.2.
                            z = t / 100

                            'use Horners method to evaluate the temperature polynomial
                            i = 0
                            x = z
                            ' The loop adds explicit powers, P50 = SGSO(5) + SGSO(0)z + SGSO(1)z^2
                            ' + SGSO(2)z^3 + SGSO(3)z^4 + SGSO(4)z^5. Its body runs four times (i
                            ' = 1 to 4) before the Loop While test stops it.
                            P50 = SGSO(5) + SGSO(0) * x
                            Do
                                i += 1
                                x *= z
                                P50 += SGSO(i) * x
                            Loop While (i <> 4)

                            misc(4) = P50
                            ' The rotation is multiplied by the A-to-Z factor for the method's
                            ' wavelength and by 2 / tubelength, so a tube length of 1 doubles it.
                            misc(0) = workings.degree * AtoZ(methodselected.wavelength) * (2 / methodselected.tubelength)
                            If misc(4) <> 0 Then
                                ' misc(1) keeps the same ratio divided by 100, so the reading
                                ' equals misc(1) × 100 / eqconsts(3).
                                misc(1) = ((misc(0) * z43) / misc(4)) / 100 'and divide by 100
                                reading = (misc(0) * z43) / (misc(4) * eqconsts(3))
                            Else
                                reading = 9999999
                            End If
                        End If
                    ElseIf methodselected.scaleequation = scales.equationtypes.rawconc_interferents Then
                        misc(0) = workings.degree.ToString(globals.dformToStringFormat(FormN)) 'substractedS but fixed to correct dp
                        If methodselected.tubelength <> 0 And eqconsts(3) <> 0 Then 'avoid division by zero
                            ' Here the rounded misc(0) is used, so the decimal places from FormN
                            ' affect this result. It is divided by tube length and eqconsts(3),
                            ' scaled by 158.874, taken from 10.57, divided by 13.71 and turned
                            ' into a percentage.
                            reading = (10.57 - misc(0) / methodselected.tubelength / eqconsts(3) * 158.874) / 13.71 * 100 'identical to LIMS at reference temperature of 20degC
                        Else
                            reading = 9999999
                        End If
                    ElseIf methodselected.scaleequation = scales.equationtypes.rawpurity_ils Then
                        misc(0) = workings.degree.ToString(globals.dformToStringFormat(FormN)) 'substractedS but fixed to correct dp
                        ' Constants 2, 4 and 5 are copied from the method into this reading before
                        ' use, overwriting the reading's values; constant 3 stays the reading's
                        ' own.
                        eqconsts(2) = methodselected.eqconsts(2)
                        eqconsts(4) = methodselected.eqconsts(4)
                        eqconsts(5) = methodselected.eqconsts(5)
                        If eqconsts(3) <> 0 And (eqconsts(4) - eqconsts(5)) <> 0 Then 'avoid division by zero
                            ' For example, misc(0) = 10, eqconsts(2) = 2, eqconsts(3) = 4,
                            ' eqconsts(4) = 1 and eqconsts(5) = 6 give ((20 / 4) − 1) / (1 − 6) ×
                            ' 100 = −80.
                            reading = (((misc(0) * eqconsts(2)) / eqconsts(3) - eqconsts(4)) / (eqconsts(4) - eqconsts(5))) * 100
                        Else
                            reading = 9999999
                        End If
                    ElseIf methodselected.scaleequation = scales.equationtypes.rawrotation Then
                        reading = workings.degree * AtoZ(methodselected.wavelength)
                    Else 'all other scales just update directly from read in constants in scales file
                        ' Scales without a raw equation use the scale's own constants through
                        ' rescaleri, the same treatment their zero readings get.
                        reading = optics.rescaleri(workings.degree, globals.scales.findindex(methodselected.scale, True))
                    End If
                End If

                'update service based on overdue notifications
                If globals.maintenance.serviceinspection.overdue Then
                    ' This changes the module-level result: when the inspection is overdue,
                    ' servicestatus joins the two daysuntilnextdue values with a comma, and
                    ' otherwise it is -,-. It runs for zero and normal readings alike.
                    modpolarimeter.result.servicestatus = globals.maintenance.serviceinspection.daysuntilnextdue(True) & "," & globals.maintenance.serviceinspection.daysuntilnextdue(False)
                Else
                    modpolarimeter.result.servicestatus = "-,-"
                End If

                ' numformat is assigned only after the equation, but it holds the same value as
                ' FormN, which the misc(0) rounding used.
                numformat = globals.calcdform(globals.methods.items(globals.methods.selected), Me)
                ' These shared fields come from the instrument state and workings, so every call
                ' refreshes them, zero readings included.
                od = pol.od

                temp(0) = workings.tempdegc(0) 'sample temp
                temp(1) = workings.tempdegc(1) 'reserve sample temp

                ' The equation enum is stored as its byte value.
                equation = methodselected.scaleequation

                datenum = workings.datenum
                time = workings.time
                vdate = workings.vdate
            End Sub

            'A-Z calculation here
            Private Function AtoZ(ByVal intWavelength As Integer) As Single
                '//************************************************************************************
                '//  This function calculates A to Z values for specific wavelengths.
                '//************************************************************************************
                Dim C0, C2, C4, E4, lamda As Double
                Dim DenCDN, DenCDL As Double
                Dim CDN As Double

                'new GOLD scale implementation
                Dim parallaxwave As Double = digipol.filters.wavelensingle(intWavelength)

                '//  A
                '//    Polynomial CoEfficients for Filter Transmission Adjustment
                C0 = -0.075047659
                C2 = 3.588221904585
                C4 = 0.0519461783
                E4 = -0.006515194377

                '//  Calc. of Coeffcient 'Compensation to Air by Filter Transmission'
                lamda = parallaxwave / 1000
                ' The returned factor reduces to 100 × (C0 + C2λ^2 + C4λ^4 + E4λ^6) / 40.777,
                ' where λ is the filter's wavelength value divided by 1000. For a value of 589, λ
                ' = 0.589, the polynomial is about 1.1758 and the factor about 2.88.
                DenCDN = 1 / (C0 + C2 * (lamda ^ 2) + C4 * (lamda ^ 4) + E4 * (lamda ^ 6))
                CDN = 40.777
                DenCDL = DenCDN * CDN

                AtoZ = 100 / DenCDL

            End Function

        End Class

    End Class

End Module
