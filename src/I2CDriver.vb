''' <summary>
''' Wraps the "I2C1:" stream driver. Initialize opens the device, then sets 8-bit sub-addressing and
''' the slow baud index through DeviceIoControl. Read and Write select a slave address and a
''' sub-address before each transfer. Each IOCTL argument is a one-Integer structure that
''' StructToBytes serialises into the shared tmp buffer, which gives the 4 input bytes passed.
''' Initialize should succeed first so that Handle is usable, but Read and Write take the handle as
''' a parameter and reject only zero.
''' </summary>
Public Class I2CDriver
	Public Handle As Integer
	Private Const IOCTL_I2C_SET_SUBADDRESS_MODE As Integer = &H220004
	Private Const IOCTL_I2C_SET_SLAVE_ADDRESS As Integer = &H220000
	Private Const IOCTL_I2C_SET_BAUD_INDEX As Integer = &H220008
	Private tmp() As Byte
	''' <summary>
	''' Placeholder output buffer; every DeviceIoControl call here gives it an output size of 0.
	''' </summary>
	Private tmp_null(3) As Byte
	Public Structure MODE
		Public mode As Integer
	End Structure
	Public Structure ADDR
		Public address As Integer
	End Structure
	Dim _MODE As MODE
	Dim _ADDR As ADDR
	Sub New()
		Handle = 0
	End Sub
	Public Function Initialize() As Boolean
		Dim r As Boolean

		_MODE.mode = I2C.I2C_SUBADDRESS_MODE_8
		_ADDR.address = 0
		tmp_null(0) = 0 : tmp_null(1) = 0 : tmp_null(2) = 0 : tmp_null(3) = 0

		Handle = WINCEAPI.CreateFile("I2C1:", WINCEAPI.GENERIC_READ Or WINCEAPI.GENERIC_WRITE, 0, 0, WINCEAPI.OPEN_EXISTING, 0, 0)
		If Handle = 0 Or Handle = WINCEAPI.INVALID_HANDLE_VALUE Then Return False

		' Set I2C sub address mode
		WINCEAPI.StructToBytes(_MODE, tmp)

		' Only the baud-index result below is returned.
		r = WINCEAPI.DeviceIoControl(Handle, IOCTL_I2C_SET_SUBADDRESS_MODE, tmp, 4, tmp_null, 0, 0, 0)

		'Set I2C baud index
		_MODE.mode = I2C.SLOWSPEED_MODE
		WINCEAPI.StructToBytes(_MODE, tmp)

		r = WINCEAPI.DeviceIoControl(Handle, IOCTL_I2C_SET_BAUD_INDEX, tmp, 4, tmp_null, 0, 0, 0)
		Return r

	End Function

	Public Function Read(ByVal hI2c As Integer, ByVal address As Byte, ByVal subAddress As Byte, ByVal rcvLength As Byte, ByRef recvBuff() As Byte) As Boolean
		Dim r As Boolean
		Dim ret As Integer

		If hI2c = 0 Then Return False
		' Integer division drops the low bit of the 8-bit bus address to give the 7-bit form, e.g.
		' &HA0 becomes &H50.
		_ADDR.address = address \ 2

		WINCEAPI.StructToBytes(_ADDR, tmp)
		r = WINCEAPI.DeviceIoControl(hI2c, IOCTL_I2C_SET_SLAVE_ADDRESS, tmp, 4, tmp_null, 0, 0, 0)
		' The sub-address reaches the driver as the file position, measured from the start of the
		' file (mode 0).
		WINCEAPI.SetFilePointer(hI2c, subAddress, 0, 0)
		r = (WINCEAPI.ReadFile(hI2c, recvBuff, rcvLength, ret, 0) <> 0) ' fail is 0

		Return r
	End Function

	Public Function Write(ByVal hI2c As Integer, ByVal address As Byte, ByVal subAddress As Byte, ByVal rcvLength As Byte, ByRef pWriteBuff() As Byte) As Boolean
		Dim r As Boolean
		Dim ret As Integer

		If hI2c = 0 Then Return False
		_ADDR.address = address \ 2
		WINCEAPI.StructToBytes(_ADDR, tmp)
		r = WINCEAPI.DeviceIoControl(hI2c, IOCTL_I2C_SET_SLAVE_ADDRESS, tmp, 4, tmp_null, 0, 0, 0)
		WINCEAPI.SetFilePointer(hI2c, subAddress, 0, 0)
		r = (WINCEAPI.WriteFile(hI2c, pWriteBuff, rcvLength, ret, 0) <> 0) ' fail is 0

		Return r
	End Function
End Class
