''' <summary>
''' Writes data bytes to a slave's register through I2CDriver and reads them back. Arguments are
''' hexadecimal: the slave's 8-bit address, the register, then one or more data bytes.
''' </summary>
Module Program
	Sub Main(ByVal args() As String)
		If args.Length < 3 Then
			Console.WriteLine("usage: example ADDRESS REGISTER BYTE [BYTE ...]   (hexadecimal, e.g. A0 10 48 49 21)")
			Return
		End If
		Dim address As Byte = Convert.ToByte(args(0), 16)
		Dim register As Byte = Convert.ToByte(args(1), 16)
		Dim data(args.Length - 3) As Byte
		For i As Integer = 0 To data.Length - 1
			data(i) = Convert.ToByte(args(i + 2), 16)
		Next

		Dim driver As New I2CDriver()
		Dim initialized As Boolean = driver.Initialize()
		Console.WriteLine("Initialize: " & initialized)
		If Not initialized Then Return

		Console.WriteLine("Write: " & driver.Write(driver.Handle, address, register, data.Length, data))
		Dim received(data.Length - 1) As Byte
		Console.WriteLine("Read: " & driver.Read(driver.Handle, address, register, received.Length, received))
		Console.WriteLine("Bytes read: " & BitConverter.ToString(received).Replace("-", " "))
	End Sub
End Module
