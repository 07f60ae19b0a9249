' Loads the interface texts for one language from the language.SDF database into public arrays,
' tracks which languages exist and which may be chosen, and reports the database version.
' loadavailable must run first, because it fills the private availlang grid that loadlanguage,
' available and the selectable-language lists read. loadlanguage then refreshes code, version and
' revision, fills titles, names, values, keyrefs and dialogs from the column picked for the
' language, parses the menu layout into menusetup, and rebuilds the fonts for that script. The
' remaining helpers join entries of those arrays into strings, and the language constants double
' as positions in the comma list that available returns.
Imports Microsoft.WindowsCE.Forms

Public Structure structlang
    ''' <summary>
    ''' One row per menu definition parsed by loadlanguage: column 0, then a count n in column 1,
    ''' then n numbers from column 2 and n more from column 12.
    ''' </summary>
    Public menusetup(,) As Integer
    Public titles() As String
    Public names() As String
    Public values() As String
    Public dialogs() As String
    Public keyrefs() As String
    ''' <summary>
    ''' Name passed to the last loadlanguage call that loaded texts; it is compared
    ''' case-sensitively, so "english" after "ENGLISH" loads again.
    ''' </summary>
    Public loaded As String

    ''' <summary>
    ''' Each constant is both a language index and the position of that language's name in the list
    ''' from available, which selectablelanguages_string indexes directly.
    ''' </summary>
    Public Const lang_en As Integer = 0
    Public Const lang_fr As Integer = 1
    Public Const lang_es As Integer = 2
    Public Const lang_de As Integer = 3
    Public Const lang_bz As Integer = 4
    Public Const lang_ru As Integer = 5
    Public Const lang_ch As Integer = 6
    Public Const lang_tr As Integer = 7
    Public Const lang_jp As Integer = 8
    Public Const lang_kr As Integer = 9

    ''' <summary>
    ''' Set by loaddatabaseversion; all three become "unknown" when the Version table is not found.
    ''' </summary>
    Public code As String
    Public version As String
    Public revision As String

    ''' <summary>
    ''' Filled by loadavailable with the field as first index and the record as second; field 0 of
    ''' each record holds the language name that is searched for.
    ''' </summary>
    Private availlang(,) As String


    Public Function standardlanguages() As Integer()
        Dim standardlang As Integer() = {lang_en, lang_fr, lang_es, lang_de, lang_bz, lang_ch, lang_jp}
        ' Korean is appended from platform 1.2 onward; growing the upper bound to Length adds one
        ' slot, so version 1 revision 2 yields 8 entries ending with lang_kr.
        If (instrument.softwareinfo.platform.version > 1) Or (instrument.softwareinfo.platform.version = 1 And instrument.softwareinfo.platform.revision >= 2) Then
            ReDim Preserve standardlang(standardlang.Length)
            standardlang(standardlang.Length - 1) = lang_kr
        End If
        Return standardlang
    End Function

    ''' <summary>
    ''' Entry i is offered only when bit i of config.service.distriblang is set, as the two
    ''' selectable-language functions test.
    ''' </summary>
    Public Function optionallanguages() As Integer()
        Dim optionallang As Integer() = {lang_ru, lang_tr}
        Return optionallang
    End Function

    ''' <summary>
    ''' Collects the column names of the Available table that look like "T" plus three digits; the
    ''' list is local and the database is closed at the end.
    ''' </summary>
    Private Sub _loadcolumns()
        Dim columnname(20) As String
        Dim counter As Integer

        Dim languagecolumns(0) As String
        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\" & "language.SDF", "DB_PASSWORD_PLACEHOLDER")

        ' Column names are read from information_schema into at most 21 slots.
        Dim found = SQL.Get_Column("column_name", "information_schema.columns", columnname, "", "table_name='Available'")
        counter = 0
        Dim counter2 As Integer = 0


        ' The scan stops at the first empty slot, since a Nothing string compares equal to ""
        ' here.
        While columnname(counter) <> Nothing
            If columnname(counter).Length = 4 Then
                If columnname(counter).Substring(0, 1) = "T" Then
                    Try
                        ' A non-numeric tail makes CInt throw and the Catch skips the name; the
                        ' round trip through "000" also rejects forms such as "T 44" that CInt
                        ' would accept.
                        Dim Test = CInt(columnname(counter).Substring(1, 3))
                        If columnname(counter).Substring(1, 3) = Test.ToString("000") Then
                            ' The array always keeps one spare last slot, so each match is written
                            ' at Length - 2.
                            ReDim Preserve languagecolumns(languagecolumns.Length)
                            languagecolumns(languagecolumns.Length - 2) = columnname(counter)
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
            counter += 1
        End While
        ' Dropping the spare slot leaves exactly the matches, or an empty array when none matched.
        ReDim Preserve languagecolumns(languagecolumns.Length - 2)
        ReDim Preserve columnname(counter - 1)

        Dim count = Enumerable.Count(columnname)
        SQL.DB_Open(False, "", "")
    End Sub

    ''' <summary>
    ''' Returns the Boolean found, which converts to -1 when the Version table was read and 0 when
    ''' not.
    ''' </summary>
    Public Function loaddatabaseversion() As Integer
        Dim responseversion(2, 4) As String
        Dim responserows, responsecols, i, j, k As Integer
        Dim found As Boolean
        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\" & "language.SDF", "DB_PASSWORD_PLACEHOLDER")
        found = SQL.Get_Table("Version", responseversion, responserows, responsecols, "", "*", "")

        If found Then
            ' Row 0 of each record holds the key and row 1 the value; only records 0 to 3 are
            ' examined.
            For i = 0 To UBound(responseversion, 2) - 1
                If responseversion(0, i).ToLower = "code" Then
                    code = responseversion(1, i)
                End If
            Next
            For j = 0 To UBound(responseversion, 2) - 1
                If responseversion(0, j).ToLower = "version" Then
                    ' A stored "3" becomes "03".
                    version = CInt(responseversion(1, j)).ToString("00")
                End If
            Next
            For k = 0 To UBound(responseversion, 2) - 1
                If responseversion(0, k).ToLower = "revision" Then
                    ' The stored number becomes a letter counted from "A", so 0 gives "A" and 2
                    ' gives "C".
                    revision = Chr(CInt(responseversion(1, k)) + 65)
                End If
            Next
            ' This must follow the revision loop because it appends to it: revision "C" with build
            ' "7" becomes "C.7".
            For k = 0 To UBound(responseversion, 2) - 1
                If responseversion(0, k).ToLower = "build" Then
                    revision = revision & "." & responseversion(1, k)
                End If
            Next
        Else
            code = "unknown"
            version = "unknown"
            revision = "unknown"
        End If

        SQL.DB_Open(False, "", "")
        Return found
    End Function

    ''' <summary>
    ''' Reverse of englishtoindex; an unknown index gives "".
    ''' </summary>
    Public Function languagesinenglish(ByVal langindex As Integer) As String
        Select Case langindex
            Case lang_en
                Return "ENGLISH"
            Case lang_fr
                Return "FRENCH"
            Case lang_es
                Return "SPANISH"
            Case lang_de
                Return "GERMAN"
            Case lang_bz
                Return "PORTUGUESE"
            Case lang_ru
                Return "RUSSIAN"
            Case lang_ch
                Return "CHINESE"
            Case lang_tr
                Return "TURKISH"
            Case lang_jp
                Return "JAPANESE"
            Case lang_kr
                Return "KOREAN"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Case-insensitive; an unknown name gives -1.
    ''' </summary>
    Public Function englishtoindex(ByVal lang As String) As Integer
        Select Case lang.ToUpper
            Case "ENGLISH"
                Return lang_en
            Case "FRENCH"
                Return lang_fr
            Case "SPANISH"
                Return lang_es
            Case "GERMAN"
                Return lang_de
            Case "PORTUGUESE"
                Return lang_bz
            Case "RUSSIAN"
                Return lang_ru
            Case "CHINESE"
                Return lang_ch
            Case "TURKISH"
                Return lang_tr
            Case "JAPANESE"
                Return lang_jp
            Case "KOREAN"
                Return lang_kr
            Case Else
                Return -1
        End Select
    End Function

    Public Function loadlanguage(ByVal selectedlanguage As String) As Boolean
        ' The version fields are refreshed on every call, even when the language is already
        ' loaded.
        loaddatabaseversion()

        Dim dsts As Boolean
        Dim count, i As Integer

        Dim selectedlangtable As String
        Dim lookup(), data() As String

        If selectedlanguage <> Me.loaded Then
            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\" & "language.SDF", "DB_PASSWORD_PLACEHOLDER")

            ' Picks the text column for the language; any unrecognised name falls back to the
            ' English column.
            Select Case selectedlanguage.ToUpper
                Case "ENGLISH"
                    selectedlangtable = "T044"
                Case "FRENCH"
                    selectedlangtable = "T033"
                Case "SPANISH"
                    selectedlangtable = "T034"
                Case "GERMAN"
                    selectedlangtable = "T049"
                Case "RUSSIAN"
                    selectedlangtable = "T007"
                Case "PORTUGUESE"
                    selectedlangtable = "T351"
                Case "CHINESE"
                    selectedlangtable = "T086"
                Case "TURKISH"
                    selectedlangtable = "T090"
                Case "JAPANESE"
                    selectedlangtable = "T081"
                Case "KOREAN"
                    selectedlangtable = "T082"
                Case Else
                    selectedlangtable = "T044"
            End Select

            count = SQL.Count("titles", "Number", "")
            ' Sizing to the returned count leaves one more slot than that count.
            ReDim titles(count)

            count = SQL.Count("names", "Number", "")
            ReDim names(count)

            count = SQL.Count("value", "Number", "")
            ReDim values(count)

            count = SQL.Count("dialog", "Number", "")
            ReDim dialogs(count)

            count = SQL.Count("keyrefs", "Number", "")
            ReDim keyrefs(count)

            count = SQL.Count("menusetup", "Number", "")
            ' lookup and data come from the MENUSETUP table and are the same for every language.
            ReDim lookup(count)
            ReDim data(count)


            'Megjelenítendő szöveg definiciók betöltése
            SQL.Get_Column(selectedlangtable, "TITLES", titles, "number", "")
            SQL.Get_Column(selectedlangtable, "NAMES", names, "number", "")
            SQL.Get_Column(selectedlangtable, "VALUE", values, "number", "")
            SQL.Get_Column(selectedlangtable, "KEYREFS", keyrefs, "number", "")
            SQL.Get_Column(selectedlangtable, "DIALOG", dialogs, "number", "")
            SQL.Get_Column("LOOKUP", "MENUSETUP", lookup, "number", "")
            SQL.Get_Column("DATA", "MENUSETUP", data, "number", "")


            ' Room for 101 menus of 31 columns each.
            ReDim menusetup(100, 30)
            Dim menustart As Integer = 0

            Dim dataline_array() As String
            ' Parsing stops at the first empty data entry; the extra slot from the sizing above is
            ' Nothing, which compares equal to "", so the loop ends there at the latest.
            While data(menustart) <> ""
                dataline_array = data(menustart).Split(","c)
                menusetup(menustart, 0) = CInt(dataline_array(0))
                menusetup(menustart, 1) = CInt(dataline_array(1))
                ' Example: "5,2,10,11,40,41" stores 5 and 2 in columns 0 and 1, then 10 and 11 in
                ' columns 2 and 3, then 40 and 41 in columns 12 and 13; the two groups stay apart
                ' only while n is at most 10.
                For a As Integer = 0 To menusetup(menustart, 1) - 1
                    menusetup(menustart, 2 + a) = CInt(dataline_array(2 + a))
                    menusetup(menustart, 12 + a) = CInt(dataline_array(menusetup(menustart, 1) + 2 + a))
                Next
                menustart += 1
            End While

            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\" & "language.SDF", "DB_PASSWORD_PLACEHOLDER")
            ' Needs availlang from loadavailable; if no record matches the name, i stays 0 and the
            ' first record is used.
            For counter As Integer = 0 To UBound(availlang, 1)
                If availlang(0, counter) IsNot Nothing AndAlso availlang(0, counter).ToUpper = selectedlanguage.ToUpper Then
                    i = counter
                    Exit For
                End If
            Next
            ' Takes field 2 + i of record i, the slot that available exposes as position i of that
            ' record's list.
            selectedlanguageinlocal = LCase(availlang(2 + i, i))
            SQL.DB_Open(False, "", "")

            loaded = selectedlanguage

            ' Chinese and Japanese share one face, Korean has its own, and every other language
            ' uses the western face.
            If selectedlanguage.ToLower = "chinese" Or selectedlanguage.ToLower = "japanese" Then
                stdfontface = stdchinfontface
                stdnarrowfontface = stdchinnarrowfontface
            ElseIf selectedlanguage.ToLower = "korean" Then
                stdfontface = stdkorefontface
                stdnarrowfontface = stdkorenarrowfontface
            Else
                stdfontface = stdwestfontface
                stdnarrowfontface = stdwestnarrowfontface
            End If

            ' Every font is recreated from the chosen faces, so this must run after the face
            ' selection above.
            ftmenuvalue = CreateFont(stdfontface, stdfontsize, LogFontWeight.Normal, LogFontQuality.ClearType)
            ftmenubutton = CreateFont(stdfontface, stdfontsize, LogFontWeight.Bold, LogFontQuality.ClearType)
            ftsmallfontnotbold = CreateFont(stdfontface, 9, LogFontWeight.Normal, LogFontQuality.ClearType)
            ftsmallnarrowfont = CreateFont(stdnarrowfontface, 9, LogFontWeight.Bold, LogFontQuality.ClearType)
            ' Values and digits that stay in the western face whatever the language.
            ftmenuwesternvalue = CreateFont(stdwestfontface, stdfontsize, LogFontWeight.Normal, LogFontQuality.ClearType)
            ftmenuwesternbutton = CreateFont(stdwestfontface, stdfontsize, LogFontWeight.Bold, LogFontQuality.ClearType)
            ftboldarial = CreateFont("Arial", 20, LogFontWeight.Bold, LogFontQuality.ClearType)
        End If

        ' True is returned whenever the function completes, whether or not anything was loaded.
        dsts = True
        Return dsts
    End Function

    ''' <summary>
    ''' Resets availlang to a 21 by 21 grid before filling it; keepopendb leaves the database open
    ''' for the caller.
    ''' </summary>
    Public Function loadavailable(ByVal keepopendb As Boolean) As String(,)
        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\" & "language.SDF", "DB_PASSWORD_PLACEHOLDER")

        ReDim availlang(20, 20)
        Dim var2, var3 As Integer
        SQL.Get_Table("Available", availlang, var2, var3, "", "*", "")
        If Not keepopendb Then
            SQL.DB_Open(False, "", "")
        End If
        Return availlang
    End Function

    ''' <summary>
    ''' Returns the names stored from field 2 onward of the record matching languagecode
    ''' (case-insensitive), lowercased and comma-joined; with no match, the first record is used.
    ''' </summary>
    Public Function available(Optional ByVal languagecode As String = "english") As String
        Dim lineindex As Integer
        For i As Integer = 0 To UBound(availlang, 1)
            If LCase(availlang(0, i)) = languagecode.ToLower Then
                lineindex = i
                Exit For
            End If
        Next

        Dim availstr As String
        availstr = ""
        Dim i2 As Integer = 0
        ' At least field 2 is always taken; joining continues until the next field is empty, so
        ' fields "English","French","" give "english,french".
        Do
            availstr = availstr & LCase(availlang(i2 + 2, lineindex)) & ","
            i2 += 1

        Loop Until availlang(i2 + 2, lineindex) = ""
        ' Removes the trailing comma.
        availstr = availstr.Substring(0, availstr.Length - 1)
        Return availstr
    End Function


    ''' <summary>
    ''' Reads through the lang instance rather than Me, and picks names by language constant, with
    ''' standard languages first and then the optional ones enabled by distriblang bits.
    ''' </summary>
    Public Function selectablelanguages_string(Optional ByVal inenglish As Boolean = False) As String()
        Dim allavail() As String
        Dim availstr As String
        Dim availstr2 As String
        If inenglish Then
            allavail = lang.available("english").Split(","c)
        Else
            allavail = lang.available(lang.loaded).Split(","c)
        End If
        availstr = ""
        For i As Integer = 0 To UBound(lang.standardlanguages)
            availstr = availstr & allavail(lang.standardlanguages(i)) & ","
        Next
        For i As Integer = 0 To UBound(lang.optionallanguages)
            ' With distriblang = 2, only bit 1 is set, so Turkish is added and Russian is not.
            If config.service.distriblang And 2 ^ i Then
                availstr = availstr & allavail(lang.optionallanguages(i)) & ","
            End If
        Next
        ' Removes the trailing comma before splitting back into an array.
        availstr = availstr.Substring(0, availstr.Length - 1)

        availstr2 = availstr
        Return availstr2.Split(","c)
    End Function


    ''' <summary>
    ''' Gives the same languages in the same order as selectablelanguages_string, as constants
    ''' instead of names, so positions in the two results line up.
    ''' </summary>
    Public Function selectablelanguages_index() As Integer()
        ' The starting element is the spare slot, written over as the array grows; each new value
        ' goes to Length - 2.
        Dim selectablelang() As Integer = {0}
        For i As Integer = 0 To UBound(lang.standardlanguages)
            ReDim Preserve selectablelang(selectablelang.Length)
            selectablelang(selectablelang.Length - 2) = lang.standardlanguages(i)
        Next
        For i As Integer = 0 To UBound(lang.optionallanguages)
            If config.service.distriblang And 2 ^ i Then
                ReDim Preserve selectablelang(selectablelang.Length)
                selectablelang(selectablelang.Length - 2) = lang.optionallanguages(i)
            End If
        Next
        ' Drops the spare slot, so platform 1.2 with no optional bits gives exactly 8 entries.
        ReDim Preserve selectablelang(selectablelang.Length - 2)
        Return selectablelang
    End Function

    ''' <summary>
    ''' Concatenates the chosen dialog texts with no separator; no arguments gives "".
    ''' </summary>
    Public Function dialogsmulti(ByVal ParamArray dialogsitems() As Integer) As String
        Dim dialogsselected = ""
        For counter As Integer = LBound(dialogsitems) To UBound(dialogsitems)
            dialogsselected &= lang.dialogs(dialogsitems(counter))
        Next
        Return dialogsselected
    End Function

    ''' <summary>
    ''' The range is inclusive, so noofnextitems = 2 joins three entries starting at dialogsitem,
    ''' and 0 joins one.
    ''' </summary>
    Public Function dialogsnext(ByVal dialogsitem As Integer, ByVal noofnextitems As Integer) As String
        Dim dialogsselected = ""
        For counter As Integer = 0 To noofnextitems
            dialogsselected &= lang.dialogs(dialogsitem + counter)
        Next
        Return dialogsselected
    End Function


    ''' <summary>
    ''' Joins key references with commas and pads to at least four fields.
    ''' </summary>
    Public Function keyrefsmuli(ByVal ParamArray keyrefitems() As Integer) As String
        Dim counter As Integer
        Dim keyrefsstr As String = ""
        For counter = LBound(keyrefitems) To UBound(keyrefitems)
            keyrefsstr = keyrefsstr & lang.keyrefs(keyrefitems(counter)) & ","
        Next
        ' After the loop, counter equals the number of items, and one comma is added for each
        ' missing field up to four.
        If counter < 4 Then
            For counter = counter To 3
                keyrefsstr = keyrefsstr & ","
            Next
        End If
        ' Example: two items a and b become "a,b,,,", which trims to "a,b,," (four fields); no
        ' items give ",,,", and five items keep five fields.
        keyrefsstr = keyrefsstr.Substring(0, keyrefsstr.Length - 1)
        Return keyrefsstr
    End Function


    ''' <summary>
    ''' Indexes 0 to 3 map to off, on, no and yes; any other index gives "".
    ''' </summary>
    Public Function valuesinenglish(ByVal valindex As Integer, Optional ByVal uppercase As Boolean = False) As String
        Dim val As String = ""
        If valindex = 0 Then val = "off"
        If valindex = 1 Then val = "on"
        If valindex = 2 Then val = "no"
        If valindex = 3 Then val = "yes"
        If uppercase Then val = val.ToUpper
        Return val
    End Function

End Structure
