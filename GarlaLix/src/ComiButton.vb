Option Compare Text

Imports System.Text
Imports System.Runtime.InteropServices

<Serializable()> _
<Guid("c5feab81-7f4c-2126-a6e0-7009eaa06c13")> _
<ClassInterface(ClassInterfaceType.None)> _
<ProgId("GarlaLix.ComiButton")> _
Public Class ComiButton
    Implements _ComiButton

#Region "Variables"

    'variables
    Private p_Id As String
    Private p_Model As String
    Private p_Description As String
    Private p_PageSize As Byte
    Private p_TotalLength As UInt16
    Private p_FirstDataAddress As UInt16
    Private p_IsValid As Boolean
    Private p_SkippedPages As Boolean
    Private p_RawData As String

    Private p_DriversKey As Boolean
    Private p_COM_Port As String
    Private p_AdapterName As String

    'parameters stored on key
    Private pMilavio(2) As Byte    'MILAVIO = 53h 45h 4Dh
    Private pCompany As String = "" '10 Bytes (SBCS Codepage 437, left justified and padded with spaces)
    Private pDriver As String = ""  '6 Bytes Driver ID (Name)(SBCS Codepage 437, left justified and padded with spaces) +"*"
    Private pReserved_1(4) As String    '10 Bytes (00 filled)
    Private pSize As UInt16         'next free address on the key 
    Private pNextWriteAddress As UInt16         'next free address on the key 
    Private pDeviceOfLastErase As String = ""   '6 Bytes
    Private pDateOfLastErase As Date    '6 Bytes
    Private pEncrypted As String        '4 Bytes length of encryption + 4 bytes CRC16
    Private pConfigurationFlags As Byte '1 Byte (logical "0" enables feature, logical "1" disables it
    Private pCompanyID As String = ""   '6 Bytes
    Private pReserved_2(6) As Byte      '7 Bytes (not used. So far)
    Private pStartingAddress As UInt16  '2 Bytes
    Private pVersion As UInt16          '2 Bytes
    Private pChecksum As UInt16         '2 Bytes
    Private pFullName As String = ""    'In a bigger Memory, the FullName can be added

    Private pGoBD_Errors As New List(Of String)

    'read variabels
    Private pPosition As Integer
    Private pData As String
    Private pCurrentShift As ComShift

    'iButton Read/Write
    Private owd_enum As java.util.Enumeration
    Private owd As com.dalsemi.onewire.container.OneWireContainer
    Private adapter As com.dalsemi.onewire.adapter.DSPortAdapter
    Private mb As Object
    Private mb_enum As java.util.Enumeration
    Private connected As Boolean

#End Region

#Region "Properties"

    Public Sub setID(ByVal id As String) Implements _ComiButton.setID
        p_Id = id.Substring(2, 12)
        setProperties(id.Substring(id.Length - 2, 2))
    End Sub

    ReadOnly Property ID() As String Implements _ComiButton.ID
        Get
            Return p_Id
        End Get
    End Property

    ReadOnly Property MODEL() As String Implements _ComiButton.MODEL
        Get
            Return p_Model
        End Get
    End Property

    ReadOnly Property SIZE() As Integer Implements _ComiButton.SIZE
        Get
            Return pSize
        End Get
    End Property

    ReadOnly Property DESCRIPTION() As String Implements _ComiButton.DESCRIPTION
        Get
            Return p_Description
        End Get
    End Property

    Property DRIVER_ID() As String
        Get
            Return pDriver.Replace(Chr(0), "") 'the driver id can be of any length
        End Get
        Protected Friend Set(ByVal value As String)
            pDriver = value.PadRight(10, Chr(0)) & Chr(0)
        End Set
    End Property

    Property COMPANY() As String
        Get
            If pCompany Is Nothing Then
                Return ""
            Else
                Return pCompany.Replace(Chr(0), "")
            End If
        End Get
        Protected Friend Set(ByVal value As String)
            If value.Length > 10 Then value = value.Substring(0, 10)
            pCompany = value.PadRight(10, Chr(0)) & Chr(0)
        End Set
    End Property

    Property COMPANY_ID() As String
        Get
            Return pCompanyID.Replace(Chr(0), "")
        End Get
        Protected Friend Set(ByVal value As String)
            If value.Length > 6 Then value = value.Substring(0, 6)
            pCompanyID = value.PadRight(6, Chr(0))
        End Set
    End Property

    Public Property CAN_CLOSE_PREVIOUS_SHIFT() As Boolean
        Get
            Return Convert.ToBoolean(pConfigurationFlags And 1)
        End Get
        Protected Friend Set(ByVal value As Boolean)
            pConfigurationFlags = (pConfigurationFlags And System.Convert.ToByte(254)) Or ((Convert.ToInt16(value) And 1))
        End Set
    End Property

    Public Property OWNER_KEY() As Boolean
        Get
            Return System.Convert.ToBoolean((CInt(pConfigurationFlags) And 2) / 2)
        End Get
        Protected Friend Set(ByVal value As Boolean)
            pConfigurationFlags = (pConfigurationFlags And 253) Or ((Convert.ToInt16(value) And 1) << 1)
        End Set
    End Property

    ReadOnly Property NEXT_WRITE_ADDRESS() As Integer Implements _ComiButton.NEXT_WRITE_ADDRESS
        Get
            Return pNextWriteAddress
        End Get
    End Property

    ReadOnly Property DEVICE_OF_LAST_ERASE() As String Implements _ComiButton.DEVICE_OF_LAST_ERASE
        Get
            Return pDeviceOfLastErase
        End Get
    End Property

    ReadOnly Property DATE_OF_LAST_ERASE() As Date Implements _ComiButton.DATE_OF_LAST_ERASE
        Get
            Return pDateOfLastErase
        End Get
    End Property

    ReadOnly Property FORMAT_VERSION() As String Implements _ComiButton.FORMAT_VERSION
        Get
            If pVersion < 1000 Then
                Return (pVersion \ 100) & "." & pVersion Mod 100
            Else
                Return pVersion \ 10000 & "." & (pVersion Mod 10000) \ 1000 & "." & (pVersion Mod 1000) \ 100 & "." & pVersion Mod 100
            End If
        End Get
    End Property

    Public Property COLLECT_DATA() As Boolean
        Get
            Return Not Convert.ToBoolean((CInt(pConfigurationFlags) And 4) / 4)
        End Get
        Protected Friend Set(ByVal value As Boolean)
            pConfigurationFlags = (pConfigurationFlags And 251) Or ((Convert.ToInt16(Not value) And 1) << 2)
        End Set
    End Property

    Public Property IGNORE_OWNER_CODE() As Boolean
        Get
            Return Convert.ToBoolean((CInt(pConfigurationFlags) And 16) / 16)
        End Get
        Protected Friend Set(ByVal value As Boolean)
            pConfigurationFlags = (pConfigurationFlags And 239) Or ((Convert.ToInt16(value) And 1) << 4)
        End Set
    End Property

    Public Property AUTO_ERASE_KEY() As Boolean
        Get
            Return Convert.ToBoolean((CInt(pConfigurationFlags) And 32) / 32)
        End Get
        Protected Friend Set(ByVal value As Boolean)
            pConfigurationFlags = (pConfigurationFlags And 223) Or ((Convert.ToInt16(value) And 1) << 5)
        End Set
    End Property

    Function isValid() As Boolean Implements _ComiButton.isValid
        Return p_IsValid
    End Function

    Function pagesSkipped() As Boolean Implements _ComiButton.pagesSkipped
        Return p_SkippedPages
    End Function

    Property FULL_NAME() As String
        Get
            Return pFullName.Replace(Chr(0), "")
        End Get
        Protected Friend Set(ByVal value As String)
            If value.Length > 50 Then value = value.Substring(0, 50)
            pFullName = value.PadRight(50, Chr(0)) & Chr(0)
        End Set
    End Property

    ReadOnly Property GoBD_Errors() As String() Implements _ComiButton.GoBD_Errors
        Get
            Return pGoBD_Errors.ToArray()
        End Get
    End Property

