' Collects Windows CE constants and P/Invoke declarations for coredll, Wininet and iphlpapi, plus
' marshalling helpers. StructToBytes and BytesToStruct move a structure to and from a byte array
' through a temporary unmanaged block. StructToBytes is how I2CDriver builds its DeviceIoControl
' input buffers. ByteCompare checks two byte ranges for equality.
Imports System.Runtime.InteropServices

Module WINCEAPI
	Public Const HKEY_CLASSES_ROOT As Integer = &H80000000
	Public Const HKEY_CURRENT_USER As Integer = &H80000001
	Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
	Public Const HKEY_USERS As Integer = &H80000003
	Public Const GENERIC_READ As UInt32 = &H80000000UI
	Public Const GENERIC_WRITE As UInt32 = &H40000000UI
	Public Const OPEN_EXISTING As Integer = 3
	Public Const INVALID_HANDLE_VALUE As Integer = -1
	Public Const NULL As Integer = 0
	Public Const SW_SHOW As Integer = 5
	Public Const SW_HIDE As Integer = 0
	Public Const IDC_BUTTON1 As Integer = 1000
	Public Const CCM_FIRST As Long = &H2000
	Public Const WM_USER As Integer = &H400
	Public Const WM_CLOSE As Integer = &H10
	Public Const PBM_SETBKCOLOR As Long = &H2001
	Public Const PBM_SETPOS As Integer = &H402
	Public Const PBM_SETBARCOLOR As Integer = &H409
	Public Const PBM_GETRANGE As Integer = &H407
	Public Const PBM_DELTAPOS As Integer = &H403
	Public Const PBM_GETPOS As Integer = &H408
	Public Const BM_CLICK As Integer = &HF5

	''' <summary>
	''' The file name is marshalled as an ANSI string. I2CDriver opens "I2C1:" with read and write
	''' access, no sharing and OPEN_EXISTING, and treats a result of 0 or -1 as failure.
	''' </summary>
	Public Declare Function CreateFile Lib "Coredll.dll" Alias "CreateFile" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String, ByVal dwDesiredAccess As UInt32, ByVal dwShareMode As UInt32, ByVal lpSecurityAttributes As Int32, ByVal dwCreationDisposition As UInt32, ByVal dwFlagsAndAttributes As UInt32, ByVal hTemplateFile As Int32) As Int32
	Public Declare Function SetFilePointer Lib "Coredll.dll" Alias "SetFilePointer" (ByVal hFile As Int32, ByVal cnt As UInt32, ByRef distance As UInt32, ByVal mode As UInt32) As Int32
	Public Declare Function ReadFile Lib "Coredll.dll" Alias "ReadFile" (ByVal hFile As Int32, ByVal InBuff() As Byte, ByVal nNumberOfBytesToRead As UInt32, ByRef lpNumberOfBytesRead As UInt32, ByRef lpOverlapped As UInt32) As Int32
	Public Declare Function WriteFile Lib "Coredll.dll" Alias "WriteFile" (ByVal hFile As Int32, ByVal InBuff() As Byte, _
										ByVal nNumberOfBytesToWrite As UInt32, ByRef lpNumberOfBytesWritten As UInt32, ByRef lpOverlapped As UInt32) As Int32
	Public Declare Function CloseHandle Lib "Coredll.dll" Alias "CloseHandle" (ByVal hObject As Int32) As Int32
	''' <summary>
	''' Returns Boolean success; the I2C callers pass 4 input bytes and an output size of 0.
	''' </summary>
	Public Declare Function DeviceIoControl Lib "Coredll.dll" Alias "DeviceIoControl" _
			(ByVal hDevice As Integer, ByVal dwIoControlCode As UInt32, ByVal InBuff() As Byte, _
			ByVal nInBufferSize As UInt32, ByVal OutBuffer() As Byte, ByVal nOutBufferSize As UInt32, _
			ByRef lpBytesReturned As UInt32, ByRef lpOverlapped As UInt32) As Boolean
	Public Declare Function LoadLibrary Lib "Coredll.dll" Alias "LoadLibrary" (ByVal lpFileName As String) As Int32
	Public Declare Function ActivateDeviceEx Lib "Coredll.dll" Alias "ActivateDeviceEx" (ByVal RegKey As String, ByRef lpRegEnts As Integer, ByVal cRegEnts As UInt32, ByRef lpvParam As Integer) As Int32
	Declare Function ShowWindow Lib "coredll.dll" (ByVal hwnd As IntPtr, ByVal nCmdShow As Integer) As Integer
	Declare Function FindWindow Lib "coredll.dll" (ByVal lpWindowName As String, ByVal lpClassName As String) As Integer
	Declare Function GetWindowText Lib "Coredll.dll" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Long) As Integer
	Declare Function SetWindowText Lib "Coredll.dll" (ByVal hwnd As Integer, ByVal lpString As String) As Integer
	Declare Function GetDlgItem Lib "coredll.dll" (ByVal hwnd As Integer, ByVal ID As Integer) As Integer
	Declare Function SendMessage Lib "coredll.dll" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
	''' <summary>
	''' This alias of SendMessage passes lParam as a PBRANGE by reference, so the callee can fill
	''' iLow and iHigh, as a progress-bar range query does.
	''' </summary>
	Public Declare Function SendMessageA Lib "coredll.dll" Alias "SendMessage" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As PBRANGE) As Integer

	Public Structure PBRANGE
		Public iLow As Integer
		Public iHigh As Integer
	End Structure

	Public Declare Function InternetGetConnectedState Lib "Wininet.dll" Alias "InternetGetConnectedState" (ByRef flag As Integer, ByVal mode As Integer) As Integer


	Public Declare Function SendARP Lib "iphlpapi.dll" Alias "SendARP" (ByVal destIP As Integer, ByVal srcIP As Integer, ByRef MAC As Integer, ByRef cnt As Integer) As Integer
	Public Declare Function RegFlushKey Lib "coredll.dll" (ByVal hwnd As Integer) As Integer

	''' <summary>
	''' Serialises a structure to exactly Marshal.SizeOf bytes. The struct is copied into freshly
	''' allocated unmanaged memory, then copied out into bytes, and the block is freed. A structure
	''' holding one Integer, like I2CDriver.MODE, yields 4 bytes. Because objStruct is typed Object,
	''' a value-type argument is boxed on the way in.
	''' </summary>
	Public Sub StructToBytes(ByVal objStruct As Object, ByRef bytes() As Byte)
		Dim ptr As IntPtr
		Dim size As Integer = Marshal.SizeOf(objStruct)
		' ReDim discards whatever bytes held, so a caller may pass Nothing or a reused buffer.
		ReDim bytes(size - 1)
		ptr = Marshal.AllocHGlobal(size)
		Marshal.StructureToPtr(objStruct, ptr, False)
		Marshal.Copy(ptr, bytes, 0, size)
		Marshal.FreeHGlobal(ptr)
	End Sub

	''' <summary>
	''' Rebuilds a structure of mytype from the first Marshal.SizeOf bytes and ignores any extra
	''' bytes. A shorter array returns Nothing instead of reading past its end. The caller must cast
	''' the returned Object.
	''' </summary>
	Public Function BytesToStruct(ByRef bytes() As Byte, ByVal mytype As Type) As Object
		Dim obj As Object
		Dim ptr As IntPtr
		Dim size As Integer = Marshal.SizeOf(mytype)
		If size > bytes.Length Then Return Nothing
		ptr = Marshal.AllocHGlobal(size)
		Marshal.Copy(bytes, 0, ptr, size)
		obj = Marshal.PtrToStructure(ptr, mytype)
		Marshal.FreeHGlobal(ptr)
		Return obj
	End Function

	' return true if buffer compare equal
	Public Function ByteCompare(ByRef a() As Byte, ByVal index_a As UInt32, ByRef b() As Byte, ByVal index_b As UInt32, ByVal size As Integer) As Boolean
		Dim i As Integer
		For i = 0 To size - 1
			If (a(index_a + i) <> b(index_b + i)) Then Return False
		Next
		Return True
	End Function
End Module
