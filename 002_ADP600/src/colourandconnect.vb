Imports System.IO.Ports
Imports Microsoft.Win32
Imports System.Text

''' <summary>
''' Holds shared UI colours, brushes, icon indexes and native declarations, plus helpers for drawing
''' headers, setting up serial and printer connections, controlling the telnet service, checking
''' file names, blending colours and setting the FTP root. The header routines draw onto a caller's
''' bitmap using module state such as globalheadercolour, globalheadericon, fonts, bmmenuicons and
''' headerinfobitmap, together with the users, lang and instrument objects. openprinterconnection
''' leaves NetworkPrinterPort and NetworkPrintedStream open until closenetworkprinterconnection
''' closes them. setSerialPorts reconfigures the shared ComPort1 from config and reopens it.
''' </summary>
Module colourandconnect

#Region "OLD BackColour Function - (REDEFINED)"
    'Old New Ones....
    Public Const SOFTKEY_OPT_GRAY As Integer = 0
    Public Const SOFTKEY_OPT_SOLID As Integer = 1 'Background Solid Grey
    Public Const SOFTKEY_OPT_CORNER As Integer = 2 'Top Right hand corner question mark
    Public Const SOFTKEY_OPT_TOP As Integer = 3

    ' Palette colors for general coloring info -: Defined in New Style Guide
    Public COLOUR_PALETTE_XYLEMBLUE As Color = Color.FromArgb(0, 133, 173)  '(0,133,173)
    Public COLOUR_PALETTE_XYLEMGREEN As Color = Color.FromArgb(0, 154, 68)   '(0,154,68)
    Public COLOUR_PALETTE_XYLEMPURPLE As Color = Color.FromArgb(97, 94, 155)   '(97,94,155)

    Public COLOUR_PALETTE_PANTONE152C As Color = Color.FromArgb(229, 114, 0)
    Public COLOUR_PALETTE_PANTONE193C As Color = Color.FromArgb(191, 13, 62)
    Public COLOUR_PALETTE_PANTONE7531C As Color = Color.FromArgb(122, 104, 85)

    Public COLOUR_PALETTE_FLINTGREY As Color = Color.FromArgb(131, 131, 133)
    Public COLOUR_PALETTE_GOOSEGREY As Color = Color.FromArgb(176, 176, 174)
    Public COLOUR_PALETTE_FLINTGREY_DOWN As Color = Color.FromArgb(88, 88, 90)
    'Soft Keys
    Public COLOUR_BUTTON_RED As Color = COLOUR_PALETTE_PANTONE193C
    ''' <summary>
    ''' Button and header colours are copied from the palette fields when the module initialises.
    ''' Because Color is a value type, changing a palette field later does not change them.
    ''' </summary>
    Public COLOUR_BUTTON_ORANGE As Color = COLOUR_PALETTE_PANTONE152C
    Public COLOUR_BUTTON_GREEN As Color = COLOUR_PALETTE_XYLEMGREEN
    Public COLOUR_BUTTON_BLUE As Color = COLOUR_PALETTE_XYLEMBLUE
    Public COLOUR_BUTTON_PURPLE As Color = COLOUR_PALETTE_XYLEMPURPLE
    Public COLOUR_BUTTON_A_UP As Color = COLOUR_PALETTE_FLINTGREY
    Public COLOUR_BUTTON_B_UP As Color = COLOUR_PALETTE_FLINTGREY
    Public COLOUR_BUTTON_C_UP As Color = COLOUR_PALETTE_FLINTGREY
    Public COLOUR_BUTTON_D_UP As Color = COLOUR_PALETTE_FLINTGREY
    Public COLOUR_BUTTON_A_DOWN As Color = COLOUR_PALETTE_FLINTGREY_DOWN
    Public COLOUR_BUTTON_B_DOWN As Color = COLOUR_PALETTE_FLINTGREY_DOWN
    Public COLOUR_BUTTON_C_DOWN As Color = COLOUR_PALETTE_FLINTGREY_DOWN
    Public COLOUR_BUTTON_D_DOWN As Color = COLOUR_PALETTE_FLINTGREY_DOWN
    'Header Colours
    Public COLOUR_HEADER_SUCCESS As Color = COLOUR_PALETTE_XYLEMGREEN
    Public COLOUR_HEADER_WARNING As Color = COLOUR_PALETTE_PANTONE152C
    Public COLOUR_HEADER_DANGER As Color = COLOUR_PALETTE_PANTONE193C
    Public COLOUR_HEADER_BACKGROUND As Color = Color.Black
    Public COLOUR_HEADER_SERVICE As Color = COLOUR_PALETTE_XYLEMPURPLE
    Public COLOUR_HEADER_PURPLE As Color = COLOUR_PALETTE_XYLEMPURPLE
    Public COLOUR_HEADER_BROWN As Color = COLOUR_PALETTE_PANTONE7531C

#End Region

    ''' <summary>
    ''' These shared brushes are reused by every drawing call and are not disposed there, unlike the
    ''' header brush created for each call.
    ''' </summary>
    Public stdbrushwhite As New SolidBrush(Color.White)
    Public stdbrushblack As New SolidBrush(Color.Black)

    ''' <summary>
    ''' A bitmap grid indexed 0 to 8 and 0 to 3; the PELTIERICONS constants below name positions
    ''' within it.
    ''' </summary>
    Public bm_peltiericons(8, 3) As Bitmap

    Public Const PELTIERICONS_BACK_DANGER As Integer = 0
    Public Const PELTIERICONS_BACK_WARNING As Integer = 1
    Public Const PELTIERICONS_BACK_SUCCESS As Integer = 2

    Public Const PELTIERICONS_ICON As Integer = 0
    Public Const PELTIERICONS_WIGGLE0 As Integer = 1
    Public Const PELTIERICONS_WIGGLE1 As Integer = 2
    Public Const PELTIERICONS_WIGGLE2 As Integer = 3
    Public Const PELTIERICONS_WIGGLE3 As Integer = 4
    Public Const PELTIERICONS_TICK As Integer = 5
    Public Const PELTIERICONS_CROSS As Integer = 6
    Public Const PELTIERICONS_CLOCK As Integer = 7

    Public Const ITEMSPACING As Integer = 4

    ''' <summary>
    ''' setSerialPorts treats a config.serial.wordlen of 0 as 7 data bits with even parity, and any
    ''' other value as 8 bits with no parity.
    ''' </summary>
    Public Const WORDLEN_7EP As Byte = 0
    Public Const WORDLEN_8NP As Byte = 1

    ''' <summary>
    ''' Native entry points in Ntlmssp.dll; updatecachedpassword calls NTLMSetUserInfo with a user's
    ''' plain password.
    ''' </summary>
    Public Declare Function NTLMSetUserInfo Lib "Ntlmssp.dll" (ByVal pszUser As String, ByVal pszPassword As String) As Boolean
    Public Declare Function NTLMDeleteUser Lib "Ntlmssp.dll" (ByVal pszUser As String) As Boolean

    ' Port Assignment
    '=================
    Public ComPort1 As New SerialPort("COM2", 9600, Parity.None, 8, StopBits.One)
    Public usbdisk As New classUSBDisk
    Public pdfoutput As New classpdfoutput

    ''' <summary>
    ''' Returns False as soon as one of the listed characters is found, so "log1.csv" passes and
    ''' "a:b" fails; an empty name passes.
    ''' </summary>
    Public Function validatefilename(ByVal filename As String) As Boolean
        Dim tempbool As Boolean

        Dim badcharacters() As String = {"<", ">", "/", "\", "|", "?", "*", ChrW(&H22), ":"}

        tempbool = True

        For Each invalidcharacter As String In badcharacters
            If filename.Contains(invalidcharacter) Then tempbool = False : Exit For
        Next

        Return tempbool

    End Function

#Region "Telnet Service - Start - Stop"
    
    ''' <summary>
    ''' Runs the services tool with start or stop TEL0: and blocks until it exits; True is returned
    ''' whatever the tool did.
    ''' </summary>
    Private Function telnetservicestartstop(ByVal startservice As Boolean) As Boolean
        Dim process1 As Process

        If startservice Then
            process1 = Process.Start("services", "start TEL0:")
        Else
            process1 = Process.Start("services", "stop TEL0:")
        End If

        process1.WaitForExit()
        process1.Dispose()

        Return True
    End Function

    Public Function telnetservicestart() As Boolean
        Return telnetservicestartstop(True)
    End Function

    Public Function telnetservicestop() As Boolean
        Return telnetservicestartstop(False)
    End Function

#End Region


#Region "Calculate which set of icon we need"
    ''' <summary>
    ''' Chooses the second index into bmmenuicons from the header colour: danger 4, warning 5,
    ''' success 6, blue 7, purple 8 and brown 9. The comparison uses ToArgb, so alpha counts;
    ''' COLOUR_HEADER_SERVICE equals purple and also gives 8, and an unmatched colour returns the
    ''' Integer default of 0.
    ''' </summary>
    Public Function calcIconBack(ByVal backcolour As Color) As Integer

        If backcolour.ToArgb = colourandconnect.COLOUR_HEADER_DANGER.ToArgb Then Return 4
        If backcolour.ToArgb = colourandconnect.COLOUR_HEADER_WARNING.ToArgb Then Return 5
        If backcolour.ToArgb = colourandconnect.COLOUR_HEADER_SUCCESS.ToArgb Then Return 6
        If backcolour.ToArgb = colourandconnect.COLOUR_PALETTE_XYLEMBLUE.ToArgb Then Return 7
        If backcolour.ToArgb = colourandconnect.COLOUR_HEADER_PURPLE.ToArgb Then Return 8
        If backcolour.ToArgb = colourandconnect.COLOUR_HEADER_BROWN.ToArgb Then Return 9

    End Function
#End Region

    Public Sub setupuiheadercolours(ByVal headercolour As Color)
        globalheadercolour = headercolour
    End Sub

    ''' <summary>
    ''' Paints a header strip 74 pixels high. Normally this is a coloured area 346 wide, a 4-pixel
    ''' black divider and headerinfobitmap at x=350; with titleonly it is a 480-wide coloured area
    ''' and no info panel. The title goes at y=31, or at y=20 with a user line at y=41.
    ''' </summary>
    Public Sub drawHeader(ByRef bmtarget As Bitmap, ByVal titletext As String, Optional ByVal loggedout As Boolean = False, Optional ByVal titleonly As Boolean = False)
        Dim gr As Graphics = Graphics.FromImage(bmtarget)
        Dim headerbrush As New SolidBrush(globalheadercolour)
        Dim iconoffset As Integer = 0

        If Not titleonly Then
            gr.FillRectangle(headerbrush, 0, 0, 346, 74)
            gr.FillRectangle(stdbrushblack, 346, 0, 4, 74)
        Else
            gr.FillRectangle(headerbrush, 0, 0, 480, 74)
        End If

        ' With an icon set, the title is trimmed to 258 pixels and moved 68 pixels right to clear
        ' the icon drawn at (24,16).
        If globalheadericon <> 0 Then
            trimstring(gr, ftmenubutton, titletext, "...", 258)
            gr.DrawImage(bmmenuicons(globalheadericon, calcIconBack(globalheadercolour)), 24, 16)
            iconoffset = 68
        End If

        If users.member.Count > 0 Then
            ' When member 2's PIN matches the disabling PIN, the title is drawn on one line with
            ' no user name.
            If users.member(2).pin = users.disablingpin() Then
                gr.DrawString(titletext, ftmenubutton, stdbrushwhite, 16 + iconoffset, 31)
            ElseIf loggedout Or instrument.cfrenabled <> 0 And users.loggedin > 0 And (titletext = lang.titles(13) Or titletext = lang.titles(1)) Or users.showloggeduser = 1 And users.loggedin <> 0 Then
                gr.DrawString(titletext, ftmenubutton, stdbrushwhite, 16 + iconoffset, 20)

                Dim loggedname As String
                ' The last logged-in user is named only when loggedout is True and loggedin is 0;
                ' every other case names the current user.
                If Not loggedout Or users.loggedin <> 0 Then
                    loggedname = users.member(users.loggedin).name
                Else
                    loggedname = users.member(users.lastloggedin).name
                End If

                ' The name is cut to 150 pixels before it becomes the {0} argument of the dialog
                ' format string.
                trimstring(gr, ftmenuvalue, loggedname, "...", 150)

                Dim sb As New StringBuilder
                If Not loggedout Or users.loggedin <> 0 Then
                    ' dialogs(163) holds the wording for the current user and dialogs(162) the
                    ' wording for the last user.
                    sb.AppendFormat(lang.dialogs(163), loggedname)
                Else
                    sb.AppendFormat(lang.dialogs(162), loggedname)
                End If

                gr.DrawString(sb.ToString(), ftmenuvalue, stdbrushwhite, 16 + iconoffset, 41)
            Else
                gr.DrawString(titletext, ftmenubutton, stdbrushwhite, 16 + iconoffset, 31)
            End If
        Else
            gr.DrawString(titletext, ftmenubutton, stdbrushwhite, 16 + iconoffset, 31)
        End If

        If Not titleonly Then
            gr.DrawImage(headerinfobitmap, 350, 0)
        End If
        headerbrush.Dispose()
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' Always draws the info panel, but without the black divider that drawHeader adds. Line one
    ''' uses the button font and line two the value font.
    ''' </summary>
    Public Sub drawHeaderTwoLines(ByRef bmtarget As Bitmap, ByVal titletext1 As String, ByVal titletext2 As String)
        Dim gr As Graphics = Graphics.FromImage(bmtarget)
        Dim headerbrush As New SolidBrush(globalheadercolour)
        Dim iconoffset As Integer = 0

        gr.FillRectangle(headerbrush, 0, 0, 346, 74)

        If globalheadericon <> 0 Then
            trimstring(gr, ftmenubutton, titletext1, "...", 258)
            trimstring(gr, ftmenubutton, titletext2, "...", 258)
            gr.DrawImage(bmmenuicons(globalheadericon, calcIconBack(globalheadercolour)), 24, 16)
            iconoffset = 68
        End If

        gr.DrawString(titletext1, ftmenubutton, stdbrushwhite, 16 + iconoffset, 20)
        gr.DrawString(titletext2, ftmenuvalue, stdbrushwhite, 16 + iconoffset, 41)
        gr.DrawImage(headerinfobitmap, 350, 0)
        headerbrush.Dispose()
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' ComPort1 is closed before its settings are changed and opened again at the end. USB comms
    ''' are started only when activesyncenabled is 0.
    ''' </summary>
    Public Sub setSerialPorts()
        With ComPort1
            If .IsOpen Then
                .Close()
            End If
            .NewLine = vbCrLf
            .ReadTimeout = 2000
            .BaudRate = config.serial.baud
            If config.serial.wordlen = 0 Then
                .DataBits = 7
                .Parity = Parity.Even
            Else
                .DataBits = 8
                .Parity = Parity.None
            End If
            .Open()
        End With

        If config.service.activesyncenabled = 0 Then
            usbcomms.USBCommsOpen()
        End If
    End Sub

    ''' <summary>
    ''' A printer of 0 means the configured printer. Printer types other than the network and USB
    ''' ones return True without doing anything.
    ''' </summary>
    Public Function openprinterconnection(Optional ByVal printer As Byte = 0, Optional ByVal ipaddress As System.Net.IPAddress = Nothing) As Boolean
        Dim opened As Boolean = True

        If printer = 0 Then printer = config.record.printer
        If printer = enumprinters.ippclasproprinter Then

            If ipaddress Is Nothing Then ipaddress = config.record.printeripaddress

            ' Any earlier client is closed and replaced, so every call starts a new connection to
            ' port 9100.
            If NetworkPrinterPort IsNot Nothing Then NetworkPrinterPort.Close()
            NetworkPrinterPort = New Net.Sockets.TcpClient()

            ' A newly created client is not connected, so Connect runs on every call.
            If Not NetworkPrinterPort.Client.Connected() Then
                Try
                    NetworkPrinterPort.Connect(ipaddress, 9100)
                Catch ex As Exception
                    opened = False
                End Try
            End If

            If opened Then
                If NetworkPrinterPort.Client.Connected() Then
                    'Create the PrinterStream Object
                    NetworkPrintedStream = NetworkPrinterPort.GetStream()
                    If NetworkPrintedStream.CanWrite Then
                        ' pclseta4 is written as soon as the stream is writable, before any print
                        ' data.
                        NetworkPrintedStream.Write(pclseta4, 0, pclseta4.Length)
                    Else
                        opened = False
                    End If
                Else
                    opened = False
                End If
            End If

        Else
            If printer = enumprinters.printerml443t Then
                Dim result As Integer
                Dim dnc As Byte() = {}

                Application.DoEvents()
                ' A zero-length print serves as the probe, where 0 means success; one silent retry
                ' is made before the user is asked.
                result = USB_Printer_Print(dnc.Length, dnc)

                If result = 0 Then
                    Application.DoEvents()

                    result = USB_Printer_Print(dnc.Length, dnc)
                End If

                If result <> 0 Then
                    'Failed
                    While msgpopup.showdialog(lang.names(39), lang.dialogs(572), lang.keyrefs(24), 7, False, False, False, False, False, True) = 1
                        Application.DoEvents()
                        result = USB_Printer_Print(dnc.Length, dnc)
                        If result = 0 Then Exit While
                    End While

                End If

                If result <> 0 Then opened = False
            End If
        End If

        Return opened

    End Function

    ''' <summary>
    ''' NetworkPrinterPort must already exist from openprinterconnection; the stream is closed only
    ''' if one was created.
    ''' </summary>
    Public Sub closenetworkprinterconnection()
        If NetworkPrintedStream IsNot Nothing Then NetworkPrintedStream.Close()
        NetworkPrinterPort.Close()
    End Sub

    Public Function colourblend(ByVal colourA As Color, ByVal colourB As Color) As Color
        ' Each channel is averaged with floating-point division and CByte rounds halves to even.
        ' Blending (0,133,173) with (0,154,68) gives G 143.5 to 144 and B 120.5 to 120. Alpha is
        ' not carried over, so the result is opaque.
        Return Color.FromArgb(CByte((CInt(colourA.R) + colourB.R) / 2), _
                               CByte((CInt(colourA.G) + colourB.G) / 2), _
                               CByte((CInt(colourA.B) + colourB.B) / 2))

    End Function

    ''' <summary>
    ''' Writes the same folder to both BaseDir and DefaultDir under HKLM\Comm\FTPD and refreshes the
    ''' FTP service before closing the key; True is returned in every case.
    ''' </summary>
    Public Function setftproot(ByVal ftproot As String) As Boolean
        Dim ftp As RegistryKey

        ftp = Registry.LocalMachine.OpenSubKey("Comm\FTPD", True)
        ftp.SetValue("BaseDir", ftproot)
        ftp.SetValue("DefaultDir", ftproot)
        users.refreshftpservice()
        ftp.Close()
        Return True

    End Function

End Module