#End Region

#Region "private methods"

    'SET DEVICE PROPERTIES
    Private Sub setProperties(ByVal id As String)
        If id = "23" Then
            'get DS1973 properties
            p_Model = "DS1973"
            p_TotalLength = 512
            p_PageSize = 32
            p_FirstDataAddress = 64
            pSize = p_TotalLength
            p_Description = "4kb EEPROM iButton"
        ElseIf id = "37" Then
            'get DS1977 properties
            p_Model = "DS1977"
            p_TotalLength = 32704
            p_PageSize = 64
            p_FirstDataAddress = 64
            pSize = p_TotalLength
            p_Description = "32kB EEPROM iButton"
        ElseIf id = "0C" Then
            'get DS1996L properties
            p_Model = "DS1996L"
            p_TotalLength = 8192    '64kb
            p_PageSize = 32
            p_FirstDataAddress = 64
            pSize = p_TotalLength
            p_Description = "64kb NV RAM"
        Else
            'no iButton selected or not supported
            p_Model = cNONE
            p_TotalLength = 0
            p_PageSize = 0
            p_FirstDataAddress = 0
            pSize = p_TotalLength
            p_Description = "No iButton Selected or not supported!!!"
        End If
    End Sub

    'Read the whole memory
    Friend Function read() As String
        Return read(0, p_TotalLength)
    End Function

    Protected Friend Function read(ByVal page As Integer) As String
        Return read(page * p_PageSize, p_PageSize)
    End Function

    'read memory block
    Protected Friend Function read(ByVal start As Integer, ByVal length As Integer) As String
        Dim RetValue As String = ""
        Dim data() As SByte

        If p_Id = "" Then    'iButton ID not known
            Return cID_ERROR
        Else
            'iButton ID known
            Try
                owd = New com.dalsemi.onewire.container.OneWireContainer
                Dim deviceEnum As java.util.Enumeration = adapter.getAllDeviceContainers 'Gives an enumeration of all "OneWireContainer"-class devices currently on the 1-Wire Network. Devices are returned in "container" form...
                While deviceEnum.hasMoreElements                  'Get next device
                    owd = deviceEnum.nextElement()
                    If adapter.canOverdrive And owd.getMaxSpeed = 2 Then
                        'The iButtons can only handle Standard (1) or Overdrive (2) Max, therefore the Hyper (3) Speed has to be reduce.
                        owd.setSpeed(owd.getMaxSpeed, True)
                    Else
                        'set to normal speed
                        adapter.setSpeed(0)
                    End If
                    If (owd.getAddressAsString.Substring(2, 12) = p_Id) Or (owd.getAddressAsString = p_Id) Then

                        mb_enum = owd.getMemoryBanks
                        mb = mb_enum.nextElement()

                        'read driver parameters
                        mb = mb_enum.nextElement()

                        'read data
                        ReDim data(length - 1)
                        mb.read(start, False, data, 0, length)

                        RetValue = com.dalsemi.onewire.utils.Convert.toHexString(data)

                        owd = Nothing
                        mb = Nothing

                        Exit While
                    End If
                End While
            Catch ex As Exception
                'an error occured while reading the data
                Return cEXCEPTION_ERROR
            End Try
        End If

        Return RetValue
    End Function

    'CLEAR SECTOR
    '0 = OK
    '1 = no iButton selected
    '4 = error while clearing
    Protected Friend Function clear() As Byte
        Return clear(0, p_TotalLength)
    End Function

    Protected Friend Function clear(ByVal page As Integer) As Byte
        Return clear(page * p_PageSize, p_PageSize)
    End Function

    Protected Friend Function clear(ByVal start As Integer, ByVal length As Integer) As Byte
        Dim data() As SByte

        If p_Id = "" Then    'iButton ID not known
            Return cID_ERROR
        Else
            'iButton ID known
            Try
                owd_enum = adapter.getAllDeviceContainers 'Gives an enumeration of all "OneWireContainer"-class devices currently on the 1-Wire Network. Devices are returned in "container" form...
                While owd_enum.hasMoreElements                  'Get next device
                    owd = owd_enum.nextElement()
                    If adapter.canOverdrive And owd.getMaxSpeed = 2 Then
                        'The iButtons can only handle Standard (1) or Overdrive (2) Max, therefore the Hyper (3) Speed has to be reduce.
                        owd.setSpeed(owd.getMaxSpeed, True)
                    Else
                        'set to normal speed
                        adapter.setSpeed(0)
                    End If
                    If (owd.getAddressAsString.Substring(2, 12) = p_Id) Or (owd.getAddressAsString = p_Id) Then
                        mb_enum = owd.getMemoryBanks
                        While mb_enum.hasMoreElements

                            'read parameters
                            mb = mb_enum.nextElement()

                            If (mb.getBankDescription = "Main Memory") Or (mb.getBankDescription = "Data Memory") Or (mb.getBankDescription = "Main memory") Then
                                'erase data
                                ReDim data(length - 1)                      'initialisieren
                                For i As Integer = 0 To length - 1 Step 1   'Schleife die das Array ausfüllt...
                                    data(i) = -1                            'Byteposition(FF) in Array übertragen...
                                Next i                                      'Positions- Variable um 1 erhöhen

                                If (mb.needsProgramPulse) And adapter.canProgram = False Then
                                    'Program Pulse Required but Not Available, Do Nothing
                                Else
                                    mb.write(start, data, 0, length)        'ausgeben...                        
                                End If
                            End If
                        End While
                    End If
                End While
            Catch ex As Exception
                'an error occured while clearing the data
                Return cCLEAR_ERROR
            End Try
        End If
        Return cOK
    End Function

    'WRITE DATA
    ' 0 = OK
    ' 1 = no iButton selected
    ' 3 = write error 

    Protected Friend Function write(ByVal start As Integer, ByVal data() As SByte) As Byte
        If p_Id = "" Then    'iButton ID not known
            Return cID_ERROR
        Else
            'iButton ID known
            Try
                owd_enum = adapter.getAllDeviceContainers 'Gives an enumeration of all "OneWireContainer"-class devices currently on the 1-Wire Network. Devices are returned in "container" form...
                While owd_enum.hasMoreElements                  'Get next device
                    owd = owd_enum.nextElement()

                    If adapter.canOverdrive And owd.getMaxSpeed = 2 Then
                        'The iButtons can only handle Standard (1) or Overdrive (2) Max, therefore the Hyper (3) Speed has to be reduce.
                        owd.setSpeed(owd.getMaxSpeed, True)
                    Else
                        'set to normal speed
                        adapter.setSpeed(0)
                    End If
                    If (owd.getAddressAsString.Substring(2, 12) = p_Id) Or (owd.getAddressAsString = p_Id) Then

                        mb_enum = owd.getMemoryBanks

                        'Iteratie over availible memory banks
                        While mb_enum.hasMoreElements

                            'read parameters
                            mb = mb_enum.nextElement()

                            If (mb.getBankDescription = "Main Memory") Or (mb.getBankDescription = "Data Memory") Or (mb.getBankDescription = "Main memory") Then

                                'write data
                                If (mb.needsProgramPulse) And adapter.canProgram() = False Then
                                    'Program Pulse Required but Not Available, Do Nothing
                                Else
                                    mb.write(start, data, 0, data.Length)        'ausgeben...

                                End If
                            End If
                        End While
                    End If
                End While
            Catch ex As Exception
                'an error occured while writing the data
                Return cWRITE_ERROR
            End Try
        End If

        Return cOK
    End Function

    Friend Function write(ByVal start As Integer, ByVal data As String) As Byte
        Dim data1(0) As SByte
        ReDim data1((data.Length / 2) - 1)

        For i As Double = 0 To (data.Length / 2) - 1
            If tools.ConvertHexToByte(data.Substring(i * 2, 2)) > 127 Then
                data1(i) = Convert.ToSByte(tools.ConvertHexToByte(data.Substring(i * 2, 2)) - 256)
            Else
                data1(i) = Convert.ToSByte(tools.ConvertHexToByte(data.Substring(i * 2, 2)))
            End If
        Next

        Return write(start, data1)
    End Function

    Protected Friend Function write(ByVal start As Integer, ByVal data As Byte) As Byte
        Dim data1(0) As SByte

        If data > 127 Then
            data1(0) = Convert.ToSByte(data - 256)
        Else
            data1(0) = Convert.ToSByte(data)
        End If
        Return write(start, data1)
    End Function

    Protected Friend Function write(ByVal start As Integer, ByVal data As UInt16) As Byte
        Dim data1(1) As SByte
        '0-65536
        data1(0) = CSByte((((data And &HFF00) / 256) And 255) - 256 * ((((data And &HFF00) / 256) And 255) \ 128))
        '0-255
        data1(1) = CSByte((data And &HFF) - 256 * ((data And &HFF) \ 128))

        Return write(start, data1)
    End Function

    Protected Friend Function write(ByVal start As Integer, ByVal data As UInt32) As Byte
        Dim data1(3) As SByte
        '0-16777216
        data1(0) = CSByte((((data And &HFF000000) / 16777216) And 255) - 256 * ((((data And &HFF000000) / 16777216) And 255) \ 128))
        '0-65536
        data1(1) = CSByte((((data And &HFF0000) / 65536) And 255) - 256 * ((((data And &HFF0000) / 65536) And 255) \ 128))
        data1(2) = CSByte((((data And &HFF00) / 256) And 255) - 256 * ((((data And &HFF00) / 256) And 255) \ 128))
        '0-255
        data1(3) = CSByte((data And &HFF) - 256 * ((data And &HFF) \ 128))

        Return write(start, data1)
    End Function

