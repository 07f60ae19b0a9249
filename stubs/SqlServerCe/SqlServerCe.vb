' Stands in for System.Data.SqlServerCe (SQL Server Compact for Windows CE): only the members 002_ADP600 calls
' (SqlCeConnection, SqlCeCommand with its @parameters, SqlCeEngine and the readers they return), handing the work
' on to SQLite through Microsoft.Data.Sqlite. CE paths such as \SDMemory\ADP600\Databases\X.sdf map to
' /SDMemory/ADP600/Databases/ and the file whose name matches X without regard to case; the password is ignored;
' text compares without regard to case; datetime columns are written as ISO text and read back as dates; readers
' are read out at once, so one left open blocks nothing.
Namespace System.Data.SqlServerCe

    Public Class SqlCeConnection
        Private _inner As SqliteConnection
        Private datecache As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

        Public Property ConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionstring As String)
            Me.ConnectionString = connectionstring
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                If _inner Is Nothing Then Return ConnectionState.Closed
                Return ConnectionState.Open
            End Get
        End Property

        Public Sub Open()
            If _inner IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Dim source As String = cesql.datasource(ConnectionString)
            Dim filename As String = cesql.mappath(source)
            ' A missing file raises FileNotFoundException in this stub, whereas SQL Server Compact
            ' raises SqlCeException for the same case, so a caller that catches only
            ' SqlCeException will not catch it here.
            If Not File.Exists(filename) Then
                Throw New FileNotFoundException("The database file cannot be found. Check the path to the database. [ Data Source = " & source & " ]", filename)
            End If
            _inner = cesql.openfile(filename, SqliteOpenMode.ReadWrite)
            datecache.Clear()
        End Sub

        Public Sub Close()
            If _inner IsNot Nothing Then
                _inner.Dispose()
                _inner = Nothing
            End If
        End Sub

        Friend ReadOnly Property inner As SqliteConnection
            Get
                Return _inner
            End Get
        End Property

        Friend Sub schemachanged()
            datecache.Clear()
        End Sub

        ' The datetime-declared columns of the named tables.
        Friend Function datecolumns(ByVal tables As List(Of String)) As HashSet(Of String)
            Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each table As String In tables
                Dim columns As HashSet(Of String) = Nothing
                If Not datecache.TryGetValue(table, columns) Then
                    columns = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    Using c As SqliteCommand = _inner.CreateCommand()
                        c.CommandText = "SELECT name, type FROM pragma_table_info($t)"
                        c.Parameters.AddWithValue("$t", table)
                        Using r As SqliteDataReader = c.ExecuteReader()
                            While r.Read()
                                If cesql.isdatetype(r.GetString(1)) Then columns.Add(r.GetString(0))
                            End While
                        End Using
                    End Using
                    datecache(table) = columns
                End If
                result.UnionWith(columns)
            Next
            Return result
        End Function
    End Class

    Public Class SqlCeCommand
        Public Property CommandText As String = ""
        Public Property Connection As SqlCeConnection
        Public ReadOnly Property Parameters As New SqlCeParameterCollection

        Public Function ExecuteNonQuery() As Integer
            Dim st As cestatement = prepare()
            If st.kind = "ALTERCOLUMN" Then
                cesql.altercolumn(Connection.inner, st)
                Connection.schemachanged()
                Return -1
            End If
            Using c As SqliteCommand = command(st)
                Dim result As Integer = c.ExecuteNonQuery()
                If st.kind = "CREATE" OrElse st.kind = "ALTER" OrElse st.kind = "DROP" Then
                    ' as SQL CE, -1 for a statement that changes no rows (the callers take it as success)
                    Connection.schemachanged()
                    Return -1
                End If
                Return result
            End Using
        End Function

        Public Function ExecuteReader() As Common.DbDataReader
            Dim st As cestatement = prepare()
            Using c As SqliteCommand = command(st)
                Return cesql.readall(c)
            End Using
        End Function

        ' The SQLite command for the translated text, with the parameters handed on.
        Private Function command(ByVal st As cestatement) As SqliteCommand
            Dim c As SqliteCommand = Connection.inner.CreateCommand()
            c.CommandText = st.sql
            For Each p As SqlCeParameter In Parameters
                c.Parameters.AddWithValue(p.ParameterName, p.Value)
            Next
            Return c
        End Function

        Private Function prepare() As cestatement
            If Connection Is Nothing Then Throw New InvalidOperationException("The Connection property has not been set.")
            If Connection.inner Is Nothing Then Throw New InvalidOperationException("The command needs an open connection.")
            Return cesql.translate(CommandText, Connection)
        End Function
    End Class

    Public Class SqlCeParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

    Public Class SqlCeParameterCollection
        Inherits List(Of SqlCeParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As SqlCeParameter
            Dim p As New SqlCeParameter With {.ParameterName = parameterName, .Value = value}
            Add(p)
            Return p
        End Function
    End Class

    Public Class SqlCeEngine
        Private connectionstring As String

        Public Sub New(ByVal connectionstring As String)
            Me.connectionstring = connectionstring
        End Sub

        Public Sub CreateDatabase()
            Dim source As String = cesql.datasource(connectionstring)
            Dim filename As String = cesql.mappath(source)
            ' An existing file raises IOException in this stub, where SQL Server Compact's
            ' CreateDatabase raises SqlCeException. The file that is written is an SQLite
            ' database, not an .sdf file.
            If File.Exists(filename) Then Throw New IOException("The database file already exists. [ Data Source = " & source & " ]")
            Using c As SqliteConnection = cesql.openfile(filename, SqliteOpenMode.ReadWriteCreate)
                Using cmd As SqliteCommand = c.CreateCommand()
                    cmd.CommandText = "VACUUM"
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub
    End Class

    Friend Class cestatement
        Public sql As String
        Public kind As String
        Public table As String
        Public column As String
        Public newtype As String
    End Class

    Friend Module cesql
        Private ReadOnly comparisons As String() = {"=", "==", "<", ">", "<=", ">=", "<>", "!="}
        Private ReadOnly isoformats As String() = {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd"}
        Private ReadOnly constraintwords As String() = {"CONSTRAINT", "PRIMARY", "NOT", "NULL", "UNIQUE", "CHECK", "DEFAULT", "COLLATE", "REFERENCES", "GENERATED", "AS"}

        ' INFORMATION_SCHEMA.COLUMNS as far as the code reads it.
        Private Const infocolumns As String = "(SELECT m.name AS TABLE_NAME, p.name AS COLUMN_NAME, " &
            "CASE WHEN p.type LIKE '%char%(%' THEN CAST(substr(p.type, instr(p.type, '(') + 1) AS INTEGER) END AS CHARACTER_MAXIMUM_LENGTH " &
            "FROM sqlite_master AS m, pragma_table_info(m.name) AS p WHERE m.type = 'table' ORDER BY m.name, p.cid)"

        Friend Function datasource(ByVal connectionstring As String) As String
            For Each pair As String In connectionstring.Split(";"c)
                Dim eq As Integer = pair.IndexOf("="c)
                If eq > 0 AndAlso pair.Substring(0, eq).Trim().Equals("data source", StringComparison.OrdinalIgnoreCase) Then
                    Return pair.Substring(eq + 1).Trim()
                End If
            Next
            Return ""
        End Function

        ' \SDMemory\ADP600\Databases\X.sdf -> /SDMemory/ADP600/Databases/x.SDF: each part matches an existing entry
        ' without regard to case; parts that match nothing stay as written.
        Friend Function mappath(ByVal cepath As String) As String
            Dim p As String = cepath.Trim().Replace("\"c, "/"c)
            Dim current As String = If(p.StartsWith("/"), "/", Directory.GetCurrentDirectory())
            For Each part As String In p.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim nextpath As String = Path.Combine(current, part)
                If Not File.Exists(nextpath) AndAlso Not Directory.Exists(nextpath) AndAlso Directory.Exists(current) Then
                    For Each entry As String In Directory.GetFileSystemEntries(current)
                        If String.Equals(Path.GetFileName(entry), part, StringComparison.OrdinalIgnoreCase) Then
                            nextpath = entry
                            Exit For
                        End If
                    Next
                End If
                current = nextpath
            Next
            Return current
        End Function

        Friend Function openfile(ByVal filename As String, ByVal mode As SqliteOpenMode) As SqliteConnection
            Dim builder As New SqliteConnectionStringBuilder()
            builder.DataSource = filename
            builder.Mode = mode
            builder.Pooling = False
            builder.DefaultTimeout = 30
            Dim connection As New SqliteConnection(builder.ToString())
            connection.Open()
            ' SQLCE compares strings by character code after ignoring case. SQL Server Compact's
            ' default collation is also case-insensitive but culture-aware, so accented letters
            ' and punctuation can sort in a different order in this stub.
            connection.CreateCollation("SQLCE", Function(a As String, b As String) String.Compare(a, b, StringComparison.OrdinalIgnoreCase))
            Return connection
        End Function

        Friend Function isdatetype(ByVal declared As String) As Boolean
            Return declared.Trim().StartsWith("datetime", StringComparison.OrdinalIgnoreCase)
        End Function

        ' Reads every row at once, giving each value the type SQL CE gives its column's declared type.
        Friend Function readall(ByVal command As SqliteCommand) As Common.DbDataReader
            Dim table As New DataTable()
            Using r As SqliteDataReader = command.ExecuteReader()
                Dim declared(r.FieldCount - 1) As String
                For i As Integer = 0 To r.FieldCount - 1
                    Dim name As String = r.GetName(i)
                    ' An empty or repeated column name gets "_" and its index appended, because
                    ' DataTable needs unique names; a second "ID" at index 3 becomes "ID_3". SQL
                    ' Server Compact's reader keeps the names as the query returns them, so
                    ' GetName and GetOrdinal see the suffixed name only in this stub.
                    If name = "" OrElse table.Columns.Contains(name) Then name &= "_" & i.ToString()
                    ' Every column is typed Object, so GetFieldType gives Object for each column
                    ' in this stub, unlike SQL Server Compact, whose reader gives the column's own
                    ' CLR type.
                    table.Columns.Add(name, GetType(Object))
                Next
                Dim values(r.FieldCount - 1) As Object
                While r.Read()
                    For i As Integer = 0 To r.FieldCount - 1
                        If declared(i) Is Nothing Then declared(i) = r.GetDataTypeName(i).Trim().ToLowerInvariant()
                        values(i) = cevalue(r.GetValue(i), declared(i))
                    Next
                    table.Rows.Add(values)
                End While
            End Using
            Return table.CreateDataReader()
        End Function

        Private Function cevalue(ByVal value As Object, ByVal declared As String) As Object
            If value Is DBNull.Value Then Return value
            Try
                Select Case declared
                    Case "bit" : Return Convert.ToInt64(value) <> 0
                    Case "tinyint" : Return Convert.ToByte(value)
                    Case "smallint" : Return Convert.ToInt16(value)
                    ' Only these four types and datetime are converted. Other declared types keep
                    ' the type SQLite gives, so numeric and money values come back as Int64 or
                    ' Double rather than the Decimal that SQL Server Compact returns.
                    Case "int" : Return Convert.ToInt32(value)
                End Select
                If isdatetype(declared) AndAlso TypeOf value Is String Then
                    Dim d As DateTime
                    If DateTime.TryParseExact(CStr(value), isoformats, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
                    If DateTime.TryParse(CStr(value), CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then Return d
                End If
            Catch
            End Try
            ' A value whose conversion throws, or datetime text that matches neither the ISO
            ' formats nor the current culture, is returned as SQLite gave it. The caller may then
            ' receive a String where SQL Server Compact would hold a DateTime.
            Return value
        End Function

        ' ---- SQL CE text to SQLite text ----

        Friend Function translate(ByVal sql As String, ByVal connection As SqlCeConnection) As cestatement
            Dim st As New cestatement()
            Dim tokens As List(Of String) = tokenise(sql)
            Dim first As Integer = nextsig(tokens, -1)
            st.kind = If(first < 0, "", tokens(first).ToUpperInvariant())
            Select Case st.kind
                Case "SELECT", "INSERT", "UPDATE", "DELETE"
                    If tokens.Exists(Function(t) t.StartsWith("'") OrElse t.StartsWith("@")) Then
                        Dim datecols As HashSet(Of String) = connection.datecolumns(tablesof(tokens))
                        If st.kind = "INSERT" Then normaliseinsert(tokens, datecols)
                        For i As Integer = 0 To tokens.Count - 1
                            If tokens(i).StartsWith("'") Then
                                Dim p As Integer = prevsig(tokens, i)
                                Dim q As Integer = prevsig(tokens, p)
                                If q >= 0 AndAlso Array.IndexOf(comparisons, tokens(p)) >= 0 AndAlso datecols.Contains(identname(tokens(q))) Then
                                    tokens(i) = isoliteral(tokens(i))
                                End If
                                If st.kind <> "INSERT" Then tokens(i) &= " COLLATE SQLCE"
                            ElseIf tokens(i).StartsWith("@") AndAlso st.kind <> "INSERT" Then
                                tokens(i) &= " COLLATE SQLCE"
                            End If
                        Next
                    End If
                    collateorderby(tokens)
                    For i As Integer = 0 To tokens.Count - 3
                        If isword(tokens(i), "INFORMATION_SCHEMA") AndAlso tokens(i + 1) = "." AndAlso isword(tokens(i + 2), "COLUMNS") Then
                            tokens(i) = infocolumns
                            tokens(i + 1) = ""
                            tokens(i + 2) = ""
                        End If
                    Next
                Case "CREATE"
                    Dim t As Integer = nextsig(tokens, first)
                    If t >= 0 AndAlso isword(tokens(t), "TABLE") Then
                        Dim open As Integer = tokens.IndexOf("(")
                        If open > 0 Then
                            For Each def As Integer() In splitlist(tokens, open)
                                nocase(tokens, def(0), def(1))
                            Next
                        End If
                    End If
                Case "ALTER"
                    ' ALTER TABLE t ALTER COLUMN c type / ALTER TABLE t ADD [COLUMN] c type
                    Dim w(4) As Integer
                    w(0) = nextsig(tokens, first)
                    For k As Integer = 1 To 4
                        w(k) = If(w(k - 1) < 0, -1, nextsig(tokens, w(k - 1)))
                    Next
                    If w(3) >= 0 AndAlso isword(tokens(w(0)), "TABLE") Then
                        If isword(tokens(w(2)), "ALTER") AndAlso w(4) >= 0 AndAlso isword(tokens(w(3)), "COLUMN") Then
                            st.kind = "ALTERCOLUMN"
                            st.table = identname(tokens(w(1)))
                            st.column = identname(tokens(w(4)))
                            st.newtype = String.Concat(tokens.GetRange(w(4) + 1, tokens.Count - w(4) - 1)).Trim().TrimEnd(";"c).Trim()
                        ElseIf isword(tokens(w(2)), "ADD") Then
                            nocase(tokens, If(isword(tokens(w(3)), "COLUMN"), w(3) + 1, w(2) + 1), tokens.Count)
                        End If
                    End If
            End Select
            st.sql = String.Concat(tokens)
            Return st
        End Function

        ' ALTER COLUMN: SQLite has none, so the column's declared type is changed in the stored schema, which is
        ' safe while its storage affinity stays the same (nvarchar(20) -> nvarchar(24)).
        Friend Sub altercolumn(ByVal connection As SqliteConnection, ByVal st As cestatement)
            Dim name As String = Nothing, tablesql As String = Nothing
            Using c As SqliteCommand = connection.CreateCommand()
                c.CommandText = "SELECT name, sql FROM sqlite_master WHERE type = 'table' AND name = $t COLLATE NOCASE"
                c.Parameters.AddWithValue("$t", st.table)
                Using r As SqliteDataReader = c.ExecuteReader()
                    If r.Read() Then
                        name = r.GetString(0)
                        tablesql = r.GetString(1)
                    End If
                End Using
            End Using
            ' A missing table raises InvalidOperationException here (so does a missing column,
            ' further down), where SQL Server Compact raises SqlCeException.
            If name Is Nothing Then Throw New InvalidOperationException("The specified table does not exist. [ " & st.table & " ]")
            Dim tokens As List(Of String) = tokenise(tablesql)
            For Each def As Integer() In splitlist(tokens, tokens.IndexOf("("))
                Dim n As Integer = nextsig(tokens, def(0) - 1)
                If n < 0 OrElse n >= def(1) OrElse Not String.Equals(identname(tokens(n)), st.column, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim typeend As Integer = n
                Dim k As Integer = nextsig(tokens, n)
                Dim depth As Integer = 0
                While k >= 0 AndAlso k < def(1) AndAlso (depth > 0 OrElse Array.IndexOf(constraintwords, tokens(k).ToUpperInvariant()) < 0)
                    If tokens(k) = "(" Then depth += 1
                    If tokens(k) = ")" Then depth -= 1
                    typeend = k
                    k = nextsig(tokens, k)
                End While
                Dim oldtype As String = String.Concat(tokens.GetRange(n + 1, typeend - n)).Trim()
                ' Only a change that keeps SQLite's storage affinity is made: nvarchar(20) to
                ' nvarchar(24) maps TEXT to TEXT and passes, while nvarchar to int maps TEXT to
                ' INTEGER and throws NotSupportedException. SQL Server Compact accepts such a type
                ' change in ALTER COLUMN.
                If affinity(oldtype) <> affinity(st.newtype) Then Throw New NotSupportedException("ALTER COLUMN can't change " & st.column & " from " & oldtype & " to " & st.newtype & ".")
                For j As Integer = n + 1 To typeend
                    tokens(j) = ""
                Next
                tokens(n) &= " " & st.newtype
                Using c As SqliteCommand = connection.CreateCommand()
                    c.CommandText = "PRAGMA schema_version"
                    Dim version As Long = CLng(c.ExecuteScalar())
                    c.CommandText = "BEGIN; PRAGMA writable_schema = ON; UPDATE sqlite_master SET sql = $sql WHERE type = 'table' AND name = $name; " &
                        "PRAGMA schema_version = " & (version + 1).ToString(CultureInfo.InvariantCulture) & "; PRAGMA writable_schema = OFF; COMMIT;"
                    c.Parameters.AddWithValue("$sql", String.Concat(tokens))
                    c.Parameters.AddWithValue("$name", name)
                    c.ExecuteNonQuery()
                End Using
                Return
            Next
            Throw New InvalidOperationException("The column does not exist. [ " & st.table & "." & st.column & " ]")
        End Sub

        Private Function affinity(ByVal declared As String) As String
            Dim t As String = declared.ToUpperInvariant()
            If t.Contains("INT") Then Return "INTEGER"
            If t.Contains("CHAR") OrElse t.Contains("CLOB") OrElse t.Contains("TEXT") Then Return "TEXT"
            If t.Contains("BLOB") OrElse t = "" Then Return "BLOB"
            If t.Contains("REAL") OrElse t.Contains("FLOA") OrElse t.Contains("DOUB") Then Return "REAL"
            Return "NUMERIC"
        End Function

        ' A text column defined without a collation compares without regard to case, as in SQL CE.
        Private Sub nocase(ByVal tokens As List(Of String), ByVal start As Integer, ByVal finish As Integer)
            Dim n As Integer = nextsig(tokens, start - 1)
            If n < 0 OrElse n >= finish OrElse Array.IndexOf(New String() {"CONSTRAINT", "PRIMARY", "UNIQUE", "CHECK", "FOREIGN"}, tokens(n).ToUpperInvariant()) >= 0 Then Return
            Dim t As Integer = nextsig(tokens, n)
            If t < 0 OrElse t >= finish Then Return
            For j As Integer = start To finish - 1
                If isword(tokens(j), "COLLATE") Then Return
            Next
            If Array.IndexOf(New String() {"nvarchar", "nchar", "ntext", "varchar", "char", "text"}, tokens(t).ToLowerInvariant()) < 0 Then Return
            Dim anchor As Integer = t
            Dim k As Integer = nextsig(tokens, t)
            If k >= 0 AndAlso k < finish AndAlso tokens(k) = "(" Then
                anchor = tokens.IndexOf(")", k)
                If anchor < 0 OrElse anchor >= finish Then Return
            End If
            tokens(anchor) &= " COLLATE NOCASE"
        End Sub

        ' INSERT INTO t (c1, c2) VALUES (v1, v2): a datetime column's text value is written as ISO.
        Private Sub normaliseinsert(ByVal tokens As List(Of String), ByVal datecols As HashSet(Of String))
            If datecols.Count = 0 Then Return
            Dim open As Integer = tokens.IndexOf("(")
            Dim v As Integer = tokens.FindIndex(Function(t) isword(t, "VALUES"))
            If open < 0 OrElse v < open Then Return
            Dim columns As List(Of Integer()) = splitlist(tokens, open)
            Dim values As List(Of Integer()) = splitlist(tokens, nextsig(tokens, v))
            For i As Integer = 0 To Math.Min(columns.Count, values.Count) - 1
                Dim c As Integer = nextsig(tokens, columns(i)(0) - 1)
                Dim x As Integer = nextsig(tokens, values(i)(0) - 1)
                If c >= 0 AndAlso x >= 0 AndAlso x < values(i)(1) AndAlso tokens(x).StartsWith("'") AndAlso datecols.Contains(identname(tokens(c))) Then
                    tokens(x) = isoliteral(tokens(x))
                End If
            Next
        End Sub

        ' ORDER BY terms sort text without regard to case.
        Private Sub collateorderby(ByVal tokens As List(Of String))
            For i As Integer = 0 To tokens.Count - 1
                If Not isword(tokens(i), "ORDER") Then Continue For
                Dim b As Integer = nextsig(tokens, i)
                If b < 0 OrElse Not isword(tokens(b), "BY") Then Continue For
                Dim start As Integer = b + 1
                Dim depth As Integer = 0
                For j As Integer = b + 1 To tokens.Count
                    Dim t As String = If(j < tokens.Count, tokens(j), ";")
                    If t = "(" Then depth += 1
                    If t = ")" Then depth -= 1
                    If depth < 0 OrElse (depth = 0 AndAlso (t = "," OrElse t = ";" OrElse isword(t, "LIMIT"))) Then
                        collateterm(tokens, start, j)
                        start = j + 1
                        If t <> "," Then Exit For
                    End If
                Next
            Next
        End Sub

        Private Sub collateterm(ByVal tokens As List(Of String), ByVal start As Integer, ByVal finish As Integer)
            Dim last As Integer = prevsig(tokens, finish)
            If last < start Then Return
            For j As Integer = start To finish - 1
                If isword(tokens(j), "COLLATE") Then Return
            Next
            If isword(tokens(last), "ASC") OrElse isword(tokens(last), "DESC") Then last = prevsig(tokens, last)
            If last < start OrElse (prevsig(tokens, last) < start AndAlso Char.IsDigit(tokens(last)(0))) Then Return
            tokens(last) &= " COLLATE SQLCE"
        End Sub

        Private Function isoliteral(ByVal literal As String) As String
            Dim d As DateTime
            If DateTime.TryParse(literal.Substring(1, literal.Length - 2).Replace("''", "'"), CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, d) Then
                Return "'" & d.ToString(If(d.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"), CultureInfo.InvariantCulture) & "'"
            End If
            Return literal
        End Function

        ' Table names that follow FROM, INTO, UPDATE and JOIN.
        Private Function tablesof(ByVal tokens As List(Of String)) As List(Of String)
            Dim result As New List(Of String)
            For i As Integer = 0 To tokens.Count - 1
                If isword(tokens(i), "FROM") OrElse isword(tokens(i), "INTO") OrElse isword(tokens(i), "UPDATE") OrElse isword(tokens(i), "JOIN") Then
                    Dim n As Integer = nextsig(tokens, i)
                    If n >= 0 AndAlso tokens(n) <> "(" Then result.Add(identname(tokens(n)))
                End If
            Next
            Return result
        End Function

        ' The comma-separated items inside the parentheses that open at index open, as {first, past-last} pairs.
        Private Function splitlist(ByVal tokens As List(Of String), ByVal open As Integer) As List(Of Integer())
            Dim result As New List(Of Integer())
            If open < 0 Then Return result
            Dim depth As Integer = 0
            Dim start As Integer = open + 1
            For j As Integer = open + 1 To tokens.Count - 1
                If tokens(j) = "(" Then depth += 1
                If tokens(j) = ")" Then depth -= 1
                If depth < 0 OrElse (depth = 0 AndAlso tokens(j) = ",") Then
                    result.Add(New Integer() {start, j})
                    start = j + 1
                    If depth < 0 Then Exit For
                End If
            Next
            Return result
        End Function

        Friend Function tokenise(ByVal sql As String) As List(Of String)
            Dim tokens As New List(Of String)
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                Dim j As Integer = i + 1
                If c = "'"c Then
                    While j < sql.Length
                        If sql(j) = "'"c AndAlso j + 1 < sql.Length AndAlso sql(j + 1) = "'"c Then
                            j += 2
                        ElseIf sql(j) = "'"c Then
                            j += 1
                            Exit While
                        Else
                            j += 1
                        End If
                    End While
                ElseIf c = "["c OrElse c = """"c Then
                    j = sql.IndexOf(If(c = "["c, "]"c, """"c), i + 1) + 1
                    If j = 0 Then j = sql.Length
                ElseIf Char.IsWhiteSpace(c) Then
                    While j < sql.Length AndAlso Char.IsWhiteSpace(sql(j))
                        j += 1
                    End While
                ElseIf Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "$"c OrElse c = "#"c Then
                    While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c OrElse sql(j) = "$"c OrElse sql(j) = "#"c)
                        j += 1
                    End While
                ElseIf j < sql.Length AndAlso "<>!=|".IndexOf(c) >= 0 AndAlso "=>|".IndexOf(sql(j)) >= 0 Then
                    j += 1
                End If
                tokens.Add(sql.Substring(i, j - i))
                i = j
            End While
            Return tokens
        End Function

        Private Function nextsig(ByVal tokens As List(Of String), ByVal i As Integer) As Integer
            For j As Integer = i + 1 To tokens.Count - 1
                If tokens(j) <> "" AndAlso Not Char.IsWhiteSpace(tokens(j)(0)) Then Return j
            Next
            Return -1
        End Function

        Private Function prevsig(ByVal tokens As List(Of String), ByVal i As Integer) As Integer
            For j As Integer = i - 1 To 0 Step -1
                If tokens(j) <> "" AndAlso Not Char.IsWhiteSpace(tokens(j)(0)) Then Return j
            Next
            Return -1
        End Function

        Private Function isword(ByVal token As String, ByVal word As String) As Boolean
            Return String.Equals(token, word, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function identname(ByVal token As String) As String
            If token.Length >= 2 AndAlso (token(0) = "["c OrElse token(0) = """"c) Then Return token.Substring(1, token.Length - 2)
            Return token
        End Function
    End Module

End Namespace
