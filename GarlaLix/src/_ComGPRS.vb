Imports System.Runtime.InteropServices

''' <summary>
''' Every member carries an explicit DispId, and late-bound COM callers reach members by that
''' number, so renumbering a member breaks callers built against the old ids.
''' </summary>
Public Interface _ComGPRS
    <DispId(1)> Function LibraryVersion() As String
    <DispId(2)> Function setTaxiIdentifiers(ByVal serialNumber As String) As Byte
    ''' <summary>
    ''' This second overload has its own DispId, so each form can still be reached separately
    ''' through dispatch.
    ''' </summary>
    <DispId(3)> Function setTaxiIdentifiers(ByVal tpId As String, ByVal tpIdNo As String) As Byte
    <DispId(4)> Function downloadDataFromServer(ByVal startDate As String, ByVal endDate As String) As Byte
    ''' <summary>
    ''' It is declared As Object, so the caller gets a variant whose concrete type the implementing
    ''' class decides.
    ''' </summary>
    <DispId(5)> Function readNext() As Object
    <DispId(6)> Sub rewind()
    <DispId(7)> Sub skipRecord()
    <DispId(8)> Sub skipRecords(ByVal numberOfRecords As Integer)
    <DispId(9)> Function saveDataToFile(ByVal path As String, ByVal append As Boolean) As Byte
    <DispId(10)> Function setCredentials(ByVal username As String, ByVal password As String) As Byte
    <DispId(11)> ReadOnly Property USERNAME() As String
    <DispId(12)> ReadOnly Property PASSWORD() As String
    <DispId(13)> ReadOnly Property TAXI_SERIAL_NUMBER() As String
    <DispId(14)> ReadOnly Property TAXI_TpId() As String
    <DispId(15)> ReadOnly Property TAXI_TpIdNo() As String
    <DispId(16)> Function ToString() As String
End Interface
