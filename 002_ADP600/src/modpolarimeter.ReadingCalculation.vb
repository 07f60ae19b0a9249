' Turns each polarimeter reading into a display angle and checks it against the method's limits,
' and keeps the per-wavelength linearisation tables that feed that calculation. calcdegree takes
' the raw phase in classworkingdata through several steps: zero offset, linearisation from
' classlinearisation, range offset, temperature correction, span and multiplier. The order of span
' and range depends on an instrument setting. classstat summarises a result's rows, and calclimits
' sets under/over bitmasks from rounded values. The linearisation curves are stored as text rows
' in a SQL CE table and rebuilt against the current filter list. Background worker classes poll
' the instrument until another thread sets their finish flag.
Imports System.Data.SqlServerCe
Imports System.Threading
Imports System.IO.Ports
Imports System.Math

Partial Public Module modpolarimeter
    Partial Public Class classresult
        Partial Public Class classreading

            ''' <summary>
            ''' Sets limlo and limhi as bitmasks with one bit per limit parameter, and stores the
            ''' limit count, for the current reading against every limit in testmethod.
            ''' </summary>
            Public Sub calclimits(ByVal testmethod As classmethods.classmethod)
                Dim i As Integer
                Dim decimals As Integer
                Dim value As Single
                ' Both masks are cleared first, so bits left from an earlier call never carry
                ' over.
                limlo = 0
                limhi = 0
                ' A span method skips limit checking entirely: limitcount becomes 0 and no bits
                ' are set.
                If testmethod.name <> "span" Then
                    limitcount = CByte(testmethod.limits.items.Count)
                    For i = 0 To testmethod.limits.items.Count - 1
                        Select Case testmethod.limits.items(i).parameter
                            Case classmethods.classmethod.classlimits.parameters.reading
                                value = CSng(reading)
                                ' The upper nibble of numformat holds the displayed decimal
                                ' places, e.g. numformat 53 (0x35) gives (53 And 240) >> 4 = 3.
                                decimals = (numformat And 240) >> 4
                            Case classmethods.classmethod.classlimits.parameters.temp
                                value = temp(0)
                                ' Temperature is compared at one more decimal place than
                                ' resoltemp, e.g. resoltemp 1 gives 2 decimals.
                                decimals = 1 + testmethod.resoltemp
                            Case classmethods.classmethod.classlimits.parameters.quality
                                value = od
                                decimals = 0
                        End Select
                        ' The value is rounded to its displayed precision before comparing, so
                        ' 10.004 shown as 10.00 is not flagged against an upper limit of 10.00.
                        ' NaN and infinity skip the rounding step.
                        If Not Double.IsNaN(value) And Not Double.IsInfinity(value) Then
                            value = CSng(Math.Round(value, decimals))
                        End If
                        ' A NaN value fails both comparisons and sets no bit, while +infinity sets
                        ' the over bit.
                        If value < testmethod.limits.items(i).lower Then
                            ' The limit's parameter bit of limlo or limhi marks it as under or over,
                            ' as optics.checklimits sets it when the reading is taken.
                            limlo = Convert.ToByte(limlo Or 1 << testmethod.limits.items(i).parameter)
                        ElseIf value > testmethod.limits.items(i).upper Then
                            limhi = Convert.ToByte(limhi Or 1 << testmethod.limits.items(i).parameter)
                        End If
                    Next
                Else
                    ' No limits apply to a span method, so the count is zeroed to match the empty
                    ' masks.
                    limitcount = 0
                End If
            End Sub

            '1.30 - running variables like phase and degree moved in here.
            Public Class classworkingdata
                ''' <summary>
                ''' Holds the intermediate stages of one reading's angle calculation, from raw phase
                ''' to degree, plus its temperatures and timestamps. calcdegree fills the phase
                ''' fields in order from phase.
                ''' </summary>
                Public phase As Double 'radians
                Public phasezero As Double 'phase + zero offset
                Public phaseod As Double 'linearised phase
                Public phaserange As Double 'phase range with scale applied
                Public phasetc As Double 'temperature correction
                Public phasespan As Double 'span corrected phase
                Public phasemulti As Double 'phase multied 
                ''' <summary>
                ''' The three temperature arrays each hold 8 entries (indices 0 to 7); tempdegc(0)
                ''' is the temperature used for temperature correction.
                ''' </summary>
                Public temprt(7) As Single
                Public tempdegcunscaled(7) As Single 'temps with tempslope applied
                Public tempdegc(7) As Single 'final temps
                Public degree As Double 'the temp corrected, spanned, zeroed phase
                Public od As Single
                Public cancelled As Byte 'read was cancelled for some reason
                Public errorcode As Byte
                Public consts(6) As Single 'the non isometric constants
                Public vdate As String 'text
                Public datenum As DateTime 'for intervals in plot
                Public time As String

                ''' <summary>
                ''' Stamps the reading with the current time as hh:mm:ss, with a date string in the
                ''' configured format, and with a DateTime for plot intervals. It also copies the
                ''' first two entries of pol.temps into tempdegc.
                ''' </summary>
                Public Sub newdata()
                    Dim time1 As DateTime = DateTime.Now
                    time = time1.Hour.ToString("00") + ":" + time1.Minute.ToString("00") + ":" + time1.Second.ToString("00")
                    vdate = DateTime.Now.ToString(config.datetime.dateformatstring(0))
                    datenum = time1

                    tempdegc(0) = pol.temps(0)
                    tempdegc(1) = pol.temps(1)
                End Sub

                ''' <summary>
                ''' Copies field by field, and the arrays element by element, so the copy shares no
                ''' arrays with source and later changes to either do not affect the other.
                ''' </summary>
                Public Sub copycontents(ByVal source As classworkingdata)
                    Me.time = source.time
                    Me.vdate = source.vdate
                    Me.datenum = source.datenum
                    Me.phase = source.phase
                    Me.phasezero = source.phasezero
                    Me.phaseod = source.phaseod
                    Me.phaserange = source.phaserange
                    Me.phasetc = source.phasetc
                    Me.phasespan = source.phasespan
                    Me.phasemulti = source.phasemulti
                    Me.degree = source.degree
                    Me.od = source.od
                    Me.cancelled = source.cancelled
                    Me.errorcode = source.errorcode
                    For i As Integer = 0 To 7
                        Me.temprt(i) = source.temprt(i)
                        Me.tempdegcunscaled(i) = source.tempdegcunscaled(i)
                        Me.tempdegc(i) = source.tempdegc(i)
                    Next
                    For i As Integer = 0 To 6 'consts includes end zeros
                        Me.consts(i) = source.consts(i)
                    Next
                End Sub

                'calculates the suc as s2/s1 at 20 using the phase specified (i.e. phaserange)
                Private Function sutc(ByVal wavelength As Integer, ByVal phaseval As Double) As Double
                    ' Returns the temperature coefficient as a cubic in phaseval, c0 + c1*x +
                    ' c2*x^2 + c3*x^3. The coefficients are chosen per wavelength, and c0 is the
                    ' same for every wavelength.
                    Dim coeffpoly(4) As Double
                    Dim coeff() As Double
                    Dim x2 As Double
                    Dim returnX2 As Double
                    Select Case wavelength
                        Case 325
                            coeff = New Double() {-0.0003643362, -0.000001194322, 0.000000003103522, -0.00000000000250993}
                            coeffpoly = coeff
                        Case 365
                            coeff = New Double() {-0.0003643362, -0.000001578755, 0.000000005423024, -0.000000000005797514}
                            coeffpoly = coeff
                        Case 405
                            coeff = New Double() {-0.0003643362, -0.000002007448, 0.000000008768004, -0.00000000001191875}
                            coeffpoly = coeff
                        Case 435
                            coeff = New Double() {-0.0003643362, -0.000002371661, 0.00000001223819, -0.00000000001965421}
                            coeffpoly = coeff
                        Case 546
                            coeff = New Double() {-0.0003643362, -0.000003898672, 0.00000003307087, -0.00000000008730676}
                            coeffpoly = coeff
                        Case 578
                            coeff = New Double() {-0.0003643362, -0.000004408957, 0.00000004229449, -0.0000000001262715}
                            coeffpoly = coeff
                        Case 589
                            coeff = New Double() {-0.0003643362, -0.000004591232, 0.00000004586386, -0.0000000001425888}
                            coeffpoly = coeff
                        Case 633
                            coeff = New Double() {-0.0003643362, -0.000005343493, 0.00000006212446, -0.0000000002247881}
                            coeffpoly = coeff
                        Case 880
                            coeff = New Double() {-0.0003643362, -0.00001065038, 0.0000002467986, -0.000000001779891}
                            coeffpoly = coeff
                        Case 882
                            coeff = New Double() {-0.0003643362, -0.00001070063, 0.0000002491327, -0.000000001805201}
                            coeffpoly = coeff
                        Case 883
                            coeff = New Double() {-0.0003643362, -0.00001071572, 0.0000002498361, -0.000000001812852}
                            coeffpoly = coeff
                        ' A wavelength not listed uses the same coefficients as the 589 case.
                        Case Else
                            coeff = New Double() {-0.0003643362, -4.591232E-06, 4.586386E-08, -1.425888E-10}
                            coeffpoly = coeff
                    End Select
                    ' x2 holds the square first and is then reused for the cube, so the powers are
                    ' built by multiplication rather than with ^.
                    x2 = phaseval * phaseval
                    returnX2 = coeffpoly(0) + (coeffpoly(1) * phaseval) + (coeffpoly(2) * x2)
                    x2 *= phaseval  ' '^ 3
                    returnX2 += (coeffpoly(3) * x2)
                    Return returnX2
                End Function

                '1.20 decides which version of degree calc to use.
                Public Sub calcdegree(ByVal methodselected As classmethods.classmethod)
                    ' A setting of 1 applies span before the range offset and temperature
                    ' correction. Any other value applies span after temperature correction.
                    If globals.instrument.useunscaledrange = 1 Then
                        calcdegreenew(methodselected)
                    Else
                        calcdegreeold(methodselected)
                    End If
                End Sub

                'calculates temp corrected, spanned and zeroed degree at the current temperature
                'datastructure consts is tc,range1,range2,zero,span,multi,unused
                Public Sub calcdegreeold(ByVal methodselected As classmethods.classmethod)
                    Dim depressnumarray() As Integer = New Integer() {1, 1, 2, 2, 3, 3, 4, 0, 1, 1, 2, 2, 3, 3}
                    Dim depressnum As Integer
                    Dim aconsts() As Single = New Single() {384.588, 141.97, 12.6678, 51.7883, -37.3002, 998.203}
                    Dim tempdegcscaling(3) As Double
                    depressnum = 0
                    ' The zero constant for the method's wavelength is added to the raw phase, and
                    ' the linearisation correction is then evaluated at that zeroed phase and
                    ' added to it.
                    phasezero = phase + optics.newcalib.returncalibwavelen(methodselected.wavelength).current_zero_const
                    phaseod = phasezero + linearisation.returnlinwavelen(methodselected.wavelength).calccorrection(phasezero)
                    ' The sign of the linearised phase picks the first or second half of
                    ' depressnumarray: indices 0 to 6 when negative, 7 to 13 otherwise.
                    If phaseod < 0 Then
                        depressnum = 0
                    Else
                        depressnum = 7
                    End If
                    If methods.items(methods.selected).scaleequation = 100 Then
                        ' The offset is depressnumarray(range + depressnum) * 180 - 360. For range
                        ' 0, a negative phase reads index 0, giving 1*180-360 = -180, and a
                        ' positive phase reads index 7, giving 0*180-360 = -360. Note that this
                        ' test reads the globally selected method's scaleequation, not
                        ' methodselected's.
                        phaserange = phaseod + (depressnumarray(methodselected.range + depressnum) * 180 - 360) 'if scale is phase yes, apply range
                    Else
                        phaserange = phaseod
                    End If
                    ' Element 0 stays 1, so the final division leaves degree equal to phasemulti.
                    tempdegcscaling(0) = 1
                    ' The coefficient comes from the sugar polynomial, the quartz formula, zero
                    ' for none, or else the first constant of the named entry in globals.tcs.
                    If methodselected.tc = "sugar" Then
                        tempdegcscaling(1) = sutc(methodselected.wavelength, phaserange)
                    ElseIf methodselected.tc = "quartz" Then
                        tempdegcscaling(1) = QuartzRotnAt20(digipol.filters.wavelensingle(methodselected.wavelength))
                    ElseIf methodselected.tc = "none" Then
                        tempdegcscaling(1) = 0
                    Else
                        tempdegcscaling(1) = globals.tcs.items(globals.tcs.findindex(methodselected.tc)).consts(0)
                    End If
                    ' Converts the coefficient k into a divisor 1 + k*(T - 20). For example, k =
                    ' 0.001 and T = 25 gives 1.005, so a phaserange of 10.05 becomes phasetc 10.0.
                    ' At 20 degrees, or with tc "none", the divisor is 1.
                    tempdegcscaling(1) = 1 + tempdegcscaling(1) * (tempdegc(0) - 20)
                    phasetc = phaserange / tempdegcscaling(1)

                    ' In this variant, span is applied to the temperature-corrected phase.
                    phasespan = phasetc * optics.newcalib.returncalibwavelen(methodselected.wavelength).current_span_const
                    ' The method multiplier applies only to scale equations 100, 101 and 1; all
                    ' other scales pass the spanned phase through unchanged.
                    If methodselected.scaleequation = 100 Or methodselected.scaleequation = 101 Or methodselected.scaleequation = 1 Then
                        phasemulti = phasespan * methodselected.multi
                    Else
                        phasemulti = phasespan
                    End If
                    degree = phasemulti / tempdegcscaling(0)
                End Sub

                'v1.20
                Public Sub calcdegreenew(ByVal methodselected As classmethods.classmethod)
                    Dim depressnumarray() As Integer = New Integer() {1, 1, 2, 2, 3, 3, 4, 0, 1, 1, 2, 2, 3, 3}
                    Dim depressnum As Integer
                    Dim aconsts() As Single = New Single() {384.588, 141.97, 12.6678, 51.7883, -37.3002, 998.203}
                    Dim tempdegcscaling(3) As Double
                    depressnum = 0
                    ' Same zero and linearisation steps as calcdegreeold, but span is applied
                    ' next, before the range offset and temperature correction.
                    phasezero = phase + optics.newcalib.returncalibwavelen(methodselected.wavelength).current_zero_const
                    phaseod = phasezero + linearisation.returnlinwavelen(methodselected.wavelength).calccorrection(phasezero)
                    phasespan = phaseod * optics.newcalib.returncalibwavelen(methodselected.wavelength).current_span_const
                    ' The range half is still chosen from the unspanned linearised phase, so a
                    ' span constant cannot move a reading into the other half of depressnumarray.
                    If phaseod < 0 Then
                        depressnum = 0
                    Else
                        depressnum = 7
                    End If
                    If methods.items(methods.selected).scaleequation = 100 Then
                        phaserange = phasespan + (depressnumarray(methodselected.range + depressnum) * 180 - 360) 'if scale is phase yes, apply range
                    Else
                        phaserange = phasespan
                    End If
                    ' The sugar correction is evaluated at phaserange, which here already includes
                    ' span and range.
                    If methodselected.tc = "sugar" Then
                        tempdegcscaling(1) = sutc(methodselected.wavelength, phaserange)
                    ElseIf methodselected.tc = "quartz" Then
                        tempdegcscaling(1) = QuartzRotnAt20(digipol.filters.wavelensingle(methodselected.wavelength))
                    ElseIf methodselected.tc = "none" Then
                        tempdegcscaling(1) = 0
                    Else
                        tempdegcscaling(1) = globals.tcs.items(globals.tcs.findindex(methodselected.tc)).consts(0)
                    End If
                    tempdegcscaling(1) = 1 + tempdegcscaling(1) * (tempdegc(0) - 20)
                    phasetc = phaserange / tempdegcscaling(1)
                    If methodselected.scaleequation = 100 Or methodselected.scaleequation = 101 Or methodselected.scaleequation = 1 Then
                        phasemulti = phasetc * methodselected.multi
                    Else
                        phasemulti = phasetc
                    End If
                    ' No final division here; degree is the temperature-corrected phase after the
                    ' optional multiplier.
                    degree = phasemulti
                End Sub

                'v2.02
                'calculates the quartz rotation at 20C for a given wavelength - see QA-00-01
                Private Function QuartzRotnAt20(ByVal Wavelength As Double) As Double
                    ' Evaluates c0 + c1/L + c2/L^2 with L = Wavelength/1000. For example, 500
                    ' gives L = 0.5, so the terms are c0 + 2*c1 + 4*c2.
                    Dim Coeff() As Double = {128.0924 / 1000000, 1.0852636E-05, -9.031169200000001E-07}
                    Dim Lambda As Double
                    Lambda = Wavelength / 1000
                    Return Coeff(0) + Coeff(1) * Lambda ^ -1 + Coeff(2) * Lambda ^ -2
                End Function
            End Class 'classworkingdata

        End Class 'classresult.classreading, non-shared

        Public Enum outputmodes
            columnsonly
            dataonly
            columndata
            columnsonlycsv
            dataonlycsv
            columnsonlycompact
        End Enum

        Public Enum readtypes As Byte
            measurement
            zero
            span
        End Enum

        'returns the average of the parameter specified, if given a result
        Public Class classstat
            ''' <summary>
            ''' Summary statistics filled by calcstats: spread is max - min, and stddev is the
            ''' sample standard deviation.
            ''' </summary>
            Public stddev As Double
            Public mean As Double
            Public min As Double
            Public max As Double
            Public spread As Double

            Public Sub New()
            End Sub

            ''' <summary>
            ''' Computes statistics directly from an array of values, which must hold at least one
            ''' value.
            ''' </summary>
            Public Sub New(ByVal datain() As Double)
                calcstats(datain)
            End Sub

            Public Enum stat_paramters
                reading
                tempprobe
                tempchamber
                angle
            End Enum

            Public Sub New(ByVal sourceresult As classresult, ByVal parameter As stat_paramters)
                ' Builds one value per row of sourceresult.source for the chosen parameter,
                ' growing the array by one element per row, and then computes the statistics.
                Dim datalist(-1) As Double
                Dim ptr As Integer

                For ptr = 0 To sourceresult.source.Count - 1
                    ReDim Preserve datalist(datalist.Length) 'increase size to number of rows + 1 (index 0 = 1 row)
                    If parameter = stat_paramters.reading Then
                        ' Each reading is formatted to the result's displayed decimals and parsed
                        ' back, so the statistics match the shown values rather than full
                        ' precision. Temperatures are treated the same way at 2 decimals.
                        datalist(ptr) = CDbl(sourceresult.source(ptr).reading.ToString(dformToStringFormat(sourceresult.average.numformat)))
                    ElseIf parameter = stat_paramters.tempprobe Then
                        datalist(ptr) = CDbl(sourceresult.source(ptr).temp(0).ToString("0.00"))
                    ElseIf parameter = stat_paramters.tempchamber Then
                        datalist(ptr) = CDbl(sourceresult.source(ptr).temp(1).ToString("0.00"))
                    Else
                        ' Any parameter other than reading or the two temperatures uses misc(0) of
                        ' each row at the reading's displayed format.
                        datalist(ptr) = CDbl(sourceresult.source(ptr).misc(0).ToString(dformToStringFormat(sourceresult.average.numformat)))
                    End If
                Next
                calcstats(datalist)
            End Sub


            ''' <summary>
            ''' Uses the one-pass formula sqrt((n*Sum(x^2) - Sum(x)^2) / (n*(n-1))). For {1, 2, 3}:
            ''' Sum(x^2) = 14, Sum(x) = 6, n = 3, so (42 - 36)/6 = 1 and stddev = 1, with mean 2 and
            ''' spread 2.
            ''' </summary>
            Public Sub calcstats(ByRef datain() As Double)
                Dim sigmaofsquares As Double
                For i As Integer = 0 To datain.Count - 1
                    sigmaofsquares += datain(i) ^ 2
                Next
                min = datain.Min
                max = datain.Max
                mean = datain.Sum / datain.Count
                spread = max - min
                ' With a single value, stddev is left unchanged (0 on a new instance), because n -
                ' 1 would be zero.
                If datain.Count > 1 Then
                    stddev = Math.Sqrt((datain.Count * sigmaofsquares - (datain.Sum ^ 2)) / (datain.Count * (datain.Count - 1)))
                    ' Rounding in the one-pass formula can make the numerator slightly negative
                    ' for equal values, giving NaN from Sqrt; that case is reported as 0.
                    If Double.IsNaN(stddev) Then
                        stddev = 0
                    End If
                End If
            End Sub


        End Class

    End Class


    ''' <summary>
    ''' Holds one linearisation curve per filter wavelength, loads and saves the curves in the
    ''' multiwavelinearisation table, and rebuilds them when the filter list changes.
    ''' </summary>
    Public Class classlinearisation
        ''' <summary>
        ''' The array has 7 slots (0 to 6), but the constructor and lookups use only slots 0 to 5.
        ''' </summary>
        Public wavelengths(6) As classlinwavelen
        Public Class classlinwavelen
            Public wavelength As Integer
            Public points As New List(Of classlinearistionpoint)
            ''' <summary>
            ''' One curve point: at this angle, correction is the amount that calccorrection adds to
            ''' the phase.
            ''' </summary>
            Public Class classlinearistionpoint
                Implements IComparable
                Public angle As Single
                Public correction As Single

                Public Sub New()
                End Sub

                Public Sub New(ByVal _angle As Single, ByVal _correction As Single)
                    angle = _angle
                    correction = _correction
                End Sub

                ''' <summary>
                ''' Orders points by angle so that sort() puts the curve in the ascending order that
                ''' calccorrection's search needs. Nothing sorts before any point; any other type
                ''' throws.
                ''' </summary>
                Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
                    If obj Is Nothing Then Return 1
                    Dim otherpoint As classlinearistionpoint = TryCast(obj, classlinearistionpoint)
                    If otherpoint IsNot Nothing Then
                        Return angle.CompareTo(otherpoint.angle)
                    End If
                    Throw New ArgumentException("Object is not a classlinearisationpoint")
                End Function

                Public Sub copycontents(ByVal source As classlinearistionpoint)
                    angle = source.angle
                    correction = source.correction
                End Sub
            End Class

            ''' <summary>
            ''' Interpolates linearly between the two points around angle. Outside the first or last
            ''' point, it extrapolates along the end segment. It needs at least two points in
            ''' ascending angle order.
            ''' </summary>
            Public Function calccorrection(ByVal angle As Single) As Single
                Dim i As Integer
                Dim newgradient As Single
                Dim Elements As Integer
                Elements = points.Count
                i = 0
                ' Starting at index 1, finds the first point above angle, or stops at the last
                ' point, so i - 1 and i always bracket the segment used.
                Do
                    i = i + 1
                    If points(i).angle > angle Or i = Elements - 1 Then Exit Do
                Loop 'i is the upper data input
                ' Two points at the same angle would divide by zero, so the gradient is taken as 0
                ' and the lower point's correction is returned.
                If points(i).angle - points(i - 1).angle <> 0 Then
                    newgradient = (points(i).correction - points(i - 1).correction) / (points(i).angle - points(i - 1).angle)
                Else
                    newgradient = 0
                End If
                ' With points (-180,0), (0,0.5) and (180,0), angle 90 selects i = 2. The gradient
                ' is -0.5/180, so the result is 90*(-0.5/180) + 0.5 = 0.25.
                Return ((angle - points(i - 1).angle) * newgradient) + points(i - 1).correction
            End Function

            ''' <summary>
            ''' Writes this curve as one text row, either inserting a new row or replacing the data
            ''' of the row whose wavelength matches. The returned value is that of the final DB_Open
            ''' call that closes the database.
            ''' </summary>
            Public Function save(Optional ByVal createnew As Boolean = False) As Integer
                Dim i As Integer
                Dim success As Boolean 'sql boolean
                Dim string1 As String
                Dim throwawayint As Integer
                string1 = ""
                For i = 0 To points.Count - 1
                    ' Each point becomes a signed, fixed-width pair such as
                    ' "+010.5000,-000.2500;", 20 characters per point. So 12 points take 239
                    ' characters, which fits the nvarchar(244) column created in load.
                    string1 += points(i).angle.ToString("+000.0000;-000.0000") + "," + points(i).correction.ToString("+000.0000;-000.0000") + ";"
                Next
                ' Drops the trailing separator, which requires at least one point to be present.
                string1 = string1.Substring(0, string1.Length - 1) 'remove last ;

                success = SQL.DB_Open(True, "\SDMemory\ADP600\Databases\sensor.sdf", "YOUR_DB_PASSWORD")

                ' A new row takes the current row count as its key i. After Delete_All in the
                ' outer save, this numbers the rows 0, 1, 2 in filter order.
                If createnew Then
                    throwawayint = SQL.Count("multiwavelinearisation", "i", "")
                    success = SQL.Add_To_Table("multiwavelinearisation", "i,wavelength,data", throwawayint.ToString + "," + wavelength.ToString + ",'" + string1 + "'")
                Else
                    success = SQL.Edit_Table("multiwavelinearisation", "data='" + string1 + "'", "wavelength=" + wavelength.ToString)
                End If

                success = SQL.DB_Open(False, "", "")
                Return success
            End Function

            ''' <summary>
            ''' Must be called after points are added out of order, because calccorrection assumes
            ''' ascending angles.
            ''' </summary>
            Public Sub sort()
                points.Sort()
            End Sub

        End Class

        ''' <summary>
        ''' Fills slots 0 to 5 with empty curves; slot 6 stays Nothing.
        ''' </summary>
        Sub New()
            Dim i As Integer
            For i = 0 To 5
                wavelengths(i) = New classlinwavelen
            Next
        End Sub

        ''' <summary>
        ''' Matches on the wavelength number in slots 0 to 5 and returns Nothing when no slot holds
        ''' it.
        ''' </summary>
        Public Function returnlinwavelen(ByVal selectedwavelength As Integer) As classlinwavelen
            For i As Integer = 0 To 5
                If wavelengths(i).wavelength = selectedwavelength Then
                    Return wavelengths(i)
                End If
            Next
            Return Nothing
        End Function

        'makes sure there are the same number of wavelengths as in the digipol.filters.items
        'removes duplicates!!
        Public Sub reallocate()
            ' Rearranges the curves so that slot i holds the curve for filter i. Existing curves
            ' are kept when their wavelength is still present, and new wavelengths get a flat
            ' default curve. All curves are then saved.
            Dim tempwavelengths() As classlinwavelen
            Dim matching As Boolean
            ReDim tempwavelengths(wavelengths.Count - 1)
            ' A deep snapshot is taken first, because slots are overwritten during the loop below,
            ' while later filters may still need the curve that sat in an overwritten slot. The
            ' last slot is not copied and stays Nothing, hence the IsNot Nothing test.
            For i = 0 To wavelengths.Count - 2
                tempwavelengths(i) = New classlinwavelen
                tempwavelengths(i).wavelength = wavelengths(i).wavelength
                For j = 0 To wavelengths(i).points.Count - 1
                    Dim a As New classlinwavelen.classlinearistionpoint
                    a.copycontents(wavelengths(i).points(j))
                    tempwavelengths(i).points.Add(a)
                Next
            Next

            For i = 0 To digipol.filters.items.Count - 1
                matching = False
                For j = 0 To wavelengths.Count - 1
                    ' The first snapshot slot with the filter's wavelength wins. If it is already
                    ' in slot i, the curve is left in place.
                    If tempwavelengths(j) IsNot Nothing AndAlso tempwavelengths(j).wavelength = digipol.filters.items(i).wavelength Then
                        If i <> j Then
                            Dim a As New classlinwavelen
                            a.wavelength = tempwavelengths(j).wavelength
                            For k = 0 To tempwavelengths(j).points.Count - 1
                                Dim b As New classlinwavelen.classlinearistionpoint
                                b.copycontents(tempwavelengths(j).points(k))
                                a.points.Add(b)
                            Next
                            wavelengths(i) = a
                        End If
                        matching = True
                        Exit For
                    End If
                Next
                ' An unmatched wavelength gets a flat three-point curve at -180, 0 and 180 with
                ' zero correction, so calccorrection returns 0 at every angle.
                If Not matching Then
                    Dim data1 As classlinwavelen.classlinearistionpoint = New classlinwavelen.classlinearistionpoint(-180, 0)
                    Dim data2 As classlinwavelen.classlinearistionpoint = New classlinwavelen.classlinearistionpoint(0, 0)
                    Dim data3 As classlinwavelen.classlinearistionpoint = New classlinwavelen.classlinearistionpoint(180, 0)
                    wavelengths(i).wavelength = digipol.filters.items(i).wavelength
                    wavelengths(i).points.Clear()
                    wavelengths(i).points.Add(data1)
                    wavelengths(i).points.Add(data2)
                    wavelengths(i).points.Add(data3)
                End If
            Next
            ' Persists the rearranged curves, replacing every row in the table.
            save()
        End Sub

        ''' <summary>
        ''' Resets each filter's curve to the flat zero-correction default and saves all of them.
        ''' </summary>
        Public Sub initialise()
            Dim i As Integer
            For i = 0 To digipol.filters.items.Count - 1
                wavelengths(i).wavelength = digipol.filters.items(i).wavelength
                wavelengths(i).points.Clear()
                Dim data1 As classlinwavelen.classlinearistionpoint = New classlinwavelen.classlinearistionpoint(-180, 0)
                Dim data2 As classlinwavelen.classlinearistionpoint = New classlinwavelen.classlinearistionpoint(0, 0)
                Dim data3 As classlinwavelen.classlinearistionpoint = New classlinwavelen.classlinearistionpoint(180, 0)
                wavelengths(i).points.Add(data1)
                wavelengths(i).points.Add(data2)
                wavelengths(i).points.Add(data3)
            Next
            save()
        End Sub

        ''' <summary>
        ''' Reads every row of the table into the slots in key order, as wavelength and point list.
        ''' If the read fails, it creates the table and fills it with default curves.
        ''' </summary>
        Public Function load() As Integer
            Dim i As Integer
            Dim totalrows As Integer
            Dim columnindex As Integer
            Dim result As Boolean 'over the whole table action
            Dim str(3, 10) As String
            totalrows = 0
            columnindex = 0
            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\sensor.sdf", "YOUR_DB_PASSWORD") 'opens apropriate table and displays it
            result = SQL.Get_Table("multiwavelinearisation", str, totalrows, columnindex, "i", "i,wavelength,data", "") 'gets the values, stores in sqldataarray
            If result Then
                ' Points are appended to the existing lists without clearing them, so load expects
                ' empty curves, as the constructor leaves them.
                For i = 0 To columnindex - 1
                    With wavelengths(i)
                        Dim j As Integer
                        .wavelength = str(1, i)
                        ' Parses the format written by save: points separated by ";", and angle
                        ' and correction separated by ",".
                        Dim elementarray() As String = str(2, i).Split(";")
                        For j = 0 To elementarray.Length - 1
                            Dim t As New classlinwavelen.classlinearistionpoint
                            Dim z() As String = elementarray(j).Split(",")
                            t.angle = z(0)
                            t.correction = z(1)
                            .points.Add(t)
                        Next
                    End With
                Next
            Else
                ' The database is closed and reopened after creating the table, before initialise
                ' writes the default rows. The defaults are written only when creation succeeds.
                result = SQL.Create_Table("multiwavelinearisation", "i int PRIMARY KEY,wavelength float,data nvarchar(244)")
                SQL.DB_Open(False, "", "")
                SQL.DB_Open(True, "\SDMemory\ADP600\Databases\sensor.sdf", "YOUR_DB_PASSWORD")
                'add some blank data in
                If result Then Call initialise()
            End If

            SQL.DB_Open(False, "", "")
            Return result
        End Function

        ''' <summary>
        ''' Replaces the whole table with one row per filter, written in filter order.
        ''' </summary>
        Public Function save() As Integer
            Dim i As Integer
            Dim result As Integer
            Dim str(3, 10) As String
            Dim totalrows As Integer
            Dim columnindex As Integer
            totalrows = 0
            columnindex = 0
            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\sensor.sdf", "YOUR_DB_PASSWORD") 'opens apropriate table and displays it
            ' Every row is removed first, so each curve is then inserted as new rather than
            ' edited.
            SQL.Delete_All("multiwavelinearisation")

            For i = 0 To digipol.filters.items.Count - 1
                wavelengths(i).save(True)
            Next

            SQL.DB_Open(False, "", "")
            Return result
        End Function

    End Class

    ''' <summary>
    ''' Runs alignment on a background thread: a startup reading, mechanical homing, and then
    ''' repeated queries whose values are left in the public fields for another thread to read.
    ''' status tracks the stage.
    ''' </summary>
    Public Class classThreadPolAlign
        Public running As Boolean
        Public finish As Boolean
        Public status As statuses
        Public steps As Integer = 0
        Public pmtset As Integer = 0
        Public resistor As Integer = 0
        Public pot0 As Integer = 0
        Public signal As Integer = 0

        Public Enum statuses As Byte
            idle
            reading
            homing
            quering
            finished
        End Enum

        ''' <summary>
        ''' The thread is a background thread, so it does not keep the application alive on exit.
        ''' </summary>
        Public Sub start()
            Dim t1 As New System.Threading.Thread(AddressOf Me.ThreadTaskSetup)
            t1.IsBackground = True
            t1.Start()
        End Sub

        Private Sub ThreadTaskSetup()
            Dim framestring As String = ""
            ' Any full read in progress is cancelled, and this thread waits for it to stop,
            ' checking every 100 ms, so the two never drive the instrument together.
            If digipolfullread.busy Then
                digipolfullread.cancel = True
                Do
                    Thread.Sleep(100)
                Loop While digipolfullread.busy
            End If

            ' finish is cleared here, so a stop request made before the thread reaches this point
            ' is lost. Callers should set finish only after running is True.
            finish = False
            running = True

            status = statuses.reading
            Call digipol.DummyStartupReading()

            status = statuses.homing
            Call digipol.HomeMechanical(framestring)

            status = statuses.quering
            ' Queries run about once a second until another thread sets finish, after which
            ' running drops to False.
            Do
                Call digipol.Query(steps, pmtset, resistor, pot0, signal)
                Thread.Sleep(1000)
            Loop While Not finish

            status = statuses.finished
            running = False
        End Sub
    End Class

    ''' <summary>
    ''' Polls the instrument's pot value on a background thread about every 500 ms. It sets updated
    ''' after each read so that a reader can clear the flag and detect the next value.
    ''' </summary>
    Public Class classThreadPotAlign
        Public running As Boolean
        Public finish As Boolean
        Public status As statuses
        Public potvalue As Integer = 0
        Public updated As Boolean = False

        Public Enum statuses As Byte
            idle
            reading
            quiting
            finished
        End Enum

        Public Sub start()
            Dim t1 As New System.Threading.Thread(AddressOf Me.ThreadTaskSetup)
            t1.IsBackground = True
            t1.Start()
        End Sub

        Private Sub ThreadTaskSetup()
            Dim framestring As String = ""
            If digipolfullread.busy Then
                digipolfullread.cancel = True
                Do
                    Thread.Sleep(100)
                Loop While digipolfullread.busy
            End If
            finish = False
            running = True

            status = statuses.reading
            Do
                Call digipol.GetPolPotValue(potvalue)
                ' updated is only ever set here, never cleared, so whoever consumes potvalue must
                ' reset it.
                updated = True
                Thread.Sleep(500)
            Loop While Not finish
            status = statuses.finished
            running = False
        End Sub
    End Class

    Partial Public Class classThreadExercise
        ''' <summary>
        ''' Shared state for the exercise thread: stepvalue is bounded by STEPMIN and STEPMAX
        ''' (-16000 to 16000), STEPINTERVAL is 1000, and numberofcycles is a count.
        ''' </summary>
        Public running As Boolean
        Public finish As Boolean
        Public status As statuses
        Public stepvalue As Integer = 0
        Public numberofcycles As Integer = 0
        ''' <summary>
        ''' direction starts at DIRECTION_NEG, which is 1; DIRECTION_POS is 0.
        ''' </summary>
        Public direction As Integer = DIRECTION_NEG
        Private STEPMIN As Integer = -16000
        Private STEPMAX As Integer = 16000
        Private Const STEPINTERVAL As Integer = 1000
        Private Const DIRECTION_POS As Integer = 0 'pos is toward motor
        Private Const DIRECTION_NEG As Integer = 1 'pos is toward motor
    End Class

End Module
