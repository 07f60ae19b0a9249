' Discards pending mouse messages from the calling thread's queue by calling PeekMessage from
' coredll in a loop until none remain, so that queued mouse input is dropped instead of
' dispatched.
Imports System
Imports System.Runtime.InteropServices
Imports System.Drawing

Module mouseflush

	''' <summary>
	''' These two codes bound the range of messages removed, covering the standard mouse messages.
	''' </summary>
	Private Const WM_MOUSEFIRST As UInt32 = &H200
	Private Const WM_MOUSELAST As UInt32 = &H20D

	Private Const PM_REMOVE As Integer = 1

	<DllImport("Coredll.dll", EntryPoint:="PeekMessage", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Private Function PeekMessage(ByRef lpMsg As NativeMessage, ByVal hWnd As IntPtr, _
	 ByVal wMsgFilterMin As UInt32, ByVal wMsgFilterMax As UInt32, ByVal flags As UInt32) As Boolean
	End Function

	''' <summary>
	''' Mirrors the native MSG layout field for field so PeekMessage can fill it; the order and
	''' sizes must stay as they are.
	''' </summary>
	Private Structure NativeMessage
		Public handle As IntPtr
		Public msg As UInt32
		Public wParam As IntPtr
		Public lParam As IntPtr
		Public time As UInt32
		Public p As Point
	End Structure

	Public Sub FlushMouseMessages()
		Dim msg As New NativeMessage

		' PM_REMOVE takes each message out of the queue rather than only peeking at it. A zero
		' window handle matches any window of this thread, so the loop ends only when no mouse
		' message is left.
		Do While PeekMessage(msg, IntPtr.Zero, WM_MOUSEFIRST, WM_MOUSELAST, PM_REMOVE)
		Loop
	End Sub

End Module
