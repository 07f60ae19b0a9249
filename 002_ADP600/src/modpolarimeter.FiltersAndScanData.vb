' Holds the instrument's optical filter list, along with plain data holders for polarimeter
' readings, scan data and result summaries. classDigiFilters keeps its items in step with the
' filters table of the sensor database: load reads it, saveall writes it, and initialise rebuilds
' the list from the instrument model and an optional wavelength list, then saves it and selects
' index 0. Each classDigiFilter carries a wavelength, title, position and steps, and renders
' itself as a column list or as SQL value text for saveall. The lookup helpers map a nominal
' wavelength to a list index or to a more precise value.
Imports O2S.Components.PDF4NET
Imports System.Data.SqlServerCe

Partial Public Module modpolarimeter

    Public Class classDigiFilters


        ''' <summary>
        ''' wavelength is stored as an Integer while both constructors take a Single, so a value
        ''' such as 589.44 is rounded to 589 on assignment.
        ''' </summary>
        Public Class classDigiFilter
            Public wavelength As Integer
            Public title As String
            Public position As Integer
            Public steps As Integer
            Public Sub New(ByVal _wavelength As Single, ByVal _title As String, ByVal _position As Integer, ByVal _steps As Integer)
                wavelength = _wavelength
                title = _title
                position = _position
                steps = _steps
            End Sub

            ''' <summary>
            ''' Fills title, position and steps from a fixed preset for each known wavelength; any
            ''' other wavelength calls Debugger.Break and leaves those three fields at their default
            ''' values.
            ''' </summary>
            Public Sub New(ByVal _wavelength As Single)
                wavelength = _wavelength
                Select Case wavelength
                    Case 589
                        title = "sodium"
                        position = 0
                        steps = 400
                    Case 882
                        title = ""
                        position = -100
                        steps = 500
                    Case 880
                        title = ""
                        position = -100
                        steps = 500
                    Case 633
                        title = ""
                        position = -150
                        steps = 500
                    Case 546
                        title = "mercury e (green)"
                        position = -25
                        steps = 500
                    Case 436
                        title = ""
                        position = -50
                        steps = 400
                    Case 405
                        title = ""
                        position = -100
                        steps = 500
                    Case 365
                        title = ""
                        position = -125
                        steps = 600
                    Case 325
                        title = ""
                        position = -150
                        steps = 800
                    Case Else
                        Debugger.Break()
                End Select
            End Sub

            Enum outputmodes
                columnsonly
                dataonly
                columndata
            End Enum


            ''' <summary>
            ''' For wavelength 589, dataonly gives 589,'sodium',0,400 and columndata gives
            ''' wavelength=589,title='sodium',position=0,steps=400; single quotes in the title are
            ''' doubled so it stays one SQL string literal.
            ''' </summary>
            Overloads Function output(ByVal outputmode As outputmodes) As String
                Dim str As String

                If outputmode = outputmodes.columnsonly Then
                    str = "wavelength,title,position,steps"
                ElseIf outputmode = outputmodes.dataonly Then
                    str = wavelength.ToString & ","
                    str += "'" & title.ToString.Replace("'", "''") & "',"
                    str += position.ToString & ","
                    str += steps.ToString
                Else
                    str = "wavelength=" & wavelength.ToString & ","
                    str += "title='" & title.ToString.Replace("'", "''") & "',"
                    str += "position=" & position.ToString & ","
                    str += "steps=" & steps.ToString
                End If

                Return str
            End Function
        End Class

        ''' <summary>
        ''' Index into items of the current filter; initialise resets it to 0.
        ''' </summary>
        Public selected As Integer = 0
        Public items As New List(Of classDigiFilter)

        ''' <summary>
        ''' Replaces items with every row of the filters table, after first upgrading an older table
        ''' that lacks the steps column.
        ''' </summary>
        Public Sub load()
            Dim i, j, rows, cols As Integer
            Dim table(10, 10) As String
            Dim columns(20) As String

            rows = 0 : cols = 0

            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\sensor.sdf", "DB_PASSWORD_PLACEHOLDER")

            ' Column names of the filters table come from information_schema; the upgrade runs
            ' only when steps is absent from them.
            If SQL.Get_Column("column_name", "information_schema.columns", columns, "", "table_name='filters'") Then
                If Not columns.Contains("steps") Then
                    If SQL.Insert_Column("filters", "steps", "smallint") Then
                        SQL.Set_Text_Generic("steps", "filters", "", "200") 'this is the default so other filters still work
                        SQL.Get_Table("filters", table, rows, cols, "", "wavelength,scanfactor", "")
                        ' steps is derived from scanfactor as scanfactor * 200 + 200, so a
                        ' scanfactor of 0 keeps 200 and 0.5 gives 300; these loops index
                        ' table(field, record) and use cols as the record count.
                        For i = 0 To cols - 1
                            'populate columns in filters table with scaling factors
                            SQL.Set_Text_Generic("steps", "filters", "wavelength=" & table(0, i).ToString, CInt(CSng(table(1, i)) * 200 + 200).ToString)
                        Next
                    End If

                End If
            End If
            ' This field order fixes table(0..3, j) as wavelength, title, position and steps for
            ' the constructor call below.
            SQL.Get_Table("filters", table, rows, cols, "", "wavelength,title,position,steps", "")
            items.Clear()
            For j = 0 To cols - 1
                items.Add(New classDigiFilter(CSng(table(0, j)), table(1, j), CInt(table(2, j)), CInt(table(3, j))))
            Next
            SQL.DB_Open(False, "", "")
        End Sub

        ''' <summary>
        ''' Replaces the whole filters table: every row is deleted, then one row is inserted per
        ''' item in list order, so the table ends up holding exactly the current items.
        ''' </summary>
        Public Sub saveall()
            Dim i, rows, cols As Integer
            Dim table(10, 10) As String
            Dim b As Boolean

            rows = 0 : cols = 0

            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\sensor.sdf", "DB_PASSWORD_PLACEHOLDER")

            SQL.Delete_All("filters")

            For i = 0 To items.Count - 1
                b = SQL.Add_To_Table("filters", items(i).output(classDigiFilter.outputmodes.columnsonly), items(i).output(classDigiFilter.outputmodes.dataonly))
            Next
            SQL.DB_Open(False, "", "")
        End Sub

        Public Sub initialise(Optional customconfig As String = "")
            'Here we decide which filters should be used.
            Dim modelswith325() As String = {"ADP660"}
            Dim modelswith365() As String = {"ADP622", "ADP650", "ADP660", "ADP663"}
            Dim modelswith405() As String = {"ADP640", "ADP650", "ADP660", "ADP663"}
            Dim modelswith436() As String = {"ADP640", "ADP650", "ADP660", "ADP663"}
            Dim modelswith546() As String = {"ADP620", "ADP640", "ADP650", "ADP660", "ADP663"}
            Dim modelswith589() As String = {"ADP610", "ADP620", "ADP622", "ADP640", "ADP650", "ADP660", "ADP663", "ADS610", "ADS620", "ADS622"}
            Dim modelswith633() As String = {"ADP663"}
            Dim modelswith880() As String = {"ADS620"}
            Dim modelswith882() As String = {"ADS622"}

            'fine, add in existing filters
            items.Clear()

            Dim configarray() As String
            ' customconfig is a comma-separated list of wavelengths; each listed one adds ADP690
            ' and ADS690 to that wavelength's model list, so a 690 instrument receives exactly the
            ' listed filters. Entries must match exactly, so "589,365" works but "589, 365" misses
            ' 365 because the spaces are not trimmed.
            If customconfig <> "" Then
                configarray = customconfig.Split(",")
                If configarray.Contains("882") Then
                    add690filter(modelswith882)
                End If
                If configarray.Contains("880") Then
                    add690filter(modelswith880)
                End If
                If configarray.Contains("633") Then
                    add690filter(modelswith633)
                End If
                If configarray.Contains("589") Then
                    add690filter(modelswith589)
                End If
                If configarray.Contains("546") Then
                    add690filter(modelswith546)
                End If
                If configarray.Contains("436") Then
                    add690filter(modelswith436)
                End If
                If configarray.Contains("405") Then
                    add690filter(modelswith405)
                End If
                If configarray.Contains("365") Then
                    add690filter(modelswith365)
                End If
                If configarray.Contains("325") Then
                    add690filter(modelswith325)
                End If
            End If
            'add the default filters
            If modelswith589.Contains(globals.instrument.model) Then items.Add(New classDigiFilter(589))
            ' Filters join items in this fixed order after 589, whatever the order in
            ' customconfig; for example ADP650 ends up with 589, 546, 436, 405, 365, and an ADP690
            ' given "365,589" gets 589 then 365.
            If modelswith882.Contains(globals.instrument.model) Then items.Add(New classDigiFilter(882))
            If modelswith880.Contains(globals.instrument.model) Then items.Add(New classDigiFilter(880))
            If modelswith633.Contains(globals.instrument.model) Then items.Add(New classDigiFilter(633))
            If modelswith546.Contains(globals.instrument.model) Then items.Add(New classDigiFilter(546))
            If modelswith436.Contains(globals.instrument.model) Then items.Add(New classDigiFilter(436))
            If modelswith405.Contains(globals.instrument.model) Then items.Add(New classDigiFilter(405))
            If modelswith365.Contains(globals.instrument.model) Then items.Add(New classDigiFilter(365))
            If modelswith325.Contains(globals.instrument.model) Then items.Add(New classDigiFilter(325))

            ' The rebuilt list is written to the database at once, and the selection returns to
            ' the first filter.
            saveall()
            selected = 0
        End Sub

        ''' <summary>
        ''' ReDim Preserve grows the array by two and the last two slots receive the 690 model
        ''' names; ByRef lets the grown array replace the caller's local list, so {"ADP663"} becomes
        ''' {"ADP663", "ADP690", "ADS690"}.
        ''' </summary>
        Private Sub add690filter(ByRef filters() As String)
            ReDim Preserve filters(filters.Count + 1)
            filters(filters.Count - 2) = "ADP690"
            filters(filters.Count - 1) = "ADS690"
        End Sub



        ''' <summary>
        ''' Maps a nominal integer wavelength to a more precise value; for example 436 gives 435.82
        ''' and 883 gives 882.6, and any unlisted value such as 700 comes back unchanged as a
        ''' Single.
        ''' </summary>
        Public Function wavelensingle(ByVal wavelenin As Integer) As Single
            'This is a test function that returns single average values for wavelengts.
            'Once more robust methods and configurations have been discovered
            'this should e pulled.

            Select Case wavelenin
                Case 325
                    Return 325.773
                Case 365
                    Return 365.398
                Case 405
                    Return 405.009
                Case 436
                    Return 435.82
                Case 546
                    Return 546.2271
                Case 578
                    Return 578.385
                Case 587
                    Return 587
                Case 589
                    Return 589.44
                Case 633
                    Return 632.991
                Case 880
                    Return 880
                Case 882
                    Return 882
                Case 883
                    Return 882.6
                Case Else
                    Return wavelenin
            End Select


        End Function

        ''' <summary>
        ''' Linear search for the first filter whose wavelength matches exactly; on a miss index
        ''' ends at items.Count, so check the Boolean before using index.
        ''' </summary>
        Public Function searchwavelength(ByVal wavelength As Integer, ByRef index As Integer) As Boolean
            index = 0
            Do While index < items.Count AndAlso items(index).wavelength <> wavelength
                index += 1
            Loop
            Return index < items.Count
        End Function

        ''' <summary>
        ''' Same search without the flag: a miss returns items.Count, one past the last valid index,
        ''' for example 3 for a three-filter list.
        ''' </summary>
        Public Function returnwavelengthindex(ByVal wavelength As Integer) As Integer
            Dim index As Integer
            index = 0
            Do While index < items.Count AndAlso items(index).wavelength <> wavelength
                index += 1
            Loop
            Return index
        End Function

        ''' <summary>
        ''' Joins the wavelengths with commas, drops the trailing comma, then splits, giving one
        ''' string per filter in list order; filters 589 and 546 give {"589", "546"}.
        ''' </summary>
        Public Function available() As String()
            Dim return_value As String
            Dim filter As classDigiFilter
            return_value = ""

            For Each filter In Me.items
                return_value &= filter.wavelength.ToString & ","
            Next
            return_value = return_value.Substring(0, return_value.Length - 1)

            Return return_value.Split(",")
        End Function
    End Class


    ''' <summary>
    ''' Plain container for the latest polarimeter reading values and device identity fields, with
    ''' no behaviour of its own.
    ''' </summary>
    Public Class classPol
        Public polbuf As Integer
        Public level As Single
        'conductivity level
        Public cvled As Single
        'delta phase between measuring channel and reference (vsm)      
        Public phase As Single
        'average phase across all modules
        Public phaseavg As Single
        'degree of polarisation
        Public degree As Single
        'polarisation vector value selected for this particular measurement
        Public reading As Single
        'temperature readings for three temperature probes
        Public temps(2) As Single
        'log absorbance module (linear) in dB
        Public leveldb As Single
        'absorbance of sample
        Public absod As Single
        ''' <summary>
        ''' Starts at -9999 rather than 0, so an od that was never assigned is distinguishable from
        ''' a real zero.
        ''' </summary>
        Public od As Single = -9999
        'zero reference absorbance value
        Public odz As Single
        Public motorv As Single
        Public motorfluc As Single
        Public phasefreq As Single
        Public serial As String
        Public version As String
        Public pcb As Integer
        Public mainpcbvers As Integer
        Public detector As Integer
        Public probeconst As Integer
        Public probetype As Integer
        Public probevariant As Integer
        Public vledsp As Single 'saved vled to be used in calculations
        Public vledspfc As Single 'saved frequency corrected vled
        Public spancu As Double  'saved vled value of derived from calibration
        Public spanfc As Double
        'laser current in mA
        Public ledcurrent As Integer
        Public wavconst As Single
        Public running As Boolean

        Public defaultrequested As Boolean

        'these are flags.
        Public polsetled As Boolean


    End Class

    Public Class classscandata
        ''' <summary>
        ''' VB array bounds are inclusive, so datapoints holds 3 by 1001 values, datam 3 and dataq
        ''' 6.
        ''' </summary>
        Public datapoints(2, 1000) As Integer
        Public datam(2) As Integer
        Public dataq(5) As Integer

        ''' <summary>
        ''' Copies element by element into this object's own arrays rather than taking the source's
        ''' array references, so later changes to source leave this copy unchanged; the source needs
        ''' arrays at least this large.
        ''' </summary>
        Public Sub copycontents(ByRef source As classscandata)
            Dim i, j, k, m As Integer

            For i = 0 To 2
                For j = 0 To 1000
                    datapoints(i, j) = source.datapoints(i, j)
                Next
            Next
            For k = 0 To 2
                datam(k) = source.datam(k)
            Next
            For m = 0 To 5
                dataq(m) = source.dataq(m)
            Next
        End Sub
    End Class

    Partial Public Class classresult
        'used to record the special values calculated in the pol-dist process for rotating polarimeters

        'Variables added for upgrade to V2.2


        Public Sub signatureclearall()
            signaturesubmitter.clear()
            signaturereviewer.clear()
            signatureapprover.clear()
        End Sub

        Public Const STATS_READING As Integer = 0
        Public Const STATS_TEMPPROBE As Integer = 1
        Public Const STATS_TEMPCHAMBER As Integer = 2
        Public Const STATS_ANGLE As Integer = 3


        ''' <summary>
        ''' Formats each source reading with that entry's own number format and joins the results
        ''' with commas, cutting the trailing comma; an empty source gives the fixed text instead.
        ''' </summary>
        Public Function sourcesummary() As String
            Dim i As Integer
            Dim s As String
            s = ""
            For i = 0 To source.Count - 1
                s &= formatreading(source(i).reading, source(i).numformat) & ","
            Next
            If s.Length > 0 Then
                s = s.Substring(0, s.Length - 1)
            Else
                s = "no measurement calculated"
            End If
            Return s
        End Function

    End Class

End Module
