Imports System.Runtime.InteropServices

''' <summary>
''' The DispIds are not contiguous: 5 to 9 and 16 to 19 are absent. Existing ids must stay fixed
''' because late-bound callers address members by number, and a new member must take an id not
''' already used in this interface.
''' </summary>
Public Interface _ComRFID
    <DispId(1)> ReadOnly Property RFID_Library_Version() As String
    <DispId(2)> ReadOnly Property Device_Name() As String
    <DispId(3)> ReadOnly Property Device_Version() As String
    <DispId(4)> ReadOnly Property Card_Serial() As String
    <DispId(10)> ReadOnly Property NEXT_WRITE_ADDRESS() As Integer
    <DispId(11)> ReadOnly Property DEVICE_OF_LAST_ERASE() As String
    <DispId(12)> ReadOnly Property DATE_OF_LAST_ERASE() As Date
    <DispId(13)> ReadOnly Property FORMAT_VERSION() As String
    <DispId(14)> Function isValid() As Boolean
    <DispId(15)> Function pagesSkipped() As Boolean
    ''' <summary>
    ''' LibraryVersion (20) is a separate member from RFID_Library_Version (1), and each keeps its
    ''' own dispatch id.
    ''' </summary>
    <DispId(20)> Function LibraryVersion() As String
    <DispId(21)> Function ToString() As String
    <DispId(22)> Sub rewind()
    ''' <summary>
    ''' The return type is Object, so the runtime type of each item comes from the implementation,
    ''' not from this declaration.
    ''' </summary>
    <DispId(23)> Function readNext() As Object
    <DispId(24)> ReadOnly Property Card_Size() As String
    <DispId(25)> Function RFID_Adaptor_Connect() As Integer
    <DispId(26)> Function RFID_Adaptor_Disconnect() As Integer
    <DispId(27)> Function RFID_Card_Info() As Integer
    <DispId(28)> Function RFID_Card_Shift_Data() As Integer
    <DispId(29)> Function RFID_Card_Format(ByVal companyId As String, ByVal company As String, ByVal driverId As String, ByVal configuration As Byte, ByVal fullname As String) As Integer
    <DispId(30)> Function ExportCardData() As String
    <DispId(31)> Function ExportCardDataToString() As String
    <DispId(32)> Function ImportCardData(ByVal data As String) As Integer
    <DispId(33)> Function GoBD_CSV(ByVal lang As String) As String
    <DispId(34)> Function ValidateGoBD(ByVal input As String, ByVal lang As String) As Boolean
    <DispId(35)> ReadOnly Property GoBD_Errors() As String()
    <DispId(36)> ReadOnly Property Card_Model() As String
End Interface
