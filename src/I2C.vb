''' <summary>
''' Declares the I2C speed and sub-address mode constants and the ceddk.dll entry points. These
''' cover opening and closing an I2C bus and setting its baud index, slave address and sub-address
''' mode. They also cover reading or writing a buffer at a sub-address through the returned handle.
''' </summary>
Module I2C
    Public Const SLOWSPEED_MODE As Integer = 0      '/* 100 kb/s */
    Public Const FULLSPEED_MODE As Integer = 1      '/* 400 kb/s */
    Public Const HIGHSPEED_MODE_1P6 As Integer = 2  '/* 1.6Mb/s */
    Public Const HIGHSPEED_MODE_2P4 As Integer = 3  '/* 2.4Mb/s */
    Public Const HIGHSPEED_MODE_3P2 As Integer = 4  '/* 3.2Mb/s */
    ''' <summary>
    ''' This is one past the highest speed-mode value, 4.
    ''' </summary>
    Public Const MAX_SCALE_ENTRY As Integer = 5
    ''' <summary>
    ''' The sub-address mode values run from 0 to 4, in step with the widths in their names.
    ''' I2CDriver.Initialize sends the 8-bit mode to the driver.
    ''' </summary>
    Public Const I2C_SUBADDRESS_MODE_0 As Integer = 0
    Public Const I2C_SUBADDRESS_MODE_8 As Integer = 1
    Public Const I2C_SUBADDRESS_MODE_16 As Integer = 2
    Public Const I2C_SUBADDRESS_MODE_24 As Integer = 3
    Public Const I2C_SUBADDRESS_MODE_32 As Integer = 4

    Public Declare Function I2COpen Lib "ceddk.dll" (ByVal i2cdev As Int32) As Int32
    Public Declare Sub I2CClose Lib "ceddk.dll" ()
    Public Declare Sub I2CSetBaudIndex Lib "ceddk.dll" (ByVal handle As Integer, ByVal baudrate As Integer)
    Public Declare Function I2CSetSlaveAddress Lib "ceddk.dll" (ByVal handle As Integer, ByVal index As Integer) As Boolean
    Public Declare Sub I2CSetSubAddressMode Lib "ceddk.dll" (ByVal handle As Integer, ByVal mode As Integer)

    Public Declare Function I2CRead Lib "ceddk.dll" (ByVal handle As Integer, ByVal subaddr As Integer, ByRef buf() As Byte, ByVal size As Integer) As Integer
    Public Declare Function I2CWrite Lib "ceddk.dll" (ByVal handle As Integer, ByVal subaddr As Integer, ByRef buf() As Byte, ByVal size As Integer) As Integer
End Module
