' Declares a COM dispatch interface for a trip record. It has a validity check, a procedure that
' takes a ComShift, a ToString method, and properties for times, VAT, credit-card, customer, tip,
' GPS, status flags, per-tariff distances and tariff tables. Each member carries a fixed DispId,
' and late-bound COM clients call the member by that number through IDispatch. These numbers are
' therefore the contract with those callers.
Imports System.Runtime.InteropServices
''' <summary>
''' Changing or reusing a DispId here breaks compiled late-bound clients that resolved members by
''' ID, so a new member needs an unused number; the numbers need not be consecutive.
''' </summary>
Public Interface _ComTrip
    '--- Functions ---
    <DispId(13)> _
    Function isValid() As Boolean

    '--- Properties ---
    <DispId(16)> _
    ReadOnly Property START_DATE_TIME() As Date
    <DispId(17)> _
    ReadOnly Property END_DATE_TIME() As Date
    <DispId(18)> _
    ReadOnly Property VAT() As Double
    <DispId(19)> _
    ReadOnly Property TOTAL_VAT_AMOUNT() As Double
    <DispId(20)> _
    ReadOnly Property SEAT_CONTACT() As Boolean
    <DispId(21)> _
    ReadOnly Property RECEIPT() As Boolean
    <DispId(22)> _
    ReadOnly Property CREDIT() As Boolean
    <DispId(23)> _
    ReadOnly Property CREDIT_ENABLED() As Boolean
    <DispId(24)> _
    ReadOnly Property EXTRA_VAT() As Boolean
    <DispId(25)> _
    ReadOnly Property CREDIT_CARD_ORGANIZATION() As Byte
    <DispId(26)> _
    ReadOnly Property CREDIT_CARD_RECEIPT_NUMBER() As Int32
    <DispId(27)> _
    ReadOnly Property CREDIT_CARD_NUMBER() As String
    <DispId(28)> _
    ReadOnly Property CREDIT_CARD_EXPIRATION() As String
    <DispId(29)> _
    Sub addShiftStartData(ByVal s As ComShift)
    <DispId(31)> _
    ReadOnly Property TRIP_CANCELED() As Boolean
    <DispId(32)> _
    ReadOnly Property CUSTOMER_ID_ENTERED() As Boolean
    <DispId(33)> _
    ReadOnly Property TIP_ENTERED() As Boolean
    <DispId(34)> _
    ReadOnly Property MAX_SPEED() As Byte
    <DispId(35)> _
    ReadOnly Property CUSTOMER_ID() As String
    <DispId(36)> _
    ReadOnly Property TIP() As Double
    <DispId(37)> _
    ReadOnly Property VAT_ANALYSIS() As Double()
    <DispId(38)> _
    ReadOnly Property GPS_START_POSITION() As String
    <DispId(39)> _
    ReadOnly Property GPS_END_POSITION() As String
    <DispId(40)> _
    ReadOnly Property GPS_DATA_PROTOCOL() As String
    <DispId(41)> _
    ReadOnly Property POWER_FAILURE() As String
    <DispId(42)> _
    ReadOnly Property TAXI_OCCUPIED() As Boolean
    <DispId(43)> _
    ReadOnly Property TRIP_FLAT() As Boolean
    <DispId(44)> _
    Property TRIP_SERIAL() As Int32
    <DispId(45)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_001() As Int32
    <DispId(46)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_002() As Int32
    <DispId(47)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_003() As Int32
    <DispId(48)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_004() As Int32
    <DispId(49)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_005() As Int32
    <DispId(50)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_006() As Int32
    <DispId(51)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_007() As Int32
    <DispId(52)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_008() As Int32
    <DispId(53)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_009() As Int32
    <DispId(54)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_010() As Int32
    <DispId(55)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_011() As Int32
    <DispId(56)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_012() As Int32
    <DispId(57)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_013() As Int32
    <DispId(58)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_014() As Int32
    <DispId(59)> _
    ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_015() As Int32
    <DispId(60)> _
    Function ToString() As String
    <DispId(61)> _
    ReadOnly Property AUTOMATIC_BREAK() As Boolean
    <DispId(62)> _
    ReadOnly Property PAYED_FARE() As Boolean
    <DispId(63)> _
    ReadOnly Property PAYED_FARE_AMOUNT() As Double
    <DispId(64)> _
    ReadOnly Property SUPPORT_WINTER_SUMMER_TIME() As Boolean
    <DispId(65)> _
    ReadOnly Property WINTER_SUMMER_TIME_START() As Boolean
    <DispId(66)> _
    ReadOnly Property WINTER_SUMMER_TIME_END() As Boolean
    <DispId(67)> _
    ReadOnly Property DURATION() As Int32
    <DispId(68)> _
    ReadOnly Property TRIP_RECEIPT_NUMBER() As Int32
    <DispId(69)> _
    ReadOnly Property TARIFF_MASKS() As Byte()
    <DispId(70)> _
    ReadOnly Property TARIFF_TIME_VALUE() As UInt16()
    <DispId(71)> _
    ReadOnly Property TARIFF_DISTANCE_VALUE() As UInt16()
    <DispId(72)> _
    ReadOnly Property STARTING_TARIFF() As Byte
    <DispId(73)> _
    ReadOnly Property INITIAL_FEE() As Int32
End Interface
