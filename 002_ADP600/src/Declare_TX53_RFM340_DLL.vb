' Declares, for a Windows CE device, the native entry points of CoreDll and of a board-support DLL
' loaded from a fixed SD-card path, grouped by subsystem. Alongside them sit the constants and
' flag masks those calls take. Most hardware functions return an Int32 and pass data through ByRef
' scalars or caller-allocated arrays. The only procedure with a body is MouseClick, which turns
' pixel coordinates into absolute mouse_event units and sends a press and a release. The public
' fields FPGAFilename, hWndTmp and hWndChild are module-level state that the rest of the program
' can read and set.
Imports System.Runtime.InteropServices


Module Declare_TX53_RFM340_DLL

	'API and DLL Declarations

	' *** Change to the FileName of the FPGA to be loaded, if different than Default of FPGA.rbt ***

	Public FPGAFilename As String = "FPGA.rbt"

	''' <summary>
	''' HAL repeats the path written in every Declare below, but a Declare Lib clause needs a string
	''' literal, so moving the DLL means editing each Declare line as well as this constant.
	''' </summary>
	Public Const HAL As String = "\SDMemory\ADP600\TX53_RFM340-DLL.DLL"

	' ******************************
	' *** SYSTEM TIME API

	Public Structure SYSTEMTIME				'Systime for GetSystemTime & SetSystemTime
		''' <summary>
		''' The eight UShort fields, in this order, follow the 16-byte Win32 SYSTEMTIME layout, so
		''' reordering or retyping a field would scramble what GetSystemTime, SetSystemTime,
		''' RTC_Read and RTC_Write exchange through their ByRef argument.
		''' </summary>
		Public Year As UShort
		Public Month As UShort
		Public DayOfWeek As UShort
		Public Day As UShort
		Public Hour As UShort
		Public Minute As UShort
		Public Second As UShort
		Public Milliseconds As UShort
	End Structure

	''' <summary>
	''' ByRef passes the caller's structure by address, so the native call fills it in place; the
	''' Win32 GetSystemTime value is UTC, not local time.
	''' </summary>
	Public Declare Function GetSystemTime Lib "CoreDll.dll" (ByRef lpSystemTime As SYSTEMTIME) As UInteger
	Public Declare Function SetSystemTime Lib "CoreDll.dll" (ByRef lpSystemTime As SYSTEMTIME) As UInteger


	' ******************************
	' *** RUN APPLICATION AT EVENT

	Public Declare Function CeRunAppAtEvent Lib "Coredll" (ByVal pwszAppName As String, ByVal lWhichEvent As Int32) As Boolean

	''' <summary>
	''' Values run from 0 to 15, all within the Int32 range of the lWhichEvent argument of
	''' CeRunAppAtEvent even though the constants are typed Int64.
	''' </summary>
	Public Const NOTIFICATION_EVENT_NONE As Int64 = 0
	Public Const NOTIFICATION_EVENT_TIME_CHANGE As Int64 = 1
	Public Const NOTIFICATION_EVENT_SYNC_END As Int64 = 2
	Public Const NOTIFICATION_EVENT_ON_AC_POWER As Int64 = 3
	Public Const NOTIFICATION_EVENT_OFF_AC_POWER As Int64 = 4
	Public Const NOTIFICATION_EVENT_NET_CONNECT As Int64 = 5
	Public Const NOTIFICATION_EVENT_NET_DISCONNECT As Int64 = 6
	Public Const NOTIFICATION_EVENT_DEVICE_CHANGE As Int64 = 7
	Public Const NOTIFICATION_EVENT_IR_DISCOVERED As Int64 = 8
	Public Const NOTIFICATION_EVENT_RS232_DETECTED As Int64 = 9
	Public Const NOTIFICATION_EVENT_RESTORE_END As Int64 = 10
	Public Const NOTIFICATION_EVENT_WAKEUP As Int64 = 11
	Public Const NOTIFICATION_EVENT_TZ_CHANGE As Int64 = 12
	Public Const NOTIFICATION_EVENT_MACHINE_NAME_CHANGE As Int64 = 13
	Public Const NOTIFICATION_EVENT_RNDIS_FN_DETECTED As Int64 = 14
	Public Const NOTIFICATION_EVENT_INTERNET_PROXY_CHANGE As Int64 = 15

	' ******************************
	' *** KEY BOARD API

	Public Const DTR_CONTROL_DISABLE As Integer = &H0
	''' <summary>
	''' These DTR values and the RTS values below are plain Int32 codes, the same type as the DTR
	''' and RTS arguments of Com_Open.
	''' </summary>
	Public Const DTR_CONTROL_ENABLE As Integer = &H1
	Public Const DTR_CONTROL_HANDSHAKE As Integer = &H2

	Public Const RTS_CONTROL_DISABLE As Integer = &H0
	Public Const RTS_CONTROL_ENABLE As Integer = &H1
	Public Const RTS_CONTROL_HANDSHAKE As Integer = &H2
	Public Const RTS_CONTROL_TOGGLE As Integer = &H3

	''' <summary>
	''' Sends a synthetic key event through the platform input system; bVk is the virtual key code
	''' and dwFlags chooses press or release.
	''' </summary>
	Declare Function keybd_event Lib "coredll.dll" Alias "keybd_event" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Int32, ByVal dwExtraInfo As Int32) As Boolean
	''' <summary>
	''' Used by MouseClick to inject pointer input; dx and dy are read as absolute coordinates only
	''' when MOUSEEVENTF_ABSOLUTE is in dwFlags.
	''' </summary>
	Declare Sub mouse_event Lib "coredll.dll" Alias "mouse_event" (ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal cButtons As Integer, ByVal dwExtraInfo As Integer)

	Public Const MOUSEEVENTF_LEFTDOWN As Integer = &H2
	Public Const MOUSEEVENTF_LEFTUP As Integer = &H4
	''' <summary>
	''' MOVE and ABSOLUTE are Private, so only code in this module, in practice MouseClick, can
	''' build absolute pointer moves with them; LEFTDOWN and LEFTUP stay Public.
	''' </summary>
	Private Const MOUSEEVENTF_MOVE As Integer = &H1
	Private Const MOUSEEVENTF_ABSOLUTE As Integer = &H8000

	' ******************************
	' *** TX53-RFM340-DLL Version API

	Declare Unicode Function Version Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByRef Major As Int32, ByRef Minor As Int32, ByRef Release As Int32) As Int32
	''' <summary>
	''' OSBuild, RFMBuild and KeyBuild share the Version signature: three ByRef Int32 values that
	''' the native side can fill, with the function result returned separately.
	''' </summary>
	Declare Unicode Function OSBuild Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByRef Major As Int32, ByRef Minor As Int32, ByRef Release As Int32) As Int32
	Declare Unicode Function RFMBuild Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByRef Major As Int32, ByRef Minor As Int32, ByRef Release As Int32) As Int32
	Declare Unicode Function KeyBuild Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByRef Major As Int32, ByRef Minor As Int32, ByRef Release As Int32) As Int32

	' ******************************
	' *** TX53-RFM340-DLL Error Checking

	Declare Unicode Function Last_Error Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32

	' ******************************
	' *** HARDWARE

	Declare Unicode Function Hardware_Open Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	Declare Unicode Function Hardware_Close Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	Declare Unicode Function Hardware_Debug Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32

	' ******************************
	' *** SERIAL COM

	Declare Unicode Function Com_Open Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal ComPort As Int32, ByVal BaudRate As Int32, ByVal DTR As Int32, ByVal RTS As Int32) As Int32
	Declare Unicode Function Com_Close Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal ComPort As Int32) As Int32
	''' <summary>
	''' ThreadCount and MessageLength come back through ByRef, so the caller declares them as
	''' variables before the call and reads them afterwards.
	''' </summary>
	Declare Unicode Function Com_Status Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal ComPort As Int32, ByRef ThreadCount As Int32, ByRef MessageLength As Int32) As Int32
	''' <summary>
	''' buff goes to native code as a pointer to its first element, and Length tells the native side
	''' how many bytes to take from it.
	''' </summary>
	Declare Unicode Function Com_Write Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal ComPort As Int32, ByVal Length As Int32, ByVal buff() As Byte) As Int32
	''' <summary>
	''' Unlike Com_Write, Length is ByRef, so the native side can write a value back through it;
	''' buff has to be allocated by the caller before the call because native code fills it.
	''' </summary>
	Declare Unicode Function Com_Read Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal ComPort As Int32, ByRef Length As Int32, ByVal buff() As Byte) As Int32

	' ******************************
	' *** DETECTOR DLL Api

	Declare Unicode Function Detector_Type Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Type As Int16) As Int32

	''' <summary>
	''' The Int16 base type sets how many bytes the Mode argument occupies when passed to
	''' Detector_Read and Detector_ReadV; changing it would change what the native side receives.
	''' </summary>
	Enum ModeType As Int16			'ENUM for Detector_Read MODE argument
		Read = -1					'Read Old Eprom Drt file and put Data in Current DRT file, If No old Eprom then use Current DRT file
		Normal = 0					'No writing, Use Current DRT File
		Write = 1					'Write Current RAW Data into Current Drt file and Write the current DRT file to the Eprom
	End Enum

	Declare Unicode Function Detector_Version Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	''' <summary>
	''' Every array is allocated by the caller and passed as a pointer; the Int16 values IdentSize,
	''' Size and Length travel beside Ident, the three read arrays and FilePath.
	''' </summary>
	Declare Unicode Function Detector_Read Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Mode As ModeType, ByVal IdentSize As Int16, ByVal Ident() As Int16, ByVal Size As Int16, ByVal Read1() As Int16, ByVal Read2() As Int16, ByVal Read3() As Int16, ByVal Length As Int16, ByVal FilePath() As Byte) As Int32

	' delcare read perform to get values back vers 3.2
	Declare Unicode Function Detector_Scan_Setup Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal AveragingCount As Int32) As Int32
	''' <summary>
	''' Takes no arguments and reports its result only through the Int32 return value.
	''' </summary>
	Declare Unicode Function Detector_Scan_Count Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	''' <summary>
	''' Dark and Meas are caller-owned Int16 arrays passed by pointer for the native side to fill.
	''' </summary>
	Declare Unicode Function Detector_Scan_Read Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Dark() As Int16, ByVal Meas() As Int16) As Int32

	''' <summary>
	''' The Alias binds this managed name to the native export Detector_Scan_Config, so callers use
	''' Detector_Scan_Read_Config while the Alias string must keep matching the DLL's export name.
	''' </summary>
	Declare Unicode Function Detector_Scan_Read_Config Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" Alias _
			"Detector_Scan_Config" (ByVal Dark() As Int16, ByVal Meas() As Int16) As Int32

	' Get latest file name from mezzanine, vers 3.2 use only.
	Declare Unicode Function Detector_FileName Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Length As Int16, ByVal FilePath() As Byte) As Int32
	''' <summary>
	''' Same parameter list as Detector_Read but bound to a separate export, so both can be called
	''' side by side.
	''' </summary>
	Declare Unicode Function Detector_ReadV Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Mode As ModeType, ByVal IdentSize As Int16, ByVal Ident() As Int16, ByVal Size As Int16, ByVal Read1() As Int16, ByVal Read2() As Int16, ByVal Read3() As Int16, ByVal Length As Int16, ByVal FilePath() As Byte) As Int32

	''' <summary>
	''' Status, Busy and Finish are three separate ByRef outputs read after the call returns.
	''' </summary>
	Declare Unicode Function Detector_Status Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByRef Status As Int32, ByRef Busy As Int32, ByRef Finish As Int32) As Int32
	''' <summary>
	''' The byte read from the given address comes back through an Int32 ByRef argument, not a Byte.
	''' </summary>
	Declare Unicode Function Detector_Eprom_Read_Byte Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Address As Int32, ByRef Data As Int32) As Int32
	Declare Unicode Function Detector_Eprom_Write_Byte Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Address As Int32, ByVal Data As Int32) As Int32

	''' <summary>
	''' Detector_DtoA_Write and Detector_DtoA_Read pair up by Address, one taking Data by value and
	''' the other returning it ByRef.
	''' </summary>
	Declare Unicode Function Detector_DtoA_Write Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Address As Int32, ByVal Data As Int32) As Int32
	Declare Unicode Function Detector_DtoA_Read Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Address As Int32, ByRef Data As Int32) As Int32

	' ******************************
	' *** RFID DLL Api

	Declare Unicode Function RFID_Open Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	Declare Unicode Function RFID_Close Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	''' <summary>
	''' Data is a caller-allocated byte buffer and Length is passed by value beside it.
	''' </summary>
	Declare Unicode Function RFID_Read Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Length As Int32, ByVal Data() As Byte) As Int32
	Declare Unicode Function RFID_Status Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32


	' ******************************
	' *** FPGA DLL Api

	Declare Unicode Function FPGA_Load Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	''' <summary>
	''' Under a Unicode Declare the String is marshalled as a wide-character string, and Length is
	''' passed separately; FPGAFilename is a String that can be given here.
	''' </summary>
	Declare Unicode Function FPGA_Load_File Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Length As Int32, ByVal File As String) As Int32

	Declare Unicode Function FPGA_Status Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32

	' ******************************
	' *** POWER DLL Api

	Declare Unicode Function Power_LED Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal State As Int32) As Int32
	''' <summary>
	''' Presser_Status and Power_Fail take no arguments and report only through their Int32 return.
	''' </summary>
	Declare Unicode Function Presser_Status Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	Declare Unicode Function Power_Fail Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32

	' ******************************
	' *** AUX OUTPUTS DLL Api

	Declare Unicode Function Aux_Output Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Aux1 As Int32, ByVal Aux2 As Int32, ByVal Aux3 As Int32) As Int32

	' ******************************
	' *** PELTIER COOLER DLL Api

	Declare Unicode Function Peltier_Output Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Status As Int32) As Int32

	' ******************************
	' *** UART 1 DLL Api

	Declare Unicode Function Uart1_232 Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	''' <summary>
	''' Uart1_232 and Uart1_485 take no arguments, while Uart1_Mode takes its setting as one Int32.
	''' </summary>
	Declare Unicode Function Uart1_485 Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	Declare Unicode Function Uart1_Mode Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Mode As Int32) As Int32

	' ******************************
	' *** UART 2 DLL Api

	Declare Unicode Function Uart2_232 Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	Declare Unicode Function Uart2_485 Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	''' <summary>
	''' Same three-call pattern as the UART 1 group.
	''' </summary>
	Declare Unicode Function Uart2_Mode Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Mode As Int32) As Int32

	' ******************************
	' *** UART 12 DLL Api

	Declare Unicode Function Uart12_Enable Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	Declare Unicode Function Uart12_Disable Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	''' <summary>
	''' Enable and Disable take no arguments, and Mode takes one Int32 like the per-UART Mode calls.
	''' </summary>
	Declare Unicode Function Uart12_Mode Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Mode As Int32) As Int32

	' ******************************
	' *** LCD DLL Api

	Declare Unicode Function Power_LCD Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Mode As Int32) As Int32
	''' <summary>
	''' Power_LCD and BackLight each take one Int32 by value.
	''' </summary>
	Declare Unicode Function BackLight Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Value As Int32) As Int32

	' ******************************
	' *** USB PRINTER LPT API

	Declare Unicode Function USB_Printer_Print Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Length As Int32, ByVal Buffer() As Byte) As Int32

	' ******************************
	' *** PRINTER LPT API

	Declare Unicode Function LPT_Print Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Length As Int32, ByVal Buffer() As Byte) As Int32
	''' <summary>
	''' LPT_Status and LPT_Reset take no arguments and return Int32, while LPT_Print takes a length
	''' and a caller-owned byte buffer.
	''' </summary>
	Declare Unicode Function LPT_Status Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	Declare Unicode Function LPT_Reset Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32

	' ******************************
	' *** RTC API

	Declare Unicode Function RTC_Write Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByRef st As SYSTEMTIME) As Boolean
	''' <summary>
	''' The Boolean result is marshalled as a four-byte Win32 BOOL, and st is filled in place, just
	''' as with GetSystemTime.
	''' </summary>
	Declare Unicode Function RTC_Read Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByRef st As SYSTEMTIME) As Boolean

	' ******************************
	' *** I2C DLL Api

	Declare Unicode Function I2C_Read Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal DeviceAddress As Byte, ByVal MemoryAddress As Byte, ByRef Data As Byte) As Int32
	''' <summary>
	''' Data goes ByVal here but ByRef in I2C_Read, since a read has to give a byte back through the
	''' argument.
	''' </summary>
	Declare Unicode Function I2C_Write Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal DeviceAddress As Byte, ByVal MemoryAddress As Byte, ByVal Data As Byte) As Int32

	' ******************************
	' *** TEC DLL Api

	Declare Unicode Function TEC_Status Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByRef OpenStatus As Int16, ByRef TecCommand As Int16, ByRef TECAck As Int16, ByRef TECHandles As Int16) As Int32
	''' <summary>
	''' Both buffers are allocated by the caller, and this TEC call takes an extra Reply array that
	''' POL_Send_Command does not.
	''' </summary>
	Declare Unicode Function TEC_Send_Command Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal LengthOfCommand As Int16, ByVal TECCommand() As Byte, ByVal LengthofRXBuffer As Int16, ByVal RXBuffer() As Byte, ByVal Reply() As Byte) As Int32
	Declare Unicode Function TEC_Reset Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32

	' ******************************
	' *** POLARIZER DLL Api

	Declare Unicode Function POL_Send_Command Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal LengthOfCommand As Int16, ByVal TECCommand() As Byte, ByVal LengthofRXBuffer As Int16, ByVal RXBuffer() As Byte) As Int32
	''' <summary>
	''' Mirrors TEC_Status: four ByRef Int16 outputs read once the call returns.
	''' </summary>
	Declare Unicode Function POL_Status Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByRef OpenStatus As Int16, ByRef POLCommand As Int16, ByRef POLAck As Int16, ByRef POLHandles As Int16) As Int32

	Declare Unicode Function POL_Config_Read Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByRef Config As Int16) As Int32
	''' <summary>
	''' Config goes ByVal on write and ByRef on read, so it has to be a variable when calling
	''' POL_Config_Read.
	''' </summary>
	Declare Unicode Function POL_Config_Write Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal Config As Int16) As Int32

	' ******************************
	' *** MODEM Api

	Declare Unicode Function Modem_X_Setup Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	Declare Unicode Function Modem_X_Start Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal ComPOrt As Int32, ByVal Baudrate As Int32) As Int32
	''' <summary>
	''' Status, Block and Count come back through ByRef, so the caller can poll this call.
	''' </summary>
	Declare Unicode Function Modem_X_Status Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByRef Status As Int32, ByRef Block As Int32, ByRef Count As Int32) As Int32
	Declare Unicode Function Modem_X_Stop Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32

	' ******************************
	' *** Mouse

	Declare Unicode Sub Mouse_Hide Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" ()
	''' <summary>
	''' Mouse_Hide and Mouse_Show are declared as Sub, so they return nothing to check.
	''' </summary>
	Declare Unicode Sub Mouse_Show Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" ()

	' ******************************
	' *** FPGA

	Public Const FPGA_CONTROL_WRITE As Int32 = 0
	''' <summary>
	''' Values for the ReadWrite argument of FPGA_Control.
	''' </summary>
	Public Const FPGA_CONTROL_READ As Int32 = 1

	''' <summary>
	''' Register numbers 0 to 7 for the Address argument of FPGA_Control.
	''' </summary>
	Public Const FPGA_CONTROL_REG_VER As Int32 = 0
	Public Const FPGA_CONTROL_REG_CTL As Int32 = 1
	Public Const FPGA_CONTROL_REG_STS As Int32 = 2
	Public Const FPGA_CONTROL_REG_DVR As Int32 = 3
	Public Const FPGA_CONTROL_REG_CYC As Int32 = 4
	Public Const FPGA_CONTROL_REG_DHR As Int32 = 5
	Public Const FPGA_CONTROL_REG_SKP As Int32 = 6
	Public Const FPGA_CONTROL_REG_DTA As Int32 = 7

	''' <summary>
	''' Each status mask is a single bit, so a register value read into Data is tested with And, and
	''' several bits can be set in one value at once.
	''' </summary>
	Public Const FPGA_CONTROL_REG_STS_START As Int32 = &H1
	Public Const FPGA_CONTROL_REG_STS_DATA_AVAIL As Int32 = &H2
	Public Const FPGA_CONTROL_REG_STS_FF_EMPTY As Int32 = &H4
	Public Const FPGA_CONTROL_REG_STS_FF_FULL As Int32 = &H8

	''' <summary>
	''' Control masks are single bits as well and can be combined with Or into one Data value for
	''' the CTL register.
	''' </summary>
	Public Const FPGA_CONTROL_REG_CTL_START As Int32 = &H1
	Public Const FPGA_CONTROL_REG_CTL_HB As Int32 = &H2
	Public Const FPGA_CONTROL_REG_CTL_RAMP As Int32 = &H4
	Public Const FPGA_CONTROL_REG_CTL_CLR As Int32 = &H8

	''' <summary>
	''' Data is ByRef, so one variable can carry a value in either direction depending on ReadWrite.
	''' </summary>
	Declare Unicode Function FPGA_Control Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal ReadWrite As Int32, ByVal Address As Int32, ByRef Data As Int32) As Int32
	Declare Unicode Function FPGA_CS Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByVal HighLow As Int32) As Int32

	' ******************************
	' *** FASTTRACK

	<DllImport("CoreDll.dll", EntryPoint:="QueryPerformanceCounter")> _
	Public Function QueryPerformanceCounter(ByRef lpPerformanceCount As Long) As Integer
	End Function

	' *** MouseClick(168,80) = Home Button
	' *** MouseClick(207,305) = /
	Public Sub MouseClick(ByVal x As Integer, ByVal y As Integer)
		' The scale factors map pixels onto the 0 to 65535 absolute range: 480 times 136.53125 and
		' 272 times 240.9375 both equal 65535, and for the Home Button at (168,80), 22937.25
		' becomes 22937 after CLng and 19275 stays exact.
		Dim NewX As Long = CLng(x * 136.53125)
		Dim NewY As Long = CLng(y * 240.9375)
		' Press and release go to the same point with MOVE and ABSOLUTE set, so the pointer lands
		' at the target first and the button goes down before it goes up, giving one click.
		mouse_event(MOUSEEVENTF_LEFTDOWN Or MOUSEEVENTF_MOVE Or MOUSEEVENTF_ABSOLUTE, CInt(NewX), CInt(NewY), 0, 0)
		mouse_event(MOUSEEVENTF_LEFTUP Or MOUSEEVENTF_MOVE Or MOUSEEVENTF_ABSOLUTE, CInt(NewX), CInt(NewY), 0, 0)
	End Sub

	' ******************************
	' *** Mobile Internet Pack Sizes

	<DllImport("coredll.dll", EntryPoint:="FindWindow")> _
	Public Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
	End Function

	''' <summary>
	''' Searches the children of hWnd1 that come after hWnd2 for a class and window name match,
	''' returning the handle as IntPtr.
	''' </summary>
	<DllImport("coredll.dll", EntryPoint:="FindWindowEx")> _
	Public Function FindWindowEx(ByVal hWnd1 As Int32, ByVal hWnd2 As Int32, ByVal lpsz1 As String, ByVal lpsz2 As String) As IntPtr
	End Function

	''' <summary>
	''' The visible argument takes SW_HIDE or SW_SHOW below.
	''' </summary>
	<DllImport("coredll.dll", EntryPoint:="ShowWindow")> _
	Public Function ShowWindow(ByVal hWnd As IntPtr, ByVal visible As Int32) As IntPtr
	End Function

	''' <summary>
	''' SW_HIDE and SW_SHOW are the 0 and 1 values for the visible argument of ShowWindow.
	''' </summary>
	Public Const SW_HIDE As Int32 = 0
	Public Const SW_SHOW As Int32 = 1
	Public Const GW_CHILD As Int32 = 5

	''' <summary>
	''' Public module fields shared with the rest of the program; they are Int32, the same type as
	''' the handle arguments of FindWindowEx.
	''' </summary>
	Public hWndTmp As Int32
	Public hWndChild As Int32

	' ******************************
	' *** Message Queue

	Public Declare Unicode Function MessageQueue_Start Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" (ByRef Status As Int32) As Int32
	''' <summary>
	''' MessageQueue_Start returns a ByRef Status as well as its result, while Stop and Status take
	''' no arguments.
	''' </summary>
	Public Declare Unicode Function MessageQueue_Stop Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32
	Public Declare Unicode Function MessageQueue_Status Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32

	' ******************************
	' *** File System

	Public Declare Unicode Function Get_Device_LPT1 Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32						' return 0 = noError or Device available, -1 = Error Device not available

	Public Declare Unicode Function Get_Device_DSK1 Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32						' return 0 = noError or Device available, -1 = Error Device not available

	Public Declare Unicode Function Get_Device_SD_CARD Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32				' return 0 = noError or Device available, -1 = Error Device not available
	Public Declare Unicode Function Get_Device_USB_DISK Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32				' return 0 = noError or Device available, -1 = Error Device not available

	''' <summary>
	''' Same no-argument Int32 form as the other device checks above.
	''' </summary>
	Public Declare Unicode Function Get_Device_FTDI Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32

	' ******************************
	' *** External Input

	Public Declare Unicode Function Get_Device_Keyboard Lib "\SDMemory\ADP600\TX53_RFM340-DLL.DLL" () As Int32				' return 0 = noError or Device available, -1 = Error Device not available

End Module
