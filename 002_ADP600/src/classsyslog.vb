' Keeps the instrument's system log in a SQL Server CE table named syslog, where each row holds an
' id i, a type code, a timestamp, a user name, text, an exported flag and a comment. Entries come
' in through the public add overloads, which check a busy flag: an add made while a write is
' running is queued and written after it, in arrival order. perform_add then picks the next id and
' drops the oldest row once the table holds MAXEVENTS rows. Reading, counting, deleting,
' commenting and CSV export go through the shared SQL helper, and wheretext turns filter options
' into the condition used by count, clearfiltered and exporttocsv. The public fields act as the
' current entry: load fills them, and add uses them as staging for an immediate write.
Imports System.IO
Imports System.Data.SqlServerCe

Public Class classsyslog
    ''' <summary>
    ''' Stored type codes are the eight LOGENTRY values 0 to 7; every other name is an alias holding
    ''' one of them, so comparing against an alias matches every entry of its category. typetext
    ''' indexes its name tables by these codes, and wheretext maps filter bit n to code n + 1, so
    ''' LOGENTRY_BLANK cannot be chosen by a type filter.
    ''' </summary>
    Public Enum types As Byte
        LOGENTRY_BLANK = 0
        LOGENTRY_CALIB = 1
        LOGENTRY_CONFIG = 2
        LOGENTRY_ERROR = 3
        LOGENTRY_POWER = 4
        LOGENTRY_INFO = 5
        LOGENTRY_SECURITY = 6
        LOGENTRY_FILESAVED = 7
        ' The names the callers log under, each one of the entry types above
        calibration = LOGENTRY_CALIB
        normal = LOGENTRY_CALIB
        data = LOGENTRY_CALIB
        ReadingConfiguration = LOGENTRY_CONFIG
        mild = LOGENTRY_CONFIG
        alterredmethod = LOGENTRY_CONFIG
        methodaddedchangeordeleted = LOGENTRY_CONFIG
        scales = LOGENTRY_CONFIG
        component = LOGENTRY_CONFIG
        alteration = LOGENTRY_CONFIG
        sys_ui = LOGENTRY_CONFIG
        general = LOGENTRY_CONFIG
        setup = LOGENTRY_CONFIG
        notice = LOGENTRY_CONFIG
        ADP600_4_6 = LOGENTRY_CONFIG
        ADP600_4_10 = LOGENTRY_CONFIG
        volatilememory = LOGENTRY_CONFIG
        RestoreMemory = LOGENTRY_CONFIG
        [error] = LOGENTRY_ERROR
        fault = LOGENTRY_ERROR
        interaction = LOGENTRY_ERROR
        PROGRAMPOWERUP = LOGENTRY_POWER
        SYSTEM = LOGENTRY_POWER
        info = LOGENTRY_INFO
        information = LOGENTRY_INFO
        Alert = LOGENTRY_INFO
        Debug = LOGENTRY_INFO
        empty = LOGENTRY_INFO
        resultdeleted = LOGENTRY_INFO
        servicemaint = LOGENTRY_INFO
        user = LOGENTRY_SECURITY
        users = LOGENTRY_SECURITY
        user_pinchanged = LOGENTRY_SECURITY
        userjoinsorleaves = LOGENTRY_SECURITY
        menu = LOGENTRY_SECURITY
        operation = LOGENTRY_SECURITY
        RecordChanged = LOGENTRY_SECURITY
        SettingsChanged = LOGENTRY_SECURITY
        warning = LOGENTRY_SECURITY
        pdffile = LOGENTRY_FILESAVED
        pdf = LOGENTRY_FILESAVED
        FileCreated = LOGENTRY_FILESAVED
        haschecksumoffile_exported_sent = LOGENTRY_FILESAVED
        application = LOGENTRY_FILESAVED
        print = LOGENTRY_FILESAVED
        log = LOGENTRY_FILESAVED
        resultprinted = LOGENTRY_FILESAVED
        AUTOEXPORT = LOGENTRY_FILESAVED
        EXPORT = LOGENTRY_FILESAVED
        RESULTSEXPORTED = LOGENTRY_FILESAVED
        m = LOGENTRY_FILESAVED
    End Enum
    ''' <summary>
    ''' Row count at which perform_add deletes the oldest row before inserting, so once it is
    ''' reached the count stays there.
    ''' </summary>
    Public Const MAXEVENTS As Long = 11000
    ''' <summary>
    ''' capacitywarnings shows the log-full message at or above this count, and the approaching-full
    ''' message from WARNEVENTS up to it.
    ''' </summary>
    Public Const LIMITEVENTS As Long = 10000
    Public Const WARNEVENTS As Long = 9000

    ''' <summary>
    ''' Snapshot of one entry taken when add is called, so a queued entry keeps the time it was
    ''' created rather than the time it is finally written.
    ''' </summary>
    Public Class classsyslogitem
        Public type As types
        Public datetime As Date
        Public username As String
        Public text As String
        Public comment As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Resolves the user when the entry is created. When the logged-in index is inside the
        ''' member list and the member at index 2 has a pin equal to disablingpin, the entry goes
        ''' under the first member's name. Otherwise the logged-in member's name is used, with
        ''' administrator shown as supervisor when cfrenabled is False. An out-of-range index falls
        ''' back to the first member, and an empty member list gives unknown.
        ''' </summary>
        Public Sub New(ByVal _type As types, ByVal _text As String)
            Me.type = _type
            Me.text = _text
            Me.datetime = Now
            If users.loggedin < users.member.Count Then
                If users.member.Item(2).pin = users.disablingpin Then
                    Me.username = users.member.Item(0).name
                Else
                    Me.username = users.member.Item(users.loggedin).name
                    If instrument.cfrenabled = False AndAlso Me.username = "administrator" Then Me.username = "supervisor"
                End If
            ElseIf users.member.Count > 0 Then
                Me.username = users.member.Item(0).name
            Else
                Me.username = "unknown"
            End If
        End Sub
        ''' <summary>
        ''' Takes the user name as given, with no lookup in users.
        ''' </summary>
        Public Sub New(ByVal _type As types, ByVal _username As String, ByVal _text As String)
            Me.type = _type
            Me.text = _text
            Me.username = _username
            Me.datetime = Now
        End Sub
    End Class

    ''' <summary>
    ''' These fields are filled by load from a stored row and overwritten by add(type, text) and
    ''' add(DateTime) while writing, so after a write they hold the last entry written, which may be
    ''' a drained queued one.
    ''' </summary>
    Public type As classsyslog.types
    Public datestr As String
    Public timestr As String
    Public datetime As Date
    Public username As String
    Public text As String
    Public exported As Byte
    Public comment As String
    ''' <summary>
    ''' Set only while an add is writing. Any add that arrives while it is set queues its entry
    ''' instead, and the call holding the flag drains the queue before clearing it.
    ''' </summary>
    Dim busy As Boolean
    Private queue As New List(Of classsyslogitem)
    ''' <summary>
    ''' Private connection and command, used only by perform_add through sqlcommon; they are
    ''' separate from the shared SQL helper connection that the other methods use.
    ''' </summary>
    Private SQL_Connection As New SqlCeConnection
    Private SQL_Command As New SqlCeCommand

    ''' <summary>
    ''' Returns True on every path; the entry is either queued or written at once, together with
    ''' anything queued in the meantime.
    ''' </summary>
    Public Function add(ByVal _type As types, ByVal _user As String, ByVal _text As String) As Boolean
        Dim item As New classsyslogitem(_type, _user, _text)
        If Me.busy Then
            Me.queue.Add(item)
        Else
            Me.busy = True
            Me.add(item)
            Me.busy = False
        End If
        Return True
    End Function

    ''' <summary>
    ''' On the immediate path the user comes from the logged-in member, or is unknown if that lookup
    ''' throws, without the pin and supervisor rules of the item constructor. The item built on the
    ''' first line does apply those rules, and it is used only when the entry has to be queued.
    ''' </summary>
    Public Function add(ByVal _type As types, ByVal _text As String) As Boolean
        Dim item As New classsyslogitem(_type, _text)
        If Me.busy Then
            Me.queue.Add(item)
        Else
            Me.busy = True
            Me.type = _type
            Me.text = _text
            Me.datetime = Now
            Try
                Me.username = users.member(users.loggedin).name
            Catch ex As Exception
                Me.username = "unknown"
            End Try
            Me.add(Me.datetime)
            Me.busy = False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes the entry staged in the public fields, then drains the queue oldest first by copying
    ''' each item into those fields and writing it. An item is removed only after its write, and
    ''' items queued during these writes are picked up by the same loop.
    ''' </summary>
    Private Function add(ByVal currentdate As DateTime) As Boolean
        Me.perform_add(currentdate)
        While Me.queue.Count > 0
            Me.text = queue(0).text
            Me.type = queue(0).type
            Me.username = queue(0).username
            Me.datetime = queue(0).datetime
            currentdate = queue(0).datetime
            Me.perform_add(currentdate)
            Me.queue.RemoveAt(0)
        End While
    End Function

    ''' <summary>
    ''' Drains the queue in the same way as the DateTime overload, but writes each item directly
    ''' without touching the public fields.
    ''' </summary>
    Private Function add(ByVal syslogitem As classsyslogitem) As Boolean
        Me.perform_add(syslogitem)
        While Me.queue.Count > 0
            Me.perform_add(queue(0))
            Me.queue.RemoveAt(0)
        End While
    End Function


    ''' <summary>
    ''' Each call opens the database, chooses an id, inserts one row and closes the database again,
    ''' so every entry costs one full open and close.
    ''' </summary>
    Private Function perform_add(ByVal syslogitem As classsyslogitem) As Boolean
        Dim dummystring As String = ""
        Dim numberofevents As Long
        sqlcommon.DB_Open(Me.SQL_Connection, True, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>")
        numberofevents = sqlcommon.Count(Me.SQL_Connection, Me.SQL_Command, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>", "syslog", "i", "")
        ' Pruning runs only when the count equals MAXEVENTS exactly; setting numberofevents to 1
        ' afterwards just forces the max(i) lookup below. Example: ids 0 to 10999 make 11000 rows,
        ' so id 0 is deleted and the new row gets 10999 + 1 = 11000.
        If numberofevents = MAXEVENTS Then
            ' Table is full; delete oldest entry
            sqlcommon.Get_Text_Generic(Me.SQL_Connection, Me.SQL_Command, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>", "min(i)", "syslog", "i >= 0", dummystring)
            numberofevents = Convert.ToInt32(dummystring)
            sqlcommon.Delete(Me.SQL_Connection, Me.SQL_Command, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>", "syslog", "i=" & numberofevents.ToString)
            numberofevents = 1
        End If
        ' An empty table leaves numberofevents at 0, so the first row gets id 0. Otherwise ids
        ' rise from the largest one, and gaps left by deletions are not reused.
        If numberofevents > 0 Then
            ' Table has some entries; get last ID and increment
            sqlcommon.Get_Text_Generic(Me.SQL_Connection, Me.SQL_Command, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>", "max(i)", "syslog", "i >= 0", dummystring)
            numberofevents = Convert.ToInt32(dummystring) + 1
        End If
        ' The timestamp is stored as Date.ToString text in the current culture, the user and text
        ' go through SQL.FormatString, and each new row starts unexported with an empty comment.
        sqlcommon.Add_To_Table(Me.SQL_Connection, Me.SQL_Command, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>", "syslog", "i,type,datetime,username,text,exported,comment", numberofevents.ToString & "," & Convert.ToByte(syslogitem.type).ToString & ",'" & syslogitem.datetime.ToString & "','" & SQL.FormatString(syslogitem.username) & "','" & SQL.FormatString(syslogitem.text) & "',0,''")
        sqlcommon.DB_Open(Me.SQL_Connection, False, "\SDMemory\ADP600\Databases\syslog.sdf", "")
        ' Error entries are also copied to lastloggederror; this overload leaves its datestr and
        ' timestr unchanged.
        If syslogitem.type = types.LOGENTRY_ERROR Then
            lastloggederror.type = syslogitem.type
            lastloggederror.datetime = syslogitem.datetime
            lastloggederror.username = syslogitem.username
            lastloggederror.text = syslogitem.text
        End If
        Return True
    End Function

    Private Function perform_add(ByVal currentdate As DateTime) As Boolean
        Dim dummystring As String = ""
        Dim numberofevents As Long
        ' datestr and timestr come from currentdate, but the inserted row uses Me.datetime;
        ' add(DateTime) sets both to the same value before each call.
        Me.datestr = currentdate.ToString("dd/MM/yy")
        Me.timestr = currentdate.ToString("HH:mm:ss")
        sqlcommon.DB_Open(Me.SQL_Connection, True, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>")
        numberofevents = sqlcommon.Count(Me.SQL_Connection, Me.SQL_Command, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>", "syslog", "i", "")
        If numberofevents = MAXEVENTS Then
            ' Table is full; delete oldest entry
            sqlcommon.Get_Text_Generic(Me.SQL_Connection, Me.SQL_Command, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>", "min(i)", "syslog", "i >= 0", dummystring)
            numberofevents = Convert.ToInt32(dummystring)
            sqlcommon.Delete(Me.SQL_Connection, Me.SQL_Command, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>", "syslog", "i=" & numberofevents.ToString)
            numberofevents = 1
        End If
        If numberofevents > 0 Then
            ' Table has some entries; get last ID and increment
            sqlcommon.Get_Text_Generic(Me.SQL_Connection, Me.SQL_Command, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>", "max(i)", "syslog", "i >= 0", dummystring)
            numberofevents = Convert.ToInt32(dummystring) + 1
        End If
        sqlcommon.Add_To_Table(Me.SQL_Connection, Me.SQL_Command, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>", "syslog", "i,type,datetime,username,text,exported,comment", numberofevents.ToString & "," & Convert.ToByte(Me.type).ToString & ",'" & Me.datetime.ToString & "','" & SQL.FormatString(Me.username) & "','" & SQL.FormatString(Me.text) & "',0,''")
        sqlcommon.DB_Open(Me.SQL_Connection, False, "\SDMemory\ADP600\Databases\syslog.sdf", "")
        ' Unlike the item overload, this copy to lastloggederror also carries the formatted date
        ' and time strings.
        If Me.type = types.LOGENTRY_ERROR Then
            lastloggederror.type = Me.type
            lastloggederror.datestr = Me.datestr
            lastloggederror.timestr = Me.timestr
            lastloggederror.datetime = Me.datetime
            lastloggederror.username = Me.username
            lastloggederror.text = Me.text
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes every row through the shared helper and closes it. With the table now empty, the
    ''' next perform_add starts ids again at 0.
    ''' </summary>
    Public Function clear() As Boolean
        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>")
        SQL.Delete_All("syslog")
        SQL.DB_Open(False, "", "")
        Return True
    End Function

    ''' <summary>
    ''' keepopen defaults to True, so repeated deletes leave the database open; clearfiltered and
    ''' exporttocsv delete in a loop and close once at the end.
    ''' </summary>
    Public Function clearindividual(ByVal i As Integer, Optional ByVal keepopen As Boolean = True) As Boolean
        Dim success As Boolean
        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>")
        success = SQL.Delete("syslog", "i=" & i.ToString)
        If Not keepopen Then SQL.DB_Open(False, "", "")
        Return success
    End Function

    ''' <summary>
    ''' Deletes every row that matches the filter, one at a time in the filter's sort order, with a
    ''' progress display, and then logs an info entry. Returns the result of opening the database,
    ''' or False when nothing matches.
    ''' </summary>
    Public Function clearfiltered(ByRef picprogress As PictureBox, ByRef picboxIcon As PictureBox, ByVal filteroptions As classconfig.classlogoptions.classfilteroptions) As Boolean
        Dim success As Boolean = False
        Dim identifier As String = ""
        Dim wheretext As String = ""
        Dim counter As Long = 0
        Dim loopcounter As Integer = 0
        Dim i As Long = 0
        Dim loopindex As Long
        ' count closes the database again afterwards, so it is reopened below for the loop.
        loopindex = syslog.count(filteroptions, False)
        ' Count events
        If loopindex > 0 Then
            success = SQL.DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>")
            ' Set up loop counter
            If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                ' The cursor starts outside every id, below 0 for ascending or at the maximum for
                ' descending, so the first lookup finds the first match in that direction.
                i = -1
            Else
                i = Long.MaxValue
            End If
            picprogress.Visible = True
            ' Each pass finds the next matching id past the cursor, deletes that row and moves the
            ' cursor one step beyond it, so deletions never shift the search. Example, oldest
            ' first with matches 5, 9 and 12: the cursor goes -1, 6, 10 and all three rows are
            ' removed. success is not changed inside the loop.
            While counter < loopindex And success
                drawprogress(picprogress, picboxIcon, lang.names(120), lang.names(418), (counter + 1).ToString & lang.names(88) & loopindex.ToString)
                If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                    ' return a list from oldest to newest
                    wheretext = syslog.wheretext(filteroptions) & " and i >= " & i.ToString
                    SQL.Get_Text_Generic("min(i)", "syslog", wheretext, identifier)
                Else
                    ' return a list from newest to oldest
                    wheretext = "(" & syslog.wheretext(filteroptions) & ") and i <= " & i.ToString
                    SQL.Get_Text_Generic("max(i)", "syslog", wheretext, identifier)
                End If
                i = Convert.ToInt64(identifier)
                Me.clearindividual(CInt(i), True)
                counter += 1
                If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                    i += 1
                Else
                    i -= 1
                End If
            End While
            SQL.DB_Open(False, "", "")
            ' This entry is written after the deletions, so the log still holds it even when every
            ' row matched.
            If success Then syslog.add(types.LOGENTRY_INFO, "Exported items cleared from system log.")
            picprogress.Visible = False
        End If
        Return success
    End Function

    ''' <summary>
    ''' Switches the shared helper to the syslog database only when another file is selected or the
    ''' connection is closed. A caller passing leaveopen True can therefore chain counts and reads
    ''' on one connection. A Nothing filter is replaced by a default filter object before wheretext
    ''' is built.
    ''' </summary>
    Public Function count(Optional ByVal filteroptions As classconfig.classlogoptions.classfilteroptions = Nothing, Optional ByVal leaveopen As Boolean = False) As Long
        If SQL.SQL_Database_Filename <> "\SDMemory\ADP600\Databases\syslog.sdf" Or Not SQL.SQL_Connection.State = ConnectionState.Open Then
            ' Incorrect DB open
            SQL.DB_Open(False, "", "")
            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>")
        End If
        If filteroptions Is Nothing Then filteroptions = New classconfig.classlogoptions.classfilteroptions
        ' Assigning to the function name sets the return value; VB names ignore case, so Count
        ' here is this function's result.
        Count = SQL.Count("syslog", "i", Me.wheretext(filteroptions))
        If Not leaveopen Then SQL.DB_Open(False, "", "")
    End Function

    ''' <summary>
    ''' Same as the filter overload, but the condition is passed to SQL.Count exactly as given.
    ''' </summary>
    Public Function count(ByVal where As String, Optional ByVal leaveopen As Boolean = False) As Long
        If SQL.SQL_Database_Filename <> "\SDMemory\ADP600\Databases\syslog.sdf" Or Not SQL.SQL_Connection.State = ConnectionState.Open Then
            ' Incorrect DB open
            SQL.DB_Open(False, "", "")
            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>")
        End If
        Count = SQL.Count("syslog", "i", where)
        If Not leaveopen Then SQL.DB_Open(False, "", "")
    End Function

    ''' <summary>
    ''' Builds the condition text without the WHERE keyword. The type part is wrapped in parentheses
    ''' and each later part starts with AND, so those later parts form a complete condition only
    ''' when at least one type bit is set.
    ''' </summary>
    Public Function wheretext(Optional ByVal filteroptions As classconfig.classlogoptions.classfilteroptions = Nothing) As String
        Dim firstitem As Boolean = True
        Dim startdatedefined As Boolean
        Dim enddatedefined As Boolean
        Dim whereclause As String = ""
        If filteroptions Is Nothing Then filteroptions = New classconfig.classlogoptions.classfilteroptions

        ' create the "WHERE" part of the SQL statement
        ' types
        For i As Integer = 0 To 7 Step 1
            ' Bit i selects type code i + 1. Example: a type value of 5 has bits 0 and 2 set and
            ' gives (type=1 OR type=3).
            If filteroptions.type And Math.Pow(2, i) Then
                If Not firstitem Then
                    whereclause &= " OR "
                Else
                    firstitem = False
                    whereclause = "("
                End If
                whereclause &= "type=" & (i + 1).ToString
            End If
        Next
        If whereclause <> "" Then whereclause &= ")"

        ' dates
        startdatedefined = False
        enddatedefined = False
        ' A date equal to Nothing counts as unset, and so does any date before 1900.
        If filteroptions.startdate <> Nothing Then
            If filteroptions.startdate >= New DateTime(1900, 1, 1) Then
                startdatedefined = True
            End If
        End If
        If filteroptions.enddate <> Nothing Then
            If filteroptions.enddate >= New DateTime(1900, 1, 1) Then
                enddatedefined = True
            End If
        End If
        If startdatedefined And enddatedefined Then
            ' The end date is moved on one day and compared with less-than, so entries at any time
            ' on the end day still match.
            whereclause &= " AND (datetime>'" & filteroptions.startdate.ToString("yyyy-MM-dd") & "' AND datetime<'" & filteroptions.enddate.AddDays(1).ToString("yyyy-MM-dd") & "')"
        ElseIf startdatedefined Then
            whereclause &= " AND (datetime>'" & filteroptions.startdate.ToString("yyyy-MM-dd") & "')"
        ElseIf enddatedefined Then
            whereclause &= " AND (datetime<'" & filteroptions.enddate.AddDays(1).ToString("yyyy-MM-dd") & "')"
        End If

        ' user
        If filteroptions.user <> Nothing AndAlso filteroptions.user <> "" Then
            ' Single quotes are doubled so the name stays inside its SQL string literal.
            whereclause &= " AND (username='" & Replace(filteroptions.user, "'", "''") & "')"
        End If

        ' exported
        If filteroptions.exported <> classconfig.classlogoptions.classfilteroptions.binaryoption.all Then
            If filteroptions.exported > 0 Then
                ' The option value is reduced by one to give the stored flag: option 1 matches
                ' exported=0 and option 2 matches exported=1, while a value of 0 adds no
                ' condition.
                whereclause &= " AND (exported=" & filteroptions.exported - 1 & ")"
            End If
        End If

        ' comment
        If filteroptions.comment <> classconfig.classlogoptions.classfilteroptions.binaryoption.all Then
            If filteroptions.comment = classconfig.classlogoptions.classfilteroptions.binaryoption.yes Then
                whereclause &= " AND (comment<>'')"
            ElseIf filteroptions.comment = classconfig.classlogoptions.classfilteroptions.binaryoption.no Then
                whereclause &= " AND (comment='')"
            End If
        End If

        wheretext = whereclause
    End Function

    ''' <summary>
    ''' Fills the public fields from the row at a 0-based position. Returns False, with the fields
    ''' unchanged, when the position is at or past the row count.
    ''' </summary>
    Public Function load(ByVal index As Long, Optional ByVal leavedbopen As Boolean = False) As Boolean
        Dim numberofevents As Long
        Dim temp As String
        Dim templist() As String
        Dim success As Boolean
        temp = ""
        ' An open happens here only when the helper has no file selected; otherwise the count and
        ' lookups run on whatever database it already has.
        If SQL.SQL_Database_Filename = "" Then
            SQL.DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>")
        End If
        numberofevents = SQL.Count("syslog", "i", "")
        ' index is a 0-based position in id order, so gaps in the ids are skipped. Example:
        ' ids 120, 121 and 125 with index 2 read row i=125.
        If index < numberofevents Then
            SQL.Get_Text_Generic("min(i)", "syslog", "i >= 0", temp)
            numberofevents = Convert.ToInt32(temp)
            numberofevents += index
            Dim below As Long
            ' Each pass jumps to the first existing id at or above the guess and counts the rows
            ' below it; when there are fewer than index, the guess moves up by the shortfall.
            ' Example: with ids 10, 20, 30 and 31 and index 2, guess 12 lands on 20 with 1 row
            ' below, then guess 21 lands on 30 with 2 rows below, so row 30 is read.
            Do
                SQL.Get_Text_Generic("min(i)", "syslog", "i >= " & numberofevents.ToString, temp)
                numberofevents = Convert.ToInt64(temp)
                below = SQL.Count("syslog", "i", "i < " & numberofevents.ToString)
                If below < index Then numberofevents += index - below
            Loop While below < index
            ' The selected columns come back as one tab-separated string, which is split in the
            ' order they are listed.
            SQL.Get_Text_Generic("type,datetime,username,text,exported,comment", "syslog", "i=" & numberofevents.ToString, temp)
            templist = temp.Split(CChar(vbTab))
            Me.type = CType(Convert.ToInt32(templist(0)), types)
            Me.datetime = CDate(templist(1))
            Me.datestr = datetime.ToString("dd/MM/yy")
            Me.timestr = datetime.ToString("HH:mm:ss")
            Me.username = templist(2)
            Me.text = templist(3)
            Me.exported = CByte(templist(4))
            Me.comment = templist(5)
            success = True
        Else
            success = False
        End If
        If Not leavedbopen Then SQL.DB_Open(False, "", "")
        Return success
    End Function

    ''' <summary>
    ''' Closes the shared helper connection, for callers that passed leavedbopen or leaveopen as
    ''' True.
    ''' </summary>
    Public Sub close()
        SQL.DB_Open(False, "", "")
    End Sub

    ''' <summary>
    ''' Index 0 gives an empty string and index 8 gives Unknown; any index outside 0 to 8 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Function typetext(ByVal typeindex As Integer, ByVal shorttext As Boolean) As String
        Dim shortnames() As String = {"", "Calib.", "Config.", "Error", "Power", "Info.", "Security", "File", "Unknown"}
        Dim longnames() As String = {"", "Calibration", "Configuration", "Error Message", "Power Status", "Information", "Security", "File Saved", "Unknown"}
        If shorttext Then
            Return shortnames(typeindex)
        Else
            Return longnames(typeindex)
        End If
    End Function

    ''' <summary>
    ''' Writes the matching rows to a CSV file, walking ids with the same cursor pattern as
    ''' clearfiltered, and either deletes each written row or marks it exported. The return value is
    ''' set from errorduringexport after the loop, and any write or close failure brings up an error
    ''' dialog.
    ''' </summary>
    Public Function exporttocsv(ByRef picprogress As PictureBox, ByRef picboxIcon As PictureBox, ByVal outputfile As String, ByVal path As String, ByVal autoclear As Boolean, Optional ByVal filteroptions As classconfig.classlogoptions.classfilteroptions = Nothing) As Boolean
        Dim dummystring As String = ""
        Dim successfulresult As Boolean = True
        Dim tempstrings() As String
        Dim errorduringexport As Boolean = False
        Dim exportdirectory As DirectoryInfo
        Dim exportfile As StreamWriter = Nothing
        Dim index As String = ""
        Dim wheretext As String = ""
        Dim counter As Long = 0
        Dim loopcounter As Integer = 0
        Dim i As Long = 0
        Dim loopindex As Long
        If filteroptions Is Nothing Then filteroptions = New classconfig.classlogoptions.classfilteroptions
        loopindex = syslog.count(filteroptions, False)
        If loopindex > 0 Then
            picprogress.Visible = True
            drawprogress(picprogress, picboxIcon, lang.names(120), lang.names(130), "")

            exportdirectory = New DirectoryInfo(path)
            ' Create folder if necessary
            If Not exportdirectory.Exists Then
                Try
                    exportdirectory.Create()
                Catch ex As Exception
                    successfulresult = False
                End Try
            End If
            ' Open SQL database
            If Not errorduringexport Then
                SQL.DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>")
                If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                    i = -1
                Else
                    i = Long.MaxValue
                End If
                ' Create stream writer
                Try
                    ' path and outputfile are joined as plain text, so path must already end with
                    ' a separator.
                    exportfile = New StreamWriter(path & outputfile)
                Catch ex As Exception
                    errorduringexport = True
                End Try
            End If
            ' Write header line
            If Not errorduringexport Then
                Try
                    exportfile.WriteLine("Index,Date,Time,Type,User,Text,Comment,Exported")
                Catch ex As Exception
                    errorduringexport = True
                End Try
            End If

            ' A failed write stops the loop, and rows handled before it stay deleted or flagged.
            While counter < loopindex And Not errorduringexport
                drawprogress(picprogress, picboxIcon, lang.names(120), lang.names(303) & lang.names(196), (counter + 1).ToString & lang.names(88) & loopindex.ToString)
                If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                    ' return a list from oldest to newest
                    wheretext = syslog.wheretext(filteroptions) & " and i >= " & i.ToString
                    SQL.Get_Text_Generic("min(i)", "syslog", wheretext, index)
                Else
                    ' return a list from newest to oldest
                    wheretext = "(" & syslog.wheretext(filteroptions) & ") and i <= " & i.ToString
                    SQL.Get_Text_Generic("max(i)", "syslog", wheretext, index)
                End If
                i = Convert.ToInt64(index)
                SQL.Get_Text_Generic("datetime,type,username,text,comment,exported", "syslog", "i=" & i.ToString, index)
                tempstrings = index.Split(CChar(vbTab))
                Dim templogenrydatetime As DateTime = Date.Parse(tempstrings(0))
                tempstrings(1) = syslog.typetext(Convert.ToInt16(tempstrings(1)), True)
                ' Create line
                Try
                    ' The Index column is the 0-based row number in this export, not the stored
                    ' id. User, text and comment are quoted with inner quotes doubled, ° in text
                    ' and comment becomes an apostrophe, and the comment passes through
                    ' commentcurrentdate. The exported column shows the flag as it was read before
                    ' this export.
                    exportfile.WriteLine(counter.ToString & "," & templogenrydatetime.ToString(config.datetime.currentdateformat) & "," & templogenrydatetime.ToString("HH:mm:ss") & ",""" & tempstrings(1) & """,""" & tempstrings(2).Replace("""", """""") & """,""" & tempstrings(3).Replace("°", "'").Replace("""", """""") & """,""" & Me.commentcurrentdate(tempstrings(4)).Replace("°", "'").Replace("""", """""") & """," & tempstrings(5))
                Catch ex As Exception
                    errorduringexport = True
                End Try
                ' Flag as exported status
                If Not errorduringexport Then
                    If autoclear Then
                        ' The database stays open so the loop can continue its lookups, and the
                        ' cursor step below does not need the deleted row.
                        Me.clearindividual(CInt(i), True)
                    Else
                        SQL.Set_Text_Generic("exported", "syslog", "i=" & i.ToString, 1)
                    End If
                End If
                counter += 1
                If filteroptions.order = classconfig.classlogoptions.classfilteroptions.sortorder.oldestfirst Then
                    i += 1
                Else
                    i -= 1
                End If
            End While

            ' Close SQL database
            SQL.DB_Open(False, "", "")
            ' Close filestream
            Try
                ' If the writer was never created, Close on Nothing throws a
                ' NullReferenceException; it is caught here as an export error, which also brings
                ' up the dialog.
                exportfile.Close()
            Catch ex As Exception
                errorduringexport = True
            End Try
            If errorduringexport Then
                msgpopup.showdialog(lang.dialogs(9), lang.dialogs(282), "", 9, False, False, False, False, False, True)
                successfulresult = False
            Else
                successfulresult = True
            End If
            picprogress.Visible = False
        End If
        Return successfulresult
    End Function


    Public Function addcomment(ByVal index As Long, ByVal comment As String, Optional ByVal leavedbopen As Boolean = False) As Boolean
        Dim success As Integer
        SQL.DB_Open(True, "\SDMemory\ADP600\Databases\syslog.sdf", "<DB_PASSWORD>")
        ' The comment is quoted with its single quotes doubled, and any nonzero value from
        ' Set_Text_Generic counts as success.
        success = SQL.Set_Text_Generic("comment", "syslog", "i=" & index.ToString, "'" & Replace(comment, "'", "''") & "'")
        If Not leavedbopen Then SQL.DB_Open(False, "", "")
        Return (success <> 0)
    End Function

    ''' <summary>
    ''' For a comment of at least 17 characters whose first comma has 8 more characters after it,
    ''' those 8 characters are replaced by the result of datestrformat and the rest is kept.
    ''' Example: with the comma at position 5, characters 6 to 13 go to datestrformat and the text
    ''' from 14 onward follows its result. Any other comment is returned unchanged.
    ''' </summary>
    Public Function commentcurrentdate(ByVal comment As String) As String
        Dim substring As String
        Dim newcomment As String = comment
        If comment <> "" Then
            If comment.Contains(",") And comment.Length >= 17 AndAlso comment.IndexOf(",") + 9 <= comment.Length Then
                substring = globals.config.datetime.datestrformat(comment.Substring(comment.IndexOf(",") + 1, 8))
                newcomment = comment.Substring(0, comment.IndexOf(",") + 1) & substring & comment.Substring(comment.IndexOf(",") + 9)
            End If
        End If
        commentcurrentdate = newcomment
    End Function

    ' Check syslog capacity and display warnings if required
    Public Function capacitywarnings(Optional ByRef noevents As Long = 0) As Boolean
        Dim result As Boolean = False
        ' Count number of events
        noevents = syslog.count()
        ' At LIMITEVENTS or more the full message is shown and True is returned, and the info
        ' entry logged here adds one more row. From WARNEVENTS up to LIMITEVENTS the approaching
        ' message is shown, and True is returned unless the dialog returns 1. Example: 9500 rows
        ' takes the warning branch.
        If noevents >= LIMITEVENTS Then
            msgpopup.showdialog(lang.names(196), lang.dialogsnext(637, 4) & vbNewLine & vbNewLine & lang.dialogsnext(642, 2), lang.keyrefs(16), 9, False, False, False, False, False, True)
            syslog.add(classsyslog.types.LOGENTRY_INFO, "System Log full message displayed.")
            result = True
        ElseIf noevents >= WARNEVENTS Then
            If Not msgpopup.showdialog(lang.names(196), lang.dialogsnext(645, 3) & vbNewLine & vbNewLine & lang.dialogsnext(642, 2), lang.keyrefs(16), 7, False, False, False, False, False, True) = 1 Then
                result = True
            End If
            syslog.add(classsyslog.types.LOGENTRY_INFO, "System Log approaching full message displayed.")
        End If
        Return result
    End Function

End Class
