''' <summary>
''' One class, so that the tests run one at a time: the stand-in's I2C bus (stubs/coredll.c) is
''' shared by the whole process.
''' </summary>
Public Class I2CDriverTests
	<Fact>
	Public Sub InitializeOpensTheDriver()
		Dim driver As New I2CDriver()
		Assert.True(driver.Initialize())
		Assert.NotEqual(0, driver.Handle)
	End Sub

	<Fact>
	Public Sub WriteThenReadGivesTheBytesBackAtTheSameSlave()
		Dim writer As New I2CDriver(), reader As New I2CDriver()
		writer.Initialize()
		reader.Initialize()
		Dim written() As Byte = {&H48, &H49, &H21}
		Assert.True(writer.Write(writer.Handle, &HA0, &H10, 3, written))
		Dim received(2) As Byte
		Assert.True(reader.Read(reader.Handle, &HA1, &H10, 3, received))
		Assert.Equal(written, received)
		' The register is where the transfer starts: one further on gives the bytes after it.
		Dim tail(1) As Byte
		Assert.True(reader.Read(reader.Handle, &HA1, &H11, 2, tail))
		Assert.Equal(New Byte() {&H49, &H21}, tail)
	End Sub

	<Fact>
	Public Sub ReadAndWriteFailWithoutHandleOrAnsweringSlave()
		Dim driver As New I2CDriver()
		driver.Initialize()
		Dim buffer(1) As Byte
		Assert.False(driver.Read(0, &HA0, 0, 2, buffer))
		Assert.False(driver.Write(0, &HA0, 0, 2, buffer))
		Assert.False(driver.Read(driver.Handle, &HB0, 0, 2, buffer))
		Assert.False(driver.Write(driver.Handle, &HB0, 0, 2, buffer))
	End Sub

	<Fact>
	Public Sub BytesToStructGivesBackTheStructureOrNothingWhenShort()
		Dim address As I2CDriver.ADDR
		address.address = &H12345678
		Dim bytes() As Byte = Nothing
		WINCEAPI.StructToBytes(address, bytes)
		Assert.Equal(4, bytes.Length)
		Assert.Equal(address, WINCEAPI.BytesToStruct(bytes, GetType(I2CDriver.ADDR)))
		Assert.Null(WINCEAPI.BytesToStruct(New Byte(2) {}, GetType(I2CDriver.ADDR)))
		' PBRANGE has the native layout that PBM_GETRANGE fills: two 32-bit values.
		Dim range As WINCEAPI.PBRANGE
		range.iLow = 1 : range.iHigh = 2
		WINCEAPI.StructToBytes(range, bytes)
		Assert.Equal(New Byte() {1, 0, 0, 0, 2, 0, 0, 0}, bytes)
	End Sub

	<Fact>
	Public Sub ByteCompareComparesRunsAtOffsets()
		Dim a() As Byte = {1, 2, 3, 4}
		Dim b() As Byte = {9, 2, 3, 5}
		Assert.True(WINCEAPI.ByteCompare(a, 1, b, 1, 2))
		Assert.False(WINCEAPI.ByteCompare(a, 1, b, 1, 3))
		Assert.False(WINCEAPI.ByteCompare(a, 0, b, 1, 2))
	End Sub
End Class
