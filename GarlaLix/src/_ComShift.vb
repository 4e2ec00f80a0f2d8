Imports System.Runtime.InteropServices

''' <summary>
''' Ids start at 13 and skip 31, 32, 34 and 35. As with the other COM interfaces, existing ids must
''' stay fixed and new members need unused ones.
''' </summary>
Public Interface _ComShift
    <DispId(13)> Function isValid() As Boolean
    ''' <summary>
    ''' The parameter is the concrete ComShift class rather than this interface, so a COM caller has
    ''' to pass an object of that class.
    ''' </summary>
    <DispId(14)> Sub addShiftStartData(ByVal s As ComShift)
    <DispId(15)> ReadOnly Property DATE_TIME() As Date
    <DispId(16)> ReadOnly Property VAT_LIST() As String()
    ''' <summary>
    ''' The nine tariff distance totals are separate properties with consecutive ids 17 to 25 rather
    ''' than one array, so adding a tariff means a new property and a new id.
    ''' </summary>
    <DispId(17)> ReadOnly Property TOTAL_DISTANCE_TARIFF_1() As Integer
    <DispId(18)> ReadOnly Property TOTAL_DISTANCE_TARIFF_2() As Integer
    <DispId(19)> ReadOnly Property TOTAL_DISTANCE_TARIFF_3() As Integer
    <DispId(20)> ReadOnly Property TOTAL_DISTANCE_TARIFF_4() As Integer
    <DispId(21)> ReadOnly Property TOTAL_DISTANCE_TARIFF_5() As Integer
    <DispId(22)> ReadOnly Property TOTAL_DISTANCE_TARIFF_6() As Integer
    <DispId(23)> ReadOnly Property TOTAL_DISTANCE_TARIFF_7() As Integer
    <DispId(24)> ReadOnly Property TOTAL_DISTANCE_TARIFF_8() As Integer
    <DispId(25)> ReadOnly Property TOTAL_DISTANCE_TARIFF_9() As Integer

    <DispId(26)> ReadOnly Property TOTAL_NUM_OF_TRIPS() As Integer
    <DispId(27)> ReadOnly Property TOTAL_CREDIT() As Double
    <DispId(28)> ReadOnly Property WAITING_TIME_INCREMENT_COST() As Double
    <DispId(29)> ReadOnly Property DISTANCE_INCREMENT_COST() As Double
    <DispId(30)> ReadOnly Property TOTAL_DISTANCE_WITH_SEAT_CONTACT_ON_TAXIMETER_NOT_HIRED() As Integer
    <DispId(33)> ReadOnly Property TOTAL_NUM_OF_EMPTY_TRIPS() As Integer
    <DispId(36)> ReadOnly Property FIRMWARE_VERSION() As String
    <DispId(37)> ReadOnly Property END_DATE_TIME() As Date
    <DispId(38)> ReadOnly Property GPS_START_POSITION() As String
    <DispId(39)> ReadOnly Property GPS_END_POSITION() As String
    <DispId(40)> ReadOnly Property GPS_DATA_PROTOCOL() As String
    <DispId(41)> ReadOnly Property KM_BETWEEN_LAST_TWO_SHIFTS() As Integer
    <DispId(42)> ReadOnly Property SPECIAL_TRIPS_KM() As Integer
    <DispId(43)> Function ToString() As String

    <DispId(44)> ReadOnly Property SUPPORT_WINTER_SUMMER_TIME() As Boolean
    ''' <summary>
    ''' Unlike its neighbours this property is read-write, so COM callers can also assign it and the
    ''' implementing class must provide both accessors.
    ''' </summary>
    <DispId(45)> Property WINTER_SUMMER_TIME_START() As Boolean
    <DispId(46)> ReadOnly Property WINTER_SUMMER_TIME_END() As Boolean

    <DispId(47)> ReadOnly Property RFID() As Boolean

    ''' <summary>
    ''' The SS_ group (48 to 50) and the SE_ group (57 to 59) use the same three distance names and
    ''' the UInt32 type, one group per prefix.
    ''' </summary>
    <DispId(48)> ReadOnly Property SS_DISTANCE_STOPPED() As UInt32
    <DispId(49)> ReadOnly Property SS_DISTANCE_HIRED() As UInt32
    <DispId(50)> ReadOnly Property SS_DISTANCE_FOR_HIRE_HIRED_STOPPED() As UInt32
    <DispId(51)> ReadOnly Property SEALING_DATE() As Date
    <DispId(52)> ReadOnly Property REGISTRATION_NUMBER() As String
    <DispId(53)> ReadOnly Property FIRMWARE_VERSION_STRING() As String
    <DispId(54)> ReadOnly Property S_CRC() As String
    <DispId(55)> ReadOnly Property TAXI_COMPANY_NAME() As String
    <DispId(56)> ReadOnly Property TAXI_COMPANY_NUMBER() As String
    <DispId(57)> ReadOnly Property SE_DISTANCE_STOPPED() As UInt32
    <DispId(58)> ReadOnly Property SE_DISTANCE_HIRED() As UInt32
    <DispId(59)> ReadOnly Property SE_DISTANCE_FOR_HIRE_HIRED_STOPPED() As UInt32
    <DispId(60)> ReadOnly Property PROGRAM_DATE() As Date

    ''' <summary>
    ''' VAT_PERSENT holds UInt16 values while VAT_CASH and VAT_CREDIT hold UInt32. The spelling
    ''' VAT_PERSENT is part of the name COM callers bind to.
    ''' </summary>
    <DispId(61)> ReadOnly Property VAT_PERSENT() As UInt16()
    <DispId(62)> ReadOnly Property VAT_CASH() As UInt32()
    <DispId(63)> ReadOnly Property VAT_CREDIT() As UInt32()
End Interface
