' Holds one taximeter trip or event record and exposes it to COM clients through the _ComTrip
' interface. A record is built from one of two inputs. One is a hex string, whose leading tag
' picks the record kind and whose bit-packed fields are checked against a trailing checksum byte.
' The other is an array of text fields. The caller then copies shift context in with
' addShiftStartData, which also advances counters on the shift, and can merge follow-up hex
' records into the same object: tip and customer id, VAT breakdown, card data, extra duration,
' paid fare and tariff table. Money is kept as raw integers and divided by 10^DECIMALS only when
' read, and Option Compare Text makes every string = and <> here case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' ClassInterfaceType.None gives COM no generated class interface, so COM reaches only the members
''' bound with Implements _ComTrip. DATA_TYPE, DECIMALS, the serial and total properties, setValid
''' and GoBD_CSV are therefore visible only from .NET.
''' </summary>
<Serializable()> _
<ClassInterface(ClassInterfaceType.None), Guid("c5feab83-7f4c-2026-a6e0-7009eaa06c13"), ProgId("GarlaLix.ComTrip")> _
Public Class ComTrip
    Implements _ComTrip

#Region " Trip data vars "
    ''' <summary>
    ''' Record kind as display text, set from the hex tag or from array field 2. It drives the break
    ''' line in ToString and trip numbering in addShiftStartData, and comparisons against it ignore
    ''' case under Option Compare Text.
    ''' </summary>
    Private pDataType As String
    Private pType As String
    Private pTaxiSerial As String
    Private pCarId As String
    ''' <summary>
    ''' Reaches this field only through SHIFT_SERIAL, whose setter converts text with CUShort, so
    ''' the value stays within 0–65535.
    ''' </summary>
    Private pShiftSerial As UShort
    ''' <summary>
    ''' The array constructor sets this from field 3, and addShiftStartData later overwrites it from
    ''' the shift's counter.
    ''' </summary>
    Private pShiftSequense As UShort
    Private pDriverSerial As String
    Private pFirmwareCRC As UShort
    Private pTariffCRC As UShort
    ''' <summary>
    ''' Number of decimal places for every money value. It stays 0 until addShiftStartData copies it
    ''' from the shift, so before then the scaled getters return raw counts.
    ''' </summary>
    Private pDecimals As Byte
    ''' <summary>
    ''' Distances and money totals are raw unsigned counts. TOTAL_FARE, TOTAL_SUPPLEMENTS and TIP
    ''' scale them at read time, not when stored.
    ''' </summary>
    Private pTotalDistance As UInteger
    Private pTotalDistanceHired As UInteger
    Private pTotalFare As UInteger
    Private pTotalSupplements As UInteger
    ''' <summary>
    ''' Within this class, only a matching checksum in loadTrip or a complete parse in the array
    ''' constructor sets this True. addTipOrCustomerIdData, addExtraVatAnalysis and
    ''' addCreditCardData can only clear it.
    ''' </summary>
    Private pIsValid As Boolean
    Private pStartDateTime As Date
    Private pEndDateTime As Date
    ''' <summary>
    ''' Minutes from the 9-bit field of a hex record, plus any extra minutes added by
    ''' addExtraDuration.
    ''' </summary>
    Private pDuration As Integer
    ''' <summary>
    ''' 4-bit index (0–15) read only from normal-trip hex records. addShiftStartData uses it to pick
    ''' the rate from the shift's VAT_LIST; every other kind and every array-built trip keeps 0.
    ''' </summary>
    Private pVatIndex As Byte
    ''' <summary>
    ''' Percentage rate rounded to two decimals, assigned only in addShiftStartData.
    ''' </summary>
    Private pVat As Double
    Private pSeatContactStatus As Boolean
    Private pReceiptFlag As Boolean
    Private pPaymentType As Boolean
    Private pCreditCard As Boolean
    ''' <summary>
    ''' When set, VAT reads as 0 and TOTAL_VAT_AMOUNT becomes the sum of VAT_ANALYSIS instead of a
    ''' value derived from the rate.
    ''' </summary>
    Private pExtraVat As Boolean
    Private pCanceledTrip As Boolean
    Private pCustomerIdFlag As Boolean
    Private pTipAmountFlag As Boolean
    Private pMaxSpeed As Byte
    Private pfCRC As Byte
    Private pChecksum As UShort
    ''' <summary>
    ''' Eight zero characters until the tip/customer record or array field 36 replaces it.
    ''' </summary>
    Private pCustomerId As String = "00000000"
    Private pTipAmount As UShort = 0
    Private pTripReceiptNumber As UShort = 0
    Private pExtraChecksum As UShort
    Private pPayedFareFlag As Boolean
    Private pPayedFareAmount As UInteger = 0
    ''' <summary>
    ''' Ten slots, indexed 0–9. The hex VAT record fills all ten, with absent ones set to 0. The
    ''' array constructor fills only 0–5, and ToString prints only 0–5.
    ''' </summary>
    Private pVatAnalysis(9) As Double
    Private pCreditCardOrganization As Byte
    Private pCreditCardReceiptNumber As UShort
    Private pCreditCardNumber As String
    Private pCreditCardExpiration As String
    Private Const pCreditReserved As Byte = 5
    Private pCreditChecksum As UShort
    Private pAutoBreak As Boolean = False
    ''' <summary>
    ''' addExtraDuration and addPayedFare both write these three daylight-saving flags, so whichever
    ''' runs last wins. END_DATE_TIME reads them.
    ''' </summary>
    Private pSupportWinterSummer As Boolean
    Private pWinterSummerTimeStart As Boolean
    Private pWinterSummerTimeEnd As Boolean
    ''' <summary>
    ''' Sixteen-entry tariff tables, filled only by addExtraTEInfo and zero before that.
    ''' </summary>
    Private pMask(15) As Byte
    Private pTimeValue(15) As UShort
    Private pDistanceValue(15) As UShort
    Private pStartTariff As Byte
    ''' <summary>
    ''' Three fee bytes in most-significant-first order, combined by INITIAL_FEE.
    ''' </summary>
    Private pInitialFee(2) As Byte
    Private Reserved2(3) As Byte
    Private pGpsStartPosition As String
    Private pGpsEndPosition As String
    Private pGpsDataType As String
    Private pPowerFail As String
    Private pTaxiOccupied As Boolean
    ''' <summary>
    ''' Per-tariff distances filled only by the array constructor, from fields 18–32 plus the
    ''' offset. The hex path leaves all fifteen at 0.
    ''' </summary>
    Private pTripTariffStage001 As UInteger
    Private pTripTariffStage002 As UInteger
    Private pTripTariffStage003 As UInteger
    Private pTripTariffStage004 As UInteger
    Private pTripTariffStage005 As UInteger
    Private pTripTariffStage006 As UInteger
    Private pTripTariffStage007 As UInteger
    Private pTripTariffStage008 As UInteger
    Private pTripTariffStage009 As UInteger
    Private pTripTariffStage010 As UInteger
    Private pTripTariffStage011 As UInteger
    Private pTripTariffStage012 As UInteger
    Private pTripTariffStage013 As UInteger
    Private pTripTariffStage014 As UInteger
    Private pTripTariffStage015 As UInteger
    Private pTripFlat As Boolean
    ''' <summary>
    ''' The array constructor sets this from field 3. addShiftStartData then replaces it:
    ''' consecutive numbers for normal trips, 0 for any other kind.
    ''' </summary>
    Private pTripNumber As UInteger
#End Region

    ''' <summary>
    ''' COM activation through the ProgId needs this parameterless constructor. The object starts
    ''' invalid, with DECIMALS 0 and every string field Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' A string shorter than nine characters is marked invalid without parsing. Anything longer
    ''' goes to loadTrip, which alone decides validity.
    ''' </summary>
    Public Sub New(ByVal data As String)
        If data.Length < 9 Then
            setValid(False)
            Exit Sub
        End If
        loadTrip(data)
    End Sub

    ''' <summary>
    ''' Builds a trip from an already split text export instead of hex. Any exception while reading
    ''' or converting a field is caught and marks the trip invalid, and fields assigned before the
    ''' failure keep their values.
    ''' </summary>
    Friend Sub New(ByVal data() As String)
        Try
            ' With exactly 114 fields every index shifts by one. The kind is then read from
            ' data(3) and the last VAT field from data(111); any other length reads from data(2)
            ' with no shift.
            Dim offsett As Integer = If(data.Length = 114, 1, 0)
            ' The fare and VAT fields of every kind sit four places further on, as does the
            ' normal-trip distance. With no offset, for example, that distance comes from data(58)
            ' rather than data(54).
            Dim add As Integer = 4
            ' Branches are tested in order and the first match wins. A StateChanged row with field
            ' 54 filled becomes Taximeter Lock even if fields 56, 10 or 12 are also filled. Only
            ' when all four are empty is it Position, and an unknown kind leaves pDataType Nothing
            ' while parsing continues.
            If data(2 + offsett) = "EmptyTripBS" Then
                pDataType = "Empty Trip BS"
                pTotalDistance = validateNothing(data(13 + offsett))
            ElseIf data(2 + offsett) = "EmptyTrip" Then
                pDataType = "Empty Trip"
                pTotalDistance = validateNothing(data(13 + offsett))
            ElseIf data(2 + offsett) = "SpecialTrip" Then
                pDataType = "Special Trip"
                pTotalDistance = validateNothing(data(14 + offsett))
            ElseIf data(2 + offsett) = "trips" Then
                pDataType = "Normal Trip"
                pTotalDistance = validateNothing(data(54 + add + offsett).Replace("m", ""))
            ElseIf data(2 + offsett) = "Break" Then
                pDataType = "Break"
            ElseIf data(2 + offsett) = "StateChanged" And data(54 + offsett) <> "" Then
                pDataType = "Taximeter Lock"
                pTotalDistance = validateNothing(data(55 + offsett))
            ElseIf data(2 + offsett) = "StateChanged" And data(56 + offsett) <> "" Then
                pDataType = "Shift OFF"
                pTotalDistance = validateNothing(data(57 + offsett))
            ElseIf data(2 + offsett) = "StateChanged" And data(10 + offsett) <> "" Then
                pDataType = "Power Failure"
            ElseIf data(2 + offsett) = "StateChanged" And data(12 + offsett) <> "" Then
                pDataType = "State Changed"
            ElseIf data(2 + offsett) = "StateChanged" Then
                pDataType = "Position"
            End If
            ' Field 3 feeds both the shift sequence and the trip number assigned below.
            ' addShiftStartData may later overwrite both.
            pShiftSequense = validateNothing(data(3 + offsett))
            ' Convert.ToDateTime parses with the current culture and throws on empty text, so a
            ' missing start time makes the trip invalid. An empty end field is skipped and leaves
            ' the end at Date's default.
            pStartDateTime = Convert.ToDateTime(data(4 + offsett))
            If data(5 + offsett) <> "" Then
                pEndDateTime = Convert.ToDateTime(data(5 + offsett))
            End If
            pGpsStartPosition = data(7 + offsett)
            pGpsEndPosition = data(8 + offsett)
            pGpsDataType = data(9 + offsett)
            pPowerFail = data(10 + offsett)
            pSeatContactStatus = CBool(validateNothing(data(11 + offsett)))
            pTaxiOccupied = CBool(validateNothing(data(12 + offsett)))
            pPaymentType = CBool(validateNothing(data(15 + offsett)))
            pCreditCardNumber = data(16 + offsett)
            pTipAmount = validateNothing(data(17 + offsett))
            pTripTariffStage001 = validateNothing(data(18 + offsett))
            pTripTariffStage002 = validateNothing(data(19 + offsett))
            pTripTariffStage003 = validateNothing(data(20 + offsett))
            pTripTariffStage004 = validateNothing(data(21 + offsett))
            pTripTariffStage005 = validateNothing(data(22 + offsett))
            pTripTariffStage006 = validateNothing(data(23 + offsett))
            pTripTariffStage007 = validateNothing(data(24 + offsett))
            pTripTariffStage008 = validateNothing(data(25 + offsett))
            pTripTariffStage009 = validateNothing(data(26 + offsett))
            pTripTariffStage010 = validateNothing(data(27 + offsett))
            pTripTariffStage011 = validateNothing(data(28 + offsett))
            pTripTariffStage012 = validateNothing(data(29 + offsett))
            pTripTariffStage013 = validateNothing(data(30 + offsett))
            pTripTariffStage014 = validateNothing(data(31 + offsett))
            pTripTariffStage015 = validateNothing(data(32 + offsett))
            pReceiptFlag = CBool(validateNothing(data(33 + offsett)))
            pMaxSpeed = validateNothing(data(35 + offsett))
            pCustomerId = data(36 + offsett)
            pTripFlat = CBool(validateNothing(data(38 + offsett)))
            pTotalSupplements = validateNothing(data(39 + offsett))
            pTripNumber = validateNothing(data(3 + offsett))
            pTotalDistanceHired = validateNothing(data(41 + offsett))
            pCarId = data(42 + offsett)
            ' The six fare fields are added as raw counts without scaling. TOTAL_FARE later
            ' divides the sum by 10^DECIMALS.
            pTotalFare = validateNothing(data(55 + offsett + add)) + _
                         validateNothing(data(56 + offsett + add)) + _
                         validateNothing(data(57 + offsett + add)) + _
                         validateNothing(data(58 + offsett + add)) + _
                         validateNothing(data(59 + offsett + add)) + _
                         validateNothing(data(60 + offsett + add))
            ' Percent signs are removed first, so a value such as "19%" reaches validateNothing as
            ' "19". Only every sixth field, starting from 80 plus offsett, is read: six in all.
            pVatAnalysis(0) = validateNothing(data(76 + offsett + add).Replace("%", ""))
            pVatAnalysis(1) = validateNothing(data(82 + offsett + add).Replace("%", ""))
            pVatAnalysis(2) = validateNothing(data(88 + offsett + add).Replace("%", ""))
            pVatAnalysis(3) = validateNothing(data(94 + offsett + add).Replace("%", ""))
            pVatAnalysis(4) = validateNothing(data(100 + offsett + add).Replace("%", ""))
            pVatAnalysis(5) = validateNothing(data(106 + offsett + add).Replace("%", ""))
            ' Reached only when every read above finished without an exception. Because of the
            ' fixed indices, that needs at least 111 fields, or 112 when offsett is 1.
            setValid(True)
        Catch ex As Exception
            setValid(False)
        End Try

    End Sub

    ''' <summary>
    ''' The setter is Protected Friend, so only this assembly or a subclass can change the kind.
    ''' </summary>
    Public Property DATA_TYPE As String
        Get
            Return pDataType
        End Get
        Protected Friend Set(ByVal Value As String)
            pDataType = Value
        End Set
    End Property

    Public Property DECIMALS As Byte
        Get
            Return pDecimals
        End Get
        Protected Friend Set(ByVal Value As Byte)
            pDecimals = Value
        End Set
    End Property

    Public Property TAXI_SERIAL As String
        Get
            Return pTaxiSerial
        End Get
        Protected Friend Set(ByVal Value As String)
            ' Null characters are removed on every assignment, so the stored serial never contains
            ' vbNullChar. Assigning Nothing throws.
            pTaxiSerial = Value.Replace(vbNullChar, "")
        End Set
    End Property

    Public Property CAR_ID As String
        Get
            Return pCarId
        End Get
        Protected Friend Set(value As String)
            pCarId = value.Replace(vbNullChar, "")
        End Set
    End Property

    Public Property DRIVER_ID As String
        Get
            Return pDriverSerial
        End Get
        Protected Friend Set(ByVal Value As String)
            pDriverSerial = Value.Replace(vbNullChar, "")
        End Set
    End Property

    Public Property SHIFT_SERIAL As String
        Get
            Return CStr(pShiftSerial)
        End Get
        Protected Friend Set(ByVal Value As String)
            ' CUShort turns "123" into 123. Non-numeric text throws InvalidCastException, and text
            ' outside 0–65535 throws OverflowException. The getter returns the number as decimal
            ' text.
            pShiftSerial = CUShort(Value)
        End Set
    End Property

    Public Property SHIFT_SEQUENCE As Integer
        Get
            Return pShiftSequense
        End Get
        Protected Friend Set(ByVal Value As Integer)
            ' Values below 0 or above 65535 throw OverflowException from CUShort rather than
            ' wrapping.
            pShiftSequense = CUShort(Value)
        End Set
    End Property

    Public Property FIRMWARE_CRC As String
        Get
            ' Stored as a UShort but exposed as hex text through the conversion helpers, so get
            ' and set both use the hex form.
            Return convertShortToHex(pFirmwareCRC)
        End Get
        Protected Friend Set(ByVal Value As String)
            pFirmwareCRC = ConvertHexToUShort(Value)
        End Set
    End Property

    Public Property TARIFF_CRC As Integer
        Get
            Return pTariffCRC
        End Get
        Protected Friend Set(ByVal Value As Integer)
            ' Same 0–65535 limit as SHIFT_SEQUENCE; values out of range throw from CUShort.
            pTariffCRC = CUShort(Value)
        End Set
    End Property

    Protected Friend Property F_CRC As Byte
        Get
            Return pfCRC
        End Get
        Set(ByVal Value As Byte)
            pfCRC = Value
        End Set
    End Property

    Public Property TOTAL_DISTANCE As Integer
        Get
            ' The 21- or 22-bit hex fields keep this below 4,194,304, well inside Integer.
            Return pTotalDistance
        End Get
        Protected Friend Set(ByVal Value As Integer)
            pTotalDistance = Value
        End Set
    End Property

    Public Property TOTAL_DISTANCE_HIRED As Integer
        Get
            Return pTotalDistanceHired
        End Get
        Protected Friend Set(ByVal Value As Integer)
            pTotalDistanceHired = Value
        End Set
    End Property

    Public Property TOTAL_FARE As Double
        Get
            ' Scaled at read time: a raw 1250 with DECIMALS 2 reads as 12.5. The setter stores
            ' CUInt(Value) unscaled, so it expects raw minor units, and CUInt rounds halves to
            ' even, so 12.5 becomes 12.
            Return pTotalFare / (10 ^ pDecimals)
        End Get
        Protected Friend Set(ByVal Value As Double)
            pTotalFare = CUInt(Value)
        End Set
    End Property

    Public Property TOTAL_SUPPLEMENTS As Double
        Get
            ' Same scaling as TOTAL_FARE: a raw 150 with DECIMALS 2 reads as 1.5, and the setter
            ' likewise takes raw units.
            Return pTotalSupplements / (10 ^ pDecimals)
        End Get
        Protected Friend Set(ByVal Value As Double)
            pTotalSupplements = CUInt(Value)
        End Set
    End Property

    Public Function isValid() As Boolean Implements _ComTrip.isValid
        Return pIsValid
    End Function

    ''' <summary>
    ''' Public, so callers can override the parse result. The add* methods that clear validity must
    ''' run after loadTrip, or loadTrip's checksum result would overwrite them.
    ''' </summary>
    Public Sub setValid(ByVal value As Boolean)
        pIsValid = value
    End Sub

    Public ReadOnly Property START_DATE_TIME As Date Implements _ComTrip.START_DATE_TIME
        Get
            Return pStartDateTime
        End Get
    End Property

    Public ReadOnly Property END_DATE_TIME As Date Implements _ComTrip.END_DATE_TIME
        Get
            ' With daylight-saving support, the end shifts only when the start and end flags
            ' differ. Start False and end True gives 02:30 → 03:30; start True and end False gives
            ' 02:30 → 01:30.
            If Not pSupportWinterSummer Then
                Return pEndDateTime
            Else
                If Not pWinterSummerTimeEnd = pWinterSummerTimeStart Then
                    If Not pWinterSummerTimeStart Then
                        Return pEndDateTime.AddHours(1)
                    Else
                        Return pEndDateTime.AddHours(-1)
                    End If
                Else
                    Return pEndDateTime
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property VAT As Double Implements _ComTrip.VAT
        Get
            ' With extra VAT the single rate does not apply, so 0 is reported and the breakdown in
            ' VAT_ANALYSIS carries the amounts.
            If pExtraVat Then
                Return 0
            Else
                Return pVat
            End If
        End Get
    End Property

    Public ReadOnly Property TOTAL_VAT_AMOUNT As Double Implements _ComTrip.TOTAL_VAT_AMOUNT
        Get
            If pExtraVat Then
                ' VAT_ANALYSIS entries were scaled by DECIMALS when addExtraVatAnalysis stored
                ' them. The sum is therefore already in currency units and is not divided again.
                Return VAT_ANALYSIS(0) + _
                       VAT_ANALYSIS(1) + _
                       VAT_ANALYSIS(2) + _
                       VAT_ANALYSIS(3) + _
                       VAT_ANALYSIS(4) + _
                       VAT_ANALYSIS(5) + _
                       VAT_ANALYSIS(6) + _
                       VAT_ANALYSIS(7) + _
                       VAT_ANALYSIS(8) + _
                       VAT_ANALYSIS(9)
            Else
                ' VAT is extracted from a gross amount. A fare of 11.90, no supplements and a rate
                ' of 19 give 11.90 × 19 / 119 = 1.90, rounded to two places through a formatted
                ' string.
                Return CDbl(((TOTAL_FARE + TOTAL_SUPPLEMENTS) * pVat / (100 + pVat)).ToString("0.00"))
            End If
        End Get
    End Property

    Public ReadOnly Property SEAT_CONTACT As Boolean Implements _ComTrip.SEAT_CONTACT
        Get
            Return pSeatContactStatus
        End Get
    End Property

    Public ReadOnly Property RECEIPT As Boolean Implements _ComTrip.RECEIPT
        Get
            Return pReceiptFlag
        End Get
    End Property

    Public ReadOnly Property CREDIT As Boolean Implements _ComTrip.CREDIT
        Get
            Return pPaymentType
        End Get
    End Property

    Public ReadOnly Property CREDIT_ENABLED As Boolean Implements _ComTrip.CREDIT_ENABLED
        Get
            Return pCreditCard
        End Get
    End Property

    Public ReadOnly Property EXTRA_VAT As Boolean Implements _ComTrip.EXTRA_VAT
        Get
            Return pExtraVat
        End Get
    End Property

    Public ReadOnly Property TRIP_CANCELED As Boolean Implements _ComTrip.TRIP_CANCELED
        Get
            Return pCanceledTrip
        End Get
    End Property

    Public ReadOnly Property CUSTOMER_ID_ENTERED As Boolean Implements _ComTrip.CUSTOMER_ID_ENTERED
        Get
            Return pCustomerIdFlag
        End Get
    End Property

    Public ReadOnly Property TIP_ENTERED As Boolean Implements _ComTrip.TIP_ENTERED
        Get
            Return pTipAmountFlag
        End Get
    End Property

    Public ReadOnly Property MAX_SPEED As Byte Implements _ComTrip.MAX_SPEED
        Get
            Return pMaxSpeed
        End Get
    End Property

    Public ReadOnly Property CUSTOMER_ID As String Implements _ComTrip.CUSTOMER_ID
        Get
            Return pCustomerId
        End Get
    End Property

    Public ReadOnly Property TIP As Double Implements _ComTrip.TIP
        Get
            ' Scaled by the DECIMALS in effect when read: a raw 150 with DECIMALS 2 gives 1.5.
            Return pTipAmount / (10 ^ pDecimals)
        End Get
    End Property

    Public ReadOnly Property TRIP_RECEIPT_NUMBER As Integer Implements _ComTrip.TRIP_RECEIPT_NUMBER
        Get
            Return pTripReceiptNumber
        End Get
    End Property

    Public ReadOnly Property PAYED_FARE As Boolean Implements _ComTrip.PAYED_FARE
        Get
            Return pPayedFareFlag
        End Get
    End Property

    Public ReadOnly Property PAYED_FARE_AMOUNT As Double Implements _ComTrip.PAYED_FARE_AMOUNT
        Get
            ' Scaled, then rounded to two places through formatting: a raw 123456 with DECIMALS 4
            ' gives 12.3456, then "12.35", then 12.35.
            Return CDbl((pPayedFareAmount / (10 ^ pDecimals)).ToString("0.00"))
        End Get
    End Property

    Public ReadOnly Property CREDIT_CARD_ORGANIZATION As Byte Implements _ComTrip.CREDIT_CARD_ORGANIZATION
        Get
            Return pCreditCardOrganization
        End Get
    End Property

    Public ReadOnly Property CREDIT_CARD_RECEIPT_NUMBER As Integer Implements _ComTrip.CREDIT_CARD_RECEIPT_NUMBER
        Get
            Return pCreditCardReceiptNumber
        End Get
    End Property

    Public ReadOnly Property CREDIT_CARD_NUMBER As String Implements _ComTrip.CREDIT_CARD_NUMBER
        Get
            Return pCreditCardNumber
        End Get
    End Property

    Public ReadOnly Property CREDIT_CARD_EXPIRATION As String Implements _ComTrip.CREDIT_CARD_EXPIRATION
        Get
            Return pCreditCardExpiration
        End Get
    End Property

    Public ReadOnly Property VAT_ANALYSIS As Double() Implements _ComTrip.VAT_ANALYSIS
        Get
            ' Returns the field's array itself, so a caller that writes into it changes this
            ' trip's TOTAL_VAT_AMOUNT.
            Return pVatAnalysis
        End Get
    End Property

    Public ReadOnly Property GPS_START_POSITION As String Implements _ComTrip.GPS_START_POSITION
        Get
            Return pGpsStartPosition
        End Get
    End Property

    Public ReadOnly Property GPS_END_POSITION As String Implements _ComTrip.GPS_END_POSITION
        Get
            Return pGpsEndPosition
        End Get
    End Property

    Public ReadOnly Property GPS_DATA_PROTOCOL As String Implements _ComTrip.GPS_DATA_PROTOCOL
        Get
            Return pGpsDataType
        End Get
    End Property

    Public ReadOnly Property POWER_FAILURE As String Implements _ComTrip.POWER_FAILURE
        Get
            Return pPowerFail
        End Get
    End Property

    Public ReadOnly Property TAXI_OCCUPIED As Boolean Implements _ComTrip.TAXI_OCCUPIED
        Get
            Return pTaxiOccupied
        End Get
    End Property

    Public ReadOnly Property TRIP_FLAT As Boolean Implements _ComTrip.TRIP_FLAT
        Get
            Return pTripFlat
        End Get
    End Property

    Public Property TRIP_SERIAL As Integer Implements _ComTrip.TRIP_SERIAL
        Get
            Return pTripNumber
        End Get
        Set(ByVal Value As Integer)
            pTripNumber = Value
        End Set
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_001 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_001
        Get
            Return pTripTariffStage001
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_002 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_002
        Get
            Return pTripTariffStage002
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_003 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_003
        Get
            Return pTripTariffStage003
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_004 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_004
        Get
            Return pTripTariffStage004
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_005 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_005
        Get
            Return pTripTariffStage005
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_006 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_006
        Get
            Return pTripTariffStage006
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_007 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_007
        Get
            Return pTripTariffStage007
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_008 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_008
        Get
            Return pTripTariffStage008
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_009 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_009
        Get
            Return pTripTariffStage009
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_010 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_010
        Get
            Return pTripTariffStage010
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_011 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_011
        Get
            Return pTripTariffStage011
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_012 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_012
        Get
            Return pTripTariffStage012
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_013 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_013
        Get
            Return pTripTariffStage013
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_014 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_014
        Get
            Return pTripTariffStage014
        End Get
    End Property

    Public ReadOnly Property DISTANCE_TRAVELLED_WITH_TARIFF_015 As Integer Implements _ComTrip.DISTANCE_TRAVELLED_WITH_TARIFF_015
        Get
            Return pTripTariffStage015
        End Get
    End Property

    Public ReadOnly Property AUTOMATIC_BREAK As Boolean Implements _ComTrip.AUTOMATIC_BREAK
        Get
            Return pAutoBreak
        End Get
    End Property

    Public ReadOnly Property SUPPORT_WINTER_SUMMER_TIME As Boolean Implements _ComTrip.SUPPORT_WINTER_SUMMER_TIME
        Get
            Return pSupportWinterSummer
        End Get
    End Property

    Public ReadOnly Property WINTER_SUMMER_TIME_START As Boolean Implements _ComTrip.WINTER_SUMMER_TIME_START
        Get
            Return pWinterSummerTimeStart
        End Get
    End Property

    Public ReadOnly Property WINTER_SUMMER_TIME_END As Boolean Implements _ComTrip.WINTER_SUMMER_TIME_END
        Get
            Return pWinterSummerTimeEnd
        End Get
    End Property

    Public ReadOnly Property DURATION As Integer Implements _ComTrip.DURATION
        Get
            Return pDuration
        End Get
    End Property

    Public ReadOnly Property TARIFF_MASKS As Byte() Implements _ComTrip.TARIFF_MASKS
        Get
            ' The three tariff tables are returned as the field arrays themselves, each with 16
            ' entries.
            Return pMask
        End Get
    End Property

    Public ReadOnly Property TARIFF_TIME_VALUE As UShort() Implements _ComTrip.TARIFF_TIME_VALUE
        Get
            Return pTimeValue
        End Get
    End Property

    Public ReadOnly Property TARIFF_DISTANCE_VALUE As UShort() Implements _ComTrip.TARIFF_DISTANCE_VALUE
        Get
            Return pDistanceValue
        End Get
    End Property

    Public ReadOnly Property STARTING_TARIFF As Byte Implements _ComTrip.STARTING_TARIFF
        Get
            Return pStartTariff
        End Get
    End Property

    Public ReadOnly Property INITIAL_FEE As Integer Implements _ComTrip.INITIAL_FEE
        Get
            ' Combines three bytes, most significant first: {0x00, 0x01, 0xF4} gives 0 + 256 + 244
            ' = 500. That is raw units, which ToString scales by DECIMALS.
            Return (CInt(pInitialFee(0)) << 16) + (CInt(pInitialFee(1)) << 8) + pInitialFee(2)
        End Get
    End Property

    ''' <summary>
    ''' Decodes a hex trip record. The first byte is an ASCII tag naming the kind, followed by a
    ''' bit-packed start time and duration, then kind-specific fields and a checksum byte. Validity
    ''' ends up True only when the low byte of Checksum_HEX over the preceding digits equals that
    ''' byte.
    ''' </summary>
    Private Sub loadTrip(ByVal data As String)
        Dim offsett As Integer = 0
        Dim tripChecksum As UShort
        ' offsett counts bits, four per hex digit, so skipping the two-digit tag advances it by 8.
        Dim tType As String = convertHexToString(data.Substring(offsett, 2))
        offsett += (2 * 4)
        ' Under Option Compare Text a lower-case tag such as "n" also matches here.
        If tType = "N" Then
            DATA_TYPE = "Normal Trip"
        ElseIf tType = "F" Then
            DATA_TYPE = "Free Trip"
        ElseIf tType = "P" Then
            DATA_TYPE = "Special Trip"
        ElseIf tType = "B" Then
            DATA_TYPE = "Break"
        ElseIf tType = "W" Then
            DATA_TYPE = "Power Failure"
        ElseIf tType = "L" Then
            DATA_TYPE = "Taximeter Lock"
        ElseIf tType = "Z" Then
            DATA_TYPE = "Shift Off"
        Else
            ' An unknown tag stops parsing at once, leaving DATA_TYPE Nothing and the trip
            ' invalid.
            setValid(False)
            Exit Sub
        End If

        Try
            ' The year is stored as an offset from 2000, and seconds are always 0. An impossible
            ' value, such as month bits of 0 or 13, makes the Date constructor throw, which marks
            ' the trip invalid.
            pStartDateTime = New Date(CInt(getBits(data, offsett + 0, 6)) + 2000,  'year
                                      CInt(getBits(data, offsett + 6, 4)),         'month
                                      CInt(getBits(data, offsett + 10, 5)),        'day
                                      CInt(getBits(data, offsett + 15, 5)),        'hour
                                      CInt(getBits(data, offsett + 20, 6)),        'minutes
                                      0)                                           'seconds
        Catch ex As Exception
            setValid(False)
            Exit Sub
        End Try
        ' The start time takes 26 bits, so the duration starts at bit 34.
        offsett += (6 + 4 + 5 + 5 + 6)
        ' Nine bits allow 0–511 minutes. The end time is derived from it rather than stored.
        pDuration = getBits(data, offsett, 9)
        Try
            pEndDateTime = pStartDateTime.AddMinutes(pDuration)
        Catch ex As Exception
            setValid(False)
            Exit Sub
        End Try
        offsett += 9
        ' Short record kinds take 8 + 26 + 9 + 21 = 64 bits, which is 16 hex digits. The checksum
        ' therefore sits at digits 16–17 and covers digits 0–15.
        If tType = "F" Or _
            tType = "P" Or _
            tType = "L" Or _
            tType = "B" Or _
            tType = "W" Or _
            tType = "Z" Then
            pTotalDistance = getBits(data, offsett, 21)
            offsett += 21
            pChecksum = ConvertHexToByte(data.Substring(16, 2))
            offsett += (1 * 8)
            tripChecksum = Checksum_HEX(data.Substring(0, _
                                                       16)) And &HFF
        End If
        ' Special trips always report seat contact, whatever the record holds.
        If tType = "P" Then
            pSeatContactStatus = True
        End If
        ' The normal-trip layout totals 136 bits, which is 34 hex digits. The checksum therefore
        ' sits at digits 34–35 and covers digits 0–33.
        If tType = "N" Then
            pTotalDistance = getBits(data, offsett, 22)
            offsett += 22
            ' The 18-bit field is subtracted from the total: a total of 5000 and a field of 1200
            ' give a hired distance of 3800.
            pTotalDistanceHired = pTotalDistance - getBits(data, offsett, 18)
            offsett += 18
            pTotalFare = getBits(data, offsett, 18)
            offsett += 18
            pTotalSupplements = getBits(data, offsett, 15)
            offsett += 15
            pVatIndex = getBits(data, offsett, 4)
            offsett += 4
            ' Eight single-bit flags follow in a fixed order: seat, receipt, payment, card, extra
            ' VAT, cancelled, customer id, tip. Reordering these reads would shift every later
            ' field.
            pSeatContactStatus = Convert.ToBoolean(getBits(data, offsett, 1))
            offsett += 1
            pReceiptFlag = Convert.ToBoolean(getBits(data, offsett, 1))
            offsett += 1
            pPaymentType = Convert.ToBoolean(getBits(data, offsett, 1))
            offsett += 1
            pCreditCard = Convert.ToBoolean(getBits(data, offsett, 1))
            offsett += 1
            pExtraVat = Convert.ToBoolean(getBits(data, offsett, 1))
            offsett += 1
            pCanceledTrip = Convert.ToBoolean(getBits(data, offsett, 1))
            offsett += 1
            pCustomerIdFlag = Convert.ToBoolean(getBits(data, offsett, 1))
            offsett += 1
            pTipAmountFlag = Convert.ToBoolean(getBits(data, offsett, 1))
            offsett += 1
            pMaxSpeed = CInt(getBits(data, offsett, 8))
            offsett += 8
            pChecksum = ConvertHexToByte(data.Substring(34, 2))
            offsett += (1 * 8)
            tripChecksum = Checksum_HEX(data.Substring(0, 34)) And &HFF
        End If
        ' Every accepted tag passes through one of the two branches above, so both values here
        ' come from the record itself.
        If tripChecksum = pChecksum Then
            setValid(True)
        Else
            setValid(False)
        End If
    End Sub

    ''' <summary>
    ''' Copies shift context onto the trip and advances the shift's own counters: sequence, maximum
    ''' speed, total tip and trip serial. Calling it twice for one trip counts the trip twice on the
    ''' shift.
    ''' </summary>
    Public Sub addShiftStartData(ByVal s As ComShift) Implements _ComTrip.addShiftStartData
        ' copy this information from the shift
        TAXI_SERIAL = s.TAXI_SERIAL
        CAR_ID = s.CAR_ID
        SHIFT_SERIAL = s.SHIFT_SERIAL
        DRIVER_ID = s.DRIVER_ID
        FIRMWARE_CRC = s.FIRMWARE_CRC
        TARIFF_CRC = s.TARIFF_CRC
        F_CRC = s.F_CRC
        ' DECIMALS must be copied before the tip is added to the shift below, because that scaling
        ' reads pDecimals.
        DECIMALS = s.DECIMALS
        ' Picks the rate for this trip's VAT index from the shift's list and rounds it to two
        ' decimals through formatting. Trips without an index use entry 0.
        pVat = CDbl((Convert.ToDouble(s.VAT_LIST(pVatIndex))).ToString("0.00"))
        ' adding counter SHIFT_SEQUENCE values goes here
        If s.CURRENT_SEQUENCE <> -1 Then
            ' The shift counter is incremented before use. A shift at sequence 4 moves to 5 and
            ' this trip gets 5; -1 on the shift disables numbering and gives 0.
            s.CURRENT_SEQUENCE += 1
            SHIFT_SEQUENCE = s.CURRENT_SEQUENCE
        Else
            SHIFT_SEQUENCE = 0
        End If
        ' add possible new value for MAX_SPEED
        If MAX_SPEED > s.MAX_SPEED Then
            ' Raises the shift's maximum speed when this trip was faster, so the shift keeps the
            ' highest value seen.
            s.MAX_SPEED = MAX_SPEED
        End If
        ' if tip was awarded add this a TOTAL_TIP
        If (pTipAmount > 0) Then
            ' Adds the tip in currency units: a raw 150 with DECIMALS 2 adds 1.5 to the shift.
            s.TOTAL_TIP += (pTipAmount / (10 ^ pDecimals))
        End If
        ' set the tripserial if trip is a normal trip
        If DATA_TYPE = "Normal Trip" Then
            ' Normal trips are numbered consecutively per shift. If CurrentTripSerial is 7, the
            ' trip gets 8 and the shift moves to 8; every other kind gets 0.
            TRIP_SERIAL = s.CurrentTripSerial + 1
            s.CurrentTripSerial += 1
        Else
            TRIP_SERIAL = 0
        End If
    End Sub

    ''' <summary>
    ''' Parses the tip/customer record. The first 8 hex digits are kept verbatim as the customer id,
    ''' then come a 16-bit tip and a 16-bit receipt number, with the checksum at digits 16–17.
    ''' </summary>
    Friend Sub addTipOrCustomerIdData(ByVal data As String)
        Dim offsett As Integer = 0
        pCustomerId = data.Substring(0, 8)
        offsett += (8 * 4)
        pTipAmount = CUShort(getBits(data, offsett, 16))
        offsett += 16
        pTripReceiptNumber = CUShort(getBits(data, offsett, 16))
        offsett += 16
        ' Fields are assigned before the checksum is checked, so a mismatched record still
        ' overwrites them and only validity is cleared.
        pExtraChecksum = ConvertHexToByte(data.Substring(16, 2))
        Dim tripChecksum As UShort = Checksum_HEX(data.Substring(0, 16)) And &HFF
        If tripChecksum <> pExtraChecksum Then
            setValid(False)
        End If

    End Sub

    Friend Sub addExtraVatAnalysis(ByVal data As String)
        ' The first 10 bits are a presence mask, read lowest bit first. A mask of 5 (binary 101)
        ' means entries 0 and 2 are present: entry 0 at bits 10–27, entry 2 at bits 28–45, and the
        ' others set to 0.
        Dim tmp As Integer = getBits(data, 0, 10)
        Dim pos As Integer = 10
        Dim checksumByte As Byte
        For i As Integer = 0 To 9
            If (tmp And 1) = 1 Then
                ' Values are scaled by DECIMALS at call time, so calling this before
                ' addShiftStartData divides by 10^0.
                pVatAnalysis(i) = CDbl(getBits(data, pos, 18) / (10 ^ DECIMALS))
                pos += 18
            Else
                pVatAnalysis(i) = 0
            End If
            tmp = tmp >> 1
        Next
        ' The checksum is always the last two hex digits and covers every digit before them,
        ' whatever the record's length.
        checksumByte = ConvertHexToByte(data.Substring(data.Length - 2, 2))
        If (Checksum_HEX(data.Substring(0, data.Length - 2)) And &HFF) <> checksumByte Then
            setValid(False)
        End If
    End Sub

    ''' <summary>
    ''' Layout after the 'C' tag: an organisation byte, a 2-byte receipt number, and a 19-byte card
    ''' number read as text. Then come 2 expiration bytes, 1 reserved byte, and the checksum at
    ''' digits 52–53 over all before it. A wrong tag or checksum clears validity.
    ''' </summary>
    Friend Sub addCreditCardData(ByVal data As String)
        Dim offsett As Integer = 0
        If convertHexToString(data.Substring(offsett, 2)) = "C" Then
            offsett += (1 * 2)
            pCreditCardOrganization = ConvertHexToByte(data.Substring(offsett, 2))
            offsett += (1 * 2)
            pCreditCardReceiptNumber = ConvertHexToUShort(data.Substring(offsett, 4))
            offsett += (2 * 2)
            ' Offsets in this method count hex digits, two per byte, unlike the bit offsets passed
            ' to getBits elsewhere.
            pCreditCardNumber = convertHexToString(data.Substring(offsett, 19 * 2))
            offsett += (19 * 2)
            ' The two bytes are joined as unpadded decimal text: bytes 12 and 25 give "1225", but
            ' 3 and 25 give "325".
            pCreditCardExpiration = CStr(ConvertHexToByte(data.Substring(offsett, 2))) + _
                                    CStr(ConvertHexToByte(data.Substring(offsett + 2, 2)))
            offsett += (2 * 2)
            ' skipping reserved byte in format structure
            offsett += (1 * 2)
            pCreditChecksum = ConvertHexToByte(data.Substring(offsett, 2))
            offsett += (1 * 2)
            If (Checksum_HEX(data.Substring(0, 52)) And &HFF) <> pCreditChecksum Then
                setValid(False)
            End If
        Else
            setValid(False)
        End If
    End Sub

    ''' <summary>
    ''' Returns False and changes nothing when the tag is not "x" (any case) or the checksum at
    ''' digits 16–17 fails, because both checks come before any assignment.
    ''' </summary>
    Friend Function addExtraDuration(ByVal data As String) As Boolean
        If convertHexToString(data.Substring(0, 2)) <> "x" Then Return False
        If ConvertHexToByte(data.Substring(16, 2)) <> (Checksum_HEX(data.Substring(0, 16)) And &HFF) Then Return False
        ' Digits 2–5 hold extra minutes, added to both the duration and the end time. For example,
        ' 001E adds 30.
        Dim tmp As UShort = ConvertHexToUShort(data.Substring(2, 4))
        pDuration += tmp
        pEndDateTime = pEndDateTime.AddMinutes(tmp)
        ' The flag byte at digits 14–15 holds five bits. A value of 0x0D sets automatic break,
        ' daylight-saving support and the start flag, and clears seat contact and the end flag.
        pAutoBreak = Convert.ToBoolean(ConvertHexToByte(data.Substring(14, 2)) And 1)
        pSeatContactStatus = Convert.ToBoolean(ConvertHexToByte(data.Substring(14, 2)) And 2)
        pSupportWinterSummer = Convert.ToBoolean(ConvertHexToByte(data.Substring(14, 2)) And 4)
        pWinterSummerTimeStart = Convert.ToBoolean(ConvertHexToByte(data.Substring(14, 2)) And 8)
        pWinterSummerTimeEnd = Convert.ToBoolean(ConvertHexToByte(data.Substring(14, 2)) And 16)
        Return True
    End Function

    ''' <summary>
    ''' Returns False without changes on a wrong tag ("y", any case) or checksum. Its flag byte
    ''' overwrites the same daylight-saving fields that addExtraDuration sets.
    ''' </summary>
    Friend Function addPayedFare(ByVal data As String) As Boolean
        If convertHexToString(data.Substring(0, 2)) <> "y" Then Return False
        If ConvertHexToByte(data.Substring(16, 2)) <> (Checksum_HEX(data.Substring(0, 16)) And &HFF) Then Return False
        ' A flag byte of 0xE1 marks the fare paid, leaves the trip not flat, and sets the end,
        ' start and support flags. With start equal to end, END_DATE_TIME is then unchanged.
        pPayedFareFlag = Convert.ToBoolean(ConvertHexToByte(data.Substring(2, 2)) And 1)
        pTripFlat = Convert.ToBoolean(ConvertHexToByte(data.Substring(2, 2)) And 2)
        pWinterSummerTimeEnd = Convert.ToBoolean(ConvertHexToByte(data.Substring(2, 2)) And 32)
        pWinterSummerTimeStart = Convert.ToBoolean(ConvertHexToByte(data.Substring(2, 2)) And 64)
        pSupportWinterSummer = Convert.ToBoolean(ConvertHexToByte(data.Substring(2, 2)) And 128)
        ' Bit offset 16 is hex digit 4, so the 24-bit amount spans digits 4–9.
        pPayedFareAmount = getBits(data, 16, 24)
        Return True
    End Function

    ''' <summary>
    ''' Expects 16 entries of 10 digits from digit 2, then a start-tariff byte, three fee bytes and
    ''' four reserved bytes: 178 digits before the checksum. A shorter record makes Substring throw
    ''' out of this method.
    ''' </summary>
    Friend Function addExtraTEInfo(ByVal data As String) As Boolean
        If convertHexToString(data.Substring(0, 2)) <> "h" Then Return False
        If ConvertHexToByte(data.Substring(data.Length - 2, 2)) <> (Checksum_HEX(data.Substring(0, data.Length - 2)) And &HFF) Then Return False
        Dim offset As Integer = 2
        ' Each entry takes a mask byte, a 2-byte time value and a 2-byte distance value. Entry 0
        ' spans digits 2–11 and entry 15 spans digits 152–161.
        For i As Integer = 0 To 15
            pMask(i) = ConvertHexToByte(data.Substring(offset, 2))
            offset += 2
            pTimeValue(i) = ConvertHexToUShort(data.Substring(offset, 4))
            offset += 4
            pDistanceValue(i) = ConvertHexToUShort(data.Substring(offset, 4))
            offset += 4
        Next
        pStartTariff = ConvertHexToByte(data.Substring(offset, 2))
        offset += 2
        For i As Integer = 0 To pInitialFee.Length - 1
            pInitialFee(i) = ConvertHexToByte(data.Substring(offset, 2))
            offset += 2
        Next
        For i As Integer = 0 To Reserved2.Length - 1
            Reserved2(i) = ConvertHexToByte(data.Substring(offset, 2))
            offset += 2
        Next
        Return True

    End Function

    ''' <summary>
    ''' Builds a human-readable dump of every exposed value, with money scaled by DECIMALS. It reads
    ''' only properties, so it has no effect on the trip.
    ''' </summary>
    Public Overrides Function ToString() As String Implements _ComTrip.ToString
        Dim strTrip As StringBuilder = New StringBuilder
        strTrip.Append("**************************************************************")
        strTrip.Append(Environment.NewLine)
        strTrip.Append("".PadRight(25) + DATA_TYPE + Environment.NewLine)
        ' The automatic flag comes only from addExtraDuration. A break without that record
        ' therefore prints as manual.
        If DATA_TYPE = "Break" And AUTOMATIC_BREAK Then
            strTrip.Append("".PadRight(20) + "(AUTOMATIC BREAK)" + Environment.NewLine)
        ElseIf DATA_TYPE = "Break" And Not AUTOMATIC_BREAK Then
            strTrip.Append("".PadRight(20) + "(MANUAL BREAK)" + Environment.NewLine)
        End If
        strTrip.Append("**************************************************************")
        strTrip.Append(Environment.NewLine)
        strTrip.Append("DECIMALS: ".PadRight(11) + CStr(DECIMALS) + Environment.NewLine)
        strTrip.Append("isValid: ".PadRight(11) + CStr(isValid()) + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        strTrip.Append("TAXI_SERIAL: ".PadRight(16) + TAXI_SERIAL + Environment.NewLine)
        strTrip.Append("CAR_ID: ".PadRight(16) + CAR_ID + Environment.NewLine)
        strTrip.Append("DRIVER_ID: ".PadRight(16) + DRIVER_ID + Environment.NewLine)
        strTrip.Append("SHIFT_SERIAL: ".PadRight(16) + SHIFT_SERIAL + Environment.NewLine)
        strTrip.Append("SHIFT_SEQUENCE: ".PadRight(16) + CStr(SHIFT_SEQUENCE) + Environment.NewLine)
        strTrip.Append("TRIP_SERIAL: ".PadRight(16) + CStr(TRIP_SERIAL) + Environment.NewLine)
        strTrip.Append("TRIP_RECEIPT: ".PadRight(16) + CStr(TRIP_RECEIPT_NUMBER) + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        strTrip.Append("FIRMWARE_CRC: ".PadRight(14) + FIRMWARE_CRC + Environment.NewLine)
        strTrip.Append("TARIFF_CRC: ".PadRight(14) + CStr(TARIFF_CRC) + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        strTrip.Append("TOTAL_DISTANCE: ".PadRight(22) + CStr(TOTAL_DISTANCE) + Environment.NewLine)
        strTrip.Append("TOTAL_DISTANCE_HIRED: ".PadRight(22) + CStr(TOTAL_DISTANCE_HIRED) + Environment.NewLine)
        strTrip.Append("TOTAL_FARE: ".PadRight(22) + CStr(TOTAL_FARE) + Environment.NewLine)
        strTrip.Append("TOTAL_SUPPLEMENTS: ".PadRight(22) + CStr(TOTAL_SUPPLEMENTS) + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        ' The end time shown is END_DATE_TIME, so it already includes any daylight-saving shift.
        strTrip.Append("START_DATE_TIME: ".PadRight(17) + START_DATE_TIME.ToString("dd/MM/yyyy HH:mm:ss") + Environment.NewLine)
        strTrip.Append("END_DATE_TIME: ".PadRight(17) + END_DATE_TIME.ToString("dd/MM/yyyy HH:mm:ss") + Environment.NewLine)
        strTrip.Append("DURATION: ".PadRight(17) + CStr(DURATION) + Environment.NewLine)
        strTrip.Append("SUPPORT_WINTER_SUMMER_TIME: ".PadRight(17) + CStr(SUPPORT_WINTER_SUMMER_TIME) + Environment.NewLine)
        strTrip.Append("WINTER_SUMMER_TIME_START: ".PadRight(17) + CStr(WINTER_SUMMER_TIME_START) + Environment.NewLine)
        strTrip.Append("WINTER_SUMMER_TIME_END: ".PadRight(17) + CStr(WINTER_SUMMER_TIME_END) + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        strTrip.Append("VAT: ".PadRight(18) + CStr(VAT) + Environment.NewLine)
        strTrip.Append("TOTAL_VAT_AMOUNT: ".PadRight(18) + CStr(TOTAL_VAT_AMOUNT) + Environment.NewLine)
        strTrip.Append("EXTRA_VAT: ".PadRight(18) + CStr(EXTRA_VAT) + Environment.NewLine)
        ' Only entries 0–5 are printed, although the hex VAT record can fill all ten.
        strTrip.Append("VAT_ANALYSIS(0): ".PadRight(18) + CStr(VAT_ANALYSIS(0)) + Environment.NewLine)
        strTrip.Append("VAT_ANALYSIS(1): ".PadRight(18) + CStr(VAT_ANALYSIS(1)) + Environment.NewLine)
        strTrip.Append("VAT_ANALYSIS(2): ".PadRight(18) + CStr(VAT_ANALYSIS(2)) + Environment.NewLine)
        strTrip.Append("VAT_ANALYSIS(3): ".PadRight(18) + CStr(VAT_ANALYSIS(3)) + Environment.NewLine)
        strTrip.Append("VAT_ANALYSIS(4): ".PadRight(18) + CStr(VAT_ANALYSIS(4)) + Environment.NewLine)
        strTrip.Append("VAT_ANALYSIS(5): ".PadRight(18) + CStr(VAT_ANALYSIS(5)) + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        strTrip.Append("SEAT_CONTACT: ".PadRight(28) + CStr(SEAT_CONTACT) + Environment.NewLine)
        strTrip.Append("RECEIPT: ".PadRight(28) + CStr(RECEIPT) + Environment.NewLine)
        strTrip.Append("CREDIT: ".PadRight(28) + CStr(CREDIT) + Environment.NewLine)
        strTrip.Append("CREDIT_ENABLED: ".PadRight(28) + CStr(CREDIT_ENABLED) + Environment.NewLine)
        strTrip.Append("CREDIT_CARD_ORGANIZATION: ".PadRight(28) + CStr(CREDIT_CARD_ORGANIZATION) + Environment.NewLine)
        strTrip.Append("CREDIT_CARD_RECEIPT_NUMBER: ".PadRight(28) + CStr(CREDIT_CARD_RECEIPT_NUMBER) + Environment.NewLine)
        strTrip.Append("CREDIT_CARD_NUMBER: ".PadRight(28) + CREDIT_CARD_NUMBER + Environment.NewLine)
        strTrip.Append("CREDIT_CARD_EXPIRATION: ".PadRight(28) + CREDIT_CARD_EXPIRATION + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        strTrip.Append("TRIP_CANCELED: ".PadRight(21) + CStr(TRIP_CANCELED) + Environment.NewLine)
        strTrip.Append("CUSTOMER_ID_ENTERED: ".PadRight(21) + CStr(CUSTOMER_ID_ENTERED) + Environment.NewLine)
        strTrip.Append("CUSTOMER_ID: ".PadRight(21) + CUSTOMER_ID + Environment.NewLine)
        strTrip.Append("TIP_ENTERED: ".PadRight(21) + CStr(TIP_ENTERED) + Environment.NewLine)
        strTrip.Append("TIP: ".PadRight(21) + CStr(TIP) + Environment.NewLine)
        strTrip.Append("MAX_SPEED: ".PadRight(21) + CStr(MAX_SPEED) + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        strTrip.Append("PAYED_FARE: ".PadRight(21) + CStr(PAYED_FARE) + Environment.NewLine)
        strTrip.Append("PAYED_FARE_AMOUNT: ".PadRight(21) + CStr(PAYED_FARE_AMOUNT) + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        strTrip.Append("GPS_START_POSITION: ".PadRight(20) + GPS_START_POSITION + Environment.NewLine)
        strTrip.Append("GPS_END_POSITION: ".PadRight(20) + GPS_END_POSITION + Environment.NewLine)
        strTrip.Append("GPS_DATA_PROTOCOL: ".PadRight(20) + GPS_DATA_PROTOCOL + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        strTrip.Append("POWER_FAILURE: ".PadRight(15) + POWER_FAILURE + Environment.NewLine)
        strTrip.Append("TAXI_OCCUPIED: ".PadRight(15) + CStr(TAXI_OCCUPIED) + Environment.NewLine)
        strTrip.Append("TRIP_FLAT: ".PadRight(15) + CStr(TRIP_FLAT) + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_001: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_001) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_002: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_002) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_003: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_003) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_004: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_004) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_005: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_005) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_006: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_006) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_007: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_007) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_008: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_008) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_009: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_009) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_010: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_010) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_011: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_011) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_012: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_012) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_013: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_013) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_014: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_014) + Environment.NewLine)
        strTrip.Append("DISTANCE_TRAVELLED_WITH_TARIFF_015: ".PadRight(36) + CStr(DISTANCE_TRAVELLED_WITH_TARIFF_015) + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        For i As Integer = 0 To TARIFF_MASKS.Length - 1
            ' The mask byte is shown as its character through Chr, and the time and distance
            ' values are scaled by DECIMALS to two places.
            strTrip.Append("TARIFF " + CStr(i + 1) + " MASK: ".PadRight(36) + CStr(Chr(TARIFF_MASKS(i))) + Environment.NewLine)
            strTrip.Append("TARIFF " + CStr(i + 1) + " TIME VALUE: ".PadRight(36) + CDbl(TARIFF_TIME_VALUE(i) / (10 ^ DECIMALS)).ToString("0.00") + Environment.NewLine)
            strTrip.Append("TARIFF " + CStr(i + 1) + " DISTANCE VALUE: ".PadRight(36) + CDbl(TARIFF_DISTANCE_VALUE(i) / (10 ^ DECIMALS)).ToString("0.00") + Environment.NewLine)
        Next
        strTrip.Append("STARTING TARIFF: ".PadRight(36) + CStr(Chr(STARTING_TARIFF)) + Environment.NewLine)
        ' A raw fee of 500 with DECIMALS 2 prints as "5.00".
        strTrip.Append("INITIAL FEE: ".PadRight(36) + CDbl(INITIAL_FEE / (10 ^ DECIMALS)).ToString("0.00") + Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        strTrip.Append("--------------------------------------------------------------")
        strTrip.Append(Environment.NewLine)
        strTrip.Append(Environment.NewLine)
        Return strTrip.ToString
    End Function

    ''' <summary>
    ''' Emits 14 semicolon-terminated fields followed by a signature over them. TAXI_SERIAL, CAR_ID
    ''' and DRIVER_ID are Nothing until addShiftStartData runs, so calling this earlier throws on
    ''' Replace.
    ''' </summary>
    Public Function GoBD_CSV() As String
        Dim MilavioGoBD As New StringBuilder
        MilavioGoBD.Append(Me.TAXI_SERIAL.Replace(Chr(0), "") + ";")
        MilavioGoBD.Append(Me.CAR_ID.Replace(Chr(0), "") + ";")
        MilavioGoBD.Append(Me.DRIVER_ID.Replace(Chr(0), "") + ";")
        MilavioGoBD.Append(Me.DATA_TYPE + ";")
        MilavioGoBD.Append(Me.SHIFT_SERIAL + ";")
        MilavioGoBD.Append(Me.TRIP_SERIAL & ";")
        MilavioGoBD.Append(Me.SHIFT_SEQUENCE & ";")
        MilavioGoBD.Append(Me.START_DATE_TIME.ToString("yyyyMMddHHmm") + ";")
        MilavioGoBD.Append(Me.END_DATE_TIME.ToString("yyyyMMddHHmm") + ";")
        MilavioGoBD.Append(Me.TOTAL_DISTANCE & ";")
        ' Undoes the read-time scaling so the fare appears in raw units: 12.5 × 10^2 gives 1250.
        ' The supplements on the next line stay scaled, for example 1.5.
        MilavioGoBD.Append(CInt(Me.TOTAL_FARE * 10 ^ Me.DECIMALS) & ";")
        MilavioGoBD.Append(Me.TOTAL_SUPPLEMENTS & ";")
        ' The rate becomes an integer in hundredths: 19 gives 1900, and an extra-VAT trip gives 0.
        MilavioGoBD.Append(CInt(Me.VAT * 100).ToString + ";")
        MilavioGoBD.Append(Me.DECIMALS.ToString + ";")

        ' The signature covers every field including the final semicolon. Appending anything
        ' before this call changes it.
        MilavioGoBD.Append(CalculateSignature(MilavioGoBD))

        Return MilavioGoBD.ToString
    End Function

    Private Function CalculateSignature(ByVal csv As StringBuilder) As String
        ' The prefix "MilavioGoBD;" is part of the signed text but not of the output, so it must
        ' be prepended again when recomputing the signature. The text goes through
        ' convertStingToHex before SHA.
        Return SHA(convertStingToHex("MilavioGoBD;" + csv.ToString))
    End Function


End Class
