' Models one taximeter shift record, either a shift start or a shift end, and carries COM interop
' attributes so it can be created under a ProgId. A record is filled by one of two parsers: a
' packed hex string decoded field by field in loadShift, or an array of text fields from a
' delimited line. Either path ends by setting the validity flag that isValid reports. A shift end
' is then completed by addShiftStartData, which copies identity and configuration from its start
' record and takes the next sequence number from it, while addExtraSSInfo and addExtraSEInfo fill
' optional fields from further hex blocks. Money is held as whole units and divided by 10 to the
' power DECIMALS on read, and ToString and GoBD_CSV render the result; Option Compare Text makes
' every string comparison here case-insensitive, so type letters match in either case.
Option Compare Text

Imports System.Runtime.InteropServices

''' <summary>
''' ClassInterfaceType.None means COM clients reach only members that carry an Implements _ComShift
''' clause, so members without one, such as TOTAL_FARE, TAXI_SERIAL or GoBD_CSV, are callable only
''' from .NET code.
''' </summary>
<Serializable(), _
ClassInterface(ClassInterfaceType.None), _
Guid("c5feab82-7f4c-2126-a6e0-7009eaa06c13"), _
ProgId("GarlaLix.ComShift")> _
Public Class ComShift
    Implements _ComShift


    ''' <summary>
    ''' Sequence counter kept on a shift-start record; addShiftStartData increments it to number an
    ''' end record and then sets it to -1.
    ''' </summary>
    Private p_Current_Sequense As Integer = 0

    Private pDataType As String
    Private pType As String

    Private pTaxiSerial As String
    Private pCarId As String

    Private pShiftSerial As UInt16
    Private pShiftSequense As UInt16

    Private pDriverSerial As String
    Private pFirmwareCRC As UInt16
    Private pTariffCRC As UInt16

    ''' <summary>
    ''' Number of decimal places carried by the raw money fields; the money getters divide by 10 to
    ''' this power, so raw 1250 with 2 decimals reads as 12.5.
    ''' </summary>
    Private pDecimals As Byte

    Private pTotalDistance As UInt32
    Private pTotalDistanceHired As UInt32
    Private pTotalFare As UInt32
    Private pTotalSupplements As UInt32

    Private pIsValid As Boolean
  
    Private pDateTime As DateTime
    ''' <summary>
    ''' Ten VAT rates held as text with two decimals; only a packed shift-start record fills them,
    ''' and addShiftStartData shares them with an end record.
    ''' </summary>
    Private pVat(9) As String
    Private pSupportWinterSummer As Boolean

    Private pWinterSummerTimeStart As Boolean
    Private pWinterSummerTimeEnd As Boolean

    Private pTotalDistanceTariff1 As UInt32
    Private pTotalDistanceTariff2 As UInt32
    Private pTotalDistanceTariff3 As UInt32
    Private pTotalDistanceTariff4 As UInt32
    Private pTotalDistanceTariff5 As UInt32
    Private pTotalDistanceTariff6 As UInt32
    Private pTotalDistanceTariff7 As UInt32
    Private pTotalDistanceTariff8 As UInt32
    Private pTotalDistanceTariff9 As UInt32

    Private pTotalNumOfTrips As UInt32
    Private pTotalNumOfEmptyTrips As UInt32
    Private pTotalCredit As UInt32

    Private pWaitingTimeIncrementCost As UInt32
    Private pDistanceIncrementCost As UInt32

    Private pTotalDistanceSeatContactOnTaximeterNotHired As UInt32

    Private pRFID As Boolean
    Private Reserved As Boolean
    ''' <summary>
    ''' When filled by loadShift this holds a 6-bit value shifted left by two, so it is a multiple
    ''' of four no larger than 252; FIRMWARE_VERSION formats it.
    ''' </summary>
    Private pfCRC As Byte
    ''' <summary>
    ''' Checksum byte read from hex characters 142 and 143 of the packed record and compared with
    ''' the computed sum at the end of loadShift.
    ''' </summary>
    Private pChecksum As UInt16

    Private pMaxSpeed As Byte

    Private pTotalTip As Double = 0.0

    Private pGpsStartPosition As String
    Private pGpsEndPosition As String
    Private pGpsDataType As String

    Private pEndTime As DateTime

    Private pKmBetweenShifts As Integer

    Private pTripTariffStage001 As UInt32
    Private pTripTariffStage002 As UInt32
    Private pTripTariffStage003 As UInt32
    Private pTripTariffStage004 As UInt32
    Private pTripTariffStage005 As UInt32
    Private pTripTariffStage006 As UInt32
    Private pTripTariffStage007 As UInt32
    Private pTripTariffStage008 As UInt32
    Private pTripTariffStage009 As UInt32

    Private pTripTariffStage010 As UInt32
    Private pTripTariffStage011 As UInt32
    Private pTripTariffStage012 As UInt32
    Private pTripTariffStage013 As UInt32
    Private pTripTariffStage014 As UInt32
    Private pTripTariffStage015 As UInt32

    Private pShtSpecTripKm As UInt32

    Private pSSDistanceStopped As UInt32
    Private pSSDistanceHired As UInt32
    Private pSSDistanceForHireHiredStopped As UInt32
    Private pSealingDate() As Byte = New Byte(2) {} '3 bytes - BCD - YYMMDD
    Private pRegistrationNumber() As Byte = New Byte(23) {} '24 bytes - ASCII
    Private pFirmwareVersion() As Byte = New Byte(13) {} '14 bytes – ascii
    Private psCRC As UInt16
    Private pTaxiCompanyName() As Byte = New Byte(47) {} '48 bytes ascii
    Private pTaxiCompanyNumber() As Byte = New Byte(23) {} '24 bytes- ascii

    Private pSEDistanceStopped As UInt32
    Private pSEDistanceHired As UInt32
    Private pSEDistanceForHireHiredStopped As UInt32
    Private pProgramDate() As Byte = New Byte(2) {} '3 bytes - BCD - YYMMDD
    Private pSEReserved As Byte
    Private pPersent(5) As UInt16 'Hex
    Private pCash_Vat(5) As UInt32
    Private pCredit_Vat(5) As UInt32
    Private pSEReserved2(2) As Byte


    'tcp/ip
    Friend CurrentTripSerial As Integer = 0

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Input shorter than nine characters is marked invalid without parsing; anything longer goes
    ''' to loadShift, which reads the checksum at character 142, so a complete record spans at least
    ''' 144 hex characters and shorter input can throw out of this constructor.
    ''' </summary>
    Public Sub New(ByVal data As String)

        If data.Length < 9 Then
            setValid(False)
            Exit Sub
        End If

        loadShift(data)

    End Sub

    ''' <summary>
    ''' Builds a record from text fields that are already split. An array of exactly 114 fields has
    ''' one extra leading column, so every index moves up by one. Any exception from a missing
    ''' index, a bad date or a bad number leaves the record marked invalid, keeping whatever fields
    ''' were set before the failure.
    ''' </summary>
    Friend Sub New(ByVal data() As String)
        Try
            Dim lengthDiff As Integer = 0
            If data.Length = 114 Then
                lengthDiff = 1
            End If

            ' The final block, from taxi serial to fare, sits four columns further on than the
            ' rest, so its indexes add this offset too: with 114 fields the taxi serial comes from
            ' index 54 + 1 + 4 = 59.
            Dim _brutto As Integer = 4



            ' An empty end-time column marks a shift start, which also gets fixed defaults
            ' including two decimals; a shift end leaves DECIMALS at zero on a new object until
            ' addShiftStartData copies it from the start record.
            If data(5 + lengthDiff) = "" Then
                pDataType = "Shift Start"
                ' Convert.ToDateTime parses with the current culture, so these columns must be
                ' written in a format that culture accepts.
                pDateTime = Convert.ToDateTime(data(4 + lengthDiff))
                p_Current_Sequense = 0
                pShiftSequense = 0
                pMaxSpeed = 0
                pTotalTip = 0.0
                pDecimals = 2
            Else
                pDataType = "Shift End"
                pDateTime = Convert.ToDateTime(data(4 + lengthDiff))
                pEndTime = Convert.ToDateTime(data(5 + lengthDiff))
            End If

            pKmBetweenShifts = validateNothing(data(6 + lengthDiff))
            pGpsStartPosition = data(7 + lengthDiff)
            pGpsEndPosition = data(8 + lengthDiff)
            pGpsDataType = data(9 + lengthDiff)

            pTripTariffStage001 = validateNothing(data(18 + lengthDiff))
            pTripTariffStage002 = validateNothing(data(19 + lengthDiff))
            pTripTariffStage003 = validateNothing(data(20 + lengthDiff))
            pTripTariffStage004 = validateNothing(data(21 + lengthDiff))
            pTripTariffStage005 = validateNothing(data(22 + lengthDiff))
            pTripTariffStage006 = validateNothing(data(23 + lengthDiff))
            pTripTariffStage007 = validateNothing(data(24 + lengthDiff))
            pTripTariffStage008 = validateNothing(data(25 + lengthDiff))
            pTripTariffStage009 = validateNothing(data(26 + lengthDiff))
            pTripTariffStage010 = validateNothing(data(27 + lengthDiff))
            pTripTariffStage011 = validateNothing(data(28 + lengthDiff))
            pTripTariffStage012 = validateNothing(data(29 + lengthDiff))
            pTripTariffStage013 = validateNothing(data(30 + lengthDiff))
            pTripTariffStage014 = validateNothing(data(31 + lengthDiff))
            pTripTariffStage015 = validateNothing(data(32 + lengthDiff))


            ' Only the first nine tariff stages are mirrored into the fields read by the
            ' TOTAL_DISTANCE_TARIFF properties.
            pTotalDistanceTariff1 = pTripTariffStage001
            pTotalDistanceTariff2 = pTripTariffStage002
            pTotalDistanceTariff3 = pTripTariffStage003
            pTotalDistanceTariff4 = pTripTariffStage004
            pTotalDistanceTariff5 = pTripTariffStage005
            pTotalDistanceTariff6 = pTripTariffStage006
            pTotalDistanceTariff7 = pTripTariffStage007
            pTotalDistanceTariff8 = pTripTariffStage008
            pTotalDistanceTariff9 = pTripTariffStage009

            pCarId = data(42 + lengthDiff)
            pTotalNumOfEmptyTrips = validateNothing(data(43 + lengthDiff))

            pWaitingTimeIncrementCost = validateNothing(data(44 + lengthDiff))
            pDistanceIncrementCost = validateNothing(data(45 + lengthDiff))

            pShiftSerial = validateNothing(data(3 + lengthDiff))

            pShtSpecTripKm = validateNothing(data(47 + lengthDiff))

            pTotalCredit = validateNothing(data(48 + lengthDiff))


            'For Paybox data type = "Z. Summary"
            pTaxiSerial = data(54 + lengthDiff + _brutto)
            pDriverSerial = data(55 + lengthDiff + _brutto)
            ' String.Replace is case-sensitive whatever Option Compare says, so only a lower-case
            ' m unit suffix is removed before the value is converted.
            pTotalDistance = validateNothing(data(59 + lengthDiff + _brutto).Replace("m", ""))
            pTotalDistanceHired = validateNothing(data(60 + lengthDiff + _brutto).Replace("m", ""))
            pTotalNumOfTrips = validateNothing(data(61 + lengthDiff + _brutto))
            pTotalSupplements = validateNothing(data(62 + lengthDiff + _brutto))
            pTotalFare = validateNothing(data(63 + lengthDiff + _brutto))

            ' The seat-contact distance is reported as the same value as the special trips
            ' kilometres column.
            pTotalDistanceSeatContactOnTaximeterNotHired = pShtSpecTripKm

            setValid(True)

        Catch ex As Exception
            setValid(False)
        End Try
    End Sub

    ''' <summary>
    ''' Holds "Shift Start" or "Shift End" after either parser succeeds; the setter removes any NUL
    ''' characters from the assigned text.
    ''' </summary>
    Public Property DATA_TYPE() As String
        Get
            Return pDataType
        End Get
        Protected Friend Set(ByVal value As String)
            pDataType = value.Replace(vbNullChar, "")
        End Set
    End Property

    Public Property DECIMALS() As Byte
        Get
            Return pDecimals
        End Get
        Protected Friend Set(ByVal value As Byte)
            pDecimals = value
        End Set
    End Property

    Public Property TAXI_SERIAL() As String
        Get
            Return pTaxiSerial
        End Get
        Protected Friend Set(ByVal value As String)
            pTaxiSerial = value.Replace(vbNullChar, "")
        End Set
    End Property

    Public Property CAR_ID() As String
        Get
            Return pCarId
        End Get
        Protected Friend Set(ByVal value As String)
            pCarId = value.Replace(vbNullChar, "")
        End Set
    End Property

    ''' <summary>
    ''' When the record is flagged RFID the getter prefixes "R" to the stored serial, and
    ''' addShiftStartData copies that prefixed value through the setter into the end record.
    ''' </summary>
    Public Property DRIVER_ID() As String
        Get
            If pRFID Then
                Return "R" & pDriverSerial
            End If

            Return pDriverSerial
        End Get
        Protected Friend Set(ByVal value As String)
            pDriverSerial = value.Replace(vbNullChar, "")
        End Set
    End Property

    ''' <summary>
    ''' Exposed as text but stored as a 16-bit unsigned number: the setter converts the string, so
    ''' non-numeric text or a value above 65535 throws, and the getter returns decimal digits.
    ''' </summary>
    Public Property SHIFT_SERIAL() As String
        Get
            Return pShiftSerial
        End Get
        Protected Friend Set(ByVal value As String)
            pShiftSerial = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as UInt16, so assigning a negative value or one above 65535 raises OverflowException.
    ''' </summary>
    Public Property SHIFT_SEQUENCE() As Integer
        Get
            Return pShiftSequense
        End Get
        Protected Friend Set(ByVal value As Integer)
            pShiftSequense = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as hex text; the setter parses the hex back into the 16-bit field, which lets
    ''' addShiftStartData copy the value between records through the string form.
    ''' </summary>
    Public Property FIRMWARE_CRC() As String
        Get
            Return convertShortToHex(pFirmwareCRC)
        End Get
        Protected Friend Set(ByVal value As String)
            pFirmwareCRC = ConvertHexToUShort(value)
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Integer but stored as UInt16, so values outside 0 to 65535 throw on assignment.
    ''' </summary>
    Public Property TARIFF_CRC() As Integer
        Get
            Return pTariffCRC
        End Get
        Protected Friend Set(ByVal value As Integer)
            pTariffCRC = value
        End Set
    End Property

    Protected Friend Property F_CRC() As Byte
        Get
            Return pfCRC
        End Get
        Set(ByVal Value As Byte)
            pfCRC = Value
        End Set
    End Property

    Public ReadOnly Property FIRMWARE_VERSION() As String Implements _ComShift.FIRMWARE_VERSION
        Get
            ' The major part is pfCRC \ 100, and the minor part is the remainder as two digits: 104
            ' gives "1.04", 152 gives "1.52".
            Return (pfCRC \ 100) & "." & (pfCRC Mod 100).ToString.PadLeft(2, "0"c)
        End Get
    End Property

    Public ReadOnly Property RFID() As Boolean Implements _ComShift.RFID
        Get
            Return pRFID
        End Get
    End Property

    ''' <summary>
    ''' The unsigned 32-bit field is returned as Integer, so a stored value above Integer.MaxValue
    ''' raises OverflowException when read.
    ''' </summary>
    Public Property TOTAL_DISTANCE() As Integer
        Get
            Return pTotalDistance
        End Get
        Protected Friend Set(ByVal value As Integer)
            pTotalDistance = value
        End Set
    End Property

    Public Property TOTAL_DISTANCE_HIRED() As Integer
        Get
            Return pTotalDistanceHired
        End Get
        Protected Friend Set(ByVal value As Integer)
            pTotalDistanceHired = value
        End Set
    End Property

    ''' <summary>
    ''' The getter scales raw whole units by DECIMALS, but the setter stores its argument unscaled
    ''' after rounding with CUInt, so callers pass raw units: with 2 decimals, setting 1250 reads
    ''' back as 12.5, and a negative value throws.
    ''' </summary>
    Public Property TOTAL_FARE() As Double
        Get
            Return pTotalFare / (10 ^ pDecimals)
        End Get
        Protected Friend Set(ByVal value As Double)
            pTotalFare = CUInt(value)
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rule as TOTAL_FARE: scaled on read, rounded raw units on write.
    ''' </summary>
    Public Property TOTAL_SUPPLEMENTS() As Double
        Get
            Return pTotalSupplements / (10 ^ pDecimals)
        End Get
        Protected Friend Set(ByVal value As Double)
            pTotalSupplements = CUInt(value)
        End Set
    End Property

    ''' <summary>
    ''' Reflects the last setValid call; loadShift sets it from the checksum comparison, and the
    ''' array constructor from whether parsing finished without an exception.
    ''' </summary>
    Public Function isValid() As Boolean Implements _ComShift.isValid
        Return pIsValid
    End Function

    Public Sub setValid(ByVal value As Boolean)
        pIsValid = value
    End Sub

    Public ReadOnly Property DATE_TIME() As DateTime Implements _ComShift.DATE_TIME
        Get
            Return pDateTime
        End Get
    End Property

    Public ReadOnly Property END_DATE_TIME() As DateTime Implements _ComShift.END_DATE_TIME
        Get
            Return pEndTime
        End Get
    End Property

    ''' <summary>
    ''' Returns the internal array by reference, so a caller's changes alter this record; entries
    ''' stay Nothing unless a packed start record was parsed or its rates were copied in.
    ''' </summary>
    Public ReadOnly Property VAT_LIST() As String() Implements _ComShift.VAT_LIST
        Get
            Return pVat
        End Get
    End Property

    Public ReadOnly Property SUPPORT_WINTER_SUMMER_TIME() As Boolean Implements _ComShift.SUPPORT_WINTER_SUMMER_TIME
        Get
            Return pSupportWinterSummer
        End Get
    End Property

    Public Property WINTER_SUMMER_TIME_START() As Boolean Implements _ComShift.WINTER_SUMMER_TIME_START
        Get
            Return pWinterSummerTimeStart
        End Get
        Set(ByVal Value As Boolean)
            pWinterSummerTimeStart = Value
        End Set
    End Property

    Public ReadOnly Property WINTER_SUMMER_TIME_END() As Boolean Implements _ComShift.WINTER_SUMMER_TIME_END
        Get
            Return pWinterSummerTimeEnd
        End Get
    End Property


    Public ReadOnly Property TOTAL_DISTANCE_TARIFF_1() As Integer Implements _ComShift.TOTAL_DISTANCE_TARIFF_1
        Get
            Return pTotalDistanceTariff1
        End Get
    End Property

    Public ReadOnly Property TOTAL_DISTANCE_TARIFF_2() As Integer Implements _ComShift.TOTAL_DISTANCE_TARIFF_2
        Get
            Return pTotalDistanceTariff2
        End Get
    End Property

    Public ReadOnly Property TOTAL_DISTANCE_TARIFF_3() As Integer Implements _ComShift.TOTAL_DISTANCE_TARIFF_3
        Get
            Return pTotalDistanceTariff3
        End Get
    End Property

    Public ReadOnly Property TOTAL_DISTANCE_TARIFF_4() As Integer Implements _ComShift.TOTAL_DISTANCE_TARIFF_4
        Get
            Return pTotalDistanceTariff4
        End Get
    End Property

    Public ReadOnly Property TOTAL_DISTANCE_TARIFF_5() As Integer Implements _ComShift.TOTAL_DISTANCE_TARIFF_5
        Get
            Return pTotalDistanceTariff5
        End Get
    End Property

    Public ReadOnly Property TOTAL_DISTANCE_TARIFF_6() As Integer Implements _ComShift.TOTAL_DISTANCE_TARIFF_6
        Get
            Return pTotalDistanceTariff6
        End Get
    End Property

    Public ReadOnly Property TOTAL_DISTANCE_TARIFF_7() As Integer Implements _ComShift.TOTAL_DISTANCE_TARIFF_7
        Get
            Return pTotalDistanceTariff7
        End Get
    End Property

    Public ReadOnly Property TOTAL_DISTANCE_TARIFF_8() As Integer Implements _ComShift.TOTAL_DISTANCE_TARIFF_8
        Get
            Return pTotalDistanceTariff8
        End Get
    End Property

    Public ReadOnly Property TOTAL_DISTANCE_TARIFF_9() As Integer Implements _ComShift.TOTAL_DISTANCE_TARIFF_9
        Get
            Return pTotalDistanceTariff9
        End Get
    End Property


    Public ReadOnly Property TOTAL_NUM_OF_TRIPS() As Integer Implements _ComShift.TOTAL_NUM_OF_TRIPS
        Get
            Return pTotalNumOfTrips
        End Get
    End Property


    Public ReadOnly Property TOTAL_NUM_OF_EMPTY_TRIPS() As Integer Implements _ComShift.TOTAL_NUM_OF_EMPTY_TRIPS
        Get
            Return pTotalNumOfEmptyTrips
        End Get
    End Property

    ''' <summary>
    ''' Uses the same scaling as TOTAL_FARE: raw whole units divided by 10 to the power DECIMALS.
    ''' </summary>
    Public ReadOnly Property TOTAL_CREDIT() As Double Implements _ComShift.TOTAL_CREDIT
        Get
            Return pTotalCredit / (10 ^ DECIMALS)
        End Get
    End Property


    Public ReadOnly Property WAITING_TIME_INCREMENT_COST() As Double Implements _ComShift.WAITING_TIME_INCREMENT_COST
        Get
            Return pWaitingTimeIncrementCost / (10 ^ DECIMALS)
        End Get
    End Property


    Public ReadOnly Property DISTANCE_INCREMENT_COST() As Double Implements _ComShift.DISTANCE_INCREMENT_COST
        Get
            Return pDistanceIncrementCost / (10 ^ DECIMALS)
        End Get
    End Property

    Public ReadOnly Property TOTAL_DISTANCE_WITH_SEAT_CONTACT_ON_TAXIMETER_NOT_HIRED() As Integer Implements _ComShift.TOTAL_DISTANCE_WITH_SEAT_CONTACT_ON_TAXIMETER_NOT_HIRED
        Get
            Return pTotalDistanceSeatContactOnTaximeterNotHired
        End Get
    End Property

    Protected Friend Property CURRENT_SEQUENCE() As Integer
        Get
            Return p_Current_Sequense
        End Get
        Set(ByVal Value As Integer)
            p_Current_Sequense = Value
        End Set
    End Property

    Public Property MAX_SPEED() As Byte
        Get
            Return pMaxSpeed
        End Get
        Protected Friend Set(ByVal value As Byte)
            pMaxSpeed = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other money values this is not scaled by DECIMALS; it returns the double exactly
    ''' as it was set.
    ''' </summary>
    Public Property TOTAL_TIP() As Double
        Get
            Return pTotalTip
        End Get
        Protected Friend Set(ByVal value As Double)
            pTotalTip = value
        End Set
    End Property

    Public ReadOnly Property GPS_START_POSITION() As String Implements _ComShift.GPS_START_POSITION
        Get
            Return pGpsStartPosition
        End Get
    End Property

    Public ReadOnly Property GPS_END_POSITION() As String Implements _ComShift.GPS_END_POSITION
        Get
            Return pGpsEndPosition
        End Get
    End Property

    Public ReadOnly Property GPS_DATA_PROTOCOL() As String Implements _ComShift.GPS_DATA_PROTOCOL
        Get
            Return pGpsDataType
        End Get
    End Property

    Public ReadOnly Property KM_BETWEEN_LAST_TWO_SHIFTS() As Integer Implements _ComShift.KM_BETWEEN_LAST_TWO_SHIFTS
        Get
            Return pKmBetweenShifts
        End Get
    End Property

    Public ReadOnly Property SPECIAL_TRIPS_KM() As Integer Implements _ComShift.SPECIAL_TRIPS_KM
        Get
            Return pShtSpecTripKm
        End Get
    End Property

    ' EXTRA SHIFT START PROPERTIES

    Public ReadOnly Property SS_DISTANCE_STOPPED() As UInt32 Implements _ComShift.SS_DISTANCE_STOPPED
        Get
            Return pSSDistanceStopped
        End Get
    End Property

    Public ReadOnly Property SS_DISTANCE_HIRED() As UInt32 Implements _ComShift.SS_DISTANCE_HIRED
        Get
            Return pSSDistanceHired
        End Get
    End Property

    Public ReadOnly Property SS_DISTANCE_FOR_HIRE_HIRED_STOPPED() As UInt32 Implements _ComShift.SS_DISTANCE_FOR_HIRE_HIRED_STOPPED
        Get
            Return pSSDistanceForHireHiredStopped
        End Get
    End Property

    ''' <summary>
    ''' The three bytes are BCD YYMMDD past 2000. Any triple that is not a valid BCD date yields
    ''' 1 January 2000 instead of an exception.
    ''' </summary>
    Public ReadOnly Property SEALING_DATE() As DateTime Implements _ComShift.SEALING_DATE
        Get
            Dim dt As DateTime = New DateTime(2000, 1, 1)
            Try
                ' Hex turns each byte into its two hex digits and CInt reads those as decimal, so
                ' byte 0x12 becomes 12, not 18, while a byte such as 0x1A makes CInt throw and the
                ' default is returned.
                dt = New DateTime(2000 + CInt(Hex(pSealingDate(0))), CInt(Hex(pSealingDate(1))), CInt(Hex(pSealingDate(2))))
            Catch ex As Exception

            End Try

            Return dt
        End Get
    End Property

    Public ReadOnly Property REGISTRATION_NUMBER() As String Implements _ComShift.REGISTRATION_NUMBER
        Get
            ' Decodes all 24 bytes with the system default encoding and trims nothing, so padding
            ' bytes remain in the returned string.
            Return System.Text.Encoding.Default.GetString(pRegistrationNumber)
        End Get
    End Property

    Public ReadOnly Property FIRMWARE_VERSION_STRING() As String Implements _ComShift.FIRMWARE_VERSION_STRING
        Get
            Return System.Text.Encoding.Default.GetString(pFirmwareVersion)
        End Get
    End Property

    Public ReadOnly Property S_CRC() As String Implements _ComShift.S_CRC
        Get
            Return convertShortToHex(psCRC)
        End Get
        
    End Property

    Public ReadOnly Property TAXI_COMPANY_NAME() As String Implements _ComShift.TAXI_COMPANY_NAME
        Get
            Return System.Text.Encoding.Default.GetString(pTaxiCompanyName)
        End Get
    End Property

    Public ReadOnly Property TAXI_COMPANY_NUMBER() As String Implements _ComShift.TAXI_COMPANY_NUMBER
        Get
            Return System.Text.Encoding.Default.GetString(pTaxiCompanyNumber)
        End Get
    End Property

    ' EXTRA SHIFT END PROPERTIES

    Public ReadOnly Property SE_DISTANCE_STOPPED() As UInt32 Implements _ComShift.SE_DISTANCE_STOPPED
        Get
            Return pSEDistanceStopped
        End Get
    End Property

    Public ReadOnly Property SE_DISTANCE_HIRED() As UInt32 Implements _ComShift.SE_DISTANCE_HIRED
        Get
            Return pSEDistanceHired
        End Get
    End Property

    Public ReadOnly Property SE_DISTANCE_FOR_HIRE_HIRED_STOPPED() As UInt32 Implements _ComShift.SE_DISTANCE_FOR_HIRE_HIRED_STOPPED
        Get
            Return pSEDistanceForHireHiredStopped
        End Get
    End Property

    ''' <summary>
    ''' The three bytes are BCD YYMMDD past 2000. Any triple that is not a valid BCD date yields
    ''' 1 January 2000 instead of an exception.
    ''' </summary>
    Public ReadOnly Property PROGRAM_DATE() As DateTime Implements _ComShift.PROGRAM_DATE
        Get
            Dim dt As DateTime = New DateTime(2000, 1, 1)
            Try
                dt = New DateTime(2000 + CInt(Hex(pProgramDate(0))), CInt(Hex(pProgramDate(1))), CInt(Hex(pProgramDate(2))))
            Catch ex As Exception

            End Try
            Return dt
        End Get
    End Property

    Public ReadOnly Property VAT_PERSENT() As UInt16() Implements _ComShift.VAT_PERSENT
        Get
            Return pPersent
        End Get
    End Property

    ''' <summary>
    ''' Both amount arrays hold raw units and are returned by reference; ToString scales them by
    ''' DECIMALS before printing.
    ''' </summary>
    Public ReadOnly Property VAT_CASH() As UInt32() Implements _ComShift.VAT_CASH
        Get
            Return pCash_Vat
        End Get
    End Property

    Public ReadOnly Property VAT_CREDIT() As UInt32() Implements _ComShift.VAT_CREDIT
        Get
            Return pCredit_Vat
        End Get
    End Property


    ''' <summary>
    ''' Decodes a packed hex record whose first byte is a type letter. Fields are read in a fixed
    ''' order with getBits, and start advances by each field's width, so changing a width or the
    ''' order moves every later field. Blocks common to both types sit between the type-specific
    ''' ones, and for either type the widths add up to 568, which at four bits per hex character is
    ''' 142 characters, exactly where the checksum byte is read.
    ''' </summary>
    Private Sub loadShift(ByVal data As String)


        Dim start As Integer = 0

        Dim dataType As String = convertHexToString(data.Substring(start, 2))
        ' The type letter takes two hex characters, which the offset counts as 8.
        start = start + 8

        ' Any other letter marks the record invalid and stops before a field is read; under Option
        ' Compare Text a lower-case s or e is accepted as well.
        If dataType = "S" Then
            DATA_TYPE = "Shift Start"
        ElseIf dataType = "E" Then
            DATA_TYPE = "Shift End"
        Else
            setValid(False)
            Exit Sub
        End If

        If dataType = "S" Then
            ' Text fields are read as a number and turned back into characters through their hex
            ' digits.
            pTaxiSerial = convertHexToString(Hex(getBits(data, start, 64)))
            start = start + 64

            pCarId = convertHexToString(Hex(getBits(data, start, 64)))
            start = start + 64

            pShiftSerial = getBits(data, start, 16)
            start = start + 16

            pDriverSerial = convertHexToString(Hex(getBits(data, start, 48)))
            start = start + 48

            pTotalNumOfTrips = getBits(data, start, 24)
            ' The trip count of a start record also seeds CurrentTripSerial; an end record reads
            ' the count again further on without touching it.
            CurrentTripSerial = pTotalNumOfTrips
            start = start + 24

            pTotalNumOfEmptyTrips = getBits(data, start, 24)
            start = start + 24

            pFirmwareCRC = getBits(data, start, 16)
            start = start + 16

            pTariffCRC = getBits(data, start, 16)
            start = start + 16
        End If

        ' Only the two distance totals fall back to zero on a failed read; a failure in the fare,
        ' supplement or credit reads is not caught and leaves the constructor as an exception.
        Try
            pTotalDistance = getBits(data, start, 32)
        Catch ex As Exception
            pTotalDistance = 0
        End Try
        start = start + 32

        Try
            pTotalDistanceHired = getBits(data, start, 32)
        Catch ex As Exception
            pTotalDistanceHired = 0
        End Try

        start = start + 32

        pTotalFare = getBits(data, start, 32)
        start = start + 32
        pTotalSupplements = getBits(data, start, 32)
        start = start + 32

        pTotalCredit = getBits(data, start, 32)
        start = start + 32

        ' An end record carries nine 24-bit tariff distances and five more 24-bit values, 336 bits
        ' in all, before the timestamp, and its trip counts replace nothing set earlier because
        ' only start records read them above.
        If dataType = "E" Then
            pTotalDistanceTariff1 = getBits(data, start, 24)
            start = start + 24

            pTotalDistanceTariff2 = getBits(data, start, 24)
            start = start + 24

            pTotalDistanceTariff3 = getBits(data, start, 24)
            start = start + 24

            pTotalDistanceTariff4 = getBits(data, start, 24)
            start = start + 24

            pTotalDistanceTariff5 = getBits(data, start, 24)
            start = start + 24

            pTotalDistanceTariff6 = getBits(data, start, 24)
            start = start + 24

            pTotalDistanceTariff7 = getBits(data, start, 24)
            start = start + 24

            pTotalDistanceTariff8 = getBits(data, start, 24)
            start = start + 24

            pTotalDistanceTariff9 = getBits(data, start, 24)
            start = start + 24

            pWaitingTimeIncrementCost = getBits(data, start, 24)
            start = start + 24

            pDistanceIncrementCost = getBits(data, start, 24)
            start = start + 24

            pTotalDistanceSeatContactOnTaximeterNotHired = getBits(data, start, 24)
            start = start + 24

            pTotalNumOfTrips = getBits(data, start, 24)
            start = start + 24

            pTotalNumOfEmptyTrips = getBits(data, start, 24)
            start = start + 24
        End If

        Try
            ' The timestamp packs 26 bits: 6 for years after 2000 (so 2000 to 2063), then 4 for
            ' month, 5 for day, 5 for hour and 6 for minute, with seconds zero. An impossible
            ' value such as month 0 or 13 throws, and the record is marked invalid and parsing
            ' ends before the checksum test.
            pDateTime = New DateTime(2000 + getBits(data, start + 0, 6), getBits(data, start + 6, 4), getBits(data, start + 10, 5), getBits(data, start + 15, 5), getBits(data, start + 20, 6), 0)
        Catch ex As Exception
            setValid(False)
            Exit Sub
        End Try

        start = start + 26
        If dataType = "S" Then
            ' Two bits allow 0 to 3 decimal places.
            pDecimals = getBits(data, start, 2)
            start = start + 2

            For i As Integer = 0 To 9
                ' Each 9-bit rate is in tenths, so 170 becomes "17.00" and the largest, 511,
                ' becomes "51.10"; the decimal separator follows the current culture.
                pVat(i) = (getBits(data, start, 9) / 10).ToString("0.00")
                start = start + 9
            Next

            ' A non-zero bit converts to True.
            pSupportWinterSummer = getBits(data, start, 1)
            start = start + 1

            pWinterSummerTimeStart = getBits(data, start, 1)
            start = start + 1

            ' Shifting left by two multiplies the 6-bit value by four, so a raw 26 is stored as
            ' 104.
            pfCRC = getBits(data, start, 6) << 2
            start = start + 6

            Reserved = getBits(data, start, 1)
            start = start + 1

            pRFID = getBits(data, start, 1)
            start = start + 1
        End If

        If dataType = "E" Then
            pSupportWinterSummer = getBits(data, start, 1)
            start = start + 1

            pWinterSummerTimeEnd = getBits(data, start, 1)
            start = start + 1

            ' Four spare bits and a 32-bit block are skipped, which brings an end record's offset
            ' to 568, the same length as a start record.
            start = start + 4

            '            MAX_SPEED     byte
            start = start + 32

        End If

        Dim sum As Short = 0

        If dataType = "S" Then
            ' Both types sum the first 142 characters and keep only the low byte, so a sum of
            ' 0x1234 is compared as 0x34.
            pChecksum = ConvertHexToByte(data.Substring(142, 2))
            sum = Checksum_HEX(data.Substring(0, 142)) And 255
        ElseIf dataType = "E" Then
            pChecksum = ConvertHexToByte(data.Substring(142, 2))
            sum = Checksum_HEX(data.Substring(0, 142)) And 255
        End If

        ' Validity rests only on this comparison: a record whose fields all decoded but whose
        ' checksum differs keeps its values and reports invalid.
        If sum = pChecksum Then
            setValid(True)
        Else
            setValid(False)
        End If

    End Sub

    ''' <summary>
    ''' Completes this record, normally a shift end, from its shift-start record s and consumes s.
    ''' Identity, decimals, CRCs, VAT rates, max speed, the start-time flag and tip are copied, and
    ''' the shift serial only when this record has none. The sequence is s's counter plus one; s's
    ''' counter is then set to -1 and its driver serial and shift serial are cleared, so a second
    ''' call with the same s yields sequence 0 and no driver serial.
    ''' </summary>
    Public Sub addShiftStartData(ByVal s As ComShift) Implements _ComShift.addShiftStartData
        TAXI_SERIAL = s.TAXI_SERIAL
        CAR_ID = s.CAR_ID

        ' DRIVER_ID is read through the getter, so an RFID prefix from s becomes part of the
        ' serial stored here.
        DRIVER_ID = s.DRIVER_ID

        If SHIFT_SERIAL = 0 Then
            SHIFT_SERIAL = s.SHIFT_SERIAL
        End If
        ' DECIMALS must come from the start record because neither parser sets it for an end
        ' record, and at zero the money getters would return raw units.
        DECIMALS = s.DECIMALS
        FIRMWARE_CRC = s.FIRMWARE_CRC
        TARIFF_CRC = s.TARIFF_CRC
        F_CRC = s.F_CRC
        ' Assigns the array reference, so both records share one VAT array from here on.
        pVat = s.pVat
        MAX_SPEED = s.MAX_SPEED
        WINTER_SUMMER_TIME_START = s.WINTER_SUMMER_TIME_START
        ' The increment must come before the copy and the reset after it, otherwise the end record
        ' would get the old counter or -1.
        s.p_Current_Sequense += 1
        SHIFT_SEQUENCE = s.p_Current_Sequense
        s.p_Current_Sequense = -1
        s.DRIVER_ID = ""
        s.SHIFT_SERIAL = 0

        TOTAL_TIP = s.TOTAL_TIP
    End Sub

    ''' <summary>
    ''' Maps exactly one CRC value to a version string and returns an empty string for every other
    ''' input.
    ''' </summary>
    Protected Friend Function getMajorVersion(ByVal crc As Integer) As String
        Dim res As String = ""

        Select Case crc

            Case 30044
                res = "1.7"

        End Select

        Return res
    End Function


    ''' <summary>
    ''' Parses an optional hex block of extra shift-start data. It returns False without changing
    ''' any field unless the first byte decodes to "d", in either case, and the last byte equals the
    ''' low byte of Checksum_HEX over everything before it. Fields then follow at fixed character
    ''' offsets and end at character 256, so a valid block has at least 258 characters; a shorter
    ''' one throws from Substring.
    ''' </summary>
    Friend Function addExtraSSInfo(ByVal data As String) As Boolean
        If convertHexToString(data.Substring(0, 2)) <> "d" Then Return False
        If ConvertHexToByte(data.Substring(data.Length - 2, 2)) <> (Checksum_HEX(data.Substring(0, data.Length - 2)) And 255) Then Return False

        Dim start As Integer = 2

        ' Each group of 8 hex characters gives one unsigned 32-bit value.
        pSSDistanceStopped = ConvertHexToUInteger(data.Substring(start, 8))
        start = start + 8
        pSSDistanceHired = ConvertHexToUInteger(data.Substring(start, 8))
        start = start + 8
        pSSDistanceForHireHiredStopped = ConvertHexToUInteger(data.Substring(start, 8))
        start = start + 8

        ' Each loop runs to its array's declared length, so resizing a field declaration changes
        ' how many characters are consumed and shifts every later field.
        For i As Integer = 0 To pSealingDate.Length - 1
            pSealingDate(i) = ConvertHexToByte(data.Substring(start, 2))
            start = start + 2
        Next

        For i As Integer = 0 To pRegistrationNumber.Length - 1
            pRegistrationNumber(i) = ConvertHexToByte(data.Substring(start, 2))
            start = start + 2
        Next

        For i As Integer = 0 To pFirmwareVersion.Length - 1
            pFirmwareVersion(i) = ConvertHexToByte(data.Substring(start, 2))
            start = start + 2
        Next


        psCRC = ConvertHexToUShort(data.Substring(start, 4))
        start = start + 4

        For i As Integer = 0 To pTaxiCompanyName.Length - 1
            pTaxiCompanyName(i) = ConvertHexToByte(data.Substring(start, 2))
            start = start + 2
        Next

        For i As Integer = 0 To pTaxiCompanyNumber.Length - 1
            pTaxiCompanyNumber(i) = ConvertHexToByte(data.Substring(start, 2))
            start = start + 2
        Next

        Return True
    End Function

    ''' <summary>
    ''' Applies the same checks as addExtraSSInfo with type letter "n". After three counters and the
    ''' 3-byte program date, one reserved byte is skipped, then six 4-character percentages and two
    ''' sets of six 8-character amounts are read, ending at character 154; the final skip of six
    ''' characters is not followed by any read.
    ''' </summary>
    Friend Function addExtraSEInfo(ByVal data As String) As Boolean
        If convertHexToString(data.Substring(0, 2)) <> "n" Then Return False
        If ConvertHexToByte(data.Substring(data.Length - 2, 2)) <> (Checksum_HEX(data.Substring(0, data.Length - 2)) And 255) Then Return False

        Dim start As Integer = 2

        pSEDistanceStopped = ConvertHexToUInteger(data.Substring(start, 8))
        start = start + 8
        pSEDistanceHired = ConvertHexToUInteger(data.Substring(start, 8))
        start = start + 8
        pSEDistanceForHireHiredStopped = ConvertHexToUInteger(data.Substring(start, 8))
        start = start + 8

        For i As Integer = 0 To pProgramDate.Length - 1
            pProgramDate(i) = ConvertHexToByte(data.Substring(start, 2))
            start = start + 2
        Next


        'Skip pSEReserved 1 f7
        start = start + 2

        ' Percentages are stored as read, without scaling; ToString prints them followed by a
        ' percent sign.
        For i As Integer = 0 To pPersent.Length - 1
            pPersent(i) = ConvertHexToUShort(data.Substring(start, 4))
            start = start + 4
        Next

        For i As Integer = 0 To pCash_Vat.Length - 1
            pCash_Vat(i) = ConvertHexToUInteger(data.Substring(start, 8))
            start = start + 8
        Next

        For i As Integer = 0 To pCredit_Vat.Length - 1
            pCredit_Vat(i) = ConvertHexToUInteger(data.Substring(start, 8))
            start = start + 8
        Next

        'Skip pSEReserved 17 f7 ff ff ef ff 
        ' 3x 48 bytes 32 bytes 
        start = start + 6

        Return True
    End Function

    ''' <summary>
    ''' Builds a multi-line text report of every property, padding labels to a fixed column width
    ''' per group. Money values come through the scaled getters, and the per-rate VAT amounts are
    ''' scaled here by DECIMALS with two decimals, so raw 1999 with 2 decimals prints 19.99.
    ''' </summary>
    Public Overrides Function ToString() As String Implements _ComShift.ToString
        Dim sb As New System.Text.StringBuilder

        sb.Append("**************************************************************")
        sb.Append(Environment.NewLine)
        sb.Append(("").PadRight(25))
        sb.Append(DATA_TYPE & Environment.NewLine)
        sb.Append("**************************************************************")
        sb.Append(Environment.NewLine)
        sb.Append(("isValid: ").PadRight(11))
        sb.Append(isValid() & Environment.NewLine)
        sb.Append(("DECIMALS: ").PadRight(11))
        sb.Append(DECIMALS & Environment.NewLine)
        sb.Append(Environment.NewLine)

        sb.Append(("TAXI_SERIAL: ").PadRight(16))
        sb.Append(TAXI_SERIAL & Environment.NewLine)
        sb.Append(("CAR_ID: ").PadRight(16))
        sb.Append(CAR_ID & Environment.NewLine)
        sb.Append(("DRIVER_ID: ").PadRight(16))
        sb.Append(DRIVER_ID & Environment.NewLine)
        sb.Append(("RFID: ").PadRight(16))
        sb.Append(RFID & Environment.NewLine)
        sb.Append(("SHIFT_SERIAL: ").PadRight(16))
        sb.Append(SHIFT_SERIAL & Environment.NewLine)
        sb.Append(("SHIFT_SEQUENCE: ").PadRight(16))
        sb.Append(SHIFT_SEQUENCE & Environment.NewLine)
        sb.Append(Environment.NewLine)

        sb.Append(("FIRMWARE_CRC: ").PadRight(18))
        sb.Append(FIRMWARE_CRC & Environment.NewLine)
        sb.Append(("TARIFF_CRC: ").PadRight(18))
        sb.Append(TARIFF_CRC & Environment.NewLine)
        sb.Append(("FORMAT_VERSION: ").PadRight(18))
        sb.Append(FIRMWARE_VERSION & Environment.NewLine)
        sb.Append(Environment.NewLine)
        sb.Append(("DATE_TIME: ").PadRight(15))
        ' In a custom format the slash stands for the current culture's date separator, so the
        ' printed separator can differ between machines.
        sb.Append(DATE_TIME.ToString("dd/MM/yyyy HH:mm:ss") & Environment.NewLine)
        sb.Append(("END_DATE_TIME: ").PadRight(15))
        sb.Append(END_DATE_TIME.ToString("dd/MM/yyyy HH:mm:ss") & Environment.NewLine)
        sb.Append(("SUPPORT_WINTER_SUMMER_TIME: ").PadRight(22))
        sb.Append(SUPPORT_WINTER_SUMMER_TIME & Environment.NewLine)
        sb.Append(("WINTER_SUMMER_TIME_START: ").PadRight(22))
        sb.Append(WINTER_SUMMER_TIME_START & Environment.NewLine)
        sb.Append(("WINTER_SUMMER_TIME_END: ").PadRight(22))
        sb.Append(WINTER_SUMMER_TIME_END & Environment.NewLine)
        sb.Append(Environment.NewLine)

        sb.Append(("TOTAL_DISTANCE: ").PadRight(22))
        sb.Append(TOTAL_DISTANCE & Environment.NewLine)
        sb.Append(("TOTAL_DISTANCE_HIRED: ").PadRight(22))
        sb.Append(TOTAL_DISTANCE_HIRED & Environment.NewLine)
        sb.Append(("TOTAL_FARE: ").PadRight(22))
        sb.Append(TOTAL_FARE & Environment.NewLine)
        sb.Append(("TOTAL_SUPPLEMENTS: ").PadRight(22))
        sb.Append(TOTAL_SUPPLEMENTS & Environment.NewLine)
        sb.Append(("TOTAL_CREDIT: ").PadRight(22))
        sb.Append(TOTAL_CREDIT & Environment.NewLine)
        sb.Append(("TOTAL_TIP: ").PadRight(22))
        sb.Append(TOTAL_TIP & Environment.NewLine)

        sb.Append(Environment.NewLine)

        sb.Append(("TOTAL_DISTANCE_TARIFF_1: ").PadRight(25))
        sb.Append(TOTAL_DISTANCE_TARIFF_1 & Environment.NewLine)
        sb.Append(("TOTAL_DISTANCE_TARIFF_2: ").PadRight(25))
        sb.Append(TOTAL_DISTANCE_TARIFF_2 & Environment.NewLine)
        sb.Append(("TOTAL_DISTANCE_TARIFF_3: ").PadRight(25))
        sb.Append(TOTAL_DISTANCE_TARIFF_3 & Environment.NewLine)
        sb.Append(("TOTAL_DISTANCE_TARIFF_4: ").PadRight(25))
        sb.Append(TOTAL_DISTANCE_TARIFF_4 & Environment.NewLine)
        sb.Append(("TOTAL_DISTANCE_TARIFF_5: ").PadRight(25))
        sb.Append(TOTAL_DISTANCE_TARIFF_5 & Environment.NewLine)
        sb.Append(("TOTAL_DISTANCE_TARIFF_6: ").PadRight(25))
        sb.Append(TOTAL_DISTANCE_TARIFF_6 & Environment.NewLine)
        sb.Append(("TOTAL_DISTANCE_TARIFF_7: ").PadRight(25))
        sb.Append(TOTAL_DISTANCE_TARIFF_7 & Environment.NewLine)
        sb.Append(("TOTAL_DISTANCE_TARIFF_8: ").PadRight(25))
        sb.Append(TOTAL_DISTANCE_TARIFF_8 & Environment.NewLine)
        sb.Append(("TOTAL_DISTANCE_TARIFF_9: ").PadRight(25))
        sb.Append(TOTAL_DISTANCE_TARIFF_9 & Environment.NewLine)
        sb.Append(Environment.NewLine)

        sb.Append(("TOTAL_NUM_OF_TRIPS: ").PadRight(26))
        sb.Append(TOTAL_NUM_OF_TRIPS & Environment.NewLine)
        sb.Append(("TOTAL_NUM_OF_EMPTY_TRIPS: ").PadRight(26))
        sb.Append(TOTAL_NUM_OF_EMPTY_TRIPS & Environment.NewLine)
        sb.Append(Environment.NewLine)

        sb.Append(("KM_BETWEEN_LAST_TWO_SHIFTS: ").PadRight(57))
        sb.Append(KM_BETWEEN_LAST_TWO_SHIFTS & Environment.NewLine)
        sb.Append(("SPECIAL_TRIPS_KM: ").PadRight(57))
        sb.Append(SPECIAL_TRIPS_KM & Environment.NewLine)
        sb.Append(("WAITING_TIME_INCREMENT_COST: ").PadRight(57))
        sb.Append(WAITING_TIME_INCREMENT_COST & Environment.NewLine)
        sb.Append(("DISTANCE_INCREMENT_COST: ").PadRight(57))
        sb.Append(DISTANCE_INCREMENT_COST & Environment.NewLine)

        sb.Append(("TOTAL_DISTANCE_WITH_SEAT_CONTACT_ON_TAXIMETER_NOT_HIRED: ").PadRight(57))
        sb.Append(TOTAL_DISTANCE_WITH_SEAT_CONTACT_ON_TAXIMETER_NOT_HIRED & Environment.NewLine)

        sb.Append(("MAX_SPEED: ").PadRight(57))
        sb.Append(MAX_SPEED & Environment.NewLine)
        sb.Append(Environment.NewLine)

        sb.Append(("VAT_LIST(0): ").PadRight(13))
        ' The & operator treats a Nothing entry as empty text, so a record without VAT rates
        ' prints blank values rather than failing.
        sb.Append(VAT_LIST(0) & Environment.NewLine)
        sb.Append(("VAT_LIST(1): ").PadRight(13))
        sb.Append(VAT_LIST(1) & Environment.NewLine)
        sb.Append(("VAT_LIST(2): ").PadRight(13))
        sb.Append(VAT_LIST(2) & Environment.NewLine)
        sb.Append(("VAT_LIST(3): ").PadRight(13))
        sb.Append(VAT_LIST(3) & Environment.NewLine)
        sb.Append(("VAT_LIST(4): ").PadRight(13))
        sb.Append(VAT_LIST(4) & Environment.NewLine)
        sb.Append(("VAT_LIST(5): ").PadRight(13))
        sb.Append(VAT_LIST(5) & Environment.NewLine)
        sb.Append(("VAT_LIST(6): ").PadRight(13))
        sb.Append(VAT_LIST(6) & Environment.NewLine)
        sb.Append(("VAT_LIST(7): ").PadRight(13))
        sb.Append(VAT_LIST(7) & Environment.NewLine)
        sb.Append(("VAT_LIST(8): ").PadRight(13))
        sb.Append(VAT_LIST(8) & Environment.NewLine)
        sb.Append(("VAT_LIST(9): ").PadRight(13))
        sb.Append(VAT_LIST(9) & Environment.NewLine)
        sb.Append(Environment.NewLine)

        sb.Append(("GPS_START_POSITION: ").PadRight(20))
        sb.Append(GPS_START_POSITION & Environment.NewLine)
        sb.Append(("GPS_END_POSITION: ").PadRight(20))
        sb.Append(GPS_END_POSITION & Environment.NewLine)
        sb.Append(("GPS_DATA_PROTOCOL: ").PadRight(20))
        sb.Append(GPS_DATA_PROTOCOL & Environment.NewLine)

        sb.Append(Environment.NewLine)

        sb.Append(("SS_DISTANCE_STOPPED : ").PadRight(38))
        sb.Append(SS_DISTANCE_STOPPED & Environment.NewLine)
        sb.Append(("SS_DISTANCE_HIRED : ").PadRight(38))
        sb.Append(SS_DISTANCE_HIRED & Environment.NewLine)
        sb.Append(("SS_DISTANCE_FOR_HIRE_HIRED_STOPPED : ").PadRight(38))
        sb.Append(SS_DISTANCE_FOR_HIRE_HIRED_STOPPED & Environment.NewLine)
        sb.Append(("SEALING_DATE : ").PadRight(38))
        sb.Append(SEALING_DATE.ToString("dd/MM/yyyy") & Environment.NewLine)
        sb.Append(("REGISTRATION_NUMBER : ").PadRight(38))
        sb.Append(REGISTRATION_NUMBER & Environment.NewLine)
        sb.Append(("FIRMWARE_VERSION_STRING : ").PadRight(38))
        sb.Append(FIRMWARE_VERSION_STRING & Environment.NewLine)
        sb.Append(("S_CRC : ").PadRight(38))
        sb.Append(S_CRC & Environment.NewLine)
        sb.Append(("TAXI_COMPANY_NAME : ").PadRight(38))
        sb.Append(TAXI_COMPANY_NAME & Environment.NewLine)
        sb.Append(("TAXI_COMPANY_NUMBER : ").PadRight(38))
        sb.Append(TAXI_COMPANY_NUMBER & Environment.NewLine)

        sb.Append(Environment.NewLine)


        sb.Append(("SE_DISTANCE_STOPPED  : ").PadRight(38))
        sb.Append(SE_DISTANCE_STOPPED & Environment.NewLine)
        sb.Append(("SE_DISTANCE_HIRED  : ").PadRight(38))
        sb.Append(SE_DISTANCE_HIRED & Environment.NewLine)
        sb.Append(("SE_DISTANCE_FOR_HIRE_HIRED_STOPPED  : ").PadRight(38))
        sb.Append(SE_DISTANCE_FOR_HIRE_HIRED_STOPPED & Environment.NewLine)
        sb.Append(("PROGRAM_DATE  : ").PadRight(38))
        sb.Append(PROGRAM_DATE.ToString("dd/MM/yyyy") & Environment.NewLine)

        sb.Append(Environment.NewLine)
        
        ' The percentage array always has six elements, so this prints six groups of three lines.
        For i As Integer = 0 To VAT_PERSENT.Length - 1
            sb.Append(("VAT_PERSENT " & (i + 1) & " : ").PadRight(20))
            sb.Append(VAT_PERSENT(i) & "%" & Environment.NewLine)

            sb.Append(("VAT_CASH " & (i + 1) & " : ").PadRight(20))
            sb.Append((VAT_CASH(i) / (10 ^ DECIMALS)).ToString("0.00") & Environment.NewLine)

            sb.Append(("VAT_CREDIT " & (i + 1) & " : ").PadRight(20))
            sb.Append((VAT_CREDIT(i) / (10 ^ DECIMALS)).ToString("0.00") & Environment.NewLine)
        Next

        sb.Append("--------------------------------------------------------------")
        sb.Append(Environment.NewLine)

        sb.Append(Environment.NewLine)

        Return sb.ToString
    End Function

   
    ''' <summary>
    ''' Produces one semicolon-separated line: identity, type, serial, a literal 0, sequence, start
    ''' and end time to the minute, distance, fare and supplements converted back to raw units,
    ''' another literal 0 and the decimals, each followed by a semicolon, and then a signature over
    ''' all of that text. TAXI_SERIAL, CAR_ID and DRIVER_ID must be set, because Replace is called
    ''' on them.
    ''' </summary>
    Public Function GoBD_CSV() As String
        Dim sb As New System.Text.StringBuilder

        sb.Append(TAXI_SERIAL.Replace(vbNullChar, "") & ";")
        sb.Append(CAR_ID.Replace(vbNullChar, "") & ";")
        sb.Append(DRIVER_ID.Replace(vbNullChar, "") & ";")
        sb.Append(DATA_TYPE & ";")
        sb.Append(SHIFT_SERIAL & ";")
        sb.Append(0 & ";")
        sb.Append(SHIFT_SEQUENCE & ";")
        sb.Append(DATE_TIME.ToString("yyyyMMddHHmm") & ";")
        ' A start record never sets its end time, so this column shows DateTime's default value
        ' for such records.
        sb.Append(END_DATE_TIME.ToString("yyyyMMddHHmm") & ";")
        sb.Append(TOTAL_DISTANCE & ";")
        ' Multiplying back by 10 to the power DECIMALS restores the raw count, so 12.5 with 2
        ' decimals gives 1250, and CInt rounds away any floating-point residue.
        sb.Append(CInt(TOTAL_FARE * (10 ^ DECIMALS)) & ";")
        sb.Append(CInt(TOTAL_SUPPLEMENTS * (10 ^ DECIMALS)) & ";")
        sb.Append(0 & ";")
        sb.Append((DECIMALS) & ";")

        ' The signature covers everything appended above, including the trailing semicolon, so
        ' changing any field or the field order changes it.
        sb.Append(CalculateSignature(sb))

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Puts a fixed label and a semicolon in front of the CSV text, hex-encodes the whole string
    ''' with convertStingToHex and returns the SHA helper's result over that hex text.
    ''' </summary>
    Private Function CalculateSignature(ByVal csv As System.Text.StringBuilder) As String
        Return SHA(convertStingToHex("MilavioGoBD;" & csv.ToString))
    End Function
End Class