#End Region

#Region "Functions"

    Public Function ClearAllData() As Byte Implements _ComiButton.ClearAllData
        If isAdaptorConnected() = False Then
            Return cDISCONNECTED
        End If

        Dim RetVal As Byte = 0

        Try
            '*** ClearAllData ***

            'Set The Next To Write Pointer To The Beginning Of The Memory On The iButton
            For i As Integer = 0 To 2
                RetVal = clear(p_FirstDataAddress, pSize)
                If RetVal = 0 Then Exit For
            Next
            If RetVal <> 0 Then Return cCLEAR_ERROR

            If RetVal = 0 Then

                pNextWriteAddress = p_FirstDataAddress
                pDateOfLastErase = Date.Now
                owd_enum = adapter.getAllDeviceContainers 'Gives an enumeration of all "OneWireContainer"-class devices currently on the 1-Wire Network. Devices are returned in "container" form...
                pDeviceOfLastErase = ""

                While owd_enum.hasMoreElements                  'Get next device
                    owd = owd_enum.nextElement()
                    If (owd.getAddressAsString.Substring(14, 2) = "23") Or (owd.getAddressAsString.Substring(14, 2) = "37") Or (owd.getAddressAsString.Substring(14, 2) = "0C") Then
                        'skip (previous) key...

                    Else
                        pDeviceOfLastErase = owd.getAddressAsString.Substring(2, 12)

                    End If
                End While
                If pDeviceOfLastErase = "" Then pDeviceOfLastErase = "000000000000"

                RetVal = WriteParameters()

            End If
        Catch ex As Exception
            'an error occured while clearing the key
            RetVal = cEXCEPTION_ERROR
        End Try

        Return RetVal
    End Function

    'Reset NextWriteAddress to Memory Beginning...
    Public Function ClearToNextAddress() As Byte Implements _ComiButton.ClearToNextAddress
        If isAdaptorConnected() = False Then
            Return cDISCONNECTED
        End If

        Dim RetVal As Byte = 0
        'the used area ends where the next write would have gone
        Dim usedEnd As UInt16 = pNextWriteAddress

        '*** ClearToNextAddress ***
        Try
            'Set The Next To Write Pointer To The Beginning Of The Memory On The iButton
            For j As Integer = 0 To 2

                pNextWriteAddress = p_FirstDataAddress
                pDateOfLastErase = Date.Now
                owd_enum = adapter.getAllDeviceContainers 'Gives an enumeration of all "OneWireContainer"-class devices currently on the 1-Wire Network. Devices are returned in "container" form...
                pDeviceOfLastErase = ""

                While owd_enum.hasMoreElements                  'Get next device
                    owd = owd_enum.nextElement()
                    If (owd.getAddressAsString.Substring(14, 2) = "23") Or (owd.getAddressAsString.Substring(14, 2) = "37") Or (owd.getAddressAsString.Substring(14, 2) = "0C") Then
                        'skip (previous) key...

                    Else
                        pDeviceOfLastErase = owd.getAddressAsString.Substring(2, 12)

                    End If
                End While
                If pDeviceOfLastErase = "" Then pDeviceOfLastErase = "000000000000"

                RetVal = WriteParameters()

                If RetVal = 0 Then
                    Exit For
                End If

            Next
            If RetVal <> 0 Then Return cCLEAR_ERROR

            If RetVal = 0 Then

                For j As Integer = 0 To 2
                    RetVal = clear(p_FirstDataAddress, usedEnd - p_FirstDataAddress)
                    If RetVal = 0 Then Exit For
                Next
                If RetVal <> 0 Then Return cCLEAR_ERROR
            End If

        Catch ex As Exception
            'an error occured while clearing the key
            RetVal = cEXCEPTION_ERROR
        End Try

        Return RetVal
    End Function

    'If there is no card entered the empty form will be taken to overwrite a given Key...
    Public Function FormatKey() As Byte Implements _ComiButton.FormatKey
        If isAdaptorConnected() = False Then
            Return cDISCONNECTED
        End If

        Return FormatKey("", "", "", 0, "")
    End Function
    'FORMAT KEY
    '0 = OK
    Public Function FormatKey(ByVal companyId As String, ByVal company As String, ByVal driverId As String, ByVal configuration As Byte, ByVal fullname As String) As Byte Implements _ComiButton.FormatKey
        Return FormatKeyFunction(companyId, company, driverId, configuration, fullname, False)
    End Function

    'FORMAT KEY
    '0 = OK
    Public Function QuickFormatKey(ByVal companyId As String, ByVal company As String, ByVal driverId As String, ByVal configuration As Byte, ByVal fullname As String) As Byte Implements _ComiButton.QuickFormatKey
        Return FormatKeyFunction(companyId, company, driverId, configuration, fullname, True)
    End Function

    'FORMAT KEY
    '0 = OK
    Friend Function FormatKeyFunction(ByVal companyId As String, ByVal company As String, ByVal driverId As String, ByVal configuration As Byte, ByVal fullname As String, ByVal quick As Boolean) As Byte
        Dim RetVal As Byte = 0

        'Check if adapter is open and iButton selected
        If isAdaptorConnected() = False Then
            Return cDISCONNECTED
        End If
        '*** FormatKey ***

        'Starting Address
        If (configuration And 8) = 8 Then
            p_FirstDataAddress = 192
            pFullName = fullname
        Else
            p_FirstDataAddress = 64
        End If


        'HEADER BEGIN
        'COMPANY ID (6 Bytes)
        If companyId.Length > 6 Then
            pCompanyID = companyId.Substring(0, 6)
        Else
            pCompanyID = companyId.PadLeft(6, Chr(0))
        End If

        'MILAVIO identifier (3 Bytes)
        pMilavio(0) = &H53 'S =  0x53
        pMilavio(1) = &H45 'E =  0x45
        pMilavio(2) = &H4D 'M =  0x4D

        'COMPANY (10 Bytes)
        If company.Length > 10 Then
            pCompany = company.Substring(0, 10) & Chr(0)
        Else
            pCompany = company.PadRight(10, Chr(0)) & Chr(0)
        End If

        'DRIVER ID (6 Bytes) + Chr(0)
        pDriver = pDriver.Replace(" ", "_")
        If driverId.Length > 6 Then
            pDriver = driverId.Substring(0, 6)
        Else
            pDriver = driverId.PadLeft(6, "_"c)
        End If

        'Reserved 1 (5 x 2 Bytes = integer 80 Bits)
        'handled in constructor
        'HEADER END

        'BODY1 BEGIN
        'Maximum number of samples := next free address on the key 
        pSize = p_TotalLength - p_FirstDataAddress      'Next Address To Write


        '*****************************************
        'EncryptionLength
        '*****************************************
        Dim tmp_ownerkey As Integer = 0

        tmp_ownerkey = ((configuration And 2) / 2)


        Dim encrypt(9) As Byte

        encrypt(0) = tools.ConvertHexToByte(tools.convertStingToHex(pCompanyID.Substring(0, 1))) '= taxicenter.charAt(2);
        encrypt(1) = tools.ConvertHexToByte(tools.convertStingToHex(pCompanyID.Substring(1, 1))) '= taxicenter.charAt(3);
        encrypt(2) = tools.ConvertHexToByte(tools.convertStingToHex(pCompanyID.Substring(2, 1))) '= taxicenter.charAt(4);
        encrypt(3) = tools.ConvertHexToByte(tools.convertStingToHex(pCompanyID.Substring(3, 1))) '= taxicenter.charAt(5);
        encrypt(4) = tools.ConvertHexToByte(tools.convertStingToHex(pCompanyID.Substring(4, 1))) '= taxicenter.charAt(6);
        encrypt(5) = tools.ConvertHexToByte(tools.convertStingToHex(pCompanyID.Substring(5, 1))) '= taxicenter.charAt(7);

        encrypt(6) = tools.ConvertHexToByte(p_Id.Substring(6, 2)) '= DS1973_ID.charAt(6);
        encrypt(7) = tools.ConvertHexToByte(p_Id.Substring(8, 2)) '= DS1973_ID.charAt(7);
        encrypt(8) = tools.ConvertHexToByte(p_Id.Substring(10, 2)) '= DS1973_ID.charAt(8);

        encrypt(9) = tmp_ownerkey

        pEncrypted = tools.convertShortToHex(tools.CRC16Byte(encrypt)).PadLeft(8, "0"c)
        '*****************************************
        'EncryptionLength End
        '*****************************************


        'CONFIGURATION FLAGS (1 Byte)
        pConfigurationFlags = configuration
        'RESERVED
        For i As Integer = 0 To pReserved_1.Length - 1
            pReserved_1(i) = 0
        Next

        For i As Integer = 0 To pReserved_2.Length - 1
            pReserved_2(i) = 0
        Next

        pStartingAddress = p_FirstDataAddress
        Dim v As Version = New Version(LibraryVersion())

        pVersion = v.Major * 10000 + v.Minor * 1000 + v.Build * 100 + v.Revision
        If Not quick Then
            RetVal = ClearAllData()
        Else
            RetVal = FormatParameters()
        End If

        If RetVal <> 0 Then
            Return RetVal
        Else
            Return ReadParameters()
        End If
    End Function

    Friend Function FormatParameters() As Byte
        pNextWriteAddress = p_FirstDataAddress
        pDateOfLastErase = Date.Now
        owd_enum = adapter.getAllDeviceContainers   'Gives an enumeration of all "OneWireContainer"-class devices currently on the 1-Wire Network. Devices are returned in "container" form...
        pDeviceOfLastErase = ""

        While owd_enum.hasMoreElements                  'Get next device
            owd = owd_enum.nextElement()
            If (owd.getAddressAsString.Substring(14, 2) = "23") Or (owd.getAddressAsString.Substring(14, 2) = "37") Or (owd.getAddressAsString.Substring(14, 2) = "0C") Then
                'skip (previous) key...

            Else
                pDeviceOfLastErase = owd.getAddressAsString.Substring(2, 12)

            End If
        End While
        If pDeviceOfLastErase = "" Then pDeviceOfLastErase = "000000000000"
        Return WriteParameters()
    End Function

    '  READ PARAMETERS
    '  0 = OK
    '  1 = no iButton selected
    '  2 = wrong address
    '  3 = write error 
    '  4 = read (varify) error
    '  5 = CRC Error
    '  6 = checksum error 
    '  7 = adapter is closed
    '  10 = no valid iButton

    Public Function ReadParameters() As Byte Implements _ComiButton.ReadParameters
        'Check Adapter Connection
        If isAdaptorConnected() = False Then
            Return cDISCONNECTED
        End If

        Try
            '*** ReadParameters ***
            Dim tData As String
            Dim pIndex As Byte

            'read first 64 bit from iButton
            For i As Integer = 0 To 2
                tData = read(0, 64)
                If tData.Length >= 2 * 64 Then Exit For
            Next

            clearOldData()

            'reset pointer
            pIndex = 0

            'MILAVIO identifier (3 Bytes)
            pMilavio(0) = tools.ConvertHexToByte(tData.Substring(pIndex, 2)) 'S =  0x53
            pIndex += 2
            pMilavio(1) = tools.ConvertHexToByte(tData.Substring(pIndex, 2)) 'E =  0x45
            pIndex += 2
            pMilavio(2) = tools.ConvertHexToByte(tData.Substring(pIndex, 2)) 'M =  0x4D
            pIndex += 2

            'validate identifier
            If (pMilavio(0) = &H53) And (pMilavio(1) = &H45) And (pMilavio(2) = &H4D) Then
                p_IsValid = True
            Else
                p_IsValid = False
                Return cUNKNOWN_KEY_ERROR
            End If

            'validate Checksum
            If tools.Checksum_HEX(tData.Substring(0, tData.Length - 4)) <> tools.ConvertHexToUShort(tData.Substring(tData.Length - 4, 4)) Then
                p_IsValid = False
                Return cCHECKSUM_ERROR
            End If

            'COMPANY (10 Bytes)
            pCompany = tools.convertHexToString(tData.Substring(pIndex, 2 * 11))
            pIndex = pIndex + 11 * 2

            'DRIVER ID (6 Bytes) + Chr(0)
            pDriver = tools.convertHexToString(tData.Substring(pIndex, 2 * 6))
            pIndex = pIndex + 12

            'Reserved 1 (5 x 2 Bytes = integer 80 Bits)
            pIndex = pIndex + pReserved_1.Length * 2

            'Maximum number of samples := Empty Places To Write
            pSize = tools.ConvertHexToUShort(tData.Substring(pIndex, 4))
            pIndex += 4

            'Next Address To Write
            pNextWriteAddress = tools.ConvertHexToUShort(tData.Substring(pIndex, 4))
            pIndex += 4

            'Serial No of the Key used at last formatting
            'DeviceOfLastErase
            If (p_COM_Port.Contains("COM")) Then
                pDeviceOfLastErase = "000000000000"
            Else
                pDeviceOfLastErase = tData.Substring(pIndex, 2 * 6)
            End If
            pIndex += 12

            'Date/Time of formatting
            pDateOfLastErase = New Date(tools.ConvertHexToByte(tData.Substring(pIndex, 2)) + 2000, tools.ConvertHexToByte(tData.Substring(pIndex + 2, 2)), tools.ConvertHexToByte(tData.Substring(pIndex + 4, 2)), tools.ConvertHexToByte(tData.Substring(pIndex + 6, 2)), tools.ConvertHexToByte(tData.Substring(pIndex + 8, 2)), 0)
            pIndex += 10

            'Encryptionlength used to encrypt the iButton Id
            pEncrypted = tData.Substring(pIndex, 8)
            pIndex += 8

            'CONFIGURATION FLAGS (1 Byte)
            pConfigurationFlags = tools.ConvertHexToByte(tData.Substring(pIndex, 2))
            pIndex += 2

            'COMPANY ID (6 Bytes)
            pCompanyID = tools.convertHexToString(tData.Substring(pIndex, 6 * 2))
            pIndex += 12

            'RESERVED (7 Bytes)
            pIndex += pReserved_2.Length * 2

            'STARTING_ADDRESS (2y Bytes)
            pStartingAddress = tools.ConvertHexToUShort(tData.Substring(pIndex, 4))
            pIndex += 4

            'FORMAT_VERSION (2 Bytes)
            pVersion = tools.ConvertHexToUShort(tData.Substring(pIndex, 4))
            pIndex += 4

            'CHECKSUM (2Bytes)
            pChecksum = tools.ConvertHexToUShort(tData.Substring(pIndex, 4))
            pIndex += 4

            If (pConfigurationFlags And 8) = 8 Then
                p_FirstDataAddress = 192
                tData = read(64, 128)
                pFullName = tools.convertHexToString(tData)
            End If


            '*****************************************
            'EncryptionLength
            '*****************************************

            Dim tmp_ownerkey As Integer = 0

            tmp_ownerkey = ((pConfigurationFlags And 2) / 2)

            Dim encrypt(9) As Byte

            encrypt(0) = tools.ConvertHexToByte(tools.convertStingToHex(pCompanyID.Substring(0, 1))) '= taxicenter.charAt(2);
            encrypt(1) = tools.ConvertHexToByte(tools.convertStingToHex(pCompanyID.Substring(1, 1))) '= taxicenter.charAt(3);
            encrypt(2) = tools.ConvertHexToByte(tools.convertStingToHex(pCompanyID.Substring(2, 1))) '= taxicenter.charAt(4);
            encrypt(3) = tools.ConvertHexToByte(tools.convertStingToHex(pCompanyID.Substring(3, 1))) '= taxicenter.charAt(5);
            encrypt(4) = tools.ConvertHexToByte(tools.convertStingToHex(pCompanyID.Substring(4, 1))) '= taxicenter.charAt(6);
            encrypt(5) = tools.ConvertHexToByte(tools.convertStingToHex(pCompanyID.Substring(5, 1))) '= taxicenter.charAt(7);

            encrypt(6) = tools.ConvertHexToByte(p_Id.Substring(6, 2)) '= DS1973_ID.charAt(6);
            encrypt(7) = tools.ConvertHexToByte(p_Id.Substring(8, 2)) '= DS1973_ID.charAt(7);
            encrypt(8) = tools.ConvertHexToByte(p_Id.Substring(10, 2)) '= DS1973_ID.charAt(8);

            encrypt(9) = tmp_ownerkey

            If tools.convertShortToHex(tools.CRC16Byte(encrypt)).PadLeft(8, "0"c) <> pEncrypted Then
                p_IsValid = False
                Return cCRC_ERROR
            End If


        Catch ex As Exception
            'an error occured while reading the data
            Return cEXCEPTION_ERROR
        End Try

        Return cOK
    End Function

    Private Sub clearOldData()
        COMPANY = ""
        COMPANY_ID = ""
        DRIVER_ID = ""
        FULL_NAME = ""
        CAN_CLOSE_PREVIOUS_SHIFT = False
        OWNER_KEY = False
        COLLECT_DATA = False
    End Sub

    '  WRITE PARAMETERS
    '  0 = OK
    '  1 = no iButton selected
    '  2 = wrong address
    '  3 = write error 
    Protected Friend Function WriteParameters() As Byte
        Dim RetVal As Byte = 0

        'Check Adapter Connection
        If isAdaptorConnected() = False Then
            Return cDISCONNECTED
        End If

        Try
            '*** WriteParameters ***

            'HEADER BEGIN

            Dim buf As String
            buf = tools.convertByteToHex(pMilavio(0)) & tools.convertByteToHex(pMilavio(1)) & tools.convertByteToHex(pMilavio(2)) & tools.convertStingToHex(pCompany) & tools.convertStingToHex(pDriver) & "".PadRight(pReserved_1.Length * 2, "0"c) & tools.convertShortToHex(pSize) & tools.convertShortToHex(pNextWriteAddress) & pDeviceOfLastErase & tools.convertByteToHex(pDateOfLastErase.Year - 2000) & tools.convertByteToHex(pDateOfLastErase.Month) & tools.convertByteToHex(pDateOfLastErase.Day) & tools.convertByteToHex(pDateOfLastErase.Hour) & tools.convertByteToHex(pDateOfLastErase.Minute) & pEncrypted & tools.convertByteToHex(pConfigurationFlags) & tools.convertStingToHex(pCompanyID) & "".PadRight(pReserved_2.Length * 2, "0"c) & tools.convertShortToHex(pStartingAddress) & tools.convertShortToHex(pVersion)

            pChecksum = tools.Checksum_HEX(buf)
            buf &= tools.convertShortToHex(pChecksum)

            If (pConfigurationFlags And 8) = 8 Then buf &= tools.convertStingToHex(pFullName).PadRight(256, "0"c)


            For i As Integer = 0 To 2
                RetVal = write(0, buf)
                If RetVal = 0 Then Exit For
            Next

            If RetVal <> 0 Then
                Return cWRITE_ERROR
            End If

        Catch ex As Exception
            'an error occured while writing the data
            Return cEXCEPTION_ERROR
        End Try

        Return RetVal
    End Function

    Public Function readAllData() As Byte Implements _ComiButton.readAllData
        Dim RetVal As Byte = 0

        'Check Adapter Connection
        If isAdaptorConnected() = False Then
            Return cDISCONNECTED
        End If

        'Read All Data at once
        Dim i As Integer = 1
        While True
            pData = read(p_FirstDataAddress, pNextWriteAddress - p_FirstDataAddress)
            If pData <> cEXCEPTION_ERROR.ToString Then
                p_RawData = pData
                Exit While
            End If
            If (i > 3) Then
                Return cREAD_ERROR
            End If
            i += 1
        End While

        pPosition = 0

        Return RetVal
    End Function

    Private Function decryptData(ByVal data As String) As String
        Dim pos As Integer = 0
        Dim pos_enc_information As Integer = 0
        Dim length As Integer = 0
        Dim length_full_filled As Integer = 0
        Dim encryption_length As Integer = 0

        Dim ret_value As String = ""
        Dim pre_encryption As String = ""

        'Iterate Through Entire iButton Content
        While (pos < data.Length)               'Iterate Through Entire Bitstart...

            'Find Next Start 
            While data.Substring(pos, 2) <> "01"     '01 = 8D // Startmarke vor Length angebracht Find Beginning of Message...
                pos += 2
            End While

            'Set Counter To First Char After '01'
            pos_enc_information = pos
            pos_enc_information += 2                    'Information Nach der Byteposition 1 vorhanden? // Positionszähler um 2 erhöhen

            'Reads the length which is stored in position 2/3, 4/5 and copy the 6/7...   >   2/3 = Length
            length = tools.ConvertHexToUShort(data.Substring(pos_enc_information, 4))

            'Calculate Encryption Height
            If ((length Mod 4) <> 0) Then
                encryption_length = length + 4 - (length Mod 4)          'Math.Ceiling(length / 4) * 4;
            Else
                encryption_length = length              'für compatibility with milavio-decryption.xls length = length & 0xFF; //verhindert das veränderungen nach der length gelesen wurden
            End If

            'Set Counter To First String After the Length
            pos_enc_information += 4

            'CheckByte (Should be 02)
            If (data.Substring(pos_enc_information, 2) <> "02") Then
                pos += 2
            Else
                pos_enc_information += 2                                                    'Set Counter To First Byte After the CheckByte (02)

                'Decrypt Data and ADD
                pre_encryption = tools.decrypt(data.Substring(pos_enc_information, encryption_length * 2), tools.KEY)
                pos_enc_information += encryption_length * 2      'Set Counter To First Byte After the encrypted sectors

                'CheckByte (Should be 03)
                If (data.Substring(pos_enc_information, 2) <> "03") Then
                    pos += 2
                Else

                    pos_enc_information += 2                            'Set Counter To First Byte After the CheckByte (03)

                    'CheckSumValidation
                    If tools.ConvertHexToByte(data.Substring(pos_enc_information, 2)) <> (tools.Checksum_HEX(data.Substring(pos, (encryption_length + 5) * 2)) And &HFF) Then
                        pos = pos + 2

                    Else
                        pos_enc_information += 2                    'Set Counter To First Byte After the CheckSum

                        'CheckByte (Should be 04)
                        If (data.Substring(pos_enc_information, 2) <> "04") Then
                            pos = pos + 2                           'Set Counter To First Byte After the CheckByte (03)
                        Else
                            pos_enc_information += 2                'Add Decrypted Sequence To The Result

                            pos = pos_enc_information

                            length_full_filled = length * 2

                            'Continue Only If Returned Till End Of String After Decryption // Fall unvollständige verschlüsselung, damit length nicht kleiner als das feld geben wir es den Randomwerten weiter...
                            ret_value = ret_value + pre_encryption.Substring(0, length_full_filled)

                        End If
                    End If          'ChecksumValidation
                End If              'Checkbyte 03 (04 Sequence)
            End If                  'Checkbyte 02
        End While                   'pos

        'Return decrypted Data
        Return ret_value
    End Function

    Public Sub rewind() Implements _ComiButton.rewind
        pPosition = 0
    End Sub

    Public Function readNext() As Object Implements _ComiButton.readNext
        Dim RetValue As New Object

        Dim tmp_data As String = ""

        Try

            If (pPosition < ((pNextWriteAddress - p_FirstDataAddress) * 2)) Then

                'reads next 18 bytes
                tmp_data = pData.Substring(pPosition, 18)

                If (tmp_data.Substring(0, 2) = "53") Then           'SSd

                    'ShiftDataStart is found					
                    pPosition += 18
                    tmp_data += pData.Substring(pPosition, 126)
                    Dim tmp_ss As New ComShift(tmp_data)
                    If (tmp_ss.isValid()) Then
                        pPosition += 126
                        Try
                            If (tmp_ss.addExtraSSInfo(pData.Substring(pPosition, 270))) Then pPosition += 270
                        Catch ex As Exception
                            'Continue, expand input data with expected length would have been best solution (:
                        End Try
                        RetValue = tmp_ss

                        pCurrentShift = tmp_ss
                    Else
                        p_SkippedPages = True
                    End If

                ElseIf (tmp_data.Substring(0, 2) = "45") Then       'EsD //harte Coderegeln

                    'ShiftDataEnd is found					
                    pPosition += 18
                    tmp_data += pData.Substring(pPosition, 126)
                    Dim tmp_se As New ComShift(tmp_data)

                    If (tmp_se.isValid()) Then
                        pPosition += 126
                        tmp_se.addShiftStartData(pCurrentShift)
                        Try
                            If (tmp_se.addExtraSEInfo(pData.Substring(pPosition, 162))) Then pPosition += 162
                        Catch ex As Exception
                            'Continue, expand input data with expected length would have been best solution (:
                        End Try

                        RetValue = tmp_se
                    Else
                        'Errorhandling
                        p_SkippedPages = True
                    End If

                ElseIf (tmp_data.Substring(0, 2) = "4E") Then       'NoD

                    pPosition += 18
                    tmp_data += pData.Substring(pPosition, 18)
                    Dim tmp_t As New ComTrip(tmp_data)

                    If (tmp_t.isValid()) Then
                        pPosition += 18

                        'Check TipDataAvailable
                        'check CustomerIDDataAvailable
                        If (tmp_t.TIP_ENTERED() Or tmp_t.CUSTOMER_ID_ENTERED Or tmp_t.RECEIPT) Then

                            tmp_t.addTipOrCustomerIdData(pData.Substring(pPosition, 18))
                            pPosition += 18
                        End If

                        'ShiftData Is Important for payed fare Value And Distance...
                        tmp_t.addShiftStartData(pCurrentShift)

                        Dim tmp_int As Integer

                        If tmp_t.EXTRA_VAT() Then
                            tmp_int = calcExtraVatLength(pData.Substring(pPosition, 4))
                            tmp_t.addExtraVatAnalysis(pData.Substring(pPosition, 18 * tmp_int))
                            pPosition += 18 * tmp_int
                        End If

                        If tmp_t.CREDIT_ENABLED Then
                            tmp_t.addCreditCardData(pData.Substring(pPosition, 18 * 3))
                            pPosition += 18 * 3
                        End If

                        If tmp_t.addPayedFare(pData.Substring(pPosition, 18)) Then
                            pPosition += 18
                        End If

                        Try
                            If (tmp_t.addExtraTEInfo(pData.Substring(pPosition, 180))) Then
                                pPosition += 180
                            End If
                        Catch ex As Exception
                            'Continue With generating of ComTrip
                        End Try
                        If tmp_t.isValid Then
                            RetValue = tmp_t
                        Else
                            p_SkippedPages = True
                        End If
                    Else
                        'Errorhandling
                        p_SkippedPages = True
                    End If

                    'hard Access Key (user mgmt)	
                ElseIf (tmp_data.Substring(0, 2) = "46" Or tmp_data.Substring(0, 2) = "50" Or tmp_data.Substring(0, 2) = "42" _
                    Or tmp_data.Substring(0, 2) = "57" Or tmp_data.Substring(0, 2) = "4C" Or tmp_data.Substring(0, 2) = "5A") Then

                    'TripDataStart garbage access Code
                    pPosition += 18
                    Dim tmp_t As New ComTrip(tmp_data)

                    If (tmp_t.isValid()) Then                       'Hardcoderegeln
                        tmp_t.addShiftStartData(pCurrentShift)

                        Dim extraData As String

                        Try
                            'TripEnd "extra Information" Ignored FF Sequence
                            extraData = pData.Substring(pPosition, 18)
                            If (tmp_t.addExtraDuration(extraData)) Then pPosition += 18
                        Catch ex As Exception
                            'Continue With generating of ComTrip
                        End Try

                        RetValue = tmp_t
                    Else
                        'Errorhandling
                        p_SkippedPages = True
                    End If

                Else
                    p_SkippedPages = True
                    pPosition += 18
                End If
            Else                    'End of data
                Return Nothing
            End If

        Catch ex As Exception
            Return cEXCEPTION_ERROR
        End Try

        Return RetValue
    End Function

    '  iButton List
    Public Function iButtonList() As String() Implements _ComiButton.iButtonList
        Dim RetVal As String() = New String() {}

        'Check Adapter Connection
        If isAdaptorConnected() = False Then

            RetVal = New String(0) {}
            RetVal(0) = cDISCONNECTED
            Return RetVal
        End If

        Dim i As Integer = 1
        Do
            Try

                owd = New com.dalsemi.onewire.container.OneWireContainer
                adapter.setSpeed(com.dalsemi.onewire.adapter.DSPortAdapter.SPEED_REGULAR)
                Dim deviceEnum As java.util.Enumeration = adapter.getAllDeviceContainers
                While deviceEnum.hasMoreElements
                    owd = deviceEnum.nextElement
                    If owd.getAddressAsString.Substring(owd.getAddressAsString.Length - 2, 2) = "81" Then Continue While 'its an adaptor and not the iButton

                    If (owd.getAddressAsString.Substring(owd.getAddressAsString.Length - 2, 2) <> "0C") And (owd.getAddressAsString.Substring(owd.getAddressAsString.Length - 2, 2) <> "37") And (owd.getAddressAsString.Substring(owd.getAddressAsString.Length - 2, 2) <> "23") Then Continue While 'its no memory iButton
                    If adapter.canOverdrive And owd.getMaxSpeed = 2 Then
                        owd.setSpeed(owd.getMaxSpeed, True)
                    End If

                    ReDim Preserve RetVal(RetVal.Length)
                    RetVal(RetVal.Length - 1) = owd.getAddressAsString
                End While
                Threading.Thread.Sleep(50)
            Catch ex As Exception
                ReDim RetVal(0)
                RetVal(0) = cEXCEPTION_ERROR.ToString
                Return RetVal
            End Try
            If RetVal.Length = 0 And i > 3 Then
                ReDim RetVal(0)
                RetVal(0) = cNONE
            End If
            i += 1
        Loop Until RetVal.Length > 0
        Return RetVal
    End Function

    '  Returns the current AssemblyVersion from the Properties-AssemblyInfo
    Public Function LibraryVersion() As String Implements _ComiButton.LibraryVersion
        Dim ret As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        Return ret.Replace(Chr(0), "")
    End Function

