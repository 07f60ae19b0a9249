' Keeps persistent statistics in a SQL Server Compact file at a fixed path: running minute
' counters (lampmins, tecmins, displaymins, psumins), a lamp change text, and a histogram of
' readings counted in one-unit buckets from -90 to 90 with a low and a high overflow bucket.
' Either class creates the file and its three tables when the file is absent. classUsageTimers
' loads its counters when constructed, and a one-minute timer then advances and saves them through
' the sqlcommon helpers on the module-level connection and command. classStatsReading uses its own
' connection, opening and closing it around each histogram increment.
Imports System.Data.SqlServerCe
Imports Rebex.Time

Module stats
    Const STATSDBFILENAME As String = "STATS.SDF"
    Const STATSDBPASSWORD As String = "<stats-db-password>"
    ''' <summary>
    ''' Copied into the usage timer's Enabled once loading reports success; False keeps the counters
    ''' from advancing.
    ''' </summary>
    Const ENABLED As Boolean = True

    ''' <summary>
    ''' Shared by every classUsageTimers instance for load and save; save writes only while this
    ''' connection is Closed.
    ''' </summary>
    Dim stats_SQL_Connection As New SqlCeConnection
    Dim stats_SQL_Command As New SqlCeCommand


    ''' <summary>
    ''' The table creators open the fixed path rather than filename, so filename must name that same
    ''' file; a CreateDatabase failure is not caught.
    ''' </summary>
    Private Sub createstatstables(ByVal filename As String)
        Dim sqlconnection As String = "data source = " & filename & ";Password=" & STATSDBPASSWORD & ";"
        If System.IO.File.Exists(filename) = False Then
            Dim dbase As New SqlCeEngine(sqlconnection)
            dbase.CreateDatabase()
            createkeyactivitytable()
            createreadingtable()
            createusagetable()
        End If
    End Sub


    Private Sub createkeyactivitytable()
        Dim connection As New SqlCeConnection
        Dim command As New SqlCeCommand
        Dim stats_db As String = "\SDMemory\ADP600\Databases\STATS.SDF"

        Dim sqlconnection As String = "data source = " & stats_db & ";Password=" & STATSDBPASSWORD & ";"

        connection = New SqlCeConnection(sqlconnection)
        connection.Open()
        command.Connection = connection
        'create new table
        command.CommandText = "CREATE TABLE keyactivity (object nvarchar(50), data nvarchar(100));"
        ' Any failure creating the table, such as the table already existing, is ignored, and the
        ' connection is still closed.
        Try
            command.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        connection.Close()


    End Sub

    Private Sub createreadingtable()
        Dim connection As New SqlCeConnection
        Dim command As New SqlCeCommand
        Dim stats_db As String = "\SDMemory\ADP600\Databases\STATS.SDF"

        Dim sqlconnection As String = "data source = " & stats_db & ";Password=" & STATSDBPASSWORD & ";"
        connection = New SqlCeConnection(sqlconnection)
        connection.Open()
        command.Connection = connection
        'create new table
        command.CommandText = "CREATE TABLE readings (parameter nvarchar(50), value bigint);"
        Try
            command.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        ' Seeds 183 zero-count rows: -91 and 91 become rangelow and rangehigh, and the rest use
        ' the +00;-00 format, so 5 gives range+05, -12 gives range-12 and 0 gives range+00;
        ' recordreading only updates, so these rows must exist.
        For loopindex = -91 To 91
            Dim range As String
            If loopindex = -91 Then
                range = "rangelow"
            ElseIf loopindex = 91 Then
                range = "rangehigh"
            Else
                range = "range" & loopindex.ToString("+00;-00")
            End If
            command.CommandText = "INSERT INTO readings (parameter,value) VALUES ('" & range & "',0)"
            Try
                command.ExecuteNonQuery()
            Catch ex As Exception
            End Try
        Next
        connection.Close()
    End Sub

    Private Sub createusagetable()
        Dim connection As New SqlCeConnection
        Dim command As New SqlCeCommand
        Dim stats_db As String = "\SDMemory\ADP600\Databases\STATS.SDF"

        Dim sqlconnection As String = "data source = " & stats_db & ";Password=" & STATSDBPASSWORD & ";"

        connection = New SqlCeConnection(sqlconnection)
        connection.Open()
        command.Connection = connection
        'create new table
        command.CommandText = "CREATE TABLE usage (parameter nvarchar(50), value nvarchar(50));"
        Try
            command.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        connection.Close()

    End Sub

    Public Class classUsageTimers
        Const SAVEINTERVALMINS As Integer = 1

        Public lampmins As Int64 = 0
        'lamp change details
        Public lampchangedetails As String = "--/--/-- --:--"
        Public tecmins As Int64 = 0, displaymins As Int64 = 0, psumins As Int64 = 0
        Public WithEvents timerusage As New Timer
        Public loadedok As Boolean
        ''' <summary>
        ''' lampmins / 60 is a floating division, and the implicit conversion to Long rounds half to
        ''' even: 89 minutes gives 1, 90 gives 2 and 150 gives 2.
        ''' </summary>
        Public Function lamphours() As Long
            Return lampmins / 60
        End Function
        Public Sub New()
            'load existing values
            Dim stats_db As String = "\SDMemory\ADP600\Databases\STATS.SDF"
            If System.IO.File.Exists(stats_db) = False Then
                createstatstables(stats_db)
            End If

            ' tick adds Interval / 60000 per counter, so this interval makes each tick add exactly
            ' 1 minute.
            timerusage.Interval = 60000 'every minute
            ' load returns only its final lookup, for lampchangedetails; on a new database that
            ' row is inserted rather than found, so the timer stays off until a later construction
            ' finds it.
            If load() Then
                loadedok = True
                timerusage.Enabled = ENABLED
            End If
        End Sub
        Private Sub tick() Handles timerusage.Tick
            ' Lamp minutes accrue only while modpolarimeter.digipol.lampstatus is 1; the other
            ' counters accrue on every tick, and each tick saves.
            If modpolarimeter.digipol.lampstatus = 1 Then
                lampmins = lampmins + (timerusage.Interval / 60000)
            End If
            tecmins = tecmins + (timerusage.Interval / 60000)
            displaymins = displaymins + (timerusage.Interval / 60000)
            psumins = psumins + (timerusage.Interval / 60000)
            save()
        End Sub

        Public Function load() As Boolean
            Dim result As Boolean
            Dim value As String = ""
            ' The open's result isn't checked; if it fails, every lookup returns 0, the in-memory
            ' defaults are kept, and load returns False.
            DB_Open(stats_SQL_Connection, True, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD)
            ' A 0 result, whether from no row or a failed query, inserts a row holding the
            ' in-memory value; otherwise the stored text replaces it, and Convert.ToInt64 throws
            ' on text that isn't a whole number.
            result = Get_Text_Generic(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "value", "usage", "parameter='lampmins'", value)
            If result = 0 Then
                Add_To_Table(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "usage", "parameter,value", "'lampmins'," & lampmins.ToString)
            Else
                lampmins = Convert.ToInt64(value)
            End If

            result = Get_Text_Generic(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "value", "usage", "parameter='tecmins'", value)
            If result = 0 Then
                Add_To_Table(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "usage", "parameter,value", "'tecmins'," & tecmins.ToString)
            Else
                tecmins = Convert.ToInt64(value)
            End If

            result = Get_Text_Generic(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "value", "usage", "parameter='displaymins'", value)
            If result = 0 Then
                Add_To_Table(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "usage", "parameter,value", "'displaymins'," & displaymins.ToString)
            Else
                displaymins = Convert.ToInt64(value)
            End If

            result = Get_Text_Generic(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "value", "usage", "parameter='psumins'", value)
            If result = 0 Then
                Add_To_Table(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "usage", "parameter,value", "'psumins'," & psumins.ToString)
            Else
                psumins = Convert.ToInt64(value)
            End If

            result = Get_Text_Generic(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "value", "usage", "parameter='lampchangedetails'", value)
            If result = 0 Then
                Add_To_Table(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "usage", "parameter,value", "'lampchangedetails','" & lampchangedetails & "'")
            Else
                lampchangedetails = value
            End If

            DB_Open(stats_SQL_Connection, False)
            Return result
        End Function

        Public Function save() As Boolean
            Dim result As Boolean = False

            ' If the shared connection is open elsewhere, nothing is written and False is
            ' returned.
            If stats_SQL_Connection.State = ConnectionState.Closed Then
                DB_Open(stats_SQL_Connection, True, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD)

                ' Each update runs only if the previous one changed a row, so a missing row or a
                ' failed update leaves the later counters unsaved that time; Set_Text_Generic's -1
                ' reads as True.
                result = Set_Text_Generic(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "value", "usage", "parameter='lampmins'", lampmins.ToString)
                If result Then result = Set_Text_Generic(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "value", "usage", "parameter='tecmins'", tecmins.ToString)
                If result Then result = Set_Text_Generic(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "value", "usage", "parameter='displaymins'", displaymins.ToString)
                If result Then result = Set_Text_Generic(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "value", "usage", "parameter='psumins'", psumins.ToString)
                ' Quoted because Set_Text_Generic splices value into the statement as is.
                If result Then result = Set_Text_Generic(stats_SQL_Connection, stats_SQL_Command, "\SDMemory\ADP600\Databases\STATS.SDF", STATSDBPASSWORD, "value", "usage", "parameter='lampchangedetails'", "'" & lampchangedetails & "'")

                DB_Open(stats_SQL_Connection, False)
            End If
            Return result
        End Function

    End Class

    Public Class classStatsReading
        Private sqlConnection As New SqlCeConnection
        Private sqlConnectionString As String
        Private sqlCommand As New SqlCeCommand

        Sub New()

            Dim stats_db As String = "\SDMemory\ADP600\Databases\STATS.SDF"

            'create database if it doesn't exist
            sqlConnectionString = "data source = " & stats_db & ";Password=" & STATSDBPASSWORD & ";"
            If System.IO.File.Exists(stats_db) = False Then
                Dim dbase As New SqlCeEngine(sqlConnectionString)
                dbase.CreateDatabase()
                createkeyactivitytable()
                createreadingtable()
                createusagetable()
            End If

            ' Only the connection string is set here, because recordreading opens and closes the
            ' connection on each call.
            sqlConnection.ConnectionString = sqlConnectionString

        End Sub

        Public Sub recordreading(ByVal value As Double)
            Dim roundedvalue As Integer

            Dim parameter As String


            ' Values beyond ±90 are pinned to the overflow buckets before flooring, so -90.5 goes
            ' to rangelow and 90.5 to rangehigh, while exactly -90 and 90 keep their own buckets.
            If value < -90 Then
                value = -91
            ElseIf value > 90 Then
                value = 91
            End If
            ' Flooring picks the bucket, so 12.7 goes to range+12 and -0.3 goes to range-01.
            roundedvalue = Math.Floor(value)
            If roundedvalue = -91 Then
                parameter = "rangelow"
            ElseIf roundedvalue = 91 Then
                parameter = "rangehigh"
            Else
                parameter = "range" & roundedvalue.ToString("+00;-00")
            End If
            If sqlConnection.State = ConnectionState.Closed Then
                sqlConnection.Open()
            End If
            sqlCommand.Connection = sqlConnection
            sqlCommand.CommandText = "SELECT * FROM readings WHERE parameter='" & parameter & "'"
            'execute query
            Try
                sqlCommand.ExecuteReader()
            Catch ex As Exception
                sqlConnection.Close()
                Exit Sub
            End Try


            Dim reader As Data.Common.DbDataReader
            'execute query
            Try
                ' A failure to run the query closes the connection and drops the reading.
                reader = sqlCommand.ExecuteReader
            Catch ex As Exception
                sqlConnection.Close()
                Exit Sub
            End Try

            Dim readerresult As Boolean = reader.Read
            Dim newcount As Integer
            ' If the bucket row is missing, newcount is 0 and the UPDATE below matches no row, so
            ' the reading is not stored.
            If readerresult Then
                newcount = CInt(reader("value")) + 1
            Else
                newcount = 0
            End If

            sqlCommand.Connection = sqlConnection
            sqlCommand.CommandText = "UPDATE readings SET value='" & newcount.ToString & "'" & " WHERE parameter='" & parameter & "'"
            ' A failed update is ignored, and the connection is closed either way.
            Try
                sqlCommand.ExecuteNonQuery()
            Catch ex As Exception

            End Try

            sqlConnection.Close()

        End Sub

    End Class

End Module
