Imports System
Imports System.Text
Imports System.Management
#Region "IXLAROBase Module IXLAROBase Types, defined Constants "
''' <summary>
''' Enumeration: conTeldaRixCrcErrorType
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Enum CrcErrorType
    ''' <summary>
    ''' OK is zero, so an unassigned value reads as OK.
    ''' </summary>
    OK = 0
    SingleBit = 1
    MultipleSingleBit = 2
    BurstError = 3
    UnknownError = 4
End Enum

''' <summary>
''' Enumeration: TextEncoding
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Enum TextEncoding
    Unicode = 0
    ASCII = 1
    UTF8 = 2
    UTF32 = 3
    UTF7 = 4
End Enum

''' <summary>
''' Enumeration: CrcType
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Enum CrcType
    ''' <summary>
    ''' These values are visible to COM clients, so renumbering breaks them.
    ''' </summary>
    Crc16Ccitt_XModem = 0
    Crc16Ccitt_0xFFFF = 1
    Crc16Ccitt_0x1D0F = 2
End Enum

''' <summary>
''' Interface: ICrcAlgorithm
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Interface ICrcAlgorithm
    ''' <summary>
    ''' Function CalculateCheckSum() 
    ''' </summary>
    ''' <param name="data">Byte array of data to be calculated to CRC16 checksum</param>
    ''' <returns>The CRC16 checkum as integer</returns>
    Function CalculateCheckSum(ByVal data() As Byte) As Int32
End Interface

''' <summary>
''' Enumeration: BooleanThreeStateEnum
''' </summary>
Public Enum BooleanThreeStateEnum
    ''' <summary>
    ''' TRUE is 1, but VB converts True to -1, so casting a Boolean here yields Undefined.
    ''' </summary>
    [FALSE] = 0
    [TRUE] = 1
    Undefined = - 1
End Enum

''' <summary>
''' Enumeration: ThreeStateReturnEnum
''' </summary>
Public Enum ThreeStateReturnEnum
    ''' <summary>
    ''' Several names share each value, so FALSE, ERROR and No cannot be told apart once
    ''' stored, and ToString may return any of them.
    ''' </summary>
    [FALSE] = 0
    [ERROR] = 0
    No = 0
    [TRUE] = 1
    OK = 1
    Yes = 1
    ThirdState = - 1
    CANCEL = - 1
    Indifferent = - 1
    ''' <summary>
    ''' Names from other versions (clsSqlSrvMgmt.CreateLogin): failure, and the login exists
    ''' already.
    ''' </summary>
    NoActionOrFailure = 0
    FailurButPermissionExists = - 1
End Enum

#End Region
