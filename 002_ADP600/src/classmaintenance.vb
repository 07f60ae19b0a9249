' Keeps the instrument's service-inspection state. This covers the last service event, which is
' read from and written to a servicehistory table in one database, and a recommended service
' frequency, which is kept in a config table of another. load reads the chosen history row into a
' new event and stores it as the shared lastservice; if reading fails, it first creates the table
' and a default row i=0. duedate adds the frequency's interval to lastservice.timedate, and
' overdue, soon and daysuntilnextdue all build on it. Every database method opens its file first
' and closes it at the end, except load when keepopen is set.
Imports System
Imports System.Windows.Forms

Imports System.Data.SqlServerCe

Public Class classMaintenance

    ''' <summary>
    ''' load assigns lastservice through globals.maintenance, so this instance's lastservice changes
    ''' only when it is the instance that global refers to.
    ''' </summary>
    Public serviceinspection As New classServiceInspection

    ''' <summary>
    ''' Reads history row i into lastservice. Returns whether the servicehistory table could be read
    ''' or, if not, whether creating it succeeded. With keepopen set, the instrument database is
    ''' left open for the caller to close.
    ''' </summary>
    Public Function load(ByVal i As Long, Optional ByVal keepopen As Boolean = False) As Boolean
        Dim success As Boolean
        Dim result As Boolean
        Dim constantserror As String = ""
        Dim newevent As New classServiceInspection.classEvent
        Dim temparray(,) As String
        Dim tempi As Integer
        Dim tempj As Integer

        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\instrument.sdf", "DB_PASSWORD_PLACEHOLDER")
        ' Get_Table is given a buffer and two zeroed counters, but only its return value is used
        ' here: it decides between creating the table and reading row i.
        ReDim temparray(10, 10)
        tempi = 0
        tempj = 0

        success = SQL.Get_Table("servicehistory", temparray, tempi, tempj, "", "*", "")

        If Not success Then
            ' create new table
            constantserror = "i bigint, datetime float, date nvarchar(10), time nvarchar(8), engineer nvarchar(100), "
            constantserror &= "authorisation nvarchar(100), company nvarchar(100), contact nvarchar(100), reportno nvarchar(100)"
            success = SQL.Create_Table("servicehistory", constantserror)
            SQL.Add_To_Table("servicehistory", "i," & newevent.output(0), "0," & newevent.output(1))
        Else

            ' Fetches the output(0) columns of row i as one string, which is then split on tabs.
            ' Indexes 0 to 6 follow that column order: date, time, engineer, authorisation,
            ' company, contact, reportno.
            SQL.Get_Text_Generic(newevent.output(0), "servicehistory", "i=" & i.ToString, constantserror)

            Dim temparray2 As String()

            temparray2 = constantserror.Split(vbTab)

            ' Date and time are rejoined with a space before parsing, as a dd/MM/yy date and an
            ' HH:mm:ss time as written by output. If parsing fails, the event gets the current
            ' time instead.
            If Not globals.convertdatestrtodate(temparray2(0) & " " & temparray2(1), newevent.timedate) Then
                newevent.timedate = Now
            End If
            newevent.engineer = temparray2(2)
            ' Authorisation is stored as its byte number, so the text "2" converts back to
            ' official.
            newevent.engineerauthorisation = CType(temparray2(3), ADP600.classMaintenance.classServiceInspection.classEvent.enumengineerauthorisation)
            newevent.engineercompany = temparray2(4)
            newevent.engineercontact = temparray2(5)
            newevent.reportno = temparray2(6)
        End If
        globals.maintenance.serviceinspection.lastservice = newevent

        result = success
        If Not keepopen Then SQL.DB_Open(False, "", "")
        Return result
    End Function

    Public Class classServiceInspection

        Public lastservice As New classEvent
        Public recommendedfrequency As enumrecommendedfreqency = enumrecommendedfreqency.none
        Public Enum enumrecommendedfreqency
            none
            month1
            month2
            quarterly
            halfyear
            annually
            month18
            year2
        End Enum

        ''' <summary>
        ''' freq 99 is a sentinel meaning the current recommendedfrequency. Any value outside 1 to
        ''' 7, including 0 (none), falls to Case Else. inenglish returns fixed English text;
        ''' otherwise the text comes from globals.lang.dialogs entries 456 to 462.
        ''' </summary>
        Public Function recommendedfrequencystring(Optional ByVal freq As Byte = 99, Optional ByVal inenglish As Boolean = False) As String
            If freq = 99 Then freq = CType(recommendedfrequency, Byte)
            If inenglish Then
                Select Case freq
                    Case CType(enumrecommendedfreqency.month1, Byte)
                        Return "Once a month"
                    Case CType(enumrecommendedfreqency.month2, Byte)
                        Return "Once every 2 months"
                    Case CType(enumrecommendedfreqency.quarterly, Byte)
                        Return "Quarterly"
                    Case CType(enumrecommendedfreqency.halfyear, Byte)
                        Return "Once every six months"
                    Case CType(enumrecommendedfreqency.annually, Byte)
                        Return "Annually"
                    Case CType(enumrecommendedfreqency.month18, Byte)
                        Return "Once every 18 months"
                    Case CType(enumrecommendedfreqency.year2, Byte)
                        Return "Once every 2 years"
                    Case Else
                        Return "None"
                End Select
            Else
                Select Case freq
                    Case CType(enumrecommendedfreqency.month1, Byte)
                        Return globals.lang.dialogs(456)
                    Case CType(enumrecommendedfreqency.month2, Byte)
                        Return globals.lang.dialogs(457)
                    Case CType(enumrecommendedfreqency.quarterly, Byte)
                        Return globals.lang.dialogs(458)
                    Case CType(enumrecommendedfreqency.halfyear, Byte)
                        Return globals.lang.dialogs(459)
                    Case CType(enumrecommendedfreqency.annually, Byte)
                        Return globals.lang.dialogs(460)
                    Case CType(enumrecommendedfreqency.month18, Byte)
                        Return globals.lang.dialogs(461)
                    Case CType(enumrecommendedfreqency.year2, Byte)
                        Return globals.lang.dialogs(462)
                    Case Else
                        ' The fallback capitalises only the first letter of the language's
                        ' values(7) text.
                        Return globals.lang.values(7).Substring(0, 1).ToUpper & globals.lang.values(7).Substring(1)
                End Select
            End If
        End Function

        ''' <summary>
        ''' Adds the interval to lastservice.timedate. AddMonths clamps to the month's last day, so
        ''' a service on the 31st with month1 falls due on the 30th of a 30-day month. Case Else
        ''' covers year2 and also none, which is why overdue and soon test for none first.
        ''' </summary>
        Public Function duedate() As Date
            Select Case recommendedfrequency
                Case enumrecommendedfreqency.month1 : Return lastservice.timedate.AddMonths(1)
                Case enumrecommendedfreqency.month2 : Return lastservice.timedate.AddMonths(2)
                Case enumrecommendedfreqency.quarterly : Return lastservice.timedate.AddMonths(3)
                Case enumrecommendedfreqency.halfyear : Return lastservice.timedate.AddMonths(6)
                Case enumrecommendedfreqency.annually : Return lastservice.timedate.AddYears(1)
                Case enumrecommendedfreqency.month18 : Return lastservice.timedate.AddMonths(18)
                Case Else : Return lastservice.timedate.AddYears(2)
            End Select
        End Function

        ''' <summary>
        ''' none never counts as overdue. The members above none compare numerically because the
        ''' enum is declared in increasing order.
        ''' </summary>
        Public Function overdue() As Boolean
            If recommendedfrequency > enumrecommendedfreqency.none Then
                If Now > duedate() Then Return True
                Return False
            End If
            Return False
        End Function

        ''' <summary>
        ''' True once Now lies within period before the due date, and stays true once overdue. For
        ''' example, with a 7-day period and a noon due time, it turns True at noon seven days
        ''' earlier.
        ''' </summary>
        Public Function soon(ByVal period As TimeSpan) As Boolean
            If recommendedfrequency > enumrecommendedfreqency.none Then
                If Now > duedate.Subtract(period) Then Return True
                Return False
            End If
            Return False
        End Function

        ''' <summary>
        ''' shorttext gives fixed English. Otherwise a format from globals.lang.dialogsnext receives
        ''' the day count as its first argument. DateDiff by day counts calendar-day boundaries and
        ''' ignores time of day, so now 23:00 and due 09:00 the next day gives 1.
        ''' </summary>
        Public Function daysuntilnextdue(Optional ByVal shorttext As Boolean = False) As String
            Dim lang As New System.Text.StringBuilder
            Dim temp As String = ""

            If recommendedfrequency > enumrecommendedfreqency.none Then
                If overdue() Then
                    If shorttext Then
                        temp = "Overdue"
                    Else
                        lang.AppendFormat(globals.lang.dialogsnext(442, 1), New Object() {CType(DateDiff(DateInterval.Day, duedate, Now), String)})
                        temp = lang.ToString
                    End If
                Else
                    If shorttext Then
                        temp = "" & CType(DateDiff(DateInterval.Day, Now, duedate), String) & " days"
                    Else
                        lang.AppendFormat(globals.lang.dialogsnext(445, 2), New Object() {CType(DateDiff(DateInterval.Day, Now, duedate), String)})
                        temp = lang.ToString
                    End If
                End If
            Else
                If shorttext Then
                    temp = "Not scheduled"
                Else
                    temp = globals.lang.dialogsnext(448, 1)
                End If
            End If

            Return temp
        End Function

        ''' <summary>
        ''' A result of 0 from Get_Text_Generic is taken as no stored row, so the current setting
        ''' (none at start) is inserted; otherwise the stored text becomes the frequency. CInt of a
        ''' True insert result is -1, so success still gives a nonzero result and returns True.
        ''' </summary>
        Public Function load_recommendedfrequency() As Boolean

            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "DB_PASSWORD_PLACEHOLDER")
            Dim value As String = ""
            Dim temp As Boolean
            Dim result As Integer = SQL.Get_Text_Generic("value", "config", "lookup='service_recommendedservicefrequency'", value)
            If result = 0 Then
                result = CInt(SQL.Add_To_Table("config", "lookup,value", "'service_recommendedservicefrequency','" & CType(recommendedfrequency, Integer).ToString & "'"))
            Else
                ' The stored value is the enum's number as text, so "3" gives quarterly.
                recommendedfrequency = CType(value, enumrecommendedfreqency)
            End If
            temp = result <> 0

            SQL.DB_Open(False, "", "")
            Return temp

        End Function

        Public Function save_recommendedfrequency() As Boolean

            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\CONFIG.SDF", "DB_PASSWORD_PLACEHOLDER")
            Dim value As String = ""
            Dim temp As Boolean
            ' Writes the frequency as its number text, the form load_recommendedfrequency parses
            ' back.
            temp = SQL.Set_Text_Generic("value", "config", "lookup='service_recommendedservicefrequency'", CType(recommendedfrequency, Integer).ToString)

            SQL.DB_Open(False, "", "")
            Return temp
        End Function

        ''' <summary>
        ''' One service visit. A new event is filled with defaults, with timedate set to the moment
        ''' of construction, and load seeds these into a newly created table.
        ''' </summary>
        Public Class classEvent

            Public timedate As Date = Now
            Public engineer As String = "-"
            Public engineerauthorisation As enumengineerauthorisation = enumengineerauthorisation.official
            Public engineercompany As String = "Zenvomex + Pelratec"
            Public engineercontact As String = "+44 (0) 1632 960000"
            Public reportno As String = "-"

            Public Enum enumengineerauthorisation As Byte
                joepublic
                authorised
                official
            End Enum

            Public Sub New()

            End Sub

            Public Sub New(ByVal _timedate As Date, ByVal _engineer As String, ByVal _engineerauthorisation As enumengineerauthorisation, ByVal _engineercompany As String, ByVal _engineercontact As String, ByVal _reportno As String)
                timedate = _timedate
                engineer = _engineer
                engineerauthorisation = _engineerauthorisation
                engineercompany = _engineercompany
                engineercontact = _engineercontact
                reportno = _reportno
            End Sub

            Public Sub Copy(ByRef source As classEvent)
                timedate = source.timedate
                engineer = source.engineer
                engineerauthorisation = source.engineerauthorisation
                engineercompany = source.engineercompany
                engineercontact = source.engineercontact
                reportno = source.reportno
            End Sub

            ''' <summary>
            ''' Tab-separated text in the same field order as output. timedate.ToString follows the
            ''' current culture here, unlike the fixed dd/MM/yy and HH:mm:ss formats of output.
            ''' </summary>
            Public Function OutputToString() As String
                Dim outputstr As String = ""
                outputstr = timedate.ToString & vbTab
                outputstr &= engineer & vbTab
                outputstr &= CType(engineerauthorisation, Byte).ToString & vbTab
                outputstr &= engineercompany & vbTab
                outputstr &= engineercontact & vbTab
                outputstr &= reportno
                Return outputstr
            End Function

            Public Function save() As Boolean
                SQL.DB_Open(True, "\SDMemory\ADP600\Databases\instrument.sdf", "DB_PASSWORD_PLACEHOLDER")
                Dim temp As Boolean
                ' Always updates row i=0 with the mode-2 assignment list, whatever row load read.
                temp = SQL.Edit_Table("servicehistory", output(2), "i=" & 0)
                SQL.DB_Open(False, "", "")
                Return temp
            End Function

            ''' <summary>
            ''' Builds SQL fragments. Mode 0 gives the column list, mode 1 the quoted values in the
            ''' same order for an insert, and any other mode a column='value' list for an update.
            ''' Text fields pass through SQL.FormatString, and a time of 2:07:09 PM is written as
            ''' '14:07:09'.
            ''' </summary>
            Public Function output(ByVal outputmode As Byte) As String
                Dim temp As String = ""
                If outputmode = 0 Then
                    temp = "date,time,engineer,authorisation,company,contact,reportno"
                ElseIf outputmode = 1 Then
                    temp = "'" & timedate.ToString("dd/MM/yy") & "',"
                    temp &= "'" & timedate.ToString("HH:mm:ss") & "',"
                    temp &= "'" & SQL.FormatString(engineer) & "',"
                    temp &= "'" & CType(engineerauthorisation, Byte).ToString & "',"
                    temp &= "'" & SQL.FormatString(engineercompany) & "',"
                    temp &= "'" & SQL.FormatString(engineercontact) & "',"
                    temp &= "'" & SQL.FormatString(reportno) & "'"
                Else
                    temp = "date='" & timedate.ToString("dd/MM/yy") & "',"
                    temp &= "time='" & timedate.ToString("HH:mm:ss") & "',"
                    temp &= "engineer='" & SQL.FormatString(engineer) & "',"
                    temp &= "authorisation='" & CType(engineerauthorisation, Byte).ToString & "',"
                    temp &= "company='" & SQL.FormatString(engineercompany) & "',"
                    temp &= "contact='" & SQL.FormatString(engineercontact) & "',"
                    temp &= "reportno='" & SQL.FormatString(reportno) & "'"
                End If
                Return temp
            End Function

        End Class

    End Class

End Class
