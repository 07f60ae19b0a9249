''' <summary>
''' Keeps the list of measurement method definitions and the settings that decide which method is
''' selected, and stores both in a configuration database. Each nested classmethod holds one
''' method's scale, temperature compensation, stability rule, up to three limits and six equation
''' constants, and writes itself out as a column list, a value list or name=value pairs for the
''' database helpers. loadfromdatabase rebuilds the list from table rows by column position, so that
''' order must match what output writes; add, edit, remove and save change single rows keyed by the
''' method's i. The list helpers read the shared object methods rather than Me. When hidenom is
''' nonzero they skip the first two items, and they count an item as visible when its active is
''' nonzero or users.protectionlevel is below 4.
''' </summary>
Public Class classmethods

    ''' <summary>
    ''' Used as a Boolean: when zero, initselectedmethod and validateselectedmethod treat index 0 as
    ''' the only valid selection. It is stored under the methods_usemethods lookup.
    ''' </summary>
    Public usemethods As Byte
    ''' <summary>
    ''' Positions in this list are what selected, returnmethodindex, findindex and
    ''' firstavailablemethodindex refer to, so removing an item shifts every later index down by
    ''' one.
    ''' </summary>
    Public items As New List(Of classmethod)
    ''' <summary>
    ''' Index into items, held as a Byte, so it cannot exceed 255. loadfromdatabase pulls it back
    ''' into range and remove adjusts it when an earlier item goes.
    ''' </summary>
    Public selected As Byte
    ''' <summary>
    ''' When nonzero, the counting, naming and first-available helpers start at index 2, leaving out
    ''' the two default methods that initialise creates at positions 0 and 1.
    ''' </summary>
    Public hidenom As Byte
    Public selectmeth As Byte '1 alphanumeric, 0 numeric (actually pages not qty)
    Public zeromode As Boolean
    Public spanmode As Boolean
    Public previousselected As Byte

    Public Const MAXMETHODS As Byte = 200

    Public Const METHODITEM_NORMAL As Byte = 0
    Public Const METHODITEM_SPAN As Byte = 1

    ''' <summary>
    ''' One method definition. Every persisted field has a matching column in the methods table,
    ''' written by output and read back by position in loadfromdatabase.
    ''' </summary>
    Public Class classmethod

        ''' <summary>
        ''' Database row key. add sets it to the table's largest i plus one, and save and edit
        ''' locate the row with an "i=" condition.
        ''' </summary>
        Public i As Long
        Public name As String
        ''' <summary>
        ''' A zero value hides the method from users whose protection level is 4 or higher.
        ''' validateselectedmethod accepts only the value 1.
        ''' </summary>
        Public active As Byte = 1


        ''' <summary>
        ''' A scale name that is looked up in scales by findindex; scaleequation also matches six
        ''' names literally.
        ''' </summary>
        Public scale As String
        Public tc As String
        Public settemp As Single
        Public stability As New classstability
        Public limits As New classlimits
        ''' <summary>
        ''' An upper bound of 6 gives seven elements, 0 to 6. output and loadfromdatabase handle
        ''' only 0 to 5 (table columns 19 to 24).
        ''' </summary>
        Public eqconsts(6) As Single
        ''' <summary>
        ''' loadfromdatabase caps this at instrument.maxresol, and forces it to that maximum for
        ''' methods named "zero" or "span".
        ''' </summary>
        Public resol As Byte '0 = 0.0, 1 = 0.00...3 = 0.000
        Public secmode As secomodes
        Public secscale As String
        Public sectc As String
        Public secresol As Byte
        Public multi As Single
        Public tubelength As Single
        Public range As Integer
        ''' <summary>
        ''' On load, a wavelength that is not in digipol.filters.available is replaced with the
        ''' first filter's wavelength and saved straight back.
        ''' </summary>
        Public wavelength As Integer = 589
        Public scans As Integer = 1
        Public resoltemp As Integer
        ''' <summary>
        ''' A 50x50 image filled in by loadpicture. This object disposes the old bitmap whenever it
        ''' is replaced.
        ''' </summary>
        Public idbitmap As Bitmap

        ''' <summary>
        ''' Gives the .NET format used for settemp in stabilitysummary: 0 gives one decimal and any
        ''' other value gives two. For example, 20.456 with resoltemp 1 shows as "20.46".
        ''' </summary>
        Public Function resoltempstring() As String

            If resoltemp = 0 Then
                Return "0.0"
            Else
                Return "0.00"
            End If

        End Function
        ''' <summary>
        ''' Takes the number format code from this method's scale entry, lets optics.calcnumformat
        ''' adjust it for resol, and converts the result into a .NET format string. It needs scale
        ''' to name an existing scale entry.
        ''' </summary>
        Public Function scalereadingformatstring() As String

            Return dformToStringFormat(optics.calcnumformat(returnscale.dform, resol, 1.33, 1.58))

        End Function
        Public Function returnscale() As classscales.classscale

            ' Unlike scaleequation, this does not check for a -1 result from findindex, so scale
            ' must name an existing entry before this is called.
            Return scales.items(scales.findindex(scale, True))

        End Function

        Public Function returntc() As classtcs.classtc

            ' tc must name an existing entry in tcs, because the index returned by findindex is
            ' used directly.
            Return tcs.items(tcs.findindex(tc))

        End Function

        ''' <summary>
        ''' Six fixed scale names map straight to optics constants without looking at the scales
        ''' list. Any other name takes the equation of its scales entry, and a name that is not
        ''' found falls back to SCALEI_A. For example, "purity" gives SCALEI_PU, while a name
        ''' missing from scales gives SCALEI_A.
        ''' </summary>
        Public Function scaleequation() As Integer

            Select Case scale
                Case "specif. rotation"
                    Return optics.SCALEI_SR
                Case "specif. rotation-m"
                    Return optics.SCALEI_SRM
                Case "conc. (g/cm3)"
                    Return optics.SCALEI_CON
                Case "purity"
                    Return optics.SCALEI_PU
                Case "% inv sucrose"
                    Return optics.SCALEI_PI
                Case "% change"
                    Return optics.SCALEI_PC
                Case Else
                    If scales.findindex(scale, True) > -1 Then
                        Return scales.items(scales.findindex(scale, True)).equation
                    Else
                        Return optics.SCALEI_A
                    End If
            End Select

        End Function

        ''' <summary>
        ''' Tries four file names in this order: method_&lt;name&gt;.png, method_&lt;name&gt;.jpg,
        ''' method-&lt;name&gt;.png and method-&lt;name&gt;.jpg. Each existing file that is exactly
        ''' 50x50 replaces the bitmap loaded before it, so the last one that qualifies wins. The
        ''' function returns True when either .png name exists, whatever its size; the .jpg names
        ''' affect only idbitmap.
        ''' </summary>
        Public Function loadpicture(Optional ByVal forceload As Boolean = False) As Boolean

            Dim tmppicture As Bitmap
            Dim tmpfilename As String

            loadpicture = False

            ' A bitmap that is already loaded is kept unless forceload is passed, so repeated
            ' calls do not read the card again.
            If idbitmap Is Nothing Or forceload = True Then

                tmpfilename = "\SDMemory\ADP600\User\Pictures\method_" & name & ".png"
                If System.IO.File.Exists(tmpfilename) Then
                    tmppicture = New Bitmap(tmpfilename)
                    ' Images of any other size are disposed at once, which releases the image and
                    ' its file instead of leaving them open until garbage collection.
                    If tmppicture.Width = 50 And tmppicture.Height = 50 Then
                        ' The previous bitmap is disposed before its reference is overwritten,
                        ' because nothing else holds it.
                        If idbitmap IsNot Nothing Then idbitmap.Dispose()
                        idbitmap = tmppicture
                    Else
                        tmppicture.Dispose()
                    End If
                    loadpicture = True
                End If

                tmpfilename = "\SDMemory\ADP600\User\Pictures\method_" & name & ".jpg"
                If System.IO.File.Exists(tmpfilename) Then
                    tmppicture = New Bitmap(tmpfilename)
                    If tmppicture.Width = 50 And tmppicture.Height = 50 Then
                        If idbitmap IsNot Nothing Then idbitmap.Dispose()
                        idbitmap = tmppicture
                    Else
                        tmppicture.Dispose()
                    End If
                End If

                tmpfilename = "\SDMemory\ADP600\User\Pictures\method-" & name & ".png"
                If System.IO.File.Exists(tmpfilename) Then
                    tmppicture = New Bitmap(tmpfilename)
                    If tmppicture.Width = 50 And tmppicture.Height = 50 Then
                        If idbitmap IsNot Nothing Then idbitmap.Dispose()
                        idbitmap = tmppicture
                    Else
                        tmppicture.Dispose()
                    End If
                    loadpicture = True
                End If

                tmpfilename = "\SDMemory\ADP600\User\Pictures\method-" & name & ".jpg"
                If System.IO.File.Exists(tmpfilename) Then
                    tmppicture = New Bitmap(tmpfilename)
                    If tmppicture.Width = 50 And tmppicture.Height = 50 Then
                        If idbitmap IsNot Nothing Then idbitmap.Dispose()
                        idbitmap = tmppicture
                    Else
                        tmppicture.Dispose()
                    End If
                End If

            End If

        End Function

        ''' <summary>
        ''' output tests only columnsonly and dataonly; every other member, including xml and
        ''' columnsonlycompact, produces the name=value form.
        ''' </summary>
        Public Enum outputmodes
            columnsonly
            dataonly
            columndata
            columnsonlycompact
            xml
        End Enum

        ''' <summary>
        ''' Builds one comma-separated string and removes the final comma at the end. columnsonly
        ''' and dataonly must list fields in the same order, because Add_To_Table pairs them and
        ''' loadfromdatabase reads columns by position. With name and i included, name is column 0,
        ''' the limit slots are 10 to 18, the eqconsts are 19 to 24, secmode is 25 and i is 35. For
        ''' example, limits_1_lower is column 10 + 1*3 + 1 = 14.
        ''' </summary>
        Public Function output(ByVal outputmode As outputmodes, Optional ByVal includename As Boolean = True, Optional ByVal includei As Boolean = True) As String

            Dim tmpstring As String = ""
            Dim tmplimit As New classlimits.classlimititem
            Dim tmplimit2 As New classlimits.classlimititem
            Dim counter As Byte

            If outputmode = outputmodes.columnsonly Then

                If includename = True Then
                    tmpstring = "name,"
                End If
                tmpstring = tmpstring & "active,scale,tc,settemp,resol,stab_mode,stab_parameter,stab_value,stab_noof,"
                tmpstring = tmpstring & "limits_0_parameter,limits_0_lower,limits_0_upper,"
                tmpstring = tmpstring & "limits_1_parameter,limits_1_lower,limits_1_upper,"
                tmpstring = tmpstring & "limits_2_parameter,limits_2_lower,limits_2_upper,"
                tmpstring = tmpstring & "eqconst_0,eqconst_1,"
                tmpstring = tmpstring & "eqconst_2,eqconst_3,eqconst_4,eqconst_5,"
                tmpstring = tmpstring & "secmode,secscale,sectc,secresol,"
                tmpstring = tmpstring & "resoltemp,"
                tmpstring = tmpstring & "multi,tubelength,range,wavelength,scans,"
                If includei = True Then
                    tmpstring = tmpstring & "i,"
                End If

            ElseIf outputmode = outputmodes.dataonly Then

                If includename = True Then
                    ' String fields go through FormatString and are wrapped in single quotes;
                    ' numeric fields are written unquoted with ToString.
                    tmpstring = "'" & FormatString(name) & "',"
                End If
                tmpstring = tmpstring & active.ToString & ","
                tmpstring = tmpstring & "'" & FormatString(scale) & "',"
                tmpstring = tmpstring & "'" & FormatString(tc) & "',"
                tmpstring = tmpstring & settemp.ToString & ","
                tmpstring = tmpstring & resol.ToString & ","
                tmpstring = tmpstring & stability.mode.ToString & ","
                tmpstring = tmpstring & stability.parameter.ToString & ","
                tmpstring = tmpstring & stability.value.ToString & ","
                tmpstring = tmpstring & stability.noof.ToString & ","
                ' Exactly three limit slots are always written, so every row has the same number
                ' of columns. With one limit, slots 1 and 2 are written as 99,0,0, which
                ' loadfromdatabase then skips.
                For counter = 0 To 2
                    If counter < limits.items.Count Then
                        tmplimit = limits.items.Item(counter)
                    Else
                        ' tmplimit2 is one placeholder that is reused for every empty slot. Its
                        ' fields are reset each time, so earlier slots have no effect.
                        tmplimit = tmplimit2
                        tmplimit.parameter = classlimits.parameters.notset
                        tmplimit.upper = 0
                        tmplimit.lower = 0
                    End If
                    ' The enum is written as its Byte value, so notset appears as 99.
                    tmpstring = tmpstring & Convert.ToByte(tmplimit.parameter).ToString & ","
                    tmpstring = tmpstring & tmplimit.lower.ToString & ","
                    tmpstring = tmpstring & tmplimit.upper.ToString & ","
                Next counter
                For counter = 0 To 5
                    tmpstring = tmpstring & eqconsts(counter).ToString & ","
                Next counter
                tmpstring = tmpstring & Convert.ToByte(secmode).ToString & ","

                tmpstring = tmpstring & "'" & FormatString(secscale) & "',"
                tmpstring = tmpstring & "'" & FormatString(sectc) & "',"
                tmpstring = tmpstring & secresol.ToString & ","

                tmpstring = tmpstring & resoltemp.ToString & ","
                tmpstring = tmpstring & multi.ToString & ","
                tmpstring = tmpstring & tubelength.ToString & ","
                tmpstring = tmpstring & range.ToString & ","
                tmpstring = tmpstring & wavelength.ToString & ","
                tmpstring = tmpstring & scans.ToString & ","
                If includei = True Then
                    tmpstring = tmpstring & i.ToString & ","
                End If

            Else

                ' Used for Edit_Table's SET list. Here i is always included whatever includei
                ' says, the fields are matched by name so their order does not matter, and
                ' resoltemp is the only numeric field wrapped in quotes.
                If includename = True Then
                    tmpstring = "name='" & FormatString(name) & "',"
                End If
                tmpstring = tmpstring & "active=" & active.ToString & ","
                tmpstring = tmpstring & "scale='" & FormatString(scale) & "',"
                tmpstring = tmpstring & "tc='" & FormatString(tc) & "',"
                tmpstring = tmpstring & "settemp=" & settemp.ToString & ","
                tmpstring = tmpstring & "resol=" & resol.ToString & ","

                tmpstring = tmpstring & "stab_mode=" & stability.mode.ToString & ","
                tmpstring = tmpstring & "stab_parameter=" & stability.parameter.ToString & ","
                tmpstring = tmpstring & "stab_value=" & stability.value.ToString & ","
                tmpstring = tmpstring & "stab_noof=" & stability.noof.ToString & ","
                For counter = 0 To 2
                    If counter < limits.items.Count Then
                        tmplimit = limits.items.Item(counter)
                    Else
                        tmplimit = tmplimit2
                        tmplimit.parameter = classlimits.parameters.notset
                        tmplimit.upper = 0
                        tmplimit.lower = 0
                    End If
                    ' Chr(counter + 48) gives the digit character, so counter 1 becomes Chr(49) =
                    ' "1" and the result is "limits_1_parameter=...".
                    tmpstring = tmpstring & "limits_" & Chr(counter + 48) & "_parameter=" & Convert.ToByte(tmplimit.parameter).ToString & ","
                    tmpstring = tmpstring & "limits_" & Chr(counter + 48) & "_lower=" & tmplimit.lower.ToString & ","
                    tmpstring = tmpstring & "limits_" & Chr(counter + 48) & "_upper=" & tmplimit.upper.ToString & ","
                Next counter

                For counter = 0 To 5
                    tmpstring = tmpstring & "eqconst_" & Chr(counter + 48) & "=" & eqconsts(counter).ToString & ","
                Next counter

                tmpstring = tmpstring & "secmode=" & Convert.ToByte(secmode).ToString & ","
                tmpstring = tmpstring & "secscale='" & FormatString(secscale) & "',"
                tmpstring = tmpstring & "sectc='" & FormatString(sectc) & "',"
                tmpstring = tmpstring & "secresol=" & secresol.ToString & ","
                tmpstring = tmpstring & "i=" & i.ToString & ","

                tmpstring = tmpstring & "tubelength=" & tubelength.ToString & ","
                tmpstring = tmpstring & "range=" & range.ToString & ","
                tmpstring = tmpstring & "multi=" & multi.ToString & ","
                tmpstring = tmpstring & "wavelength=" & wavelength.ToString & ","
                tmpstring = tmpstring & "scans=" & scans.ToString & ","
                tmpstring = tmpstring & "resoltemp='" & resoltemp.ToString & "',"

            End If

            ' Every branch ends each field with a comma and always writes at least the active
            ' field, so the string is never empty when the last character is removed.
            tmpstring = tmpstring.Substring(0, tmpstring.Length - 1)

            Return tmpstring

        End Function

        ''' <summary>
        ''' Builds a short line with name, scale, tc, settemp, wavelength and scans for display or
        ''' export. The optional double quotes (Chr(34)) surround only the text fields. With
        ''' includelastcomma False, the trailing comma and a one-character spacer are removed: with
        ''' spaceaftercomma " ", the ending "589, 1, " becomes "589, 1".
        ''' </summary>
        Public Function outputcsvbasic(ByVal includename As Boolean, _
            Optional ByVal includelastcomma As Boolean = True, Optional ByVal spaceaftercomma As String = "", _
            Optional ByVal doublequotesaroundstrings As Boolean = False) As String

            Dim tmpstring As String = ""
            Dim str2 As String = ""

            If doublequotesaroundstrings = True Then
                str2 = Chr(34)
            End If
            If includename = True Then
                tmpstring = str2 & name & str2 & "," & spaceaftercomma
            End If
            ' Degree signs in the scale name become apostrophes, so "angular (°a)" is written as
            ' "angular ('a)".
            tmpstring = tmpstring & str2 & scale.Replace("°", "'") & str2 & "," & spaceaftercomma
            tmpstring = tmpstring & str2 & tc & str2 & "," & spaceaftercomma
            tmpstring = tmpstring & settemp.ToString & "," & spaceaftercomma
            tmpstring = tmpstring & wavelength.ToString & "," & spaceaftercomma
            tmpstring = tmpstring & scans.ToString & "," & spaceaftercomma

            If includelastcomma = False Then
                tmpstring = tmpstring.Substring(0, tmpstring.Length - 1)
                If spaceaftercomma.Length = 1 Then
                    tmpstring = tmpstring.Substring(0, tmpstring.Length - 1)
                End If
            End If

            Return tmpstring

        End Function

        ''' <summary>
        ''' Copies every persisted field into dest. It builds new limit items and sets dest's own
        ''' stability fields, so the two methods share no limit or stability objects afterwards.
        ''' idbitmap is not copied.
        ''' </summary>
        Public Sub copycontents(ByRef dest As classmethod)

            Dim counter As Integer
            Dim newitem As classlimits.classlimititem

            dest.name = name
            dest.active = active
            dest.resol = resol
            dest.resoltemp = resoltemp

            dest.scale = scale
            dest.tc = tc
            dest.secmode = secmode
            dest.secresol = secresol
            dest.secscale = secscale
            dest.sectc = sectc

            dest.settemp = settemp

            ' Uses dest's bound; both arrays are declared with an upper bound of 6, so the same
            ' seven elements are copied.
            For counter = 0 To UBound(dest.eqconsts)
                dest.eqconsts(counter) = eqconsts(counter)
            Next counter
            dest.limits.items.Clear()
            For counter = 0 To limits.items.Count - 1
                newitem = New classlimits.classlimititem
                newitem.lower = limits.items.Item(counter).lower
                newitem.upper = limits.items.Item(counter).upper
                newitem.parameter = limits.items.Item(counter).parameter
                dest.limits.items.Add(newitem)
            Next counter
            dest.stability.mode = stability.mode
            dest.stability.noof = stability.noof
            dest.stability.parameter = stability.parameter
            dest.stability.value = stability.value

            dest.i = i

            dest.tubelength = tubelength
            dest.range = range
            dest.multi = multi
            dest.wavelength = wavelength
            dest.scans = scans
            dest.resoltemp = resoltemp

        End Sub

        ''' <summary>
        ''' Checks every field in turn without stopping early, and returns True when any one
        ''' differs. active, resol, scale, tc, resoltemp, tubelength, range, multi, wavelength and
        ''' scans are always compared; checkbasiconly skips the rest, and compareactive False skips
        ''' active.
        ''' </summary>
        Public Function different(ByRef comparedto As classmethod, Optional ByVal checkbasiconly As Boolean = False, Optional ByVal compareactive As Boolean = True) As Boolean

            Dim counter As Integer

            different = False
            If compareactive = True Then
                If comparedto.active <> active Then
                    different = True
                End If
            End If
            If comparedto.resol <> resol Then
                different = True
            End If
            If comparedto.scale <> scale Then
                different = True
            End If
            If comparedto.tc <> tc Then
                different = True
            End If
            If comparedto.resoltemp <> resoltemp Then
                different = True
            End If
            If checkbasiconly = False Then
                If comparedto.name <> name Then
                    different = True
                End If

                If comparedto.secmode <> secmode Then
                    different = True
                End If

                If comparedto.secresol <> secresol Then
                    different = True
                End If
                If comparedto.secscale <> secscale Then
                    different = True
                End If
                If comparedto.sectc <> sectc Then
                    different = True
                End If

                If comparedto.settemp <> settemp Then
                    different = True
                End If
                For counter = 0 To UBound(comparedto.eqconsts)
                    If comparedto.eqconsts(counter) <> eqconsts(counter) Then
                        different = True
                    End If
                Next counter
                ' Limits are compared by count first, then in pairs by position, so the same
                ' limits stored in a different order count as different.
                If comparedto.limits.items.Count <> limits.items.Count Then
                    different = True
                Else
                    For counter = 0 To limits.items.Count - 1
                        If comparedto.limits.items.Item(counter).lower <> limits.items.Item(counter).lower Then
                            different = True
                        End If
                        If comparedto.limits.items.Item(counter).upper <> limits.items.Item(counter).upper Then
                            different = True
                        End If
                        If comparedto.limits.items.Item(counter).parameter <> limits.items.Item(counter).parameter Then
                            different = True
                        End If
                    Next counter
                End If
                If comparedto.stability.mode <> stability.mode Then
                    different = True
                End If
                If comparedto.stability.noof <> stability.noof Then
                    different = True
                End If
                If comparedto.stability.parameter <> stability.parameter Then
                    different = True
                End If
                If comparedto.stability.value <> stability.value Then
                    different = True
                End If

                If comparedto.i <> i Then
                    different = True
                End If
            End If

            ' These fields sit outside the checkbasiconly block, so they are compared even in the
            ' basic check.
            If comparedto.tubelength <> tubelength Then
                different = True
            End If
            If comparedto.range <> range Then
                different = True
            End If
            If comparedto.multi <> multi Then
                different = True
            End If
            If comparedto.wavelength <> wavelength Then
                different = True
            End If
            If comparedto.scans <> scans Then
                different = True
            End If
            If comparedto.resoltemp <> resoltemp Then
                different = True
            End If

        End Function

        ''' <summary>
        ''' Updates this method's row, found by i, with the name=value form. keepdbopen leaves the
        ''' connection open for a caller that is already inside a database session, as
        ''' loadfromdatabase is when it calls save(True) during its read loop. The return value is
        ''' True in every case.
        ''' </summary>
        Public Function save(Optional ByVal keepdbopen As Boolean = False) As Boolean

            DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<db-password>")
            Edit_Table("methods", output(outputmodes.columndata), "i=" & i.ToString)
            If keepdbopen = False Then
                DB_Open(False, "", "")
            End If
            save = True

        End Function

        ''' <summary>
        ''' Produces name, scale id, tc id, wavelength, settemp, scans, the stability mode word, and
        ''' "none" or "set" for limits, with ",active" or ",inactive" added only at the cfr
        ''' protection level. stability.mode indexes a three-entry array, so it must be 0, 1 or 2,
        ''' and scale and tc must both exist in their lists.
        ''' </summary>
        Public Function summary() As String

            Dim tempsummary As String
            Dim stabmodestr() As String = {"none", "delay", "temp"}

            tempsummary = ""
            tempsummary = name & ","
            tempsummary = tempsummary & scales.items(scales.findindex(scale, True)).id & ","
            tempsummary = tempsummary & tcs.items(tcs.findindex(tc)).id & ","
            tempsummary = tempsummary & wavelength.ToString & ","
            tempsummary = tempsummary & settemp.ToString & ","
            tempsummary = tempsummary & scans.ToString & ","
            tempsummary = tempsummary & stabmodestr(stability.mode) & ","
            If limits.items.Count = 0 Then
                tempsummary = tempsummary & "none"
            Else
                tempsummary = tempsummary & "set"
            End If
            If users.protectionlevel = classusers.protectionlevels.cfr Then
                If active <> 0 Then
                    tempsummary = tempsummary & ",active"
                Else
                    tempsummary = tempsummary & ",inactive"
                End If
            End If

            Return tempsummary

        End Function
        ''' <summary>
        ''' Describes the stability rule in words. For example, delay mode with value 30 gives
        ''' "delay (30 seconds)". Temp mode with value 0.1, settemp 20, resoltemp 0 and noof 5 gives
        ''' "temp (within 0.10 of 20.0°C over 5 seconds)". A mode outside the three constants gives
        ''' an empty string.
        ''' </summary>
        Public Function stabilitysummary() As String

            stabilitysummary = ""
            If stability.mode = classstability.STABNONE Then
                stabilitysummary = "none"
            ElseIf stability.mode = classstability.STABDELAY Then
                stabilitysummary = "delay (" & stability.value.ToString & " seconds)"
            ElseIf stability.mode = classstability.STABTEMP Then
                stabilitysummary = "temp (within " _
                    & stability.value.ToString("0.00") & " of " & settemp.ToString(resoltempstring) & _
                    "°C over " & stability.noof.ToString & " seconds)"
            End If

        End Function


        Public Function limitssummary() As String

            Dim param() As String = {"reading", "temp", "od", "free"}
            Dim counter As Integer

            limitssummary = ""
            If limits.items.Count = 0 Then
                limitssummary = "none"
            Else
                For counter = 0 To limits.items.Count - 1
                    limitssummary = limitssummary & param(limits.items.Item(counter).parameter) & _
                        " " & limits.items.Item(counter).lower.ToString & " to " & _
                            limits.items.Item(counter).upper.ToString
                    If counter < (limits.items.Count - 1) Then
                        limitssummary = limitssummary & ", "
                    End If
                Next counter
            End If

        End Function
        ''' <summary>
        ''' Stored in the database as its Byte value through Convert.ToByte.
        ''' </summary>
        Public Enum secomodes As Byte
            none
            sec
            equal
        End Enum


        ''' <summary>
        ''' mode holds one of the STAB mode constants and parameter one of the STABPARA constants.
        ''' stabilitysummary reads value as seconds in delay mode and as the tolerance around
        ''' settemp in temp mode, with noof as the number of seconds.
        ''' </summary>
        Public Class classstability

            Public mode As Byte
            Public parameter As Byte
            Public value As Single
            Public noof As Byte

            Public Const STABNONE As Byte = 0
            Public Const STABDELAY As Byte = 1
            Public Const STABTEMP As Byte = 2

            Public Const STABPARAREAD As Byte = 0
            Public Const STABPARATEMP As Byte = 1
            Public Const STABPARAQUAL As Byte = 2
            Public Const STABPARARI As Byte = 3

            ''' <summary>
            ''' Copies the four fields by value, so this object and source stay independent
            ''' afterwards.
            ''' </summary>
            Public Sub copy(ByVal source As classstability)

                mode = source.mode
                parameter = source.parameter
                value = source.value
                noof = source.noof

            End Sub

        End Class

        ''' <summary>
        ''' Only the first three items are written by output, and loadfromdatabase rebuilds at most
        ''' three.
        ''' </summary>
        Public Class classlimits
            'Contains the limits for a particular method.
            'At the moment only one limit category is implemented,
            'that of a warning limit. This can be a lower limit or upper limit (or both)
            'for a specific reading parameter (ie concentration, temp, abs energy reading...
            'Can be expanded later for passfail limits (for now set all as warning limits).

            Public items As New List(Of classlimititem)


            Public Class classlimititem

                Public parameter As parameters
                Public lower As Single
                Public upper As Single

            End Class

            ''' <summary>
            ''' The stored values are 0, 1, 2 and 99. loadfromdatabase keeps a slot only when its
            ''' value is below notset. limitmin and limitmax are aliases of reading and quality,
            ''' marking the first and last real parameters.
            ''' </summary>
            Public Enum parameters As Byte
                reading
                temp
                quality
                notset = 99
                ' the range a limit's parameter steps through
                limitmin = reading
                limitmax = quality
            End Enum

        End Class

    End Class

    ''' <summary>
    ''' Reads the shared methods object, not Me. selected must be within items, and
    ''' validateselectedmethod checks this.
    ''' </summary>
    Public Function selectedmethod() As classmethod

        Return methods.items(methods.selected)

    End Function

    ''' <summary>
    ''' Returns the first item with an exact name match that is also visible. A hidden item with
    ''' that name is passed over and the search continues, so a later visible item with the same
    ''' name would be returned. hidenom is ignored here.
    ''' </summary>
    Public Function returnmethodindex(ByVal name As String) As Integer
        'returns the index of the specific method.. if not found returns -1
        'used for retrieving method by name

        Dim counter As Integer

        returnmethodindex = -1

        For counter = 0 To methods.items.Count - 1
            If name = methods.items.Item(counter).name Then
                If (methods.items.Item(counter).active <> 0) Or (users.protectionlevel < 4) Then
                    returnmethodindex = counter
                    Exit For
                End If
            End If
        Next counter

    End Function

    ''' <summary>
    ''' index is a position among visible methods only, not a list index. The String is converted
    ''' implicitly when compared with counterb. For example, with hidenom set, protection level 4
    ''' and item 3 inactive, the visible items are 2, 4, ...; an index of "1" returns item 4's name.
    ''' An index past the end returns "not found".
    ''' </summary>
    Public Function returnmethodname(ByVal index As String) As String
        'Returns the name of the method of a specific index...
        'ignores the norm/span methods

        Dim countera As Integer
        Dim counterb As Integer
        Dim firstindex As Integer

        counterb = 0
        firstindex = 0
        returnmethodname = "not found"
        If methods.hidenom <> 0 Then
            firstindex = 2
        End If
        For countera = firstindex To methods.items.Count - 1
            If methods.items.Item(countera).active <> 0 Or users.protectionlevel < 4 Then
                If counterb = index Then
                    returnmethodname = methods.items.Item(countera).name
                    Exit For
                Else
                    counterb = counterb + 1
                End If
            End If
        Next countera

    End Function
    ''' <summary>
    ''' Counts visible items, starting at index 2 when hidenom is set, using the same visibility
    ''' rule as returnmethodname.
    ''' </summary>
    Public Function noofactivemethods() As Integer

        Dim counter As Integer
        Dim firstindex As Integer

        firstindex = 0
        noofactivemethods = 0
        If methods.hidenom <> 0 Then
            firstindex = 2
        End If
        For counter = firstindex To methods.items.Count - 1
            If methods.items.Item(counter).active <> 0 Or users.protectionlevel < 4 Then
                noofactivemethods = noofactivemethods + 1
            End If
        Next counter

    End Function

    ''' <summary>
    ''' Returns the list index, not the visible position, of the first visible item from the
    ''' starting index. For example, with hidenom set and item 2 inactive at protection level 4, it
    ''' returns 3. When nothing is visible it returns 0.
    ''' </summary>
    Public Function firstavailablemethodindex() As Integer

        Dim counter As Integer
        Dim firstindex As Integer

        firstindex = 0
        firstavailablemethodindex = 0
        If methods.hidenom <> 0 Then
            firstindex = 2
        End If
        For counter = firstindex To methods.items.Count - 1
            If methods.items.Item(counter).active <> 0 Or users.protectionlevel < 4 Then
                firstavailablemethodindex = counter
                Exit For
            End If
        Next counter

    End Function

    ''' <summary>
    ''' Pauses data collection if it is running, clears and rebuilds items from the methods table,
    ''' reads the four selection settings, pulls selected back into range, restarts collection and
    ''' closes the database. The final result reflects the last settings lookup, methods_selectmeth,
    ''' not the table read.
    ''' </summary>
    Public Function loadfromdatabase() As Boolean

        Dim noofcolumns As Integer
        Dim nooflines As Integer
        Dim counter As Integer
        Dim tmpstring As String = ""
        Dim tempmethod As classmethod
        ' Get_Table fills this with the column as the first index and the row as the second, so
        ' there is room for 41 columns and 201 rows.
        Dim tempmethoddata(40, 200) As String
        Dim counter2 As Integer
        Dim wason As Boolean
        Dim tmpresult As Integer

        ' Collection is told to finish and polled every 500 ms until it stops, so it does not run
        ' while the list is cleared and rebuilt.
        wason = digiTECCollect.running
        If wason = True Then
            digiTECCollect.finish = True
            Do Until digiTECCollect.running = False
                System.Threading.Thread.Sleep(500)
            Loop
        End If

        DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<db-password>")
        methods.items.Clear()

        tempmethod = New classmethod
        ' The column list comes from a blank method's columnsonly output with name and i included,
        ' so the positional reads below match it exactly.
        tmpresult = Get_Table("methods", tempmethoddata, noofcolumns, nooflines, "i", tempmethod.output(classmethod.outputmodes.columnsonly), "")
        If tmpresult <> 0 Then

            For counter = 0 To nooflines - 1

                tempmethod = New classmethod
                tempmethod.name = tempmethoddata(0, counter)
                ' Each text cell is converted implicitly to the field's type. An empty or
                ' non-numeric cell in a numeric column throws an InvalidCastException.
                tempmethod.active = tempmethoddata(1, counter)
                tempmethod.scale = tempmethoddata(2, counter)
                tempmethod.tc = tempmethoddata(3, counter)
                tempmethod.settemp = tempmethoddata(4, counter)
                tempmethod.resol = tempmethoddata(5, counter)

                tempmethod.stability.mode = tempmethoddata(6, counter)
                tempmethod.stability.parameter = tempmethoddata(7, counter)
                tempmethod.stability.value = tempmethoddata(8, counter)
                tempmethod.stability.noof = tempmethoddata(9, counter)

                Dim templimit As classmethod.classlimits.classlimititem
                tempmethod.limits.items.Clear()
                counter2 = 0
                ' Reads the three limit slots at columns 10 + 3k to 12 + 3k; slot 2 uses columns
                ' 16, 17 and 18. Slots whose parameter is notset (99) are dropped, so a method
                ' saved with one limit reloads with one.
                Do
                    templimit = New classmethod.classlimits.classlimititem
                    templimit.parameter = tempmethoddata(10 + (counter2 * 3), counter)
                    templimit.lower = tempmethoddata(11 + (counter2 * 3), counter)
                    templimit.upper = tempmethoddata(12 + (counter2 * 3), counter)

                    If templimit.parameter < classmethod.classlimits.parameters.notset Then
                        tempmethod.limits.items.Add(templimit)
                    End If
                    counter2 = counter2 + 1
                Loop While counter2 <= 2

                For counter2 = 0 To 5
                    tempmethod.eqconsts(counter2) = tempmethoddata(19 + counter2, counter)
                Next counter2


                tempmethod.secmode = tempmethoddata(25, counter)
                tempmethod.secscale = tempmethoddata(26, counter)
                tempmethod.sectc = tempmethoddata(27, counter)
                tempmethod.secresol = tempmethoddata(28, counter)

                tempmethod.resoltemp = tempmethoddata(29, counter)

                tempmethod.multi = tempmethoddata(30, counter)
                tempmethod.tubelength = tempmethoddata(31, counter)
                tempmethod.range = tempmethoddata(32, counter)
                tempmethod.wavelength = tempmethoddata(33, counter)
                tempmethod.scans = tempmethoddata(34, counter)

                tempmethod.i = tempmethoddata(35, counter)

                ' Caps both resolutions at what the instrument supports, and forces the maximum
                ' resolution on methods named "zero" or "span".
                If tempmethod.resol > instrument.maxresol Then
                    tempmethod.resol = instrument.maxresol
                End If
                If tempmethod.secresol > instrument.maxresol Then
                    tempmethod.secresol = instrument.maxresol
                End If
                If tempmethod.name = "zero" Or tempmethod.name = "span" Then
                    tempmethod.resol = instrument.maxresol
                End If


                ' The wavelength is compared as text against the available filter list. When it is
                ' not found, it is replaced with the first filter's wavelength and written back at
                ' once; save(True) keeps the connection open for the rest of this read.
                If digipol.filters.available.Contains(tempmethod.wavelength.ToString) = False Then

                    tempmethod.wavelength = digipol.filters.items.Item(0).wavelength
                    tempmethod.save(True)

                End If


                If tempmethod.resol > instrument.maxresol Then
                    tempmethod.resol = instrument.maxresol
                End If
                If tempmethod.secresol > instrument.maxresol Then
                    tempmethod.secresol = instrument.maxresol
                End If
                If tempmethod.name = "zero" Or tempmethod.name = "span" Then
                    tempmethod.resol = instrument.maxresol
                End If

                ' Loads the picture before the method joins the list, so idbitmap is already
                ' filled when callers first see it.
                tempmethod.loadpicture()

                methods.items.Add(tempmethod)

            Next counter

        End If
        ' Each setting is changed only when its lookup succeeds, so a missing key leaves the
        ' current value in place. Convert.ToByte throws on non-numeric or out-of-range text.
        tmpresult = Get_Text_Generic("value", "config", "lookup='methods_usemethods'", tmpstring)
        If tmpresult <> 0 Then
            methods.usemethods = Convert.ToByte(tmpstring)
        End If
        tmpresult = Get_Text_Generic("value", "config", "lookup='methods_selected'", tmpstring)
        If tmpresult <> 0 Then
            methods.selected = Convert.ToByte(tmpstring)
        End If
        tmpresult = Get_Text_Generic("value", "config", "lookup='methods_hidenom'", tmpstring)
        If tmpresult <> 0 Then
            methods.hidenom = Convert.ToByte(tmpstring)
        End If
        tmpresult = Get_Text_Generic("value", "config", "lookup='methods_selectmeth'", tmpstring)
        If tmpresult <> 0 Then
            methods.selectmeth = Convert.ToByte(tmpstring)
        End If
        ' An out-of-range selection falls back to 2 when hidenom is set and there are more than
        ' two items, and to 0 otherwise. For example, selected 5 with 3 items and hidenom set
        ' gives 2.
        If methods.selected >= methods.items.Count Then
            If hidenom Then
                If methods.items.Count > 2 Then
                    methods.selected = 2
                Else
                    methods.selected = 0
                End If
            Else
                methods.selected = 0
            End If
        End If

        ' Collection restarts only if it was running on entry, so a stopped collector stays
        ' stopped.
        If wason = True Then
            digiTECCollect.start()
        End If

        DB_Open(False, "", "")

        loadfromdatabase = tmpresult <> 0

    End Function

    ''' <summary>
    ''' Writes the four selection settings under the same lookup keys that loadfromdatabase reads.
    ''' </summary>
    Public Function savesettingstodatabase() As Boolean

        DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<db-password>")

        Set_Text_Generic("value", "config", "lookup='methods_selectmeth'", methods.selectmeth.ToString)

        Set_Text_Generic("value", "config", "lookup='methods_usemethods'", methods.usemethods.ToString)

        Set_Text_Generic("value", "config", "lookup='methods_selected'", methods.selected.ToString)

        Set_Text_Generic("value", "config", "lookup='methods_hidenom'", methods.hidenom.ToString)

        DB_Open(False, "", "")

    End Function

    ''' <summary>
    ''' Linear search for an exact name across all items, ignoring active and hidenom. It returns -1
    ''' when the name is absent, including when the list is empty, because counter then equals Count
    ''' straight away.
    ''' </summary>
    Public Function findindex(ByVal methodname As String) As Integer

        Dim finished As Boolean
        Dim counter As Integer

        counter = 0
        finished = False
        Do
            If counter = methods.items.Count Then
                finished = True
            Else
                If methodname = methods.items.Item(counter).name Then
                    finished = True
                Else
                    counter = counter + 1
                End If
            End If
        Loop Until finished = True

        If counter = methods.items.Count Then
            findindex = -1
        Else
            findindex = counter
        End If

    End Function

    ''' <summary>
    ''' The name must exist, because the index from findindex is used directly. The row is deleted
    ''' by the method's i. If the removed item was selected, the selection is chosen again; if it
    ''' sat before the selection, selected is decremented so it still points at the same method. For
    ''' example, removing item 2 while selected is 4 leaves selected at 3.
    ''' </summary>
    Public Function remove(ByVal methodname As String) As Boolean
        'Removes a method from the list and also from the database if it exists

        Dim methodtodelete As Integer
        Dim removedindex As Integer


        removedindex = methods.findindex(methodname)
        methodtodelete = methods.items.Item(removedindex).i
        methods.items.Remove(methods.items.Item(removedindex))

        DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<db-password>")
        Remove_From_Table("methods", "i", methodtodelete.ToString)
        DB_Open(False, "", "")
        If removedindex = methods.selected Then
            initselectedmethod()
        ElseIf removedindex < methods.selected Then
            methods.selected = methods.selected - 1
        End If

        remove = True

    End Function

    ''' <summary>
    ''' Gives newmethod an i one above the table's current largest value, inserts the row using
    ''' matching column and value lists, and stores the same object in items, so the caller's
    ''' reference and the list entry are one object. With hidenom set, a selection below 2 is moved
    ''' to 2, the first unhidden index.
    ''' </summary>
    Public Function add(ByRef newmethod As classmethod) As Boolean
        'Adds a method to the list and also to the database

        DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<db-password>")

        newmethod.i = Max("methods", "i", "") + 1

        Add_To_Table("methods", newmethod.output(classmethod.outputmodes.columnsonly), _
            newmethod.output(classmethod.outputmodes.dataonly))

        DB_Open(False, "", "")

        methods.items.Add(newmethod)

        If methods.hidenom <> 0 And methods.selected < 2 Then
            methods.selected = 2
        End If

        newmethod.loadpicture()

        add = True

    End Function

    ''' <summary>
    ''' Runs the full comparison, including name, i and active, and touches the database only when
    ''' something differs. The row is found by the stored item's i, but the values written,
    ''' including i, come from newmethod. The result is True either way.
    ''' </summary>
    Public Function edit(ByRef newmethod As classmethod, _
        ByVal methodindex As Integer) As Boolean
        'Edits the method at methodindex to be equal to newmethod

        If newmethod.different(methods.items.Item(methodindex), False) = True Then
            DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<db-password>")
            Edit_Table("methods", newmethod.output(classmethod.outputmodes.columndata), "i=" & methods.items.Item(methodindex).i)
            DB_Open(False, "", "")
            ' Copies into the existing list object rather than replacing it, so any code still
            ' holding that item sees the new values.
            methods.copycontents(newmethod, methods.items.Item(methodindex))
        End If
        edit = True

    End Function

    ''' <summary>
    ''' Copies every persisted field, including i, from source to destination. It builds new limit
    ''' items and sets destination's own stability fields, so the two share no limit or stability
    ''' objects. idbitmap and eqconsts(6) are left unchanged.
    ''' </summary>
    Public Sub copycontents(ByRef source As classmethod, ByRef destination As classmethod)

        Dim templimit As classmethod.classlimits.classlimititem = New classmethod.classlimits.classlimititem
        Dim templimititem As classmethod.classlimits.classlimititem
        Dim newlimit As classmethod.classlimits.classlimititem
        Dim counter As Integer

        destination.i = source.i
        destination.name = source.name
        destination.active = source.active
        destination.scale = source.scale
        destination.tc = source.tc
        destination.settemp = source.settemp
        destination.resol = source.resol
        destination.resoltemp = source.resoltemp
        destination.stability.mode = source.stability.mode
        destination.stability.parameter = source.stability.parameter
        destination.stability.value = source.stability.value
        destination.stability.noof = source.stability.noof
        destination.limits.items.Clear()
        For Each templimititem In source.limits.items
            newlimit = New classmethod.classlimits.classlimititem
            newlimit.parameter = templimititem.parameter
            newlimit.lower = templimititem.lower
            newlimit.upper = templimititem.upper
            destination.limits.items.Add(newlimit)
        Next

        For counter = 0 To 5
            destination.eqconsts(counter) = source.eqconsts(counter)
        Next counter
        destination.secmode = source.secmode
        destination.secscale = source.secscale
        destination.sectc = source.sectc
        destination.secresol = source.secresol
        destination.tubelength = source.tubelength
        destination.range = source.range
        destination.multi = source.multi
        destination.wavelength = source.wavelength
        destination.settemp = source.settemp
        destination.scans = source.scans
        destination.resoltemp = source.resoltemp

    End Sub


    ''' <summary>
    ''' When usemethods and hidenom are both nonzero, this picks the first visible method from index
    ''' 2, or 0 when none is visible. In every other case it picks 0.
    ''' </summary>
    Public Sub initselectedmethod()
        'this sub is used to set the selected method based on whether it should be
        ' normal/span/nomeasure... or none of the above

        If methods.usemethods Then
            If methods.hidenom = 0 Then
                methods.selected = 0
            ElseIf noofactivemethods() > 0 Then
                methods.selected = firstavailablemethodindex()
            Else
                methods.selected = 0
            End If
        Else
            methods.selected = 0
        End If

    End Sub

    ''' <summary>
    ''' Deletes every row of the methods table and recreates two default methods, "normal" and
    ''' "span", through add, so each gets a fresh i and a picture lookup. It then resets the four
    ''' selection settings to 0, saves them and sets result.saved to 0. instrument.model must be at
    ''' least three characters long, because its first three, compared without case, choose between
    ''' the "adp" scale and the other scale.
    ''' </summary>
    Public Sub initialise()

        Dim tempmethod As classmethod

        DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "<db-password>")
        Delete_All("methods")

        methods.selected = 0
        methods.items.Clear()

        tempmethod = New classmethod
        tempmethod.i = 0
        tempmethod.name = "normal"
        If instrument.model.Substring(0, 3).ToLower = "adp" Then
            tempmethod.scale = "angular (°a)"
        Else
            tempmethod.scale = "iss (°z)"
        End If
        tempmethod.tc = "none"
        tempmethod.range = 3
        tempmethod.tubelength = 2
        tempmethod.multi = 1
        tempmethod.resoltemp = 0
        tempmethod.scans = 1
        tempmethod.wavelength = 589
        tempmethod.settemp = 20

        tempmethod.resol = 1
        tempmethod.resoltemp = 1
        tempmethod.stability.mode = 0
        tempmethod.secmode = classmethod.secomodes.none
        tempmethod.secscale = tempmethod.scale
        tempmethod.sectc = tempmethod.tc
        tempmethod.secresol = instrument.maxresol
        ' add replaces the i set above with the table's largest i plus one.
        methods.add(tempmethod)

        tempmethod = New classmethod
        tempmethod.i = 1
        tempmethod.name = "span"
        If instrument.model.Substring(0, 3).ToLower = "adp" Then
            tempmethod.scale = "angular (°a)"
        Else
            tempmethod.scale = "iss (°z)"
        End If
        tempmethod.tc = "none"
        tempmethod.range = 3
        tempmethod.tubelength = 2
        tempmethod.multi = 1
        tempmethod.resoltemp = 0
        tempmethod.scans = 1
        tempmethod.wavelength = 589
        tempmethod.settemp = 20

        tempmethod.resol = 1
        tempmethod.resoltemp = 1
        tempmethod.stability.mode = 0
        tempmethod.stability.parameter = 0
        ' Gives the span method a temp-parameter stability of 0.00001 over 5, although mode 0
        ' means no stability wait is applied until the mode is changed.
        tempmethod.stability.value = 0.00001
        tempmethod.stability.noof = 5
        tempmethod.secmode = classmethod.secomodes.none
        tempmethod.secscale = tempmethod.scale
        tempmethod.sectc = tempmethod.tc
        tempmethod.secresol = instrument.maxresol
        methods.add(tempmethod)


        ' These are reset after both add calls, so the selection of 2 that add may set when
        ' hidenom was left nonzero is cleared back to 0.
        methods.hidenom = 0
        methods.selected = 0
        methods.selectmeth = 0
        methods.usemethods = 0
        methods.savesettingstodatabase()

        result.saved = 0

    End Sub

    ''' <summary>
    ''' Returns whether the current selection is acceptable; it does not return an index. With
    ''' usemethods zero, only 0 is valid. With hidenom set and some visible method, selected must be
    ''' from 2 to Count-1 and point at an item whose active is exactly 1; if no method is visible,
    ''' only 0 is valid. Without hidenom, any in-range index with active equal to 1 is valid.
    ''' Protection level is not considered here.
    ''' </summary>
    Public Function validateselectedmethod() As Boolean

        'This functions validates the selected method.. returns a valid index
        'if the selected on is invalid

        If methods.usemethods Then
            If methods.hidenom Then
                If methods.noofactivemethods() > 0 Then
                    If methods.selected >= 2 AndAlso methods.selected < methods.items.Count AndAlso methods.items.Item(methods.selected).active = 1 Then
                        Return True
                    Else
                        Return False
                    End If
                ElseIf methods.selected = 0 Then
                    Return True
                Else
                    Return False
                End If
            ElseIf methods.selected >= 0 AndAlso methods.selected < methods.items.Count AndAlso methods.items.Item(methods.selected).active = 1 Then
                Return True
            Else
                Return False
            End If
        ElseIf methods.selected Then
            Return False
        Else
            Return True
        End If

    End Function

End Class
