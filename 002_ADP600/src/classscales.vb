''' <summary>
''' Keeps the instrument's scales in the shared list globals.scales.items and mirrors each one as a
''' row of the scales table in the configuration database, keyed by the integer i. Each change opens
''' the database, writes or deletes the row by i, closes it and then updates the list, so the two
''' stay in step only while callers go through these methods. Scales come from the configuration
''' table on start-up, one by name from a separate library database, or from .usc text files that
''' the nested classscale reads and writes. Those files are listed from a USB disk or a fixed SD
''' folder. Lookups go by name or by id, and an edit also renames the scale inside every method that
''' uses it.
''' </summary>
Public Class classscales


    ''' <summary>
    ''' Positions in this list are what findindex returns and what edit takes as scaleindex, so
    ''' removing an item shifts the positions of every item after it.
    ''' </summary>
    Public items As List(Of classscale)

    ' The names the screens and the reading give a scale's equation code (optics.SCALEI_): the data each asks for, the layout it shows, the sum it uses
    Public Enum type As Byte
        rotation1 = optics.SCALEI_SR
        rotationconc25 = optics.SCALEI_SRM
        conc = optics.SCALEI_CON
        purity = optics.SCALEI_PU
        percentinvsucrose = optics.SCALEI_PI
        percentchange = optics.SCALEI_PC
    End Enum
    ''' <summary>
    ''' These members reuse the same optics codes as type under other names, so one stored number
    ''' has a name in each enum; compare values by number, not by enum.
    ''' </summary>
    Public Enum curveequations As Byte
        exponentialyax = optics.SCALEI_PC
        kubelkaMunk1 = optics.SCALEI_SR
        kubelkaMunk2 = optics.SCALEI_CON
        kubelkaMunk3 = optics.SCALEI_PI
        linear2pointyax = optics.SCALEI_PU
        cyclic2pointyax = optics.SCALEI_SRM
    End Enum
    ''' <summary>
    ''' Adds the code SCALEI_Z and otherwise shares the same set of codes, so a value can be read as
    ''' an equationtypes member or as a type member.
    ''' </summary>
    Public Enum equationtypes As Byte
        rawrotation = optics.SCALEI_Z
        rawdensity = optics.SCALEI_SR
        rawpower = optics.SCALEI_SRM
        rawconcentration = optics.SCALEI_CON
        rawpurity = optics.SCALEI_PU
        rawconc_interferents = optics.SCALEI_PI
        rawpurity_ils = optics.SCALEI_PC
    End Enum


    Sub New()

        ' Starts empty; nothing is read until initialise or loadfromdatabase runs.
        items = New List(Of classscale)

    End Sub

    Public Sub initialise()
        ' default scales - currently degrees angular with effective iss included
        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<database-password>")
        ' Wipes every stored scale and the list before writing the two defaults, so any user
        ' scales are lost.
        SQL.Delete_All("scales")
        globals.scales.items.Clear()
        Dim s As New classscale
        ' add overwrites i with the table's largest i plus one, so the value set here does not
        ' reach the database.
        s.i = 0
        s.name = "angular (°a)"
        s.id = "°a"
        ' The upper nibble holds the decimal places that savetofile writes: &H34 And &HF0 = &H30,
        ' shifted right by 4 gives 3.
        s.dform = &H34
        s.consts(0) = 0.0
        s.consts(1) = 1.0
        s.consts(2) = 0.0
        s.consts(3) = 0.0
        s.consts(4) = 0.0
        s.consts(5) = 0.0
        s.codeno = ""
        s.equation = 100
        s.offset = 0
        s.rangemin = 0
        s.rangemax = 100.0
        globals.scales.add(s)

        ' The second default differs from the first only in name, id, constant B (2.888 against
        ' 1.0) and equation code (101 against 100).
        Dim s2 As New classscale
        s2.i = 1
        s2.name = "iss (°z)"
        s2.id = "°z"
        s2.dform = &H34
        s2.consts(0) = 0.0
        s2.consts(1) = 2.888
        s2.consts(2) = 0.0
        s2.consts(3) = 0.0
        s2.consts(4) = 0.0
        s2.consts(5) = 0.0
        s2.codeno = ""
        s2.equation = 101
        s2.offset = 0
        s2.rangemin = 0
        s2.rangemax = 100.0
        globals.scales.add(s2)

    End Sub
    
    'Loads library scales
    Function loadlibraryscales(ByRef scales As String) As Boolean
        ' Appends the names of all library scales to scales, separated by tabs, so callers should
        ' pass an empty string. Returns whether the library database opened; on failure scales is
        ' left unchanged. Example: names "A" and "B" with an empty scales give "A", a tab, "B".
        Dim N As Integer = 0
        Dim ScaleData(200) As String
        Dim t As Integer = 0
        Dim a As Boolean = SQL.DB_Open(True, "\SDMemory\ADP600\Databases\libraryscales.SDF", "<database-password>")

        If a Then
            SQL.Get_Column("name", "scales", ScaleData, "", "")
        End If

        SQL.DB_Open(False, "", "")

        If a Then
            t = 0
            ' Counting stops at the first empty entry or after 201 entries, so any names after a
            ' gap are not returned.
            While t < ScaleData.Length AndAlso ScaleData(t) <> ""

                t = t + 1

            End While
            ' With t = 0 this gives an empty array, so the loop below adds nothing.
            ReDim Preserve ScaleData(0 To (t - 1))

            For N = 0 To ScaleData.Length - 1
                scales = scales & ScaleData(N) & Chr(9)
            Next

            ' Only strips the trailing tab when at least one name was added, so an empty result is
            ' not shortened.
            If t > 0 Then scales = scales.Substring(0, scales.Length - 1) 'remove last tab
        End If

        Return a
    End Function


    ''' <summary>
    ''' Replaces the list with every row of the scales table and always returns True. If Get_Table
    ''' fails, the list is left empty. Columns are read by position from ScaleData(column, row):
    ''' name, dform, id, the six constants, equation, offset, codeno, rangemin, rangemax,
    ''' rangeminri, rangemaxri, i. At most 201 rows fit in the buffer.
    ''' </summary>
    Public Function loadfromdatabase() As Boolean

        Dim count As Integer
        Dim i As Integer
        Dim j As Integer
        Dim length As Integer
        Dim k As Integer
        Dim ScaleData(20, 200) As String

        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<database-password>")

        globals.scales.items.Clear()

        k = SQL.Get_Table("scales", ScaleData, count, length, "i", "*", "")

        If k Then

            For i = 0 To length - 1
                Dim s As classscale = New classscale
                ' extract values from datatable to scale type
                s.name = ScaleData(0, i)
                s.dform = Convert.ToByte(ScaleData(1, i))
                s.id = ScaleData(2, i)
                ' Each scale gets its own constants array of seven slots, indices 0 to 6, of which
                ' 0 to 5 are filled.
                ReDim s.consts(6)
                For j = 0 To 5
                    ' Text from the table becomes Single through Visual Basic's implicit
                    ' conversion, which follows the current culture.
                    s.consts(j) = ScaleData(3 + j, i)
                Next
                s.equation = ScaleData(9, i)
                s.offset = ScaleData(10, i)
                s.codeno = ScaleData(11, i)
                s.rangemin = ScaleData(12, i)
                s.rangemax = ScaleData(13, i)
                s.rangeminri = ScaleData(14, i)
                s.rangemaxri = ScaleData(15, i)
                s.i = ScaleData(16, i)
                globals.scales.items.Add(s)
            Next

        End If


        SQL.DB_Open(False, "", "")

        Return True
    End Function

    'used to copy a scale
    Public Sub copycontents(ByRef source As classscale, ByRef destination As classscale)
        ' Copies field by field into an existing object instead of replacing it, so every
        ' reference already held to destination sees the new values. The constants are copied
        ' element by element, so destination must have at least six slots, which classscale.New
        ' provides.
        destination.name = source.name
        destination.dform = source.dform
        destination.id = source.id
        For j = 0 To 5
            destination.consts(j) = source.consts(j)
        Next
        destination.equation = source.equation
        destination.offset = source.offset
        destination.codeno = source.codeno
        destination.rangemin = source.rangemin
        destination.rangemax = source.rangemax
        destination.rangeminri = source.rangeminri
        destination.rangemaxri = source.rangemaxri
        destination.i = source.i
    End Sub

    'Deletes a single scale
    Public Function remove(ByVal scalename As String) As Boolean

        ' The name must be in the list: findindex returns -1 otherwise, and items(-1) throws
        ' before anything is deleted. With duplicate names, only the first match is removed,
        ' together with the database row sharing its i.
        Dim l As Integer

        Dim p As Integer = globals.scales.findindex(scalename, True)
        l = globals.scales.items(p).i
        globals.scales.items.Remove(globals.scales.items(p))

        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<database-password>")
        SQL.Remove_From_Table("scales", "i", l.ToString)
        SQL.DB_Open(False, "", "")

        Return True
    End Function

    'Deletes all scales
    Public Function removeall() As Boolean
        ' Empties both the list and the table and returns True regardless of outcome.
        globals.scales.items.Clear()

        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<database-password>")
        SQL.Delete_All("scales")
        SQL.DB_Open(False, "", "")
        Return True
    End Function

    'Adds new scale to database and list of scales
    Public Function add(ByRef newscale As classscale) As Boolean
        ' The key is the largest stored i plus one: with rows i = 0 and 1, the new scale gets i =
        ' 2. The same object, not a copy, is then appended to the list, so later changes to
        ' newscale also change the listed scale.
        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<database-password>")
        With newscale
            .i = SQL.Max("scales", "i", "") + 1

            ' Numbers are written unquoted with the invariant culture, so the decimal separator in
            ' the SQL text is always a point.
            Dim inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
            SQL.Add_To_Table("scales", "name,codeno,id,const_A,const_B,const_C,const_D,const_E,const_F,offset,equation,dform,rangemin,rangemax,rangeminri,rangemaxri,i", "'" + SQL.FormatString(.name) + "','" + SQL.FormatString(.codeno) + "','" + SQL.FormatString(.id) + "'," + .consts(0).ToString(inv) + "," + .consts(1).ToString(inv) + "," + _
            .consts(2).ToString(inv) + "," + .consts(3).ToString(inv) + "," + .consts(4).ToString(inv) + "," + .consts(5).ToString(inv) + "," + .offset.ToString(inv) + "," + .equation.ToString(inv) + "," + .dform.ToString + "," + .rangemin.ToString(inv) + "," + _
            .rangemax.ToString(inv) + "," + .rangeminri.ToString(inv) + "," + .rangemaxri.ToString(inv) + "," + .i.ToString)

        End With

        SQL.DB_Open(False, "", "")
        globals.scales.items.Add(newscale)
        Return True
    End Function

    'Edits scale in database and list of scales
    Public Function edit(ByRef newscale As classscale, ByVal scaleindex As Integer) As Boolean
        ' scaleindex is the list position of the scale being replaced. The row is found by the old
        ' item's i, but the i column is set to newscale.i, so newscale must carry the same i to
        ' keep the key. Methods using the old name for their primary or secondary scale are
        ' renamed, both in memory and in the methods table.
        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<database-password>")
        Dim i As Integer

        With newscale

            Dim inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
            SQL.Edit_Table("scales", "name='" + SQL.FormatString(.name) + "',codeno='" + SQL.FormatString(.codeno) + "',id='" + SQL.FormatString(.id) + "',const_A=" + .consts(0).ToString(inv) + ",const_B=" + .consts(1).ToString(inv) + ",const_C=" + _
            .consts(2).ToString(inv) + ",const_D=" + .consts(3).ToString(inv) + ",const_E=" + .consts(4).ToString(inv) + ",const_F=" + .consts(5).ToString(inv) + ",offset=" + .offset.ToString(inv) + ",equation=" + .equation.ToString(inv) + ",dform=" + .dform.ToString + ",rangemin=" + .rangemin.ToString(inv) + ",rangemax=" + _
            .rangemax.ToString(inv) + ",rangeminri=" + .rangeminri.ToString(inv) + ",rangemaxri=" + .rangemaxri.ToString(inv) + ",i=" + .i.ToString, "i=" + globals.scales.items(scaleindex).i.ToString)


        End With

        'check existing methods that use this scale
        For i = 0 To globals.methods.items.Count - 1
            'check primary scale
            If globals.methods.items(i).scale = globals.scales.items(scaleindex).name Then globals.methods.items(i).scale = newscale.name : SQL.Edit_Table("methods", "scale='" + SQL.FormatString(globals.methods.items(i).scale) + "'", "i=" + globals.methods.items(i).i.ToString)
            'check secondary scale
            If globals.methods.items(i).secscale = globals.scales.items(scaleindex).name Then globals.methods.items(i).secscale = newscale.name : SQL.Edit_Table("methods", "secscale='" + SQL.FormatString(globals.methods.items(i).secscale) + "'", "i=" + globals.methods.items(i).i.ToString)
        Next


        ' result is cleared whenever result.saved is non-zero, whichever scale was edited; this
        ' runs while the database is still open.
        If result.saved <> 0 Then result.clear()

        SQL.DB_Open(False, "", "")

        ' Must come after the method loop, which compares against the old name still held in the
        ' list; copying first would leave no method matching.
        globals.scales.copycontents(newscale, globals.scales.items(scaleindex))
        Return True

    End Function

    'Finds index of scale in list of scales
    Public Function findindex(ByVal scalename As String, Optional ByVal checkname As Boolean = True) As Integer
        ' Linear scan returning the first match, comparing the name when checkname is True and the
        ' id otherwise; gives -1 when nothing matches or the list is empty. Example with the two
        ' defaults: findindex("°z", False) returns 1. The Count check comes first, so items(a) is
        ' never read past the end.
        Dim a As Integer = 0
        Dim found As Boolean = False

        Do
            If a = globals.scales.items.Count Then
                found = True
            ElseIf checkname And scalename = globals.scales.items(a).name Then
                found = True
            ElseIf Not checkname And scalename = globals.scales.items(a).id Then
                found = True
            Else : a = a + 1
            End If
        Loop Until found
        If a = globals.scales.items.Count Then Return -1
        Return a
    End Function

    'Returns the ID of the given scale
    Public Function returnid(ByVal scalename As String) As String
        ' Same scan as findindex, by name only; gives "--" when the name is absent. Example:
        ' returnid("iss (°z)") returns "°z".
        Dim a As Integer = 0
        Dim found As Boolean = False

        Do
            If a = globals.scales.items.Count Then
                found = True
            ElseIf scalename = globals.scales.items(a).name Then
                found = True
            Else : a = a + 1
            End If
        Loop Until found
        If a = globals.scales.items.Count Then Return "--"
        Return globals.scales.items(a).id
    End Function

    'Loads a single library scale
    Public Function loadlibraryscale(ByVal scaletoload As String) As Boolean
        ' Reads each column of the library row whose name matches into a fresh scale; i is not
        ' read, because add assigns it. The scale is added only if neither its name nor its id is
        ' already listed, so a library scale with id "°a" is refused even when its name differs.
        ' Returns False for such a duplicate.
        Dim retvalue As Boolean
        Dim s As New classscale
        Dim where As String = "name='" + SQL.FormatString(scaletoload) + "'"

        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\libraryscales.sdf", "<database-password>")
        SQL.Get_Text_Generic("name", "scales", where, s.name)
        SQL.Get_Text_Generic("codeno", "scales", where, s.codeno)
        SQL.Get_Text_Generic("id", "scales", where, s.id)
        SQL.Get_Text_Generic("const_A", "scales", where, s.consts(0))
        SQL.Get_Text_Generic("const_B", "scales", where, s.consts(1))
        SQL.Get_Text_Generic("const_C", "scales", where, s.consts(2))
        SQL.Get_Text_Generic("const_D", "scales", where, s.consts(3))
        SQL.Get_Text_Generic("const_E", "scales", where, s.consts(4))
        SQL.Get_Text_Generic("const_F", "scales", where, s.consts(5))
        SQL.Get_Text_Generic("offset", "scales", where, s.offset)
        SQL.Get_Text_Generic("equation", "scales", where, s.equation)
        SQL.Get_Text_Generic("dform", "scales", where, s.dform)
        SQL.Get_Text_Generic("rangemin", "scales", where, s.rangemin)
        SQL.Get_Text_Generic("rangemax", "scales", where, s.rangemax)
        SQL.Get_Text_Generic("rangeminri", "scales", where, s.rangeminri)
        SQL.Get_Text_Generic("rangemaxri", "scales", where, s.rangemaxri)
        SQL.DB_Open(False, "", "")

        If globals.scales.findindex(s.name, True) < 0 AndAlso globals.scales.findindex(s.id, False) < 0 Then
            globals.scales.add(s)
            retvalue = True
        Else : retvalue = False
        End If

        Return retvalue

    End Function

    'Initialise a scale
    Public Sub initialisescale()

        ' Copies method constants into result according to the equation code of the selected
        ' method's scale: 102 and 105 copy eqconsts(3) and the tube length, 107 copies eqconsts(3)
        ' and (4) plus the tube length, 103 copies eqconsts(2) and the tube length, 104 and 106
        ' copy eqconsts(3) only. Other codes, such as the defaults 100 and 101, copy nothing. The
        ' method's scale name must be in the list, or the lookup gives -1 and indexing throws.
        If globals.scales.items(globals.scales.findindex(globals.methods.items(globals.methods.selected).scale)).equation = 102 Then
            result.average.eqconsts(3) = globals.methods.items(globals.methods.selected).eqconsts(3)
            result.method.tubelength = globals.methods.items(globals.methods.selected).tubelength
        ElseIf globals.scales.items(globals.scales.findindex(globals.methods.items(globals.methods.selected).scale)).equation = 107 Then 'eqs.1stage
            result.average.eqconsts(3) = globals.methods.items(globals.methods.selected).eqconsts(3)
            result.average.eqconsts(4) = globals.methods.items(globals.methods.selected).eqconsts(4)
            result.method.tubelength = globals.methods.items(globals.methods.selected).tubelength

        ElseIf globals.scales.items(globals.scales.findindex(globals.methods.items(globals.methods.selected).scale)).equation = 103 Then
            result.average.eqconsts(2) = globals.methods.items(globals.methods.selected).eqconsts(2)
            result.method.tubelength = globals.methods.items(globals.methods.selected).tubelength


        ElseIf globals.scales.items(globals.scales.findindex(globals.methods.items(globals.methods.selected).scale)).equation = 104 Then
            result.average.eqconsts(3) = globals.methods.items(globals.methods.selected).eqconsts(3)

        ElseIf globals.scales.items(globals.scales.findindex(globals.methods.items(globals.methods.selected).scale)).equation = 105 Then
            result.average.eqconsts(3) = globals.methods.items(globals.methods.selected).eqconsts(3)
            result.method.tubelength = globals.methods.items(globals.methods.selected).tubelength

        ElseIf globals.scales.items(globals.scales.findindex(globals.methods.items(globals.methods.selected).scale)).equation = 106 Then
            result.average.eqconsts(3) = globals.methods.items(globals.methods.selected).eqconsts(3)
        End If
    End Sub

    ''' <summary>
    ''' True only when a single USB disk name is found, it has a Scales folder, and that folder
    ''' holds at least one .usc file.
    ''' </summary>
    Public Function availableonUSB() As Boolean
        Dim drivename As String = ""
        Dim i As Boolean = False
        Dim di As IO.DirectoryInfo
        Dim fi() As IO.FileInfo

        'get drive name for USB
        If Not colourandconnect.usbdisk.singleusbdiskname(drivename) Then Return i
        If Not IO.Directory.Exists(drivename + "\Scales") Then Return i
        di = New IO.DirectoryInfo(drivename + "\Scales")
        fi = di.GetFiles("*.usc")
        If fi.Length > 0 Then i = True

        Return i
    End Function

    ''' <summary>
    ''' Fills scales with the bare file names, extension included, of the .usc files on the USB
    ''' disk. Returns False and leaves the array untouched when none are available. The drive is
    ''' looked up again after the availability check, so both calls must agree on the same disk.
    ''' </summary>
    Public Function availabeonUSB(ByRef scales() As String) As Boolean
        Dim i As Boolean = False
        Dim drivename As String = ""
        Dim n As Integer
        Dim di As IO.DirectoryInfo
        Dim fi() As IO.FileInfo

        If Not availableonUSB() Then Return i
        'get drive name for USB
        If Not colourandconnect.usbdisk.singleusbdiskname(drivename) Then Return i
        di = New IO.DirectoryInfo(drivename + "\Scales")

        fi = di.GetFiles("*.usc")

        ReDim scales(fi.Length - 1)
        For n = 0 To fi.Length - 1
            scales(n) = fi(n).Name()
        Next
        Return True
    End Function

    ''' <summary>
    ''' True only when the SD folder exists and holds at least one .usc file.
    ''' </summary>
    Public Function availableonSD() As Boolean
        Dim i As Boolean = False

        Dim di As IO.DirectoryInfo
        Dim fi() As IO.FileInfo

        If Not IO.Directory.Exists("\SDMemory\ADP600\User\Scales") Then Return i
        di = New IO.DirectoryInfo("\SDMemory\ADP600\User\Scales")
        fi = di.GetFiles("*.usc")
        If fi.Length > 0 Then i = True

        Return i
    End Function

    ''' <summary>
    ''' Same listing as the USB version, for the fixed SD folder; the array is only replaced when at
    ''' least one file is present.
    ''' </summary>
    Public Function availabeonSD(ByRef scales() As String) As Boolean
        Dim i As Boolean = False

        Dim n As Integer
        Dim di As IO.DirectoryInfo
        Dim fi() As IO.FileInfo

        If Not availableonSD() Then Return i
        di = New IO.DirectoryInfo("\SDMemory\ADP600\User\Scales")

        fi = di.GetFiles("*.usc")

        ReDim scales(fi.Length - 1)
        For n = 0 To fi.Length - 1
            scales(n) = fi(n).Name()
        Next
        Return True
    End Function

    ''' <summary>
    ''' One scale definition: the six constants, equation code, offset and ranges it converts with,
    ''' plus the text and display format shown for it, and i linking it to its database row.
    ''' </summary>
    Public Class classscale

        ''' <summary>
        ''' The row key; save, edit and remove all match rows by this value, and add assigns it.
        ''' </summary>
        Public i As Long
        Public name As String
        Public codeno As String
        ''' <summary>
        ''' Packed display format whose upper nibble is the number of decimal places, as written by
        ''' savetofile and set by loadfromfile.
        ''' </summary>
        Public dform As Integer
        Public id As String
        Public consts() As Single
        ''' <summary>
        ''' Equation code held as a Single; initialisescale tests it against 102 to 107, and the
        ''' defaults use 100 and 101.
        ''' </summary>
        Public equation As Single
        Public offset As Single
        Public rangemin As Single
        Public rangemax As Single
        Public rangeminri As Single
        Public rangemaxri As Single

        ''' <summary>
        ''' Writes every field to the row whose i equals this object's i and returns what Edit_Table
        ''' reports; the list is not touched.
        ''' </summary>
        Public Function save() As Boolean
            Dim retvalue As Boolean = False

            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<database-password>")
            Dim inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
            retvalue = SQL.Edit_Table("scales", "name='" + SQL.FormatString(name) + "',codeno='" + SQL.FormatString(codeno) + "',id='" + SQL.FormatString(id) + "',const_A=" + consts(0).ToString(inv) + ",const_B=" + consts(1).ToString(inv) + ",const_C=" + _
            consts(2).ToString(inv) + ",const_D=" + consts(3).ToString(inv) + ",const_E=" + consts(4).ToString(inv) + ",const_F=" + consts(5).ToString(inv) + ",offset=" + offset.ToString(inv) + ",equation=" + equation.ToString(inv) + ",dform=" + dform.ToString + ",rangemin=" + rangemin.ToString(inv) + ",rangemax=" + _
            rangemax.ToString(inv) + ",rangeminri=" + rangeminri.ToString(inv) + ",rangemaxri=" + rangemaxri.ToString(inv) + ",i=" + i.ToString, "i=" + i.ToString)
            SQL.DB_Open(False, "", "")
            Return retvalue
        End Function


        Public Sub New()
            Dim j As Integer

            ' Seven slots, indices 0 to 6; the other methods use only 0 to 5.
            ReDim consts(6)

            'sets default values
            name = "-"
            id = "-"
            codeno = ""
            ' rangemin, rangemax, rangeminri, rangemaxri and i keep the numeric default of 0.
            equation = 1
            For j = 0 To 5
                consts(0) = 0.0
            Next
            dform = &H34
            offset = 0.0
        End Sub
        'loads scale contents from file
        Public Function loadfromfile(ByRef filename As String) As Boolean
            ' Parses "key = value" lines into this object and returns True only when every
            ' required key set its bit in checksum. Fields are changed in place even when the
            ' result is False. Keys and values are lower-cased, so a title such as "Brix" is
            ' stored as "brix". Example: a file without "Scale Type = polarimeter" reaches 1023
            ' and returns False.
            Dim retvalue As Boolean = False
            If System.IO.File.Exists(filename) Then
                'open file for reading
                Using af As New System.IO.StreamReader(filename)
                Dim l As String
                l = af.ReadToEnd()
                ' Lines are split on CR only; the LF left at the start of each following key is
                ' removed a few lines below.
                Dim lines() As String = l.Split(Chr(13))
                Dim i As Integer
                Dim b As String(), c As String, d As String, checksum As Integer = 0
                i = 0
                ' Equation is optional and has no checksum bit, so it is reset here to 1 for files
                ' that omit it.
                equation = 1
                Do While i < lines.Length
                    If lines(i).Contains("=") Then
                        ' Only the text between the first and second "=" is used as the value, so
                        ' anything after a second "=" is dropped.
                        b = lines(i).Split("="c)
                        c = Trim(b(0)).ToLower
                        If c.Length > 0 AndAlso c.Substring(0, 1) = Chr(10) Then c = c.Substring(1)
                        d = Trim(b(1)).ToLower

                        Select Case c
                            Case "title"
                                name = d
                                ' Names are cut to 20 characters and ids to 2.
                                If name.Length > 20 Then name = name.Substring(0, 20)
                                checksum = checksum Or 1
                            Case "scale id"
                                id = d
                                If id.Length > 2 Then id = id.Substring(0, 2)
                                checksum = checksum Or 2
                            Case "resolution d.p."
                                Try
                                    ' Decimal places d give (d shifted left 4) plus (5 - d): for d
                                    ' = 3 this is 48 + 2 = &H32. Text that does not convert leaves
                                    ' dform and the bit unset.
                                    dform = (CInt(d) << 4) + (5 - CInt(d))
                                    checksum = checksum Or 4
                                Catch ex As Exception
                                End Try
                            Case "constant a"
                                Try
                                    consts(0) = CSng(d)
                                    checksum = checksum Or 8
                                Catch ex As Exception
                                End Try

                            Case "constant b"
                                Try
                                    consts(1) = CSng(d)
                                    checksum = checksum Or 16
                                Catch ex As Exception
                                End Try

                            Case "constant c"
                                Try
                                    consts(2) = CSng(d)
                                    checksum = checksum Or 32
                                Catch ex As Exception
                                End Try

                            Case "constant d"
                                Try
                                    consts(3) = CSng(d)
                                    checksum = checksum Or 64
                                Catch ex As Exception
                                End Try

                            Case "constant e"
                                Try
                                    consts(4) = CSng(d)
                                    checksum = checksum Or 128
                                Catch ex As Exception
                                End Try

                            Case "constant f"
                                Try
                                    consts(5) = CSng(d)
                                    checksum = checksum Or 256
                                Catch ex As Exception
                                End Try

                            Case "x units"
                                ' The value is already lower-case here. That text gives -1.33; any
                                ' other non-numeric text gives 0, and the bit is set in both
                                ' cases.
                                If d = "r.i. - 1.33" Then
                                    offset = -1.33
                                Else
                                    Try
                                        offset = CSng(d)
                                    Catch ex As Exception
                                        offset = 0
                                    End Try
                                End If
                                checksum = checksum Or 512

                            Case "scale type"
                                ' The scale type must mention polarimeter to set bit 1024.
                                If d.Contains("polarimeter") Then checksum = checksum Or 1024
                            Case "equation"
                                Try
                                    equation = CSng(d)
                                Catch ex As Exception
                                End Try
                        End Select
                    End If
                    i = i + 1
                Loop
                af.Close()

                ' 2047 is bits 1 to 1024 all set, one for each of the eleven required keys.
                If checksum = 2047 Then retvalue = True
                End Using
            End If
            Return retvalue

        End Function
        'saves scale contents to file
        Public Function savetofile(ByRef filename As String) As Boolean
            ' Writes the keys loadfromfile requires, including the polarimeter scale type, so a
            ' saved file can be read back. Code number and ranges are not written, so they do not
            ' survive a round trip. Numbers use the current culture, as does CSng on reading. The
            ' writer is created outside the Try, so a failure to open the file is thrown rather
            ' than returned as False.
            Dim retvalue As Boolean = True
            Dim tmp As Integer
            Dim file As New System.IO.StreamWriter(filename, False)
            ' Lines end in CR LF as on the instrument, where loadfromfile splits on CR.
            file.NewLine = vbCrLf

            ' Extracts the decimal places from the upper nibble: &H34 gives 3.
            tmp = (Me.dform And &HF0) >> 4

            Try
                file.WriteLine("Title = " + Me.name)
                file.WriteLine("Scale ID = " + Me.id)
                file.WriteLine("Resolution D.P. = " + tmp.ToString)
                file.WriteLine("Constant A = " + Me.consts(0).ToString)
                file.WriteLine("Constant B = " + Me.consts(1).ToString)
                file.WriteLine("Constant C = " + Me.consts(2).ToString)
                file.WriteLine("Constant D = " + Me.consts(3).ToString)
                file.WriteLine("Constant E = " + Me.consts(4).ToString)
                file.WriteLine("Constant F = " + Me.consts(5).ToString)
                file.WriteLine("X Units = " + Me.offset.ToString)
                file.WriteLine("Scale Type = polarimeter")
                file.WriteLine("Equation = " + equation.ToString)
            Catch ex As Exception
                retvalue = False
            End Try

            file.Close()

            Return retvalue

        End Function
        'compares object with given scale
        Public Function different(ByVal comparescale As classscale, Optional ByVal ignorename As Boolean = False) As Boolean
            ' True when any compared field differs; ignorename skips only the name. i is compared
            ' too, so identical definitions stored under different keys count as different.
            ' Numbers are compared exactly, with no tolerance.
            Dim i As Boolean = False
            If Me.i <> comparescale.i Then i = True
            If ignorename = False Then
                If name <> comparescale.name Then i = True
            End If

            If codeno <> comparescale.codeno Then i = True
            If dform <> comparescale.dform Then i = True
            If id <> comparescale.id Then i = True
            For j = 0 To 5
                If consts(j) <> comparescale.consts(j) Then i = True
            Next
            If equation <> comparescale.equation Then i = True
            If offset <> comparescale.offset Then i = True
            If rangemin <> comparescale.rangemin Then i = True
            If rangemax <> comparescale.rangemax Then i = True
            If rangeminri <> comparescale.rangeminri Then i = True
            If rangemaxri <> comparescale.rangemaxri Then i = True
            Return i
        End Function

    End Class

End Class
