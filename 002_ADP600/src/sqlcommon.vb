''' <summary>
''' Wraps SQL Server Compact access in helpers that splice caller-supplied column lists, table
''' names, values and conditions into statement text and run it on a connection and command the
''' caller owns. A caller opens the connection with DB_Open, passes the same connection and command
''' to any number of query helpers, and then closes it with DB_Open(..., False). Each helper
''' overwrites the command's text and connection before executing. Exceptions from running a
''' statement are caught and turned into plain results such as False, 0, -1 or an empty string. The
''' shorter overloads at the end take no connection or command and hand each call on to SQL.
''' </summary>
Public Module sqlcommon


    'create database file
    Public Function DB_Create(ByVal filename As String, ByVal password As String) As Boolean
        ' Starts True so that an existing file counts as success; only an exception from
        ' CreateDatabase turns it False, and an existing file is neither opened nor checked.
        Dim createDatabase As Boolean = True

        If System.IO.File.Exists(filename) = False Then
            ' Uses the same connection-string layout that DB_Open builds, so a file created here
            ' opens there with the same password.
            Dim strSQLConnection As String = "data source = " & filename & ";Password=" & password & ";"
            Dim dbase As New SqlServerCe.SqlCeEngine(strSQLConnection)
            Try
                dbase.CreateDatabase()
            Catch ex As Exception
                createDatabase = False
            End Try
        End If
        Return createDatabase
    End Function

    'open database
    Public Function DB_Open(ByRef sql_connection As SqlServerCe.SqlCeConnection, ByVal TrueFalse As Boolean, Optional ByVal filename As String = "", Optional ByVal password As String = "") As Boolean
        Dim openresult As Boolean = True
        ' TrueFalse = False means close: the connection is closed only if it is open, and the call
        ' returns False, so False from a close is not an error.
        If TrueFalse = False Then
            If sql_connection.State = ConnectionState.Open Then
                sql_connection.Close()
            End If
            Return False
        ElseIf TrueFalse = openresult Then
            If sql_connection.State = ConnectionState.Open Then
                Return True
            End If
        End If

        ' A missing file only shows a message; the open below is still attempted, and its outcome
        ' alone sets the result.
        If System.IO.File.Exists(filename) = False Then
            MsgBox("Cannot find Database")
        End If
        ' This point is reached only when the connection isn't open, which matters because ADO.NET
        ' refuses a new connection string on an open connection.
        sql_connection.ConnectionString = "data source = " & filename & ";Password=" & password & ";"
        ' A failure to open is shown in a message box with the exception text and returned as
        ' False, so no exception reaches the caller.
        Try
            sql_connection.Open()
        Catch ex As Exception
            MsgBox("Cannot open sql connection " & filename & " Reason " & ex.Message)
            openresult = False
        End Try

        Return openresult
    End Function


    'gets a texvalue from sql using the columnname, tablename and searchcondition.
    Public Function Get_Text_Generic(ByRef sql_connection As SqlServerCe.SqlCeConnection, ByRef sql_command As SqlServerCe.SqlCeCommand, ByVal filename As String, ByVal password As String, ByVal columnlist As String, ByVal table As String, ByVal searchcondition As String, ByRef result As String) As Integer
        Dim sql_reader As Data.Common.DbDataReader

        Dim index As Integer
        Dim numcolumns As Integer = 1


        ' Cleared first so that a failed query or an empty result leaves the caller an empty
        ' string rather than an older value.
        result = ""

        ' The fragments go into the statement verbatim, so a text literal in searchcondition must
        ' carry its own quotes, as in parameter='lampmins'.
        sql_command.CommandText = "SELECT " & columnlist & " FROM " & table & " WHERE " & searchcondition
        sql_command.Connection = sql_connection

        'execute query
        Try
            sql_reader = sql_command.ExecuteReader
        Catch ex As Exception
            ' A failed query returns 0, the same value as a query that finds no row.
            Return 0
        End Try


        ' Counts columns by counting commas, so 'a,b,c' loops twice and gives numcolumns = 3;
        ' columnlist is a ByVal copy, so trimming it doesn't reach the caller.
        Do While columnlist.Contains(",") = True
            columnlist = columnlist.Substring(columnlist.IndexOf(",") + 1)
            numcolumns = numcolumns + 1
        Loop


        ' Only the first row is read. Read's Boolean stored in an Integer becomes -1 when a row is
        ' found and 0 when none is, and that is what the function returns.
        index = sql_reader.Read
        If index Then
            For loopindex = 0 To numcolumns - 1
                ' Each field is right-trimmed and followed by a tab, and the Substring below drops
                ' the last tab, so the values 'ab  ' and '5' give 'ab', a tab, then '5'.
                result = result & RTrim(sql_reader(loopindex).ToString) & vbTab
            Next
            result = result.Substring(0, result.Length - 1)
        End If

        sql_reader.Close()
        Return index
    End Function

    'sets a value in sql using the columnname, tablename and searchcondition.
    Public Function Set_Text_Generic(ByRef sql_connection As SqlServerCe.SqlCeConnection, ByRef sql_command As SqlServerCe.SqlCeCommand, ByVal filename As String, ByVal password As String, ByVal columnlist As String, ByVal table As String, ByVal searchcondition As String, ByRef value As String) As Integer
        Dim result As Boolean

        ' value is spliced in unquoted, so a text value must arrive already wrapped in single
        ' quotes, while a number can be passed as is.
        sql_command.CommandText = "UPDATE " & table & " SET " & columnlist & "=" & value & " WHERE " & searchcondition
        sql_command.Connection = sql_connection

        'execute query
        Try
            ' The affected-row count narrows to Boolean, where any nonzero count is True; returned
            ' as Integer, True is -1, so the result is -1 when a row changed and 0 when none
            ' matched or the statement failed.
            result = sql_command.ExecuteNonQuery
        Catch ex As Exception
            result = 0
        End Try

        Return result
    End Function

    'get number of records in table
    Public Function Count(ByRef sql_connection As SqlServerCe.SqlCeConnection, ByRef sql_command As SqlServerCe.SqlCeCommand, ByVal filename As String, ByVal password As String, ByVal tablename As String, ByVal columnname As String, Optional ByVal where As String = "") As Long
        Dim sql_reader As Data.Common.DbDataReader

        Dim result As Long

        ' WHERE is added only for a non-empty condition, so the default counts every row whose
        ' columnname is not null.
        If where <> "" Then
            where = " WHERE " & where
        End If

        sql_command.CommandText = "SELECT COUNT(" & columnname & ") FROM " & tablename & where

        sql_command.Connection = sql_connection

        'execute query
        Try
            sql_reader = sql_command.ExecuteReader
            sql_reader.Read()
            ' COUNT yields a single row, and its value is converted to Long; any exception while
            ' executing or reading gives -1, which no real count can equal.
            result = sql_reader(0)
            sql_reader.Close()
        Catch ex As Exception
            result = -1
        End Try

        Return result

    End Function

    'deletes an entry from a table given a condition
    Public Function Delete(ByRef sql_connection As SqlServerCe.SqlCeConnection, ByRef sql_command As SqlServerCe.SqlCeCommand, ByVal filename As String, ByVal password As String, ByVal tablename As String, ByVal where As String) As Boolean
        Dim result As Boolean

        sql_command.CommandText = "DELETE FROM " & tablename & " WHERE " & where
        sql_command.Connection = sql_connection

        'execute query
        Try
            ' A nonzero deleted-row count becomes True, while deleting nothing and a failed
            ' statement both give False.
            result = sql_command.ExecuteNonQuery
        Catch ex As Exception
            result = 0
        End Try

        Return result
    End Function

    'adds a record to a table
    Public Function Add_To_Table(ByRef sql_connection As SqlServerCe.SqlCeConnection, ByRef sql_command As SqlServerCe.SqlCeCommand, ByVal filename As String, ByVal password As String, ByVal tablename As String, ByVal columnnames As String, ByVal values As String) As Boolean


        Dim result As Boolean

        ' Column names and values pair up in order, and each text value needs its own quotes, as
        ' in "'lampmins',0".
        sql_command.CommandText = "INSERT INTO " & tablename & " (" & columnnames & ") VALUES (" & values & ")"
        sql_command.Connection = sql_connection

        'execute query
        Try
            result = sql_command.ExecuteNonQuery
        Catch ex As Exception
            result = 0
        End Try

        Return result
    End Function

    Public Function Edit_Table(ByRef sql_connection As SqlServerCe.SqlCeConnection, ByRef sql_command As SqlServerCe.SqlCeCommand, ByVal filename As String, ByVal password As String, ByVal tablename As String, ByVal setdata As String, ByVal wheredata As String) As Boolean
        Dim result As Boolean

        ' setdata is the whole SET clause, so several columns can change at once, as in "a=1,
        ' b='x'"; the result is True only when at least one row changed.
        sql_command.CommandText = "UPDATE " & tablename & " SET " & setdata & " WHERE " & wheredata
        sql_command.Connection = sql_connection

        'execute query
        Try
            result = sql_command.ExecuteNonQuery
        Catch ex As Exception
            result = 0
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Fills the array, indexed (column, row), with every field as text. The caller must size it to
    ''' at least FieldCount columns by row-count rows, since nothing here resizes it. Exceptions
    ''' from Read or from writing past its bounds reach the caller.
    ''' </summary>
    Public Function Get_Table(ByRef sql_connection As SqlServerCe.SqlCeConnection, ByRef sql_command As SqlServerCe.SqlCeCommand, ByVal filename As String, ByVal password As String, ByVal tablename As String, ByRef array(,) As String, ByRef cols As Integer, ByRef rows As Integer, Optional ByVal orderby As String = "", Optional ByVal colorder As String = "*", Optional ByVal where As String = "") As Boolean
        Dim sql_reader As Data.Common.DbDataReader = Nothing
        Dim tmpstr As String = ""

        Dim ans, row, col As Integer
        row = 0 'this is our row counter to reference the array

        ' -1 reads as True; ans drops to 0 only if the query throws, and it becomes the Boolean
        ' result.
        ans = -1



        sql_command.CommandText = "SELECT " & colorder & " FROM " & tablename

        If where <> "" Then
            sql_command.CommandText = sql_command.CommandText & " WHERE " & where
        End If

        ' ORDER BY is appended after WHERE, the order SQL requires; the colorder default of *
        ' selects every column.
        If orderby <> "" Then
            sql_command.CommandText = sql_command.CommandText & " ORDER BY " & orderby
        End If

        sql_command.Connection = sql_connection

        'execute query
        Try
            sql_reader = sql_command.ExecuteReader
        Catch ex As Exception
            ans = 0
        End Try

        If ans Then
            'ok so we've got the data in our input array. now lets put it into the output array
            Do While sql_reader.Read()
                For col = 0 To sql_reader.FieldCount - 1
                    array(col, row) = sql_reader(col).ToString()
                Next
                row = row + 1
            Loop
            rows = row
            ' When the For loop finishes, col equals FieldCount, so 3 fields and 2 rows give cols
            ' = 3 and rows = 2; with no rows both stay 0.
            cols = col
            sql_reader.Close()
        End If

        Return ans
    End Function

    ' SQL's own signatures. This module's names hide SQL's Shared methods wherever they are called unqualified,
    ' so the calls written for SQL bind here and are handed on to it.
    Public Function DB_Open(ByVal TrueFalse As Boolean, Optional ByVal filename As String = "", Optional ByVal password As String = "") As Boolean
        ' Each forwarding overload passes its arguments through unchanged and returns SQL's result
        ' as is; the longer overloads above are chosen whenever a connection and command come
        ' first.
        Return SQL.DB_Open(TrueFalse, filename, password)
    End Function
    Public Function Get_Text_Generic(ByVal columnlist As String, ByVal table As String, ByVal searchcondition As String, ByRef result As String) As Integer
        Return SQL.Get_Text_Generic(columnlist, table, searchcondition, result)
    End Function
    Public Function Set_Text_Generic(ByVal columnlist As String, ByVal table As String, ByVal searchcondition As String, ByRef value As String) As Integer
        Return SQL.Set_Text_Generic(columnlist, table, searchcondition, value)
    End Function
    Public Function Count(ByVal tablename As String, ByVal columnname As String, Optional ByVal where As String = "") As Long
        Return SQL.Count(tablename, columnname, where)
    End Function
    Public Function Add_To_Table(ByVal tablename As String, ByVal columnnames As String, ByVal values As String) As Boolean
        Return SQL.Add_To_Table(tablename, columnnames, values)
    End Function
    Public Function Edit_Table(ByVal tablename As String, ByVal setdata As String, ByVal wheredata As String) As Boolean
        Return SQL.Edit_Table(tablename, setdata, wheredata)
    End Function
    Public Function Get_Table(ByVal tablename As String, ByRef array(,) As String, ByRef cols As Integer, ByRef rows As Integer, Optional ByVal orderby As String = "", Optional ByVal colorder As String = "*", Optional ByVal where As String = "") As Boolean
        Return SQL.Get_Table(tablename, array, cols, rows, orderby, colorder, where)
    End Function

End Module
