' Holds the stored-result record of the polarimeter and its database and export routines. The
' constructors capture instrument, calibration and method details when a result is created.
' wheretext turns filter options into an SQL WHERE clause, and count, exporttocsv and
' markasexported all use it against the results database. exporttocsv and markasexported step
' through the matching rows one id at a time by asking for the next minimum or maximum id beyond a
' moving bound. outputxml and clear work on the module-level result object and the currently
' selected method rather than on this instance.
Imports System.Xml

Partial Public Module modpolarimeter

    Partial Public Class classresult
        ''' <summary>
        ''' A single dash is the placeholder shown when no batch was given, and clear restores it.
        ''' </summary>
        Public batch As String = "-"
        Public user As String = "-" 'User name
        Public loggedinuser As String = "" 'User logged in at time of result
        ''' <summary>
        ''' New Double(6) makes seven elements, indexes 0 to 6, and the constructor copies the
        ''' caller's constants into them.
        ''' </summary>
        Public eqconsts() As Double = New Double(6) {} 'Instrument constants and sensitivities for the selected equation
        Public errors As String = ""
        Public detectionparamters As String = ""
        ''' <summary>
        ''' Holds two comma-separated parts, both "-" until they are set.
        ''' </summary>
        Public servicestatus As String = "-,-"
        ''' <summary>
        ''' Declared with five slots, indexes 0 to 4, but the constructor only creates objects for
        ''' indexes 0 to 3.
        ''' </summary>
        Public stats(4) As classstat

        ''' <summary>
        ''' Builds a result for a new measurement from the method it was measured with and the
        ''' equation constants in force.
        ''' </summary>
        Public Sub New(ByVal sourcemethod As classmethods.classmethod, ByVal _eqconsts() As Double, Optional ByVal _batch As String = "-", Optional ByVal _user As String = "-")
            software = instrument.software(True)
            serialno = instrument.serialno
            ' The zero and span dates come from the calibration for the wavelength of the
            ' currently selected method, not from sourcemethod, so the two should match when this
            ' is called.
            lastzero = optics.newcalib.returncalibwavelen(methods.items(methods.selected).wavelength).current_zero_date_regional
            lastspan = optics.newcalib.returncalibwavelen(methods.items(methods.selected).wavelength).current_span_date_regional
            average = New classreading
            ' A fresh classmethod is filled from sourcemethod through copycontents rather than
            ' keeping the caller's reference.
            method = New classmethods.classmethod
            methods.copycontents(sourcemethod, method)
            source = New List(Of classreading)
            stats(0) = New classstat
            stats(1) = New classstat
            stats(2) = New classstat
            stats(3) = New classstat
            batch = _batch
            user = _user
            ' Copies up to the upper bound of _eqconsts. An array longer than seven elements
            ' overruns eqconsts and throws, and a shorter one leaves the remaining constants at
            ' zero.
            For i As Integer = 0 To UBound(_eqconsts)
                eqconsts(i) = _eqconsts(i)
            Next
            signaturesubmitter = New classsignature
            signaturereviewer = New classsignature
            signatureapprover = New classsignature
        End Sub

        ''' <summary>
        ''' Lighter constructor used when a result is to be filled from elsewhere. It sets only the
        ''' software, serial number and the three signature objects, and leaves the reading, method,
        ''' source list and stats unassigned.
        ''' </summary>
        Public Sub New()
            software = instrument.software(True)
            serialno = instrument.serialno
            signaturesubmitter = New classsignature
            signaturereviewer = New classsignature
            signatureapprover = New classsignature
        End Sub

        ''' <summary>
        ''' Writes every result row matching filteroptions to a CSV file at path &amp; outputfile,
        ''' showing progress in picprogress. It returns True when every row was loaded and written,
        ''' and also when no rows match, since then nothing is attempted.
        ''' </summary>
        Public Function exporttocsv(ByRef picprogress As PictureBox, ByRef picboxIcon As PictureBox, ByVal outputfile As String, ByVal path As String, Optional ByVal filteroptions As classconfig.classlogoptions.classfilteroptions = Nothing) As Boolean
            Dim csvline As String = ""
            Dim success As Boolean = True
            Dim dbopenfail As Boolean = False
            Dim reader As System.IO.StreamWriter = Nothing
            Dim n As Long = 0
            Dim nselected As Long
            Dim whence As String = ""
            Dim writeline As String
            Dim temp As String = ""
            ' A scratch result used to build the header, build the filter text, and load each
            ' database row in turn before it is formatted as a CSV line.
            Dim rlog As New classresult
            Dim directory As System.IO.DirectoryInfo
            Dim i As Integer

            If filteroptions Is Nothing Then
                filteroptions = New classconfig.classlogoptions.classfilteroptions
            End If
            ' count opens the results database if needed and closes it again, so the database is
            ' reopened below before the rows are read.
            nselected = result.count(filteroptions)
            If nselected > 0 Then
                picprogress.Visible = True
                drawprogress(picprogress, picboxIcon, lang.names(120), lang.names(130))
                'Check if folder exists, and if it doesnt then create it
                directory = New System.IO.DirectoryInfo(path)
                ' A failed folder creation marks the export as failed, but the file open is still
                ' attempted and decides whether any rows are written.
                If directory.Exists = False Then
                    Try
                        directory.Create()
                    Catch ex As Exception
                        success = False
                    End Try
                End If
                'Open file
                If dbopenfail = False Then
                    ' n is the cursor bound on the id column i. It starts below every id for
                    ' oldest-first and above every id for newest-first, so the first query returns
                    ' the first row in the chosen order.
                    DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "<results-db-password>")
                    If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                        n = -1
                    Else
                        n = Long.MaxValue
                    End If
                    'Open file
                    Try
                        ' path and outputfile are joined with no separator added, so path has to
                        ' end with one for the file to land inside the folder.
                        reader = New System.IO.StreamWriter(path & outputfile)
                    Catch ex As Exception
                        dbopenfail = True
                    End Try
                End If
                'Output heading
                If dbopenfail = False Then
                    Try
                        ' The header line puts an "index" column first, followed by the heading
                        ' row that outputcsv produces when its first argument is True.
                        reader.WriteLine("index," & rlog.outputcsv(True, Int32.MaxValue))
                    Catch ex As Exception
                        dbopenfail = True
                    End Try
                End If
                i = 0
                ' Runs once per matching row counted earlier, and stops early as soon as a file
                ' write fails.
                While i < nselected And dbopenfail = False
                    drawprogress(picprogress, picboxIcon, lang.names(120), lang.names(303) & lang.names(13), (i + 1).ToString & lang.names(88) & nselected.ToString)
                    ' The user's filter is wrapped in parentheses so that adding the cursor
                    ' condition with "and" cannot change how its own ANDed terms group.
                    writeline = rlog.wheretext(filteroptions)
                    If writeline <> "" Then
                        writeline = "(" & writeline & ") and "
                    End If
                    If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                        writeline = writeline & "(i >= " & n.ToString & ")"
                        ' Asks for the smallest matching id at or after n; the answer comes back
                        ' as text in temp. For example, with matching ids 3, 7 and 9, n runs -1,
                        ' 4, 8 and the rows found are 3, 7 and 9.
                        Get_Text_Generic("min(i)", "results", writeline, temp)
                    Else
                        writeline = writeline & "(i <= " & n.ToString & ")"
                        ' Newest-first mirror of the oldest-first query. With ids 3, 7 and 9, n
                        ' runs MaxValue, 8, 6 and the rows found are 9, 7 and 3.
                        Get_Text_Generic("max(i)", "results", writeline, temp)
                    End If
                    n = Convert.ToInt64(temp)
                    ' A row that fails to load still takes a line, written as "error", so the
                    ' export carries on and the function ends up returning False.
                    If rlog.loadfromdatabase(n, True, True) = True Then
                        ' Each data line starts with the zero-based position of the row in the
                        ' export, not its database id.
                        csvline = i.ToString & "," & rlog.outputcsv(False, Int32.MaxValue)
                    Else
                        csvline = "error"
                        success = False
                    End If
                    Try
                        reader.WriteLine(csvline)
                    Catch ex As Exception
                        dbopenfail = True
                        success = False
                    End Try
                    i += 1
                    ' Moving one past the id just handled makes the next min or max query return
                    ' the following row instead of the same one.
                    If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                        n += 1
                    Else
                        n -= 1
                    End If
                End While
                DB_Open(False)
                Try
                    reader.Close()
                Catch ex As Exception
                    dbopenfail = True
                End Try
                DB_Open(False)
                ' Any failure to open, write or close the file shows one error dialog and makes
                ' the function return False.
                If dbopenfail = True Then
                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(282), "", 9, False, False, False, False, False, True)
                    success = False
                End If
                picprogress.Visible = False
            End If
            Return success
        End Function

        ''' <summary>
        ''' Sets the exported column to 1 for each result matching filteroptions and returns whether
        ''' the database opened. It walks the rows with the same id cursor as exporttocsv.
        ''' </summary>
        Public Function markasexported(ByRef picprogress As PictureBox, ByRef picboxIcon As PictureBox, ByVal filteroptions As classconfig.classlogoptions.classfilteroptions) As Boolean
            Dim whence As String = ""
            Dim success As Boolean = True
            Dim temp As String = ""
            Dim j As Long = 0
            Dim i As Integer = 0
            Dim n As Long = 0
            Dim nselected As Long 'Number of seleced results
            nselected = count(filteroptions)

            If nselected > 0 Then
                'Mark each result
                success = DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "<results-db-password>")
                If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                    n = -1
                Else
                    n = Long.MaxValue
                End If
                picprogress.Visible = True
                While j < nselected And success = True
                    drawprogress(picprogress, picboxIcon, lang.names(120), lang.dialogs(681), (j + 1).ToString & lang.names(88) & nselected.ToString)
                    'Get next result in the database
                    whence = result.wheretext(filteroptions)
                    If whence <> "" Then
                        whence = "(" & whence & ") and "
                    End If
                    If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                        whence = whence & "(i >= " & n.ToString & ")"
                        Get_Text_Generic("min(i)", "results", whence, temp)
                    Else
                        whence = whence & "(i <= " & n.ToString & ")"
                        Get_Text_Generic("max(i)", "results", whence, temp)
                    End If
                    n = Convert.ToInt64(temp)
                    ' Marks only the single row whose id was just found.
                    Set_Text_Generic("exported", "results", "i=" & n.ToString, 1)
                    j += 1
                    If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                        n += 1
                    Else
                        n -= 1
                    End If
                End While
                DB_Open(False)
                If success = True Then
                    syslog.add(classsyslog.types.Debug, "Exported results marked as exported.")
                End If
                picprogress.Visible = False
            End If
            Return success
        End Function

        ''' <summary>
        ''' Builds the text of an SQL WHERE clause from filteroptions, with every active condition
        ''' wrapped in parentheses and joined by AND. It returns an empty string when nothing
        ''' filters, and callers test for that before adding their own terms.
        ''' </summary>
        Public Function wheretext(Optional ByVal filteroptions As classconfig.classlogoptions.classfilteroptions = Nothing) As String
            Dim haveenddate As Boolean, havestartdate As Boolean
            Dim whence As String = ""
            Dim success As Boolean = True

            If filteroptions Is Nothing Then
                filteroptions = New classconfig.classlogoptions.classfilteroptions
            End If

            'Set up filter
            'Date filtering
            havestartdate = False
            haveenddate = False
            ' A date counts as a filter only when it is set and not earlier than the cutoff in the
            ' code, so the default Date value is ignored.
            If filteroptions.startdate <> Nothing Then
                If filteroptions.startdate >= #1/1/1900# Then
                    havestartdate = True
                End If
            End If
            If filteroptions.enddate <> Nothing Then
                If filteroptions.enddate >= #1/1/1900# Then
                    haveenddate = True
                End If
            End If
            If havestartdate = True And haveenddate = True Then
                ' The end date is made inclusive by comparing strictly against the day after it.
                ' For an end date D, the clause reads datetime < 'D+1', which keeps every time on
                ' D.
                whence = whence & "(datetime>'" & filteroptions.startdate.ToString("yyyy-MM-dd") & "' AND datetime<'" & filteroptions.enddate.AddDays(1).ToString("yyyy-MM-dd") & "')"
            ElseIf havestartdate = True Then
                whence = whence & "(datetime>'" & filteroptions.startdate.ToString("yyyy-MM-dd") & "')"
            ElseIf haveenddate = True Then
                whence = whence & "(datetime<'" & filteroptions.enddate.AddDays(1).ToString("yyyy-MM-dd") & "')"
            End If
            'User filtering
            If filteroptions.user <> Nothing AndAlso filteroptions.user <> "" Then
                If whence <> "" Then
                    whence = whence & " AND "
                End If
                ' Single quotes in the user name are doubled so the value stays one SQL string
                ' literal; batch and method below do the same.
                whence = whence & "([user]='" & filteroptions.user.Replace("'", "''") & "')"
            End If
            'Batch filtering
            If filteroptions.batch <> Nothing AndAlso filteroptions.batch <> "" Then
                If whence <> "" Then
                    whence = whence & " AND "
                End If
                whence = whence & "(batch='" & filteroptions.batch.Replace("'", "''") & "')"
            End If
            'exported filtering
            If filteroptions.exported <> classconfig.classlogoptions.classfilteroptions.binaryoption.all Then
                ' Any option value above zero is written as one less than itself, so an option
                ' value of 2 produces "(exported=1)". A value of zero adds nothing.
                If filteroptions.exported > 0 Then
                    If whence <> "" Then
                        whence = whence & " AND "
                    End If
                    whence = whence & "(exported=" & filteroptions.exported - 1 & ")"
                End If
            End If
            If filteroptions.comment <> classconfig.classlogoptions.classfilteroptions.binaryoption.all Then
                ' The comment filter tests for an empty or non-empty comment string; any value
                ' other than all, yes or no adds nothing.
                If filteroptions.comment = classconfig.classlogoptions.classfilteroptions.binaryoption.yes Then
                    If whence <> "" Then
                        whence = whence & " AND "
                    End If
                    whence = whence & "(comment<>'')"
                ElseIf filteroptions.comment = classconfig.classlogoptions.classfilteroptions.binaryoption.no Then
                    If whence <> "" Then
                        whence = whence & " AND "
                    End If
                    whence = whence & "(comment='')"
                End If
            End If
            'method
            If filteroptions.method <> Nothing AndAlso filteroptions.method <> "" Then
                If whence <> "" Then
                    whence = whence & " AND "
                End If
                whence = whence & "(method_name='" & filteroptions.method.Replace("'", "''") & "')"
            End If
            'appover
            If filteroptions.signedapprover <> classconfig.classlogoptions.classfilteroptions.binaryoption.all Then
                ' A signer filter of yes requires a result code above zero and no requires zero;
                ' the reviewer and submitter filters below follow the same pattern.
                If filteroptions.signedapprover = classconfig.classlogoptions.classfilteroptions.binaryoption.yes Then
                    If whence <> "" Then
                        whence = whence & " AND "
                    End If
                    whence = whence & "(approverresult>0)"
                ElseIf filteroptions.signedapprover = classconfig.classlogoptions.classfilteroptions.binaryoption.no Then
                    If whence <> "" Then
                        whence = whence & " AND "
                    End If
                    whence = whence & "(approverresult=0)"
                End If
            End If
            'revieworr
            If filteroptions.signedreviewer <> classconfig.classlogoptions.classfilteroptions.binaryoption.all Then
                If filteroptions.signedreviewer = classconfig.classlogoptions.classfilteroptions.binaryoption.yes Then
                    If whence <> "" Then
                        whence = whence & " AND "
                    End If
                    whence = whence & "(reviewerresult>0)"
                ElseIf filteroptions.signedreviewer = classconfig.classlogoptions.classfilteroptions.binaryoption.no Then
                    If whence <> "" Then
                        whence = whence & " AND "
                    End If
                    whence = whence & "(reviewerresult=0)"
                End If
            End If
            'submitter
            If filteroptions.signedsubmitter <> classconfig.classlogoptions.classfilteroptions.binaryoption.all Then
                If filteroptions.signedsubmitter = classconfig.classlogoptions.classfilteroptions.binaryoption.yes Then
                    If whence <> "" Then
                        whence = whence & " AND "
                    End If
                    whence = whence & "(submitterresult>0)"
                ElseIf filteroptions.signedsubmitter = classconfig.classlogoptions.classfilteroptions.binaryoption.no Then
                    If whence <> "" Then
                        whence = whence & " AND "
                    End If
                    whence = whence & "(submitterresult=0)"
                End If
            End If
            Return whence 'The where statement to insert into a sql query
        End Function

        ''' <summary>
        ''' Returns how many rows of the results table match filteroptions. leaveopen keeps the
        ''' connection open afterwards for a caller that will query again.
        ''' </summary>
        Public Function count(Optional ByVal filteroptions As classconfig.classlogoptions.classfilteroptions = Nothing, Optional ByVal leaveopen As Boolean = False) As Long
            ' An already open connection to the results file is reused. Any other state closes
            ' whatever is open and opens the results database.
            If SQL_Database_Filename = "\SDMemory\ADP600\Databases\results.sdf" And SQL_Connection.State = ConnectionState.Open Then
            Else
                DB_Open(False)
                DB_Open(True, "\SDMemory\ADP600\Databases\results.sdf", "<results-db-password>")
            End If
            Dim rcount As Long
            If filteroptions Is Nothing Then
                filteroptions = New classconfig.classlogoptions.classfilteroptions
            End If
            rcount = SQL.Count("results", "i", wheretext(filteroptions))
            If leaveopen = False Then
                DB_Open(False)
            End If
            Return rcount
        End Function

        ''' <summary>
        ''' Builds the LIMS XML document for the module-level result, including only the sections
        ''' whose bits are set in config.record.limsoutputfields, and returns it as a string. Method
        ''' details come from methods.selectedmethod, so the selected method has to be the one the
        ''' result was measured with.
        ''' </summary>
        Public Function outputxml() As String
            ' The average reading is formatted with the result's own number format. The same
            ' variable is later reused for each source scan once the average has been written.
            Dim average As String = formatreading(result.average.reading, result.average.numformat)
            Dim xd As New XmlDocument
            Dim node As XmlNode
            Dim i As Integer
            Dim child, child2 As XmlNode

            Dim xmldec As XmlDeclaration = xd.CreateXmlDeclaration("1.0", "US-ASCII", "yes")
            xd.AppendChild(xmldec)
            child = xd.CreateElement("result")
            xd.AppendChild(child)

            'Insrument info
            If config.record.limsoutputfields And 30 Then
                node = createXMLNewNode(xd, child, "instrument")
                If config.record.limsoutputfields And &H2 Then
                    createXMLInnerTextNode(xd, node, "model", formatstringforXML(result.model))
                End If
                If config.record.limsoutputfields And &H4 Then
                    createXMLInnerTextNode(xd, node, "serialno", formatstringforXML(result.serialno))
                End If
                If config.record.limsoutputfields And &H8 Then
                    createXMLInnerTextNode(xd, node, "location", formatstringforXML(result.location))
                End If
                If config.record.limsoutputfields And &H10 Then
                    createXMLInnerTextNode(xd, node, "software", formatstringforXML(result.software))
                End If
            End If
            'Calibration
            If config.record.limsoutputfields And &H60 Then
                child2 = createXMLNewNode(xd, child, "calibration")
                If config.record.limsoutputfields And &H20 Then
                    node = createXMLNewNode(xd, child2, "lastzero")
                    createXMLInnerTextNode(xd, node, "value", result.lastzero)
                    createXMLInnerTextNode(xd, node, "format", config.datetime.currentdateformat.ToLower & " HH:mm:ss")
                End If
                If config.record.limsoutputfields And &H40 Then
                    node = createXMLNewNode(xd, child2, "lastspan")
                    createXMLInnerTextNode(xd, node, "value", result.lastspan)
                    createXMLInnerTextNode(xd, node, "format", config.datetime.currentdateformat.ToLower & " HH:mm:ss")
                End If
            End If
            If config.record.limsoutputfields And &H8000 Then
                child2 = createXMLNewNode(xd, child, "method")
                createXMLInnerTextNode(xd, child2, "name", formatstringforXML(methods.selectedmethod.name))
                node = createXMLNewNode(xd, child2, "scales")
                createXMLInnerTextNode(xd, node, "fullscale", formatstringforXML(methods.selectedmethod.scale))
                createXMLInnerTextNode(xd, node, "shortscale", formatstringforXML(scales.returnid(methods.selectedmethod().scale)))
                ' Secondary scale and temperature compensation entries appear only when the method
                ' has a secondary mode.
                If methods.selectedmethod.secmode > 0 Then
                    createXMLInnerTextNode(xd, node, "secondfull", formatstringforXML(methods.selectedmethod().secscale))
                    createXMLInnerTextNode(xd, node, "secondshort", formatstringforXML(scales.returnid(methods.selectedmethod().secscale)))
                End If
                node = createXMLNewNode(xd, child2, "tempcomps")
                createXMLInnerTextNode(xd, node, "fulltc", formatstringforXML(methods.selectedmethod().tc))
                createXMLInnerTextNode(xd, node, "shorttc", formatstringforXML(tcs.returnid(methods.selectedmethod().tc)))
                If methods.selectedmethod.secmode > 0 Then
                    createXMLInnerTextNode(xd, node, "secondfull", formatstringforXML(methods.selectedmethod().sectc))
                    createXMLInnerTextNode(xd, node, "secondshort", formatstringforXML(tcs.returnid(methods.selectedmethod().sectc)))
                End If
                ' Methods named zero and span carry no set temperature in the output.
                If methods.selectedmethod().name <> "zero" And methods.selectedmethod().name <> "span" Then
                    node = createXMLNewNode(xd, child2, "settemp")
                    createXMLInnerTextNode(xd, node, "value", methods.selectedmethod().settemp.ToString("0.0"))
                    createXMLInnerTextNode(xd, node, "scale", "'C")
                End If
                node = createXMLNewNode(xd, child2, "stability")
                createXMLInnerTextNode(xd, node, "mode", lang.values(41 + methods.selectedmethod().stability.mode))
                ' Stability mode 1 writes a time in seconds, modes 2 and above write a tolerance
                ' and reading count, and any other mode writes only the mode name.
                If methods.selectedmethod().stability.mode = 1 Then
                    createXMLInnerTextNode(xd, node, "seconds", methods.selectedmethod().stability.value.ToString)
                ElseIf methods.selectedmethod().stability.mode >= 2 Then
                    createXMLInnerTextNode(xd, node, "tolerance", methods.selectedmethod().stability.value.ToString)
                    createXMLInnerTextNode(xd, node, "readings", methods.selectedmethod().stability.noof.ToString)
                End If
                ' Writes limit1 always, limit2 only when there are at least two limits, and limit3
                ' only when there are exactly three.
                If methods.selectedmethod().limits.items.Count > 0 Then
                    Dim node2 As XmlNode
                    node2 = createXMLNewNode(xd, child2, "limits")
                    node = createXMLNewNode(xd, node2, "limit1")
                    createXMLInnerTextNode(xd, node, "parameter", lang.values(36 + methods.selectedmethod().limits.items(0).parameter))
                    createXMLInnerTextNode(xd, node, "lower", methods.selectedmethod().limits.items(0).lower.ToString)
                    createXMLInnerTextNode(xd, node, "upper", methods.selectedmethod().limits.items(0).upper.ToString)
                    If methods.selectedmethod().limits.items.Count > 1 Then
                        node = createXMLNewNode(xd, node2, "limit2")
                        createXMLInnerTextNode(xd, node, "parameter", lang.values(36 + methods.selectedmethod().limits.items(1).parameter))
                        createXMLInnerTextNode(xd, node, "lower", methods.selectedmethod().limits.items(1).lower.ToString)
                        createXMLInnerTextNode(xd, node, "upper", methods.selectedmethod().limits.items(1).upper.ToString)
                    End If
                    If methods.selectedmethod().limits.items.Count = 3 Then
                        node = createXMLNewNode(xd, node2, "limit3")
                        createXMLInnerTextNode(xd, node, "parameter", lang.values(36 + methods.selectedmethod().limits.items(2).parameter))
                        createXMLInnerTextNode(xd, node, "lower", methods.selectedmethod().limits.items(2).lower.ToString)
                        createXMLInnerTextNode(xd, node, "upper", methods.selectedmethod().limits.items(2).upper.ToString)
                    End If
                End If
            End If
            If config.record.limsoutputfields And &H3FD80 Then
                child2 = createXMLNewNode(xd, child, "final")
                If config.record.limsoutputfields And &H80 Then
                    node = createXMLNewNode(xd, child2, "date")
                    createXMLInnerTextNode(xd, node, "value", result.average.vdate)
                    createXMLInnerTextNode(xd, node, "format", config.datetime.currentdateformat.ToLower)
                End If
                If config.record.limsoutputfields And &H100 Then
                    node = createXMLNewNode(xd, child2, "time")
                    createXMLInnerTextNode(xd, node, "value", result.average.time)
                    createXMLInnerTextNode(xd, node, "format", "HH:mm:ss")
                End If
                ' &H1C00 combines the batch, operator and user-type bits, so the traceability node
                ' is created only when at least one of them will be written.
                If config.record.limsoutputfields And &H1C00 Then
                    node = createXMLNewNode(xd, child2, "traceabilty")
                    If config.record.limsoutputfields And &H400 Then
                        createXMLInnerTextNode(xd, node, "batch", formatstringforXML(result.batch))
                    End If
                    If config.record.limsoutputfields And &H800 Then
                        createXMLInnerTextNode(xd, node, "operator", formatstringforXML(result.user))
                    End If
                    If config.record.limsoutputfields And &H1000 Then
                        createXMLInnerTextNode(xd, node, "usertype", formatstringforXML(result.usertype))
                    End If
                End If
                If config.record.limsoutputfields And &H2000 Then
                    node = createXMLNewNode(xd, child2, "reading")
                    createXMLInnerTextNode(xd, node, "value", average)
                    If methods.selectedmethod.secmode > 0 Then
                        createXMLInnerTextNode(xd, node, "secondary", formatreading(result.average.secreading, result.average.secnumformat))
                    End If
                End If
                If config.record.limsoutputfields And &H4000 Then
                    Dim node2 As XmlNode
                    node2 = createXMLNewNode(xd, child2, "temperatures")
                    node = createXMLNewNode(xd, node2, "probe")
                    createXMLInnerTextNode(xd, node, "value", result.average.temp(0).ToString(result.method.resoltempstring))
                    createXMLInnerTextNode(xd, node, "scale", "'C")
                End If
                If config.record.limsoutputfields And &H10000 Then
                    If methods.selectedmethod().limits.items.Count > 0 Then
                        node = createXMLNewNode(xd, child2, "limit")
                        Dim Limitvalue As String = "pass"
                        ' Reports "fail" when the average has any limit count above zero, and
                        ' "pass" otherwise.
                        If result.average.limitcount > 0 Then
                            Limitvalue = "fail"
                        End If
                        createXMLInnerTextNode(xd, node, "result", Limitvalue)
                    End If
                End If
                If config.record.limsoutputfields And &H20000 Then
                    Dim node2 As XmlNode
                    node2 = createXMLNewNode(xd, child2, "sourcedata")
                    ' One node per configured scan, named scan1, scan2 and so on. result.source
                    ' must hold at least method.scans readings or indexing throws.
                    For i = 0 To result.method.scans - 1
                        node = createXMLNewNode(xd, node2, "scan" & (i + 1).ToString)
                        average = formatreading(result.source(i).reading, result.source(i).numformat)
                        createXMLInnerTextNode(xd, node, "time", result.source(i).time)
                        createXMLInnerTextNode(xd, node, "reading", average)
                        createXMLInnerTextNode(xd, node, "temp", result.source(i).temp(0).ToString(result.method.resoltempstring))
                    Next
                End If
            End If
            ' &H1C0000 combines the submitter, reviewer and approver bits.
            If config.record.limsoutputfields And &H1C0000 Then
                child2 = createXMLNewNode(xd, child, "signing")
                If config.record.limsoutputfields And &H40000 Then
                    outputxmlsignature(xd, child2, result.signaturesubmitter, "submitter")
                End If
                If config.record.limsoutputfields And &H80000 Then
                    outputxmlsignature(xd, child2, result.signaturereviewer, "reviewer")
                End If
                If config.record.limsoutputfields And &H100000 Then
                    outputxmlsignature(xd, child2, result.signatureapprover, "approver")
                End If
            End If
            Return xd.InnerXml
        End Function

        ''' <summary>
        ''' Adds one signer node under signingNode with value, name, type, datetime, timeformat and
        ''' comment children. Unsigned entries get dashes, so every signer node has the same five
        ''' children.
        ''' </summary>
        Private Sub outputxmlsignature(ByRef doc As XmlDocument, ByRef signingNode As XmlNode, ByRef signature As classresult.classsignature, ByVal name As String)
            Dim node As System.Xml.XmlNode
            node = createXMLNewNode(doc, signingNode, name)
            createXMLInnerTextNode(doc, node, "value", signature.resultstring(True))
            If signature.result <> classresult.classsignature.signresult.notsigned Then
                createXMLInnerTextNode(doc, node, "name", formatstringforXML(signature.name))
                createXMLInnerTextNode(doc, node, "type", formatstringforXML(signature.type))
                ' The date is written with the configured date pattern, and timeformat gives the
                ' same pattern in lower case so a reader can parse it.
                createXMLInnerTextNode(doc, node, "datetime", signature.datetime.ToString(config.datetime.currentdateformat & " HH:mm:ss"))
                createXMLInnerTextNode(doc, node, "timeformat", config.datetime.currentdateformat.ToLower & " HH:mm:ss")
                createXMLInnerTextNode(doc, node, "comment", formatstringforXML(signature.comment))
            Else
                createXMLInnerTextNode(doc, node, "name", "-")
                createXMLInnerTextNode(doc, node, "type", "-")
                createXMLInnerTextNode(doc, node, "datetime", "--/--/-- --:--:--")
                createXMLInnerTextNode(doc, node, "timeformat", config.datetime.currentdateformat.ToLower & " HH:mm:ss")
                createXMLInnerTextNode(doc, node, "comment", "-")
            End If
        End Sub

        ''' <summary>
        ''' Resets the saved flag and the user and batch placeholders on the module-level result
        ''' object, not necessarily on this instance.
        ''' </summary>
        Public Sub clear()
            result.saved = 0
            result.user = "-"
            result.batch = "-"
        End Sub
    End Class

End Module
