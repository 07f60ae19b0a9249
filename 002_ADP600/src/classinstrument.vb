' Holds the identity and build information of a polarimeter instrument, stores it in a database's
' "information" table of lookup/value rows, and mirrors it into the Windows registry. `load` and
' `save` open the database, walk the fields in a fixed order and stop at the first failed row.
' Both then hand off to `modlist_load` or `modlist_save` for the tab-separated option list, and to
' `UpdateRegistryEntries`. Those helpers read and write `globals.instrument` rather than the
' calling instance. The nested `classInformation` gathers version data from the assembly, a native
' DLL, the FPGA and the registry into `classData` records that format themselves as code, version
' and revision-letter strings.
Imports System.IO.Ports
Imports Microsoft.Win32
Imports System.Reflection
Imports Rebex

Public Class classsoftware
    ''' <summary>
    ''' Assembly name plus the major version as two digits, e.g. name "ADP600" and major 3 give
    ''' "ADP600-03".
    ''' </summary>
    Public appcode As String
    Public apprevno As Byte
    Public bioscode As String
    Public biosrevno As Byte
    Public Sub New()
        Dim ver As System.Version = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version
        Dim name As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
        appcode = name & "-" & ver.Major.ToString("00")
        ' Assigning the Integer revision to a Byte needs the revision to be within 0 to 255.
        apprevno = ver.Revision
        bioscode = "xx-xxx-xx"
        biosrevno = 0
    End Sub
End Class


