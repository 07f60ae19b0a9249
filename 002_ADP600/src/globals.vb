' Holds the application-wide state of the instrument software and the helpers every screen shares.
' Dialog objects such as alist, numin and alphain are single shared instances: callers set their
' fields, call showdialog and then read the outcome back. The setup routines cut the bitmap tables
' from resource sheets, and the tables must be filled before any draw helper indexes them.
' Readings go through a packed format word that calcdform builds and variabledisplay reads. The
' print routines build text with literal \r\n markers, which sendstringtoprinter converts before
' it picks USB, serial or network output. A single-client TCP port runs off two timers.
Imports System.Drawing.Drawing2D
Imports System.Net.WebRequestMethods
Imports ADP600.modpolarimeter
Imports Microsoft.WindowsCE.Forms
Imports System.Security.Cryptography
Imports System.Xml
Imports ADP600.SQL
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Data.SqlServerCe
Imports System.Text
Imports System.IO

Partial Friend Module globals

    ''' <summary>
    ''' Root folder of the program on the card. The menu icon cache that setupmenuicons builds lives
    ''' under this same root, but that routine writes the path out in full rather than using this
    ''' constant.
    ''' </summary>
    Public Const appPath As String = "\SDMemory\ADP600\"
    ''' <summary>
    ''' Folder of the live database files. backupsettings copies the files directly inside it into a
    ''' named subfolder, and backuprestoresettings lists those subfolders. Restore and delete join a
    ''' folder name straight onto this string, so the path must keep its trailing backslash.
    ''' </summary>
    Public Const dbPath = "\SDMemory\ADP600\Databases\"
    Public Const userPath = "\SDMemory\ADP600\User\"
    Public Const instrSerNoPrefix As String = "PY"
    Public Const instrSerNoPrefixOld As String = "PX"
    ' Bits of config.record.limsoutputfields: the fields the LIMS CSV/XML output and the CSV fields menu hold
    Public Enum lims As Integer
        ''' <summary>
        ''' Each member is a single bit, so fields combine with Or and are tested with And. No
        ''' member uses &amp;H1 or &amp;H200, so those two bits carry no field here.
        ''' </summary>
        model = &H2 : serialnumber = &H4 : location = &H8 : software = &H10 : lastzero = &H20 : lastspan = &H40 : vdate = &H80 : time = &H100
        batch = &H400 : user = &H800 : usertype = &H1000 : reading = &H2000 : tempsample = &H4000 : scalesitem = &H8000 : limitpassfail = &H10000
        scanreadings = &H20000 : submitter = &H40000 : reviewer = &H80000 : approver = &H100000
    End Enum
    Public Enum ms_guiText As Integer ' lang.names indices
        safer = 168 ' the RFID badge (the pairing screen's title)
    End Enum
    Public selectedlanguageinlocal As String = "english" 'Variable for language tomproary to check Server Language XML existance whether language changed progmatically
    Public Const USERFID As Boolean = True
    Public autopoweron As Boolean = False
    Public startupdate As Boolean = False

    '-------------------------03.12.2019-------32--Change---------------

    Public sbenabledtext As New SolidBrush(Color.White)
    Public sbdisabledtext As New SolidBrush(Color.DarkGray)


    ''' <summary>
    ''' Colour of ordinary screen text. measuretextheight compares pixels against this brush's ARGB
    ''' value on a white scratch bitmap. If this colour were also white, that scan could no longer
    ''' find the text.
    ''' </summary>
    Public sbtextonform As New SolidBrush(Color.Black)

    ''' <summary>
    ''' Fixed palette as red, green and blue components. COLOUR_GOOSEGREY seeds mainbackcolour just
    ''' below.
    ''' </summary>
    Public COLOUR_FLINTGREY As Color = Color.FromArgb(&H83, &H83, &H85)
    Public COLOUR_GOOSEGREY As Color = Color.FromArgb(&HB0, &HB0, &HAE)
    Public COLOUR_FLINTGREY_DOWN As Color = Color.FromArgb(&H58, &H58, &H5A)
    Public COLOUR_BLUEBUTTON As Color = Color.FromArgb(&H4D, &H45, &H88)
    Public COLOUR_GREENBUTTON As Color = Color.FromArgb(&H3F, &HBF, &H3B)
    Public COLOUR_YELLOWBUTTON As Color = Color.FromArgb(&HBF, &HAB, &H4F)
    Public COLOUR_REDBUTTON As Color = Color.FromArgb(&HBF, &H3F, &H3F)

    Public headerbackcolour As Color = Color.Black
    ''' <summary>
    ''' Background for screen areas and popups. DrawPopupMessage, drawprogress, drawPopupPicBox and
    ''' drawPopupBox all fill with it, so a change here changes every one of them.
    ''' </summary>
    Public mainbackcolour As Color = COLOUR_GOOSEGREY

    Public separatorcolor As Color = Color.Black

    Public brushwhite As New SolidBrush(Color.White)

    ''' <summary>
    ''' The user's chosen button colour. It is an index into the first dimension of bmbuttonsblank
    ''' and takes the BUTTONCOLOUR_* values. drawscrollbar, drawbuttonwithimageright and the list
    ''' items built in selectscale and selecttc all read it.
    ''' </summary>
    Public buttoncolouropt As Integer = 0
    ''' <summary>
    ''' Portrait screen size in pixels. Popups centre on half of each value. headerbitmap below is
    ''' created from these values when the module starts, so changing them later does not resize
    ''' that bitmap.
    ''' </summary>
    Public screenwidth As Integer = 480
    Public screenheight As Integer = 800
    'v2.2 branded 27.07.21
    Public Const headerheight As Integer = 78
    ''' <summary>
    ''' Off-screen bitmap for the whole header strip, with a Graphics object bound to it for the
    ''' life of the module.
    ''' </summary>
    Public headerbitmap As New Bitmap(screenwidth, headerheight)
    Public headergraphic As Graphics = Graphics.FromImage(headerbitmap)
    Public headerinfowidth As Integer
    ''' <summary>
    ''' The right-hand header panel is 130 px wide. This matches the 130 px areas that
    ''' drawHeaderTime (top 39 rows) and drawHeaderPeltierData (31 rows from y 43) fill.
    ''' </summary>
    Public headerinfobitmap As New Bitmap(130, headerheight)
    Public headerinfographic As Graphics = Graphics.FromImage(headerinfobitmap)
    Public globalheadercolour As Color = COLOUR_HEADER_DANGER
    Public globalheadericon As Integer = 0

    'v2.2 branded 27.07.21 - v1.0.32
    Public bmmenuicons(38, 10) As Bitmap

    ''' <summary>
    ''' setupmenuicons writes this string into the cache's version.dat after a rebuild. It reloads
    ''' the cached PNG files only when the stored text equals this string exactly, so changing the
    ''' string forces the icon sheet to be sliced again.
    ''' </summary>
    Public Const MENUICONS_VERSION As String = "1.0.32"

    ''' <summary>
    ''' Row numbers into bmmenuicons. Icon n is cut from the sheet at y = n × 50, so these numbers
    ''' must follow the sheet's row order. Icon 0 is never drawn, because the draw routines test for
    ''' buttonicon &gt; 0.
    ''' </summary>
    Public Const MENUICONS_NONE As Integer = 0
    Public Const MENUICONS_MAIN As Integer = 1
    Public Const MENUICONS_QUIT As Integer = 2
    Public Const MENUICONS_UP As Integer = 3
    Public Const MENUICONS_DOWN As Integer = 4
    Public Const MENUICONS_CALIB As Integer = 5
    Public Const MENUICONS_TOOLS As Integer = 6
    Public Const MENUICONS_SETUP As Integer = 7
    Public Const MENUICONS_INFO As Integer = 8
    Public Const MENUICONS_HELP As Integer = 9
    Public Const MENUICONS_PRINT As Integer = 10
    Public Const MENUICONS_CALIBGREY As Integer = 11
    Public Const MENUICONS_PADLOCK As Integer = 12
    Public Const MENUICONS_POWER As Integer = 13
    Public Const MENUICONS_HOME As Integer = 14
    Public Const MENUICONS_GREENREAD As Integer = 15
    Public Const MENUICONS_QUITREDBACK As Integer = 16
    Public Const MENUICONS_OPTOFF As Integer = 17
    Public Const MENUICONS_OPTON As Integer = 18
    Public Const MENUICONS_LEFT As Integer = 19
    Public Const MENUICONS_RIGHT As Integer = 20
    Public Const MENUICONS_PLUS As Integer = 21
    Public Const MENUICONS_MINUS As Integer = 22
    Public Const MENUICONS_REDQUIT As Integer = 23
    Public Const MENUICONS_BACKSPACE As Integer = 24
    Public Const MENUICONS_GREENTICK As Integer = 25
    Public Const MENUICONS_REDCROSS As Integer = 26
    Public Const MENUICONS_RETRY As Integer = 27
    Public Const MENUICONS_RECORDENABLED As Integer = 28
    Public Const MENUICONS_RECORDDISABLED As Integer = 29
    Public Const MENUICONS_HOMEONGREEN As Integer = 30
    Public Const MENUICONS_OPTIONONORANGE As Integer = 31
    Public Const MENUICONS_TOOLONORANGE As Integer = 32
    Public Const MENUICONS_WARNINGTRIANGLE As Integer = 33
    Public Const MENUICONS_DATA As Integer = 34
    Public Const MENUICONS_DATAGREY As Integer = 35
    Public Const MENUICONS_COMMENT As Integer = 36
    Public Const MENUICONS_SIGN As Integer = 37


    Public uiobjectsloaded As Boolean = False
    Public uiobjectsloadingprogress As String
    ''' <summary>
    ''' Blank 27×27 button images, indexed by (colour, state). setupbmbuttonsblank fills colours 0
    ''' to 7 and states 0 to 2. Colour index 8 and state index 3 stay Nothing, so the BUTTONCOLOUR_*
    ''' and BUTTON_* constants are the only valid indices.
    ''' </summary>
    Public bmbuttonsblank(8, 3) As Bitmap
    Public Const MENUICONS_BACK_DISABLED As Integer = 0
    Public Const MENUICONS_BACK_UP As Integer = 1
    Public Const MENUICONS_BACK_DOWN As Integer = 2
    Public Const MENUICONS_BACK_BACK As Integer = 3
    Public Const MENUICONS_BACK_RED As Integer = 4
    Public Const MENUICONS_BACK_ORANGE As Integer = 5
    Public Const MENUICONS_BACK_GREEN As Integer = 6
    Public Const MENUICONS_BACK_BLUE As Integer = 7
    Public Const MENUICONS_BACK_PURPLE As Integer = 8
    Public Const MENUICONS_BACK_BROWN As Integer = 9

    ''' <summary>
    ''' Colour row of bmbuttonsblank. Colour n comes from the blank-button sheet at y = n × 27.
    ''' </summary>
    Public Const BUTTONCOLOUR_GREY As Integer = 0
    Public Const BUTTONCOLOUR_BLUE As Integer = 1
    Public Const BUTTONCOLOUR_GREEN As Integer = 2
    Public Const BUTTONCOLOUR_ORANGE As Integer = 3
    Public Const BUTTONCOLOUR_RED As Integer = 4
    Public Const BUTTONCOLOUR_WHITE As Integer = 5
    Public Const BUTTONCOLOUR_PURPLE As Integer = 6
    Public Const BUTTONCOLOUR_BROWN As Integer = 7
    ''' <summary>
    ''' State column shared by bmbuttonsblank and bmmenuicons. State n comes from x = n × 27 on the
    ''' blank-button sheet and from x = n × 50 on the icon sheet.
    ''' </summary>
    Public Const BUTTON_DISABLED As Integer = 0
    Public Const BUTTON_UP As Integer = 1
    Public Const BUTTON_DOWN As Integer = 2
    Public showcursor As Boolean = False

    ''' <summary>
    ''' The last batch number entered. collecttraceabilitydetails and getBatchData start their
    ''' prompt from it and store the accepted number back. Dated batches wrap to 0 after 9999 and
    ''' plain numeric batches after 32000.
    ''' </summary>
    Public lastbatch As Integer = 0

    Public stdwestfontface As String = "Tahoma"
    Public stdwestnarrowfontface As String = "Arial Narrow"
    Public stdchinfontface As String = "MS Hei"
    Public stdchinnarrowfontface As String = "MS Hei"
    Public stdkorefontface As String = "Malgun Gothic"
    Public stdkorenarrowfontface As String = "Malgun Gothic"
    ''' <summary>
    ''' The active face pair. It starts as the western faces; the other pairs above are held as
    ''' alternatives.
    ''' </summary>
    Public stdfontface As String = stdwestfontface
    Public stdnarrowfontface As String = stdwestnarrowfontface
    Public stdfontsize As Integer = 16
    ''' <summary>
    ''' These shared fonts are Nothing until they are assigned. The draw helpers that measure or
    ''' draw with them (ftmenubutton, ftmenuvalue, ftsmallnarrowfont, ftmenuwesternvalue) can only
    ''' run after that.
    ''' </summary>
    Public ftmenubutton, ftmenuvalue, ftsmallnarrowfont, ftsmallfontnotbold As Font
    Public ftboldarial, ftregulararial, ftmenuwesternbutton, ftmenuwesternvalue As Font

    ''' <summary>
    ''' Large seven-segment glyphs, indexed by (glyph, style). Glyphs 0 to 11 come first and the
    ''' point is at index 12. init7segbitmaps fills styles 0 to 3, leaving glyph 13 and style 4
    ''' empty.
    ''' </summary>
    Public bm7seglarge(13, 4) As Bitmap


    Public Const BM7SEGLARGE_BLACKONWHITE As Integer = 0
    Public Const BM7SEGLARGE_WHITEONGREEN As Integer = 1
    Public Const BM7SEGLARGE_WHITEONORANGE As Integer = 2
    Public Const BM7SEGLARGE_WHITEONRED As Integer = 3

    ''' <summary>
    ''' Small seven-segment glyphs, laid out the same way. Styles 0 to 7 match the BM7SEGSMALL_*
    ''' constants, and glyph 13 and style 8 stay empty.
    ''' </summary>
    Public bm7segsmall(13, 8) As Bitmap
    Public Const BM7SEGSMALL_BLACKONWHITE As Integer = 0
    Public Const BM7SEGSMALL_WHITEONGREEN As Integer = 1
    Public Const BM7SEGSMALL_WHITEONORANGE As Integer = 2
    Public Const BM7SEGSMALL_WHITEONREF As Integer = 3
    Public Const BM7SEGSMALL_WHITEONBLACK As Integer = 4
    Public Const BM7SEGSMALL_GREENONWHITE As Integer = 5
    Public Const BM7SEGSMALL_ORANGEONWHITE As Integer = 6
    Public Const BM7SEGSMALL_REDONWHITE As Integer = 7

    ''' <summary>
    ''' Animation frames of 85×85 pixels, cut from horizontal strips by init7segbitmaps. Each of the
    ''' three spinners gets frames 0 to 17, so index 18 stays empty. The progress strip gets frames
    ''' 0 to 19, the range that searchprogressframe returns.
    ''' </summary>
    Public bmspinnerblank(18), bmspinnersearching(18), bmspinnerhourglass(18) As Bitmap
    Public bmspinnerprogress(20) As Bitmap
    Public bmcomqwertyup(18, 2), bmcomqwertydown(18, 2) As Bitmap
    Public bmsoftkeysup(4), bmsoftkeysdown(4) As Bitmap

    Public menus As New classmenu
    Public Const MENUSETUP_TITLES As Byte = 0
    Public Const MENUSETUP_NOOFITEMS As Byte = 1
    Public Const MENUSETUP_ITEMS As Byte = 2
    Public Const MENUSETUP_FLAGS As Byte = 12
    Public Const MENU_FLAGS_NONE As Integer = 0
    ''' <summary>
    ''' Menu item flags are single bits (1, 2, 4) that combine with Or.
    ''' </summary>
    Public Const MENU_FLAGS_VALUE As Integer = 1
    Public Const MENU_FLAGS_QUICKSEL As Integer = 2
    Public Const MENU_FLAGS_DISABLED As Integer = 4
    Public Const MENU_BUTTONID_QUIT As Integer = -1
    Public Const MENU_BUTTONID_HOME As Integer = -2
    Public Const MENU_BUTTONID_UP As Integer = -3
    Public Const MENU_BUTTONID_DOWN As Integer = -4
    Public Const MENU_BUTTONID_SCROLL As Integer = -5
    Public Const MENU_BUTTONID_DISABLED As Integer = 99
    Public alist As New classalist

    Public Const LIST_ACTION_NONE As Integer = 0
    Public Const LIST_ACTION_QUIT As Integer = 1
    Public Const LIST_ACTION_SELECTED As Integer = 2
    Public Const LIST_ACTION_HELD As Integer = 3
    Public Const LIST_ACTION_QUITHELD As Integer = 4

    Public Const MAXSCALES As Integer = 100
    Public Const MAXTCS As Integer = 100
    Public Const MAXLIMITS As Integer = 2
    Public Const MAXUSERS As Integer = 200
    Public Const MAXUSERTYPES As Integer = 50
    ''' <summary>
    ''' The shared objects below are single instances used by every screen. Dialogs such as numin,
    ''' alphain, alist and ipaddressin keep their settings in fields between uses. For that reason
    ''' each caller sets title, caption, limits and text before showdialog, then reads action and
    ''' value from the same object.
    ''' </summary>
    Public instrument As New classinstrument
    Public software As New classsoftware
    Public methods As New classmethods
    ''' <summary>
    ''' The method being edited. selectscale, selecttc, selectsettemp, selectfilter and selectscans
    ''' all read and write this object directly instead of taking a parameter, so it must point at
    ''' the right method before any of them is called.
    ''' </summary>
    Public methodtoedit As New classmethods.classmethod
    Public filtertoedit As modpolarimeter.classDigiFilters.classDigiFilter
    Public scales As New classscales
    Public tcs As New classtcs
    Public numin As New classnumin
    Public datetimein As New classdatetimein
    Public alphain As New classalphain
    Public msgpopup As New classmsgpopup
    Public config As New classconfig
    Public lang As New structlang
    Public users As New classusers
    Public syslog As New classsyslog
    Public lastloggederror As New classsyslog
    Public ipaddressin As New classipaddressin

    Public usagetimers As New stats.classUsageTimers
    Public statsreadings As New stats.classStatsReading
    Public maintenance As New classMaintenance
    Public userauthenticator As New classUserAuthenticator

    Public Const TAB As Integer = 9
    Public Const EOT As Integer = 4

    Public Const OFF As Byte = 0
    Public Const ON_ As Byte = 1
    Public Const DBLQUOTE As String = """"
    ''' <summary>
    ''' User levels and user types share the same numbers, 0 to 4.
    ''' </summary>
    Public Const USER_NOTLOGGEDIN As Byte = 0
    Public Const USER_ENGINEER As Byte = 1
    Public Const USER_ADMIN As Byte = 2
    Public Const USER_CALIB As Byte = 3
    Public Const USER_OPERATOR As Byte = 4
    Public Const USERTYPE_NORIGHTS As Byte = 0
    Public Const USERTYPE_ENGINEER As Byte = 1
    Public Const USERTYPE_ADMIN As Byte = 2
    Public Const USERTYPE_CALIB As Byte = 3
    Public Const USERTYPE_OPERATOR As Byte = 4
    Public Const METHOD_NORMAL As Byte = 0
    Public Const METHOD_SPAN As Byte = 1
    Public Const METHOD_USERS As Byte = 2
    Public Const STABNONE As Byte = 0
    Public Const STABDELAY As Byte = 1
    Public Const STABREPEAT As Byte = 2
    Public Const STABSMART As Byte = 3


    Public Const PRINTERMODE_NONE As Byte = 0
    Public Const PRINTERMODE_PRINT As Byte = 1
    Public Const PRINTERMODE_SAVE As Byte = 2
    Public Const PRINTERMODE_SAVEPRT As Byte = 3
    Public Const PRINTERMODE_STATS As Byte = 4
    Public Const PRINTERMODE_MULTIPRINT As Byte = 5
    Public Const PRINTSERIAL1NONE As Byte = 0
    Public Const PRINTSERIAL124 As Byte = 1
    Public Const PRINTSERIAL1CSV As Byte = 2
    Public Const PRINTPARALLELNONE As Byte = 0
    Public Const PRINTPARALLEL24 As Byte = 1


    'GLOBAL VARIABLES FOR THE TCP RFM SERVER PORT
    Public tcpserver As TcpListener
    ''' <summary>
    ''' Accept poll for the TCP port. TCPServerStart sets it to 500 ms and enables it. On each tick
    ''' it accepts one waiting client if none is held.
    ''' </summary>
    Public WithEvents tcpservertimercheckconnection As New System.Windows.Forms.Timer()
    ''' <summary>
    ''' The one accepted client and its stream. Both are Nothing while no client is connected, and
    ''' the timeout tick returns them to Nothing. TCPDataAvailable checks the stream for Nothing
    ''' before using it.
    ''' </summary>
    Public mytcpclient As TcpClient
    Public mytcpstream As NetworkStream
    ''' <summary>
    ''' While this is True, each TCP read or write restarts the 10 s timeout timer, so a client is
    ''' dropped 10 s after its last activity. The timer is not running before the first read or
    ''' write. Set this to False to leave connections open however long they are idle.
    ''' </summary>
    Public tcpservertimertimeoutenabled As Boolean = True
    Public WithEvents tcpservertimertimeout As New System.Windows.Forms.Timer()
    Public pclseta4() As Byte = {&H1B, &H26, &H6C, &H32, &H36, &H41}


    ''' <summary>
    ''' Connection for printer setting 4. sendstringtoprinter writes to it only while the client
    ''' reports connected and the stream can write.
    ''' </summary>
    Public NetworkPrintedStream As NetworkStream
    Public NetworkPrinterPort As TcpClient

    Public process_remotedisp As System.Diagnostics.Process
    Public Const PORTCOMMAND_TCP As String = "TCP"
    Public Const PORTCOMMAND_USB As String = "USB"

    'GLOBAL  VARIABLES FOR TCP/IP DOMINO
    Public rfmtcpclient As New TcpClient()

    ''' <summary>
    ''' Reads the value column of the row whose lookup column equals dbitem and converts it to the
    ''' runtime type of value. The caller must therefore pass a value that already holds the wanted
    ''' type; a Nothing value falls to the final Else and goes through CInt. When Get_Text_Generic
    ''' returns 0, a row holding defaultvalue is added and that default is converted instead. The
    ''' function returns 0 after a failed conversion.
    ''' </summary>
    Public Function Load_Config_Item(ByVal table As String, ByVal dbitem As String, ByRef value As Object, ByRef defaultvalue As String) As Integer
        Dim result As Integer
        Dim temp As String = ""
        ' Single quotes in the name are doubled so the name can sit inside the quoted SQL literals
        ' built below.
        Dim safeitem As String = Replace(dbitem, "'", "''")
        result = Get_Text_Generic("value", table, "lookup='" & safeitem & "'", temp)
        If result = 0 Then
            ' Text-like types need a quoted SQL literal, while numeric and Boolean defaults are
            ' inserted bare. defaultvalue is ByRef, so the caller's string is changed too. For
            ' example, abc becomes 'abc' and an empty default becomes ''.
            If TypeOf value Is String Or TypeOf value Is DateTime Or TypeOf value Is TimeSpan Or TypeOf value Is IPAddress Then
                If defaultvalue = "" Then
                    defaultvalue = "''"
                Else
                    If defaultvalue.First <> "'" Then
                        defaultvalue = "'" & defaultvalue
                    End If
                    If defaultvalue.Last <> "'" Then
                        defaultvalue = defaultvalue & "'"
                    End If
                End If
            End If
            result = Add_To_Table(table, "lookup,value", "'" & safeitem & "'," & defaultvalue)
            ' temp takes the default with one pair of surrounding quotes removed, so the
            ' conversion below sees the raw text. For example, 'abc' becomes abc, while a bare 12
            ' stays 12.
            temp = defaultvalue
            If temp.First = "'" And temp.Last = "'" Then
                temp = temp.Substring(1)
                temp = temp.Substring(0, temp.Length - 1)
            End If
        End If
        ' The target type is picked from the runtime type of value. Each numeric type uses its own
        ' conversion: Int64 to CLng, Int32 to CInt, Byte to CByte, and so on. Any type not listed
        ' is converted with CInt.
        Try
            If TypeOf (value) Is String Then
                value = temp
            ElseIf TypeOf (value) Is Int64 Then
                value = CLng(temp)
            ElseIf TypeOf (value) Is Int32 Then
                value = CInt(temp)
            ElseIf TypeOf (value) Is Byte Then
                value = CByte(temp)
            ElseIf TypeOf (value) Is Single Then
                value = CSng(temp)
            ElseIf TypeOf (value) Is Double Then
                value = CDbl(temp)
            ElseIf TypeOf (value) Is IPAddress Then
                ' The text is split on full stops and the first four parts become the address
                ' bytes. Fewer than four parts, or a part outside 0 to 255, throws and is caught
                ' below.
                Dim ipparts() As String = temp.Split("."c)
                Dim ipbyte(3) As Byte
                Dim item As Integer
                For item = 0 To 3
                    ipbyte(item) = Convert.ToByte(ipparts(item))
                Next
                value = New System.Net.IPAddress(ipbyte)
            ElseIf TypeOf (value) Is DateTime Then
                value = DateTime.Parse(temp)
            ElseIf TypeOf (value) Is TimeSpan Then
                value = TimeSpan.Parse(temp)
            ElseIf TypeOf (value) Is Boolean Then
                ' Booleans are stored as integers: "0" gives False and any other number gives
                ' True.
                value = Convert.ToBoolean(CInt(temp))
            Else
                value = CInt(temp)
            End If
        Catch ex As Exception
            ' A failed conversion sets the result to 0 and leaves value holding whatever the
            ' caller passed in.
            result = 0
        End Try
        Return result
    End Function

    ''' <summary>
    ''' A single pass adds up the values and their squares. The first element seeds min and max
    ''' through the item = 0 test, so for a non-empty array the incoming min and max are ignored.
    ''' Example: {1, 2, 3} gives total 6, sum of squares 14, mean 2 and spread 2. stddev is sqrt((3
    ''' × 14 − 36) / (3 × 2)) = 1, the sample deviation with n − 1.
    ''' </summary>
    Public Sub calcStatistics(ByVal source() As Double, ByRef mean As Double, ByRef min As Double, ByRef max As Double, ByRef spread As Double, ByRef stddev As Double)
        Dim total As Double = 0
        Dim totalsq As Double = 0
        Dim item As Integer = 0
        For item = 0 To source.Length - 1
            total += source(item)
            totalsq += source(item) ^ 2
            If item = 0 Or source(item) > max Then
                max = source(item)
            End If
            If item = 0 Or source(item) < min Then
                min = source(item)
            End If
        Next
        ' An empty array gives a mean of 0/0 (NaN) and leaves min, max and stddev unchanged. A
        ' single element gives spread 0 and does not write stddev.
        mean = total / source.Length
        spread = max - min
        If source.Length > 1 Then
            ' When all values are equal, the one-pass formula can come out slightly below zero
            ' through rounding. Sqrt then returns NaN, which is replaced by 0.
            stddev = Math.Sqrt((source.Length * totalsq - total ^ 2) / (source.Length * (source.Length - 1)))
            If Double.IsNaN(stddev) Then
                stddev = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Renumbers the days so the week starts with Monday as 0. Sunday falls to Case Else and gets
    ''' 6.
    ''' </summary>
    Public Function DayOfWeekUK(ByVal dayoftheweek As DayOfWeek) As Integer
        Select Case dayoftheweek
            Case DayOfWeek.Monday
                Return 0
            Case DayOfWeek.Tuesday
                Return 1
            Case DayOfWeek.Wednesday
                Return 2
            Case DayOfWeek.Thursday
                Return 3
            Case DayOfWeek.Friday
                Return 4
            Case DayOfWeek.Saturday
                Return 5
            Case Else
                Return 6
        End Select
    End Function

    ''' <summary>
    ''' Draws one row of a version table. The caption goes at x 24 and the code number at x 225; an
    ''' optional version follows 10 px after the measured end of the code number. The caption is cut
    ''' with an ellipsis to screenwidth − 265 (215 px at 480 wide) so it stops short of the 225
    ''' column. The code number is cut to screenwidth − 233 (247 px).
    ''' </summary>
    Public Sub drawVersionData(ByVal g As Graphics, ByVal y As Integer, ByVal caption As String, ByVal codeno As String, Optional ByVal version As String = "")
        Dim fact As Font = ftmenuvalue
        Dim fasm As Font = ftmenubutton
        Dim fver As Font = Nothing
        trimstring(g, fact, caption, "...", screenwidth - 24 - 225 - 16)
        trimstring(g, fasm, codeno, "...", screenwidth - 225 - 8)
        g.DrawString(caption, fact, stdbrushblack, 24, y)
        g.DrawString(codeno, fasm, stdbrushblack, 225, y)
        If version <> "" Then
            Dim szasm As SizeF = g.MeasureString(codeno, fasm)
            g.DrawString(version, fact, stdbrushblack, 225 + szasm.Width + 10, y)
        End If
    End Sub

    ''' <summary>
    ''' Paints a fresh bitmap the size of picprogress: background, border, the icon image moved 4 px
    ''' left and 7 px down, and text from x 70. Without progress text the title and caption sit at y
    ''' 17 and y 44. With progress text all three lines move up, to 9, 32 and 54, so they fit.
    ''' picboxIcon must hold an image.
    ''' </summary>
    Public Sub drawprogress(ByRef picprogress As PictureBox, ByRef picboxIcon As PictureBox, ByVal title As String, ByVal caption As String, Optional ByVal progress As String = "")
        Dim bm As New Bitmap(picprogress.Width, picprogress.Height)
        Dim g As Graphics = Graphics.FromImage(bm)
        g.FillRectangle(New SolidBrush(mainbackcolour), 0, 0, picprogress.Width, picprogress.Height)
        g.DrawImage(picboxIcon.Image, 0 - 4, 0 + 7)
        g.DrawRectangle(New Pen(sbtextonform.Color), 0, 0, picprogress.Width - 1, picprogress.Height - 1)
        If progress = "" Then
            g.DrawString(title, ftmenubutton, New SolidBrush(Color.Black), 40 + 30, 0 + 17)
            g.DrawString(caption, ftmenuvalue, New SolidBrush(Color.Black), 40 + 30, 0 + 44)
        Else
            g.DrawString(title, ftmenubutton, New SolidBrush(Color.Black), 40 + 30, 0 + 9)
            g.DrawString(caption, ftmenuvalue, New SolidBrush(Color.Black), 40 + 30, 0 + 32)
            g.DrawString(progress, ftmenuvalue, New SolidBrush(Color.Black), 40 + 30, 0 + 54)
        End If
        picprogress.Image = bm
        picprogress.Refresh()
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Builds one line for a 24-column printer, with the parameter indented by parameterpos and the
    ''' value starting at valuepos. If the parameter would run past column 24 or past valuepos, or
    ''' the value would end past column 24, the value moves to the next line instead. There it is
    ''' right-aligned to column 24. Example: ("Type:", "abc", 0, 10) gives Type:, five spaces, then
    ''' abc and the line-end marker.
    ''' </summary>
    Public Function format24coldata(ByVal parameter As String, ByVal value As String, ByVal parameterpos As Integer, ByVal valuepos As Integer) As String
        Dim tempoutstring As String = "", nobreak As Boolean, toolong As Boolean = False
        tempoutstring = New String(" "c, parameterpos)
        If parameter.Length + parameterpos > 24 Then
            parameter = parameter.Substring(0, 24)
            toolong = True
        End If
        If (Not toolong) AndAlso (parameterpos + parameter.Length > valuepos) Then
            toolong = True
        End If
        If (Not toolong) AndAlso (valuepos + value.Length > 24) Then
            toolong = True
        End If
        tempoutstring &= parameter
        If toolong Then
            ' "\r\n" in VB is four ordinary characters, not a line break. sendstringtoprinter
            ' turns the \r and \n pairs into CR and LF when the line is printed.
            tempoutstring &= "\r\n"
            If value.Length > 24 Then
                nobreak = True
                Do While nobreak
                    tempoutstring &= value.Substring(0, 21) & "...\r\n"
                    value = value.Substring(21)
                    If value.Length <= 24 Then
                        tempoutstring &= value
                        nobreak = False
                    End If
                Loop
                value = ""
            Else
                ' A value of up to 24 characters is right-aligned by padding it with 24 − its
                ' length spaces.
                tempoutstring &= New String(" "c, 24 - value.Length)
            End If
        Else
            ' Pads from the end of the parameter up to valuepos. The checks above ensure
            ' parameterpos + parameter length is at most valuepos, so the count is never negative.
            tempoutstring &= New String(" "c, valuepos - tempoutstring.Length)
        End If
        tempoutstring &= value
        tempoutstring &= "\r\n"
        Return tempoutstring
    End Function

    ''' <summary>
    ''' Loop of list dialogs over the subfolders of dbPath, each one a saved copy of the settings,
    ''' followed by a final "Create new..." entry. Choosing the last entry asks for a name and
    ''' copies the database files into a new folder. Choosing a folder offers restore or delete,
    ''' each after a Yes/No question. The loop ends when the list dialog reports quit. A restore
    ''' forces that quit and then shows a restart notice.
    ''' </summary>
    Public Sub backuprestoresettings()
        Dim basepath As New IO.DirectoryInfo(dbPath)
        Dim directory As IO.DirectoryInfo
        Dim listitems() As String

        Dim item As Integer = 0
        Dim restoredbackup As Boolean = False

        Do
            Dim subdirectories As IO.DirectoryInfo() = basepath.GetDirectories()
            Dim newlistitems As String = ""

            For Each directory In subdirectories
                newlistitems &= directory.Name & vbTab
            Next
            newlistitems &= "Create new..."

            ' The names are joined with tabs and split back, so entry i is subfolder i and the
            ' last entry is always "Create new...". Example: two backups give three entries, and
            ' index 2 means create.
            listitems = newlistitems.Split(vbTab)
            item = 0
            alist.autolistfromarray(item, "Backup / Restore Settings", listitems, False, False, False)
            If alist.action = classalist.actionresult.selected Then
                If item = listitems.Count - 1 Then
                    Dim fileInfo As IO.FileInfo() = basepath.GetFiles("*.*")
                    newlistitems = ""
                    alphain.title = "Backup Name"
                    alphain.caption = "Name:"
                    ' The default name is the current time as yyMMdd-HHmmss, which is 13
                    ' characters, within the 15-character limit, and lowercase.
                    alphain.text = Now.ToString("yyMMdd-HHmmss")
                    alphain.maxtextlen = 15
                    alphain.lcase = True
                    alphain.allowcase = False
                    alphain.showdialog()
                    If alphain.action = classalphain.alphainaction.enter Then
                        Dim tempdir As New IO.DirectoryInfo(basepath.FullName & alphain.text)
                        If tempdir.Exists = False Then
                            backupsettings(alphain.text)
                        Else
                            msgpopup.showdialog(lang.dialogs(9), "Backup already exists with this name.", "", 7, False, False, False, False, False, True)
                        End If
                    End If
                Else
                    Dim selectedaction As Integer = 0
                    Dim selecteditem As classalist.classitem = CType(alist.items(alist.curpos), classalist.classitem)
                    Dim selecteddirname As String = selecteditem.value
                    Dim actions() As String = {"Restore from", "Delete backup"}
                    ' The second list holds two actions: index 0 restores from the folder and
                    ' index 1 deletes it. The chosen wording, lowercased, is reused in the
                    ' confirmation question.
                    alist.autolistfromarray(selectedaction, selecteddirname, actions, False, False, False)
                    If alist.action = classalist.actionresult.selected Then
                        If msgpopup.showdialog(lang.dialogs(9), "Are you sure you want to " & actions(selectedaction).ToLower & " " & selecteddirname & "?", "Yes,No", 7, False, False, False, False, False, True) = 1 Then
                            If selectedaction = 0 Then
                                ' Restore first deletes every live database file except
                                ' language.sdf. It then copies the folder's files in, again
                                ' skipping language.sdf, so the installed language database
                                ' survives. Deleting first also frees each target name, because
                                ' CopyTo without overwrite fails on an existing file.
                                Dim todelete As IO.FileInfo() = basepath.GetFiles("*.*")
                                For Each fi As IO.FileInfo In todelete
                                    If fi.Name.ToLower <> "language.sdf" Then
                                        fi.Delete()
                                    End If
                                Next
                                Dim dbdir As New IO.DirectoryInfo(dbPath & listitems(item) & "\")
                                Dim fiindbs As IO.FileInfo() = dbdir.GetFiles
                                For Each fi As IO.FileInfo In fiindbs
                                    If fi.Name.ToLower <> "language.sdf" Then
                                        fi.CopyTo(basepath.FullName & "\" & fi.Name)
                                    End If
                                Next
                                ' Setting quit here ends the outer loop right after a restore. The
                                ' restart message below is shown because restoredbackup is set.
                                alist.action = classalist.actionresult.quit
                                restoredbackup = True
                            Else
                                ' The folder's files are deleted before the folder itself, because
                                ' DirectoryInfo.Delete without recursion only removes an empty
                                ' folder.
                                Dim tobedeleted As New IO.DirectoryInfo(dbPath & selecteddirname)
                                Dim filestobedeleted As IO.FileInfo() = tobedeleted.GetFiles("*.*")
                                For Each fitobedeleted As IO.FileInfo In filestobedeleted
                                    fitobedeleted.Delete()
                                Next
                                tobedeleted.Delete()
                                syslog.add(classsyslog.types.information, "Memory restoration deleted. (" & selecteddirname & ")")
                            End If
                        End If
                    Else
                        ' Backing out of the action list clears the action, so the outer loop does
                        ' not take it for quit and shows the folder list again.
                        alist.action = classalist.actionresult.none
                    End If

                End If
            End If

        Loop While Not alist.action = classalist.actionresult.quit
        If restoredbackup Then
            Call msgpopup.showdialog(lang.dialogs(9), "Settings restored.  Please restart instrument by unplugging and reconnecting the instrument to the power supply.", "", 3, False, False, False, False, False, True)
        End If
    End Sub

    ''' <summary>
    ''' Copies each file lying directly in dbPath into a new subfolder named backupname. Only files
    ''' are copied, so earlier backup folders are not nested inside the new one. The caller checks
    ''' that the name is not already taken; if it were, CopyTo would fail on the first file that
    ''' already exists.
    ''' </summary>
    Public Sub backupsettings(ByVal backupname As String)
        Dim basepath As New IO.DirectoryInfo(dbPath)
        Dim fileInfo As IO.FileInfo() = basepath.GetFiles("*.*")

        basepath.CreateSubdirectory(backupname)

        For Each fi As IO.FileInfo In fileInfo
            fi.CopyTo(basepath.FullName & backupname & "\" & fi.Name)
        Next
    End Sub

    ''' <summary>
    ''' Replaces every degree sign with the text "&amp;#xb0;". The loop ends because the replacement
    ''' contains no degree sign.
    ''' </summary>
    Public Function FormatForXML(ByVal indata As String) As String
        Dim datapart2, datapart1 As String

        Do While indata.IndexOf("°") >= 0
            datapart1 = indata.Substring(0, indata.IndexOf("°"))
            datapart2 = indata.Substring(indata.IndexOf("°") + 1)
            indata = datapart1 & "&#xb0;" & datapart2
        Loop
        Return indata
    End Function

    ''' <summary>
    ''' Lets the user pick a printer setting from a list. Choosing setting 4 also asks for the
    ''' network printer's IP address. If the address dialog is cancelled, the setting held on entry
    ''' is restored and the list is shown again. The loop ends after a non-network choice, a quit,
    ''' or a confirmed address.
    ''' </summary>
    Public Sub selectprinter(ByRef printersetting As Byte, ByRef printeripaddress As System.Net.IPAddress, ByVal alisttitle As String)
        Dim previoussetting As Byte = printersetting
        Dim tempcontinue As Boolean
        Do
            tempcontinue = True
            alist.autolist(printersetting, alisttitle, 115, 5)
            If alist.action = classalist.actionresult.selected And printersetting = 4 Then
                ipaddressin.address = printeripaddress
                ipaddressin.title = lang.names(229)
                ipaddressin.caption = lang.names(226) & ":"
                ipaddressin.showdialog()
                If ipaddressin.action = classipaddressin.ipaddressinaction.enter Then
                    printeripaddress = ipaddressin.address
                    tempcontinue = True
                Else
                    printersetting = previoussetting
                    tempcontinue = False
                End If
            End If
        Loop Until tempcontinue
    End Sub

    ''' <summary>
    ''' Draws the per-scan table of a result. A header row comes from three language strings, the
    ''' first and third with their last character dropped. Below it, one row per source reading is
    ''' drawn, 28 px apart, starting 32 px below ypos. Rows 0 to 4 fill the left block at x 16. Row
    ''' 5 onward goes into a right block at x 244, with yoffset −140 (5 × 28) bringing it back up to
    ''' the first row's height.
    ''' </summary>
    Public Sub drawsourcedata(ByRef g As Graphics, ByRef resultdata As classresult, ByVal ypos As Integer)
        Dim pen As Pen
        Dim resultitem As Integer
        Dim item As Integer
        Dim limit As Integer
        Dim tempstr As String = ""
        g.DrawString(lang.names(89).Substring(0, lang.names(89).Length - 1), ftmenuvalue, sbtextonform, 16, ypos)
        tempstr = lang.names(17)
        trimstring(g, ftmenuvalue, tempstr, "...", 77)
        g.DrawString(tempstr, ftmenuvalue, sbtextonform, 99, ypos)
        tempstr = lang.names(91).Substring(0, lang.names(91).Length - 1)
        trimstring(g, ftmenuvalue, tempstr, "...", 50)
        g.DrawString(tempstr, ftmenuvalue, sbtextonform, 186, ypos)
        pen = New Pen(Color.Black)
        g.DrawLine(pen, 16, ypos + 30, 236, ypos + 30)
        ' With six or more scans the left block shows five rows and the right block repeats the
        ' header. item becomes scans − 5, which sets the length of the right block's dividers.
        ' Example: 8 scans give limit 5 and item 3, so the left dividers run 32 + 140 px and the
        ' right ones 32 + 84 px.
        If resultdata.method.scans < 6 Then
            limit = resultdata.method.scans
            item = 0
        Else
            limit = 5
            item = resultdata.method.scans - 5
            g.DrawString(lang.names(89).Substring(0, lang.names(89).Length - 1), ftmenuvalue, sbtextonform, 244, ypos)
            tempstr = lang.names(17)
            trimstring(g, ftmenuvalue, tempstr, "...", 77)
            g.DrawString(tempstr, ftmenuvalue, sbtextonform, 327, ypos)
            tempstr = lang.names(91).Substring(0, lang.names(91).Length - 1)
            trimstring(g, ftmenuvalue, tempstr, "...", 50)
            g.DrawString(tempstr, ftmenuvalue, sbtextonform, 414, ypos)
            g.DrawLine(pen, 244, ypos + 30, 464, ypos + 30)
            g.DrawLine(pen, 319, ypos, 319, ypos + 32 + 28 * item)
            g.DrawLine(pen, 406, ypos, 406, ypos + 32 + 28 * item)
        End If
        g.DrawLine(pen, 91, ypos, 91, ypos + 32 + 28 * limit)
        g.DrawLine(pen, 178, ypos, 178, ypos + 32 + 28 * limit)
        Dim xoffset As Single, yoffset As Single = 0
        For resultitem = 0 To resultdata.source.Count - 1
            If resultitem < 5 Then
                xoffset = 16
            Else
                xoffset = 244
                yoffset = -140
            End If
            g.DrawString(resultdata.source(resultitem).time, ftmenuwesternvalue, sbtextonform, 0 + xoffset, ypos + 32 + 28 * resultitem + yoffset)
            variabledisplay(resultdata.source(resultitem).reading, resultdata.source(resultitem).numformat, tempstr)
            Dim readingfont As Font = ftmenuwesternvalue
            Dim readingwidth As Single = g.MeasureString(tempstr.TrimEnd(), ftmenuwesternvalue).Width
            ' A reading wider than 78 px is drawn in a font one size smaller, so it stays clear of
            ' the temperature column that starts at x 170 + xoffset.
            If readingwidth > 78 Then
                readingfont = CreateFont("Tahoma", stdfontsize - 1, LogFontWeight.Normal, LogFontQuality.ClearType)
            End If
            g.DrawString(tempstr, readingfont, sbtextonform, 82 + xoffset, ypos + 32 + 28 * resultitem + yoffset)
            g.DrawString(resultdata.source(resultitem).temp(0).ToString(resultdata.method.resoltempstring), ftmenuwesternvalue, sbtextonform, 170 + xoffset, ypos + 32 + 28 * resultitem + yoffset)
        Next
    End Sub

    ''' <summary>
    ''' Accepts at most one client. A new connection that arrives while mytcpclient is held stays
    ''' queued in the listener until the timeout tick releases the current client.
    ''' </summary>
    Public Sub tcpservertimercheckconnection_Tick() Handles tcpservertimercheckconnection.Tick
        If tcpserver.Pending _
            And IsNothing(mytcpclient) Then
            ' accept the tcp connection
            mytcpclient = tcpserver.AcceptTcpClient()
            mytcpstream = mytcpclient.GetStream
        End If
    End Sub

    ''' <summary>
    ''' Fires 10 s after the last restart by a read or write. It closes the stream and the client
    ''' and sets both to Nothing, so the accept tick can take the next waiting connection. It then
    ''' turns itself off until the next read or write enables it again.
    ''' </summary>
    Private Sub tcpservertimertimeout_Tick() Handles tcpservertimertimeout.Tick
        If mytcpclient IsNot Nothing Then
            mytcpstream.Close()
            mytcpstream = Nothing
            mytcpclient.Close()
            mytcpclient = Nothing
        End If
        tcpservertimertimeout.Enabled = False
    End Sub

    Public Function stringarrayiptoipaddress(ByVal stringipaddress() As String) As System.Net.IPAddress
        If stringipaddress(0) <> "" Then
            Dim ipparts() As String = stringipaddress(0).Split("."c)
            Dim ipbyte(3) As Byte
            Dim item As Integer
            For item = 0 To UBound(ipparts, 1)
                ipbyte(item) = CByte(ipparts(item))
            Next
            Return New System.Net.IPAddress(ipbyte)
        Else
            Return New System.Net.IPAddress(0L)
        End If
    End Function

    ''' <summary>
    ''' Same conversion as stringarrayiptoipaddress, for a single string.
    ''' </summary>
    Public Function stringiptoipaddress(ByVal stringipaddress As String) As System.Net.IPAddress
        If stringipaddress <> "" Then
            Dim ipparts() As String = stringipaddress.Split("."c)
            Dim ipbyte(3) As Byte
            Dim item As Integer
            For item = 0 To UBound(ipparts, 1)
                ipbyte(item) = CByte(ipparts(item))
            Next
            Return New System.Net.IPAddress(ipbyte)
        Else
            Return New System.Net.IPAddress(0L)
        End If
    End Function


    Public Function GetIPv4Address() As String
        Try
            Dim strHostName As String
            Dim ipEntry As IPHostEntry
            strHostName = Dns.GetHostName()
            ipEntry = Dns.GetHostEntry(strHostName)
            GetIPv4Address = String.Empty
            Dim address As IPAddress
            For Each address In ipEntry.AddressList
                If address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    GetIPv4Address = address.ToString()
                End If
            Next
        Catch ex As Exception
            GetIPv4Address = "0.0.0.0"
        End Try
    End Function
    Public Function EthernetConnected() As Boolean
        Dim ipaddress As String = "127.0.0.1"
        If GetIPv4Address() = ipaddress Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Listens on port 23 of the address GetIPv4Address returns. It starts the 500 ms accept poll
    ''' and sets up the 10 s timeout, leaving it off so that only the first read or write starts it.
    ''' Returns False if the address text does not parse (for example an empty string) or the
    ''' listener fails to start.
    ''' </summary>
    Public Function TCPServerStart() As Boolean
        Dim localIPAddress As System.Net.IPAddress
        Dim port As Integer = 23

        Try
            localIPAddress = System.Net.IPAddress.Parse(GetIPv4Address.ToString)
            tcpserver = New TcpListener(localIPAddress, port)
            tcpserver.Start()
            tcpservertimercheckconnection.Interval = 500
            tcpservertimercheckconnection.Enabled = True
            tcpservertimertimeout.Interval = 10000
            tcpservertimertimeout.Enabled = False

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Stops listening and stops the accept poll. A client that was already accepted, and the
    ''' timeout timer, are left as they are.
    ''' </summary>
    Public Function TCPServerStop() As Boolean
        If tcpserver IsNot Nothing Then
            tcpserver.Stop()
            tcpserver = Nothing
            tcpservertimercheckconnection.Enabled = False
        End If
    End Function

    Public Function TCPDataAvailable() As Boolean
        'returns whether or not there is data available to read
        If mytcpstream Is Nothing Then Return False
        Try
            Return mytcpstream.DataAvailable
        Catch ex As NullReferenceException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads whatever is waiting, up to 2049 bytes (New Byte(2048) has 2049 elements), and decodes
    ''' it as ASCII. Returns an empty string when nothing is waiting. The timeout restart below runs
    ''' in both cases, so a caller that polls this regularly keeps an idle connection open.
    ''' </summary>
    Public Function TCPReadData() As String
        TCPReadData = ""
        Dim message As Byte() = New Byte(2048) {}
        If TCPDataAvailable() Then
            'read in some data
            Dim length As Integer
            length = mytcpstream.Read(message, 0, message.Length)
            If length <> 0 Then
                'get the received data into the "data" variable
                TCPReadData = System.Text.Encoding.ASCII.GetString(message, 0, length)

                'rebounce that data
                mytcpstream.Write(message, 0, length)

            End If
        End If
        'reset the timeout timer
        If tcpservertimertimeoutenabled Then
            ' Switching the timer off and back on restarts its full 10 s interval.
            tcpservertimertimeout.Enabled = False
            tcpservertimertimeout.Enabled = True
        End If
    End Function

    ''' <summary>
    ''' Busy-waits for up to 10 s until a byte arrives, then reads one byte. The return value is
    ''' message(0), so it is 0 when nothing was read or the read failed.
    ''' </summary>
    Public Function TCPReadByte() As Byte
        Dim message As Byte() = {0, 0}
        Dim data As String = ""
        Dim length As Integer
        Dim timeout As New System.Diagnostics.Stopwatch()

        timeout.Reset()
        timeout.Start()

        Do While mytcpstream.DataAvailable = False And timeout.ElapsedMilliseconds < 10000
        Loop

        'read in some data
        Try
            length = mytcpstream.Read(message, 0, 1)
        Catch ex As Exception

        End Try

        'reset the timeout timer
        If tcpservertimertimeoutenabled Then
            tcpservertimertimeout.Enabled = False
            tcpservertimertimeout.Enabled = True
        End If

        Return message(0)
    End Function

    ''' <summary>
    ''' Sends the string as ASCII, so characters outside ASCII become "?". Returns False only when
    ''' the write throws, and that includes having no connected client (mytcpstream is Nothing).
    ''' </summary>
    Public Function TCPWrite(ByVal outstring As String) As Boolean
        'when this sends data it, gets it as straight ASCII:
        Dim message() As Byte = System.Text.Encoding.ASCII.GetBytes(outstring)
        TCPWrite = True
        Try
            mytcpstream.Write(message, 0, message.Length)
        Catch ex As Exception
            TCPWrite = False
        End Try

        'reset the timeout timer
        If tcpservertimertimeoutenabled Then
            tcpservertimertimeout.Enabled = False
            tcpservertimertimeout.Enabled = True
        End If
    End Function

    Public Sub TCPWriteLine(ByVal outstring As String)
        ' vbCrLf here is a real CR LF pair, unlike the literal \r\n text used by the printing
        ' routines.
        TCPWrite(outstring & vbCrLf)
    End Sub

    ''' <summary>
    ''' Gathers operator and batch details for the next measurement into modpolarimeter.result.
    ''' config.glp.loguser picks the operator input: 1 a number from 0 to 99, 2 free text of up to
    ''' 24 characters, 3 the logged-in profile, any other value "-". config.glp.batch picks the
    ''' batch input: 1 a number from 0 to 32000, 2 text, 3 a dated number, 0 "-". A cancelled prompt
    ''' or a failed login returns False.
    ''' </summary>
    Public Function collecttraceabilitydetails(ByVal titleicon As Integer) As Boolean
        Dim readytomeasure As Boolean = True
        Dim usernumber As Integer
        Dim usertypeindex As Integer
        Dim currenttime As New DateTime
        currenttime = Now
        If config.record.mode = 4 And statresults.count > 0 Then
            readytomeasure = False
        End If
        modpolarimeter.result.usertype = "-"
        If readytomeasure And config.glp.loguser <> 0 Then
            ' The profile route logs in when nobody is logged in, or when profile 2's PIN equals
            ' users.disablingpin. In that second case the session is then set to profile 2,
            ' whatever login returned.
            If config.glp.loguser = 3 Then  'operator enum item 2 = profile
                If users.loggedin = 0 Or users.member(2).pin = users.disablingpin Then
                    readytomeasure = users.login(lang.dialogs(11))
                    modpolarimeter.result.user = users.member(users.loggedin).actualname
                    If users.member(2).pin = users.disablingpin Then
                        users.loggedin = 2
                    End If
                Else
                    modpolarimeter.result.user = users.member(users.loggedin).actualname
                End If
                ' The user type is looked up by the profile's name. If no member has that name,
                ' the type stays "-".
                usertypeindex = users.findactual(modpolarimeter.result.user, False)
                If usertypeindex >= 0 Then
                    modpolarimeter.result.usertype = users.member(usertypeindex).usertype
                End If
            ElseIf config.glp.loguser = 1 Then 'number input
                ' If the previous entry was not numeric, the number prompt starts from 0.
                If IsNumeric(modpolarimeter.result.user) Then
                    usernumber = CInt(modpolarimeter.result.user)
                Else
                    usernumber = 0
                End If
                numin.showdialoglimitedrange(lang.dialogs(11), lang.names(71), usernumber, 128, "", False, False, False, 0, 99, False)
                If numin.action = classnumin.actionresults.entered Then
                    modpolarimeter.result.user = usernumber.ToString
                Else
                    readytomeasure = False
                End If
            ElseIf config.glp.loguser = 2 Then
                alphain.title = lang.dialogs(11)
                alphain.caption = lang.names(71)
                alphain.maxtextlen = 24
                alphain.allowcase = True
                alphain.lcase = True
                ' rememberlast is a bit set. Bit value 2 keeps the last operator text and bit
                ' value 1 the last batch text; with the bit clear, the prompt starts from "-".
                If config.glp.rememberlast And 2 Then
                    alphain.text = config.glp.lastuser
                Else
                    alphain.text = "-"
                End If
                alphain.showdialog()
                alphain.allowcase = False
                If alphain.action = classalphain.alphainaction.enter Then
                    modpolarimeter.result.user = alphain.text
                    config.glp.lastuser = modpolarimeter.result.user
                Else
                    readytomeasure = False
                End If
            Else
                modpolarimeter.result.user = "-"
            End If
        Else
            modpolarimeter.result.user = "-"
        End If
        If readytomeasure And config.glp.batch <> 0 Then
            If config.glp.batch = 2 Then
                alphain.title = lang.dialogs(11)
                alphain.caption = lang.names(70)
                alphain.maxtextlen = 24
                alphain.allowcase = False
                alphain.lcase = True
                If config.glp.rememberlast And 1 Then
                    alphain.text = config.glp.lastbatch
                Else
                    alphain.text = "-"
                End If
                alphain.showdialog()
                alphain.allowcase = False
                If alphain.action = classalphain.alphainaction.enter Then
                    modpolarimeter.result.batch = alphain.text
                    config.glp.lastbatch = modpolarimeter.result.batch
                Else
                    readytomeasure = False
                End If
            ElseIf config.glp.batch = 1 Or config.glp.batch = 3 Then
                ' Dated batches always advance the counter by one, while plain numeric batches
                ' advance only with autoincr. Each wraps to 0 past the same limit its number
                ' prompt enforces.
                If config.glp.autoincr Or config.glp.batch = 3 Then
                    lastbatch += 1
                    If config.glp.batch = 3 And lastbatch > 9999 Then
                        lastbatch = 0
                    ElseIf config.glp.batch = 1 And lastbatch > 32000 Then
                        lastbatch = 0
                    End If
                End If
                If config.glp.batch = 3 Then
                    numin.showdialoglimitedrange(lang.dialogs(11), lang.names(70), lastbatch, 128, "", False, False, False, 0, 9999, False)
                Else
                    numin.showdialoglimitedrange(lang.dialogs(11), lang.names(70), lastbatch, 128, "", False, False, False, 0, 32000, False)
                End If
                If numin.action = classnumin.actionresults.entered Then
                    If config.glp.batch = 1 Then
                        modpolarimeter.result.batch = numin.value.ToString("0")
                    Else
                        ' A dated batch is yyMMdd followed by the counter padded to four digits,
                        ' so counter 7 ends the batch with 0007.
                        modpolarimeter.result.batch = currenttime.Year.ToString.Substring(2, 2) & currenttime.Month.ToString("00") & currenttime.Day.ToString("00") & numin.value.ToString("0000")
                    End If
                    lastbatch = CInt(numin.value)
                Else
                    readytomeasure = False
                End If
                ' Copies the number dialog's result into alphain.action, so code that checks
                ' alphain.action afterwards sees the outcome of this prompt.
                alphain.action = numin.action
            End If
        Else
            modpolarimeter.result.batch = "-"
        End If
        If config.record.mode = 4 And statresults.count > 0 Then
            readytomeasure = True
        End If
        Return readytomeasure
    End Function

    ''' <summary>
    ''' Draws text in a box padded 8 px on each side, centred across the screen and centred down it
    ''' unless ypos is given (−1 means centre). An icon widens the box by its width plus 5 px. An
    ''' icon such as "smallspinnerblack,3" takes frame 3 (x 48 to 63) of a 16 px spinner strip and
    ''' sets the box colours to match that strip; any other non-empty icon draws bm_smallpling.
    ''' drawicononly paints only the icon, leaving a box drawn earlier untouched.
    ''' </summary>
    Public Sub DrawPopupMessage(ByRef g As Graphics, ByVal text As String, ByRef f As Font, Optional ByVal icon As String = "", Optional ByVal clearbackground As Boolean = True, Optional ByVal whiteonblack As Boolean = False, Optional ByVal drawicononly As Boolean = False, Optional ByVal drawborder As Boolean = True, Optional ByVal ypos As Integer = -1)
        Dim sz As SizeF = g.MeasureString(text, f)
        Dim boxextra As Integer = 8
        Dim iconoffset As Integer = 0
        Dim ic As Bitmap = Nothing
        Dim backcolour As Color = mainbackcolour
        Dim forecolour As Color = Color.Black
        If whiteonblack Then
            backcolour = Color.Black
            forecolour = Color.White
        End If
        If icon <> "" Then
            If icon.Contains("smallspinner") Then
                ic = New Bitmap(16, 16)
                Dim iconspinner As Graphics = Graphics.FromImage(ic)
                Dim sbm As Image
                If icon.Contains("smallspinnerblack") Then
                    sbm = My.Resources.bm_smallspinnerblack
                    backcolour = Color.Black
                    forecolour = Color.White
                ElseIf icon.Contains("smallspinnergrey") Then
                    sbm = My.Resources.bm_smallspinnergrey
                    backcolour = mainbackcolour
                    forecolour = Color.Black
                Else
                    sbm = My.Resources.bm_smallspinnerwhite
                    backcolour = Color.White
                    forecolour = Color.Black
                End If
                iconspinner.DrawImage(sbm, New Rectangle(0, 0, 16, 16), New Rectangle(CInt(icon.Split(","c)(1)) * 16, 0, 16, 16), GraphicsUnit.Pixel)
            Else
                ic = My.Resources.bm_smallpling
            End If
            iconoffset = ic.Width + 5
            sz.Width += iconoffset
        End If
        If ypos = -1 Then
            ' Example: on the 800 px screen with text 20 px high, ypos is 400 − 10 = 390.
            ypos = CInt(screenheight / 2 - sz.Height / 2)
        End If
        If Not drawicononly Then
            If clearbackground Then
                g.FillRectangle(New SolidBrush(backcolour), CInt(screenwidth / 2 - sz.Width / 2 - boxextra), ypos - boxextra, CInt(sz.Width + (boxextra * 2)), CInt(sz.Height + (boxextra * 2)))
            End If
            If drawborder Then
                g.DrawRectangle(New Pen(forecolour), CInt(screenwidth / 2 - sz.Width / 2 - boxextra), ypos - boxextra, CInt(sz.Width + (boxextra * 2)), CInt(sz.Height + (boxextra * 2)))
            End If
            g.DrawString(text, f, New SolidBrush(forecolour), CSng(screenwidth / 2 - sz.Width / 2 + iconoffset), ypos)
        End If
        If icon <> "" Then
            ' The icon sits 2 px in from the left edge of the text block and 4 px down, inside the
            ' box padding. The text itself starts iconoffset further right.
            g.DrawImage(ic, CInt(screenwidth / 2 - sz.Width / 2 - 2), ypos + 4)
        End If
    End Sub

    ''' <summary>
    ''' Resizes pic to the text's width plus 16 px, capped at screenwidth − 16, and centres it
    ''' across the screen. It then draws a bordered box in the main background colour with the text
    ''' inside an 8 px margin. The text is trimmed with an ellipsis to screenwidth − 32 px before
    ''' DrawStringLeftAlign wraps it.
    ''' </summary>
    Public Sub drawPopupPicBox(ByRef pic As PictureBox, ByVal text As String, ByRef f As Font)
        Dim bm As New Bitmap(screenwidth - 32, pic.Height)
        Dim g As Graphics = Graphics.FromImage(bm)
        Dim sz As SizeF = g.MeasureString(text, f)
        trimstring(g, f, text, "...", screenwidth - 32)
        If sz.Width < screenwidth - 16 Then
            pic.Width = CInt(sz.Width + 16)
        Else
            pic.Width = screenwidth - 16
        End If
        pic.Left = CInt(screenwidth / 2 - (pic.Width / 2))
        g.Clear(mainbackcolour)
        g.DrawRectangle(New Pen(Color.Black), 0, 0, pic.Width - 1, pic.Height - 1)
        DrawStringLeftAlign(g, text, f, colourandconnect.stdbrushblack, New RectangleF(8, 6, pic.Width - 16, pic.Height - 8))
        g.Dispose()
        pic.Image = bm
        pic.Refresh()
    End Sub
    'v2.2 complete 11.10.21
    Public Sub drawPopupBox(ByRef pic As PictureBox, ByVal box As Rectangle, ByVal text As String, ByRef f As Font, Optional ByVal alignment As HorizontalAlignment = HorizontalAlignment.Left)
        ' Draws straight onto the picture box's surface through CreateGraphics rather than into
        ' pic.Image, so the box lasts only until the control next repaints. The text is trimmed to
        ' 32 px less than the box width.
        Dim g As Graphics = pic.CreateGraphics
        Dim sz As SizeF = g.MeasureString(text, f)
        trimstring(g, f, text, "...", box.Width - 32)
        If sz.Width > box.Width - 32 Then
            trimstring(text, text, box.Width - 32, enumtrimside.right, f, g)
        End If
        pic.Left = CInt(screenwidth / 2 - (pic.Width / 2))
        g.FillRectangle(New SolidBrush(mainbackcolour), box)
        g.DrawRectangle(New Pen(Color.Black), box)
        If alignment = HorizontalAlignment.Left Then
            DrawStringLeftAlign(g, text, f, colourandconnect.stdbrushblack, New RectangleF(box.X + 8, box.Y + 4, box.Width - 16, pic.Height - 8))
        ElseIf alignment = HorizontalAlignment.Right Then
            DrawStringRightAlign(g, text, f, colourandconnect.stdbrushblack, New RectangleF(box.X + 8, box.Y + 4, box.Width - 16, pic.Height - 8))
        Else
            ' For centre alignment the box's midpoint is passed as x, because
            ' DrawStringCenterAlign takes x as the centre line of the text.
            DrawStringCenterAlign(g, text, f, colourandconnect.stdbrushblack, New RectangleF(CSng(box.X + (box.Width / 2)), box.Y + 4, box.Width - 16, pic.Height - 8))
        End If
    End Sub

    Public Function wraptext(ByVal text As String, ByVal xpos As Integer, ByVal ypos As Integer, ByVal width As Integer, ByVal font As Font, ByVal brush As Brush, ByVal e As PaintEventArgs) As Boolean
        ' Forwards to the Graphics overload, drawing on the paint event's surface.
        wraptext(text, xpos, ypos, width, font, brush, e.Graphics)
    End Function

    ''' <summary>
    ''' Draws text in a rectangle of the given width and 200 px height, letting DrawString wrap at
    ''' spaces. A text that is too wide and has no spaces at all is first broken into chunks, each
    ''' just over width − 20 px, with spaces placed between them so DrawString can wrap there.
    ''' Returns True whenever the text was wider than width.
    ''' </summary>
    Public Function wraptext(ByVal text As String, ByVal xpos As Integer, ByVal ypos As Integer, ByVal width As Integer, ByVal font As Font, ByVal brush As Brush, ByVal g As Graphics) As Boolean
        Dim rf As New RectangleF(xpos, ypos, width, 200)
        Dim longwrapped As Boolean = False
        If stringwidth(text, font, g) > width Then
            If Not text.Contains(" ") Then
                Dim item As Integer
                Dim newtext As String = ""
                Dim tempstrchunk As String = ""
                For item = 0 To text.Length - 1
                    tempstrchunk = tempstrchunk & text.Substring(item, 1)
                    If stringwidth(tempstrchunk, font, g) > (width - 20) Then
                        If newtext = "" Then
                            newtext = tempstrchunk & " "
                        Else
                            newtext = newtext & " " & tempstrchunk
                        End If
                        tempstrchunk = ""
                    End If
                Next
                text = newtext & tempstrchunk
            End If
            longwrapped = True
        End If
        g.DrawString(text, font, brush, rf)
        Return longwrapped
    End Function

    ''' <summary>
    ''' Fills the shared list with scale names for methodtoedit, starting at its current scale. A
    ''' method named span is offered only the first two scales, while other methods see the whole
    ''' list. The chosen item's value becomes the method's scale; quitting leaves the scale
    ''' unchanged.
    ''' </summary>
    Public Sub selectscale()
        Dim positem As classscales.classscale = Nothing

        alist.title = lang.names(29)
        alist.topitem = 0
        alist.curpos = scales.findindex(methodtoedit.scale, True)
        alist.showprevcurpos = True
        alist.items.Clear()
        If methodtoedit.name <> "span" Then
            For Each positem In scales.items
                alist.items.Add(New classalist.classitem(positem.name, buttoncolouropt, 17))
            Next
        Else
            alist.items.Add(New classalist.classitem(scales.items(0).name, buttoncolouropt, 17))
            alist.items.Add(New classalist.classitem(scales.items(1).name, buttoncolouropt, 17))
        End If
        frm_UIListDialog.ShowDialog()
        If alist.action = classalist.actionresult.selected Then
            Dim selecteditem As classalist.classitem = CType(alist.items(alist.curpos), classalist.classitem)
            methodtoedit.scale = selecteditem.value
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for the tcs list: a method named span sees only the first three entries. The
    ''' chosen item's ToString is stored in methodtoedit.tc.
    ''' </summary>
    Public Sub selecttc()
        Dim itempos As classtcs.classtc = Nothing

        alist.title = lang.names(51)
        alist.curpos = tcs.findindex(methodtoedit.tc)
        alist.topitem = 0
        alist.showprevcurpos = True
        alist.items.Clear()
        If methodtoedit.name <> "span" Then
            For Each itempos In tcs.items
                alist.items.Add(New classalist.classitem(itempos.name, buttoncolouropt, 17))
            Next
        Else
            alist.items.Add(New classalist.classitem(tcs.items(0).name, buttoncolouropt, 17))
            alist.items.Add(New classalist.classitem(tcs.items(1).name, buttoncolouropt, 17))
            alist.items.Add(New classalist.classitem(tcs.items(2).name, buttoncolouropt, 17))
        End If
        frm_UIListDialog.ShowDialog()
        If alist.action = classalist.actionresult.selected Then
            methodtoedit.tc = alist.items(alist.curpos).ToString
        End If
    End Sub

    ''' <summary>
    ''' Asks for settemp within config.service.mincontroltemp to maxcontroltemp. The entry is
    ''' rounded to one decimal and clamped to that range again, because rounding can push an edge
    ''' value just outside it.
    ''' </summary>
    Public Sub selectsettemp()
        With methodtoedit
            numin.showdialoglimitedrange(lang.names(52), lang.names(101), .settemp, 18, "", True, False, False, config.service.mincontroltemp, config.service.maxcontroltemp, False)
            If numin.action = classnumin.actionresults.entered Then
                methodtoedit.settemp = CSng(Math.Round(numin.value, 1))
                If methodtoedit.settemp > config.service.maxcontroltemp Then
                    methodtoedit.settemp = config.service.maxcontroltemp
                ElseIf methodtoedit.settemp < config.service.mincontroltemp Then
                    methodtoedit.settemp = config.service.mincontroltemp
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Lists the available filter wavelengths with " nm" added, starting at the method's current
    ''' wavelength, or at the first entry when that wavelength is not found. The chosen index is
    ''' then applied to a fresh read of digipol.filters.available and converted with CInt.
    ''' </summary>
    Public Sub selectfilter()
        Dim filterpos As Integer
        Dim filters() As String = modpolarimeter.digipol.filters.available
        For filterpos = 0 To filters.Count - 1
            filters(filterpos) &= " nm"
        Next
        If Not modpolarimeter.digipol.filters.searchwavelength(methodtoedit.wavelength, filterpos) Then
            filterpos = 0
        End If
        alist.autolistfromarray(filterpos, lang.names(234), filters, False, True, False)
        filters = modpolarimeter.digipol.filters.available
        If alist.action = classalist.actionresult.selected Then
            methodtoedit.wavelength = CInt(filters(filterpos))
        End If
    End Sub

    ''' <summary>
    ''' Asks for the number of scans as a whole number from 1 to 10, with no decimal, exponent or
    ''' sign. The value is stored only if it was entered.
    ''' </summary>
    Public Sub selectscans()
        numin.caption = lang.names(101)
        numin.title = lang.names(235)
        numin.value = methodtoedit.scans
        numin.dform = 128
        numin.allowdecimal = False
        numin.allowexponent = False
        numin.allowpolarity = False
        numin.note = ""
        numin.showdialoglimitedrange(1, 10, False, False)
        If numin.action = classnumin.actionresults.entered Then
            methodtoedit.scans = CInt(numin.value)
        End If
    End Sub

    ''' <summary>
    ''' Maps a percentage onto the 20 progress frames, 0 to 19, clamping values outside 0 to 100.
    ''' Example: 50 % gives CInt(9.5); CInt rounds halves to the even number, so the result is 10.
    ''' </summary>
    Public Function searchprogressframe(ByVal percent As Single) As Integer
        If percent < 0 Then
            Return 0
        ElseIf percent > 100 Then
            Return 19
        Else
            Return CInt(percent / 100 * 19)
        End If
    End Function

    ''' <summary>
    ''' True when every character is a digit 0 to 9. An empty string also returns True.
    ''' </summary>
    Private Function isonlynumbers(ByVal data As String) As Boolean
        If data <> "" Then
            Dim item As Integer = 0
            Dim invalidents As Boolean = False
            For item = 0 To data.Length - 1
                If "0123456789".Contains(data.Substring(item, 1)) = False Then
                    invalidents = True
                End If
            Next
            Return Not invalidents
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' With methods turned off (usemethods = 0), method 1 takes the scale and tc of method 0, so
    ''' the two entries stay in step.
    ''' </summary>
    Public Sub setupzerospanmethods()
        If methods.usemethods = 0 Then
            methods.items(1).scale = methods.items(0).scale
            methods.items(1).tc = methods.items(0).tc
        End If
    End Sub

    ''' <summary>
    ''' Reads fixed positions dd/mm/yy HH:mm, with an optional :ss, and takes the year as 2000 + yy.
    ''' A string of the right length returns True even when a field is not all digits; datevalue is
    ''' then left unchanged. A date that cannot exist, such as month 13, throws and returns False.
    ''' Any other length returns False.
    ''' </summary>
    Public Function convertdatestrtodate(ByVal datestr As String, ByRef datevalue As DateTime) As Boolean
        Try
            If datestr.Length = "dd/mm/yy HH:mm".Length Then
                If isonlynumbers(datestr.Substring(6, 2)) And _
                    isonlynumbers(datestr.Substring(3, 2)) And _
                    isonlynumbers(datestr.Substring(0, 2)) And _
                    isonlynumbers(datestr.Substring(9, 2)) And _
                    isonlynumbers(datestr.Substring(12, 2)) Then
                    Dim newdatevalue As DateTime = New DateTime(2000 + CInt(datestr.Substring(6, 2)), CInt(datestr.Substring(3, 2)), CInt(datestr.Substring(0, 2)), CInt(datestr.Substring(9, 2)), CInt(datestr.Substring(12, 2)), 0)
                    datevalue = newdatevalue
                End If
                Return True
            ElseIf datestr.Length = "dd/mm/yy HH:mm:ss".Length Then
                If isonlynumbers(datestr.Substring(6, 2)) And _
                    isonlynumbers(datestr.Substring(3, 2)) And _
                    isonlynumbers(datestr.Substring(0, 2)) And _
                    isonlynumbers(datestr.Substring(9, 2)) And _
                    isonlynumbers(datestr.Substring(12, 2)) Then
                    Dim newdatevalue As DateTime = New DateTime(2000 + CInt(datestr.Substring(6, 2)), CInt(datestr.Substring(3, 2)), CInt(datestr.Substring(0, 2)), CInt(datestr.Substring(9, 2)), CInt(datestr.Substring(12, 2)), CInt(datestr.Substring(15, 2)))
                    datevalue = newdatevalue
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the display format word for one reading. Bits 0–2 hold the integer digits, bit 3
    ''' (value 8) the polarity flag, and bits 4–7 the decimal places. The code starts from the
    ''' scale's format, shifts digits across the point by resol, and adds an integer digit for a
    ''' non-negative reading. It then trades decimals for integer digits while the reading would
    ''' round up to 10^digits. Example: scale &amp;H32 with resol 1 and reading 1234.5 gives
    ''' &amp;H2C, which is 4 integer digits and 2 decimals.
    ''' </summary>
    Public Function calcdform(ByVal sourcemethod As classmethods.classmethod, ByVal newreading As classresult.classreading) As Integer
        Dim tempint As Integer
        Dim tempform As Integer
        Dim noofbeforedp As Integer
        Dim noofafterdp As Integer
        Dim tempbeforedp As Integer
        Dim tempafterdp As Integer
        Dim polarity As Integer
        Dim totest As Double
        newreading.numformat = scales.items(scales.findindex(sourcemethod.scale, True)).dform
        noofbeforedp = newreading.numformat And 7
        polarity = newreading.numformat And 8
        noofafterdp = (newreading.numformat And 240) >> 4
        'Check number of decimal places before the decimal point

        noofbeforedp += (1 - sourcemethod.resol)
        noofafterdp += sourcemethod.resol - 1

        If newreading.reading >= 0 Then
            noofbeforedp += 1
            ' A non-negative reading forces the polarity bit on. A negative reading keeps the
            ' scale's own bit 3. A negative reading between −1 and 0 with five decimals drops to
            ' four.
            polarity = 8
        ElseIf (newreading.reading < 0) And (newreading.reading > -1) And (noofafterdp = 5) Then
            noofafterdp -= 1
        End If
        tempbeforedp = noofbeforedp
        tempafterdp = noofafterdp
        tempint = 0
        ' totest is the smallest value that shows as 10^noofbeforedp after rounding. For 3 integer
        ' digits and 3 decimals it is 1000 − 0.0005 = 999.9995. If no decimal is left to give up,
        ' both counts go back to their values from before the loop, and the reading is left too
        ' large for its format.
        While tempint = 0
            totest = 10 ^ noofbeforedp
            totest -= 5 / (10 ^ (noofafterdp + 1))
            If Math.Abs(newreading.reading) >= totest Then
                If noofafterdp > 0 Then
                    noofafterdp -= 1
                    noofbeforedp += 1
                Else
                    tempint = -1
                    noofbeforedp = tempbeforedp
                    noofafterdp = tempafterdp
                End If
            Else
                tempint = -1
            End If
        End While
        noofafterdp = noofafterdp << 4
        tempform = noofbeforedp Or polarity Or noofafterdp
        Return tempform
    End Function

    ''' <summary>
    ''' Loads the large and small seven-segment glyphs from resources, one set per style, with
    ''' glyphs 00 to 11 and then the dot at index 12. It then cuts the four spinner strips into
    ''' 85×85 frames read left to right at x = 85 × frame.
    ''' </summary>
    Public Sub init7segbitmaps()

        Dim trgtrect As New Rectangle(0, 0, 85, 85)

        bm7seglarge(0, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_00
        bm7seglarge(1, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_01
        bm7seglarge(2, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_02
        bm7seglarge(3, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_03
        bm7seglarge(4, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_04
        bm7seglarge(5, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_05
        bm7seglarge(6, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_06
        bm7seglarge(7, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_07
        bm7seglarge(8, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_08
        bm7seglarge(9, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_09
        bm7seglarge(10, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_10
        bm7seglarge(11, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_11
        bm7seglarge(12, 0) = My.Resources.Res_7_Segment.bm_7seglarge_00_dot
        bm7seglarge(0, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_00
        bm7seglarge(1, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_01
        bm7seglarge(2, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_02
        bm7seglarge(3, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_03
        bm7seglarge(4, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_04
        bm7seglarge(5, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_05
        bm7seglarge(6, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_06
        bm7seglarge(7, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_07
        bm7seglarge(8, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_08
        bm7seglarge(9, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_09
        bm7seglarge(10, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_10
        bm7seglarge(11, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_11
        bm7seglarge(12, 1) = My.Resources.Res_7_Segment.bm_7seglarge_01_dot
        bm7seglarge(0, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_00
        bm7seglarge(1, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_01
        bm7seglarge(2, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_02
        bm7seglarge(3, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_03
        bm7seglarge(4, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_04
        bm7seglarge(5, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_05
        bm7seglarge(6, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_06
        bm7seglarge(7, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_07
        bm7seglarge(8, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_08
        bm7seglarge(9, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_09
        bm7seglarge(10, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_10
        bm7seglarge(11, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_11
        bm7seglarge(12, 2) = My.Resources.Res_7_Segment.bm_7seglarge_02_dot
        bm7seglarge(0, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_00
        bm7seglarge(1, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_01
        bm7seglarge(2, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_02
        bm7seglarge(3, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_03
        bm7seglarge(4, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_04
        bm7seglarge(5, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_05
        bm7seglarge(6, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_06
        bm7seglarge(7, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_07
        bm7seglarge(8, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_08
        bm7seglarge(9, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_09
        bm7seglarge(10, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_10
        bm7seglarge(11, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_11
        bm7seglarge(12, 3) = My.Resources.Res_7_Segment.bm_7seglarge_03_dot

        bm7segsmall(0, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_00
        bm7segsmall(1, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_01
        bm7segsmall(2, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_02
        bm7segsmall(3, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_03
        bm7segsmall(4, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_04
        bm7segsmall(5, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_05
        bm7segsmall(6, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_06
        bm7segsmall(7, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_07
        bm7segsmall(8, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_08
        bm7segsmall(9, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_09
        bm7segsmall(10, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_10
        bm7segsmall(11, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_11
        bm7segsmall(12, 0) = My.Resources.Res_7_Segment.bm_7segsmall_00_dot
        bm7segsmall(0, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_00
        bm7segsmall(1, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_01
        bm7segsmall(2, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_02
        bm7segsmall(3, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_03
        bm7segsmall(4, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_04
        bm7segsmall(5, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_05
        bm7segsmall(6, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_06
        bm7segsmall(7, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_07
        bm7segsmall(8, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_08
        bm7segsmall(9, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_09
        bm7segsmall(10, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_10
        bm7segsmall(11, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_11
        bm7segsmall(12, 1) = My.Resources.Res_7_Segment.bm_7segsmall_01_dot
        bm7segsmall(0, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_00
        bm7segsmall(1, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_01
        bm7segsmall(2, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_02
        bm7segsmall(3, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_03
        bm7segsmall(4, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_04
        bm7segsmall(5, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_05
        bm7segsmall(6, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_06
        bm7segsmall(7, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_07
        bm7segsmall(8, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_08
        bm7segsmall(9, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_09
        bm7segsmall(10, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_10
        bm7segsmall(11, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_11
        bm7segsmall(12, 2) = My.Resources.Res_7_Segment.bm_7segsmall_02_dot
        bm7segsmall(0, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_00
        bm7segsmall(1, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_01
        bm7segsmall(2, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_02
        bm7segsmall(3, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_03
        bm7segsmall(4, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_04
        bm7segsmall(5, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_05
        bm7segsmall(6, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_06
        bm7segsmall(7, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_07
        bm7segsmall(8, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_08
        bm7segsmall(9, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_09
        bm7segsmall(10, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_10
        bm7segsmall(11, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_11
        bm7segsmall(12, 3) = My.Resources.Res_7_Segment.bm_7segsmall_03_dot
        bm7segsmall(0, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_00
        bm7segsmall(1, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_01
        bm7segsmall(2, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_02
        bm7segsmall(3, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_03
        bm7segsmall(4, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_04
        bm7segsmall(5, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_05
        bm7segsmall(6, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_06
        bm7segsmall(7, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_07
        bm7segsmall(8, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_08
        bm7segsmall(9, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_09
        bm7segsmall(10, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_10
        bm7segsmall(11, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_11
        bm7segsmall(12, 4) = My.Resources.Res_7_Segment.bm_7segsmall_04_dot
        bm7segsmall(0, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_00
        bm7segsmall(1, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_01
        bm7segsmall(2, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_02
        bm7segsmall(3, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_03
        bm7segsmall(4, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_04
        bm7segsmall(5, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_05
        bm7segsmall(6, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_06
        bm7segsmall(7, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_07
        bm7segsmall(8, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_08
        bm7segsmall(9, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_09
        bm7segsmall(10, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_10
        bm7segsmall(11, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_11
        bm7segsmall(12, 5) = My.Resources.Res_7_Segment.bm_7segsmall_05_dot
        bm7segsmall(0, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_00
        bm7segsmall(1, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_01
        bm7segsmall(2, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_02
        bm7segsmall(3, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_03
        bm7segsmall(4, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_04
        bm7segsmall(5, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_05
        bm7segsmall(6, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_06
        bm7segsmall(7, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_07
        bm7segsmall(8, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_08
        bm7segsmall(9, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_09
        bm7segsmall(10, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_10
        bm7segsmall(11, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_11
        bm7segsmall(12, 6) = My.Resources.Res_7_Segment.bm_7segsmall_06_dot
        bm7segsmall(0, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_00
        bm7segsmall(1, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_01
        bm7segsmall(2, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_02
        bm7segsmall(3, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_03
        bm7segsmall(4, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_04
        bm7segsmall(5, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_05
        bm7segsmall(6, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_06
        bm7segsmall(7, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_07
        bm7segsmall(8, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_08
        bm7segsmall(9, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_09
        bm7segsmall(10, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_10
        bm7segsmall(11, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_11
        bm7segsmall(12, 7) = My.Resources.Res_7_Segment.bm_7segsmall_07_dot
        Dim item As Integer
        Dim srcrect As Rectangle
        ' The three spinners have 18 frames each, and the progress strip below has 20.
        For item = 0 To 17
            srcrect = New Rectangle(85 * item, 0, 85, 85)
            bmspinnersearching(item) = New Bitmap(85, 85)
            Dim tempg As Graphics = Graphics.FromImage(bmspinnersearching(item))
            tempg.DrawImage(My.Resources.bm_spinnerseach, trgtrect, srcrect, GraphicsUnit.Pixel)
            tempg.Dispose()
        Next
        For item = 0 To 17
            srcrect = New Rectangle(85 * item, 0, 85, 85)
            bmspinnerblank(item) = New Bitmap(85, 85)
            Dim tempg As Graphics = Graphics.FromImage(bmspinnerblank(item))
            tempg.DrawImage(My.Resources.bm_spinnerblank, trgtrect, srcrect, GraphicsUnit.Pixel)
            tempg.Dispose()
        Next
        For item = 0 To 17
            srcrect = New Rectangle(85 * item, 0, 85, 85)
            bmspinnerhourglass(item) = New Bitmap(85, 85)
            Dim tempg As Graphics = Graphics.FromImage(bmspinnerhourglass(item))
            tempg.DrawImage(My.Resources.bm_spinnerhourglass, trgtrect, srcrect, GraphicsUnit.Pixel)
            tempg.Dispose()
        Next
        For item = 0 To 19
            srcrect = New Rectangle(85 * item, 0, 85, 85)
            bmspinnerprogress(item) = New Bitmap(85, 85)
            Dim tempg As Graphics = Graphics.FromImage(bmspinnerprogress(item))
            tempg.DrawImage(My.Resources.bm_spinnerprogress, trgtrect, srcrect, GraphicsUnit.Pixel)
            tempg.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Cuts the peltier icon sheet into colourandconnect.bm_peltiericons(icon, line). Icons 0 to 6
    ''' are 10×20 cells at x = 10 × icon, and icon 7 is a 20×20 cell at x 70. Each of the three
    ''' rows, at y = 20 × line, is one colour line: drawHeaderPeltierData uses 0 for danger, 1 for
    ''' warning and 2 for success.
    ''' </summary>
    Public Sub createpeltiericons()
        Dim item As Integer
        Dim changeitem As Integer
        Dim trgtrect, srcrect As Rectangle
        For item = 0 To 7
            For changeitem = 0 To 2
                If item < 7 Then
                    srcrect = New Rectangle(10 * item, 20 * changeitem, 10, 20)
                    trgtrect = New Rectangle(0, 0, 10, 20)
                    colourandconnect.bm_peltiericons(item, changeitem) = New Bitmap(10, 20)
                Else
                    srcrect = New Rectangle(70, 20 * changeitem, 20, 20)
                    trgtrect = New Rectangle(0, 0, 20, 20)
                    colourandconnect.bm_peltiericons(item, changeitem) = New Bitmap(20, 20)
                End If
                Dim tempg As Graphics = Graphics.FromImage(colourandconnect.bm_peltiericons(item, changeitem))
                tempg.DrawImage(My.Resources.bm_peltiericons, trgtrect, srcrect, GraphicsUnit.Pixel)
                tempg.Dispose()
            Next
        Next
    End Sub

    ''' <summary>
    ''' True while the reading is within ±10^(integer digits + 1), where the digit count is the low
    ''' three bits of numformat. Example: 3 integer digits accept −10000 to 10000 inclusive.
    ''' </summary>
    Public Function validreading(ByVal reading As Double, ByVal numformat As Integer) As Boolean
        If reading > 10 ^ ((numformat And 7) + 1) Or _
            reading < -(10 ^ ((numformat And 7) + 1)) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Renders the reading with variabledisplay, then removes every space, which strips both the
    ''' padding and the blank sign place. Example: "  7.5" becomes "7.5".
    ''' </summary>
    Public Function formatreading(ByVal reading As Double, ByVal numformat As Integer) As String
        Dim tempstr As String = ""
        variabledisplay(reading, numformat, tempstr)
        compressstringvalues(tempstr)
        Return tempstr
    End Function

    ''' <summary>
    ''' Builds a fixed-width digit string from a format word. Bits 0–2 give the integer places, with
    ''' 0 treated as 1 and anything above 6 as 6. Bits 4–6 give the decimal places. Bit 3 clear
    ''' reserves a leading sign place. Leading zeros print as spaces, except in the units place.
    ''' Example: 7.5 with 2 integer places and 1 decimal gives "  7.5", that is the sign space, a
    ''' blank tens place, then 7.5.
    ''' </summary>
    Public Sub variabledisplay(ByVal tf As Double, ByVal dform As Integer, ByRef outputstr As String)
        Dim tempdiv As Integer
        Dim code(100) As Byte
        Dim index As Integer = 0

        Dim temp As Integer ' working temp value
        ' And 127 clears bit 7 and keeps bit 3. The digit loop below then sets bit 7 itself once a
        ' non-zero digit has been printed, so every later zero prints as "0" instead of a space.
        dform = dform And 127 ' get rid of polarity
        Dim iplaces As Integer
        Dim resolution_factor As Double
        Dim exponat As Integer
        Dim polarity As Integer
        iplaces = dform And 7
        'limit the number of integer places
        If iplaces > 6 Then
            iplaces = 6
            'if 0 integers then force to 1
        ElseIf iplaces = 0 Then
            iplaces = 1
        End If
        'number of decimal places
        exponat = CInt((dform And 112) / 16)
        If tf < 0 Then
            polarity = 1 ' set negative flag
            tf = tf * -1 ' work with positive value
        Else
            polarity = 0
        End If
        ' Rounding adds half a unit of the last shown place: 0.5 with no decimals, 0.05 with one,
        ' 0.005 with two.
        temp = 0                       ' round the value
        resolution_factor = 0.5
        Do While temp < exponat
            resolution_factor = resolution_factor / 10     ' move value down to place of display
            temp = temp + 1
        Loop
        tf = tf + resolution_factor
        ' A negative value that rounds to zero loses its minus sign. Example: −0.04 with one
        ' decimal becomes 0.09 after rounding, which is below 2 × 0.05, so it shows as " 0.0".
        If (polarity = 1) And (tf < (resolution_factor * 2)) Then
            polarity = 0
        End If

        ' resolution_factor becomes 10^iplaces, the first value too large to show. Three places
        ' give 1000.
        temp = 1
        resolution_factor = 10
        Do While temp < iplaces
            resolution_factor = resolution_factor * 10    ' find base 10 of integer to move value into
            temp = temp + 1
        Loop
        'forced display of polarity
        If (dform And 8) = 0 Then
            If polarity = 0 Then
                code(index) = 32 ' plus replaced with space
            Else
                code(index) = 45
            End If
            index = index + 1
        End If
        ' A value too large for the format shows as dashes, with a point if there are decimals.
        ' Example: 1500 with 3 integer places and 2 decimals gives " ---.--".
        If tf >= resolution_factor Then ' to big for display if tf is bigger than
            temp = 1                        ' the maximum possible display
            Do
                code(index) = 45              ' all '-' overload
                index = index + 1
                temp = temp + 1
            Loop Until temp = iplaces + 1
            If exponat <> 0 Then
                code(index) = 46   ' insert point
                index = index + 1
                temp = 1                    ' insert resolutional decimal places
                Do
                    code(index) = 45
                    index = index + 1
                    temp = temp + 1
                Loop Until temp = exponat + 1
            End If
        Else
            temp = 1 ' display reading
            Do
                resolution_factor = resolution_factor / 10
                If tf < resolution_factor Then
                    If (((temp = iplaces) Or ((dform And &H80) <> 0))) Then
                        code(index) = 48
                    Else
                        code(index) = 32
                    End If
                    index = index + 1   ' output digit number code
                Else
                    ' Each integer digit is tf divided by the current power of ten, truncated and
                    ' stored as its character code (48 is "0"). tf keeps the remainder for the
                    ' next, smaller place.
                    tempdiv = CInt(Fix(tf / resolution_factor + 48))
                    code(index) = CByte(tempdiv)
                    index = index + 1
                    tf = tf - (tempdiv - 48) * resolution_factor
                    dform = dform Or &H80
                End If
                temp = temp + 1
            Loop Until temp = iplaces + 1
            If exponat <> 0 Then
                code(index) = 46
                index = index + 1
                temp = 1
                Do
                    ' Each decimal multiplies the remainder by ten and takes its whole part as the
                    ' next digit.
                    tf = tf * 10
                    tempdiv = CInt(Fix(tf + 48))
                    code(index) = CByte(tempdiv)
                    index = index + 1
                    tf = tf - tempdiv + 48
                    temp = temp + 1
                Loop Until temp = exponat + 1
            End If
        End If
        code(index) = 0 ' end of string mark
        index = index + 1
        ' When the sign is "-" but no digit from 1 to 9 follows (only zeros or dashes), the sign
        ' becomes a space. An overloaded negative then looks like an overloaded positive, and
        ' "-0.0" never appears.
        If code(0) = 45 Then
            Dim justzero As Boolean
            justzero = True
            For temp = 1 To index - 2
                If (code(temp) > 48) And (code(temp) <= 57) Then
                    justzero = False
                End If
            Next
            If justzero Then
                code(0) = 32
            End If
        End If

        outputstr = "" ' transfer code to output array
        ' Stops before the end mark at index − 1, so that mark is not copied into the string.
        For temp = 0 To index - 2
            outputstr = outputstr & Chr(code(temp))
        Next
    End Sub

    ''' <summary>
    ''' Removes every space character, not only those at the ends.
    ''' </summary>
    Public Sub compressstringvalues(ByRef s As String)
        Dim outputstring As String = ""
        Dim item As Integer
        For item = 0 To s.Length - 1
            If s.Substring(item, 1) <> " " Then
                outputstring &= s.Substring(item, 1)
            End If
        Next
        s = outputstring
    End Sub

    ''' <summary>
    ''' Fills bmmenuicons from the PNG files cached under \SDMemory\ADP600\Cache\MenuIcons. If the
    ''' cache or its version.dat is missing, or the version differs from MENUICONS_VERSION, the icon
    ''' sheet is sliced into 50×50 tiles instead. Each tile is saved as
    ''' i&lt;icon&gt;b&lt;state&gt;.png, so icon 5 in state 1 is i005b001.png. g is used only for
    ''' the progress message during a rebuild.
    ''' </summary>
    Public Sub setupmenuicons(ByRef g As Graphics)
        Dim srcrect As New Rectangle(0, 0, 50, 50)
        Dim sw As New Stopwatch
        Dim itemx As Integer, itemy As Integer
        Dim legitversionno As Boolean = False
        Dim fs As StreamWriter
        sw.Reset()
        sw.Start()
        If System.IO.Directory.Exists("\SDMemory\ADP600\Cache") = True Then
            If System.IO.Directory.Exists("\SDMemory\ADP600\Cache\MenuIcons") = True Then
                If System.IO.File.Exists("\SDMemory\ADP600\Cache\MenuIcons\version.dat") Then
                    Dim fileStreamReader As StreamReader = New StreamReader("\SDMemory\ADP600\Cache\MenuIcons\version.dat")
                    Dim versionstr As String = fileStreamReader.ReadLine()
                    fileStreamReader.Close()
                    ' version.dat holds "MenuIcons " (10 characters) followed by the version, so
                    ' the text is read from position 10. Shorter content counts as no match.
                    If versionstr.Length >= 15 Then
                        versionstr = versionstr.Substring(10)
                        If versionstr = MENUICONS_VERSION Then
                            legitversionno = True
                        End If
                    End If
                End If
            Else
                System.IO.Directory.CreateDirectory("\SDMemory\ADP600\Cache\MenuIcons")
            End If
        Else
            System.IO.Directory.CreateDirectory("\SDMemory\ADP600\Cache")
            System.IO.Directory.CreateDirectory("\SDMemory\ADP600\Cache\MenuIcons")
        End If
        If legitversionno Then
            For itemx = 0 To UBound(bmmenuicons, 1) - 1
                For itemy = 0 To 9
                    bmmenuicons(itemx, itemy) = New Bitmap("\SDMemory\ADP600\Cache\MenuIcons\i" & itemx.ToString("000") & "b" & itemy.ToString("000") & ".png")
                Next
            Next
        Else
            Dim imageFormat As System.Drawing.Imaging.ImageFormat
            imageFormat = System.Drawing.Imaging.ImageFormat.Png
            ' Each read of My.Resources.menuicons makes a new full-size bitmap: read it once.
            Dim menuicons As Bitmap = My.Resources.menuicons
            For itemx = 0 To UBound(bmmenuicons, 1) - 1
                For itemy = 0 To 9
                    bmmenuicons(itemx, itemy) = New Bitmap(50, 50)
                    Dim tempg As Graphics = Graphics.FromImage(bmmenuicons(itemx, itemy))
                    Dim trgtrect As Rectangle
                    trgtrect = New Rectangle(itemy * 50, itemx * 50, 50, 50)
                    ' In this DrawImage(image, destination, source, unit) call, srcrect (0, 0, 50,
                    ' 50) is the destination inside the tile and trgtrect is the area read from
                    ' the sheet, whatever the names suggest.
                    tempg.DrawImage(menuicons, srcrect, trgtrect, GraphicsUnit.Pixel)
                    bmmenuicons(itemx, itemy).Save("\SDMemory\ADP600\Cache\MenuIcons\i" & itemx.ToString("000") & "b" & itemy.ToString("000") & ".png", imageFormat)
                Next
                ' Progress is itemx / 38 × 100, shown after each row in white on black at y 218,
                ' so the last row shows 97 %.
                DrawPopupMessage(g, "Please wait, updating graphics (" & ((itemx / UBound(bmmenuicons, 1)) * 100).ToString("0") & "%)...", ftmenuvalue, "", True, True, False, True, 218)
            Next
            ' version.dat is written only after every tile has been saved, so an interrupted
            ' rebuild leaves no matching version and is run again at the next start.
            fs = New StreamWriter("\SDMemory\ADP600\Cache\MenuIcons\version.dat", False)
            fs.WriteLine("MenuIcons " & MENUICONS_VERSION)
            fs.Close()
            Thread.Sleep(250)
        End If
        sw.Stop()
    End Sub

    ''' <summary>
    ''' Cuts the blank-button sheet into 27×27 cells. The state is the column (x = 27 × state) and
    ''' the colour is the row (y = 27 × colour), stored as bmbuttonsblank(colour, state). This must
    ''' run before any button, scroll bar or buttoncolours call, because all of them read these
    ''' bitmaps.
    ''' </summary>
    Public Sub setupbmbuttonsblank()
        Dim item1 As Integer
        Dim item2 As Integer

        Dim trgtrect As New Rectangle(0, 0, 27, 27)
        Dim srcrect As Rectangle
        For item1 = 0 To 2
            For item2 = 0 To 7
                bmbuttonsblank(item2, item1) = New Bitmap(27, 27)
                Dim tempg As Graphics = Graphics.FromImage(bmbuttonsblank(item2, item1))
                srcrect = New Rectangle(item1 * 27, item2 * 27, 27, 27)
                tempg.DrawImage(My.Resources.buttons_blank, trgtrect, srcrect, GraphicsUnit.Pixel)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Makes the two images of a two-state button from the same text. The up image uses the enabled
    ''' text brush on backup, and the down image uses the grey brush on backdown.
    ''' </summary>
    Public Sub drawbuttons(ByRef targetup As Bitmap, ByRef targetdown As Bitmap, ByRef backup As Image, ByRef backdown As Image, ByVal content As String, ByRef textfont As Font, Optional ByVal minicontent As String = "")
        drawbutton(targetup, backup, content, sbenabledtext, textfont, minicontent)
        drawbutton(targetdown, backdown, content, sbdisabledtext, textfont, minicontent)
    End Sub

    Public Sub drawiconbutton(ByRef picTarget As PictureBox, ByVal buttonstate As Integer, ByVal buttontext As String, ByVal buttonicon As Integer, ByVal iconleft As Boolean, ByVal buttoncolour As Integer)
        ' Draws into a new bitmap the size of the picture box and sets it as the box's image.
        Dim bm As New Bitmap(picTarget.Width, picTarget.Height)
        drawiconbutton(bm, buttonstate, buttontext, buttonicon, iconleft, buttoncolour)
        picTarget.Image = bm
    End Sub

    ''' <summary>
    ''' Draws the blank button of the given colour and state (0 disabled, 1 up, 2 down) with a 50×50
    ''' menu icon 13 px in from the left or right edge and the text centred in the rest. Icon 0
    ''' draws no icon; with empty text the icon is centred.
    ''' </summary>
    Public Sub drawiconbutton(ByRef bmtarget As Bitmap, ByVal buttonstate As Integer, ByVal buttontext As String, ByVal buttonicon As Integer, ByVal iconleft As Boolean, ByVal buttoncolour As Integer)
        Dim textleft As Integer = 13
        Dim textwidth As Integer = bmtarget.Width - 26
        Dim iconx As Integer
        drawblankbutton(bmtarget, bmbuttonsblank(buttoncolour, buttonstate))
        Dim g As Graphics = Graphics.FromImage(bmtarget)
        If buttonicon > 0 Then
            If buttontext = "" Then
                iconx = CInt((bmtarget.Width - 50) / 2)
            ElseIf iconleft Then
                iconx = 13
                textleft = 13 + 50
            Else
                iconx = bmtarget.Width - 13 - 50
            End If
            ' When there is text beside the icon, the icon takes 50 px from the text area. With
            ' the icon on the right, the text still starts at x 13 and just ends 50 px earlier.
            If buttontext <> "" Then textwidth -= 50
            g.DrawImage(bmmenuicons(buttonicon, buttonstate), iconx, CInt((bmtarget.Height - 50) / 2))
        End If
        If buttontext <> "" Then
            drawbuttontext(g, buttontext, ftmenubutton, buttonstate, buttoncolour, New Rectangle(textleft, 0, textwidth, bmtarget.Height), True, True)
        End If
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Draws text trimmed to the width of area and centred in its height, either centred across
    ''' the area or from its left edge, white on an enabled face and grey on a disabled one, in a
    ''' glow of the face colour.
    ''' </summary>
    Private Sub drawbuttontext(ByRef g As Graphics, ByVal text As String, ByVal ft As Font, ByVal buttonstate As Integer, ByVal buttoncolour As Integer, ByVal area As Rectangle, ByVal centred As Boolean, ByVal darkenbackground As Boolean)
        Dim textbrush As SolidBrush = sbenabledtext
        If buttonstate = BUTTON_DISABLED Then textbrush = sbdisabledtext
        ' Returns without drawing for empty text, or for an area no wider than "...", because
        ' trimstring could not fit even the ellipsis there.
        If String.IsNullOrEmpty(text) OrElse area.Width <= stringwidth("...", ft, g) Then Exit Sub
        trimstring(g, ft, text, "...", area.Width)
        Dim sz As SizeF = g.MeasureString(text, ft)
        Dim x As Integer = area.X
        If centred Then x = CInt(area.X + (area.Width - sz.Width) / 2)
        ' The halo colour is the face pixel of the same blank button, so the outline blends into
        ' the face of whatever colour and state is drawn.
        drawStringGlow(g, text, ft, textbrush, x, CInt(area.Y + (area.Height - sz.Height) / 2), buttoncolours(buttoncolour, buttonstate, globals.buttonpart.face), darkenbackground)
    End Sub

    ''' <summary>
    ''' Menu row: the key label (such as "1.") at the left, then the icon (none for icon 0), then
    ''' the text, which starts padding px after the icon.
    ''' </summary>
    Public Sub drawmenuiconbutton(ByRef bmtarget As Bitmap, ByVal buttonicon As Integer, ByVal colour As Integer, ByVal buttonstate As Integer, ByVal text As String, ByVal datapart As String, ByRef ft As Font, Optional ByVal padding As Integer = 20)
        Dim x As Integer = 13
        drawblankbutton(bmtarget, bmbuttonsblank(colour, buttonstate))
        Dim g As Graphics = Graphics.FromImage(bmtarget)
        If datapart <> "" Then
            ' The label is drawn left-aligned across the full width. Only its measured width, plus
            ' 6 px, moves x along for the icon and the text.
            drawbuttontext(g, datapart, ft, buttonstate, colour, New Rectangle(x, 0, bmtarget.Width - 26, bmtarget.Height), False, True)
            x += stringwidth(datapart, ft, g) + 6
        End If
        If buttonicon > 0 Then
            g.DrawImage(bmmenuicons(buttonicon, buttonstate), x, CInt((bmtarget.Height - 50) / 2))
            x += 50 + padding
        End If
        drawbuttontext(g, text, ft, buttonstate, colour, New Rectangle(x, 0, bmtarget.Width - 13 - x, bmtarget.Height), False, True)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Menu row holding a value: key label and name at the left, the value right-aligned 13 px from
    ''' the right edge. An adjustable value gets a 26 px column of up and down arrows, a 1 px line and
    ''' a 13 px gap before it; this is the zone classmenu.valuetouched answers to (upper half up,
    ''' lower half down).
    ''' </summary>
    Public Sub drawmenuvaluebutton(ByRef bmtarget As Bitmap, ByVal colour As Integer, ByVal buttonstate As Integer, ByVal text As String, ByVal value As String, ByVal indexno As Integer, ByVal adjustable As Boolean)
        Dim datapart As String = ""
        If value Is Nothing Then value = ""
        ' Index 10 is shown as "0.", and any index above 10 gets no label.
        If indexno = 10 Then indexno = 0
        If indexno < 10 Then datapart = Chr(48 + indexno) & "."
        ' First draws the blank row carrying only the label; the name and the value are then laid
        ' over it.
        drawmenuiconbutton(bmtarget, 0, colour, buttonstate, "", datapart, ftmenubutton)
        Dim g As Graphics = Graphics.FromImage(bmtarget)
        Dim valuewidth As Integer = stringwidth(value, ftmenubutton, g)
        Dim valuex As Integer = bmtarget.Width - 13 - valuewidth
        Dim namex As Integer = 13 + stringwidth(datapart, ftmenubutton, g) + 6
        Dim nameend As Integer = valuex - 13
        If adjustable Then
            ' The arrow column sits 26 px wide, to the left of a 1 px line and a 13 px gap before
            ' the value. Example: on a 60 px row q is 15, so the up arrow spans y 10 to 20 and the
            ' down arrow y 40 to 50.
            Dim arrowx As Integer = valuex - 13 - 1 - 26
            Dim arrowbrush As SolidBrush = sbenabledtext
            If buttonstate = BUTTON_DISABLED Then arrowbrush = sbdisabledtext
            Dim midx As Integer = arrowx + 13
            Dim q As Integer = CInt(bmtarget.Height / 4)
            g.FillPolygon(arrowbrush, New Point() {New Point(midx - 8, q + 5), New Point(midx + 8, q + 5), New Point(midx, q - 5)})
            g.FillPolygon(arrowbrush, New Point() {New Point(midx - 8, 3 * q - 5), New Point(midx + 8, 3 * q - 5), New Point(midx, 3 * q + 5)})
            g.DrawLine(New Pen(buttoncolours(colour, buttonstate, globals.buttonpart.bottom)), arrowx + 26, 13, arrowx + 26, bmtarget.Height - 14)
            nameend = arrowx - 6
        End If
        ' drawbuttontext draws nothing in an area no wider than "...", so a short value gets at least that room.
        drawbuttontext(g, value, ftmenubutton, buttonstate, colour, New Rectangle(valuex, 0, Math.Max(valuewidth, stringwidth("...", ftmenubutton, g)) + 1, bmtarget.Height), False, True)
        drawbuttontext(g, text, ftmenubutton, buttonstate, colour, New Rectangle(namex, 0, nameend - namex, bmtarget.Height), False, True)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Redraws a fixed button (quit or home) as an icon row straight into its picture box.
    ''' </summary>
    Public Sub drawmenuiconquitbutton(ByRef picTarget As PictureBox, ByVal buttonicon As Integer, ByVal colour As Integer, ByVal buttonstate As Integer, ByVal text As String, ByRef ft As Font, ByVal padding As Integer)
        Dim bm As New Bitmap(picTarget.Width, picTarget.Height)
        drawmenuiconbutton(bm, buttonicon, colour, buttonstate, text, "", ft, padding)
        menus.showimage(picTarget, bm)
    End Sub

    ''' <summary>
    ''' Soft key with its text centred left of an icon that sits 13 px in from the right edge, in the
    ''' user's button colour. glow darkens the halo behind the text as drawStringGlow does.
    ''' </summary>
    Public Sub drawbuttonwithimageright(ByRef bmtarget As Bitmap, ByVal buttontext As String, ByVal buttonicon As Integer, ByVal buttonstate As Integer, ByVal glow As Boolean)
        drawblankbutton(bmtarget, bmbuttonsblank(buttoncolouropt, buttonstate))
        Dim g As Graphics = Graphics.FromImage(bmtarget)
        g.DrawImage(bmmenuicons(buttonicon, buttonstate), bmtarget.Width - 13 - 50, CInt((bmtarget.Height - 50) / 2))
        ' The text area runs from x 13 to width − 76, leaving 13 px before the 50 px icon and 13
        ' px after it.
        drawbuttontext(g, buttontext, ftmenubutton, buttonstate, buttoncolouropt, New Rectangle(13, 0, bmtarget.Width - 13 - 50 - 13 - 13, bmtarget.Height), True, glow)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Scroll bar of a list showing visibleitems rows from topitem: a disabled-face track with a
    ''' handle drawn as a button in buttonstate, inset 2 px, the geometry the screens' touch code
    ''' uses. The handle is visibleitems / noofitems of the track (height less 4) long and starts
    ''' topitem / noofitems of the way down; a handle shorter than the track is wide is drawn that
    ''' long instead and placed by topitem / (noofitems - visibleitems) over the travel left.
    ''' </summary>
    Public Sub drawscrollbar(ByRef bmtarget As Bitmap, ByVal buttonstate As Integer, ByVal topitem As Integer, ByVal noofitems As Integer, ByVal visibleitems As Integer)
        Dim track As Integer = bmtarget.Height - 4
        Dim handletop As Integer = 0
        Dim handleheight As Integer = track
        If noofitems > visibleitems Then
            ' Example: a bar 200 px tall and 30 px wide, 20 items, 5 visible, top item 10. The
            ' track is 196, the handle 5/20 × 196 = 49 px and its top 10/20 × 196 = 98.
            handleheight = CInt((visibleitems / noofitems) * track)
            If handleheight < bmtarget.Width - 4 Then
                handleheight = bmtarget.Width - 4
                handletop = CInt((topitem / (noofitems - visibleitems)) * (track - handleheight))
            Else
                handletop = CInt((topitem / noofitems) * track)
            End If
        End If
        ' Rounding can put the end of the handle a pixel past the track; this pulls it back
        ' inside.
        If handletop + handleheight > track Then handletop = track - handleheight
        drawblankbutton(bmtarget, bmbuttonsblank(buttoncolouropt, BUTTON_DISABLED))
        Dim handle As New Bitmap(bmtarget.Width - 4, handleheight)
        drawblankbutton(handle, bmbuttonsblank(buttoncolouropt, buttonstate))
        Dim g As Graphics = Graphics.FromImage(bmtarget)
        g.DrawImage(handle, 2, handletop + 2)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Turns the decimal bits (4–7) of a format word into a .NET format string. &amp;H25 gives
    ''' "0.00", a word with no decimal bits gives "0", and &amp;HFF gives an empty string.
    ''' </summary>
    Public Function dformToStringFormat(ByVal dform As Integer) As String
        If dform = &HFF Then
            Return ""
        ElseIf (dform And &HF0) <> 0 Then
            Dim resol As Integer = CInt((dform And &HF0) / 16)
            Return "0." & StrDup(resol, "0")
        Else
            Return "0"
        End If
    End Function

    ''' <summary>
    ''' Drops noofcharacters from the end. A string no longer than that is returned whole, so
    ''' ("abc", 3) gives "abc".
    ''' </summary>
    Public Function trimendofstring(ByVal target As String, ByVal noofcharacters As Integer) As String
        If target.Length > noofcharacters Then
            Return target.Substring(0, target.Length - noofcharacters)
        Else
            Return target
        End If
    End Function

    ''' <summary>
    ''' Removes one character at a time until target fits maxwidth, and returns how many were
    ''' removed. The left option removes from the end of the string and the right option from its
    ''' start.
    ''' </summary>
    Public Function trimstring(ByRef target As String, ByVal source As String, ByVal maxwidth As Integer, ByVal trimside As enumtrimside, ByRef curfont As Font, ByRef g As Graphics) As Integer
        Dim newsrclen As Integer = source.Length
        Dim noofcharstrimmed As Integer = 0
        target = source
        While source.Length > 0 And stringwidth(target, curfont, g) > maxwidth
            If trimside = globals.enumtrimside.left Then
                target = target.Substring(0, target.Length - 1)
            Else
                target = target.Substring(1)
            End If
            noofcharstrimmed += 1
        End While
        Return noofcharstrimmed

    End Function

    ''' <summary>
    ''' Puts a CR at the last space before each point where the text overflows maxwidth, so
    ''' DrawString breaks the lines there. Text that already fits is returned as it is. Text with no
    ''' spaces, or an overflowing run that contains no space, is cut to one line with an ellipsis
    ''' instead.
    ''' </summary>
    Public Function trimstringbyword(ByVal source As String, ByVal maxwidth As Integer, ByRef curfont As Font, ByRef g As Graphics) As String
        Dim start As Integer
        Dim newsrclen As Integer = source.Length
        Dim item As Integer, gap As Integer
        Dim maxlen As Integer
        Dim tempstrchunk As String
        Dim chunkwidth As Single
        Dim prevsrclen As Integer = 0
        item = 1
        start = 0
        gap = 0
        tempstrchunk = ""
        If g.MeasureString(source, curfont).Width < maxwidth Then
            Return source
        End If
        If Not source.Contains(" ") Then
            Dim tempstring As String = source
            trimstring(g, curfont, tempstring, "...", maxwidth)
            Return tempstring
        End If
        While item < source.Length
            tempstrchunk = source.Substring(gap, item - gap + 1)
            chunkwidth = g.MeasureString(tempstrchunk, curfont).Width
            maxlen = item
            If chunkwidth > maxwidth Then
                If Not tempstrchunk.Contains(" ") Then
                    trimstring(g, curfont, tempstrchunk, "...", maxwidth)
                    Return tempstrchunk
                End If
                ' Walks back to the nearest space. If none is found beyond index 1, the break is
                ' forced at the overflow position, and the character there is replaced by CR.
                Do While Not (source.Substring(item, 1) = " ") And (item > 1)
                    item = item - 1
                Loop
                If item > 1 Then
                    If item < source.Length Then
                        source = source.Substring(0, item) & vbCr & source.Substring(item + 1)
                        item = item + 1
                        gap = item
                    End If
                Else
                    item = maxlen
                    source = source.Substring(0, item) & vbCr & source.Substring(item + 1)
                    item = item + 1
                    gap = item
                End If
            End If
            item += 1
        End While
        Return source
    End Function

    ''' <summary>
    ''' Cuts characters from the end until the rest plus "..." fits maxwidth, then appends "...". A
    ''' string that already fits is left unchanged.
    ''' </summary>
    Public Sub trimstring(ByRef g As Graphics, ByRef f As Font, ByRef s As String, ByVal trimaddstring As String, ByVal maxwidth As Integer)
        Dim smsize, existingssize As SizeF
        existingssize = g.MeasureString(s, f)
        If existingssize.Width > maxwidth Then
            smsize = g.MeasureString("...", f)
            Do
                s = s.Substring(0, s.Length - 1)
                existingssize = g.MeasureString(s, f)
            Loop Until smsize.Width + existingssize.Width <= maxwidth
            s &= "..."
        End If
    End Sub

    Public Function stringwidth(ByRef source As String, ByRef curfont As Font, ByRef g As Graphics) As Integer
        Return CInt(g.MeasureString(source, curfont).Width)
    End Function

    Public Sub DrawStringLeftAlign(ByRef g As Graphics, ByVal s As String, ByRef f As Font, ByRef b As SolidBrush, ByRef r As RectangleF)
        Dim cutpos As Integer
        Dim height As Integer = 22
        Dim y As Single = r.Y
        Dim tempstr As String
        Dim node() As String = {s}
        If s.Contains(vbCrLf) Then
            node = s.Split(vbCr)
        End If
        For Each tempstr In node
            tempstr = tempstr.Trim(vbLf)
            If stringwidth(tempstr, f, g) > r.Width Then
                Do While stringwidth(tempstr, f, g) > r.Width
                    cutpos = 0
                    ' Grows the prefix until it reaches the width. The step back after the loop
                    ' keeps the drawn prefix inside r.Width.
                    While (cutpos < tempstr.Length - 1) AndAlso stringwidth(tempstr.Substring(0, cutpos), f, g) < r.Width
                        cutpos += 1
                    End While
                    cutpos -= 1
                    If Not tempstr.Substring(0, cutpos).Contains(" ") And Not tempstr.Substring(0, cutpos).Contains(",") Then
                        g.DrawString(tempstr.Substring(0, cutpos), f, b, r.X, y)
                        y += height
                    ElseIf tempstr.Substring(0, cutpos).Contains(" ") Then
                        While cutpos >= 0
                            If tempstr.Substring(cutpos, 1) = " " Then
                                Exit While
                            End If
                            cutpos -= 1
                        End While
                        g.DrawString(tempstr.Substring(0, cutpos), f, b, r.X, y)
                        y += height
                        cutpos += 1
                    ElseIf tempstr.Substring(0, cutpos).Contains(",") Then
                        While cutpos >= 0
                            If tempstr.Substring(cutpos, 1) = "," Then
                                Exit While
                            End If
                            cutpos -= 1
                        End While
                        g.DrawString(tempstr.Substring(0, cutpos + 1), f, b, r.X, y)
                        y += height
                        cutpos += 1
                    End If
                    tempstr = tempstr.Substring(cutpos)
                Loop
            End If
            g.DrawString(tempstr, f, b, r.X, y)
            y += height
        Next
    End Sub

    ''' <summary>
    ''' Trims s with an ellipsis to r.Width, then draws it far-aligned so that it ends at r.X +
    ''' r.Width.
    ''' </summary>
    Public Sub DrawStringRightAlign(ByRef g As Graphics, ByVal s As String, ByRef f As Font, ByRef b As SolidBrush, ByRef r As RectangleF)   'ALIGNWIDTH
        Dim sz As SizeF
        Dim align As New StringFormat
        sz = g.MeasureString(s, f)
        align.Alignment = StringAlignment.Far
        trimstring(g, f, s, "...", CInt(r.Width))
        sz = g.MeasureString(s, f)
        g.DrawString(s, f, b, r.X + r.Width, r.Y, align)
    End Sub

    ''' <summary>
    ''' Trims s to r.Width and centres it on r.X, so r.X is the centre line of the text, not its
    ''' left edge.
    ''' </summary>
    Public Sub DrawStringCenterAlign(ByRef g As Graphics, ByVal s As String, ByRef f As Font, ByRef b As Brush, ByRef r As RectangleF)   'ALIGNWIDTH
        Dim sz As SizeF
        sz = g.MeasureString(s, f)
        trimstring(g, f, s, "...", CInt(r.Width))
        sz = g.MeasureString(s, f)
        g.DrawString(s, f, b, r.X - (sz.Width / 2), r.Y)
    End Sub

    Public Sub drawHeaderUserLoggedIn(ByRef g As Graphics)
        'header is drawn in the negative colour to the mainbackcolour during CFR activities
        'also if the default profile is logged in (their name is blank)
        Dim usertypespos As Rectangle
        Dim usertypesiconpos As Rectangle
        Dim negative As Boolean = False
        ' A profile 2 whose PIN equals the disabling PIN counts as logged in for the colour. The
        ' Count > 2 test keeps member(2) in range.
        If users.member.Count > 2 Then
            If users.member(2).pin = users.disablingpin Then
                negative = True
            End If
        End If
        If users.loggedin <> 0 Or negative Then
            ' A 31×39 square in the success colour with a 14×20 user icon cut from the usericons
            ' sheet. The icon comes from y 40 when logged in and from y 20, on the warning colour,
            ' otherwise.
            g.FillRectangle(New SolidBrush(COLOUR_HEADER_SUCCESS), 0, 0, 31, 39)
            usertypespos = New Rectangle(0, 40, 14, 20)
        Else
            g.FillRectangle(New SolidBrush(COLOUR_HEADER_WARNING), 0, 0, 31, 39)
            usertypespos = New Rectangle(0, 20, 14, 20)
        End If
        usertypesiconpos = New Rectangle(9, 14, 14, 20)
        g.DrawImage(My.Resources.bm_usericons, usertypesiconpos, usertypespos, GraphicsUnit.Pixel)
    End Sub

    ''' <summary>
    ''' For the DATA right, a profile 2 whose PIN equals users.disablingpin is logged in with no PIN
    ''' prompt and access is granted. Otherwise the user logs in through users.login and must have
    ''' requiredright among the bits of their rights. A logged-in user without that right sees the
    ''' rights message and gets False.
    ''' </summary>
    Public Function login(ByVal requiredright As classusers.enumrights) As Boolean
        Dim result As Boolean = False
        Dim data_allowed As Boolean = False
        If requiredright = classusers.enumrights.DATA Then    ''v 2.0.13 complete 171121
            If users.member(2).pin = users.disablingpin Then
                data_allowed = True
                users.loginuser(2, "")
                result = True
            End If
        End If
        If Not data_allowed Then
            If users.login(menus.title) Then
                If users.member(users.loggedin).rights And requiredright Then
                    result = True
                Else
                    msgpopup.showdialog(lang.dialogs(9), lang.dialogs(128) & lang.dialogs(129), lang.keyrefs(1) & ",,,", 1, False, False, False, False, False, True)
                End If
            End If
        End If
        Return result
    End Function

    Public Sub drawHeaderPeltierData(ByRef g As Graphics)
        ' Static locals keep their values from one call to the next. animstep drives the
        ' animation. duplicateerrorentry lets a probe error reach the system log only once, until
        ' a draw without an error clears it.
        Static animstep As Integer
        Static duplicateerrorentry As Boolean
        Dim icon As Integer = -1
        Dim backcolour As Color = COLOUR_PALETTE_XYLEMGREEN
        Dim solidbrushback As SolidBrush
        Dim iconposcolourline As Integer
        ' The status is recalculated only when config.temp.mode is set; otherwise the status from
        ' the last calculation is drawn.
        If config.temp.mode Then
            digitec.calcstatus()
        End If
        If digitec.status = classDigiTEC.statuses.stable Then
            solidbrushback = New SolidBrush(COLOUR_HEADER_SUCCESS)
            iconposcolourline = 2
        ElseIf digitec.status = classDigiTEC.statuses.unstable Or digitec.status = classDigiTEC.statuses.startingup Or digitec.status = classDigiTEC.statuses.notready Then
            solidbrushback = New SolidBrush(COLOUR_HEADER_WARNING)
            iconposcolourline = 1
        Else
            solidbrushback = New SolidBrush(COLOUR_HEADER_DANGER)
            iconposcolourline = 0
        End If
        g.FillRectangle((solidbrushback), 0, 43, 130, 31)
        g.DrawImage(bm_peltiericons(0, iconposcolourline), 8, 49)
        If digitec.status = classDigiTEC.statuses.stable Then
            icon = 5
        ElseIf digitec.status = classDigiTEC.statuses.unstable Then
            If animstep = 0 Then
                icon = 1
            ElseIf animstep = 1 Then
                icon = 2
            ElseIf animstep = 2 Then
                icon = 3
            Else
                icon = 4
            End If
            animstep += 1
            If animstep > 3 Then animstep = 0
        ElseIf digitec.status = classDigiTEC.statuses.notready Or digitec.status = classDigiTEC.statuses.errors Then
            icon = 6
        Else
            icon = 1
        End If

        g.DrawImage(bm_peltiericons(icon, iconposcolourline), 20, 49)

        If digitec.status = classDigiTEC.statuses.errors Then
            g.DrawString("Check probes", ftsmallnarrowfont, New SolidBrush(Color.White), 34, 48)
            If Not duplicateerrorentry Then
                syslog.add(classsyslog.types.error, "Temperature probe error.")
                duplicateerrorentry = True
            End If
        Else
            ' Draws up to 96 recent temperatures (130 − 34 px, one per pixel) as a line on a 31 px
            ' panel. It adds dotted lines at the setpoint and at setpoint ± ticktol, and shows the
            ' setpoint and the current temperature right-aligned to x 79. The scale always covers
            ' at least setpoint ± 2 × ticktol, so a steady trace stays near the middle.
            If config.service.tempminitrace Then
                Dim tracesize As Integer = 34
                Dim tracecolour As New Pen(Color.White, 2)
                Dim tempbm As New Bitmap(130 - tracesize, 31)
                Dim tempg As Graphics = Graphics.FromImage(tempbm)

                Dim pntcount As Integer = digitec.noofprevioustemps
                If pntcount > 130 - tracesize Then pntcount = 130 - tracesize

                tempg.Clear(solidbrushback.Color)
                Dim highest As Single = digitec.previoustemps(0, 0), lowest As Single = digitec.previoustemps(0, 0)
                Dim item As Integer
                For item = 1 To pntcount - 1
                    If digitec.previoustemps(0, item) < lowest Then
                        lowest = digitec.previoustemps(0, item)
                    ElseIf digitec.previoustemps(0, item) > highest Then
                        highest = digitec.previoustemps(0, item)
                    End If
                Next
                If lowest > (digitec.setpoint - (digitec.ticktol * 2)) Then
                    lowest = digitec.setpoint - (digitec.ticktol * 2)
                End If
                If highest < (digitec.setpoint + (digitec.ticktol * 2)) Then
                    highest = digitec.setpoint + (digitec.ticktol * 2)
                End If
                ' y = 30 − (value − lowest) / (highest − lowest) × 30, so lowest maps to row 30
                ' and highest to row 0. Example: setpoint 20 and ticktol 0.5, with readings
                ' between 19 and 21, put the setpoint line at 15. The tolerance lines land at 7.5,
                ' which CInt makes 8, and at 22.5, which it makes 22.
                Dim setposupper As Integer = CInt(30 - ((((digitec.setpoint + digitec.ticktol) - lowest) / (highest - lowest)) * 30))
                Dim setposmid As Integer = CInt(30 - ((digitec.setpoint - lowest) / (highest - lowest) * 30))
                Dim setposlower As Integer = CInt(30 - ((((digitec.setpoint - digitec.ticktol) - lowest) / (highest - lowest)) * 30))

                If setposupper < 0 Then setposupper = 0
                If setposupper > 30 Then setposupper = 30
                If setposmid < 0 Then setposmid = 0
                If setposmid > 30 Then setposmid = 30
                If setposlower < 0 Then setposlower = 0
                If setposlower > 30 Then setposlower = 30
                ' Every second pixel is set, which gives 48 dots across the 96 px width.
                For item = 0 To CInt(((130 - tracesize) / 2) - 1)
                    tempbm.SetPixel(item * 2, setposupper, Color.White)
                    tempbm.SetPixel(item * 2, setposmid, Color.White)
                    tempbm.SetPixel(item * 2, setposlower, Color.White)
                Next

                If pntcount > 2 Then
                    Dim tempsetpos, tempnextsetpos As Integer
                    For item = 0 To pntcount - 2
                        tempsetpos = CInt(30 - ((digitec.previoustemps(0, item) - lowest) / (highest - lowest) * 30))
                        tempnextsetpos = CInt(30 - ((digitec.previoustemps(0, item + 1) - lowest) / (highest - lowest) * 30))
                        If tempsetpos < 0 Then tempsetpos = 0
                        If tempsetpos > 30 Then tempsetpos = 30
                        tempg.DrawLine(tracecolour, item, tempsetpos, item + 1, tempnextsetpos)
                    Next
                End If
                Dim tempstr As String
                tempstr = digitec.setpoint.ToString("0.0") & "A"
                Dim sz As SizeF = tempg.MeasureString(tempstr, ftsmallnarrowfont)
                drawStringGlow(tempg, tempstr, ftsmallnarrowfont, New SolidBrush(Color.White), CInt(79 - sz.Width), -2, solidbrushback.Color, False)
                tempstr = digitec.tempdegc(0).ToString("0.00")
                sz = tempg.MeasureString(tempstr, ftsmallnarrowfont)
                drawStringGlow(tempg, tempstr, ftsmallnarrowfont, New SolidBrush(Color.White), CInt(79 - sz.Width), 12, solidbrushback.Color, False)
                g.DrawImage(tempbm, tracesize, 43)
                duplicateerrorentry = False
            Else
                ' Without the trace, the panel shows the selected method's settemp and the current
                ' probe reading. It shows "--.-" when the selection is past the end of the method
                ' list, and "-.--" when the probe value equals −99.
                Dim currtemp As String
                duplicateerrorentry = False
                currtemp = "--.-"
                If Not methods Is Nothing Then
                    If Not methods.selected >= methods.items.Count Then
                        currtemp = methods.items(methods.selected).settemp.ToString("0.0")
                    End If
                End If
                g.DrawString(currtemp, ftsmallnarrowfont, New SolidBrush(Color.White), 38, 48)
                currtemp = "-.--"
                If digitec.tempdegc(0) <> -99 Then
                    currtemp = digitec.tempdegc(0).ToString("0.00")
                End If
                g.DrawString(currtemp, ftsmallnarrowfont, New SolidBrush(Color.White), 38 + 38, 48)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the top 130×39 of the panel. The day and a month name, both taken from lang.names
    ''' indexed by month, are right-aligned in a 62 px box; HH:mm follows at x 77. Date format 0
    ''' puts the day first and any other format puts the month first. timeonly moves both strings 19
    ''' px down.
    ''' </summary>
    Public Sub drawHeaderTime(ByRef g As Graphics, ByVal backcolour As Color, Optional ByVal timeonly As Boolean = False)
        Dim currtime As DateTime = Now, tempint As Integer
        Dim titlemod As Integer = 0
        If backcolour = COLOUR_HEADER_SUCCESS Then
            tempint = 2
        ElseIf backcolour = COLOUR_HEADER_WARNING Then
            tempint = 1
        Else
            tempint = 0
        End If
        Dim datestr As String
        datestr = ""
        Dim pos As Rectangle
        Dim f As StringFormat
        If timeonly Then
            titlemod = 19
        End If
        g.FillRectangle(New SolidBrush(backcolour), 0, 0, 130, 39)
        datestr = currtime.ToString("dd")
        If config.datetime.format = 0 Then
            datestr &= "-" & lang.names(352 + (currtime.Month - 1))
        Else
            datestr = lang.names(352 + (currtime.Month - 1)) & "-" & datestr
        End If
        pos = New Rectangle(8, 13 + titlemod, 62, 20)
        f = New StringFormat
        f.Alignment = StringAlignment.Far
        g.DrawString(datestr, ftsmallnarrowfont, stdbrushwhite, pos, f)
        g.DrawString(currtime.ToString("HH:mm"), ftsmallnarrowfont, New SolidBrush(Color.White), 8 + 60 + 9, 13 + titlemod)

    End Sub

    ''' <summary>
    ''' Fills the panel right of x 35 (95 px wide) and centres text in it at y 13. The left 35 px
    ''' are left as they were.
    ''' </summary>
    Public Sub drawHeaderTimeWarning(ByRef g As Graphics, ByVal backcolour As Color, ByVal text As String)
        Dim currtime As DateTime = Now, tempint As Integer
        If backcolour = COLOUR_HEADER_SUCCESS Then
            tempint = 2
        ElseIf backcolour = COLOUR_HEADER_WARNING Then
            tempint = 1
        Else
            tempint = 0
        End If
        g.FillRectangle(New SolidBrush(backcolour), 35, 0, 95, 39)
        g.DrawString(text, ftsmallnarrowfont, New SolidBrush(Color.White), 35 + ((95 - g.MeasureString(text, ftsmallnarrowfont).Width) / 2), 13)
    End Sub

    ''' <summary>
    ''' Each part names one sample pixel of a 27×27 blank button: face (13,13), top (13,0), left
    ''' (0,13), bottom (13,26) and right (26,13).
    ''' </summary>
    Public Enum buttonpart As Byte
        face
        top
        left
        bottom
        right
    End Enum

    ''' <summary>
    ''' Reads the sample pixel of bmbuttonsblank(colour, state), so text halos and divider lines
    ''' always match the loaded button sheet. Case Else returns the right edge.
    ''' </summary>
    Public Function buttoncolours(ByVal buttoncolour As Integer, ByVal buttonstate As Integer, ByVal part As buttonpart) As Color
        Select Case part
            Case globals.buttonpart.face
                buttoncolours = bmbuttonsblank(buttoncolour, buttonstate).GetPixel(13, 13)
            Case globals.buttonpart.top
                buttoncolours = bmbuttonsblank(buttoncolour, buttonstate).GetPixel(13, 0)
            Case globals.buttonpart.left
                buttoncolours = bmbuttonsblank(buttoncolour, buttonstate).GetPixel(0, 13)
            Case globals.buttonpart.bottom
                buttoncolours = bmbuttonsblank(buttoncolour, buttonstate).GetPixel(13, 26)
            Case Else
                buttoncolours = bmbuttonsblank(buttoncolour, buttonstate).GetPixel(26, 13)
        End Select
    End Function

    ''' <summary>
    ''' Stretches a 27×27 button image to any size. It fills the target with the face colour and
    ''' copies the four 13×13 corners from source offsets 0 and 14, which skips the middle column
    ''' and row 13. It then paints 2 px edges between the corners in the top, left, bottom and right
    ''' sample colours.
    ''' </summary>
    Public Sub drawblankbutton(ByRef targetbm As Bitmap, ByRef sourcebm As Bitmap)
        Dim facecolour As Color
        Dim leftcolour As Color
        Dim topcolour As Color
        Dim bottomcolour As Color
        Dim rightcolour As Color
        facecolour = sourcebm.GetPixel(13, 13)
        topcolour = sourcebm.GetPixel(13, 0)
        leftcolour = sourcebm.GetPixel(0, 13)
        bottomcolour = sourcebm.GetPixel(13, 26)
        rightcolour = sourcebm.GetPixel(26, 13)
        Dim g As Graphics = Graphics.FromImage(targetbm)
        g.Clear(facecolour)
        Dim tgtrect As Rectangle
        Dim srcrect As Rectangle

        tgtrect = New Rectangle(0, 0, 13, 13)
        srcrect = New Rectangle(0, 0, 13, 13)
        g.DrawImage(sourcebm, tgtrect, srcrect, GraphicsUnit.Pixel)
        tgtrect = New Rectangle(targetbm.Width - 13, 0, 13, 13)
        srcrect = New Rectangle(14, 0, 13, 13)
        g.DrawImage(sourcebm, tgtrect, srcrect, GraphicsUnit.Pixel)
        tgtrect = New Rectangle(0, targetbm.Height - 13, 13, 13)
        srcrect = New Rectangle(0, 14, 13, 13)
        g.DrawImage(sourcebm, tgtrect, srcrect, GraphicsUnit.Pixel)
        tgtrect = New Rectangle(targetbm.Width - 13, targetbm.Height - 13, 13, 13)
        srcrect = New Rectangle(14, 14, 13, 13)
        g.DrawImage(sourcebm, tgtrect, srcrect, GraphicsUnit.Pixel)
        g.FillRectangle(New SolidBrush(topcolour), 13, 0, targetbm.Width - 26, 2)
        g.FillRectangle(New SolidBrush(leftcolour), 0, 13, 2, targetbm.Height - 26)
        g.FillRectangle(New SolidBrush(bottomcolour), 13, targetbm.Height - 2, targetbm.Width - 26, 2)
        g.FillRectangle(New SolidBrush(rightcolour), targetbm.Width - 2, 13, 2, targetbm.Height - 26)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a stretched blank button and centres content on it, with a darkened halo in the face
    ''' colour. minicontent, if given, is drawn in grey, 10 pt bold, 10 px from the bottom-right
    ''' corner.
    ''' </summary>
    Public Sub drawbutton(ByRef targetbm As Bitmap, ByRef backbm As Bitmap, ByVal content As String, ByRef textcolour As SolidBrush, ByRef textfont As Font, Optional ByVal minicontent As String = "")
        Dim facecolour As Color
        Dim g As Graphics = Graphics.FromImage(targetbm)
        Dim sz As SizeF = g.MeasureString(content, textfont)
        facecolour = backbm.GetPixel(13, 13)
        g = Graphics.FromImage(targetbm)
        drawblankbutton(targetbm, backbm)
        sz = g.MeasureString(content, textfont)
        drawStringGlow(g, content, textfont, textcolour, CInt((targetbm.Width - sz.Width) / 2), CInt((targetbm.Height - sz.Height) / 2), facecolour, True)

        If minicontent <> "" Then
            Dim ft As New Font("Arial", 10, FontStyle.Bold)
            sz = g.MeasureString(minicontent, ft)
            drawStringGlow(g, minicontent, ft, New SolidBrush(Color.Gray), CInt(targetbm.Width - sz.Width - 10), CInt(targetbm.Height - sz.Height - 10), facecolour, True)
        End If
        g.Dispose()
    End Sub


    ''' <summary>
    ''' The index-number form: 1 to 9 label themselves, 10 becomes "0.", and anything above 10 gets
    ''' no label. An idbitmap is drawn as a 50×50 image 13 px in from the right and 13 px down. Its
    ''' 1 px frame uses the button's bottom colour on the top and left and its top colour on the
    ''' bottom and right.
    ''' </summary>
    Public Sub drawmenuiconbutton(ByRef bmtarget As Bitmap, ByVal buttonicon As Integer, ByVal colour As Integer, ByVal buttonstate As Integer, ByVal text As String, ByVal indexno As Integer, ByRef ft As Font, Optional ByVal padding As Integer = 20, Optional ByRef idbitmap As Bitmap = Nothing)
        Dim datapart As String = ""
        If indexno = 10 Then
            indexno = 0
        End If
        If indexno < 10 Then
            datapart = Chr(48 + indexno) & "."
        End If
        drawmenuiconbutton(bmtarget, buttonicon, colour, buttonstate, text, datapart, ft, padding)
        If Not idbitmap Is Nothing Then
            Dim colour1 As Color
            Dim colour2 As Color
            colour1 = buttoncolours(colour, buttonstate, globals.buttonpart.bottom)
            colour2 = buttoncolours(colour, buttonstate, globals.buttonpart.top)
            Dim idgraphic As Graphics
            Dim startx As Integer = bmtarget.Width - 50 - 13
            Dim starty As Integer = 13
            idgraphic = Graphics.FromImage(bmtarget)
            idgraphic.DrawLine(New Pen(colour1), startx - 1, starty - 1, startx + 50, starty - 1)
            idgraphic.DrawLine(New Pen(colour1), startx - 1, starty - 1, startx - 1, starty + 50)
            idgraphic.DrawLine(New Pen(colour2), startx - 1, starty + 50, startx + 50, starty + 50)
            idgraphic.DrawLine(New Pen(colour2), startx + 50, starty - 1, startx + 50, starty + 50)
            idgraphic.DrawImage(idbitmap, startx, starty)
            idgraphic.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Builds a font sized in pixels: height is Fix(size × 96/130 × 1.9), and a weight of 600 or
    ''' more makes it bold. Example: size 15, as drawsourcedata passes, gives Fix(21.046…) = 21 px.
    ''' </summary>
    Public Function CreateFont(ByVal family As String, ByVal size As Integer, ByVal weight As LogFontWeight, ByVal quality As LogFontQuality) As System.Drawing.Font
        Dim lf As New LogFont
        lf.Height = CInt(Fix(size * (96 / 130) * 1.9))
        lf.Width = 0
        lf.Escapement = 0
        lf.Orientation = lf.Escapement
        lf.Weight = weight
        lf.Italic = 0
        lf.Underline = 0
        lf.StrikeOut = 0
        lf.CharSet = LogFontCharSet.Default
        lf.OutPrecision = LogFontPrecision.Default
        lf.ClipPrecision = LogFontClipPrecision.Default
        lf.Quality = quality
        lf.PitchAndFamily = LogFontPitchAndFamily.Default
        lf.FaceName = family
        Return New System.Drawing.Font(lf.FaceName, lf.Height, If(lf.Weight >= 600, System.Drawing.FontStyle.Bold, System.Drawing.FontStyle.Regular), System.Drawing.GraphicsUnit.Pixel)
    End Function

    ''' <summary>
    ''' With PIN-based selection (pinonly or userpin), the PIN form is shown with RFID allowed and
    ''' its result is returned. entered is updated unless the user quit. Otherwise a text entry of
    ''' up to 24 characters is used: fully hidden at cfr protection and showing only the last
    ''' character otherwise. Afterwards the shared alphain is put back to shown entry, no case
    ''' choice and no change button.
    ''' </summary>
    Public Function passwordEntry(ByRef entered As String, ByVal title As String, ByVal caption As String, ByVal pinlength As Byte, Optional ByVal showchange As Boolean = False, Optional ByVal allowoverride As Boolean = True) As classusers.enumpasswordentryresult
        If users.selectiontype = classusers.selectiontypes.pinonly Or _
            users.selectiontype = classusers.selectiontypes.userpin Then
            frm_UIPasswordEntry.enteredpin = ""
            frm_UIPasswordEntry.pinlen = pinlength
            frm_UIPasswordEntry.title = title
            frm_UIPasswordEntry.caption = caption
            frm_UIPasswordEntry.allowrfid = True
            frm_UIPasswordEntry.allowoverride = allowoverride
            frm_UIPasswordEntry.showchange = showchange
            frm_UIPasswordEntry.ShowDialog()
            If frm_UIPasswordEntry.result <> classusers.enumpasswordentryresult.QUIT Then
                entered = frm_UIPasswordEntry.enteredpin
            End If
            passwordEntry = frm_UIPasswordEntry.result
        Else
            If users.protectionlevel = classusers.protectionlevels.cfr Then
                alphain.entrytype = classalphain.enumentrytypes.hide
            Else
                alphain.entrytype = classalphain.enumentrytypes.reveallastchr
            End If
            alphain.title = title
            alphain.caption = lang.names(415) & ":"
            alphain.showchange = showchange
            alphain.allowcase = True
            alphain.maxtextlen = 24
            alphain.text = ""
            alphain.showdialog()
            If alphain.action = classalphain.alphainaction.enter Then
                entered = alphain.text
                passwordEntry = classusers.enumpasswordentryresult.ENTER
            ElseIf alphain.action = classalphain.alphainaction.change Then
                entered = alphain.text
                passwordEntry = classusers.enumpasswordentryresult.CHANGE
            Else
                passwordEntry = classusers.enumpasswordentryresult.QUIT
            End If
            alphain.entrytype = classalphain.enumentrytypes.show
            alphain.allowcase = False
            alphain.showchange = False
        End If
    End Function

    Private Function averagecolours(ByVal colourA As Color, ByVal colourB As Color) As Color
        Dim red As Integer = CInt((CInt(colourA.R) + colourB.R) / 2)
        Dim green As Integer = CInt((CInt(colourA.G) + colourB.G) / 2)
        Dim blue As Integer = CInt((CInt(colourA.B) + colourB.B) / 2)
        If red > 255 Then red = 255
        If green > 255 Then green = 255
        If blue > 255 Then blue = 255
        Return Color.FromArgb(red, green, blue)
    End Function

    Private Function addcolours(ByVal colourA As Color, ByVal colourB As Color) As Color
        Dim red As Integer = CInt(colourA.R) + colourB.R
        Dim green As Integer = CInt(colourA.G) + colourB.G
        Dim blue As Integer = CInt(colourA.B) + colourB.B
        If red > 255 Then red = 255
        If green > 255 Then green = 255
        If blue > 255 Then blue = 255
        Return Color.FromArgb(red, green, blue)
    End Function

    ''' <summary>
    ''' Subtracts per channel and clamps at 0. drawStringGlow uses it to darken by 80 on each
    ''' channel, so (100, 150, 200) becomes (20, 70, 120).
    ''' </summary>
    Private Function subtractcolours(ByVal colourA As Color, ByVal colourB As Color) As Color
        Dim red As Integer = CInt(colourA.R) - colourB.R
        Dim green As Integer = CInt(colourA.G) - colourB.G
        Dim blue As Integer = CInt(colourA.B) - colourB.B
        If red < 0 Then red = 0
        If green < 0 Then green = 0
        If blue < 0 Then blue = 0
        Return Color.FromArgb(red, green, blue)
    End Function

    ''' <summary>
    ''' Draws the text four times, offset 1 px left, right, up and down in the halo colour, then
    ''' once in the brush on top, giving a 1 px outline. The halo is the background darkened by 80
    ''' per channel unless darkenbackgroundcolour is False.
    ''' </summary>
    Public Sub drawStringGlow(ByRef g As Graphics, ByVal text As String, ByVal font As Font, ByVal solidbrush As SolidBrush, ByVal x As Integer, ByVal y As Integer, ByVal backgroundcolour As Color, Optional ByVal darkenbackgroundcolour As Boolean = True)
        Dim tempbackgroundcolour As Color = backgroundcolour
        If darkenbackgroundcolour Then
            tempbackgroundcolour = subtractcolours(backgroundcolour, Color.FromArgb(80, 80, 80))
        End If
        Dim tempbrush As New SolidBrush(tempbackgroundcolour)
        g.DrawString(text, font, tempbrush, x - 1, y)
        g.DrawString(text, font, tempbrush, x + 1, y)
        g.DrawString(text, font, tempbrush, x, y - 1)
        g.DrawString(text, font, tempbrush, x, y + 1)
        g.DrawString(text, font, solidbrush, x, y)
    End Sub


    ''' <summary>
    ''' Rectangle form. The halo is always the darkened background, and its four copies are placed
    ''' from the rectangle's X and Y only.
    ''' </summary>
    Public Sub drawStringGlow(ByRef g As Graphics, ByVal text As String, ByVal font As Font, ByVal solidbrush As SolidBrush, ByVal layoutRectangle As RectangleF, ByVal backgroundcolour As Color)
        Dim lightercolour As Color
        lightercolour = subtractcolours(backgroundcolour, Color.FromArgb(80, 80, 80))
        Dim tempbrush As New SolidBrush(lightercolour)
        g.DrawString(text, font, tempbrush, layoutRectangle.X - 1, layoutRectangle.Y)
        g.DrawString(text, font, tempbrush, layoutRectangle.X + 1, layoutRectangle.Y)
        g.DrawString(text, font, tempbrush, layoutRectangle.X, layoutRectangle.Y - 1)
        g.DrawString(text, font, tempbrush, layoutRectangle.X, layoutRectangle.Y + 1)
        g.DrawString(text, font, solidbrush, layoutRectangle)
    End Sub

    ''' <summary>
    ''' Checks methods.selected for the current mode. With methods off, only 0 is valid. With
    ''' methods on and hidenom set, indices from 2 up inside the list are valid, or 0 when the list
    ''' has fewer than two items. With methods on and hidenom clear, any index inside the list is
    ''' valid.
    ''' </summary>
    Public Function validateselectedmethod() As Boolean
        If methods.usemethods Then
            If methods.hidenom Then
                If (methods.items.Count >= 2) And _
                    (methods.selected >= 2) And _
                    (methods.selected < methods.items.Count) Then
                    Return True
                ElseIf (methods.items.Count < 2) Then
                    If methods.selected = 0 Then
                        Return True
                    End If
                    Return False
                End If
                Return False
            Else
                If (methods.selected >= 0) And (methods.selected < methods.items.Count) Then
                    Return True
                End If
                Return False
            End If
        Else
            If methods.selected <> 0 Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' UTF-8 bytes of the string, used by the USB printer path.
    ''' </summary>
    Public Function String2Bytes(ByVal str As String) As Byte()
        Dim encoder As UTF8Encoding = New UTF8Encoding()
        Dim bytes As Byte() = encoder.GetBytes(str)
        Return bytes
    End Function


    Public Function sendstringtoprinter(ByVal indata As String) As Boolean ' to the printer recording is set to
        ' Sends to the printer chosen in config.record.printer.
        Return sendstringtoprinter(indata, config.record.printer)
    End Function
    ''' <summary>
    ''' Turns the two-character escapes \r and \n, in either case, into CR and LF, and keeps the
    ''' second character of any other backslash pair, so \x gives x. It then sends by printer
    ''' setting: 2 USB, 1 the serial port ComPort1, 4 the network stream. Returns False when the USB
    ''' driver accepts fewer bytes than were sent, or when the network write fails or cannot be
    ''' made.
    ''' </summary>
    Public Function sendstringtoprinter(ByVal indata As String, ByRef printer As Byte) As Boolean
        Dim searchpos As Integer, tempchar As Char
        Dim charcode As Boolean = False, outstring As String = "", tempoutstring As String, tempinstring As String
        Dim datasent As Boolean = True
        tempoutstring = ""
        tempinstring = ""
        searchpos = 0
        Do While searchpos < indata.Length
            tempchar = CChar(indata.Substring(searchpos, 1))
            If charcode Then
                If UCase(tempchar) = "R" Then
                    tempchar = ControlChars.Cr
                ElseIf UCase(tempchar) = "N" Then
                    tempchar = ControlChars.Lf
                End If
                charcode = False
            Else
                If tempchar = "\" Then
                    charcode = True
                End If
            End If
            If Not charcode Then
                outstring &= tempchar
            End If
            searchpos += 1
        Loop
        ' Degree signs become an apostrophe, the same character the printout labels use in 'C.
        outstring = outstring.Replace("°", "'")
        If config.service.usezebraprinter Then
        ElseIf printer = 2 Then
            Dim result As Integer
            Dim datain() As Byte = String2Bytes(outstring)
            result = USB_Printer_Print(datain.Length, datain)
            If result <> datain.Length Then
                datasent = False
            End If
        ElseIf printer = 1 Then
            ComPort1.Write(outstring)
        ElseIf printer = 4 Then
            Try
                ' Writes only while the client is connected and the stream can write. An
                ' exception, for example from a client that is Nothing, returns False.
                If NetworkPrinterPort.Client.Connected Then
                    If NetworkPrintedStream.CanWrite = True Then
                        Dim sendBytes As [Byte]() = Encoding.ASCII.GetBytes(outstring)
                        NetworkPrintedStream.Write(sendBytes, 0, sendBytes.Length)
                    Else
                        datasent = False
                    End If
                End If
            Catch ex As Exception
                datasent = False
            End Try
        End If
        Return datasent
    End Function

    Public Sub sendformfeedtoprinter()
        sendformfeedtoprinter(config.record.printer)
    End Sub
    ''' <summary>
    ''' The form feed (byte 12) goes to the USB printer only. Other settings receive nothing.
    ''' </summary>
    Public Sub sendformfeedtoprinter(ByRef printer As Byte)
        If printer = 2 Then
            Dim result As Integer
            Dim datain() As Byte = {12}
            result = USB_Printer_Print(datain.Length, datain)
        End If
    End Sub

    ''' <summary>
    ''' Prints three lines: time with date, reading with its scale, and temperature. sb is emptied
    ''' after each line so it can be reused. The temperature format comes from statresults.method,
    ''' not from an argument.
    ''' </summary>
    Public Sub printoutdatacompact(ByRef sb As StringBuilder, ByVal time As String, ByVal vdate As String, ByVal selectedscale As String, ByVal reading As Single, ByVal numformat As Integer, ByVal temp As Single)
        sb.AppendFormat("Time:  {0} {1}\r\n", time, config.datetime.datestrformat(vdate))
        sendstringtoprinter(sb.ToString, config.record.printer)
        sb.Length = 0
        sb.AppendFormat("Reading: ({0})    {1}\r\n", selectedscale, formatreading(reading, numformat))
        sendstringtoprinter(sb.ToString, config.record.printer)
        sb.Length = 0
        sb.AppendFormat("Temp:    ('C)  {0,6:" & statresults.method.resoltempstring & "}\r\n\r\n", temp)
        sendstringtoprinter(sb.ToString, config.record.printer)
        sb.Length = 0

    End Sub

    ''' <summary>
    ''' Prints the result header for a 24-column printer. It gives the model suffix after its first
    ''' three characters with the serial, the location when set, today's date if asked, a
    ''' service-overdue banner, and the last zero and span. The scale, tc, settemp and wavelength
    ''' follow on separate lines for method 0. Any other method gets its name line with the ids in
    ''' brackets.
    ''' </summary>
    Public Sub print24columnheader(ByVal printdate As Boolean, ByVal result As classresult, ByVal printer As Byte)
        Dim equationtype As optics.classcalib.classcalibwavelen
        Dim currenttime As DateTime
        Dim stringtoprint As String
        Dim sb As New StringBuilder()
        Dim scale, tc As String

        currenttime = Now
        stringtoprint = currenttime.ToString(config.datetime.currentdateformat)
        sb.AppendFormat("ADP{0} Serial {1}\r\n", instrument.model.Substring(3), result.serialno)
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0
        If Not config.glp.instrlocation = "-" And Not config.glp.instrlocation = "" Then
            sendstringtoprinter(format24coldata("Location:", config.glp.instrlocation, 0, 10), printer)
        End If
        If printdate Then
            sb.AppendFormat("Date:   {0}\r\n", stringtoprint)
            sendstringtoprinter(sb.ToString, printer)
            sb.Length = 0
        End If
        'print out a Service Overdue message if the service is overdue
        If result.servicestatus.ToLower.Contains("overdue") Then
            sendstringtoprinter("\r\n*** SERVICE OVERDUE ***\r\n\r\n", printer)
        End If
        equationtype = optics.newcalib.returncalibwavelen(result.method.wavelength)
        sb.AppendFormat("Last Z: {0}\r\n", result.lastzero)
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0
        sb.AppendFormat("     S: {0}\r\n", result.lastspan)
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0

        scale = result.method.scale : tc = result.method.tc
        ' A multiplication scale (scaleequation 100) is shown by its id with the factor. Range
        ' other than 3 with multi 1.5 gives "(id+r)x1.5", and range 3 gives "id x 1.5". A factor
        ' between 0.99 and 1.01 shows only the id, plus "+r" when range is not 3. Names over 14
        ' characters fall back to the id, because a 10-character label plus 14 fills the 24
        ' columns.
        If result.method.scaleequation = 100 And (result.method.multi <> 1 Or result.method.range <> 3) Then       'Actual Equation is a Multiplication
            scale = result.method.returnscale.id
            If result.method.multi > 1.01 Or result.method.multi < 0.99 Then
                If result.method.range <> 3 Then
                    scale = "(" & scale & "+r)x" & result.method.multi.ToString("0.0#")
                Else
                    scale &= " x " & result.method.multi.ToString("0.0#")
                End If
            Else
                If result.method.range <> 3 Then
                    scale &= "+r"
                End If
            End If
        ElseIf scale.Length > 14 Then
            scale = result.method.returnscale.id
        End If
        If tc.Length > 14 Then
            tc = result.method.returntc.id
        End If

        If result.method.name = methods.items(0).name Then
            sb.AppendFormat("Scale:    {0}\r\n" & "TC:       {1}\r\n" & "Set 'C:   {2}\r\n" & "Wavelen:  {3}\r\n", scale, tc, result.method.settemp.ToString("0.0"), result.method.wavelength.ToString)
        Else
            sb.AppendFormat("Method: {0}\r\n        ({1} {2} {3} {4})\r\n", result.method.name, result.method.returnscale.id, result.method.returntc.id, result.method.settemp.ToString("0.0"), result.method.wavelength.ToString)
        End If
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0
        sendstringtoprinter("\r\n", printer)
    End Sub

    ''' <summary>
    ''' Prints Limits Pass or Fail when limits were checked (limitcount &gt; 0); any non-zero limlo
    ''' or limhi counts as Fail. Batch and operator are printed when their settings are on. A value
    ''' shorter than 15 characters goes on the label line (10 + 14 = 24 columns); a longer one goes
    ''' on its own line.
    ''' </summary>
    Public Sub print24readaddinfo(ByVal result As classresult, ByVal printer As Byte)
        Dim sb As New StringBuilder

        If result.average.limitcount > 0 Then
            If result.average.limlo <> 0 Or result.average.limhi <> 0 Then
                sendstringtoprinter(("Limits:   Fail\r\n"), printer)
            Else
                sendstringtoprinter(("Limits:   Pass\r\n"), printer)
            End If
        End If

        If config.glp.batch Then
            If result.batch.Length < 15 Then
                sb.AppendFormat("Batch:    {0}\r\n", result.batch)
            Else
                sb.AppendFormat("Batch:\r\n{0}\r\n", result.batch)
            End If
            sendstringtoprinter(sb.ToString, printer)
            sb.Length = 0
        End If

        If config.glp.loguser Then
            If result.user.Length < 15 Then
                sb.AppendFormat("Operator: {0}\r\n", result.user)
            Else
                sb.AppendFormat("Operator:\r\n{0}\r\n", result.user)
            End If
            sendstringtoprinter(sb.ToString, printer)
            sb.Length = 0
        End If
        sendstringtoprinter("\r\n", printer)

    End Sub

    ''' <summary>
    ''' Prints the measurement body: the extra info, a zero or span title, the time, and extra lines
    ''' chosen by scaleequation 102 to 107. The reading and temperature follow. With more than one
    ''' scan, a source-data table and standard deviations come next. The three signature blocks are
    ''' printed when any signature result is set.
    ''' </summary>
    Public Sub print24columndata(ByRef result As classresult, ByVal printer As Byte)
        Dim sb As New StringBuilder()
        Dim stringtoprint As String = ""
        Dim counter As Integer
        print24readaddinfo(result, printer)
        If result.readtype = resultreadtypes.zero Then
            sb.AppendFormat("Zero Measurement\r\n", result.average.time)
        ElseIf result.readtype = resultreadtypes.span Then
            sb.AppendFormat("Span Measurement\r\n", result.average.time)
        End If
        sb.AppendFormat("Time:     {0}\r\n", result.average.time)
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0
        Select Case result.method.scaleequation
            Case 102
                stringtoprint = formatreading(result.average.misc(0), result.average.numformat)
                sb.AppendFormat("Angle:    {0}\r\n", stringtoprint)
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                sb.AppendFormat("Conc.: (g/100cm3){0,7:0.0000}\r\n", result.eqconsts(3))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                sb.AppendFormat("Tube Len: (dm)   {0,6:0.000}\r\n", result.method.tubelength)
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
            Case 107
                stringtoprint = formatreading(result.average.misc(0), result.average.numformat)
                sb.AppendFormat("Angle:    {0}\r\n", stringtoprint)
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                sb.AppendFormat("Conc.: (g/100cm3){0,7:0.0000}\r\n", result.eqconsts(3))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                sb.AppendFormat("Moisture %:      {0,7:0.0000}\r\n", result.eqconsts(4))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                sb.AppendFormat("Tube Len: (dm)   {0,6:0.000}\r\n", result.method.tubelength)
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
            Case 103
                sb.AppendFormat("Angle:            {0,5:0.00}\r\n", result.average.eqconsts(0))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                sb.AppendFormat("Spec. rot:       {0,6:0.00}\r\n", result.eqconsts(2))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                sb.AppendFormat("Tube Len: (dm)   {0,6:0.000}\r\n", result.method.tubelength)
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
            Case 104
                sb.AppendFormat("'Z:              {0,6:0.000}\r\n", result.average.misc(0))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                sb.AppendFormat("Brix:            {0,6:0.00}\r\n", result.eqconsts(3))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                sb.AppendFormat("POL:            {0,6:0.000}\r\n", result.average.misc(1))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                ' The sucrose line is printed only when config.service.purityequ is 2.
                If result.method.scaleequation = 104 And config.service.purityequ = 2 Then
                    sb.AppendFormat("Sucrose:        {0,7:0.000}\r\n", result.average.eqconsts(5))
                    sendstringtoprinter(sb.ToString, printer)
                    sb.Length = 0
                End If
            Case 105
                sb.AppendFormat("Angle:            {0,5:0.00}\r\n", result.average.misc(0))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                sb.AppendFormat("Conc. (g/l):     {0,7:0.000}\r\n", result.eqconsts(3))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                sb.AppendFormat("Tube Len: (dm)   {0,6:0.000}\r\n", result.method.tubelength)
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
            Case 106
                sb.AppendFormat("Angle:            {0,5:0.00}\r\n", result.average.misc(0))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
                sb.AppendFormat("Conc. (g/l):     {0,7:0.000}\r\n", result.eqconsts(3))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
        End Select
        stringtoprint = formatreading(result.average.reading, result.average.numformat)
        sb.AppendFormat("Reading:  {0}\r\n", stringtoprint)
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0
        sb.AppendFormat("Temp:     {0:" & result.method.resoltempstring & "}'C\r\n", result.average.temp(0))
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0
        If result.method.scans > 1 Then
            sendstringtoprinter(("\r\nSource Data (" & result.method.scans.ToString & " scans)\r\n"), printer)
            For counter = 0 To result.method.scans - 1
                stringtoprint = formatreading(result.source(counter).reading, result.source(counter).numformat)
                ' Each source row holds the time, the reading right-aligned in 10 columns and the
                ' temperature in 5.
                sb.AppendFormat("{0}{1,10} {2,5}\r\n", result.source(counter).time, stringtoprint, result.source(counter).temp(0).ToString(result.method.resoltempstring))
                sendstringtoprinter(sb.ToString, printer)
                sb.Length = 0
            Next
            ' Standard deviations get one decimal more than the values: for &H25,
            ' dformToStringFormat gives "0.00" and the appended "0" makes it "0.000".
            sb.AppendFormat("Std Dev {0,10} {1,5}\r\n", result.stats(0).stddev.ToString(dformToStringFormat(result.average.numformat) + "0"), result.stats(1).stddev.ToString(result.method.resoltempstring & "0"))
            sendstringtoprinter(sb.ToString, printer)
            sb.Length = 0
        End If
        If CByte(result.signaturesubmitter.result) + CByte(result.signaturereviewer.result) + CByte(result.signatureapprover.result) > 0 Then
            sendstringtoprinter("\r\n", printer)
            sendstringtoprinter(format24coldata("Submitter:", result.signaturesubmitter.resultstring(True), 0, 10), printer)
            If result.signaturesubmitter.result Then
                sendstringtoprinter(format24coldata("Date/Time:", result.signaturesubmitter.datetime.ToString(config.datetime.currentdateformat & " HH:mm:ss"), 0, 10), printer)
                sendstringtoprinter(format24coldata("Signature:", result.signaturesubmitter.name, 0, 10), printer)
                sendstringtoprinter(format24coldata("Type:", result.signaturesubmitter.type, 0, 10), printer)
                sendstringtoprinter("\r\n", config.record.printer)
            End If
            sendstringtoprinter(format24coldata("Reviewer:", result.signaturereviewer.resultstring(True), 0, 10), printer)
            If result.signaturereviewer.result Then
                sendstringtoprinter(format24coldata("Date/Time:", result.signaturereviewer.datetime.ToString(config.datetime.currentdateformat & " HH:mm:ss"), 0, 10), printer)
                sendstringtoprinter(format24coldata("Signature:", result.signaturereviewer.name, 0, 10), printer)
                sendstringtoprinter(format24coldata("Type:", result.signaturereviewer.type, 0, 10), printer)
                sendstringtoprinter("\r\n", config.record.printer)
            End If
            sendstringtoprinter(format24coldata("Approver:", result.signatureapprover.resultstring(True), 0, 10), printer)
            If result.signatureapprover.result Then
                sendstringtoprinter(format24coldata("Date/Time:", result.signatureapprover.datetime.ToString(config.datetime.currentdateformat & " HH:mm:ss"), 0, 10), printer)
                sendstringtoprinter(format24coldata("Signature:", result.signatureapprover.name, 0, 10), printer)
                sendstringtoprinter(format24coldata("Type:", result.signatureapprover.type, 0, 10), printer)
            End If
        End If
        sb.AppendFormat("\r\n")
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0
    End Sub

    ''' <summary>
    ''' Prints a statistics block: the title exactly as given, with no line end added, then mean,
    ''' std dev, min, max and spread. Each uses formatreading with dform, except std dev, which uses
    ''' dform + 16 for one more decimal place. With a single result the std dev is printed as "-".
    ''' </summary>
    Public Sub printanalysisdata(ByRef printer As Byte, ByRef sb As StringBuilder, ByVal noofresults As Integer, ByVal title As String, ByVal dform As Integer, ByVal mean As Single, ByVal min As Single, ByVal max As Single, ByVal spread As Single, ByVal stddev As Single)
        Dim tempstring As String
        sb.Length = 0
        sendstringtoprinter(title, printer)
        tempstring = formatreading(mean, dform)
        sb.AppendFormat("  Mean:     {0}\r\n", tempstring)
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0
        tempstring = formatreading(stddev, dform + 16)
        If noofresults > 1 Then
            sb.AppendFormat("  Std dev:  {0}\r\n", tempstring)
        Else
            sb.AppendFormat("  Std dev:  -\r\n", tempstring)
        End If
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0
        tempstring = formatreading(min, dform)
        sb.AppendFormat("  Min:      {0}\r\n", tempstring)
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0
        tempstring = formatreading(max, dform)
        sb.AppendFormat("  Max:      {0}\r\n", tempstring)
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0
        tempstring = formatreading(spread, dform)
        sb.AppendFormat("  Spread:   {0}\r\n", tempstring)
        sendstringtoprinter(sb.ToString, printer)
        sb.Length = 0
        sendstringtoprinter("\r\n", printer)
    End Sub

    Public Function printerthere() As Boolean
        ' Always reports that a printer is present.
        Return True
    End Function

    ''' <summary>
    ''' MD5 of the UTF-8 bytes, returned as 32 lowercase hex characters, two per byte.
    ''' </summary>
    Public Function Md5HashGet(ByVal input As String) As String
        Dim md5hasher As MD5 = MD5.Create()
        Dim md5data() As Byte = md5hasher.ComputeHash(Encoding.UTF8.GetBytes(input))
        Dim sBuilder As New System.Text.StringBuilder()
        Dim item As Integer
        For item = 0 To md5data.Length - 1
            sBuilder.Append(md5data(item).ToString("x2"))
        Next
        Return sBuilder.ToString()
    End Function

    ''' <summary>
    ''' Hashes the whole file. Any error, such as a missing file, returns False and leaves hashdata
    ''' as it was.
    ''' </summary>
    Public Function Md5HashGetFile(ByVal filename As String, ByRef hashdata() As Byte) As Boolean
        Dim result As Boolean = True
        Dim md5hasher As MD5 = MD5.Create()
        Try
            Dim fs As New FileStream(filename, FileMode.Open)
            hashdata = md5hasher.ComputeHash(fs)
            fs.Close()
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    Public Function Md5HashFormat(ByVal hash() As Byte) As String
        Dim sBuilder As New System.Text.StringBuilder()
        Dim item As Integer
        For item = 0 To hash.Length - 1
            sBuilder.Append(hash(item).ToString("x2"))
        Next
        Return sBuilder.ToString()
    End Function

    ''' <summary>
    ''' Writes the hash file only after the hash has been computed without error.
    ''' </summary>
    Public Function Md5HashCalcAndWriteFile(ByVal filenameincext As String, ByRef hashbytes() As Byte) As Boolean
        Dim result As Boolean
        result = Md5HashGetFile(filenameincext, hashbytes)
        If result Then
            result = Md5HashWriteFile(filenameincext, hashbytes)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Writes the raw hash bytes, not hex text, to the same path with its last extension replaced
    ''' by .md5, so \a\b.sdf gives \a\b.md5. A name without a backslash or without a full stop
    ''' returns False.
    ''' </summary>
    Public Function Md5HashWriteFile(ByVal filenameincext As String, ByVal hash() As Byte) As Boolean
        Dim filename As String
        Dim result As Boolean = True
        If filenameincext.Contains(".") And filenameincext.Contains("\") Then
            Dim pos As Integer = filenameincext.Length - 1
            Do While filenameincext.Substring(pos, 1) <> "."
                pos -= 1
            Loop
            filename = filenameincext.Substring(0, pos)
            Try
                Dim fs As New FileStream(filename & ".md5", FileMode.Create)
                fs.Write(hash, 0, hash.Length)
                fs.Close()
            Catch ex As Exception
                result = False
            End Try
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Edits a tab-separated list in a loop of list dialogs. The first entry, taken from
    ''' lang.values and shown only while the list is below maxnoitems, adds a new text. Choosing an
    ''' existing entry offers edit or delete. On entry, the literal "none" stands for an empty list.
    ''' On exit the list is joined with tabs again, so an empty list comes back as an empty string.
    ''' </summary>
    Public Sub editStringList(ByVal title As String, ByRef stringlist As String, ByVal maxnoitems As Integer, Optional ByVal note As String = "", Optional ByVal allowcase As Boolean = True, Optional ByVal lowercase As Boolean = False, Optional ByVal maxtextlen As Integer = 16)
        Dim tempoutstring As String = "", item As Integer, curpos As Integer
        Dim list() As String, newlist As New List(Of String)
        list = stringlist.Split(vbTab)

        alphain.caption = title & ":"
        alphain.allowcase = allowcase
        alphain.note = note
        alphain.maxtextlen = maxtextlen

        If stringlist <> "none" Then
            newlist.AddRange(list)
        End If
        Do
            tempoutstring = ""
            If newlist.Count < maxnoitems Then
                tempoutstring = lang.values(35) & vbTab
            End If
            For item = 0 To newlist.Count - 1
                tempoutstring &= newlist(item) & vbTab
            Next
            tempoutstring = tempoutstring.TrimEnd(vbTab)
            alist.showdialog(title, tempoutstring, False, False)
            If alist.action = classalist.actionresult.selected Then
                If alist.items(alist.curpos).ToString = lang.values(35) Then
                    alphain.title = lang.values(35)
                    alphain.lcase = lowercase
                    alphain.text = ""
                    If alphain.showdialog = DialogResult.OK Then
                        newlist.Add(alphain.text)
                    End If
                Else
                    ' The chosen text is matched back to its position in newlist. With duplicate
                    ' entries, the first match is the one edited or deleted.
                    For item = 0 To alist.items.Count - 1
                        If alist.items(alist.curpos).ToString = newlist(item) Then
                            curpos = item
                            Exit For
                        End If
                    Next
                    If alist.showdialog(alist.items(alist.curpos).ToString, lang.names(60) & vbTab & lang.names(61), True, False) = DialogResult.OK Then
                        If alist.curpos = 0 Then
                            alphain.title = lang.names(60)
                            alphain.lcase = lowercase
                            alphain.text = newlist(curpos)
                            If alphain.showdialog = DialogResult.OK Then
                                newlist(curpos) = alphain.text
                            End If
                        Else
                            newlist.RemoveAt(curpos)
                        End If
                        ' Clearing the action after an edit or a delete keeps the outer list open.
                        alist.action = classalist.actionresult.none
                    End If
                End If
            End If
        Loop While alist.action <> classalist.actionresult.quit
        stringlist = ""
        For item = 0 To newlist.Count - 1
            stringlist &= newlist(item) & vbTab
        Next
        stringlist = stringlist.TrimEnd(vbTab)

    End Sub

    ''' <summary>
    ''' Works out how tall DrawStringLeftAlign text is by drawing it on a white scratch bitmap and
    ''' scanning rows, sampling every second pixel. From the bottom it steps up 10 rows at a time
    ''' until a row has any non-white pixel. It then steps down one row at a time while rows still
    ''' contain the exact text colour, and returns the first row without it. With nothing drawn it
    ''' runs past the top and returns 0 or less.
    ''' </summary>
    Public Function measuretextheight(ByVal text As String, ByVal rect As RectangleF, ByVal f As Font) As Integer
        Dim mybm As New Bitmap(CInt(rect.Width), CInt(rect.Height))
        Dim clear As Boolean
        Dim myg As Graphics = Graphics.FromImage(mybm)
        Dim state, abovetext, runthrough As Byte
        Dim textcolour As Integer
        Dim backcolour As Integer
        Dim colourx As Integer
        Dim colourheight As Integer
        Dim colourtoscan As Integer
        Dim colourtosamp As Color
        myg.Clear(Color.White)
        DrawStringLeftAlign(myg, text, f, sbtextonform, New RectangleF(0, 0, rect.Width, rect.Height))

        colourheight = CInt(rect.Height - 1)
        backcolour = Color.White.ToArgb
        textcolour = sbtextonform.Color.ToArgb

        abovetext = 0
        runthrough = 1
        state = abovetext
        clear = False
        Do While colourheight > 0 And colourheight < rect.Height
            clear = False
            For colourx = 0 To CInt(rect.Width - 1) Step 2
                colourtosamp = mybm.GetPixel(colourx, colourheight)
                colourtoscan = colourtosamp.ToArgb
                If state = abovetext Then
                    If colourtoscan <> backcolour Then
                        state = runthrough
                        clear = True
                        Exit For
                    End If
                Else
                    If colourtoscan = textcolour Then
                        clear = True
                        Exit For
                    End If
                End If
            Next
            If state = runthrough Then
                If clear Then
                    colourheight = colourheight + 1
                Else
                    Exit Do
                End If
            Else
                colourheight = colourheight - 10
            End If
        Loop

        mybm.Dispose()
        myg.Dispose()
        Return colourheight
    End Function

    ''' <summary>
    ''' Fills up to five slots of an existing array. An empty optional argument leaves its slot
    ''' untouched, so slots 1 to 4 cannot be set to an empty string here. ta must have a slot for
    ''' every non-empty argument.
    ''' </summary>
    Public Sub stringarrayload(ByRef ta() As String, ByVal ta0 As String, Optional ByVal ta1 As String = "", Optional ByVal ta2 As String = "", Optional ByVal ta3 As String = "", Optional ByVal ta4 As String = "")
        ta(0) = ta0
        If ta1 <> "" Then ta(1) = ta1
        If ta2 <> "" Then ta(2) = ta2
        If ta3 <> "" Then ta(3) = ta3
        If ta4 <> "" Then ta(4) = ta4
    End Sub

    ''' <summary>
    ''' Same operator prompt as collecttraceabilitydetails, but on the caller's string, and it
    ''' writes only result.usertype. cfr protection forces the logged-in profile route whatever
    ''' loguser says. After a failed login the name is still taken from the member users.loggedin
    ''' then points to. With rememberlast bit 2, the text prompt starts from the caller's current
    ''' value.
    ''' </summary>
    Public Function getOperatorData(ByRef operatorname As String) As Boolean
        Dim getusertypeok As Boolean = True
        modpolarimeter.result.usertype = "-"
        If config.glp.loguser = 3 Or users.protectionlevel = classusers.protectionlevels.cfr Then    ''17042017

            If users.loggedin = 0 Then
                getusertypeok = users.login(lang.dialogs(11))
                operatorname = users.member(users.loggedin).actualname
            Else
                operatorname = users.member(users.loggedin).actualname
            End If
            If getusertypeok Then modpolarimeter.result.usertype = users.loggedinuser.usertype
        ElseIf config.glp.loguser = 1 Then  'number input
            If IsNumeric(operatorname) Then
                numin.value = CInt(operatorname)
            Else
                numin.value = 0
            End If
            numin.showdialoglimitedrange(lang.dialogs(11), lang.names(71), numin.value, 128, "", False, False, False, 0, 99, False)
            If numin.action = classnumin.actionresults.entered Then
                operatorname = numin.value.ToString
            Else
                getusertypeok = False
            End If
        ElseIf config.glp.loguser = 2 Then
            alphain.title = lang.dialogs(11)
            alphain.caption = lang.names(71)
            alphain.maxtextlen = 24
            alphain.allowcase = True
            alphain.lcase = True
            If config.glp.rememberlast And 2 Then
                alphain.text = operatorname
            Else
                alphain.text = "-"
            End If
            alphain.showdialog()
            If alphain.action = classalphain.alphainaction.enter Then
                operatorname = alphain.text
            Else
                getusertypeok = False
            End If
        Else
            operatorname = "-"
        End If
        Return getusertypeok
    End Function

    ''' <summary>
    ''' Batch prompt like collecttraceabilitydetails, but on the caller's string. The number prompt
    ''' starts from lastbatch, plus 1 for dated batches or with autoincr, and lastbatch changes only
    ''' when a number is entered. A cancelled prompt returns False. A batch setting of 0 gives "-",
    ''' and a value other than 1, 2 or 3 leaves batch unchanged and returns True.
    ''' </summary>
    Public Function getBatchData(ByRef batch As String) As Boolean
        Dim currenttime As DateTime = Now, allok As Boolean = True
        If config.glp.batch Then
            If config.glp.batch = 2 Then
                alphain.title = lang.dialogs(11)
                alphain.caption = lang.names(70)
                alphain.maxtextlen = 24
                alphain.allowcase = False
                alphain.lcase = True
                If config.glp.rememberlast And 1 Then
                    alphain.text = batch
                Else
                    alphain.text = "-"
                End If
                alphain.showdialog()
                If alphain.action = classalphain.alphainaction.enter Then
                    batch = alphain.text
                Else
                    allok = False
                End If
            ElseIf config.glp.batch = 1 Or config.glp.batch = 3 Then
                numin.value = lastbatch
                If config.glp.autoincr Or config.glp.batch = 3 Then
                    numin.value += 1
                    If config.glp.batch = 3 And numin.value > 9999 Then
                        numin.value = 0
                    ElseIf config.glp.batch = 1 And numin.value > 32000 Then
                        numin.value = 0
                    End If
                End If
                If config.glp.batch = 3 Then
                    numin.showdialoglimitedrange(lang.dialogs(11), lang.names(70), numin.value, 128, "", False, False, False, 0, 9999, False)
                Else
                    numin.showdialoglimitedrange(lang.dialogs(11), lang.names(70), numin.value, 128, "", False, False, False, 0, 32000, False)
                End If
                If numin.action = classnumin.actionresults.entered Then
                    If config.glp.batch = 1 Then
                        batch = numin.value.ToString("0")
                    Else
                        batch = currenttime.Year.ToString.Substring(2, 2) & currenttime.Month.ToString("00") & currenttime.Day.ToString("00") & numin.value.ToString("0000")
                    End If
                    lastbatch = CInt(numin.value)
                Else
                    allok = False
                End If
                alphain.action = numin.action
            End If
        Else
            batch = "-"
        End If
        Return allok
    End Function

    ''' <summary>
    ''' Counts weeks that start on a Monday. It starts at the Monday on or before 1 January and adds
    ''' one week while that Monday is still before testdate, time of day included. Example: when 1
    ''' January is a Monday, midnight that day gives 0 and any later time that day gives 1.
    ''' </summary>
    Public Function calcWeekNo(ByVal testdate As DateTime) As Integer
        Dim currentmonday As DateTime
        Dim weekNo As Integer
        Dim currentyear As Integer
        currentyear = testdate.Year
        currentmonday = New DateTime(testdate.Year, 1, 1)
        Do While currentmonday.DayOfWeek <> DayOfWeek.Monday
            currentmonday = currentmonday.AddDays(-1)
        Loop
        weekNo = 0
        Dim weeklyMonday As New DateTime(currentmonday.Year, currentmonday.Month, currentmonday.Day)

        Do While weeklyMonday < testdate
            weeklyMonday = weeklyMonday.AddDays(7)
            weekNo += 1
        Loop

        Return weekNo

    End Function

    ''' <summary>
    ''' An export is due only when the calendar day, compared by the whole part of the OLE date, has
    ''' changed since lastscheduled. Schedule 1 exports on every new day. Schedule 2 exports when
    ''' calcWeekNo or the year differs. Any other non-zero schedule exports when the month or year
    ''' differs. Schedule 0 never exports.
    ''' </summary>
    Public Function scheduledexportrequired(ByVal scheduled As Byte, ByVal lastscheduled As DateTime) As Boolean
        Dim exportnow As Boolean = False
        If scheduled Then
            If CLng(Math.Floor(lastscheduled.ToOADate)) <> CLng(Math.Floor(Now.ToOADate)) Then
                If scheduled = 1 Then
                    exportnow = True
                ElseIf scheduled = 2 Then
                    If calcWeekNo(Now) <> calcWeekNo(lastscheduled) Or Now.Year <> lastscheduled.Year Then
                        exportnow = True
                    End If
                Else
                    If Now.Month <> lastscheduled.Month Or Now.Year <> lastscheduled.Year Then
                        exportnow = True
                    End If
                End If
            End If
        End If
        Return exportnow
    End Function

    ''' <summary>
    ''' Side option for the six-argument trimstring: left removes characters from the end of the
    ''' string and right removes them from its start.
    ''' </summary>
    Enum enumtrimside
        left
        right
    End Enum

End Module