#End Region

#Region "other functions"

    Public Sub setComPort(ByVal port As String) Implements _ComiButton.setComPort
        p_COM_Port = port
    End Sub

    Public Function getComPort() As String Implements _ComiButton.getComPort
        Return p_COM_Port
    End Function

    Public Sub setAdapterName(ByVal adapter As String) Implements _ComiButton.setAdapterName
        p_AdapterName = adapter
    End Sub

    Public Function getAdapterName() As String Implements _ComiButton.getAdapterName
        Return p_AdapterName
    End Function

    '  Connect adapter
    '  0 = OK
    Public Function adapterConnect(ByVal myAdapter As String, ByVal myPort As String) As Byte Implements _ComiButton.adapterConnect
        Dim RetVal As Byte = 0
        Dim i As Integer = 0

        p_COM_Port = myPort
        p_AdapterName = myAdapter

        Try
            Do
                Try
                    com.dalsemi.onewire.OneWireAccessProvider.getAdapter(p_AdapterName, p_COM_Port).freePort()           'Init
                    adapter = com.dalsemi.onewire.OneWireAccessProvider.getAdapter(p_AdapterName, p_COM_Port)   'connect to COM-Port and check adapter characteristics...

                    Exit Do
                Catch ex As Exception
                    i += 1
                    Threading.Thread.Sleep(50)
                End Try
            Loop Until i = EFFORTS

            If i = EFFORTS Then Return cEXCEPTION_ERROR

            adapter.beginExclusive(True)
            adapter.setSearchAllDevices()
            adapter.targetAllFamilies()
            adapter.setSpeed(com.dalsemi.onewire.adapter.DSPortAdapter.SPEED_REGULAR)

            connected = True
        Catch ex As Exception
            'an error occured while connecting the adapter
            Return cEXCEPTION_ERROR
        End Try
        Return RetVal
    End Function

    '  Disconnect adapter
    '  0 = OK
    Public Function adapterDisconnect() As Byte Implements _ComiButton.adapterDisconnect
        Dim RetVal As Byte = 0

        Try
            'free COM-Port
            adapter.endExclusive()
            adapter.freePort()
            Threading.Thread.Sleep(50)
            connected = False
        Catch ex As Exception
            'an error occured while disconnecting the adapter
            Return cEXCEPTION_ERROR
        End Try

        Return RetVal
    End Function

    'Check if Adapter is connected
    Public Function isAdaptorConnected() As Boolean Implements _ComiButton.isAdaptorConnected
        Return connected
    End Function

    Public Function getAdapterList() As String() Implements _ComiButton.getAdapterList
        Dim RetVal As String() = New String() {}

        owd_enum = com.dalsemi.onewire.OneWireAccessProvider.enumerateAllAdapters
        While owd_enum.hasMoreElements
            ReDim Preserve RetVal(RetVal.Length)
            Dim obj As Object = owd_enum.nextElement
            Dim tmp As String = obj.ToString
            RetVal(RetVal.Length - 1) = tmp.Substring(0, tmp.IndexOf(" "))
        End While

        Return RetVal
    End Function

    Public Function importData(ByVal data As String) As Byte Implements _ComiButton.importData
        If isAdaptorConnected() = False Then Return cDISCONNECTED
        Return write(0, data)
    End Function

    Public Function exportData() As String Implements _ComiButton.exportData
        If isAdaptorConnected() = False Then Return cDISCONNECTED
        Return read()
    End Function

    'returns the number of needed iButton entries for the extra VAT information
    Private Function calcExtraVatLength(ByVal data As String) As Integer

        '1 2      dischargedVatTypes
        Dim byte_counter As Integer = 0

        Dim vatTypesFlag As Integer = tools.getBits(data, 0, 10)

        'calculate exEntries
        For i As Integer = 0 To 9
            byte_counter += vatTypesFlag And 1
            vatTypesFlag = vatTypesFlag >> 1
        Next i    'for
        byte_counter = byte_counter * 18 + 10 + 8

        'weitere Zeilen aufgrund der unterschiedlichen Länge Berechnung
        If byte_counter Mod (9 * 8) = 0 Then
            byte_counter \= 9 * 8
        Else
            byte_counter = byte_counter \ (9 * 8) + 1
            'round to next full entry
        End If

        Return byte_counter

    End Function
