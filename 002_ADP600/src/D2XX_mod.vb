' Wraps the FTD2XX.DLL D2XX driver for Visual Basic callers. It declares the driver's constants,
' enums and entry points, adds a one-byte-at-a-time write helper, and provides classFTD2XX for
' finding devices, test writes, RFID frame reads and simple byte I/O. To find a device, the code
' first gets a device count from FT_ListDevices and then asks for each index's serial number or
' description. A caller opens the chosen index with FT_Open to get the Integer handle that every
' later call takes. Writes go through FT_WriteStream, and reads check the receive queue length
' with FT_GetStatus before calling FT_Read.
Option Explicit On
Option Strict Off
Imports System
Imports System.Runtime.InteropServices
Public Module D2XX_mod

    Public Const FT_OPEN_BY_SERIAL_NUMBER As Integer = 1
    Public Const FT_OPEN_BY_DESCRIPTION As Integer = 2
    ''' <summary>
    ''' The hex literal is typed Integer, so this Long holds -2147483648, which still fits the
    ''' Integer Flags parameter when passed under Option Strict Off; the next two values are 2^30
    ''' and 2^29.
    ''' </summary>
    Public Const FT_LIST_NUMBER_ONLY As Long = &H80000000
    Public Const FT_LIST_BY_INDEX As Long = 1073741824
    Public Const FT_LIST_ALL As Long = 536870912
    Public Const FT_LIST_MASK As Long = (FT_LIST_NUMBER_ONLY Or FT_LIST_BY_INDEX Or FT_LIST_ALL)
    Public Const FT_EVENT_RXCHAR As Integer = 1
    Public Const FT_EVENT_MODEM_STATUS As Integer = 2

    Public Enum FT_BITS As Byte
        FT_BITS_8 = 8
        FT_BITS_7 = 7
        FT_BITS_6 = 6
        FT_BITS_5 = 5
    End Enum

    Public Enum FT_BAUD As Integer
        FT_BAUD_300 = 300
        FT_BAUD_600 = 600
        FT_BAUD_1200 = 1200
        FT_BAUD_2400 = 2400
        FT_BAUD_4800 = 4800
        FT_BAUD_9600 = 9600
        FT_BAUD_14400 = 14400
        FT_BAUD_19200 = 19200
        FT_BAUD_38400 = 38400
        FT_BAUD_57600 = 57600
        FT_BAUD_115200 = 115200
        FT_BAUD_230400 = 230400
        FT_BAUD_460800 = 460800
        FT_BAUD_921600 = 921600
    End Enum

    Public Enum FT_FLOW As Short
        FT_FLOW_NONE = 0
        FT_FLOW_RTS_CTS = 256
        FT_FLOW_DTR_DSR = 512
        FT_FLOW_XON_XOFF = 1024
    End Enum

    ''' <summary>
    ''' Members take implicit values 0 to 4 in the order listed, and these numbers go to the driver,
    ''' so reordering the members changes what is sent.
    ''' </summary>
    Public Enum FT_PARITY As Byte
        FT_PARITY_NONE
        FT_PARITY_ODD
        FT_PARITY_EVEN
        FT_PARITY_MARK
        FT_PARITY_SPACE
    End Enum

    ''' <summary>
    ''' Implicit values: one stop bit is 0, one and a half is 1, two is 2.
    ''' </summary>
    Public Enum FT_STOP As Byte
        FT_STOP_BITS_1
        FT_STOP_BITS_1_5
        FT_STOP_BITS_2
    End Enum

    Public Enum FT_PURGE_
        FT_PURGE_RX = 1
        FT_PURGE_TX = 2
    End Enum

    ''' <summary>
    ''' The driver returns these as plain numbers, so the implicit count from FT_OK = 0 up to
    ''' FT_OTHER_ERROR = 17 depends on this exact member order.
    ''' </summary>
    Public Enum FT_STATUS
        FT_OK = 0
        FT_INVALID_HANDLE
        FT_DEVICE_NOT_FOUND
        FT_DEVICE_NOT_OPENED
        FT_IO_ERROR
        FT_INSUFFICIENT_RESOURCES
        FT_INVALID_PARAMETER
        FT_INVALID_BAUD_RATE
        FT_DEVICE_NOT_OPENED_FOR_ERASE
        FT_DEVICE_NOT_OPENED_FOR_WRITE
        FT_FAILED_TO_WRITE_DEVICE
        FT_EEPROM_READ_FAILED
        FT_EEPROM_WRITE_FAILED
        FT_EEPROM_ERASE_FAILED
        FT_EEPROM_NOT_PRESENT
        FT_EEPROM_NOT_PROGRAMMED
        FT_INVALID_ARGS
        FT_OTHER_ERROR
    End Enum

    ''' <summary>
    ''' Counting overload: with FT_LIST_NUMBER_ONLY the driver writes the device count into pArg1;
    ''' the by-index overload below receives the index by value and fills the byte buffer instead.
    ''' </summary>
    Public Declare Function FT_ListDevices Lib "FTD2XX.DLL" (ByRef pArg1 As Integer, ByVal pArg2 As Integer, ByVal Flags As Integer) As FT_STATUS
    Public Declare Function FT_ListDevices Lib "FTD2XX.DLL" (ByVal pArg1 As Integer, ByVal pArg2 As Byte(), ByVal Flags As Integer) As FT_STATUS
    Public Declare Function FT_Open Lib "FTD2XX.DLL" (ByVal deviceNumber As Integer, ByRef pHandle As Integer) As FT_STATUS
    Public Declare Function FT_OpenEx Lib "FTD2XX.DLL" (ByVal pArg1 As Byte(), ByVal Flags As Integer, ByRef pHandle As Integer) As FT_STATUS
    Public Declare Function FT_Close Lib "FTD2XX.DLL" (ByVal pHandle As Integer) As FT_STATUS
    Public Declare Function FT_Read Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByVal lpBuffer As String, ByVal nBufferSize As Integer, ByRef lpBytesReturned As Integer) As FT_STATUS
    Public Declare Function FT_Write Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByVal lpBuffer As String, ByVal nBufferSize As Integer, ByRef lpBytesWritten As Integer) As FT_STATUS
    Public Declare Function FT_Read Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByVal lpBuffer As Byte(), ByVal nBufferSize As Integer, ByRef lpBytesReturned As Integer) As FT_STATUS
    Public Declare Function FT_Write Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByVal lpBuffer As Byte(), ByVal nBufferSize As Integer, ByRef lpBytesWritten As Integer) As FT_STATUS
    Public Declare Function FT_SetBaudRate Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByVal BaudRate As Integer) As FT_STATUS
    Public Declare Function FT_SetDataCharacteristics Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByVal WordLength As FT_BITS, ByVal StopBits As FT_STOP, ByVal Parity As FT_PARITY) As FT_STATUS
    Public Declare Function FT_SetFlowControl Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByVal FlowControl As FT_FLOW, ByVal XonChar As Byte, ByVal XoffChar As Byte) As FT_STATUS
    Public Declare Function FT_ResetDevice Lib "FTD2XX.DLL" (ByVal ftHandle As Integer) As FT_STATUS
    Public Declare Function FT_SetDtr Lib "FTD2XX.DLL" (ByVal ftHandle As Integer) As FT_STATUS
    Public Declare Function FT_ClrDtr Lib "FTD2XX.DLL" (ByVal ftHandle As Integer) As FT_STATUS
    Public Declare Function FT_SetRts Lib "FTD2XX.DLL" (ByVal ftHandle As Integer) As FT_STATUS
    Public Declare Function FT_ClrRts Lib "FTD2XX.DLL" (ByVal ftHandle As Integer) As FT_STATUS
    Public Declare Function FT_GetModemStatus Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByRef pModemStatus As Long) As FT_STATUS
    Public Declare Function FT_SetChars Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByVal EventChar As Byte, ByVal EventCharEnabled As Byte, ByVal ErrorChar As Byte, ByVal ErrorCharEnabled As Byte) As FT_STATUS
    Public Declare Function FT_Purge Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByVal Mask As FT_PURGE_) As FT_STATUS
    Public Declare Function FT_SetTimeouts Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByVal ReadTimeout As Integer, ByVal WriteTimeout As Integer) As FT_STATUS
    Public Declare Function FT_GetQueueStatus Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByRef dwRxBytes As Integer) As FT_STATUS
    Public Declare Function FT_SetEventNotification Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByVal Mask As Integer, ByVal Param As Long) As FT_STATUS
    Public Declare Function FT_GetEventStatus Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByRef dwEventsDWord As Integer) As FT_STATUS
    Public Declare Function FT_GetStatus Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByRef dwRxBytes As Integer, ByRef dwTxBytes As Integer, ByRef dwEventDWord As Integer) As FT_STATUS
    Public Declare Function FT_SetBreakOn Lib "FTD2XX.DLL" (ByVal ftHandle As Integer) As FT_STATUS
    Public Declare Function FT_SetBreakOff Lib "FTD2XX.DLL" (ByVal ftHandle As Integer) As FT_STATUS
    Public Declare Function FT_GetDeviceInfo Lib "FTD2XX.DLL" (ByVal lngHandle As Integer, ByRef lngFT_Type As Integer, ByRef lngID As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.AnsiBStr)> ByRef pucSerialNumber As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.AnsiBStr)> ByRef pucDescription As String, ByRef pvDummy As DBNull) As Integer
    Public Declare Function FT_GetDeviceInfoDetail Lib "FTD2XX.DLL" (ByVal lngDeviceIndex As Integer, ByRef lngFlags As Integer, ByRef lngFT_Type As Integer, ByRef lngID As Integer, ByRef lngLocID As Integer, ByRef pucSerialNumber As Integer, ByRef pucDescription As Integer, ByRef lngHandle As Integer) As FT_STATUS
    ''' <summary>
    ''' Binds the same FT_GetDeviceInfoDetail entry point as the declaration above, with Char arrays
    ''' for the strings and a plain Integer result.
    ''' </summary>
    Public Declare Function FT_GetDeviceInfoDetail1 Lib "FTD2XX.DLL" Alias "FT_GetDeviceInfoDetail" (ByVal lngDeviceIndex As Integer, ByRef lngFlags As Integer, ByRef lngFT_Type As Integer, ByRef lngID As Integer, ByRef lngLocID As Integer, ByRef pucSerialNumber() As Char, ByRef pucDescription() As Char, ByRef lngHandle As Integer) As Integer
    Public Declare Function FT_GetDriverVersion Lib "FTD2XX.DLL" (ByVal ftHandle As Integer, ByRef lpdwDriverVersion As Integer) As FT_STATUS
    Public Declare Function FT_GetLibraryVersion Lib "FTD2XX.DLL" (ByRef lpdwDLLVersion As Integer) As FT_STATUS
    ''' <summary>
    ''' Sends lpBuffer one byte per FT_Write call and adds each call's reported count to
    ''' lpBytesWritten. It stops at the first non-OK status, or when a single call takes over 1000
    ''' ms, which it reports as FT_OTHER_ERROR. For example, if the second write of three bytes
    ''' takes 1200 ms, the result is FT_OTHER_ERROR with lpBytesWritten counting only the bytes
    ''' reported so far. An empty buffer skips the loop and returns the default FT_OK with zero
    ''' written.
    ''' </summary>
    Public Function FT_WriteStream(ByVal ftHandle As Integer, ByVal lpBuffer() As Byte, ByVal nBufferSize As Integer, ByRef lpBytesWritten As Integer) As D2XX_mod.FT_STATUS

        Dim status As FT_STATUS
        Dim writebytes As Integer = 0
        Dim liInd As Integer
        ' Only element 0 is ever sent; the write length is always 1.
        Dim aout(1) As Byte
        Dim swatch As New Stopwatch

        lpBytesWritten = 0
        For liInd = 0 To lpBuffer.Length - 1
            aout(0) = lpBuffer(liInd)
            writebytes = 0
            swatch.Reset()
            swatch.Start()
            status = D2XX_mod.FT_Write(ftHandle, aout, 1, writebytes)
            swatch.Stop()
            lpBytesWritten += writebytes
            If swatch.ElapsedMilliseconds > 1000 Then
                status = D2XX_mod.FT_STATUS.FT_OTHER_ERROR
            End If

            If status <> D2XX_mod.FT_STATUS.FT_OK Then
                Exit For
            Else
                ' The 1 ms pause after each good byte paces output so the device sees a gap
                ' between bytes.
                Threading.Thread.Sleep(1)
            End If
        Next


        Return status

    End Function

    ''' <summary>
    ''' Declares no fields of its own. Apart from the Static toggle in testdlpio8, state lives in
    ''' the driver handles passed in and in Globals.
    ''' </summary>
    Public Class classFTD2XX

        ''' <summary>
        ''' Returns the driver's device count minus the devices whose serial number appears in the
        ''' comma-separated exclusion list, or -1 if the count call fails or anything throws.
        ''' </summary>
        Public Function noofdevices(Optional ByVal exludesernos As String = "") As Integer
            Dim status As FT_STATUS
            Dim devicecount As Integer
            Dim serialnostr As String = ""
            ' Split always yields at least one element (the default "" gives {""}), so the
            ' per-device loop below runs whenever any device exists. A device that reports an
            ' empty serial number then matches the default empty entry and is not counted.
            Dim serialnos() As String = exludesernos.Split(",")
            Dim byint As Integer
            Const MAX_DESCRIPTION_SIZE As Integer = 64
            Dim sbuffer(MAX_DESCRIPTION_SIZE) As Byte
            Dim abuffer() As Byte
            Dim scratch As Exception
            Try

                status = D2XX_mod.FT_ListDevices(devicecount, 0, D2XX_mod.FT_LIST_NUMBER_ONLY)
                If status <> D2XX_mod.FT_STATUS.FT_OK Then
                    devicecount = -1
                End If

                If (devicecount > 0) And (serialnos.Length > 0) Then
                    ' The For bound is evaluated once, so decrementing devicecount inside the loop
                    ' does not shorten the walk over the original indices.
                    For byint = 0 To devicecount - 1
                        ' With FT_LIST_BY_INDEX, byint is the index, and the serial-number flag
                        ' makes the driver write that device's zero-terminated serial number into
                        ' sbuffer.
                        status = D2XX_mod.FT_ListDevices(byint, sbuffer, D2XX_mod.FT_LIST_BY_INDEX Or D2XX_mod.FT_OPEN_BY_SERIAL_NUMBER)
                        If status = D2XX_mod.FT_STATUS.FT_OK Then
                            serialnostr = System.Text.ASCIIEncoding.ASCII.GetString(sbuffer, 0, sbuffer.Count() - 1)
                            abuffer = System.Text.ASCIIEncoding.ASCII.GetBytes(serialnostr)
                            ' Cuts the string at the first zero byte. If the 64 bytes hold no
                            ' zero, IndexOf gives -1, GetString throws, and the Catch turns the
                            ' whole result into -1.
                            serialnostr = System.Text.ASCIIEncoding.ASCII.GetString(abuffer, 0, Array.IndexOf(abuffer, CByte(0)))
                            If serialnos.Contains(serialnostr) Then
                                devicecount -= 1
                            End If
                        End If
                    Next
                End If

            Catch ex As Exception
                scratch = ex
                devicecount = -1
            End Try

            Return devicecount
        End Function

        ''' <summary>
        ''' Returns the index of the first device whose description begins with the given text, or
        ''' -1. It calls noofdevices with no exclusions, so every listed index is examined.
        ''' </summary>
        Public Function finddevice(ByVal device As String) As Integer
            Dim i As Integer
            Dim status As FT_STATUS
            Dim numdev As Integer = noofdevices()
            Dim sbuffer(64) As Byte
            Dim searchstr As String
            Dim ascinumenc As System.Text.ASCIIEncoding
            If numdev > 0 Then
                For i = 0 To numdev - 1
                    status = D2XX_mod.FT_ListDevices(i, sbuffer, D2XX_mod.FT_LIST_BY_INDEX Or D2XX_mod.FT_OPEN_BY_DESCRIPTION)
                    If status = D2XX_mod.FT_STATUS.FT_OK Then
                        ascinumenc = New System.Text.ASCIIEncoding
                        ' All 65 buffer bytes are decoded, including the terminator and any bytes
                        ' left from an earlier, longer description. The trailing "*" in the Like
                        ' pattern absorbs them, which makes this a prefix match. Characters such
                        ' as ?, # and [ in device act as Like wildcards.
                        searchstr = ascinumenc.GetString(sbuffer, 0, sbuffer.Length)
                        If searchstr Like device & "*" Then
                            Return i
                        End If
                    End If
                Next
            End If
            Return -1
        End Function
        ''' <summary>
        ''' Collects device indices whose description starts with any of the given prefixes, using
        ''' the same prefix match as finddevice. An index is appended once per matching pattern, so
        ''' it repeats when several patterns match. The result is empty when nothing matches.
        ''' </summary>
        Public Function finddevices(ByVal ParamArray devices() As String) As Integer()
            Dim i As Integer
            Dim status As FT_STATUS
            Dim numdev As Integer = noofdevices()
            Dim sbuffer(64) As Byte
            Dim searchstr As String
            Dim ascinumenc As System.Text.ASCIIEncoding
            Dim dev As String
            Dim deviceid() As Integer = {}
            If numdev > 0 Then
                For i = 0 To numdev - 1
                    status = D2XX_mod.FT_ListDevices(i, sbuffer, D2XX_mod.FT_LIST_BY_INDEX Or D2XX_mod.FT_OPEN_BY_DESCRIPTION)
                    If status = D2XX_mod.FT_STATUS.FT_OK Then
                        ascinumenc = New System.Text.ASCIIEncoding
                        searchstr = ascinumenc.GetString(sbuffer, 0, sbuffer.Length)
                        For Each dev In devices
                            If searchstr Like dev & "*" Then
                                ' Grows the array by one slot and fills that new last slot.
                                ReDim Preserve deviceid(deviceid.Count)
                                deviceid(deviceid.Count - 1) = i
                            End If
                        Next
                    End If
                Next
            End If
            Return deviceid
        End Function
        ''' <summary>
        ''' Opens the first device matching the fixed description prefix at 115200 baud, clears both
        ''' queues, sends one character and closes it again.
        ''' </summary>
        Public Sub testdlpio8()
            Dim ftdihandle As Integer
            Dim devid As Integer = finddevice("DLP-IO8")
            ' A Static local in an instance method keeps its value between calls on the same
            ' object. The first call sends "Q", the next "1", and so on alternately.
            Static oneshot As Boolean = False
            Dim status As FT_STATUS
            Dim writebytes() As Byte
            Dim writebytesout As System.Int64
            Dim writeint As Integer
            If devid <> -1 Then
                Dim devno As Integer = devid
                Dim ftdihandleint As Integer
                status = D2XX_mod.FT_Open(devno, ftdihandleint) 'convert to int to get ref ength
                ftdihandle = ftdihandleint
                status = D2XX_mod.FT_SetBaudRate(ftdihandle, 115200)
                ' Mask 3 is FT_PURGE_RX Or FT_PURGE_TX, so both the receive and transmit queues
                ' are cleared.
                status = D2XX_mod.FT_Purge(ftdihandle, 3)
                ' Read and write timeouts of 3000 ms each.
                status = D2XX_mod.FT_SetTimeouts(ftdihandle, 3000, 3000)
                If oneshot = True Then
                    ReDim writebytes(0)
                    writebytes(0) = Asc("1")
                    oneshot = False
                Else
                    ReDim writebytes(0)
                    writebytes(0) = Asc("Q")
                    oneshot = True
                End If
                status = D2XX_mod.FT_WriteStream(ftdihandle, writebytes, writebytes.Length + 1, writeint)
                writebytesout = writeint
                status = D2XX_mod.FT_Close(ftdihandle)
            End If

        End Sub
        ''' <summary>
        ''' Opens the first device matching the fixed description prefix at 9600 baud, writes an
        ''' ASCII test string and closes the device. It returns silently when no device is found or
        ''' the open fails, and shows a message box only when the write fails.
        ''' </summary>
        Public Sub testserial()
            Dim ftdihandle As Integer
            Dim devid As Integer = finddevice("US232R")
            Dim status As FT_STATUS
            If devid <> -1 Then
                Dim devno As Integer = devid
                status = D2XX_mod.FT_Open(devno, ftdihandle)
                If status <> D2XX_mod.FT_STATUS.FT_OK Then
                    Exit Sub
                End If
                status = D2XX_mod.FT_SetBaudRate(ftdihandle, 9600)
                status = D2XX_mod.FT_Purge(ftdihandle, 3)
                status = D2XX_mod.FT_SetTimeouts(ftdihandle, 3000, 3000)

                Dim writebytes() As Byte
                Dim writebytesout As Int64
                writebytes = System.Text.ASCIIEncoding.ASCII.GetBytes("Test string")
                status = D2XX_mod.FT_WriteStream(ftdihandle, writebytes, writebytes.Length + 1, writebytesout)
                If status <> D2XX_mod.FT_STATUS.FT_OK Then
                    MsgBox("Failed To Write")
                End If
                status = D2XX_mod.FT_Close(ftdihandle)
            End If

        End Sub

        Public Sub PurgeRFID(ByVal ftdihandle As Integer)
            Dim ft_status As FT_STATUS

            If ftdi_rfid_handle = 0 Then
                Exit Sub
            End If

            ' Only the receive queue is discarded; any pending transmit data is left in place.
            ft_status = D2XX_mod.FT_Purge(ftdihandle, FT_PURGE_.FT_PURGE_RX)

        End Sub

        ''' <summary>
        ''' Reads one 16-byte RFID frame if at least 16 bytes are already queued. It returns True
        ''' and sets id only when the framing and checksum both match; otherwise id is left
        ''' unchanged. A zero handle returns the default False.
        ''' </summary>
        Public Function ReadRFID(ByVal ftdihandle As Integer, ByRef id As String) As Boolean
            Dim lngDwRxBytes As Integer
            Dim ft_status As FT_STATUS
            Dim byaBuffer(16) As Byte
            Dim bytdata As Byte = 0
            Dim ilcount As Integer
            Dim ascistr As String
            Dim success As Boolean = False
            If ftdihandle = 0 Then
                Exit Function
            End If
            Dim junk As Integer
            ft_status = D2XX_mod.FT_GetStatus(ftdihandle, lngDwRxBytes, junk, junk)
            ' Checking the queue first means the read below only runs when a full frame is already
            ' waiting. lngDwRxBytes is then reused to receive the count actually read.
            If lngDwRxBytes >= 16 Then
                ft_status = D2XX_mod.FT_Read(ftdihandle, byaBuffer, 16, lngDwRxBytes)

                If (ft_status = D2XX_mod.FT_STATUS.FT_OK) Then

                    ' The frame layout is a 2 at byte 0, ten ASCII hex characters at bytes 1 to
                    ' 10, two checksum hex characters at 11 and 12, and 13, 10, 3 at bytes 13 to
                    ' 15.
                    If ((byaBuffer(0) = 2) And (byaBuffer(13) = 13) And (byaBuffer(14) = 10) And (byaBuffer(15) = 3)) Then


                        ' XORs the five bytes written as hex pairs in bytes 1 to 10. For example,
                        ' the pairs "01","02","04","08","10" give 0x1F, which must equal the pair
                        ' at bytes 11 and 12 ("1F"). The "&H" prefix makes the string conversion
                        ' parse hex. A non-hex character makes CType throw, and nothing in this
                        ' method catches that.
                        For ilcount = 0 To 4
                            ascistr = "&H" & Chr(byaBuffer((1 + (ilcount * 2)))) & Chr(byaBuffer((2 + (ilcount * 2))))
                            bytdata = bytdata Xor CType(ascistr, Byte)
                        Next
                        ascistr = "&H" & Chr(byaBuffer(11)) & Chr(byaBuffer(12))
                        If bytdata = CType(ascistr, Byte) Then
                            ' The id is the ten hex characters themselves, not the decoded bytes.
                            ascistr = System.Text.ASCIIEncoding.ASCII.GetString(byaBuffer, 1, 10)
                            id = ascistr
                            success = True
                        End If

                    End If
                End If
            End If

            Return success
        End Function

        ''' <summary>
        ''' Sends dataout as ASCII (characters outside ASCII become "?") through FT_WriteStream. It
        ''' returns FT_DEVICE_NOT_OPENED for a zero handle, and turns an OK write into
        ''' FT_OTHER_ERROR unless every byte was reported written.
        ''' </summary>
        Public Function commwrite(ByVal ftdihandle As Integer, ByVal dataout As String) As FT_STATUS
            Dim ft_status As FT_STATUS = FT_STATUS.FT_DEVICE_NOT_OPENED
            Dim lngBytes As Integer = 0
            Dim byaBuffer() As Byte
            If ftdihandle <> 0 Then
                byaBuffer = System.Text.ASCIIEncoding.ASCII.GetBytes(dataout)

                ft_status = D2XX_mod.FT_WriteStream(ftdihandle, byaBuffer, byaBuffer.Length + 1, lngBytes)
                If ft_status = FT_STATUS.FT_OK AndAlso lngBytes <> byaBuffer.Length Then
                    ft_status = FT_STATUS.FT_OTHER_ERROR
                End If
            End If
            Return ft_status
        End Function


        ''' <summary>
        ''' FT_GetStatus also reports transmit-queue and event values, which are discarded here;
        ''' only rxbytes and the status reach the caller.
        ''' </summary>
        Public Function commdatatoread(ByVal ftdihandle As Integer, ByRef rxbytes As Integer) As FT_STATUS
            Dim txbytes As Integer
            Dim junk As Integer
            Return D2XX_mod.FT_GetStatus(ftdihandle, rxbytes, txbytes, junk)
        End Function


        ''' <summary>
        ''' Returns True when bytes are waiting. The driver status is ignored, so a failed query
        ''' counts as no data unless the driver changed rxbytes.
        ''' </summary>
        Public Function commdatatoread(ByVal ftdihandle As Integer) As Boolean
            Dim rxbytes As Integer = 0
            Dim ft_status As FT_STATUS = commdatatoread(ftdihandle, rxbytes)

            Return (rxbytes > 0)
        End Function

        ''' <summary>
        ''' Reads a single byte into inbyte(0), so the caller must pass an array of at least one
        ''' element. The count actually read is discarded, and the call can wait up to the read
        ''' timeout set on the handle.
        ''' </summary>
        Public Function commreadbyte(ByVal ftdihandle As Integer, ByRef inbyte() As Byte) As FT_STATUS
            Dim ibytesread As Integer
            Return D2XX_mod.FT_Read(ftdihandle, inbyte, 1, ibytesread)

        End Function
        Public Function commreadbyte(ByVal ftdihandle As Integer) As Byte
            Dim ibytesavail As Integer = 0
            Dim ft_status As FT_STATUS
            Dim inbyte() As Byte = {0}
            Dim timeout As New System.Diagnostics.Stopwatch()

            ' The loop polls until the receive queue reports at least one byte, the driver reports an
            ' error or 10 seconds have passed; in the last two cases no byte is read and 0 is returned.
            timeout.Start()
            Do
                ft_status = commdatatoread(ftdihandle, ibytesavail)
            Loop While ibytesavail = 0 And ft_status = FT_STATUS.FT_OK And timeout.ElapsedMilliseconds < 10000

            If ibytesavail > 0 Then
                ft_status = commreadbyte(ftdihandle, inbyte)
            End If


            ' Returns 0 when nothing was read, which the caller cannot tell apart from a received
            ' zero byte.
            Return inbyte(0)
        End Function

        ''' <summary>
        ''' True only when serialno equals the serial number stored in
        ''' Globals.instrument.ftdirfidserialno.
        ''' </summary>
        Public Function alreadyassigned(ByVal serialno As String) As Boolean

            If Globals.instrument.ftdirfidserialno = serialno Then
                Return True
            End If
            Return False
        End Function

        Public Function alreadyassignedto(ByVal serialno As String) As String

            If Globals.instrument.ftdirfidserialno = serialno Then
                ' On a match, returns the Globals.lang.names entry selected by
                ' Globals.ms_guiText.safer.
                Return Globals.lang.names(Globals.ms_guiText.safer)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Only when serialno matches does this reset the stored serial number to "-" and call
        ''' save, so a non-matching serial number triggers no save.
        ''' </summary>
        Public Sub clearassignment(ByVal serialno As String)
            If Globals.instrument.ftdirfidserialno = serialno Then
                Globals.instrument.ftdirfidserialno = "-"
                Globals.instrument.save()
            End If

        End Sub

    End Class

End Module
