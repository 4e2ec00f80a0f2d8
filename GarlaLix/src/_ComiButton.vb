' Declares a COM dispatch interface for an iButton reached through an adapter. It covers choosing
' the adapter and port, connecting, formatting or clearing the key, reading data as a sequence of
' items, and moving data in and out as strings. It also produces and checks GoBD CSV text. Members
' carry fixed DispIds that late-bound COM callers rely on.
Imports System.Runtime.InteropServices
Public Interface _ComiButton
    '--- Functions ---
    <DispId(1)> _
    Sub setID(ByVal id As String)

    '--- Properties ---
    <DispId(2)> _
    ReadOnly Property MODEL() As String
    <DispId(3)> _
    ReadOnly Property SIZE() As Int32
    <DispId(4)> _
    ReadOnly Property DESCRIPTION() As String
    <DispId(10)> _
    ReadOnly Property NEXT_WRITE_ADDRESS() As Int32
    <DispId(11)> _
    ReadOnly Property DEVICE_OF_LAST_ERASE() As String
    <DispId(12)> _
    ReadOnly Property DATE_OF_LAST_ERASE() As Date
    <DispId(13)> _
    ReadOnly Property FORMAT_VERSION() As String
    <DispId(14)> _
    Function isValid() As Boolean
    <DispId(15)> _
    Function pagesSkipped() As Boolean
    <DispId(17)> _
    Function ClearAllData() As Byte
    <DispId(18)> _
    Function FormatKey() As Byte
    <DispId(19)> _
    Function FormatKey(ByVal companyID As String, ByVal company As String, ByVal driver As String, ByVal configuration As Byte, ByVal fullname As String) As Byte
    <DispId(20)> _
    Function ReadParameters() As Byte
    <DispId(21)> _
    Function readAllData() As Byte
    <DispId(22)> _
    Sub rewind()
    <DispId(23)> _
    Function readNext() As Object
    <DispId(24)> _
    Function iButtonList() As String()
    <DispId(25)> _
    Sub setComPort(ByVal port As String)
    <DispId(26)> _
    Sub setAdapterName(ByVal adapter As String)
    <DispId(27)> _
    Function LibraryVersion() As String
    <DispId(28)> _
    Function getAdapterList() As String()
    <DispId(29)> _
    ReadOnly Property ID() As String
    <DispId(30)> _
    Function importData(ByVal data As String) As Byte
    <DispId(31)> _
    Function exportData() As String
    <DispId(32)> _
    Function ClearToNextAddress() As Byte
    <DispId(33)> _
    Function getComPort() As String
    <DispId(34)> _
    Function getAdapterName() As String
    <DispId(35)> _
    Function adapterConnect(ByVal myAdapter As String, ByVal myPort As String) As Byte
    <DispId(36)> _
    Function adapterDisconnect() As Byte
    <DispId(37)> _
    Function isAdaptorConnected() As Boolean
    <DispId(38)> _
    Function ToString() As String
    <DispId(41)> _
    Function QuickFormatKey(ByVal companyID As String, ByVal company As String, ByVal driver As String, ByVal configuration As Byte, ByVal fullname As String) As Byte
    <DispId(44)> _
    Function GoBD_CSV(ByVal lang As String) As String
    <DispId(45)> _
    Function ValidateGoBD(ByVal input As String, ByVal lang As String) As Boolean
    <DispId(46)> _
    ReadOnly Property GoBD_Errors() As String()
    <DispId(47)> _
    Function BinToText(ByVal bin As String) As String
End Interface