#End Region

#Region "GoBD"

    Function GoBD_CSV(ByVal lang As String) As String Implements _ComiButton.GoBD_CSV
        Dim RetVal As New System.Text.StringBuilder

        If lang = "Deutsch" Then
            RetVal.Append("TaxameterSeriennummer;")
            RetVal.Append("WagenID;")
            RetVal.Append("FahrerID;")
            RetVal.Append("Befehl;")
            RetVal.Append("SchichtID;")
            RetVal.Append("FahrtID;")
            RetVal.Append("Sequenz;")
            RetVal.Append("StartEvent;")
            RetVal.Append("EndEvent;")
            RetVal.Append("TotalKm;")
            RetVal.Append("Gesamtfahrpreis;")
            RetVal.Append("Ergänzungen;")
            RetVal.Append("MwStProzent;")
            RetVal.Append("Dezimalstellen;")
            RetVal.Append("Signatur")
        Else
            RetVal.Append("TaximeterSerial;")
            RetVal.Append("CarID;")
            RetVal.Append("DriverID;")
            RetVal.Append("Command;")
            RetVal.Append("ShiftID;")
            RetVal.Append("TripID;")
            RetVal.Append("Sequence;")
            RetVal.Append("StartEvent;")
            RetVal.Append("EndEvent;")
            RetVal.Append("TotalKm;")
            RetVal.Append("TotalFare;")
            RetVal.Append("Supplements;")
            RetVal.Append("VatPercent;")
            RetVal.Append("Decimals;")
            RetVal.Append("Signature")
        End If

        Return RetVal.ToString
    End Function

    Public Function ValidateGoBD(ByVal input As String, ByVal lang As String) As Boolean Implements _ComiButton.ValidateGoBD
        Dim RetValue As Boolean = True

        pGoBD_Errors = New List(Of String)

        Try
            input = input.Replace(vbNewLine, vbCr)
            Dim lines() As String = input.Split(New Char() {vbCr})

            Dim start As Integer = 0
            If lines(0) = GoBD_CSV(lang) Then start = 1 'Überschrift

            'Calculate Signature
            For i As Integer = start To lines.Length - 1 Step 1
                If lines(i) <> "" Then
                    Dim pos As String = lines(i).LastIndexOf(";")
                    Dim header As String = lines(i).Substring(0, pos + 1)
                    Dim signatur As String = lines(i).Substring(pos + 1, lines(i).Length - (pos + 1))

                    Dim created As String = CalculateSignature(header)
                    If signatur <> created Then
                        RetValue = False
                        pGoBD_Errors.Add(lines(i))
                    End If
                End If
            Next

        Catch ex As Exception
            RetValue = False
        End Try

        Return RetValue
    End Function

    Private Function CalculateSignature(ByVal csv As String) As String
        Return tools.SHA(tools.convertStingToHex("MilavioGoBD;" & csv))
    End Function

