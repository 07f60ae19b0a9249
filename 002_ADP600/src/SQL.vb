Imports System
Imports System.Data
Imports System.Data.SqlServerCe
Imports System.Data.Common
Imports System.Diagnostics
Imports System.IO

' Class is used to provide standard SQL access to the Data Required

Public Class SQL

    Friend Shared SQL_Database_Filename As String                            ' Database connection and filename
    Friend Shared SQL_Connection As New SqlCeConnection                      ' SQL Connexion String
    Friend Shared SQL_Command As New SqlCeCommand                            ' SQL Command
    Public Const dbCONFIG As String = "\SDMemory\ADP600\Databases\CONFIG.SDF"    ' Settings database and its password
    Public Const dbCONFIGpass As String = "<config-db-password>"

    ' Purpose  : Provides a Database open function to centralize Database Access
    ' Inputs   : TrueFalse = True   Open or Remain Open a Connection to the specified database
    '                      = False  Close the Connection
    ' Outputs  : Returns True if function successful False otherwise
    ' Calls    :
    ' Called by:
    ' Note     :
    ' Date     : 28/4/06
    ' Field    : 6/12/06  Displays message if database not found
    ' Field    : 8/12/06  Checks if database file is found
    Public Shared Function DB_Open(ByVal TrueFalse As Boolean, Optional ByVal filename As String = "", Optional ByVal password As String = "") As Boolean

        Const Flush As Boolean = True

        If (TrueFalse = False) Then
            If (SQL_Connection.State = ConnectionState.Open) Then
                SQL_Connection.Close()
            End If
            SQL_Database_Filename = ""
            Return (False)
        End If

        If (TrueFalse = Flush) Then
            If (SQL_Connection.State = ConnectionState.Open) Then
                If (filename = SQL_Database_Filename) Then
                    Return (True)
                Else
                    SQL_Connection.Close()
                End If
            End If
        End If

        SQL_Database_Filename = filename
        If (File.Exists(SQL_Database_Filename) = False) Then
            MsgBox("Cannot find Database")
        End If

        SQL_Connection.ConnectionString = "data source = " & SQL_Database_Filename & ";Password=" & password & ";"
        Try
            SQL_Connection.Open()
        Catch ex As Exception
            MsgBox("Cannot open sql connection " & SQL_Database_Filename & " Reason " & ex.Message)
            Return False
        End Try
        Return (True)
    End Function

    ' Purpose  : Execute SQL Query and ignore return value
    ' Inputs   : ByVal SQLCommandText As String Contains the SQL Command to execute
    ' Called by:
    ' Outputs  : True/False Result
    ' Calls    :
    ' Called by:
    ' Note     : Database must already be open
    ' Date     : 28/4/06
    Public Shared Function SQL_Execute(ByVal SQLCommandText As String) As Boolean

        Try

            With SQL_Command
                .Connection = SQL_Connection
                .CommandText = SQLCommandText
                .ExecuteNonQuery()
            End With
            SQL_Execute = True
        Catch ex As Exception
            MsgBox(ex.Message + SQLCommandText)
            SQL_Execute = False
        End Try

    End Function

    ' Purpose  : Return the specified language text 
    ' Inputs   : ByVal languagecode As String 
    '            ByVal Number As Integer
    '            ByVal Table_Name As string 
    ' Called by: 
    ' Outputs  : String e
    ' Calls    :
    ' Called by:
    ' Note     : SQL Database must already be open
    ' Date     : 8/12/06

    Public Shared Function Get_Text(ByVal languagecode As String, ByVal Number As Integer, ByVal Table_Name As String) As String

        Dim SQL_Field_Count As Integer                            ' Integer to hold the number of fields
        Dim Reader As System.Data.Common.DbDataReader = Nothing   ' Pointer to the SQL Command Reader
        Dim result As String = ""                                 ' Result String
        Dim SQL_Result_State As Boolean = True                    ' True if result returns rows

        Dim table As String = "T" & languagecode

        SQL_Command.CommandText = "SELECT [number]," + table + " FROM " + Table_Name + " where number = " + Format(Number, "")
        SQL_Command.Connection = SQL_Connection
        Try
            Reader = SQL_Command.ExecuteReader()
        Catch ex As Exception
            SQL_Result_State = False
        End Try

        If (SQL_Result_State = True) Then
            Dim Record_Found As Boolean = Reader.Read() ' Read the first record
            SQL_Field_Count = Reader.FieldCount
            If (Record_Found AndAlso Val(Reader.Item(0)) = Number) Then
                result = Reader.Item(1).ToString
            Else
                result = "N/F"
            End If
            Reader.Close()
        End If
        Return (RTrim(result))
    End Function


    ' Purpose  : Returns an specificed column from the specific table in an array
    ' Inputs   : columnname As String 
    '            tablename As String 
    '            ByRef array As String() 
    ' Called by: anything
    ' Outputs  : Boolean
    ' Calls    :
    ' Called by:
    ' Note     : Number of rows returned is set to the size of the array
    ' Date     : 30/8/06
    Public Shared Function Get_Column(ByVal columnname As String, ByVal tablename As String, ByRef array() As String, Optional ByVal indexcolumnname As String = "", Optional ByVal searchcondition As String = "") As Boolean

        Dim Reader As System.Data.Common.DbDataReader = Nothing  ' Pointer to the SQL Command Reader
        Dim Count As Integer = 0

        If (indexcolumnname <> "") Then
            SQL_Command.CommandText = "SELECT " & indexcolumnname & "," & columnname & " FROM " & tablename
        Else
            SQL_Command.CommandText = "SELECT " & columnname & " FROM " & tablename
        End If

        If (searchcondition <> "") Then
            SQL_Command.CommandText &= " WHERE " & searchcondition
        End If

        SQL_Command.Connection = SQL_Connection
        Try
            Reader = SQL_Command.ExecuteReader()
        Catch ex As Exception
            Return (False)
        End Try

        While (Reader.Read() And Count < array.Length)
            If (indexcolumnname <> "") Then
                array(CInt(Reader.Item(0))) = Reader.Item(1).ToString()
            Else
                array(Count) = Reader.Item(0).ToString()
            End If
            Count += 1
        End While
        Reader.Close()

        If Count < array.Length Then Return (True)
        Return (False)
    End Function


    ' Purpose  : Extends SQL_Get_Text_Generic to return multiple matched columns 
    '            against a search condition and passes back as an string array
    ' Inputs   : columnlist, table, searchcondition, ByRef result
    ' Outputs  : results returned as ^dd^dd^dd.....
    ' Called by:
    ' Date     : 15/7/09
    Public Shared Function Get_Text_Generic(ByVal columnlist As String, ByVal table As String, ByVal searchcondition As String, ByRef result As String) As Integer

        Dim I As Integer
        Dim Reader As System.Data.Common.DbDataReader
        Dim colcount As Integer = 1

        result = ""

        If searchcondition = "" Then
            SQL_Command.CommandText = "SELECT " & columnlist & " FROM " & table
        Else
            SQL_Command.CommandText = "SELECT " & columnlist & " FROM " & table & " WHERE " & searchcondition
        End If


        SQL_Command.Connection = SQL_Connection
        Try
            Reader = SQL_Command.ExecuteReader()
        Catch ex As Exception
            Return (0)
        End Try

        ' Count number of columns requested
        While (columnlist.Contains(",") = True)
            columnlist = columnlist.Substring(columnlist.IndexOf(",") + 1)
            colcount += 1
        End While

        Dim RecordFound As Integer = Reader.Read() ' Read the first record
        If (RecordFound) Then
            For I = 0 To colcount - 1
                result = result & RTrim(Reader.Item(I).ToString()) & vbTab
            Next
            result = result.Substring(0, result.Length - 1)
        End If

        Reader.Close() ' Tidy up
        Return (RecordFound)
    End Function

    ' Purpose  : Get_Text_Generic even-more abstracted to return multiple matched
    ' rows against a search condition and passes back as an string 
    ' Inputs   : columnlist, table, searchcondition, ByRef result
    ' Outputs  : results returned as ^dd^dd^dd.....
    ' Called by:
    ' Date     : 19/7/09
    Public Shared Function Get_Text_GenericMulti(ByVal columnlist As String, ByVal table As String, ByVal searchcondition As String, ByRef result As String) As Integer

        Dim I As Integer
        Dim Reader As System.Data.Common.DbDataReader
        Dim colcount As Integer = 1
        Dim Watch As Stopwatch = New Stopwatch

        Watch.Reset()
        Watch.Start()

        result = ""

        SQL_Command.CommandText = "SELECT " & columnlist & " FROM " & table & " WHERE " & searchcondition

        SQL_Command.Connection = SQL_Connection
        Try
            Reader = SQL_Command.ExecuteReader()
        Catch ex As Exception
            Return (0)
        End Try

        ' Count number of columns requested
        While (columnlist.Contains(",") = True)
            columnlist = columnlist.Substring(columnlist.IndexOf(",") + 1)
            colcount += 1
        End While

        Dim RecordFound As Integer
        Do
            RecordFound = Reader.Read() ' Read the first record
            If RecordFound Then
                For I = 0 To colcount - 1
                    result = result & RTrim(Reader.Item(I).ToString()) & vbTab
                Next
                result = result.Substring(0, result.Length - 1)
                result += Chr(4)
            End If
        Loop While RecordFound

        Reader.Close()
        Watch.Stop()

        If result <> "" Then RecordFound = -1
        Return (RecordFound)

    End Function

    Public Shared Function Set_Text_Generic(ByVal columnlist As String, ByVal table As String, ByVal searchcondition As String, ByRef value As String) As Integer

        Dim result As Boolean

        SQL_Command.CommandText = "UPDATE " & table & " SET " & columnlist & "=" & value
        If searchcondition <> "" Then
            SQL_Command.CommandText &= " WHERE " & searchcondition
        End If

        SQL_Command.Connection = SQL_Connection
        Try
            result = SQL_Command.ExecuteNonQuery()
        Catch ex As Exception
            result = False
        End Try
        Return (result)
    End Function


    ' Purpose  : Returns all the properties of the SQL Server
    ' Inputs   : ByRef array As String 
    ' Called by:
    ' Outputs  : 
    ' Calls    :
    ' Called by:
    ' Note     :
    ' Date     : 25/9/06
    Public Shared Function Get_ServerPropery(ByRef array() As String) As Boolean

        Dim Reader As System.Data.Common.DbDataReader 'Pointer to the SQL Command Reader
        Dim Count As Integer = 0

        SQL_Command.CommandText = "SELECT SERVERPROPERTY('productversion') as version"
        SQL_Command.Connection = SQL_Connection

        Try
            Reader = SQL_Command.ExecuteReader()
        Catch ex As Exception
            Return (False)
        End Try

        While (Reader.Read() And Count < array.Length)
            array(Count) = Reader.Item(0).ToString()
            Count += 1
        End While
        Reader.Close()

        If Count < array.Length Then Return (True)
        Return (False)
    End Function


    ' Purpose  :  Return all rows from a table "SELECT * FROM TABLENAME"
    ' Inputs   :  ByVal tablename As String, ByRef array As String(), ByRef cols As integer, ByRef rows as interger      
    ' Outputs  :  True if Successful False otherwise
    ' Calls    :
    ' Called by:
    ' Note     : Does not handle columns with nulls....
    ' Date     : 4/5/06
    Public Shared Function Get_Table(ByVal tablename As String, ByRef array(,) As String, ByRef cols As Integer, ByRef rows As Integer, Optional ByVal orderby As String = "", Optional ByVal colorder As String = "*", Optional ByVal where As String = "") As Boolean

        Dim col As Integer   'Counters to populate the array
        Dim row As Integer = 0
        Dim Reader As System.Data.Common.DbDataReader = Nothing 'Pointer to the SQL Command Reader
        Dim result As Integer = -1 'The Result of the SQL operation

        SQL_Command.CommandText = "SELECT " & colorder & " FROM " & tablename

        If (where <> "") Then
            SQL_Command.CommandText &= " WHERE " & where
        End If

        If (orderby <> "") Then
            SQL_Command.CommandText &= " ORDER BY " & orderby
        End If

        SQL_Command.Connection = SQL_Connection
        Try
            Reader = SQL_Command.ExecuteReader()
        Catch ex As Exception
            result = 0
        End Try

        If result Then
            While Reader.Read
                col = 0
                Do While (col < Reader.FieldCount)
                    array(col, row) = Reader.Item(col).ToString()
                    col += 1
                Loop
                row += 1
            End While
            Reader.Close()
            rows = row
            cols = col
        End If
        Return result

    End Function



    ' Purpose  : Removes a record with itemvalue from tablename
    ' Inputs   : ByVal tablename As String, ByVal columnname As String, ByVal itemvalue As String
    ' Outputs  : 
    ' Calls    :
    ' Called by:
    ' Note     :
    ' Date     : 11/5/06
    Public Shared Function Remove_From_Table(ByVal tablename As String, ByVal columnname As String, ByVal itemvalue As String) As Boolean

        Dim Sqlresult As Integer = -1 'The Result of the SQL operation

        SQL_Command.CommandText = "DELETE FROM " & tablename & " WHERE " & columnname & "=" & itemvalue
        SQL_Command.Connection = SQL_Connection
        Try
            Sqlresult = SQL_Command.ExecuteNonQuery()
        Catch ex As Exception
            Sqlresult = 0
        End Try
        Return (Sqlresult)

    End Function


    ' Purpose  : Adds a record into tablename
    ' Inputs   : ByVal tablename As String, ByVal values As String
    ' Outputs  : 
    ' Calls    :
    ' Called by:
    ' Note     :
    ' Date     : 11/5/06
    Public Shared Function Add_To_Table(ByVal tablename As String, ByVal columnnames As String, ByVal values As String) As Boolean

        Dim Sqlresult As Integer = -1 'The Result of the SQL operation

        SQL_Command.CommandText = "INSERT INTO " & tablename & " (" & columnnames & ") VALUES (" & values & ")"
        SQL_Command.Connection = SQL_Connection
        Try
            Sqlresult = SQL_Command.ExecuteNonQuery()
        Catch ex As Exception
            Sqlresult = 0
        End Try
        Return (Sqlresult)

    End Function

    Public Shared Function Edit_Table(ByVal tablename As String, ByVal setdata As String, ByVal wheredata As String) As Boolean

        Dim Sqlresult As Integer = -1 'The Result of the SQL operation

        SQL_Command.CommandText = "UPDATE " & tablename & " SET " & setdata & " WHERE " & wheredata
        SQL_Command.Connection = SQL_Connection

        Try
            Sqlresult = SQL_Command.ExecuteNonQuery()
        Catch ex As Exception
            Sqlresult = 0
        End Try
        Return (Sqlresult)

    End Function


    ' Purpose  : Create table if it does not exist
    ' Inputs   : ByVal tablename As String,ByVal values As String
    ' Outputs  :
    ' Note     :
    ' Date     : 11/5/06
    Public Shared Function Create_Table(ByVal tablename As String, ByVal tablefields As String) As Boolean

        Dim Sqlresult As Integer = -1 ' The Result of the SQL operation


        SQL_Command.CommandText = "CREATE TABLE " & tablename & " (" & tablefields & ");"
        SQL_Command.Connection = SQL_Connection

        Try
            Sqlresult = SQL_Command.ExecuteNonQuery()
        Catch ex As Exception
            Sqlresult = 0
        End Try

        Return (Sqlresult)
    End Function


    ' Purpose  : Deletes records as specified by Where condition in table 
    ' Inputs   :
    ' Outputs  :
    ' Calls    :
    ' Called by:
    ' Note     :
    ' Date     : 11/5/06
    Public Shared Function Delete(ByVal tablename As String, ByVal where As String) As Boolean

        Dim Sqlresult As Integer = -1 ' The Result of the SQL operation

        SQL_Command.CommandText = "DELETE FROM " & tablename & " WHERE " & where
        SQL_Command.Connection = SQL_Connection

        Try
            Sqlresult = SQL_Command.ExecuteNonQuery()
        Catch ex As Exception
            Sqlresult = 0
        End Try

        Return (Sqlresult)

    End Function

    ' Purpose  : Deletes all records from a table
    ' Inputs   :
    ' Outputs  :
    ' Calls    :
    ' Called by:
    ' Note     :
    ' Date     : 14/9/07
    Public Shared Function Delete_All(ByVal tablename As String) As Boolean

        Dim Sqlresult As Integer = -1 ' The Result of the SQL operation

        SQL_Command.CommandText = "DELETE FROM " & tablename
        SQL_Command.Connection = SQL_Connection

        Try
            Sqlresult = SQL_Command.ExecuteNonQuery()
        Catch ex As Exception
            Sqlresult = 0
        End Try

        Return (Sqlresult)

    End Function

    ' Purpose  : Returns count of records specified by Where condition in table 
    ' Date     : 24/9/08
    Public Shared Function Count(ByVal tablename As String, ByVal columnname As String, Optional ByVal where As String = "") As Long

        Dim result As Long
        Dim Reader As System.Data.Common.DbDataReader

        If (where <> "") Then
            where = " WHERE " & where
        End If

        SQL_Command.CommandText = "SELECT COUNT(" & columnname & ") FROM " & tablename & where
        SQL_Command.Connection = SQL_Connection

        Try
            Reader = SQL_Command.ExecuteReader()
            Reader.Read()
            result = CLng(Reader.Item(0))
            Reader.Close()
        Catch ex As Exception
            result = -1
        End Try

        Return (result)

    End Function

    ' Purpose  : Returns MAX value of a column as a long.....  -1 on error
    ' Date     : 10/8/09
    Public Shared Function Max(ByVal tablename As String, ByVal columnname As String, Optional ByVal wherecondition As String = "") As Int64

        Dim Reader As System.Data.Common.DbDataReader   'Pointer to the SQL Command Reader
        Dim SQL_Result_State As Boolean = True          ' To check if SQL result returns rows
        SQL_Command.CommandText = "SELECT MAX(" & columnname & ") FROM " & tablename

        If wherecondition <> "" Then
            SQL_Command.CommandText &= " WHERE " & wherecondition
        End If

        SQL_Command.Connection = SQL_Connection
        Try
            Reader = SQL_Command.ExecuteReader()
        Catch ex As Exception
            Return (-1)
        End Try

        ' Max value if the first record
        If SQL_Result_State = True Then
            SQL_Result_State = Reader.Read
            Try
                Return (CLng(Reader.Item(0)))
            Catch ex As Exception
                Return (-1)
            Finally
                Reader.Close()
            End Try
        End If

    End Function

    ' Purpose  : Returns MIN value of a column as a long....  -1 on error
    ' Date     : 10/8/09b
    Public Shared Function Min(ByVal tablename As String, ByVal columnname As String, Optional ByVal wherecondition As String = "") As Int64

        Dim Reader As System.Data.Common.DbDataReader   'Pointer to the SQL Command Reader
        Dim SQL_Result_State As Boolean
        SQL_Command.CommandText = "SELECT MIN(" & columnname & ") FROM " & tablename

        If wherecondition <> "" Then
            SQL_Command.CommandText &= " WHERE " & wherecondition
        End If

        SQL_Command.Connection = SQL_Connection
        Try
            Reader = SQL_Command.ExecuteReader()
        Catch ex As Exception
            Return (-1)
        End Try

        SQL_Result_State = Reader.Read
        Try
            Return (CLng(Reader.Item(0)))
        Catch ex As Exception
            Return (-1)
        Finally
            Reader.Close()
        End Try

    End Function

    ' Purpose  : Inserts a table column with a specified name in a specified table with 
    '            a specified datatype
    ' Inputs   : ByVal tablename As String, ByVal columnname As String, ByVal datatype As String
    ' Outputs  : True / False result on action
    ' Calls    :
    ' Called by:
    ' Note     : Use in with Alter Column 
    ' Date     : 11/12/06
    Public Shared Function Insert_Column(ByVal tablename As String, ByVal columnname As String, ByVal datatype As String) As Boolean
        Dim Sqlresult As Integer = -1 'The Result of the SQL operation

        SQL_Command.CommandText = "ALTER TABLE " & tablename & " ADD " & columnname & " " & datatype
        SQL_Command.Connection = SQL_Connection
        Try
            Sqlresult = SQL_Command.ExecuteNonQuery()
        Catch ex As Exception
            Sqlresult = 0
        End Try
        Return (Sqlresult)

    End Function

    ' Purpose  : Returns the max length of a table column
    ' Inputs   : ByVal tablename As String, ByVal columnname As String
    ' Outputs  : Long "Characters as specified by the datatype"
    ' Note     : Use in with Alter Column 
    ' Date     : 4/12/07
    Public Shared Function Get_Column_Max_Length(ByVal tablename As String, ByVal columnname As String) As Long
        Dim Reader As System.Data.Common.DbDataReader 'Pointer to the SQL Command Reader

        SQL_Command.CommandText = "select CHARACTER_MAXIMUM_LENGTH from INFORMATION_SCHEMA.COLUMNS where TABLE_NAME='" & FormatString(tablename) & "' And COLUMN_NAME='" & FormatString(columnname) & "'"
        SQL_Command.Connection = SQL_Connection

        Try
            Reader = SQL_Command.ExecuteReader()
        Catch ex As Exception
            Return -1
        End Try

        Dim SQL_Record_Found As Boolean = Reader.Read()

        Try
            Dim result As Long = CLng(Reader.Item(0))
            Return result
        Catch
            Return -1
        Finally
            Reader.Close()
        End Try

    End Function

    ' Purpose  : Alter Column length and datatype
    ' Inputs   : ByVal tablename As String, ByVal columnname As String, ByVal datatype As String
    ' Outputs  : True / False result on action
    ' Calls    :
    ' Note     : Use in with Alter Column 
    ' Date     : 4/12/06
    Public Shared Function Alter_Column(ByVal tablename As String, ByVal columnname As String, ByVal datatype As String) As Boolean
        Dim Sqlresult As Integer = -1 'The Result of the SQL operation

        SQL_Command.CommandText = "ALTER TABLE " & tablename & " ALTER COLUMN " & columnname & " " & datatype
        SQL_Command.Connection = SQL_Connection
        Try
            Sqlresult = SQL_Command.ExecuteNonQuery()
        Catch ex As Exception
            Sqlresult = 0
        End Try
        Return (Sqlresult)

    End Function

    ' Purpose  : Checks the width of a column and expand to required
    ' Inputs   :
    ' Outputs  :
    ' Calls    :
    ' Note     : Use in with Altercolumn
    ' Date     : 11/12/06 
    Public Shared Function Ensure_ColumnWidth(ByVal tablename As String, ByVal columnname As String, ByVal width As String) As Boolean
        Dim result As Long
        Dim ok As Boolean = True

        If (ok) Then
            result = Get_Column_Max_Length(tablename, columnname)
            If result < 0 Then ok = False
        End If
        If ok And result < Val(width) Then
            ok = Alter_Column(tablename, columnname, "nvarchar(" & width.ToString & ")")
        End If
        Return (ok)
    End Function


    Public Shared Function FormatString(ByVal indata As String) As String

        Dim i As Integer

        FormatString = ""
        If indata <> "" Then
            For i = 0 To indata.Length - 1
                If indata.Substring(i, 1) = "'" Then
                    FormatString &= "''"
                Else
                    FormatString &= indata.Substring(i, 1)
                End If
            Next i
        End If
    End Function

    ' Purpose  : Re-formats a date in the standard yyyy-mm-dd hh:mm:ss format
    ' Date     : 29/7/09b
    Public Shared Function FormatDateAsString(ByVal indate As Date) As String

        FormatDateAsString = ""

        FormatDateAsString = indate.Year.ToString("0000")
        FormatDateAsString &= "-"
        FormatDateAsString &= indate.Month.ToString("00")
        FormatDateAsString &= "-"
        FormatDateAsString &= indate.Day.ToString("00")
        FormatDateAsString &= " "
        FormatDateAsString &= indate.Hour.ToString("00")
        FormatDateAsString &= ":"
        FormatDateAsString &= indate.Minute.ToString("00")
        FormatDateAsString &= ":"
        FormatDateAsString &= indate.Second.ToString("00")

    End Function

End Class
