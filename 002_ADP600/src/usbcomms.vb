''' <summary>
''' Wraps a native USB port library in module-level functions that share one device data structure
''' and a small lookahead buffer of received bytes. USBCommsOpen must succeed before reads or writes
''' do any work: it opens the port, initialises it and sets the interval timeouts.
''' USBCommsDataAvailable pulls one byte from the port into the buffer. USBCommsReadByte and
''' USBCommsReadData therefore empty that buffer before they use bytes read directly from the port.
''' Writes turn text into ASCII bytes and report success only when every byte was sent.
''' </summary>
Module usbcomms

    Public Declare Function WUSB_OpenPort Lib "TX53WinCEUSBDLL.dll" (ByRef DeviceData As STRUCTDEVICEDATA) As Boolean

    Public Declare Function WUSB_Init Lib "TX53WinCEUSBDLL.dll" (ByRef DeviceData As STRUCTDEVICEDATA) As Boolean

    Public Declare Function WUSB_ReadData Lib "TX53WinCEUSBDLL.dll" (ByRef DeviceData As STRUCTDEVICEDATA, ByRef ReadBuffer As Byte, ByVal BufferLength As UInt32, ByRef NumOfBytesRead As UInt32) As Boolean

    Public Declare Function WUSB_WriteData Lib "TX53WinCEUSBDLL.dll" (ByRef DeviceData As STRUCTDEVICEDATA, ByRef WriteBuffer As Byte, ByVal BufferLength As UInt32, ByRef NumOfBytesWrote As UInt32) As Boolean

    Public Declare Function WUSB_GetTimeOuts Lib "TX53WinCEUSBDLL.dll" (ByRef deviceData As STRUCTDEVICEDATA, ByRef commTime As STRUCTURECOMMTIMEOUTS) As Boolean

    Public Declare Function WUSB_SetTimeOuts Lib "TX53WinCEUSBDLL.dll" (ByRef deviceData As STRUCTDEVICEDATA, ByRef commTime As STRUCTURECOMMTIMEOUTS) As Boolean

    Public Declare Sub WUSB_ClosePort Lib "TX53WinCEUSBDLL.dll" (ByRef DeviceData As STRUCTDEVICEDATA)


    ''' <summary>
    ''' Passed ByRef to every native call, so the library works on this one shared copy rather than
    ''' on a duplicate.
    ''' </summary>
    Structure STRUCTDEVICEDATA
        Dim USBHandle As Integer
        Dim HandlesOpen As Boolean
    End Structure

    Structure STRUCTURECOMMTIMEOUTS
        Dim ReadIntervalTimeout As Integer
        Dim WriteIntervalTimeout As Integer
    End Structure


    Structure STRUCTUSBDEVICEINFO
        Dim VendorID As Int16
        Dim ProductID As Int16
        Dim DeviceSpeed As Byte
        Dim PipeInId As Byte
        Dim PipeOutId As Byte
        Dim ReadPacketSize As Int16
        Dim WritePacketSize As Int16
    End Structure

    Public deviceData As STRUCTDEVICEDATA = New STRUCTDEVICEDATA
    Public deviceInfo As STRUCTUSBDEVICEINFO = New STRUCTUSBDEVICEINFO
    ''' <summary>
    ''' Holds bytes already taken from the port but not yet consumed, with readbuffercount valid
    ''' bytes at the front. The shown code only adds a byte when the count is 0, so the count stays
    ''' at 0 or 1.
    ''' </summary>
    Dim readbuffer(512) As Byte
    Dim readbuffercount As Integer

    Function USBCommsOpen() As Boolean
        Dim status As Boolean
        Dim timeOut As STRUCTURECOMMTIMEOUTS
        status = True
        USBCommsOpen = False
        ' Returns early when HandlesOpen is already set, so calling this again does not reopen the
        ' port.
        If deviceData.HandlesOpen Then
            Return True
        End If
        status = WUSB_OpenPort(deviceData)
        If status = False Then
            Return False
        End If
        status = WUSB_Init(deviceData)
        If status = False Then
            ' Closes the port that was just opened when initialisation fails, so a failed open
            ' does not leave it held.
            WUSB_ClosePort(deviceData)
            Return False
        End If

        ' set the timeouts

        Dim readIntervalTimeout As Integer = 1 ' time in millseonds between bytes read
        Dim writeIntervalTimeout As Integer = 1

        timeOut.ReadIntervalTimeout = readIntervalTimeout
        timeOut.WriteIntervalTimeout = writeIntervalTimeout

        WUSB_SetTimeOuts(deviceData, timeOut)

        ' end set the timeouts


        Return True
    End Function

    Function USBCommsClose() As Boolean
        WUSB_ClosePort(deviceData)
        Return True
    End Function

    Function USBCommsDataAvailable() As Boolean
        Dim lengthread As Byte
        Dim Result As Boolean = False
        Dim readdata As Byte

        If deviceData.HandlesOpen Then
            ' The port is only probed when the buffer is empty. A single byte read lands at index
            ' 0. When the port is not open the result is False and nothing is read.
            If readbuffercount = 0 Then
                WUSB_ReadData(deviceData, readdata, 1, lengthread)
                If lengthread <> 0 Then
                    readbuffer(readbuffercount) = readdata
                    readbuffercount += 1
                    Result = True
                End If
            Else
                Result = True
            End If
        End If
        Return Result
    End Function


    Function USBCommsReadByte() As Byte

        Dim TimeWaitingForData As String = ""
        Dim sw As New System.Diagnostics.Stopwatch

        If readbuffercount > 0 Then  ' First check is some data available, 
            ' if yes then read a byte straight of the buffer and then move the entire buffer up one byte in length

            USBCommsReadByte = readbuffer(0)
            ' Shifts the whole array down one place, about 512 moves, however many of its bytes
            ' are valid.
            For i As Integer = 0 To readbuffer.Count - 2
                readbuffer(i) = readbuffer(i + 1)
            Next
            readbuffercount -= 1
        Else
            ' if no data available then wait until one becomes available

            sw.Reset()  ' Stopwatch code added to detect time spent in the below while loop
            sw.Start()  ' if greater than given time out then byte value is returned as 0

            ' Busy-polls for up to 10 seconds. Elapsed.Seconds is only the seconds part of the
            ' time, which is enough because the limit is under a minute.
            While (Not USBCommsDataAvailable() And sw.Elapsed.Seconds < 10)
            End While
            If sw.Elapsed.Seconds < 10 Then
                ' A byte is now buffered, so the recursive call takes the first branch and returns
                ' it.
                USBCommsReadByte = USBCommsReadByte()
            Else
                ' On timeout, 0 is returned and cannot be told apart from a received zero byte. A
                ' byte that arrives just at the limit stays buffered for the next call.
                USBCommsReadByte = 0
            End If

        End If

    End Function


    Function USBCommsReadData() As String
        Dim lengthread, lengthreadtotal As Integer
        Dim readdata(512) As Byte
        Dim Returnstring As String = ""
        ' Holds 2049 bytes, enough for the single lookahead byte plus up to 512 bytes from one
        ' native read.
        Dim overallbuffer((512 * 4)) As Byte

        If USBCommsDataAvailable() Then
            For i As Integer = 0 To readbuffercount - 1
                overallbuffer(i) = readbuffer(i)
            Next
            lengthreadtotal = readbuffercount
            readbuffercount = 0
            WUSB_ReadData(deviceData, readdata(0), 512, lengthread)
            For i As Integer = 0 To lengthread - 1
                overallbuffer(lengthreadtotal + i) = readdata(i)
            Next
            lengthreadtotal += lengthread
            ' Any nonzero total counts as True. For example, 1 buffered byte plus 20 read bytes
            ' decodes to 21 characters.
            If lengthreadtotal Then
                Returnstring = System.Text.ASCIIEncoding.ASCII.GetString(overallbuffer, 0, lengthreadtotal)
            End If
        End If
        Return Returnstring
    End Function


    Function USBCommsWrite(ByVal outstring As String) As Boolean
        Dim data() As Byte
        Dim lengthwrote As UInt32
        Dim sw As New System.Diagnostics.Stopwatch

        ' converts the data into an array of bytes before
        ' transmitting it.


        data = System.Text.ASCIIEncoding.ASCII.GetBytes(outstring)
        sw.Start()

        ' An empty string has no data(0), so there is nothing to send.
        If data.Length = 0 Then
            Return True
        End If
        WUSB_WriteData(deviceData, data(0), data.Length, lengthwrote)

        sw.Stop()

        ' ASCII encoding gives one byte per character, so the two lengths match only when the
        ' whole string was written.
        If lengthwrote = outstring.Length Then
            USBCommsWrite = True
        Else
            USBCommsWrite = False
        End If

    End Function

    Function USBCommsWriteLine(ByVal outstring As String) As Boolean
        ' Adds a carriage return and a line feed, sending two bytes more than the text itself.
        USBCommsWriteLine = USBCommsWrite(outstring + Chr(13) + Chr(10))
    End Function

End Module
