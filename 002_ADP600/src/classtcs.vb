''' <summary>
''' Manages the instrument's TC records: a name, a two-letter id, six constants, an equation number,
''' a code number and an integer key i. An in-memory list in globals.tcs.items is kept in step with
''' the "tcs" table of the configuration database. classtc holds one record and reads or writes it
''' as a "Key = Value" text file. The outer methods open the database, change the table, close it
''' and then change the list to match. Records are found by name, and edit also renames references
''' in the methods table. The last four functions look for .utc files in a TCs folder on a USB disk
''' or the SD card.
''' </summary>
Public Class classtcs

    Public Class classtc
        ''' <summary>
        ''' Database key for the record; add overwrites it with the table's current maximum plus
        ''' one.
        ''' </summary>
        Public i As Long
        Public name As String
        Public codeno As String
        Public id As String
        ''' <summary>
        ''' Only indices 0 to 5 are read or written, mapped to constants A to F.
        ''' </summary>
        Public consts() As Single
        Public equation As Single
        ''' <summary>
        ''' Returns True only when every one of the ten flag bits (1 through 512, summing to 1023)
        ''' was set by a recognised, parsable key. A missing key, a type other than polarimeter, or
        ''' a value that fails conversion leaves its bit clear and gives False. Fields that did
        ''' parse are still written into this object. A missing file returns False and leaves the
        ''' object unchanged.
        ''' </summary>
        Public Function loadfromfile(ByRef filename As String) As Boolean

            Dim succes As Boolean = False

            If System.IO.File.Exists(filename) Then

                ' load any unsaved information into the classes                    
                Dim sr As New System.IO.StreamReader(filename)

                Dim x As String = sr.ReadToEnd()
                Dim lines() As String


                ' Splitting a CR LF text by this value breaks on CR alone, so each line after the
                ' first still begins with LF; the step below strips it from the key.
                lines = x.Split(vbCrLf)

                'loop thru all methods in the list
                Dim i As Integer = 0
                Dim code As String
                Dim amount As String
                Dim flags As Integer

                ' go thru and add any methods to the list
                Dim pars() As String
                flags = 0
                ' Reset so that a file without an Equation line leaves 1.0 rather than a value
                ' from an earlier load.
                equation = 1.0
                For i = 0 To lines.Length - 1
                    If lines(i).Contains("=") Then
                        ' Only the parts before and after the first "=" are used; anything after a
                        ' second "=" is dropped.
                        pars = lines(i).Split("=")
                        ' Keys are matched in lower case, so "Title", "TITLE" and "title" are all
                        ' accepted.
                        code = Trim(pars(0)).ToLower
                        ' be sure to remove any lf cr....
                        If code.Substring(0, 1) = vbLf Then
                            code = code.Substring(1)
                        End If
                        ' The value is lower-cased too, so a loaded title like "Sucrose" is stored
                        ' as "sucrose".
                        amount = Trim(pars(1)).ToLower
                        Select Case code
                            Case "title"
                                ' Names are cut to 16 characters and ids to 2, e.g.
                                ' "abcdefghijklmnopq" becomes "abcdefghijklmnop".
                                If amount.Length > 16 Then amount = amount.Substring(0, 16)
                                Me.name = amount

                                flags = flags Or 1
                            Case "tc id"
                                If amount.Length > 2 Then amount = amount.Substring(0, 2)
                                Me.id = amount
                                flags = flags Or 2
                            Case "tc type"
                                If amount.Contains("polarimeter") Then
                                    flags = flags Or 4
                                End If
                            Case "equation"
                                Try
                                    ' CInt rounds, so "2.6" stores 3; text that is not numeric
                                    ' throws and the flag stays clear.
                                    Me.equation = CInt(amount)
                                    flags = flags Or 8
                                Catch ex As Exception

                                End Try
                            Case "constant a"
                                Try
                                    ' The string is converted to Single on assignment; a
                                    ' non-numeric value throws, is caught, and leaves the constant
                                    ' and its flag unchanged.
                                    Me.consts(0) = amount
                                    flags = flags Or 16
                                Catch ex As Exception

                                End Try
                            Case "constant b"
                                Try
                                    Me.consts(1) = amount
                                    flags = flags Or 32
                                Catch ex As Exception

                                End Try
                            Case "constant c"
                                Try
                                    Me.consts(2) = amount
                                    flags = flags Or 64
                                Catch ex As Exception

                                End Try
                            Case "constant d"
                                Try
                                    Me.consts(3) = amount
                                    flags = flags Or 128
                                Catch ex As Exception

                                End Try
                            Case "constant e"
                                Try
                                    Me.consts(4) = amount
                                    flags = flags Or 256
                                Catch ex As Exception

                                End Try
                            Case "constant f"
                                Try
                                    Me.consts(5) = amount
                                    flags = flags Or 512
                                Catch ex As Exception

                                End Try
                        End Select
                    End If
                Next

                sr.Close()


                If flags = 1023 Then succes = True
            End If

            Return succes

        End Function
        ''' <summary>
        ''' Writes the same ten keys loadfromfile expects, with the type fixed to polarimeter, so a
        ''' saved file reloads with all flags set. The file is overwritten, not appended to. An
        ''' exception while writing returns False, but the writer is still closed.
        ''' </summary>
        Public Function savetofile(ByRef filename As String) As Boolean

            Dim succes As Boolean = True
            Dim sr As New System.IO.StreamWriter(filename, False)
            ' Lines end in CR LF as on the instrument, where loadfromfile splits on CR.
            sr.NewLine = vbCrLf

            Try
                sr.WriteLine("Title = " & Me.name)
                sr.WriteLine("TC ID = " & Me.id)
                sr.WriteLine("TC Type = polarimeter")
                sr.WriteLine("Equation = " & equation.ToString)
                sr.WriteLine("Constant A = " & consts(0).ToString)
                sr.WriteLine("Constant B = " & consts(1).ToString)
                sr.WriteLine("Constant C = " & consts(2).ToString)
                sr.WriteLine("Constant D = " & consts(3).ToString)
                sr.WriteLine("Constant E = " & consts(4).ToString)
                sr.WriteLine("Constant F = " & consts(5).ToString)
            Catch ex As Exception
                succes = False
            End Try

            sr.Close()

            Return succes

        End Function
        ''' <summary>
        ''' Returns True if any field differs: key i, code number, id, each of the six constants and
        ''' the equation, plus the name unless ignorename is set. Numbers are compared exactly, so
        ''' tiny Single differences count as different. The function name is assigned as its result.
        ''' </summary>
        Public Function different(ByVal comparetc As classtc, Optional ByVal ignorename As Boolean = False) As Boolean

            'compares the contents on the class with a tc on the database

            Different = False

            If Me.i <> comparetc.i Then Different = True
            If Not ignorename Then
                If Me.name <> comparetc.name Then Different = True
            End If
            If Me.codeno <> comparetc.codeno Then Different = True
            If Me.id <> comparetc.id Then Different = True

            Dim i As Integer
            For i = 0 To 5
                If Me.consts(i) <> comparetc.consts(i) Then Different = True
            Next
            If Me.equation <> comparetc.equation Then Different = True

        End Function
        ''' <summary>
        ''' Defaults give a record that compares equal to any other fresh record: name and id "-",
        ''' empty code number, zero constants and equation 1.
        ''' </summary>
        Public Sub New()

            consts = New Single(6) {}

            name = "-"
            id = "-"
            codeno = ""
            Dim i As Integer
            For i = 0 To 5
                consts(i) = 0.0!
            Next
            equation = 1.0!

        End Sub

    End Class

    Public items As New List(Of classtc)

    ''' <summary>
    ''' Rebuilds the table and the list with three fixed entries: none/nc, sugar/sc and quartz/qc,
    ''' each with equation 0. Each goes through add, which writes the row and appends to the list.
    ''' add also replaces the i set here with the table's maximum plus one.
    ''' </summary>
    Public Sub initialise()

        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<config-db-password>")

        ' remoove the old entrys
        SQL.Delete_All("tcs")
        globals.tcs.items.Clear()

        ' create the "none" entry.....
        Dim newtc As New classtc
        newtc.i = 0
        newtc.name = "none"
        newtc.id = "nc"
        newtc.equation = 0!
        globals.tcs.add(newtc)

        ' create the sugar tc
        Dim newtc1 As New classtc
        newtc1.i = 1
        newtc1.name = "sugar"
        newtc1.id = "sc"
        newtc1.equation = 0!
        globals.tcs.add(newtc1)

        ' create the quartz tc
        Dim newtc2 As New classtc
        newtc2.i = 2
        newtc2.name = "quartz"
        newtc2.id = "qc"
        newtc2.equation = 0!
        globals.tcs.add(newtc2)


    End Sub
    ''' <summary>
    ''' Replaces the list with the rows of the tcs table, fetched ordered by i. Each row's columns
    ''' are read by position: 0 name, 1 id, 2 to 7 constants A to F, 8 equation, 9 code number, 10
    ''' key i. The string values convert implicitly to the numeric fields. The list is cleared
    ''' before the read, so a failed read leaves it empty and returns False.
    ''' </summary>
    Public Function loadfromdatabase() As Boolean

        Dim numberoftcs As Integer
        Dim errstr As String = ""

        Dim i As Integer
        Dim ii As Integer
        Dim recordcount As Integer
        Dim succes As Integer


        ' Buffer for the table read, indexed as (column, row) with room for 21 columns and 201
        ' rows.
        Dim tcinfo(20, 200) As String

        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<config-db-password>")
        ' empty the current list of tcs
        globals.tcs.items.Clear()

        succes = SQL.Get_Table("tcs", tcinfo, numberoftcs, recordcount, "i", "*", "")

        ' load the methods into the list
        If succes Then
            For i = 0 To recordcount - 1
                Dim newtc As New classtc

                newtc.name = tcinfo(0, i)
                newtc.id = tcinfo(1, i)

                For ii = 0 To 5
                    newtc.consts(ii) = tcinfo(2 + ii, i)
                Next
                newtc.equation = tcinfo(8, i)
                newtc.codeno = tcinfo(9, i)
                newtc.i = tcinfo(10, i)

                globals.tcs.items.Add(newtc)

            Next
        End If

        SQL.DB_Open(False, "", "")

        Return CBool(succes)

    End Function
    ''' <summary>
    ''' Linear search returning the index of the first record whose name equals tcname exactly, or
    ''' -1 when none matches or the list is empty.
    ''' </summary>
    Public Function findindex(ByVal tcname As String) As Integer

        Dim found As Boolean
        Dim index As Integer

        index = 0
        found = False
        Do
            If index = globals.tcs.items.Count Then
                found = True
            ElseIf tcname = globals.tcs.items.Item(index).name Then
                found = True
            Else
                index = index + 1
            End If
        Loop Until found = True

        If index = globals.tcs.items.Count Then
            Return -1
        Else
            Return index
        End If
    End Function
    ''' <summary>
    ''' Same search as findindex, but returns that record's id, or "--" when no name matches.
    ''' </summary>
    Public Function returnid(ByVal tcname As String) As String

        Dim found As Boolean
        Dim index As Integer

        index = 0
        found = False
        Do
            If index = globals.tcs.items.Count Then
                found = True
            ElseIf tcname = globals.tcs.items.Item(index).name Then
                found = True
            Else
                index = index + 1
            End If
        Loop Until found = True

        If index = globals.tcs.items.Count Then
            Return "--"
        Else
            Return globals.tcs.items(index).id
        End If
    End Function
    ''' <summary>
    ''' Copies field by field into the existing destination object, and the constants element by
    ''' element into its own array. Any list entry or variable that refers to the destination
    ''' therefore sees the new values.
    ''' </summary>
    Public Sub copycontents(ByRef source As classtc, ByRef destination As classtc)

        destination.name = source.name
        destination.id = source.id
        Dim i As Integer
        For i = 0 To 5
            destination.consts(i) = source.consts(i)
        Next
        destination.equation = source.equation
        destination.codeno = source.codeno
        destination.i = source.i

    End Sub
    ''' <summary>
    ''' Takes the key i from the list entry found by name, removes that entry from the list, then
    ''' deletes the table row with that key. Returns True whenever it completes.
    ''' </summary>
    Public Function remove(ByVal tcname As String) As Boolean

        Dim success As Boolean
        Dim index As Integer
        Dim i As Integer

        index = globals.tcs.findindex(tcname)

        ' The key must be read before the list entry is removed, because the table row is deleted
        ' by key, not by name.
        i = globals.tcs.items.Item(index).i
        globals.tcs.items.Remove(globals.tcs.items.Item(index))

        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<config-db-password>")
        SQL.Remove_From_Table("tcs", "i", i.ToString)
        SQL.DB_Open(False, "", "")
        success = True

        Return success

    End Function
    Public Function removeall() As Boolean

        ' must be dont onn the config database opened....

        Dim success As Boolean

        ' remove all the related data from the database

        globals.tcs.items.Clear()

        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<config-db-password>")
        SQL.Delete_All("tcs")
        SQL.DB_Open(False, "", "")
        success = True

        Return success

    End Function
    ''' <summary>
    ''' temptc refers to the same object as newtc, so the new key written to temptc.i also ends up
    ''' in the caller's object and in the list entry. The key is the table's current maximum i plus
    ''' one. Strings are quoted through SQL.FormatString and numbers are written with ToString. The
    ''' row is inserted and the same object is appended to the list.
    ''' </summary>
    Public Function add(ByRef newtc As classtc) As Boolean

        Dim success As Boolean

        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<config-db-password>")

        Dim temptc As classtc

        temptc = newtc

        temptc.i = SQL.Max("tcs", "i", "") + 1

        SQL.Add_To_Table("tcs", "name,codeno,id,const_A,const_B,const_C,const_D,const_E,const_F,equation,i", "'" & SQL.FormatString(temptc.name) & "','" & SQL.FormatString(temptc.codeno) & "','" & SQL.FormatString(temptc.id) & "'," & temptc.consts(0).ToString & "," & temptc.consts(1).ToString & "," & temptc.consts(2).ToString & "," & temptc.consts(3).ToString & "," & temptc.consts(4).ToString & "," & temptc.consts(5).ToString & "," & temptc.equation.ToString & "," & temptc.i.ToString)

        temptc = Nothing
        SQL.DB_Open(False, "", "")

        globals.tcs.items.Add(newtc)
        success = True

        Return success

    End Function

    ''' <summary>
    ''' Updates the table row whose key matches the list entry at tcindex with every field of newtc,
    ''' including i. It then renames every method whose tc or sectc equals the entry's current name,
    ''' in both the list and the methods table. Only after that are newtc's values copied into the
    ''' list entry.
    ''' </summary>
    Public Function edit(ByRef newtc As classtc, ByVal tcindex As Integer) As Boolean

        Dim success As Boolean
        Dim mi As Integer

        ' get the i value to update

        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<config-db-password>")

        Dim temptc As classtc

        temptc = newtc
        SQL.Edit_Table("tcs", "name='" & SQL.FormatString(temptc.name) & "',codeno='" & SQL.FormatString(temptc.codeno) & "',id='" & SQL.FormatString(temptc.id) & "',const_A=" & temptc.consts(0).ToString & ",const_B=" & temptc.consts(1).ToString & ",const_C=" & temptc.consts(2).ToString & ",const_D=" & temptc.consts(3).ToString & ",const_E=" & temptc.consts(4).ToString & ",const_F=" & temptc.consts(5).ToString & ",equation=" & temptc.equation.ToString & ",i=" & temptc.i.ToString, "i=" & globals.tcs.items(tcindex).i.ToString)

        temptc = Nothing

        ' now change all the methods that use this tc with the new name
        For mi = 0 To globals.methods.items.Count - 1
            ' This compares against the entry's old name, which is still in the list; running
            ' copycontents before this loop would leave methods pointing at the old name
            ' unchanged.
            If globals.methods.items(mi).tc = globals.tcs.items.Item(tcindex).name Then
                globals.methods.items(mi).tc = newtc.name
                SQL.Edit_Table("methods", "tc='" & SQL.FormatString(globals.methods.items(mi).tc) & "'", "i=" & globals.methods.items.Item(mi).i.ToString)
            End If
            If globals.methods.items(mi).sectc = globals.tcs.items.Item(tcindex).name Then
                globals.methods.items(mi).sectc = newtc.name
                SQL.Edit_Table("methods", "sectc='" & SQL.FormatString(globals.methods.items(mi).sectc) & "'", "i=" & globals.methods.items.Item(mi).i.ToString)
            End If
        Next
        SQL.DB_Open(False, "", "")

        globals.tcs.copycontents(newtc, globals.tcs.items(tcindex))
        success = True

        Return success

    End Function

    ''' <summary>
    ''' True only if a single USB disk name can be obtained and its TCs folder holds at least one
    ''' .utc file.
    ''' </summary>
    Public Function availableonUSB() As Boolean
        Dim success As Boolean = False
        Dim usbname As String = ""

        success = False
        If colourandconnect.usbdisk.singleusbdiskname(usbname) Then
            If System.IO.Directory.Exists(usbname & "\TCs") Then
                Dim tcinfo As New System.IO.DirectoryInfo(usbname & "\TCs")
                Dim fileInfos As System.IO.FileInfo() = tcinfo.GetFiles("*.utc")
                If fileInfos.Length > 0 Then success = True
            End If
        End If

        Return success
    End Function
    ''' <summary>
    ''' Fills tcs with the bare file names, without a path, of the .utc files in the USB TCs folder.
    ''' It first calls availableonUSB, so when it returns True the array has at least one entry.
    ''' When it returns False, the caller's array is left as it was.
    ''' </summary>
    Public Function availabeonUSB(ByRef tcs() As String) As Boolean
        Dim success As Boolean
        Dim usbname As String = ""

        success = False
        If availableonUSB() AndAlso colourandconnect.usbdisk.singleusbdiskname(usbname) Then
            Dim tcinfo As New System.IO.DirectoryInfo(usbname & "\TCs")
            Dim fileInfos As System.IO.FileInfo() = tcinfo.GetFiles("*.utc")
            ReDim tcs(fileInfos.Length - 1)
            Dim i As Integer
            For i = 0 To fileInfos.Length - 1
                tcs(i) = fileInfos(i).Name
            Next
            success = True

        End If

        Return success
    End Function
    ''' <summary>
    ''' True when the SD card's user TCs folder exists and holds at least one .utc file.
    ''' </summary>
    Public Function availableonSD() As Boolean
        Dim success As Boolean

        success = False
        If System.IO.Directory.Exists("\SDMemory\ADP600\User\TCs") Then
            Dim tcinfo As New System.IO.DirectoryInfo("\SDMemory\ADP600\User\TCs")
            Dim fileInfos As System.IO.FileInfo() = tcinfo.GetFiles("*.utc")
            If fileInfos.Length > 0 Then success = True
        End If

        Return success
    End Function
    ''' <summary>
    ''' Same as the USB version for the SD folder: bare .utc file names go into tcs, and on False
    ''' the array is left untouched.
    ''' </summary>
    Public Function availabeonSD(ByRef tcs() As String) As Boolean
        Dim success As Boolean

        success = False
        If availableonSD() Then
            Dim tcinfo As New System.IO.DirectoryInfo("\SDMemory\ADP600\User\TCs")
            Dim fileInfos As System.IO.FileInfo() = tcinfo.GetFiles("*.utc")
            ReDim tcs(fileInfos.Length - 1)
            Dim i As Integer
            For i = 0 To fileInfos.Length - 1
                tcs(i) = fileInfos(i).Name
            Next
            success = True

        End If

        Return success
    End Function

End Class
