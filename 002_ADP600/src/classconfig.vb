''' <summary>
''' The instrument settings (globals.config). Every part keeps its values as lookup/value rows in
''' CONFIG.SDF's config table, one row per field under the key part_field (record_mode,
''' glp_batch, savedresults_filter_user ...). loadfromdatabase reads each row and falls back to
''' the part's default when the row is missing (the default row is then added); each part's save
''' writes its rows back.
''' </summary>
Public Class classconfig

    Public Const CONFIGDB As String = "\SDMemory\ADP600\Databases\CONFIG.SDF"
    Private Const CONFIGDBPASS As String = "<db-password>"

    Public Enum loguserlevels
        All = 3
    End Enum

    Public service As New classservice
    Public disp As New classdisp
    Public temp As New classtemp
    Public read As New classread
    Public record As New classrecord
    Public serial As New classserial
    Public glp As New classglp
    Public datetime As New classdatetime
    Public maint As New classmaint
    Public calib As New classcalibconfig
    Public syslogopts As New classlogoptions("syslog")
    Public savedresultsopts As New classlogoptions("savedresults")

#Region "Loading and defaults"

    ''' <summary>
    ''' Reads every part from CONFIG.SDF. A key that is missing gets its default, which is also
    ''' added to the table.
    ''' </summary>
    Public Sub loadfromdatabase()
        setdefaults(True)
        SQL.DB_Open(True, CONFIGDB, CONFIGDBPASS)
        service.loadfields("service_")
        disp.loadfields("disp_")
        temp.loadfields("temp_")
        read.loadfields("read_")
        record.loadfields("record_")
        serial.loadfields("serial_")
        glp.loadfields("glp_")
        datetime.loadfields("datetime_")
        maint.loadfields("maint_")
        calib.loadfields("calib_")
        syslogopts.load()
        savedresultsopts.load()
        SQL.DB_Open(False, "", "")
    End Sub

    ''' <summary>
    ''' Puts the system settings back to their defaults and saves them. The service settings and
    ''' the reading configuration (config.read.initialise) are left as they are.
    ''' </summary>
    Public Sub initialiseconfig()
        setdefaults(False)
        disp.save(True)
        temp.save()
        record.save()
        serial.save()
        glp.save()
        datetime.save()
        maint.save(True)
        calib.save(True)
        syslogopts.save(True)
        savedresultsopts.save(True)
    End Sub

    Private Sub setdefaults(ByVal all As Boolean)
        If all Then
            Dim defaultservice As New classservice
            defaultservice.copycontents(service)
            Dim defaultread As New classread
            defaultread.copycontents(read)
        End If
        Dim defaultdisp As New classdisp
        defaultdisp.copycontents(disp)
        Dim defaulttemp As New classtemp
        defaulttemp.copycontents(temp)
        Dim defaultrecord As New classrecord
        defaultrecord.copycontents(record)
        Dim defaultserial As New classserial
        defaultserial.copycontents(serial)
        Dim defaultglp As New classglp
        defaultglp.copycontents(glp)
        Dim defaultdatetime As New classdatetime
        defaultdatetime.copycontents(datetime)
        Dim defaultmaint As New classmaint
        defaultmaint.copycontents(maint)
        Dim defaultcalib As New classcalibconfig
        defaultcalib.copycontents(calib)
        Dim defaultsyslogopts As New classlogoptions(syslogopts.name)
        defaultsyslogopts.copycontents(syslogopts)
        Dim defaultsavedresultsopts As New classlogoptions(savedresultsopts.name)
        defaultsavedresultsopts.copycontents(savedresultsopts)
    End Sub

    ''' <summary>
    ''' Reads one key of the config table of the database already open into value (see
    ''' globals.Load_Config_Item); a missing key is added with defaultvalue.
    ''' </summary>
    Public Function Load_Config_Item(ByVal dbitem As String, ByRef value As Object, ByVal defaultvalue As String) As Integer
        Return globals.Load_Config_Item("config", dbitem, value, defaultvalue)
    End Function

    ''' <summary>
    ''' Writes one key of the config table of the database already open, adding the row when it is
    ''' missing. Key and value go in as parameters, the value as the text Load_Config_Item reads back.
    ''' </summary>
    Friend Shared Function Save_Config_Item(ByVal dbitem As String, ByVal value As Object) As Boolean
        Dim rows As Integer = 0
        Dim command As New SqlServerCe.SqlCeCommand With {.Connection = SQL.SQL_Connection, .CommandText = "UPDATE config SET value=@value WHERE lookup=@lookup"}
        command.Parameters.AddWithValue("@value", valuetext(value))
        command.Parameters.AddWithValue("@lookup", dbitem)
        Try
            rows = command.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        If rows = 0 Then
            command.CommandText = "INSERT INTO config (lookup,value) VALUES (@lookup,@value)"
            Try
                rows = command.ExecuteNonQuery()
            Catch ex As Exception
            End Try
        End If
        Return rows <> 0
    End Function

    ''' <summary>
    ''' The text a value is stored as: dates as yyyy-MM-dd HH:mm:ss, Booleans as 0/1, enums as
    ''' their number.
    ''' </summary>
    Friend Shared Function valuetext(ByVal value As Object) As String
        If value Is Nothing Then Return ""
        If TypeOf value Is Date Then Return SQL.FormatDateAsString(CDate(value))
        If TypeOf value Is Boolean Then Return Convert.ToByte(value).ToString
        If TypeOf value Is [Enum] Then Return Convert.ToInt64(value).ToString
        Return value.ToString
    End Function

#End Region

#Region "Compatibility, reminders and schedules"

    ''' <summary>
    ''' A settings database (a backup's copy of CONFIG.SDF) is compatible when every table of this
    ''' instrument's CONFIG.SDF is in it with the same columns. With keepopen the backup database
    ''' is left open for the caller.
    ''' </summary>
    Public Function checkcompatibility(ByVal filename As String, ByVal password As String, ByVal keepopen As Boolean) As Boolean
        Dim result As Boolean = True
        Dim own As Dictionary(Of String, String)
        Dim other As Dictionary(Of String, String)

        SQL.DB_Open(True, CONFIGDB, CONFIGDBPASS)
        own = tablecolumns()
        SQL.DB_Open(False, "", "")

        SQL.DB_Open(True, filename, password)
        other = tablecolumns()
        If own.Count = 0 Then result = False
        For Each table As String In own.Keys
            If Not other.ContainsKey(table) OrElse other(table) <> own(table) Then result = False
        Next
        If Not keepopen Then SQL.DB_Open(False, "", "")

        Return result
    End Function

    ''' <summary>
    ''' Table name to its sorted column names, for the database that is open.
    ''' </summary>
    Private Function tablecolumns() As Dictionary(Of String, String)
        Dim rows As String = ""
        Dim columns As New SortedDictionary(Of String, List(Of String))
        Dim result As New Dictionary(Of String, String)

        SQL.Get_Text_GenericMulti("TABLE_NAME,COLUMN_NAME", "INFORMATION_SCHEMA.COLUMNS", "TABLE_NAME<>''", rows)
        For Each row As String In rows.Split(Chr(4))
            Dim parts() As String = row.Split(ControlChars.Tab)
            If parts.Length = 2 Then
                Dim table As String = parts(0).ToLower
                If Not columns.ContainsKey(table) Then columns.Add(table, New List(Of String))
                columns(table).Add(parts(1).ToLower)
            End If
        Next
        For Each table As String In columns.Keys
            columns(table).Sort()
            result.Add(table, String.Join(",", columns(table).ToArray))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Sets the backup reminder to the next due time after the last backup for the schedule
    ''' (0 none, 1 daily, 2 weekly, 3 monthly).
    ''' </summary>
    Public Sub calc_filterreminder(ByRef reminder As Date, ByVal last As Date, ByVal scheduled As Integer)
        reminder = nextdue(last, scheduled)
    End Sub

    ''' <summary>
    ''' The day a schedule (1 daily, 2 weekly, 3 monthly) next falls due after last; for no schedule
    ''' the last time itself.
    ''' </summary>
    Friend Shared Function nextdue(ByVal last As Date, ByVal scheduled As Integer) As Date
        Select Case scheduled
            Case 1
                Return last.Date.AddDays(1)
            Case 2
                Return last.Date.AddDays(7)
            Case 3
                Return last.Date.AddMonths(1)
        End Select
        Return last
    End Function

    Friend Shared Function scheduledue(ByVal last As Date, ByVal scheduled As Integer) As Boolean
        Return globals.scheduledexportrequired(CByte(scheduled), last)
    End Function

#End Region

#Region "Parts"

    ''' <summary>
    ''' Base of the parts: their public fields of the simple types are the settings (working values
    ''' that are neither stored nor compared are properties).
    ''' </summary>
    Public MustInherit Class classconfigpart

        Private Function settingfields() As List(Of System.Reflection.FieldInfo)
            Dim result As New List(Of System.Reflection.FieldInfo)
            For Each field As System.Reflection.FieldInfo In Me.GetType.GetFields(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)
                If field.IsInitOnly Then Continue For
                Dim t As Type = field.FieldType
                If t.IsEnum Or t.IsPrimitive Or t Is GetType(String) Or t Is GetType(Date) Or t Is GetType(TimeSpan) Or t Is GetType(System.Net.IPAddress) Then
                    result.Add(field)
                End If
            Next
            Return result
        End Function

        Protected Sub copyfields(ByVal destination As classconfigpart)
            For Each field As System.Reflection.FieldInfo In settingfields()
                field.SetValue(destination, field.GetValue(Me))
            Next
        End Sub

        Protected Function differentfields(ByVal other As classconfigpart) As Boolean
            For Each field As System.Reflection.FieldInfo In settingfields()
                If Not Object.Equals(field.GetValue(Me), field.GetValue(other)) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Reads each field from the config table of the database already open.
        ''' </summary>
        Friend Sub loadfields(ByVal prefix As String)
            For Each field As System.Reflection.FieldInfo In settingfields()
                Dim value As Object = field.GetValue(Me)
                Dim defaultvalue As String = "'" & SQL.FormatString(valuetext(value)) & "'"
                If globals.Load_Config_Item("config", prefix & field.Name, value, defaultvalue) <> 0 Then
                    If field.FieldType.IsEnum Then
                        value = [Enum].ToObject(field.FieldType, value)
                    ElseIf Not field.FieldType.IsInstanceOfType(value) Then
                        value = Convert.ChangeType(value, field.FieldType)
                    End If
                    field.SetValue(Me, value)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes each field to the config table of the database already open.
        ''' </summary>
        Friend Function savefields(ByVal prefix As String) As Boolean
            Dim result As Boolean = True
            For Each field As System.Reflection.FieldInfo In settingfields()
                If Not Save_Config_Item(prefix & field.Name, field.GetValue(Me)) Then result = False
            Next
            Return result
        End Function

        ''' <summary>
        ''' Opens CONFIG.SDF, writes the fields and closes it again.
        ''' </summary>
        Protected Function savetodatabase(ByVal prefix As String) As Boolean
            Dim result As Boolean
            SQL.DB_Open(True, CONFIGDB, CONFIGDBPASS)
            result = savefields(prefix)
            SQL.DB_Open(False, "", "")
            Return result
        End Function
    End Class

    ''' <summary>
    ''' config.service: the Service menu's settings.
    ''' </summary>
    Public Class classservice
        Inherits classconfigpart
        Public autocalib As Byte = 1
        Public setupwizard As Byte = 1
        Public startuplock As Byte = 0
        Public activesyncenabled As Byte = 0
        Public disablesetupwhenreading As Byte = 0
        Public recordrawdata As Byte = 0
        Public recordtempdata As Byte = 0
        Public tempminitrace As Byte = 0
        Public networkcomms As Byte = 1
        Public homeonwavelenchange As Byte = 0
        Public distriblang As Integer = 0
        Public lampidleoffsecs As Double = 600
        Public lamponwarmupvissecs As Double = 10
        Public lamponwarmupuvsecs As Double = 30
        Public mincontroltemp As Single = 15
        Public maxcontroltemp As Single = 40
        Public purityequ As Integer = 1
        Public usezebraprinter As Integer = 0
        Public alwaysprintheader As Boolean = False

        ' USB function driver of the device: ActiveSync is the serial class driver.
        Private Const USBFNKEY As String = "Drivers\USB\FunctionDrivers"
        Private Const USBFNVALUE As String = "DefaultClientDriver"
        Private Const ACTIVESYNCDRIVER As String = "Serial_Class"

        Public Sub copycontents(ByVal destination As classservice)
            copyfields(destination)
        End Sub

        Public Sub save()
            savetodatabase("service_")
        End Sub

        ''' <summary>
        ''' True when the device's registry has ActiveSync as the USB client driver.
        ''' </summary>
        Public Function activesyncenabledinregistry() As Boolean
            Dim reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(USBFNKEY, False)
            If reg Is Nothing Then Return False
            Dim value As String = CStr(reg.GetValue(USBFNVALUE, ""))
            reg.Close()
            Return String.Equals(value, ACTIVESYNCDRIVER, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Makes the registry follow activesyncenabled (takes effect at the next power-up); the key
        ''' is written only when it differs.
        ''' </summary>
        Public Sub activesyncenableupdateregistry()
            If activesyncenabledinregistry() = (activesyncenabled <> 0) Then Exit Sub
            Dim reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(USBFNKEY)
            If activesyncenabled <> 0 Then
                reg.SetValue(USBFNVALUE, ACTIVESYNCDRIVER)
            Else
                reg.DeleteValue(USBFNVALUE, False)
            End If
            reg.Close()
        End Sub
    End Class

    ''' <summary>
    ''' config.disp: Setup > Display and Setup > System.
    ''' </summary>
    Public Class classdisp
        Inherits classconfigpart
        Public language As String = "ENGLISH"
        Public header As Byte = 0
        Public temp As Byte = 0
        Public od As Byte = 0
        Public config As Byte = 0
        Public reading As Byte = 0
        Public remotedisp As Byte = 0
        Public backlight As Integer = 100
        Public screensaver As Integer = 0

        Public Sub copycontents(ByVal destination As classdisp)
            copyfields(destination)
        End Sub

        ''' <summary>
        ''' Writes every display setting; the argument is taken for the callers' form and changes
        ''' nothing here.
        ''' </summary>
        Public Sub save(Optional ByVal all As Boolean = True)
            savetodatabase("disp_")
        End Sub
    End Class

    ''' <summary>
    ''' config.temp: mode 0 reports the temperature as not controlled; any other value has the
    ''' Peltier status worked out.
    ''' </summary>
    Public Class classtemp
        Inherits classconfigpart
        Public mode As Integer = 1

        Public Sub copycontents(ByVal destination As classtemp)
            copyfields(destination)
        End Sub

        Public Sub save()
            savetodatabase("temp_")
        End Sub
    End Class

    ''' <summary>
    ''' config.read: the reading configuration.
    ''' </summary>
    Public Class classread
        Inherits classconfigpart
        ''' <summary>1 reads continuously.</summary>
        Public recurrence As Byte = 0
        Public applcorrection As Integer = 0
        ''' <summary>Brix entry: 0 manual, 1 serial port, 2 network.</summary>
        Public rfmport As Integer = 0
        Public rfmipaddress As System.Net.IPAddress = System.Net.IPAddress.Parse("127.0.0.1")

        Public Sub copycontents(ByVal destination As classread)
            copyfields(destination)
        End Sub

        Public Function different(ByVal other As classread) As Boolean
            Return differentfields(other)
        End Function

        Public Sub save()
            savetodatabase("read_")
        End Sub

        ''' <summary>
        ''' Back to the default reading configuration, saved.
        ''' </summary>
        Public Sub initialise()
            Dim defaults As New classread
            defaults.copycontents(Me)
            save()
        End Sub
    End Class

    ''' <summary>
    ''' config.record: Setup > Recording. mode 0 none, 1 print, 2 save, 3 save and print,
    ''' 4 statistics, 5 multiple print; printer 0 none, 1 serial, 2 USB printer, 3 PDF, 4 network
    ''' printer.
    ''' </summary>
    Public Class classrecord
        Inherits classconfigpart
        Public mode As Integer = 2
        Public printer As Byte = 0
        Public printeripaddress As System.Net.IPAddress = System.Net.IPAddress.Parse("127.0.0.1")
        Public recordafterread As Integer = 0
        Public limsformat As Integer = 0
        Public limsdest As Integer = 0
        Public limsoutputfields As Integer = &H1FFFFF
        Public logprinter As Byte = 0
        Public logprinteripaddress As System.Net.IPAddress = System.Net.IPAddress.Parse("127.0.0.1")
        ''' <summary>Set while a read must not be recorded by record-after-read.</summary>
        Public Property ignorerecordafterread As Boolean = False

        Public Sub copycontents(ByVal destination As classrecord)
            copyfields(destination)
        End Sub

        Public Function different(ByVal other As classrecord) As Boolean
            Return differentfields(other)
        End Function

        Public Sub save()
            savetodatabase("record_")
        End Sub
    End Class

    ''' <summary>
    ''' config.serial: the serial port (wordlen 0 is 7E1, 1 is 8N1).
    ''' </summary>
    Public Class classserial
        Inherits classconfigpart
        Public baud As Integer = 9600
        Public wordlen As Integer = 1

        Public Sub copycontents(ByVal destination As classserial)
            copyfields(destination)
        End Sub

        Public Function different(ByVal other As classserial) As Boolean
            Return differentfields(other)
        End Function

        Public Sub save()
            savetodatabase("serial_")
        End Sub
    End Class

    ''' <summary>
    ''' config.glp: traceability. batch 0 none, 1 number, 2 text, 3 date counter; loguser 0 none,
    ''' 1 number, 2 text, 3 user profile; rememberlast bit 1 batch, bit 2 operator.
    ''' </summary>
    Public Class classglp
        Inherits classconfigpart
        Public instrlocation As String = ""
        Public batch As Integer = 0
        Public autoincr As Byte = 0
        Public loguser As Integer = 0
        Public rememberlast As Integer = 0
        Public lastuser As String = "-"
        Public lastbatch As String = "-"

        Public Sub copycontents(ByVal destination As classglp)
            copyfields(destination)
        End Sub

        Public Function different(ByVal other As classglp) As Boolean
            Return differentfields(other)
        End Function

        Public Sub save()
            savetodatabase("glp_")
        End Sub
    End Class

    ''' <summary>
    ''' config.datetime: format 0 puts the day first, 1 the month first. Dates the program stores
    ''' as text are written with dateformatstring(0).
    ''' </summary>
    Public Class classdatetime
        Inherits classconfigpart
        Public format As Integer = 0
        Public summertime As Integer = 0
        Public timeserver As String = ""
        Public localtimeoffset As TimeSpan = TimeSpan.Zero
        Public ReadOnly dateformatstring() As String = {"dd/MM/yy", "MM/dd/yy"}

        Public Function currentdateformat() As String
            If format = 0 Then Return dateformatstring(0)
            Return dateformatstring(1)
        End Function

        ''' <summary>
        ''' A date stored as dd/MM/yy... in the current format: day and month change places when the
        ''' month comes first.
        ''' </summary>
        Public Function datestrformat(ByVal storeddate As String) As String
            If format = 0 OrElse storeddate Is Nothing OrElse storeddate.Length < 6 Then Return storeddate
            Return storeddate.Substring(3, 3) & storeddate.Substring(0, 3) & storeddate.Substring(6)
        End Function

        ''' <summary>
        ''' Sets the device clock to the local time given.
        ''' </summary>
        Public Function setclockfromdate(ByVal newtime As Date) As Boolean
            Dim utc As Date = newtime.ToUniversalTime
            Dim st As New Declare_TX53_RFM340_DLL.SYSTEMTIME
            st.Year = CUShort(utc.Year)
            st.Month = CUShort(utc.Month)
            st.DayOfWeek = CUShort(utc.DayOfWeek)
            st.Day = CUShort(utc.Day)
            st.Hour = CUShort(utc.Hour)
            st.Minute = CUShort(utc.Minute)
            st.Second = CUShort(utc.Second)
            st.Milliseconds = CUShort(utc.Millisecond)
            Try
                Return Declare_TX53_RFM340_DLL.SetSystemTime(st) <> 0
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub copycontents(ByVal destination As classdatetime)
            copyfields(destination)
        End Sub

        Public Function different(ByVal other As classdatetime) As Boolean
            Return differentfields(other)
        End Function

        Public Sub save()
            savetodatabase("datetime_")
        End Sub
    End Class

    ''' <summary>
    ''' config.maint: backups. backupscheduled 0 none, 1 daily, 2 weekly, 3 monthly.
    ''' </summary>
    Public Class classmaint
        Inherits classconfigpart
        Public Enum enumbackupdestination As Byte
            usb = 0
            ftp = 1
        End Enum

        Public backupscheduled As Byte = 0
        Public backupdestination As enumbackupdestination = enumbackupdestination.usb
        Public backuplast As Date = New Date
        Public backuplastscheduled As Date = New Date
        Public backupreminder As Date = New Date

        Public Sub copycontents(ByVal destination As classmaint)
            copyfields(destination)
        End Sub

        ''' <summary>
        ''' Writes every backup setting; the argument is taken for the callers' form and changes
        ''' nothing here.
        ''' </summary>
        Public Sub save(Optional ByVal all As Boolean = True)
            savetodatabase("maint_")
        End Sub

        ''' <summary>
        ''' True when a scheduled backup to the FTP folder is due.
        ''' </summary>
        Public Function scheduledexportrequired() As Boolean
            Return backupdestination = enumbackupdestination.ftp AndAlso scheduledue(backuplastscheduled, backupscheduled)
        End Function

        ''' <summary>
        ''' Backs up to the chosen destination now (classusbdisk.backup for USB). On success the
        ''' last backup time and the reminder are updated and saved; a failure is shown.
        ''' </summary>
        Public Function backupnow(ByRef picpopup As PictureBox) As Boolean
            Dim started As Date = Now
            Dim success As Boolean
            picpopup.Visible = True
            drawPopupPicBox(picpopup, lang.names(433) & "...", ftmenubutton)
            If backupdestination = enumbackupdestination.ftp Then
                success = backuptoftp(False, Nothing, Nothing)
            Else
                success = usbdisk.backup(False)
            End If
            picpopup.Visible = False
            If success Then
                backuplast = started
                backupreminder = nextdue(backuplast, backupscheduled)
                save(False)
            Else
                msgpopup.showdialog(lang.names(433), lang.dialogsnext(227, 1), "", 7, False, False, False, False, False, True)
            End If
            Return success
        End Function

        ''' <summary>
        ''' Copies the databases into \SDMemory\ADP600\User\Backups\yyMMdd_HHmmss (the folder the FTP
        ''' server shows and Restore from FTP lists); scheduled backups get the _autobackup suffix.
        ''' </summary>
        Public Function backuptoftp(ByVal autobackup As Boolean, ByRef picprogress As PictureBox, ByRef picboxIcon As PictureBox) As Boolean
            Dim result As Boolean = True
            Dim stamp As String = Now.ToString("yyMMdd_HHmmss")
            If autobackup Then stamp &= "_autobackup"
            Dim target As String = "\SDMemory\ADP600\User\Backups\" & stamp
            Try
                IO.Directory.CreateDirectory(target)
                For Each source As IO.FileInfo In New IO.DirectoryInfo("\SDMemory\ADP600\Databases\").GetFiles("*.*")
                    If picprogress IsNot Nothing AndAlso picboxIcon IsNot Nothing Then
                        drawprogress(picprogress, picboxIcon, lang.names(120), source.Name, "")
                    End If
                    source.CopyTo(target & "\" & source.Name, True)
                Next
            Catch ex As Exception
                result = False
            End Try
            If result Then
                syslog.add(classsyslog.types.m, "Backup completed. (\User\Backups\" & stamp & ")")
            End If
            Return result
        End Function
    End Class

    ''' <summary>
    ''' config.calib: warningfreq is the number of days after a span before Read warns (0 off).
    ''' </summary>
    Public Class classcalibconfig
        Inherits classconfigpart
        Public warningfreq As Integer = 0

        Public Sub copycontents(ByVal destination As classcalibconfig)
            copyfields(destination)
        End Sub

        Public Function different(ByVal other As classcalibconfig) As Boolean
            Return differentfields(other)
        End Function

        ''' <summary>
        ''' The argument is taken for the callers' form and changes nothing here.
        ''' </summary>
        Public Sub save(Optional ByVal all As Boolean = True)
            savetodatabase("calib_")
        End Sub
    End Class

    ''' <summary>
    ''' Options of a list (config.savedresultsopts, config.syslogopts): the export settings and the
    ''' filter, stored under name_ and name_filter_.
    ''' </summary>
    Public Class classlogoptions
        Inherits classconfigpart
        Public Enum enumfileformats
            CSV = 0
            PDF = 1
        End Enum

        Public Property name As String
        Public format As enumfileformats = enumfileformats.CSV
        ''' <summary>0 USB disk, 1 internal memory.</summary>
        Public destination As Integer = 0
        ''' <summary>0 none, 1 daily, 2 weekly, 3 monthly.</summary>
        Public scheduled As Integer = 0
        Public autoclear As Integer = 0
        Public lastexported As Date = New Date
        Public lastscheduled As Date = New Date
        Public filter As New classfilteroptions

        Public Sub New(ByVal _name As String)
            name = _name
        End Sub

        Public Sub copycontents(ByVal destination As classlogoptions)
            copyfields(destination)
            filter.copycontents(destination.filter)
        End Sub

        Public Function different(ByVal other As classlogoptions) As Boolean
            Return differentfields(other) OrElse filter.different(other.filter, True)
        End Function

        ''' <summary>
        ''' Writes the options and the filter; all also writes the last export and schedule times.
        ''' </summary>
        Public Sub save(Optional ByVal all As Boolean = False)
            Dim exported As Date = lastexported
            Dim scheduledtime As Date = lastscheduled
            SQL.DB_Open(True, CONFIGDB, CONFIGDBPASS)
            If Not all Then
                ' The stored times are kept: read them back so that savefields writes them
                ' unchanged.
                Dim times As New classlogoptions(name)
                times.loadfields(name & "_")
                lastexported = times.lastexported
                lastscheduled = times.lastscheduled
            End If
            savefields(name & "_")
            filter.savefields(name & "_filter_")
            SQL.DB_Open(False, "", "")
            lastexported = exported
            lastscheduled = scheduledtime
        End Sub

        ''' <summary>
        ''' Reads the options and the filter from the database already open.
        ''' </summary>
        Friend Sub load()
            loadfields(name & "_")
            filter.loadfields(name & "_filter_")
        End Sub

        ''' <summary>
        ''' True when a scheduled export of this list is due.
        ''' </summary>
        Public Function scheduledexportrequired() As Boolean
            Return scheduledue(lastscheduled, scheduled)
        End Function

        ''' <summary>
        ''' The export settings as one menu value: format -> destination (schedule).
        ''' </summary>
        Public Function outputstr() As String
            Dim formats() As String = {lang.values(173), lang.values(118)}
            Dim destinations() As String = {lang.values(117), lang.values(175)}
            Dim schedules() As String = {lang.values(7), lang.values(176), lang.values(177), lang.values(178)}
            Dim text As String = formats(format) & " -> " & destinations(destination)
            If scheduled > 0 Then text &= " (" & schedules(scheduled) & ")"
            Return text
        End Function

        ''' <summary>
        ''' The filter of a list. binaryoption: all, no, yes (exported and the like compare their
        ''' value - 1 with the 0/1 column). type is the bit mask of event-log types (bit 0 = type 1).
        ''' An unset date is one before 1900 (filterdate_clear gives it).
        ''' </summary>
        Public Class classfilteroptions
            Inherits classconfigpart
            Public Enum binaryoption
                all = 0
                no = 1
                yes = 2
            End Enum
            Public Enum sortorder
                oldestfirst = 0
            End Enum

            Public order As sortorder = sortorder.oldestfirst
            Public type As Long = &HFF
            Public user As String = ""
            Public batch As String = ""
            Public method As String = ""
            Public startdate As Date = New Date
            Public enddate As Date = New Date
            Public exported As binaryoption = binaryoption.all
            Public comment As binaryoption = binaryoption.all
            Public signedsubmitter As binaryoption = binaryoption.all
            Public signedreviewer As binaryoption = binaryoption.all
            Public signedapprover As binaryoption = binaryoption.all

            Public Sub copycontents(ByVal destination As classfilteroptions)
                copyfields(destination)
            End Sub

            ''' <summary>
            ''' includeorder also compares the sort order, which the options screen sets rather
            ''' than the filter screen.
            ''' </summary>
            Public Function different(ByVal other As classfilteroptions, Optional ByVal includeorder As Boolean = True) As Boolean
                If differentfields(other) = False Then Return False
                If includeorder Then Return True
                Dim sameorder As New classfilteroptions
                other.copycontents(sameorder)
                sameorder.order = order
                Return differentfields(sameorder)
            End Function

            Public Function filterdate_clear() As Date
                Return New Date
            End Function

            Public ReadOnly Property startdate_isset() As Boolean
                Get
                    Return startdate >= New Date(1900, 1, 1)
                End Get
            End Property

            Public ReadOnly Property enddate_isset() As Boolean
                Get
                    Return enddate >= New Date(1900, 1, 1)
                End Get
            End Property

            ''' <summary>
            ''' True when any part of the filter narrows the list.
            ''' </summary>
            Public ReadOnly Property isfiltered() As Boolean
                Get
                    Return user <> "" OrElse batch <> "" OrElse method <> "" OrElse startdate_isset OrElse enddate_isset OrElse _
                        exported <> binaryoption.all OrElse comment <> binaryoption.all OrElse signedsubmitter <> binaryoption.all OrElse _
                        signedreviewer <> binaryoption.all OrElse signedapprover <> binaryoption.all OrElse (type And &HFF) <> &HFF
                End Get
            End Property
        End Class
    End Class

#End Region

End Class

''' <summary>
''' Other names the code uses for config.record.mode and config.glp.loguser values.
''' </summary>
Public Class classconfigall
    Public Enum modes
        mode2 = 2
        mode3 = 3
        mode4 = 4
    End Enum
    Public Enum loguseroptions
        operatorandid = 3
    End Enum
End Class

''' <summary>
''' Other names the code uses for config.record.mode and config.record.printer values.
''' </summary>
Public Class classConfiguration
    Public Enum enummode
        none = 0
    End Enum
    Public Enum enumprinter
        none = 0
        pdf = 3
        networkprinter = 4
    End Enum
End Class

''' <summary>
''' config.record.mode as Setup > Recording names it: manual (nothing recorded), automatic (saved),
''' periodic and periodic_short (statistics and multiple print).
''' </summary>
Public Enum recordmodes
    manual = 0
    automatic = 2
    periodic = 4
    periodic_short = 5
End Enum

''' <summary>
''' config.record.mode values in which nothing is printed.
''' </summary>
Public Enum outputrecordmode
    maunal = 0
    batchmode = 2
End Enum

''' <summary>
''' config.record.printer values.
''' </summary>
Public Enum outputprinter
    noprinter = 0
    pdf = 3
    ethernet = 4
End Enum

''' <summary>
''' config.record.printer values of the two printers that need a connection opened.
''' </summary>
Public Enum enumprinters
    printerml443t = 2
    ippclasproprinter = 4
End Enum