#End Region

#Region "Bin 2 Text"
    Public Function BinToText(ByVal bin As String) As String Implements _ComiButton.BinToText
        Dim result As New StringBuilder

        pData = bin
        p_RawData = pData
        pNextWriteAddress = CUShort(pData.Length / 2)
        'initilize Stream
        rewind()

        While (True)
            Try
                Dim record As Object = readNext()
                If TypeOf (record) Is ComTrip Then
                    Dim trip As ComTrip = CType(record, ComTrip)
                    result.Append(trip.ToString & Chr(13) & Chr(10) & Chr(13) & Chr(10))
                ElseIf TypeOf (record) Is ComShift Then
                    Dim sh As ComShift = CType(record, ComShift)
                    Console.Write(sh.ToString)
                    result.Append(sh.ToString & Chr(13) & Chr(10) & Chr(13) & Chr(10))
                ElseIf record Is Nothing Then
                    'readNext() returns Nothing if iterator is at end, therefor exitLoop
                    Exit While
                Else
                    result.Append("Unknown: " & record.ToString & Chr(13) & Chr(10) & Chr(13) & Chr(10))
                    'readNext() returns a Byte when it can't read on and stays where it is
                    If TypeOf (record) Is Byte Then Exit While
                End If
            Catch ex As Exception
                result.Append("Exception!!!" & ex.Message & Chr(13) & Chr(10) & Chr(13) & Chr(10))
            End Try
        End While

        If pagesSkipped() Then
            result.Append("Pages Skipped!!!" & Chr(13) & Chr(10) & Chr(13) & Chr(10))
        End If
        Return result.ToString()
    End Function