Public Class classinstrument
    ''' <summary>
    ''' Empty until `load` or `initialise`. `checkcompatibility` compares a database against it, and
    ''' it is written into the registry.
    ''' </summary>
    Public serialno As String = ""
    Public model As String = ""
    Public maxresol As Byte
    Public cfrenabled As Byte
    Public disabledkeypad As Byte
    Public ftdipolserialno As String
    Public ftditecserialno As String
    Public ftdirfidserialno As String
    Public softwareinfo As New classInformation
    ''' <summary>
    ''' Fixed default. It is not read from or written to the database.
    ''' </summary>
    Public chassis As String = "37-706-01+"
    Public useunscaledrange As Byte = 0
    ''' <summary>
    ''' Either the word "none" or option names joined by tab characters, the form `modlist_load`
    ''' builds and `modlist_save` splits.
    ''' </summary>
    Public modlist As String = "none"

    ''' <summary>
    ''' Builds name-major, then " Rev. " and a letter from Minor (0 gives A), then "." and Revision.
    ''' Major 1, Minor 2, Revision 7 give "name-01 Rev. C.7". When `release` is True, `revision` is
    ''' not consulted.
    ''' </summary>
    Public Function software(ByVal full As Boolean, Optional ByVal revision As Boolean = True, Optional ByVal release As Boolean = True) As String
        Dim ver As System.Version = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version
        Dim name As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

        If release Then
            Return name & "-" & ver.Major.ToString("00") & " Rev. " & Chr(ver.Minor + 65) & "." & ver.Revision.ToString
        Else
            If revision Then
                Return name & "-" & ver.Major.ToString("00") & " Rev. " & Chr(ver.Minor + 65)
            Else
                Return name & "-" & ver.Major.ToString("00")
            End If
        End If

    End Function

    Public Function setupmaxresol() As Byte
        ' A fixed value. Because `load` calls this after reading the database, maxresol ends as 2
        ' whatever the stored row held.
        maxresol = 2
    End Function

    ''' <summary>
    ''' Factory defaults. `save` then writes them to the fixed instrument database, replacing the
    ''' stored identity.
    ''' </summary>
    Public Sub initialise()
        Me.serialno = "PY00000"
        Me.model = "ADP660"
        Me.maxresol = &H2
        Me.cfrenabled = 1
        Me.disabledkeypad = 0
        Me.modlist = "none"
        Me.setupmaxresol()
        Me.save()
    End Sub

    Public Function load(ByVal filename As String, Optional ByVal loadonly As Boolean = False) As Integer
        'This is an overload function which will make it possible to specify instrument parameters and hardware options for a "template"
        Dim value As String = ""

        ' The connection stays open for every read below, including those in `modlist_load`, which
        ' does not open it itself.
        SQL.DB_Open(True, filename, "<database-password>")
        ' A nonzero result means the row was found. Each later read runs only while `load` is
        ' still nonzero, so the first missing row leaves every later field at its previous value.
        load = SQL.Get_Text_Generic("value", "information", "lookup='serialno'", value)
        If load Then Me.serialno = value

        If load Then load = SQL.Get_Text_Generic("value", "information", "lookup='model'", value)
        If load Then Me.model = value

        If load Then load = SQL.Get_Text_Generic("value", "information", "lookup='maxresol'", value)
        ' The numeric fields are parsed with Convert.ToByte, so stored text must be a whole number
        ' from 0 to 255.
        If load Then Me.maxresol = Convert.ToByte(value)

        If load Then load = SQL.Get_Text_Generic("value", "information", "lookup='cfrenabled'", value)
        If load Then Me.cfrenabled = Convert.ToByte(value)

        If load Then load = SQL.Get_Text_Generic("value", "information", "lookup='disabledkeypad'", value)
        If load Then Me.disabledkeypad = Convert.ToByte(value)

        If load Then load = SQL.Get_Text_Generic("value", "information", "lookup='ftdipolserialno'", value)
        If load Then Me.ftdipolserialno = value

        If load Then load = SQL.Get_Text_Generic("value", "information", "lookup='ftditecserialno'", value)
        If load Then Me.ftditecserialno = value

        If load Then load = SQL.Get_Text_Generic("value", "information", "lookup='ftdirfidserialno'", value)
        If load Then Me.ftdirfidserialno = value

        If load Then
            load = SQL.Get_Text_Generic("value", "information", "lookup='useunscaledrange'", value)
            ' A database without this row gets one inserted holding the current in-memory value (0
            ' by default), so older files are upgraded on load.
            If load = 0 Then
                load = SQL.Add_To_Table("information", "lookup,value", "'useunscaledrange'," & Me.useunscaledrange.ToString)
            Else
                Me.useunscaledrange = Convert.ToByte(value)
            End If
        End If

        If load Then
            load = Me.modlist_load()
        End If

        ' These run whether or not the reads succeeded, and the database is closed afterwards in
        ' either case.
        Me.setupmaxresol()
        Me.UpdateRegistryEntries()
        SQL.DB_Open(False, "", "")
    End Function


    Public Function save() As Integer
        Dim value As String = ""
        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\instrument.sdf", "<database-password>")

        ' Text values are wrapped in single quotes with embedded quotes doubled. Byte values
        ' further down go in unquoted.
        value = "'" & Replace(Me.serialno, "'", "''") & "'"
        ' Only updates existing rows. A row missing from the table makes this return zero and
        ' skips every later field.
        save = SQL.Set_Text_Generic("value", "information", "lookup='serialno'", value)

        If save Then
            value = "'" & Replace(Me.model, "'", "''") & "'"
            save = SQL.Set_Text_Generic("value", "information", "lookup='model'", value)
        End If

        If save Then
            value = Me.maxresol.ToString
            save = SQL.Set_Text_Generic("value", "information", "lookup='maxresol'", value)
        End If
        If save Then
            value = Me.cfrenabled.ToString
            save = SQL.Set_Text_Generic("value", "information", "lookup='cfrenabled'", value)
        End If
        If save Then
            value = Me.disabledkeypad.ToString
            save = SQL.Set_Text_Generic("value", "information", "lookup='disabledkeypad'", value)
        End If
        If save Then
            value = "'" & Replace(Me.ftdipolserialno, "'", "''") & "'"
            save = SQL.Set_Text_Generic("value", "information", "lookup='ftdipolserialno'", value)
        End If
        If save Then
            value = "'" & Replace(Me.ftditecserialno, "'", "''") & "'"
            save = SQL.Set_Text_Generic("value", "information", "lookup='ftditecserialno'", value)
        End If
        If save Then
            value = "'" & Replace(Me.ftdirfidserialno, "'", "''") & "'"
            save = SQL.Set_Text_Generic("value", "information", "lookup='ftdirfidserialno'", value)
        End If
        If save Then
            value = Me.useunscaledrange.ToString
            save = SQL.Set_Text_Generic("value", "information", "lookup='useunscaledrange'", value)
        End If

        If save Then
            ' `modlist_save` opens and closes the same fixed database itself before control
            ' returns here.
            save = Me.modlist_save()
        End If

        Me.UpdateRegistryEntries()
        SQL.DB_Open(False, "", "")
    End Function

    ''' <summary>
    ''' True only when the file has a serialno row equal to this instance's serialno. A missing row
    ''' also gives False.
    ''' </summary>
    Public Function checkcompatibility(ByVal filename As String, ByVal password As String, ByVal keepopen As Boolean) As Boolean
        Dim result As Boolean = True
        Dim value As String = ""

        SQL.DB_Open(True, filename, password)

        If SQL.Get_Text_Generic("value", "information", "lookup='serialno'", value) Then
            If Not value = Me.serialno Then result = False
        Else
            result = False
        End If

        ' With `keepopen` True the caller receives the open connection and must close it.
        If Not keepopen Then SQL.DB_Open(False, "", "")

        Return result

    End Function

    ''' <summary>
    ''' Writes "Name" as model[serialno], e.g. "ADP660[PY00000]", and "SerialNos" as the serial
    ''' number. Each value is written only when it differs, and the values come from
    ''' `globals.instrument`. The "Ident" key must exist, since OpenSubKey returns Nothing
    ''' otherwise.
    ''' </summary>
    Public Sub UpdateRegistryEntries()
        Dim value As String
        Dim reg As RegistryKey

        reg = Registry.LocalMachine.OpenSubKey("Ident", True)
        value = reg.GetValue("Name", "")
        If Not value = globals.instrument.model & "[" & globals.instrument.serialno & "]" Then reg.SetValue("Name", globals.instrument.model & "[" & globals.instrument.serialno & "]")
        value = reg.GetValue("SerialNos", "")
        If Not value = globals.instrument.serialno Then reg.SetValue("SerialNos", globals.instrument.serialno)
        reg.Close()
    End Sub


    ''' <summary>
    ''' Expects the database to be open already. A missing modlist_count row is inserted as 0, which
    ''' leads to "none".
    ''' </summary>
    Function modlist_load() As Boolean
        Dim result As Integer = 0
        Dim value As String = ""
        Dim count As Integer = 0, index As Integer

        result = SQL.Get_Text_Generic("value", "information", "lookup='modlist_count'", value)
        If result = 0 Then
            result = SQL.Add_To_Table("information", "lookup,value", "'modlist_count','" & count & "'")
        Else
            count = Convert.ToInt32(value)
        End If

        ' Count 2 with rows "A" and "B" gives "A" & vbTab & "B". A failed row stops the reads
        ' after it, leaving only the names read so far.
        If count > 0 Then
            globals.instrument.modlist = ""
            For index = 0 To count - 1
                If result Then
                    result = SQL.Get_Text_Generic("value", "information", "lookup='modlist_" & index.ToString & "'", value)
                    If result Then
                        globals.instrument.modlist &= value & vbTab
                    End If
                End If
            Next
            globals.instrument.modlist = globals.instrument.modlist.TrimEnd(vbTab)
        Else
            globals.instrument.modlist = "none"
        End If


        ' The Integer status is returned as a Boolean, so any nonzero status counts as success.
        Return result
    End Function

    Function modlist_save() As Boolean
        Dim result As Integer = 0, index As Integer
        Dim value As String = ""

        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\instrument.sdf", "<database-password>")

        Dim count As Integer = 0
        ' "none" splits to a single element that is recognised and stored as count 0, so no
        ' modlist_n rows are written.
        Dim array() As String = modlist.Split(vbTab)
        If array.Length > 0 Then
            If Not array(0) = "none" Then count = array.Count
        End If
        ' The count is stored quoted as text. `modlist_load` parses it back with Convert.ToInt32.
        result = SQL.Set_Text_Generic("value", "information", "lookup='modlist_count'", "'" & count.ToString & "'")
        If count > 0 Then
            For index = 0 To count - 1
                ' Each entry is first updated in place. If that fails, for example because the row
                ' does not exist yet, it is inserted. The next entry's update is attempted only if
                ' this insert succeeded.
                If result Then
                    result = SQL.Set_Text_Generic("value", "information", "lookup='modlist_" & index.ToString & "'", "'" & Replace(array(index), "'", "''") & "'")
                End If
                If Not result Then
                    result = SQL.Add_To_Table("information", "lookup,value", "'modlist_" & index.ToString & "','" & Replace(array(index), "'", "''") & "'")
                End If
            Next
        End If

        SQL.DB_Open(False, "", "")

        Return result
    End Function

    Public Class classInformation
        Public application As classData
        Public hardware As classData
        Public keypad As classData
        Public detector As classData
        Public polboard As classData
        Public platform As classData

        Public Sub CollectData()
            Dim srcversion As Integer, srcrevision As Integer, srctype As Integer
            Dim value As String = ""
            Dim regkey As RegistryKey
            Dim result As Integer

            Dim ver As System.Version = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version
            Dim name As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

            application = New classData(name, ver.Major, ver.Minor, ver.Revision)
            ' The DLL fills version, revision and type through its ByRef arguments, and those
            ' become the record below.
            Declare_TX53_RFM340_DLL.Version(srcversion, srcrevision, srctype)
            hardware = New classData("22-622", srcversion, srcrevision, srctype)
            Declare_TX53_RFM340_DLL.KeyBuild(srcversion, srcrevision, srctype)
            keypad = New classData("22-672", srcversion, srcrevision, srctype)
            result = Declare_TX53_RFM340_DLL.FPGA_Control(1, 0, srcversion)
            ' The FPGA value packs revision in the low four bits and version above them. 0x23
            ' gives version 2 and revision 3, shown as "C".
            srcrevision = srcversion And &HF
            srcversion = srcversion >> 4
            detector = New classData("22-673", srcversion, srcrevision)
            polboard = New classData("xx-xxx", 0, 0)
            ' The polarimeter board record stays a placeholder unless the board handle is open.
            If modpolarimeter.ftdi_pol_handle <> 0 Then SetPolboard()
            regkey = Registry.LocalMachine.OpenSubKey("MyDevice", True)
            If Not regkey Is Nothing Then
                value = regkey.GetValue("Device")
                ' The stored device name selects one of two fixed codes. Major, Minor and Type
                ' give the version fields.
                If value = "RUDOLPH" Then
                    value = "22-624"
                Else
                    value = "22-621"
                End If
                srcversion = regkey.GetValue("Major")
                srcrevision = regkey.GetValue("Minor")
                srctype = regkey.GetValue("Type")
                regkey.Close()
            Else
                value = "xx-xxx"
                srcversion = 0
                srcrevision = 0
                srctype = 0
            End If
            platform = New classData(value, srcversion, srcrevision, srctype)
        End Sub


        Public Sub SetPolboard()
            ' Each constructor call uses one more dot-separated part. When a part is missing or
            ' not numeric, the exception stops the sequence, keeping the last record built.
            ' "P.3.1" gives code "P", version 3, revision 1, release -1.
            Dim array() As String = modpolarimeter.polversion.Split(".")
            Try
                polboard = New classData(array(0), Int(array(1)))
                polboard = New classData(array(0), Int(array(1)), Int(array(2)))
                polboard = New classData(array(0), Int(array(1)), Int(array(2)), Int(array(3)))

            Catch ex As Exception

            End Try
        End Sub

        Public Class classData
            ''' <summary>
            ''' In every field, -1 marks an absent part. The default constructor stores the code as
            ''' the text "-1".
            ''' </summary>
            Public code As String
            Public version As Integer
            Public revision As Integer
            Public release As Integer
            Public Sub New()
                code = -1
                version = -1
                revision = -1
                release = -1
            End Sub
            Public Sub New(ByVal _code As String, ByVal _version As Integer)
                code = _code
                version = _version
                revision = -1
                release = -1
            End Sub
            Public Sub New(ByVal _code As String, ByVal _version As Integer, ByVal _revision As Integer)
                code = _code
                version = _version
                revision = _revision
                release = -1
            End Sub
            Public Sub New(ByVal _code As String, ByVal _version As Integer, ByVal _revision As Integer, ByVal _release As Integer)
                code = _code
                version = _version
                revision = _revision
                release = _release
            End Sub
            ''' <summary>
            ''' Appends the version as two digits when present, e.g. code "X" with version 2 gives
            ''' "X-02". Otherwise the code is returned alone.
            ''' </summary>
            Public Function outputcodever() As String
                If version > -1 Then
                    Return code & "-" & version.ToString("00")
                Else
                    Return code
                End If
            End Function
            ''' <summary>
            ''' Revision 2 with release 7 gives "C.7". A release of -1 or showrelease False gives
            ''' just the letter. Without a revision (-1) there is no letter.
            ''' </summary>
            Public Function outputrev(Optional ByVal showrelease As Boolean = True) As String
                If revision < 0 Then Return ""
                If release > -1 Then
                    If showrelease Then
                        Return Chr(revision + 65) & "." & release.ToString
                    Else
                        Return Chr(revision + 65)
                    End If
                Else
                    Return Chr(revision + 65)
                End If
            End Function
            ''' <summary>
            ''' Joins code, version and revision letter with a space, e.g. "X-02 C.7". The letter is
            ''' left out when there is no revision.
            ''' </summary>
            Public Function output24col() As String
                If revision > -1 Then
                    Return outputcodever() & " " & outputrev()
                Else
                    Return outputcodever()
                End If
            End Function
            ''' <summary>
            ''' Same parts as `output24col` but with no space and no release, e.g. "X-02C".
            ''' </summary>
            Public Function outputcodeverrev() As String
                Return outputcodever() & outputrev(False)
            End Function
        End Class

    End Class


End Class