#End Region

    Public Overrides Function ToString() As String Implements _ComiButton.ToString
        Dim result As New StringBuilder

        result.Append("**************************************************************")
        result.Append(Environment.NewLine)
        result.Append("".PadRight(25) & "iButton SETTINGS" & Environment.NewLine)
        result.Append("**************************************************************")
        result.Append(Environment.NewLine)

        result.Append("LibraryVersion: ".PadRight(16) & LibraryVersion() & Environment.NewLine)
        result.Append("isValid: ".PadRight(16) & isValid() & Environment.NewLine)
        result.Append("pagesSkipped: ".PadRight(16) & pagesSkipped() & Environment.NewLine)
        result.Append(Environment.NewLine)

        result.Append("ID: ".PadRight(13) & ID & Environment.NewLine)
        result.Append("MODEL: ".PadRight(13) & MODEL & Environment.NewLine)
        result.Append("SIZE: ".PadRight(13) & SIZE & Environment.NewLine)
        result.Append("DESCRIPTION: ".PadRight(13) & DESCRIPTION & Environment.NewLine)
        result.Append(Environment.NewLine)

        result.Append("DRIVER_ID: ".PadRight(12) & DRIVER_ID & Environment.NewLine)
        result.Append("COMPANY: ".PadRight(12) & COMPANY & Environment.NewLine)
        result.Append("COMPANY_ID: ".PadRight(12) & COMPANY_ID & Environment.NewLine)
        result.Append("FULL NAME: ".PadRight(12) & FULL_NAME & Environment.NewLine)
        result.Append(Environment.NewLine)

        result.Append("CAN_CLOSE_PREVIOUS_SHIFT: ".PadRight(26) & CAN_CLOSE_PREVIOUS_SHIFT & Environment.NewLine)
        result.Append("OWNER_KEY: ".PadRight(26) & OWNER_KEY & Environment.NewLine)
        result.Append("NEXT_WRITE_ADDRESS: ".PadRight(26) & NEXT_WRITE_ADDRESS & Environment.NewLine)
        result.Append("DEVICE_OF_LAST_ERASE: ".PadRight(26) & DEVICE_OF_LAST_ERASE & Environment.NewLine)
        result.Append("DATE_OF_LAST_ERASE: ".PadRight(26) & DATE_OF_LAST_ERASE & Environment.NewLine)
        result.Append("FORMAT_VERSION: ".PadRight(26) & FORMAT_VERSION & Environment.NewLine)
        result.Append("--------------------------------------------------------------")
        result.Append(Environment.NewLine)
        result.Append(Environment.NewLine)

        Return result.ToString
    End Function

End Class
