Option Compare Text

Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports System.Reflection

''' <summary>
''' COM-visible class behind the _ComRFID interface that drives a USB card reader through the native
''' library declared below and reads and writes one card layout. State lives in fields shared by all
''' methods, so the order of calls matters. RFID_Adaptor_Connect opens the reader and RFID_Card_Info
''' identifies the card and parses its header. Only after that do RFID_Card_Shift_Data with
''' rewind/readNext, RFID_Card_Format, ExportCardData or ImportCardData have the serial, size and
''' addresses they rely on.
''' </summary>
<Guid("c5feab87-7f4c-4358-a6e0-7009eaa06c13"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("MilavioIbuttonLib.ComRFID"), _
Serializable()> _
Public Class ComRFID
    Implements _ComRFID

#Region "Properties"
    ''' <summary>
    ''' Native entry points of the reader library. Where a parameter is ByRef Byte, callers pass the
    ''' first element of a preallocated array, so the library receives a pointer into that array and
    ''' writes its output there. The array has to be large enough for whatever the library writes.
    ''' lib_ver fills pLibVersion during RFID_Adaptor_Connect.
    ''' </summary>
    Public Declare Auto Function lib_ver Lib "MasterRD.dll" _
    (ByRef pVer As UInt32) As Integer

    ''' <summary>
    ''' Opens the reader at the given HID index and returns the handle kept in pUSB; rf_ClosePort
    ''' takes that handle back in RFID_Adaptor_Connect and RFID_Adaptor_Disconnect.
    ''' </summary>
    Public Declare Auto Function rf_init_usb Lib "MasterRD.dll" _
    (HIDNum As Integer) As System.IntPtr

    Public Declare Auto Function rf_ClosePort Lib "MasterRD.dll" _
    (myFileHandle As System.IntPtr) As Integer

    ''' <summary>
    ''' Writes the device name into buf; RFID_Adaptor_Connect passes a 21-byte buffer with a size of
    ''' 10 and strips NUL characters from the result.
    ''' </summary>
    Public Declare Auto Function rf_get_device_name Lib "MasterRD.dll" _
    (HIDnum As Integer, ByRef buf As Byte, sz As Integer) As Integer

    ''' <summary>
    ''' Writes the model text into pVersion and its length into pLen; RFID_Adaptor_Connect checks
    ''' this text to accept or reject the adaptor.
    ''' </summary>
    Public Declare Auto Function rf_get_model Lib "MasterRD.dll" _
    (icdev As UShort, ByRef pVersion As Byte, ByRef pLen As Byte) As Integer

    Public Declare Auto Function rf_init_type Lib "MasterRD.dll" _
    (icdev As UShort, type As Byte) As Integer

    Public Declare Auto Function rf_antenna_sta Lib "MasterRD.dll" _
    (icdev As UShort, model As Byte) As Integer

    Public Declare Auto Function rf_light Lib "MasterRD.dll" _
    (icdev As UShort, color As Byte) As Integer

    ''' <summary>
    ''' Activates the card in the field; Reset passes a 201-byte buffer whose first 7 bytes become
    ''' pCardSerial, and reads the reply length from pMsgLg.
    ''' </summary>
    Public Declare Auto Function rf_DESFire_rst Lib "MasterRD.dll" _
    (icdev As UShort, model As Byte, ByRef pData As Byte, ByRef pMsgLg As Byte) As Integer

    Public Declare Auto Function rf_NDEF Lib "MasterRD.dll" _
    (icdev As UShort, model As Byte, ByRef pData As Byte) As Integer

    ''' <summary>
    ''' Sends cmdLen bytes from pCommand to the card and writes the reply into pData and its length
    ''' into pMsgLg. SendCommand is the only caller, and every card command here goes through it.
    ''' </summary>
    Public Declare Auto Function rf_cos_command Lib "MasterRD.dll" _
    (icdev As UShort, ByRef pCommand As Byte, cmdLen As Byte, ByRef pData As Byte, ByRef pMsgLg As Byte) As Integer

    ''' <summary>
    ''' Library-side authentication and key change, used by Authenticate and Changekey; the APDU_
    ''' methods do a similar exchange in managed code instead.
    ''' </summary>
    Public Declare Auto Function rf_UC_authentication Lib "MasterRD.dll" _
    (icdev As UShort, ByRef pKey As Byte) As Integer

    Public Declare Auto Function rf_UC_changekey Lib "MasterRD.dll" _
    (icdev As UShort, ByRef pKey As Byte) As Integer

    ''' <summary>
    ''' Output is written to pSzOut with the same length as the input; Encrypt and Decrypt size the
    ''' output array to inlen and treat any nonzero return as failure.
    ''' </summary>
    Public Declare Auto Function des_encrypt Lib "MasterRD.dll" _
    (ByRef pSzOut As Byte, ByRef pSzIn As Byte, inlen As UInteger, ByRef pKey As Byte, keylen As UInteger) As Integer

    Public Declare Auto Function des_decrypt Lib "MasterRD.dll" _
            (ByRef pSzOut As Byte, ByRef pSzIn As Byte, inlen As UInteger, ByRef pKey As Byte, keylen As UInteger) As Integer

    ''' <summary>
    ''' Protocol selector passed to rf_init_type; RFID_Card_Info always selects ISO14443A.
    ''' </summary>
    Friend Enum CARD_TYPE As Byte
        ISO14443A = &H41
        ISO14443B = &H42
        AT88RF020 = &H72
        ISO15693 = &H31
    End Enum
    ''' <summary>
    ''' Byte values passed to rf_antenna_sta and rf_light.
    ''' </summary>
    Friend Enum ON_OFF As Byte
        [DISABLE] = 0
        [ENABLE] = 1
    End Enum
    ''' <summary>
    ''' One-byte command codes placed first in native-form commands. The APDU_ methods put the same
    ''' code as the second byte of a wrapped command, e.g. 6A in "906A000000" or 5A in
    ''' "905A000003...".
    ''' </summary>
    Friend Enum RFID_COMMANDS
        Authenticate = &HA
        Change_KeySettings = &H54
        Get_KeySettings = &H45
        Change_Key = &HC4
        Get_KeyVersion = &H64
        Create_Application = &HCA
        Delete_Application = &HDA
        Get_Applications_IDs = &H6A
        Select_Application = &H5A
        FormatPICC = &HFC
        Get_Version = &H60
        Get_FileIDs = &H6F
        Get_FileSettings = &HF5
        Change_FileSettings = &H5F
        Create_StdDataFile = &HCD
        Create_BackupDataFile = &HCB
        Create_ValueFile = &HCC
        Create_LinearRecordFile = &HC1
        Create_CyclicRecordFile = &HC0
        DeleteFile = &HDF
        Read_Data = &HBD
        Write_Data = &H3D
        Get_Value = &H6C
        Credit = &HC
        Debit = &HDC
        Limited_Credit = &H1C
        Write_Record = &H3B
        Read_Records = &HBB
        Clear_RecordFile = &HEB
        Commit_Transaction = &HC7
        Abort_Transaction = &HA7
    End Enum
    ''' <summary>
    ''' Status codes the card returns as the first byte of a native reply. The code compares them as
    ''' hex text: "00" for success and "AF" when more frames follow. GetCardInfo also sends
    ''' ADDITIONAL_FRAME as a command byte to fetch the next frame.
    ''' </summary>
    Friend Enum RFID_STATUS
        OPERATION_OK = 0
        NO_CHANGES = &HC
        OUT_OF_EEPROM_ERROR = &HE
        ILLEGAL_COMMAND_CODE = &H1C
        INTEGRITY_ERROR = &H1E
        NO_SUCH_KEY = &H40
        LENGTH_ERROR = &H7E
        PERMISSION_DENIED = &H9D
        PARAMETER_ERROR = &H9E
        APPLICATION_NOT_FOUND = &HA0
        APPL_INTEGRITY_ERROR = &HA1
        AUTHENTICATION_ERROR = &HAE
        ADDITIONAL_FRAME = &HAF
        BOUNDARY_ERROR = &HBE
        PICC_INTEGRITY_ERROR = &HC1
        COMMAND_ABORTED = &HCA
        PICC_DISABLED_ERROR = &HCD
        COUNT_ERROR = &HCE
        DUPLICATE_ERROR = &HDE
        EEPROM_ERROR = &HEE
        FILE_NOT_FOUND = &HF0
        FILE_INTEGRITY_ERROR = &HF1
    End Enum

    ''' <summary>
    ''' Reader handle from rf_init_usb, closed again by rf_ClosePort.
    ''' </summary>
    Private pUSB As IntPtr = New IntPtr
    Private pLibVersion As UInt32
    ''' <summary>
    ''' Device index passed as icdev to every card call; it starts at 0, matching the HID index 0
    ''' opened in RFID_Adaptor_Connect.
    ''' </summary>
    Private pDeviceID As UInt16 = 0
    Private pDeviceName As String = ""
    Private pDeviceVersion As String = ""
    Private pDeviceLength As Integer = 0
    Private pDeviceResetLength As Integer = 0
    ''' <summary>
    ''' Hex of the whole reset buffer after the 7-byte serial, unused trailing bytes included.
    ''' </summary>
    Private pDeviceResetInfo As String = ""
    ''' <summary>
    ''' 14 hex characters (7 bytes) taken from the Reset reply. The header check value and
    ''' RFID_Card_Format both read its first three bytes, so a header only verifies on the card it
    ''' was written for.
    ''' </summary>
    Private pCardSerial As String = ""
    Private pCardType As CARD_TYPE = CARD_TYPE.ISO14443A
    ''' <summary>
    ''' Hex of every Get_Version frame joined together, each frame still starting with its status
    ''' byte. Card_Size and Card_Model read the two hex characters at offset 12. RFID_Card_Info
    ''' empties it when identification fails.
    ''' </summary>
    Private pCardInfo As String = ""
    Private pCardModel As String = ""
    ''' <summary>
    ''' Application IDs as 6-hex-character strings, replaced only when a listing succeeds; the
    ''' format and info flows select element 0.
    ''' </summary>
    Friend pCardApplicationIDs() As String
    Private pCardSelectedApplication As String = ""
    Friend pCardFileIDs() As String
    Private pCardSelectedFileID As String = ""
    Private pCardSelectedFileInfo As String = ""
    ''' <summary>
    ''' Hex session key built by APDU_Authenticate and consumed by APDU_ChangeKey, so a key change
    ''' has to follow a successful authentication.
    ''' </summary>
    Private pSessionKey As String = ""

    ''' <summary>
    ''' 16-byte key handed to APDU_Authenticate at the start of RFID_Card_Format.
    ''' </summary>
    Private pKey(15) As Byte
    ''' <summary>
    ''' Together with pCommandData, keeps the length and hex of the last reply seen by SendCommand.
    ''' </summary>
    Private pCommandLength As Integer = 0
    Private pCommandData As String = ""
    ''' <summary>
    ''' Hex result of the last ReadData or ReadBulkData. It is only meaningful when that call
    ''' returned 0, since a failed read leaves earlier contents in place.
    ''' </summary>
    Private pDataRead As String = ""
    Private pMilavioInfo As String = ""
    ''' <summary>
    ''' Hex of the shift area loaded by RFID_Card_Shift_Data and walked by readNext.
    ''' </summary>
    Private pShiftData As String = ""
    ''' <summary>
    ''' Size in bytes of file 2 on the card. It starts at the 8kB value and is overwritten whenever
    ''' Card_Size or Card_Model is read. ExportCardData and ImportCardData use it as their length
    ''' limit.
    ''' </summary>
    Private pTotalMemory As Integer = 7678
    ''' <summary>
    ''' Cursor for readNext, counted in hex characters of pShiftData (two per byte), not in bytes.
    ''' </summary>
    Private pPosition As Integer
    ''' <summary>
    ''' Most recent valid shift-start record; later shift-end and trip records copy its data through
    ''' addShiftStartData.
    ''' </summary>
    Private pCurrentShift As ComShift

#Region "Version API"
    ''' <summary>
    ''' Returns the library's version
    ''' </summary>
    ''' <returns>Library version</returns>
    ''' <remarks>
    ''' Gets the library's version (not the vesrion of the RFID device)
    ''' </remarks>
    Public Function LibraryVersion() As String Implements _ComRFID.LibraryVersion
        ' Version of this managed assembly, not of the reader or its native library; NUL
        ' characters are stripped from the text.
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString.Replace(Chr(0), "")
    End Function
#End Region

#Region "CARD INFO"
    ''' <summary>
    ''' Returns the RFID Library's version
    ''' </summary>
    ''' <value>This property is read-only</value>
    ''' <returns>Number value in the format AAA.BB.CCC.DDD</returns>
    Public ReadOnly Property RFID_Library_Version() As String Implements _ComRFID.RFID_Library_Version
        Get
            ' Implicitly converts the UInt32 filled by lib_ver in RFID_Adaptor_Connect to its
            ' decimal text, which is "0" before connecting.
            Return pLibVersion
        End Get
    End Property
    ''' <summary>
    ''' Returns the model of the RFID device
    ''' </summary>
    ''' <value>This property is read-only</value>
    ''' <returns>String with the model of the device</returns>
    Public ReadOnly Property Device_Name() As String Implements _ComRFID.Device_Name
        Get
            Return pDeviceName
        End Get
    End Property
    ''' <summary>
    ''' Returns the RFID device's versrion
    ''' </summary>
    ''' <value>This property is read-only</value>
    ''' <returns>String with the RFID device's version (not the Library version)</returns>
    Public ReadOnly Property Device_Version() As String Implements _ComRFID.Device_Version
        Get
            Return pDeviceVersion
        End Get
    End Property
    ''' <summary>
    ''' Returns the Serial number of the inserted card
    ''' </summary>
    ''' <value>This property is read-only</value>
    ''' <returns>String containing the serila number of the card</returns>
    Public ReadOnly Property Card_Serial() As String Implements _ComRFID.Card_Serial
        Get
            Return pCardSerial
        End Get
    End Property
    ''' <summary>
    ''' Returns the size of the memory of the inserted card.
    ''' </summary>
    ''' <value>This property is read-only</value>
    ''' <returns> 
    ''' "8kB"
    ''' "4kB"
    ''' "2kB"
    ''' "1kB"
    ''' </returns>
    Public ReadOnly Property Card_Size() As String Implements _ComRFID.Card_Size
        Get
            Dim pCardSize As String

            ' Reading this property has a side effect: the size code at hex offset 12 of pCardInfo
            ' also sets pTotalMemory, e.g. "18" gives 3582 bytes and "4kB". It needs at least 14
            ' characters in pCardInfo, as left by a successful GetCardInfo. With the empty string
            ' stored after a failed identification, Substring throws. An unknown code leaves
            ' pTotalMemory as it was.
            If pCardInfo.Substring(12, 2) = "1A" Then
                pTotalMemory = 7678
                pCardSize = "8kB"
            ElseIf pCardInfo.Substring(12, 2) = "18" Then
                pTotalMemory = 3582
                pCardSize = "4kB"
            ElseIf pCardInfo.Substring(12, 2) = "16" Then
                pTotalMemory = 1534
                pCardSize = "2kB"
            ElseIf pCardInfo.Substring(12, 2) = "14" Then
                pTotalMemory = 510
                pCardSize = "1kB"
            Else
                pCardSize = cNONE
            End If

            Return pCardSize
        End Get
    End Property
    ''' <summary>
    ''' Returns the model of the inserted card
    ''' </summary>
    ''' <value>This property is read-only</value>
    ''' <returns>String containing the model of the card</returns>
    Public ReadOnly Property Card_Model() As String Implements _ComRFID.Card_Model
        Get
            Dim pCardSize As String

            ' Same size decoding and pTotalMemory side effect as Card_Size. With an empty
            ' pCardInfo it returns the stored pCardModel, which RFID_Card_Info sets to its error
            ' text on failure. An unknown code returns "???" and leaves pCardModel unchanged.
            If Not pCardInfo = "" Then
                If pCardInfo.Substring(12, 2) = "1A" Then
                    pTotalMemory = 7678
                    pCardModel = "Unformated Mifare DesFire 8kB"
                    pCardSize = pCardModel
                ElseIf pCardInfo.Substring(12, 2) = "18" Then
                    pTotalMemory = 3582
                    pCardModel = "Unformated Mifare DesFire 4kB"
                    pCardSize = pCardModel
                ElseIf pCardInfo.Substring(12, 2) = "16" Then
                    pTotalMemory = 1534
                    pCardModel = "Unformated Mifare DesFire 2kB"
                    pCardSize = pCardModel
                ElseIf pCardInfo.Substring(12, 2) = "14" Then
                    pTotalMemory = 510
                    pCardModel = "Unformated Mifare DesFire 1kB"
                    pCardSize = pCardModel
                Else
                    pCardSize = "???"
                End If
            Else
                pCardSize = pCardModel
            End If

            Return pCardSize
        End Get
    End Property
#End Region

#Region "DRIVER INFO"
    ''' <summary>
    ''' Company name with NUL padding, filled from 11 header bytes by the header parser or through
    ''' the COMPANY setter.
    ''' </summary>
    Private pCompany As String = ""
    ''' <summary>
    ''' Get or set the Driver's ID
    ''' </summary>
    ''' <returns>Returns a maximum of 10 character as String</returns>
    Property DRIVER_ID As String
        Get
            ' All NUL padding and the terminator are stripped, so the stored 11-character form
            ' reads back as at most 10 characters.
            Return pDriver.Replace(Chr(0), "")
        End Get
        Protected Friend Set(value As String)
            ' Input is cut to 10 characters, padded with NUL to 10 and given one more NUL, e.g.
            ' "AB" is stored as "AB" followed by 9 NULs. The header parser, by contrast, fills
            ' pDriver from 6 header bytes.
            If value.Length > 10 Then value = value.Substring(0, 10)
            pDriver = value.PadRight(10, Chr(0)) & Chr(0)
        End Set
    End Property
    Private pDriver As String = ""
    ''' <summary>
    ''' Get or Set the name of the company
    ''' </summary>
    ''' <value>A maximum of 10 characters</value>
    ''' <returns>Returns a maximum of 10 characters as String</returns>
    Public Property COMPANY() As String
        Get
            ' Same NUL stripping as DRIVER_ID, plus a guard for a Nothing field.
            Return If(pCompany Is Nothing, "", pCompany.ToString.Replace(Chr(0), ""))
        End Get
        Protected Friend Set(ByVal value As String)
            If (value.Length > 10) Then value = value.Substring(0, 10)
            ' 11 characters are stored: up to 10 of text, NUL padding and a terminating NUL,
            ' matching the 22 hex characters the header parser reads.
            pCompany = value.PadRight(10, Chr(0)) & Chr(0)
        End Set
    End Property
    ''' <summary>
    ''' Only its length matters: the parser skips 5 reserved bytes (10 hex characters) after the
    ''' driver ID.
    ''' </summary>
    Private pReserved_1(4) As String
    ''' <summary>
    ''' Marker bytes read from the start of the header; all three must match for the header to be
    ''' accepted.
    ''' </summary>
    Private pMilavio(2) As Byte
    ''' <summary>
    ''' Gets or sets the Company's ID
    ''' </summary>
    ''' <value>A maximum of 6 characters</value>
    ''' <returns>Returns a maximum of 6 characters as String</returns>
    Public Property COMPANY_ID() As String
        Get
            Return pCompanyID.Replace(Chr(0), "")
        End Get
        Protected Friend Set(ByVal value As String)
            ' Six characters are kept, NUL-padded, with no extra terminator. This matches the 12
            ' hex characters the parser reads and the six characters fed into the check value.
            If (value.Length > 6) Then value = value.Substring(0, 6)
            pCompanyID = value.PadRight(6, Chr(0))
        End Set
    End Property
    Private pCompanyID As String = ""
    ''' <summary>
    ''' Only its length matters: the parser skips 7 reserved bytes before the starting address.
    ''' </summary>
    Private pReserved_2(6) As Byte
#End Region

#End Region

#Region "MILAVIO FORMAT"
#Region "1.116 format"

    ''' <summary>
    ''' Length in bytes of the shift area as written at format time: file size minus the first data
    ''' address.
    ''' </summary>
    Private pSize As UInt16
    ''' <summary>
    ''' Byte offset in file 2 where the next record would be written, so shift data runs from the
    ''' first data address up to here. A fresh format stores the first data address itself here,
    ''' giving an empty area.
    ''' </summary>
    Private pNextWriteAddress As UInt16

    ''' <summary>
    ''' Six-character device name, together with the minute-resolution time below, of the last
    ''' format, as read from the header.
    ''' </summary>
    Private pDeviceOfLastErase As String = ""
    Private pDateOfLastErase As DateTime

    ''' <summary>
    ''' 8 hex characters of the header check value, compared in the parser against a CRC16 over the
    ''' company ID, the card serial and the owner bit.
    ''' </summary>
    Private pEncrypted As String
#Region "CONFIGURATION FLAGS"
    ''' <summary>
    ''' Header flag byte. Bit 0 is CAN_CLOSE_PREVIOUS_SHIFT, bit 1 OWNER_KEY (also fed into the
    ''' check value), bit 2 an inverted COLLECT_DATA, and bit 3 says a 128-byte full-name block
    ''' follows the header. Bit 4 is IGNORE_OWNER_CODE and bit 5 AUTO_ERASE_KEY.
    ''' </summary>
    Private pConfigurationFlags As Byte
    Property CAN_CLOSE_PREVIOUS_SHIFT() As Boolean
        Get
            Return Convert.ToBoolean(pConfigurationFlags And 1)
        End Get
        Protected Friend Set(value As Boolean)
            ' True is -1 in VB, so value And 1 yields 1 or 0. And binds tighter than Or, so bit 0
            ' is cleared and then replaced while the other bits are kept.
            pConfigurationFlags = pConfigurationFlags And CByte(&HFE) Or (value And 1)
        End Set
    End Property
    Property OWNER_KEY() As Boolean
        Get
            ' Masking leaves 0 or 2, and dividing by 2.0 turns that into 0 or 1 for ToBoolean; the
            ' other flag getters use the same pattern for their bit.
            Return Convert.ToBoolean((pConfigurationFlags And &H2) / CDbl(&H2))
        End Get
        Protected Friend Set(value As Boolean)
            pConfigurationFlags = pConfigurationFlags And CByte(&HFD) Or ((value And 1) << 1)
        End Set
    End Property
    Property COLLECT_DATA() As Boolean
        Get
            ' Inverted: a set bit 2 means data is not collected, so a zeroed flag byte reads as
            ' True.
            Return Not Convert.ToBoolean((pConfigurationFlags And &H4) / CDbl(&H4))
        End Get
        Protected Friend Set(value As Boolean)
            ' Not binds tighter than And, so (Not value) And 1 puts a 1 into bit 2 when value is
            ' False.
            pConfigurationFlags = pConfigurationFlags And CByte(&HFB) Or ((Not value And 1) << 2)
        End Set
    End Property
    Property IGNORE_OWNER_CODE() As Boolean
        Get
            Return Convert.ToBoolean((pConfigurationFlags And &H10) / CDbl(&H10))
        End Get
        Protected Friend Set(value As Boolean)
            pConfigurationFlags = pConfigurationFlags And CByte(&HEF) Or ((value And 1) << 4)
        End Set
    End Property
    Property AUTO_ERASE_KEY() As Boolean
        Get
            Return Convert.ToBoolean((pConfigurationFlags And &H20) / CDbl(&H20))
        End Get
        Protected Friend Set(value As Boolean)
            ' The wider &HFFDF mask still clears only bit 5, because the flag byte never holds
            ' more than 8 bits.
            pConfigurationFlags = pConfigurationFlags And &HFFDF Or ((value And 1) << 5)
        End Set
    End Property
#End Region

    Public ReadOnly Property NEXT_WRITE_ADDRESS() As Integer Implements _ComRFID.NEXT_WRITE_ADDRESS
        Get
            ' Set only by the header parser; RFID_Card_Shift_Data and readNext measure the shift
            ' area with it.
            Return pNextWriteAddress
        End Get
    End Property
    Public ReadOnly Property DEVICE_OF_LAST_ERASE() As String Implements _ComRFID.DEVICE_OF_LAST_ERASE
        Get
            Return pDeviceOfLastErase
        End Get
    End Property
    Public ReadOnly Property DATE_OF_LAST_ERASE() As DateTime Implements _ComRFID.DATE_OF_LAST_ERASE
        Get
            Return pDateOfLastErase
        End Get
    End Property
    Public ReadOnly Property FORMAT_VERSION() As String Implements _ComRFID.FORMAT_VERSION
        Get
            Dim result As String
            If pVersion < 1000 Then
                result = CStr(pVersion \ 100) & "." & CStr(pVersion Mod 100)
            Else
                result = CStr(pVersion \ 10000) & "." & _
                         CStr((pVersion Mod 10000) \ 1000) & "." & _
                         CStr((pVersion Mod 1000) \ 100) & "." & _
                         CStr(pVersion Mod 100)
            End If
            Return result
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Format number read from the header; see FORMAT_VERSION for how it is packed.
    ''' </summary>
    Private pVersion As UInt16
    ''' <summary>
    ''' Checksum word read from the last two header bytes; the parser has already compared this
    ''' value against its own computation.
    ''' </summary>
    Private pChecksum As UInt16

    Friend Const MINIMUM_DATA_LENGTH As Integer = 32

    Friend Const TRIP_NORMAL_LENGTH As Integer = 64
    Friend Const TRIP_CREDIT_LENGTH As Integer = 32
    Friend Const TRIP_EMPTY_LENGTH As Integer = 32

    Friend Const SHIFT_START_LENGTH As Integer = 64
    Friend Const SHIFT_END_LENGTH As Integer = 128

    Friend Const PARAMETERS_LENGTH As Integer = 64

    ''' <summary>
    ''' Size of the fixed block that RFID_Card_Format writes at the start of file 2. The header
    ''' therefore sits at offset 16 and, being PARAMETERS_LENGTH (64) bytes long, ends at 80, the
    ''' default first data address.
    ''' </summary>
    Friend Const NFC_HEADER_LENGTH As Integer = 16
    Friend Const EXTRA_INFO_LENGTH = 128

    ''' <summary>
    ''' Second copy of the first data address, stored near the end of the header.
    ''' </summary>
    Private pStartingAddress As UInt16

    Private pFullName As String = ""
    ''' <summary>
    ''' Reflects the outcome of the last header parse; reading shift data does not change it.
    ''' </summary>
    Public Function isValid() As Boolean Implements _ComRFID.isValid
        Return p_IsValid
    End Function
    ''' <summary>
    ''' Set by readNext whenever a record cannot be decoded or a block is skipped;
    ''' ExportCardDataToString reports it at the end.
    ''' </summary>
    Public Function pagesSkipped() As Boolean Implements _ComRFID.pagesSkipped
        Return p_SkippedPages
    End Function
    Private p_IsValid As Boolean
    ''' <summary>
    ''' Byte offset in file 2 where shift records begin: 80, or 208 when flag bit 3 says a 128-byte
    ''' name block occupies bytes 80 to 207.
    ''' </summary>
    Private p_FirstDataAddress As UInt16
    Private p_SkippedPages As Boolean
    Private p_DriversKey As Boolean
    Public Property FULL_NAME() As String
        Get
            Return pFullName.Replace(Chr(0), "")
        End Get
        Protected Friend Set(ByVal value As String)
            ' Cut to 128 characters, NUL-padded to 128 and terminated with one NUL. The parser
            ' instead loads the 128-byte block as read and normalises its line breaks.
            If (value.Length > 128) Then value = value.Substring(0, 128)
            pFullName = value.PadRight(128, Chr(0)) & Chr(0)
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt on every ValidateGoBD call and filled with the lines whose signature does not match.
    ''' </summary>
    Private pGoBD_Errors As New List(Of String)
    ReadOnly Property GoBD_Errors() As String() Implements _ComRFID.GoBD_Errors
        Get
            Return pGoBD_Errors.ToArray
        End Get
    End Property
#End Region

#Region "COMMANDS"

#Region "COMMON COMMANDS"
    ''' <summary>
    ''' Most command flows start here: the card is activated, and pCardSerial and pDeviceResetInfo
    ''' are refreshed from the reply. Only the native status is returned, and the serial is taken
    ''' from the buffer even when that status is nonzero.
    ''' </summary>
    Friend Function Reset() As Integer

        Dim intStatus As Integer

        intStatus = 0

        Dim buf(200) As Byte
        Dim msgl(200) As Byte

        intStatus = intStatus + rf_DESFire_rst(pDeviceID, pCardType, buf(0), msgl(0))

        ' The whole 201-byte buffer is converted, so pDeviceResetInfo includes trailing unused
        ' bytes rather than stopping at the reply length.
        Dim buf2 As String = ConvertByteArrayToHex(buf)

        pDeviceResetLength = msgl(0)
        pCardSerial = buf2.Substring(0, 14)
        pDeviceResetInfo = buf2.Substring(14)

        Return intStatus
    End Function
    ''' <summary>
    ''' Selects the protocol and then resets so the card is activated under it. Statuses are added,
    ''' and callers read any nonzero total as failure.
    ''' </summary>
    Friend Function SetCardType(ByVal type As CARD_TYPE) As Integer

        Dim intStatus As Integer

        intStatus = 0


        intStatus = intStatus + rf_init_type(pDeviceID, type)

        intStatus = intStatus + Reset()

        Return intStatus
    End Function
    ''' <summary>
    ''' Each antenna change is followed by Reset, so cycling the antenna off and on in
    ''' RFID_Card_Info ends with a freshly activated card.
    ''' </summary>
    Friend Function SetAntenna(ByVal state As ON_OFF) As Integer

        Dim intStatus As Integer

        intStatus = 0


        intStatus = intStatus + rf_antenna_sta(pDeviceID, state)

        intStatus = intStatus + Reset()

        Return intStatus
    End Function
    ''' <summary>
    ''' Only drives the reader light; RFID_Card_Info toggles it between steps as visible progress.
    ''' </summary>
    Friend Function SetLight(ByVal state As ON_OFF) As Integer

        Dim intStatus As Integer

        intStatus = 0


        intStatus = intStatus + rf_light(pDeviceID, state)

        Return intStatus
    End Function

    ''' <summary>
    ''' Exchanges one command and returns three strings: (0) the rf_cos_command status, (1) the
    ''' reply length from msgl(0), and (2) the reply as hex cut to that length. For a reply 00 01
    ''' 02, (1) is "3" and (2) is "000102". Native replies start with the status byte while wrapped
    ''' APDU replies end with a two-byte 91xx trailer, which is why callers check different ends of
    ''' (2).
    ''' </summary>
    Friend Function SendCommand(ByVal command() As Byte, _
                                ByVal len As Integer) As String()

        Dim str(2) As String

        ' Reply buffer of 101 bytes; the hex of the whole buffer is taken and then cut to twice
        ' the reported length.
        Dim buf(100) As Byte
        Dim msgl(100) As Byte

        str(0) += rf_cos_command(pDeviceID, command(0), len, buf(0), msgl(0))
        ' pCommandLength and pCommandData keep the last reply after the call returns.
        pCommandLength = msgl(0)
        str(1) = msgl(0)

        pCommandData = ConvertByteArrayToHex(buf).Substring(0, 2 * pCommandLength)

        str(2) = ConvertByteArrayToHex(buf).Substring(0, 2 * pCommandLength)

        Return str

    End Function
#End Region

#Region "IDENTIFY THE CARD"
    ''' <summary>
    ''' Fetches the card's version data, which may span several frames: while a reply starts with
    ''' "AF" it sends AF again and appends the next frame. All frames, each with its leading status
    ''' byte, are concatenated into pCardInfo. A transport error or any status other than "00" or
    ''' "AF" returns 1 and leaves pCardInfo untouched. Success returns the Reset status.
    ''' </summary>
    Friend Function GetCardInfo() As Integer
        Dim intStatus As Integer
        Dim nRes As Integer
        Dim cmd(0) As Byte
        Dim str(2) As String
        Dim sResult As String = ""

        intStatus = 0

        intStatus = intStatus + Reset()

        cmd = New Byte() {RFID_COMMANDS.Get_Version}

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 2) <> "00" And str(2).Substring(0, 2) <> "AF") Then
            nRes = 1
        Else
            ' str(1) times two equals the length of str(2), so the whole frame, status byte
            ' included, is appended.
            sResult += str(2).Substring(0, CInt(str(1)) * 2)
            While (str(2).Substring(0, 2) = "AF")
                cmd = New Byte() {RFID_STATUS.ADDITIONAL_FRAME}

                str = SendCommand(cmd, cmd.Length)

                If (CInt(str(0)) > 0) Then
                    nRes = 1
                    Return nRes
                ElseIf (str(2).Substring(0, 2) <> "00" And str(2).Substring(0, 2) <> "AF") Then
                    nRes = 1
                    Return nRes
                End If

                sResult += str(2).Substring(0, CInt(str(1)) * 2)
            End While

            pCardInfo = sResult
            nRes = intStatus
        End If

        Return nRes
    End Function

    ''' <summary>
    ''' Lists application IDs with the native command; the reply is a status byte followed by 3
    ''' bytes per application, so the count is (bytes - 1) / 3. For "00" &amp; "010000" &amp;
    ''' "020000" (7 bytes), two IDs are read at hex offsets 2 and 8. A reply holding only the status
    ''' byte ReDims to -1, an empty array, which RFID_Card_Info treats as no application.
    ''' </summary>
    Friend Function GetApplicationIDs() As Integer

        Dim intStatus As Integer
        Dim nRes As Integer
        Dim cmd(0) As Byte
        Dim str(2) As String

        intStatus = 0

        intStatus = intStatus + Reset()

        cmd = New Byte() {RFID_COMMANDS.Get_Applications_IDs}

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 2) <> "00") Then
            nRes = 1
        Else
            ReDim pCardApplicationIDs(CInt((((str(2).Length / 2) - 1) / 3) - 1))
            For i As Integer = 0 To pCardApplicationIDs.Length - 1
                pCardApplicationIDs(i) = str(2).Substring(2 + i * 6, 6)
            Next
            nRes = intStatus
        End If
        Return nRes
    End Function
    ''' <summary>
    ''' Wrapped form of the same listing: class byte 90, command 6A and zero parameters. The reply
    ''' is the IDs followed by the 2-byte trailer, so the count is (bytes - 2) / 3 and IDs start at
    ''' offset 0; e.g. "010000" &amp; "9100" gives one ID. Success requires the last four hex
    ''' characters to be "9100".
    ''' </summary>
    Friend Function APDU_GetApplicationIDs() As Integer
        Dim intStatus As Integer
        Dim nRes As Integer
        Dim cmd() As Byte
        Dim str(2) As String

        intStatus = 0

        intStatus = intStatus + Reset()

        cmd = ConvertHexToByteArray("906A000000")

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(str(2).Length - 4, 4) <> "9100") Then
            nRes = 1
        Else
            ReDim pCardApplicationIDs(((((str(2).Length) / 2) - 2) / 3) - 1)
            For i As Integer = 0 To pCardApplicationIDs.Length - 1
                pCardApplicationIDs(i) = str(2).Substring(0 + i * 6, 6)
            Next
            nRes = intStatus
        End If
        Return nRes
    End Function

    ''' <summary>
    ''' Builds 5A followed by the bytes of id, e.g. "010000" gives 5A 01 00 00, and records id as
    ''' the selected application on a "00" reply. It resets first, so pCardSerial is refreshed.
    ''' </summary>
    Friend Function SelectApplication(ByVal id As String) As Integer

        Dim intStatus As Integer
        Dim nRes As Integer

        Dim val() As Byte
        Dim cmd() As Byte

        Dim str(2) As String

        intStatus = 0

        intStatus = intStatus + Reset()

        val = ConvertHexToByteArray(id)
        ReDim cmd(0 + 1 + (val.Length - 1))

        cmd(0) = RFID_COMMANDS.Select_Application
        For i As Integer = 0 To val.Length - 1
            cmd(0 + 1 + i) = val(i)
        Next

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 2) <> "00") Then
            nRes = 1
        Else
            pCardSelectedApplication = id
            nRes = intStatus
        End If
        Return nRes

    End Function
    ''' <summary>
    ''' id goes in as text between a fixed length byte of 03 and a trailing 00, so it must be
    ''' exactly 6 hex characters for the command to stay well-formed. The reply to a select is only
    ''' the trailer, so it is checked from the start.
    ''' </summary>
    Friend Function APDU_SelectApplication(ByVal id As String) As Integer
        Dim intStatus As Integer
        Dim nRes As Integer
        Dim cmd() As Byte
        Dim str(2) As String

        intStatus = 0

        intStatus = intStatus + Reset()

        cmd = ConvertHexToByteArray("905A000003" & id & "00")

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 4) <> "9100") Then
            nRes = 1
        Else
            pCardSelectedApplication = id
            nRes = intStatus
        End If
        Return nRes
    End Function


    ''' <summary>
    ''' Does not reset, so it acts on the application selected just before; both callers run it
    ''' right after SelectApplication. The reply is a status byte plus one byte per file, e.g.
    ''' "000102" yields "01" and "02".
    ''' </summary>
    Friend Function GetFileIDs() As Integer

        Dim intStatus As Integer
        Dim nRes As Integer
        Dim cmd(0) As Byte
        Dim str(2) As String

        cmd = New Byte() {RFID_COMMANDS.Get_FileIDs}

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 2) <> "00") Then
            nRes = 1
        Else
            ReDim pCardFileIDs(str(2).Length / 2 - 1 - 1)
            For i As Integer = 0 To pCardFileIDs.Length - 1
                pCardFileIDs(i) = str(2).Substring(2 + i * 2, 2)
            Next
            nRes = intStatus
        End If
        Return nRes
    End Function

#End Region

#Region "EXPLORE CARD"
    ''' <summary>
    ''' Does not reset either: it reads the settings of file id in the currently selected
    ''' application and keeps the reply after the status byte in pCardSelectedFileInfo.
    ''' </summary>
    Friend Function GetFileSettings(ByVal id As String) As Integer

        Dim intStatus As Integer
        Dim nRes As Integer

        Dim val() As Byte
        Dim cmd() As Byte

        Dim str(2) As String

        intStatus = 0

        val = ConvertHexToByteArray(id)
        ReDim cmd(0 + 1 + (val.Length - 1))

        cmd(0) = RFID_COMMANDS.Get_FileSettings
        For i As Integer = 0 To val.Length - 1
            cmd(0 + 1 + i) = val(i)
        Next

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 2) <> "00") Then
            nRes = 1
        Else

            pCardSelectedFileID = id
            pCardSelectedFileInfo = str(2).Substring(2)
            nRes = intStatus
        End If
        Return nRes

    End Function
#End Region

#Region "CREATE APPLICATION & FILES"
    ''' <summary>
    ''' The command is laid out as CA, the application ID bytes, the settings bytes and one byte
    ''' with the file count; files goes through hex and back to give exactly one byte.
    ''' </summary>
    Friend Function CreateApplicationID(ByVal id As String, _
                                        ByVal settings As String, _
                                        ByVal files As Byte) As Integer

        Dim intStatus As Integer
        Dim nRes As Integer

        Dim val1() As Byte
        Dim val2() As Byte
        Dim val3() As Byte
        Dim cmd() As Byte

        Dim str(2) As String

        intStatus = 0

        val1 = ConvertHexToByteArray(id)
        val2 = ConvertHexToByteArray(settings)
        val3 = ConvertHexToByteArray(convertByteToHex(files))
        ReDim cmd(0 + 1 + val1.Length + val2.Length + val3.Length - 1)

        cmd(0) = RFID_COMMANDS.Create_Application
        For i As Integer = 0 To val1.Length - 1
            cmd(0 + 1 + i) = val1(i)
        Next
        For i As Integer = 0 To val2.Length - 1
            cmd(0 + 1 + val1.Length + i) = val2(i)
        Next
        For i As Integer = 0 To val3.Length - 1
            cmd(0 + 1 + val1.Length + val2.Length + i) = val3(i)
        Next

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 2) <> "00") Then
            nRes = 1
        Else
            nRes = intStatus
        End If
        Return nRes

    End Function
    ''' <summary>
    ''' The length byte 0E fixes the data at 14 bytes: 3 ID bytes, 1 settings byte and the 10 fixed
    ''' bytes that follow, with the final 00 as the expected-length byte. id must therefore be 6 hex
    ''' characters and settings 2.
    ''' </summary>
    Friend Function APDU_CreateApplicationID(ByVal id As String, _
                                            ByVal settings As String) As Integer

        Dim intStatus As Integer
        Dim nRes As Integer
        Dim cmd() As Byte
        Dim str(2) As String

        intStatus = 0

        cmd = ConvertHexToByteArray("90ca00000e" & id & settings & "2110e1d276000085010100")

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 4) <> "9100") Then
            nRes = 1
        Else
            nRes = intStatus
        End If
        Return nRes
    End Function

    ''' <summary>
    ''' Creates a data file with CD, the file number, settings, access bytes and a 3-byte size.
    ''' Sizes are written low byte first, e.g. "0F0000" is 15 bytes and "FE1D00" is 0x1DFE = 7678,
    ''' the 8kB pTotalMemory.
    ''' </summary>
    Friend Function CreateFile(ByVal id As Byte, _
                               ByVal settings As String, _
                               ByVal access As String, _
                               ByVal size As String) As Integer

        Dim intStatus As Integer
        Dim nRes As Integer

        Dim val1() As Byte
        Dim val2() As Byte
        Dim val3() As Byte
        Dim val4() As Byte
        Dim cmd() As Byte

        Dim str(2) As String

        intStatus = 0

        val1 = ConvertHexToByteArray(convertByteToHex(id))
        val2 = ConvertHexToByteArray(settings)
        val3 = ConvertHexToByteArray(access)
        val4 = ConvertHexToByteArray(size)

        ReDim cmd(0 + 1 + val1.Length + val2.Length + val3.Length + val4.Length - 1)

        cmd(0) = RFID_COMMANDS.Create_StdDataFile
        For i As Integer = 0 To val1.Length - 1
            cmd(0 + 1 + i) = val1(i)
        Next
        For i As Integer = 0 To val2.Length - 1
            cmd(0 + 1 + val1.Length + i) = val2(i)
        Next
        For i As Integer = 0 To val3.Length - 1
            cmd(0 + 1 + val1.Length + val2.Length + i) = val3(i)
        Next
        For i As Integer = 0 To val4.Length - 1
            cmd(0 + 1 + val1.Length + val2.Length + val3.Length + i) = val4(i)
        Next

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 2) <> "00") Then
            nRes = 1
        Else
            nRes = intStatus
        End If
        Return nRes
    End Function
    ''' <summary>
    ''' Native-mode variant that always creates the 8kB layout for file 2, whatever the card size.
    ''' </summary>
    Friend Function CreateFiles() As Integer
        Dim intStatus As Integer
        intStatus = 0
        intStatus += CreateFile(1, "00", "EEEE", "0F0000")
        intStatus += CreateFile(2, "00", "EEEE", "FE1D00")

        Return intStatus
    End Function


    ''' <summary>
    ''' Length byte 09 covers 1 file-number byte, 2 bytes of iso, 1 of settings, 2 of access and 3
    ''' of size, so callers must pass 4, 2, 4 and 6 hex characters.
    ''' </summary>
    Friend Function APDU_CreateFile(ByVal id As Byte, _
                               ByVal iso As String, _
                               ByVal settings As String, _
                               ByVal access As String, _
                               ByVal size As String) As Integer

        Dim intStatus As Integer
        Dim nRes As Integer
        Dim cmd() As Byte
        Dim str(2) As String

        intStatus = 0

        cmd = ConvertHexToByteArray("90cd000009" & convertByteToHex(id) & iso & settings & access & size & "00")

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 4) <> "9100") Then
            nRes = 1
        Else
            nRes = intStatus
        End If
        Return nRes
    End Function
    ''' <summary>
    ''' File 1 gets 15 bytes, and file 2 is sized from Card_Size so that it equals pTotalMemory for
    ''' that card: FE0D00 = 3582, FE0500 = 1534, FE0100 = 510. An unknown size code creates no file
    ''' 2 and adds nothing to the status. Card_Size needs pCardInfo from an earlier identification.
    ''' </summary>
    Friend Function APDU_CreateFiles() As Integer
        Dim intStatus As Integer
        intStatus = 0

        intStatus += APDU_CreateFile(1, "03E1", "00", "EEEE", "0F0000")
        If Card_Size = "8kB" Then
            intStatus += APDU_CreateFile(2, "04E1", "00", "EEEE", "FE1D00")
        ElseIf Card_Size = "4kB" Then
            intStatus += APDU_CreateFile(2, "04E1", "00", "EEEE", "FE0D00")
        ElseIf Card_Size = "2kB" Then
            intStatus += APDU_CreateFile(2, "04E1", "00", "EEEE", "FE0500")
        ElseIf Card_Size = "1kB" Then
            intStatus += APDU_CreateFile(2, "04E1", "00", "EEEE", "FE0100")
        End If

        Return intStatus
    End Function
#End Region

#Region "DELETE APPLICATION & FILES"
    ''' <summary>
    ''' The command is DA followed by the ID bytes taken straight from the hex text.
    ''' </summary>
    Friend Function DeleteApplication(ByVal id As String) As Integer

        Dim intStatus As Integer
        Dim nRes As Integer

        Dim cmd() As Byte

        Dim str(2) As String

        intStatus = 0

        cmd = ConvertHexToByteArray("DA" & id)

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 2) <> "00") Then
            nRes = 1
        Else
            nRes = intStatus
        End If
        Return nRes
    End Function
    ''' <summary>
    ''' DF followed by the file number byte; success is a "00" status.
    ''' </summary>
    Friend Function DeleteFile(ByVal id As Byte) As Integer

        Dim intStatus As Integer
        Dim nRes As Integer

        Dim val1() As Byte
        Dim cmd() As Byte

        Dim str(2) As String

        intStatus = 0

        val1 = ConvertHexToByteArray(convertByteToHex(id))
        ReDim cmd(0 + 1 + (val1.Length - 1))

        cmd(0) = RFID_COMMANDS.DeleteFile
        For i As Integer = 0 To val1.Length - 1
            cmd(0 + 1 + i) = val1(i)
        Next

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 2) <> "00") Then
            nRes = 1
        Else
            nRes = intStatus
        End If
        Return nRes
    End Function

#End Region

#Region "WRITE DATA"
    ''' <summary>
    ''' Splits hex data into 8-byte writes (16 hex characters), because WriteData refuses more than
    ''' 15 bytes. Offsets and lengths go out as 3-byte little-endian hex: InvertEndian32 swaps the
    ''' byte order so the first 6 characters hold the low bytes, e.g. offset 16 becomes "100000". 20
    ''' bytes at offset 16 become writes of 8, 8 and 4 bytes at 16, 24 and 32. It stops at the first
    ''' failing write, leaving earlier chunks on the card. Empty data writes nothing and returns 0.
    ''' </summary>
    Friend Function WriteBulkData(ByVal id As Byte, _
                                  ByVal offset As Integer, _
                                  ByVal data As String) As Integer
        Dim intStatus As Integer
        Dim strData As String = data
        Dim intOffset As Integer = offset
        Dim s As Integer = 8

        intStatus = 0
        While (strData.Length > 0)
            If (strData.Length >= s * 2) Then
                intStatus = WriteData(id, _
                 ConvertLongToHex(InvertEndian32(intOffset)).Substring(0, 6), _
                 ConvertLongToHex(InvertEndian32(s)).Substring(0, 6), _
                 strData.Substring(0, s * 2))
                If (intStatus <> 0) Then
                    Return intStatus
                End If
                strData = strData.Substring(s * 2)
                intOffset = intOffset + s
            Else
                ' The length is given in bytes, half the remaining hex characters, so data must
                ' have an even number of hex characters.
                intStatus = WriteData(id, _
                 ConvertLongToHex(InvertEndian32(intOffset)).Substring(0, 6), _
                 ConvertLongToHex(InvertEndian32(strData.Length / 2)).Substring(0, 6), _
                 strData)
                If (intStatus <> 0) Then
                    Return intStatus
                End If
                strData = ""
            End If
        End While


        Return intStatus
    End Function
    ''' <summary>
    ''' Writes one chunk with command 3D, the file number, offset, length and data. The length is
    ''' turned back into a number by appending a zero byte and swapping the byte order, the reverse
    ''' of WriteBulkData's encoding. A length over 15 bytes returns 1 before anything is sent.
    ''' </summary>
    Friend Function WriteData(ByVal id As Byte, _
                              ByVal offset As String, _
                              ByVal len As String, _
                              ByVal data As String) As Integer

        Dim intStatus As Integer
        Dim nRes As Integer

        Dim val1() As Byte
        Dim val2() As Byte
        Dim val3() As Byte
        Dim val4() As Byte
        Dim cmd() As Byte

        Dim str(2) As String

        intStatus = 0

        Dim newLen As UInteger = InvertEndian32(ConvertHexToLong(len & "00"))
        Dim newOffset As UInteger = InvertEndian32(ConvertHexToLong(offset & "00"))

        If newLen > 15 Then
            Return 1
        End If

        val1 = ConvertHexToByteArray(convertByteToHex(id))
        val2 = ConvertHexToByteArray(offset)
        val3 = ConvertHexToByteArray(len)
        val4 = ConvertHexToByteArray(data)

        ReDim cmd(0 + 1 + val1.Length + val2.Length + val3.Length + val4.Length - 1)

        cmd(0) = RFID_COMMANDS.Write_Data
        For i As Integer = 0 To val1.Length - 1
            cmd(0 + 1 + i) = val1(i)
        Next
        For i As Integer = 0 To val2.Length - 1
            cmd(0 + 1 + val1.Length + i) = val2(i)
        Next
        For i As Integer = 0 To val3.Length - 1
            cmd(0 + 1 + val1.Length + val2.Length + i) = val3(i)
        Next
        For i As Integer = 0 To val4.Length - 1
            cmd(0 + 1 + val1.Length + val2.Length + val3.Length + i) = val4(i)
        Next

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 2) <> "00") Then
            nRes = 1
        Else
            nRes = intStatus
        End If
        Return nRes

    End Function
    ''' <summary>
    ''' Sends the same byte sequence as WriteData, built by concatenating hex text, without decoding
    ''' or checking the length; offset and len must already be 3-byte little-endian hex.
    ''' </summary>
    Friend Function APDU_WriteData(ByVal id As Byte, _
                                   ByVal offset As String, _
                                   ByVal len As String, _
                                   ByVal data As String) As Integer

        Dim intStatus As Integer
        Dim nRes As Integer
        Dim cmd() As Byte
        Dim str(2) As String

        intStatus = 0


        cmd = ConvertHexToByteArray("3D" & convertByteToHex(id) & offset & len & data)

        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 2) <> "00") Then
            nRes = 1
        Else
            nRes = intStatus
        End If
        Return nRes
    End Function

#End Region

#Region "READ DATA"
    ''' <summary>
    ''' Reads len bytes from file id in 32-byte chunks, below ReadData's 59-byte limit, and leaves
    ''' the joined hex in pDataRead. For 64 bytes at offset 16 it reads 32 bytes at 16 and 32 at 48.
    ''' A len of 0 sets pDataRead to "". On a failed chunk it returns at once, and pDataRead then
    ''' does not hold the joined data.
    ''' </summary>
    Friend Function ReadBulkData(ByVal id As Byte, _
                                  ByVal offset As Integer, _
                                  ByVal len As Integer) As Integer
        Dim intStatus As Integer
        Dim intOffset As Integer = offset
        Dim intLen As Integer = len
        Dim strOutput As String = ""
        Dim s As Integer = 32

        intStatus = 0
        While (intLen > 0)
            If (intLen >= s) Then
                intStatus = ReadData(id, _
                                     ConvertLongToHex(InvertEndian32(intOffset)).Substring(0, 6), _
                                     ConvertLongToHex(InvertEndian32(s)).Substring(0, 6))
                If (intStatus <> 0) Then
                    Return intStatus
                End If
                strOutput += pDataRead
                intLen -= s
                intOffset += s
            Else
                intStatus = ReadData(id, _
                                     ConvertLongToHex(InvertEndian32(intOffset)).Substring(0, 6), _
                                     ConvertLongToHex(InvertEndian32(intLen)).Substring(0, 6))
                If (intStatus <> 0) Then
                    Return intStatus
                End If
                strOutput += pDataRead
                intLen = 0
            End If
        End While

        pDataRead = strOutput
        Return intStatus
    End Function
    ''' <summary>
    ''' Sends BD, the file number, offset and length, decoding the length as WriteData does and
    ''' refusing more than 59 bytes. On success pDataRead gets the reply minus its leading status
    ''' byte, so a 33-byte reply gives 64 hex characters.
    ''' </summary>
    Friend Function ReadData(ByVal id As Byte, _
                             ByVal offset As String, _
                             ByVal len As String) As Integer

        Dim intStatus As Integer
        Dim nRes As Integer

        Dim val1() As Byte
        Dim val2() As Byte
        Dim val3() As Byte
        Dim cmd() As Byte

        Dim str(2) As String

        intStatus = 0

        Dim newLen As UInteger = InvertEndian32(ConvertHexToLong(len & "00"))
        Dim newOffset As UInteger = InvertEndian32(ConvertHexToLong(offset & "00"))

        If newLen > 59 Then
            Return 1
        End If

        val1 = ConvertHexToByteArray(convertByteToHex(id))
        val2 = ConvertHexToByteArray(offset)
        val3 = ConvertHexToByteArray(len)

        ReDim cmd(0 + 1 + val1.Length + val2.Length + val3.Length - 1)

        cmd(0) = RFID_COMMANDS.Read_Data
        For i As Integer = 0 To val1.Length - 1
            cmd(0 + 1 + i) = val1(i)
        Next
        For i As Integer = 0 To val2.Length - 1
            cmd(0 + 1 + val1.Length + i) = val2(i)
        Next
        For i As Integer = 0 To val3.Length - 1
            cmd(0 + 1 + val1.Length + val2.Length + i) = val3(i)
        Next


        str = SendCommand(cmd, cmd.Length)

        If (CInt(str(0)) > 0) Then
            nRes = 1
        ElseIf (str(2).Substring(0, 2) <> "00") Then
            nRes = 1
        Else
            pDataRead = str(2).Substring(2, (CDbl(str(1)) - 1) * 2)
            nRes = intStatus
        End If
        Return nRes
    End Function

#End Region

#Region "AUTHENTICATE"
    ''' <summary>
    ''' Resets and then lets the native library run the whole authentication with the key bytes
    ''' starting at curkey(0); the library's status is returned as is.
    ''' </summary>
    Friend Function Authenticate(ByVal curkey() As Byte) As Integer

        Reset()

        Authenticate = rf_UC_authentication(pDeviceID, curkey(0))

    End Function
    ''' <summary>
    ''' No reset here, so it relies on an authentication done just before in the same session.
    ''' </summary>
    Friend Function Changekey(ByVal newkey() As Byte) As Integer

        Changekey = rf_UC_changekey(pDeviceID, newkey(0))

    End Function

    ''' <summary>
    ''' Managed three-pass authentication. Sending 1A 00 returns the card's encrypted challenge,
    ''' which is decrypted with des_decrypt and rotated left one byte (0102030405060708 becomes
    ''' 0203040506070801). The fixed RndA is prepended and the 16 bytes, encrypted with
    ''' Encrypt_3DES_CBC, are sent after AF. The session key is RndA bytes 0-3, rotated bytes 0-3,
    ''' RndA bytes 4-7, rotated bytes 4-7. Only the transport status is checked.
    ''' </summary>
    Friend Function APDU_Authenticate(ByVal key() As Byte) As Integer
        Dim intStatus As Integer
        Dim str(2) As String
        Dim cmd() As Byte
        Dim RndB As String = ""

        str(0) = Reset().ToString

        cmd = ConvertHexToByteArray("1A00")

        str = SendCommand(cmd, cmd.Length)

        If (str(0) <> 0) Then
            intStatus = str(0)
            Return intStatus
        End If

        ' The reply's first byte is the status, so the challenge starts at hex offset 2.
        RndB = str(2).Substring(2)

        Dim RndB_Decrypted As String
        Dim RndBShift As String
        Dim RndA As String
        Dim RndCombined As String

        RndB_Decrypted = Decrypt(RndB, key)
        RndBShift = RndB_Decrypted.Substring(2) & RndB_Decrypted.Substring(0, 2)

        RndA = "1122334455667788"
        RndCombined = RndA & RndBShift
        RndB = Encrypt_3DES_CBC(RndCombined, key)

        cmd = ConvertHexToByteArray("AF" & RndB)

        str = SendCommand(cmd, cmd.Length)

        If (str(0) <> 0) Then
            intStatus = str(0)
            Return intStatus
        End If

        RndB = str(2).Substring(2)

        pSessionKey = RndA.Substring(0, 8) & RndBShift.Substring(0, 8) & RndA.Substring(8) & RndBShift.Substring(8)

        intStatus = CInt(str(0))

        Return intStatus

    End Function
    ''' <summary>
    ''' Builds the key-change block from the new key, the CRC16 of old XOR new, the CRC16 of the new
    ''' key and four zero bytes, encrypted under pSessionKey, so APDU_Authenticate must have
    ''' succeeded first. Encrypt_3DES_CBC runs without padding, so this block must come out a whole
    ''' number of 8-byte units. The card is reset afterwards and the two statuses are added.
    ''' </summary>
    Friend Function APDU_ChangeKey(ByVal oldkey() As Byte, _
                                   ByVal newkey() As Byte) As Integer


        Dim str(2) As String
        Dim cmd() As Byte

        Dim strNew As String = ConvertByteArrayToHex(newkey)
        Dim strOld As String = ConvertByteArrayToHex(XOR_Arrays(ConvertHexToByteArray(ConvertByteArrayToHex(oldkey)), ConvertHexToByteArray(strNew)))

        Dim strKey As String = strNew & CRC16(strOld) & CRC16(strNew) & "00000000"
        Dim strKeyEncrypted As String = Encrypt_3DES_CBC(strKey, ConvertHexToByteArray(pSessionKey))

        Dim HexCmd As String = "C4" & strKeyEncrypted

        cmd = ConvertHexToByteArray(HexCmd)
        str = SendCommand(cmd, HexCmd.Length / 2)

        str(0) = CInt(str(0)) + Reset()

        Return CInt(str(0))

    End Function

    ''' <summary>
    ''' Sends FC, the FormatPICC code, and then resets. RFID_Card_Format runs it after selecting
    ''' application 000000 and authenticating, and recreates its application and files afterwards.
    ''' </summary>
    Friend Function APDU_FormatPICC() As Integer

        Dim str() As String

        str = SendCommand(ConvertHexToByteArray("FC"), 1)

        str(0) = CInt(str(0)) + Reset()

        Return CInt(str(0))

    End Function

#End Region

#Region "ENCRYPTION"
    ''' <summary>
    ''' AES in CBC mode with a fixed 16-byte IV and no padding, so the hex input must be a whole
    ''' number of 16-byte blocks and the key 16, 24 or 32 bytes; otherwise the algorithm throws. The
    ''' output length equals the input length, which the final Substring keeps.
    ''' </summary>
    Friend Function Encrypt_AES_CBC(ByVal strPlainText As String, ByVal key As Byte()) As String

        Dim objMemoryStream As New MemoryStream()

        Dim IV() As Byte = {&H91, &HD3, &HD1, &HF8, &H60, &H24, &HE4, &H9F, _
                            &HE, &H35, &H31, &H42, &H58, &HB3, &H57, &HA8}

        Dim objRijndaelManaged As New AesManaged()
        objRijndaelManaged.Padding = PaddingMode.None
        objRijndaelManaged.Mode = CipherMode.CBC

        objRijndaelManaged.IV = IV
        objRijndaelManaged.Key = key
        Dim objCryptoStream As New CryptoStream(objMemoryStream, _
           objRijndaelManaged.CreateEncryptor(), _
           CryptoStreamMode.Write)

        Dim byteStringToEncrypt() As Byte = ConvertHexToByteArray(strPlainText)
        objCryptoStream.Write(byteStringToEncrypt, 0, byteStringToEncrypt.Length)
        objCryptoStream.FlushFinalBlock()

        Dim byteCipherText(CInt(objMemoryStream.Length - 1)) As Byte
        objMemoryStream.Position = 0
        objMemoryStream.Read(byteCipherText, 0, CInt(objMemoryStream.Length))

        objMemoryStream.Close()
        objCryptoStream.Close()

        Return ConvertByteArrayToHex(byteCipherText).Substring(0, byteStringToEncrypt.Length * 2)

    End Function
    ''' <summary>
    ''' Inverse of Encrypt_AES_CBC, using the same IV and the same whole-block rule on the cipher
    ''' text.
    ''' </summary>
    Friend Function Decrypt_AES_CBC(ByVal strCipherText As String, ByVal key As Byte()) As String

        Dim objMemoryStream As New MemoryStream()

        Dim IV() As Byte = {&H91, &HD3, &HD1, &HF8, &H60, &H24, &HE4, &H9F, _
                            &HE, &H35, &H31, &H42, &H58, &HB3, &H57, &HA8}

        Dim objRijndaelManaged As New AesManaged()
        objRijndaelManaged.Padding = PaddingMode.None
        objRijndaelManaged.Mode = CipherMode.CBC

        objRijndaelManaged.IV = IV
        objRijndaelManaged.Key = key
        Dim objCryptoStream As New CryptoStream(objMemoryStream, _
           objRijndaelManaged.CreateDecryptor(), _
           CryptoStreamMode.Write)

        Dim byteCipherText() As Byte = ConvertHexToByteArray(strCipherText)
        objCryptoStream.Write(byteCipherText, 0, byteCipherText.Length)
        objCryptoStream.FlushFinalBlock()

        Dim byteSrtPlainText(CInt(objMemoryStream.Length - 1)) As Byte
        objMemoryStream.Position = 0
        objMemoryStream.Read(byteSrtPlainText, 0, CInt(objMemoryStream.Length))

        objMemoryStream.Close()
        objCryptoStream.Close()

        Return ConvertByteArrayToHex(byteSrtPlainText).Substring(0, byteCipherText.Length * 2)

    End Function
    ''' <summary>
    ''' 3DES in CBC mode with a fixed 8-byte IV and no padding, so input must be whole 8-byte
    ''' blocks. The non-public _NewEncryptor factory of TripleDESCryptoServiceProvider is called by
    ''' reflection with the raw key, the current mode (CBC by default), the IV, the feedback size
    ''' and a direction flag of 0 for encrypt. This bypasses the checks made by the public Key
    ''' property. Padding is set on the same instance whose factory is invoked.
    ''' </summary>
    Friend Function Encrypt_3DES_CBC(ByVal strPlainText As String, ByVal key As Byte()) As String

        Dim IV() As Byte = {&H91, &HD3, &HD1, &HF8, &H60, &H24, &HE4, &H9F}

        Dim alg As TripleDES = TripleDES.Create

        alg.Padding = PaddingMode.None

        Dim cipherStream As New MemoryStream

        Dim des2 As TripleDESCryptoServiceProvider = DirectCast(alg, TripleDESCryptoServiceProvider)
        Dim t As Type = des2.GetType

        Dim CreateEncryptor As MethodInfo = t.GetMethod _
        ("_NewEncryptor", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Mono has no _NewEncryptor: encrypt through the reader library there.
        If CreateEncryptor Is Nothing Then Return Encrypt(strPlainText, key)
        Dim args(4) As Object
        args.SetValue(key, 0)
        args.SetValue(des2.Mode, 1)
        args.SetValue(IV, 2)
        args.SetValue(des2.FeedbackSize, 3)
        args.SetValue(0, 4)
        Dim transform As ICryptoTransform = _
                    DirectCast(CreateEncryptor.Invoke(des2, args), ICryptoTransform)

        Dim enc As New System.Security.Cryptography.CryptoStream _
        (cipherStream, _
         transform, _
         System.Security.Cryptography.CryptoStreamMode.Write)

        Dim byteStringToEncrypt() As Byte = ConvertHexToByteArray(strPlainText)
        enc.Write(byteStringToEncrypt, 0, byteStringToEncrypt.Length)
        enc.FlushFinalBlock()

        Dim byteCipherText(CInt(cipherStream.Length - 1)) As Byte
        cipherStream.Position = 0
        cipherStream.Read(byteCipherText, 0, CInt(cipherStream.Length))

        cipherStream.Close()
        enc.Close()

        Return ConvertByteArrayToHex(byteCipherText).Substring(0, byteStringToEncrypt.Length * 2)

    End Function
    ''' <summary>
    ''' Same construction as Encrypt_3DES_CBC, but the direction flag of 1 makes the transform
    ''' decrypt; the local names still say encrypt.
    ''' </summary>
    Friend Function Decrypt_3DES_CBC(ByVal strCipherText As String, ByVal key As Byte()) As String

        Dim IV() As Byte = {&H91, &HD3, &HD1, &HF8, &H60, &H24, &HE4, &H9F}

        Dim alg As TripleDES = TripleDES.Create

        alg.Padding = PaddingMode.None

        Dim cipherStream As New MemoryStream

        Dim des2 As TripleDESCryptoServiceProvider = DirectCast(alg, TripleDESCryptoServiceProvider)
        Dim t As Type = des2.GetType

        Dim CreateEncryptor As MethodInfo = t.GetMethod _
        ("_NewEncryptor", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim args(4) As Object
        args.SetValue(key, 0)
        args.SetValue(des2.Mode, 1)
        args.SetValue(IV, 2)
        args.SetValue(des2.FeedbackSize, 3)
        args.SetValue(1, 4)
        Dim transform As ICryptoTransform = _
                    DirectCast(CreateEncryptor.Invoke(des2, args), ICryptoTransform)

        Dim enc As New System.Security.Cryptography.CryptoStream _
        (cipherStream, _
         transform, _
         System.Security.Cryptography.CryptoStreamMode.Write)

        Dim byteStringToEncrypt() As Byte = ConvertHexToByteArray(strCipherText)
        enc.Write(byteStringToEncrypt, 0, byteStringToEncrypt.Length)
        enc.FlushFinalBlock()

        Dim byteCipherText(CInt(cipherStream.Length - 1)) As Byte
        cipherStream.Position = 0
        cipherStream.Read(byteCipherText, 0, CInt(cipherStream.Length))

        cipherStream.Close()
        enc.Close()

        Return ConvertByteArrayToHex(byteCipherText).Substring(0, byteStringToEncrypt.Length * 2)

    End Function

    ''' <summary>
    ''' Encrypts through the native des_encrypt into an output of the same length as the input; any
    ''' nonzero library status returns "".
    ''' </summary>
    Friend Function Encrypt(ByVal data As String, _
                            ByVal key() As Byte) As String

        Dim val1() As Byte
        val1 = ConvertHexToByteArray(data)
        Dim val2(val1.Length - 1) As Byte

        If des_encrypt(val2(0), val1(0), val1.Length, key(0), key.Length) <> 0 Then
            Return ""
        End If

        Return ConvertByteArrayToHex(val2)

    End Function
    ''' <summary>
    ''' Native counterpart used by APDU_Authenticate to decrypt the card's challenge; a nonzero
    ''' status returns "".
    ''' </summary>
    Friend Function Decrypt(ByVal data As String, _
                            ByVal key() As Byte) As String

        Dim val1() As Byte
        val1 = ConvertHexToByteArray(data)
        Dim val2(val1.Length - 1) As Byte

        If des_decrypt(val2(0), val1(0), val1.Length, key(0), key.Length) <> 0 Then
            Return ""
        End If

        Return ConvertByteArrayToHex(val2)

    End Function
#End Region

#End Region

#Region "PROPERTIES"

#Region "GENERAL"
    ''' <summary>
    ''' Connects to the RFID adaptor
    ''' </summary>
    ''' <returns>
    ''' 0=OK
    ''' 1=Not a Milavio Adaptor
    ''' </returns>
    Public Function RFID_Adaptor_Connect() As Integer Implements _ComRFID.RFID_Adaptor_Connect

        ' Reads the library version, opens reader index 0, and reads the device name and model
        ' text. The adaptor is accepted only if the model text contains the expected identifier,
        ' compared without case by upper-casing both sides. A rejected adaptor gets its light
        ' switched off and its port closed, and 1 is returned; an accepted one gets its light on
        ' and the summed statuses are returned.
        Dim intStatus As Integer
        Dim buf(), buf2(), msgl() As Byte


        intStatus = 0
        ReDim buf(20)
        ReDim msgl(20)
        ReDim buf2(20)

        intStatus = intStatus + lib_ver(pLibVersion)

        pUSB = rf_init_usb(0)

        intStatus = intStatus + rf_get_device_name(0, buf(0), 10)

        ' The system default encoding turns the bytes into text; NULs from unused buffer space are
        ' removed afterwards.
        pDeviceName = New String(System.Text.Encoding.Default.GetChars(buf))
        pDeviceName = pDeviceName.Replace(Chr(0), "")

        ' A fresh zeroed buffer, so leftover name bytes do not leak into the model text.
        ReDim buf(20)


        intStatus = intStatus + rf_get_model(0, buf(0), msgl(0))

        pDeviceLength = msgl(0)

        pDeviceVersion = New String(System.Text.Encoding.Default.GetChars(buf))

        pDeviceVersion = pDeviceVersion.Replace(Chr(0), "")

        If Not pDeviceVersion.ToUpper.Contains("SMRF800809".ToUpper) Then
            intStatus = SetLight(ON_OFF.DISABLE)
            intStatus = rf_ClosePort(pUSB)
            ' The port is already closed at this point, so callers must connect again before any
            ' other call.
            Return 1
        End If


        intStatus = intStatus + SetLight(ON_OFF.ENABLE)

        Return intStatus

    End Function
    ''' <summary>
    ''' Disconnects from the RFID adaptor
    ''' </summary>
    ''' <returns>
    ''' 0=Connection closed successfully
    ''' 1=An error occured while tring to close the connection with the RFID adaptor
    ''' </returns>
    Public Function RFID_Adaptor_Disconnect() As Integer Implements _ComRFID.RFID_Adaptor_Disconnect
        ' Closes the handle opened in RFID_Adaptor_Connect and returns the library's status.
        RFID_Adaptor_Disconnect = rf_ClosePort(pUSB)
    End Function

    ''' <summary>
    ''' Searches and identifies the RFID card
    ''' </summary>
    Public Function RFID_Card_Info() As Integer Implements _ComRFID.RFID_Card_Info

        ' Identifies the card in the field in a fixed order: light and antenna cycling with 200 ms
        ' pauses, ISO14443A selection, a version read, the application listing, selection of the
        ' first application and the file listing. The header is parsed only when every status so
        ' far is 0. Statuses are summed throughout, and 1 is returned when no application list is
        ' available.
        Dim intStatus As Integer
        Dim nRes As Integer

        intStatus = 0

        intStatus = intStatus + SetLight(ON_OFF.DISABLE)

        System.Threading.Thread.Sleep(200)

        intStatus = intStatus + SetAntenna(ON_OFF.DISABLE)
        intStatus = intStatus + SetAntenna(ON_OFF.ENABLE)

        intStatus = intStatus + SetLight(ON_OFF.ENABLE)

        System.Threading.Thread.Sleep(200)

        intStatus = intStatus + SetCardType(CARD_TYPE.ISO14443A) 'RFID_CARD_TYPE_TYPEA

        intStatus = intStatus + SetLight(ON_OFF.DISABLE)

        System.Threading.Thread.Sleep(200)


        intStatus = intStatus + GetCardInfo()

        ' A failed identification replaces the model text with an error and clears pCardInfo, so
        ' Card_Model reports the error; the flow still goes on to list applications.
        If (intStatus > 0) Then
            pCardModel = "Error! Unknown Card Model."
            pCardInfo = ""
        End If


        intStatus = intStatus + SetLight(ON_OFF.ENABLE)

        System.Threading.Thread.Sleep(200)

        intStatus = intStatus + GetApplicationIDs()

        ' GetApplicationIDs leaves the old array in place when it fails, so these checks only
        ' catch a card never listed or one without applications.
        If (pCardApplicationIDs Is Nothing) Then
            nRes = 1
        ElseIf (pCardApplicationIDs.Count = 0) Then
            nRes = 1
        Else
            intStatus = intStatus + SelectApplication(pCardApplicationIDs(0))
            intStatus = intStatus + GetFileIDs()

            intStatus = intStatus + SetLight(ON_OFF.DISABLE)

            System.Threading.Thread.Sleep(200)

            ' The header is parsed only after a clean identification; otherwise the header fields
            ' keep their earlier values.
            If (intStatus = 0) Then
                intStatus = intStatus + RFID_Card_Milavio_Info()
            End If

            intStatus = intStatus + SetLight(ON_OFF.ENABLE)

            System.Threading.Thread.Sleep(200)

            nRes = intStatus
        End If
        Return nRes
    End Function


#End Region

#Region "EMPLOYEE TAXI"
    ''' <summary>
    ''' Reads the 64-byte header that follows the 16-byte block at the start of file 2 and hands its
    ''' hex to the parsing overload.
    ''' </summary>
    Friend Function RFID_Card_Milavio_Info() As Integer

        Dim intStatus As Integer

        intStatus = 0


        intStatus = ReadBulkData(2, NFC_HEADER_LENGTH, PARAMETERS_LENGTH)


        If (intStatus <> 0) Then
            Return intStatus
        End If

        Return RFID_Card_Milavio_Info(pDataRead)

    End Function
    ''' <summary>
    ''' Parses a 64-byte header given as 128 hex characters. It checks the marker bytes first, then
    ''' a checksum over the first 62 bytes against the last two, then reads the fields and ends with
    ''' the check value tied to the card serial. Field offsets in hex characters: company 6, driver
    ''' 28, size 50, next write address 54, device 58, date 70, check value 80, flags 88, company ID
    ''' 90, starting address 116, version 120, checksum 124.
    ''' </summary>
    Friend Function RFID_Card_Milavio_Info(ByVal data As String) As Integer
        Dim intStatus As Integer = 0
        pMilavioInfo = data
        Try
            Dim pos As Byte = 0

            pMilavio(0) = ConvertHexToByte(pMilavioInfo.Substring(pos, 2))
            pos += 2
            pMilavio(1) = ConvertHexToByte(pMilavioInfo.Substring(pos, 2))
            pos += 2
            pMilavio(2) = ConvertHexToByte(pMilavioInfo.Substring(pos, 2))
            pos += 2

            ' All three marker bytes must match; otherwise the header is rejected before any other
            ' field is read.
            If pMilavio(0) = &H53 And pMilavio(1) = &H45 And pMilavio(2) = &H4D Then
                p_IsValid = True
            Else
                p_IsValid = False
                Return cUNKNOWN_KEY_ERROR
            End If


            ' Checksum_HEX covers everything except the last four hex characters, which hold the
            ' stored checksum.
            Dim checksum As UInt16 = Checksum_HEX(pMilavioInfo.Substring(0, pMilavioInfo.Length - 4))
            Dim checksum2 As UInt16 = ConvertHexToUShort(pMilavioInfo.Substring(pMilavioInfo.Length - 4, 4))
            If checksum <> checksum2 Then
                p_IsValid = False
                Return cCHECKSUM_ERROR
            End If

            ' 11 bytes: up to 10 characters and a terminator, the same width the COMPANY setter
            ' produces.
            pCompany = convertHexToString(pMilavioInfo.Substring(pos, 10 * 2 + 2))
            pos += 22

            pDriver = convertHexToString(pMilavioInfo.Substring(pos, 12))
            pos += 12

            ' Skips the 5 reserved bytes, which RFID_Card_Format writes as zeros.
            pos += pReserved_1.Length * 2 ' Reserved 1
            pSize = ConvertHexToUShort(pMilavioInfo.Substring(pos, 4))
            pos += 4
            pNextWriteAddress = ConvertHexToUShort(pMilavioInfo.Substring(pos, 4))
            pos += 4

            pDeviceOfLastErase = convertHexToString(pMilavioInfo.Substring(pos, 12))
            pos += 12
            ' Five bytes: year offset from 2000, month, day, hour and minute. Seconds are always
            ' 0, and an out-of-range byte makes the DateTime constructor throw into the catch
            ' below, which returns cEXCEPTION_ERROR.
            pDateOfLastErase = New DateTime(ConvertHexToByte(pMilavioInfo.Substring(pos, 2)) + 2000, _
                                            ConvertHexToByte(pMilavioInfo.Substring(pos + 2, 2)), _
                                            ConvertHexToByte(pMilavioInfo.Substring(pos + 4, 2)), _
                                            ConvertHexToByte(pMilavioInfo.Substring(pos + 6, 2)), _
                                            ConvertHexToByte(pMilavioInfo.Substring(pos + 8, 2)), _
                                            0)
            pos += 10

            ' Kept as 8 hex characters and compared as text against the computed check value at
            ' the end.
            pEncrypted = pMilavioInfo.Substring(pos, 8)

            pos += 2 * 4

            pConfigurationFlags = ConvertHexToByte(pMilavioInfo.Substring(pos, 2))
            pos += 2

            pCompanyID = convertHexToString(pMilavioInfo.Substring(pos, 12))
            pos += 12

            pos += pReserved_2.Length * 2 ' Reserved 2
            pStartingAddress = ConvertHexToUShort(pMilavioInfo.Substring(pos, 4))
            pos += 4
            pVersion = ConvertHexToUShort(pMilavioInfo.Substring(pos, 4))
            pos += 4
            pChecksum = ConvertHexToUShort(pMilavioInfo.Substring(pos, 4))
            pos += 4

            ' By default shift data starts right after the 16-byte block and the 64-byte header,
            ' 80 bytes in.
            p_FirstDataAddress = 5 * 16
            If (pConfigurationFlags And 8) = 8 Then
                p_FirstDataAddress = 13 * 16
                ' With flag bit 3 set, 8 blocks of 16 bytes from offset 80 hold the full name, so
                ' shift data starts at 208.
                intStatus = ReadBulkData(2, NFC_HEADER_LENGTH * 5, NFC_HEADER_LENGTH * 8)
                If intStatus = 0 Then
                    pMilavioInfo = pDataRead
                Else
                    Return intStatus
                End If
                pFullName = convertHexToString(pMilavioInfo)
                ' A lone LF becomes CRLF; an existing CRLF first becomes CR CR LF and then
                ' collapses back to CRLF.
                pFullName = pFullName.Replace(vbLf, vbCrLf).Replace(vbCr & vbCr, vbCr)
            Else
                pFullName = ""
            End If

            Dim drv As Integer = 0
            ' The owner bit (bit 1) as 0 or 1, the last input to the check value.
            drv = (pConfigurationFlags And 2) / 2

            ' CRC16Byte runs over the six company-ID characters, the first three serial bytes in
            ' reverse order (hex offsets 4, 2, 0) and the owner bit, and the result is hex padded
            ' to 8 characters. RFID_Card_Format computes the same bytes, so a header copied onto
            ' another card fails here. A company ID shorter than six characters throws into the
            ' catch.
            Dim tempCRC As String = convertShortToHex(CRC16Byte({ConvertHexToByte(convertStingToHex(pCompanyID.Substring(0, 1))), _
                                                                ConvertHexToByte(convertStingToHex(pCompanyID.Substring(1, 1))), _
                                                                ConvertHexToByte(convertStingToHex(pCompanyID.Substring(2, 1))), _
                                                                ConvertHexToByte(convertStingToHex(pCompanyID.Substring(3, 1))), _
                                                                ConvertHexToByte(convertStingToHex(pCompanyID.Substring(4, 1))), _
                                                                ConvertHexToByte(convertStingToHex(pCompanyID.Substring(5, 1))), _
                                                                ConvertHexToByte(pCardSerial.Substring(4, 2)), _
                                                                ConvertHexToByte(pCardSerial.Substring(2, 2)), _
                                                                ConvertHexToByte(pCardSerial.Substring(0, 2)), _
                                                                drv})).PadLeft(8, "0")
            If tempCRC <> pEncrypted Then
                p_IsValid = False
                Return cCRC_ERROR
            End If

        Catch ex As Exception
            Return cEXCEPTION_ERROR
        End Try
        Return cOK

    End Function
    ''' <summary>
    ''' Loads the shift area, from p_FirstDataAddress up to pNextWriteAddress, into pShiftData. Both
    ''' values come from the header parse, which must have run first. When the two are equal nothing
    ''' is read and pShiftData ends up empty.
    ''' </summary>
    Public Function RFID_Card_Shift_Data() As Integer Implements _ComRFID.RFID_Card_Shift_Data

        Dim intStatus As Integer

        intStatus = 0

        intStatus = ReadBulkData(2, p_FirstDataAddress, pNextWriteAddress - p_FirstDataAddress)

        If (intStatus <> 0) Then
            Return intStatus
        Else
            pShiftData = pDataRead
        End If

        Return intStatus

    End Function

    ''' <summary>
    ''' Must be called before walking the records with readNext; it does not clear p_SkippedPages.
    ''' </summary>
    Public Sub rewind() Implements _ComRFID.rewind
        pPosition = 0
    End Sub
    ''' <summary>
    ''' Reads the record at pPosition and advances. Each record starts with a 9-byte head whose
    ''' first byte gives its kind: "53" and "45" are 72-byte shift records, "4E" a trip with
    ''' optional blocks, six other codes one-block trips, and anything else is skipped one block at
    ''' a time. Nothing is returned once the cursor reaches the end of the used area. A record
    ''' failing validation returns a bare Object with the cursor already moved 9 bytes.
    ''' </summary>
    Public Function readNext() As Object Implements _ComRFID.readNext

        Dim record As Object = New Object

        Dim result As String = ""

        Try
            ' The bound is in hex characters: used bytes times two.
            If pPosition < (pNextWriteAddress - p_FirstDataAddress) * 2 Then
                result = pShiftData.Substring(pPosition, 18)
                If result.Substring(0, 2) = "53" Then
                    pPosition += 18
                    ' A shift record is the 9-byte head plus 63 more bytes (126 hex characters).
                    result += pShiftData.Substring(pPosition, 126)
                    Dim temp As New ComShift(result)
                    If temp.isValid Then
                        pPosition += 126
                        record = temp
                        ' Remembered so that later shift-end and trip records can inherit its
                        ' data.
                        pCurrentShift = temp
                    Else
                        p_SkippedPages = True
                    End If
                ElseIf result.Substring(0, 2) = "45" Then
                    pPosition += 18
                    result += pShiftData.Substring(pPosition, 126)
                    Dim temp As New ComShift(result)
                    If temp.isValid Then
                        pPosition += 126
                        ' Links the end record to the last shift start seen; without an earlier
                        ' "53" record this passes whatever pCurrentShift holds, possibly Nothing.
                        temp.addShiftStartData(pCurrentShift)
                        record = temp
                    Else
                        p_SkippedPages = True
                    End If

                ElseIf result.Substring(0, 2) = "4E" Then
                    pPosition += 18
                    ' A "4E" trip always has a second 9-byte block. The optional blocks follow in
                    ' a fixed order: the tip, customer or receipt block, the VAT blocks, a 27-byte
                    ' credit card block, then a paid-fare block that addPayedFare decides whether
                    ' to consume.
                    result += pShiftData.Substring(pPosition, 18)
                    Dim temp As New ComTrip(result)
                    If temp.isValid Then
                        pPosition += 18
                        If temp.TIP_ENTERED Or temp.CUSTOMER_ID_ENTERED Or temp.RECEIPT Then
                            temp.addTipOrCustomerIdData(pShiftData.Substring(pPosition, 18))
                            pPosition += 18
                        End If

                        temp.addShiftStartData(pCurrentShift)

                        If temp.EXTRA_VAT Then
                            ' calcExtraVatLength reads the first two bytes of the VAT data to work
                            ' out how many 9-byte blocks to take.
                            Dim num As Integer = calcExtraVatLength(pShiftData.Substring(pPosition, 4))
                            temp.addExtraVatAnalysis(pShiftData.Substring(pPosition, 18 * num))
                            pPosition += 18 * num
                        End If

                        If temp.CREDIT_ENABLED Then
                            temp.addCreditCardData(pShiftData.Substring(pPosition, 54))
                            pPosition += 54
                        End If

                        If temp.addPayedFare(pShiftData.Substring(pPosition, 18)) Then
                            pPosition += 18
                        End If

                        ' Validity is checked again after all optional blocks have been attached.
                        If temp.isValid Then
                            record = temp
                        Else
                            p_SkippedPages = True
                        End If
                    Else
                        p_SkippedPages = True
                    End If
                ElseIf result.Substring(0, 2) = "46" Or _
                        result.Substring(0, 2) = "50" Or _
                        result.Substring(0, 2) = "42" Or _
                        result.Substring(0, 2) = "57" Or _
                        result.Substring(0, 2) = "4C" Or _
                        result.Substring(0, 2) = "5A" Then
                    pPosition += 18
                    ' One-block trips are built from the 9-byte head alone; a following block is
                    ' taken as extra duration only if addExtraDuration accepts it.
                    Dim temp As New ComTrip(result)
                    If temp.isValid Then
                        temp.addShiftStartData(pCurrentShift)
                        ' A Substring past the end of the data is swallowed here, so a one-block
                        ' trip at the very end is still returned.
                        Try
                            Dim temp2 As String = pShiftData.Substring(pPosition, 18)
                            If temp.addExtraDuration(temp2) Then
                                pPosition += 18
                            End If

                        Catch ex As Exception
                        End Try
                        record = temp
                    Else
                        p_SkippedPages = True
                    End If
                Else
                    ' Unknown kind: skip one 9-byte block and flag the gap.
                    p_SkippedPages = True
                    pPosition += 18
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Any other failure, such as a record running past the end of pShiftData, ends up
            ' here; pPosition may already have moved by 9 bytes.
            Return cEXCEPTION_ERROR
        End Try

        Return record

    End Function
    ''' <summary>
    ''' Turns the set bits of a 10-bit field into a block count: count*18 + 18, divided by 72 and
    ''' rounded up. 3 bits set give 72, one block; 4 give 90, two blocks; none gives 18, one block.
    ''' readNext then consumes 18 hex characters per block.
    ''' </summary>
    Private Function calcExtraVatLength(ByVal data As String) As Integer

        Dim result As Integer = 0

        Dim cnt As Integer = getBits(data, 0, 10)
        For i As Integer = 0 To 9
            result += cnt And &H1
            cnt = cnt >> 1
        Next
        result = result * 18 + 10 + 8
        If result Mod 72 = 0 Then
            result /= 72
        Else
            result = (result \ 72) + 1
        End If

        Return result

    End Function
#End Region

#Region "ADMIN TAXI"

    ''' <summary>
    ''' Builds the 64-byte header, plus the 128-byte name block when configuration bit 3 is set, and
    ''' hands it to RFID_Card_Format(String) for writing. The check value uses pCardSerial, so
    ''' RFID_Card_Info must have run on this same card first.
    ''' </summary>
    Public Function RFID_Card_Format(ByVal companyId As String, _
                                     ByVal company As String, _
                                     ByVal driverId As String, _
                                     ByVal configuration As Byte, _
                                     ByVal fullname As String) As Integer Implements _ComRFID.RFID_Card_Format

        ' 80 bytes in, or 208 with a name block, matching the addresses the parser derives from
        ' the same flag.
        Dim firstWriteAddress As UInt16 = 5 * 16

        If (configuration And &H8) = &H8 Then
            firstWriteAddress = 13 * 16
        End If

        'Card_Size sets pTotalMemory from the card info read last
        Dim cardSize As String = Card_Size
        ' E.g. 8kB without a name block: 7678 - 80 = 7598 bytes.
        Dim shiftDataLength As Integer = pTotalMemory - firstWriteAddress

        ' Shorter IDs are NUL-padded on the left and longer ones keep their first six characters,
        ' e.g. "ABCDEFGH" becomes "ABCDEF".
        Dim cmpId As String = companyId.PadLeft(6, Chr(0)).Substring(0, 6)
        Dim pMilavio() As Byte = {&H53, &H45, &H4D}
        ' 10 characters, NUL-padded, plus a terminator: the 11 bytes the parser reads.
        Dim cmp As String = company.PadRight(10, Chr(0)).Substring(0, 10) & Chr(0)
        ' The driver ID is left-padded with underscores and its spaces become underscores, e.g. "4
        ' 2" gives "___4_2".
        Dim drv As String = driverId.PadLeft(6, "_").Substring(0, 6).Replace(" ", "_")

        Dim drv2 As Integer = 0
        drv2 = (configuration And 2) / 2

        ' Same CRC16Byte inputs as the parser's check: the six ID characters, the serial bytes in
        ' reverse order and the owner bit.
        Dim enc As String = convertShortToHex(CRC16Byte({ConvertHexToByte(convertStingToHex(cmpId.Substring(0, 1))), _
                                                         ConvertHexToByte(convertStingToHex(cmpId.Substring(1, 1))), _
                                                         ConvertHexToByte(convertStingToHex(cmpId.Substring(2, 1))), _
                                                         ConvertHexToByte(convertStingToHex(cmpId.Substring(3, 1))), _
                                                         ConvertHexToByte(convertStingToHex(cmpId.Substring(4, 1))), _
                                                         ConvertHexToByte(convertStingToHex(cmpId.Substring(5, 1))), _
                                                         ConvertHexToByte(pCardSerial.Substring(4, 2)), _
                                                         ConvertHexToByte(pCardSerial.Substring(2, 2)), _
                                                         ConvertHexToByte(pCardSerial.Substring(0, 2)), _
                                                         drv2})).PadLeft(8, "0")
        Dim res1(4) As Byte
        Dim res2(6) As Byte
        Dim vr As New Version(System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString.Replace(Chr(0), ""))
        Dim vers As Integer = (vr.Major * 10000 + vr.Minor * 1000 + vr.Build * 100 + vr.Revision)
        Dim date2 As DateTime = DateTime.Now

        ' Field order and widths match the parser: marker, company, driver, 5 reserved bytes,
        ' shift length, next write address, device name, date, check value, flags, company ID, 7
        ' reserved bytes, starting address and version. The first data address is written both as
        ' the next write address and as the starting address, so a fresh card has an empty shift
        ' area.
        Dim HexString As String = convertByteToHex(pMilavio(0)) & _
                                  convertByteToHex(pMilavio(1)) & _
                                  convertByteToHex(pMilavio(2)) & _
                                  convertStingToHex(cmp) & _
                                  convertStingToHex(drv) & _
                                  "".PadRight(res1.Length * 2, "0") & _
                                  convertShortToHex(shiftDataLength) & _
                                  convertShortToHex(firstWriteAddress) & _
                                  convertStingToHex(pDeviceName.PadRight(6, " ").Substring(0, 6)) & _
                                  convertByteToHex(date2.Year - 2000) & _
                                  convertByteToHex(date2.Month) & _
                                  convertByteToHex(date2.Day) & _
                                  convertByteToHex(date2.Hour) & _
                                  convertByteToHex(date2.Minute) & _
                                  enc & _
                                  convertByteToHex(configuration) & _
                                  convertStingToHex(cmpId) & _
                                  "".PadRight(res2.Length * 2, "0") & _
                                  convertShortToHex(firstWriteAddress) & _
                                  convertShortToHex(vers)
        ' Checksum over the first 62 bytes, appended as the last two so that the parser's
        ' comparison holds.
        Dim check As UInt16 = Checksum_HEX(HexString)

        HexString &= convertShortToHex(check)

        If (configuration And &H8) = &H8 Then
            ' The name block is padded with "0" to 256 hex characters (128 bytes). PadRight only
            ' lengthens, so the name must not exceed 128 characters to stay within the block.
            HexString = HexString & convertStingToHex(fullname).PadRight(16 * 8 * 2, "0")
        End If

        Return RFID_Card_Format(HexString)

    End Function
    ''' <summary>
    ''' Runs a fixed sequence: select application 000000, authenticate with pKey and format, then
    ''' create application 010000 with settings 0F, select it and create files 1 and 2. It then
    ''' lists and selects natively and writes 15 bytes to file 1, a 16-byte block at the start of
    ''' file 2 and the header at offset 16. Statuses are summed, and later steps run even after a
    ''' failure; 2 is returned if no application list exists.
    ''' </summary>
    Friend Function RFID_Card_Format(ByVal hexData As String) As Integer


        Dim intStatus As Integer

        intStatus = 0

        intStatus = intStatus + APDU_GetApplicationIDs()
        intStatus = intStatus + APDU_SelectApplication("000000")
        intStatus = intStatus + APDU_Authenticate(pKey)
        intStatus = intStatus + APDU_FormatPICC()
        intStatus = intStatus + APDU_GetApplicationIDs()
        intStatus = intStatus + APDU_SelectApplication("000000")
        intStatus = intStatus + APDU_CreateApplicationID("010000", "0F")
        intStatus = intStatus + APDU_GetApplicationIDs()
        If (pCardApplicationIDs Is Nothing) Then
            Return 2
        End If

        intStatus = intStatus + APDU_SelectApplication(pCardApplicationIDs(0))
        intStatus = intStatus + APDU_CreateFiles()

        intStatus = intStatus + GetApplicationIDs()

        If (pCardApplicationIDs Is Nothing) Then
            Return 2
        End If

        intStatus = intStatus + SelectApplication(pCardApplicationIDs(0))
        intStatus = intStatus + GetFileIDs()

        ' The fixed data is 15 bytes, matching file 1's size "0F0000". The next block is 16 bytes,
        ' NFC_HEADER_LENGTH, so the header lands at offset 16.
        intStatus = intStatus + WriteBulkData(1, 0, "000F20003B00340406E1041DFE0000")
        intStatus = intStatus + WriteBulkData(2, 0, "004EC20800000040696275742F726177")
        intStatus = intStatus + WriteBulkData(2, NFC_HEADER_LENGTH, hexData)

        Return intStatus

    End Function

#End Region

#Region "IMPORT EXPORT"
    ''' <summary>
    ''' Reads pTotalMemory bytes of file 2 from offset 0 as hex, or returns "" on failure.
    ''' pTotalMemory is the value last set by Card_Size or Card_Model, or else the 8kB default.
    ''' </summary>
    Public Function ExportCardData() As String Implements _ComRFID.ExportCardData
        Dim hexString As String = ""
        If ReadBulkData(2, 0, pTotalMemory) = 0 Then
            hexString = pDataRead
        End If
        Return hexString
    End Function
    ''' <summary>
    ''' Re-reads the header and shift area, then walks every record from the start, appending the
    ''' settings summary and each record's text. It returns "" if either read fails. Records that
    ''' fail validation come back as bare Objects and are listed as Unknown, and the loop ends when
    ''' readNext returns Nothing.
    ''' </summary>
    Public Function ExportCardDataToString() As String Implements _ComRFID.ExportCardDataToString
        Dim result As New StringBuilder

        If Not RFID_Card_Milavio_Info() = 0 Then
            Return ""
        End If

        result.Append(Me.ToString)

        If Not RFID_Card_Shift_Data() = 0 Then
            Return ""
        End If

        Me.rewind()

        Dim obj As Object
        While True
            Try
                obj = readNext()
                If TypeOf obj Is ComTrip Then
                    Dim temp As ComTrip = DirectCast(obj, ComTrip)
                    result.Append(temp.ToString & vbCrLf & vbCrLf)
                ElseIf TypeOf obj Is ComShift Then
                    Dim temp As ComShift = DirectCast(obj, ComShift)
                    ' Shift records are also echoed to the console.
                    Console.Write(temp.ToString)
                    result.Append(temp.ToString & vbCrLf & vbCrLf)
                ElseIf obj Is Nothing Then
                    Exit While
                Else
                    result.Append("Unknown: " & obj.ToString & vbCrLf & vbCrLf)
                    'readNext() returns a Byte when it can't read on and stays where it is
                    If TypeOf obj Is Byte Then Exit While
                End If
            Catch ex As Exception
                result.Append("Exception!!!" & ex.Message & vbCrLf & vbCrLf)
            End Try
        End While


        If Me.pagesSkipped Then
            result.Append("Pages Skipped!!!" & vbCrLf & vbCrLf)
        End If

        Return result.ToString
    End Function
    ''' <summary>
    ''' Multi-line summary of the reader and header fields, used as the first part of
    ''' ExportCardDataToString.
    ''' </summary>
    Public Overrides Function ToString() As String Implements _ComRFID.ToString
        Dim returnStr As New System.Text.StringBuilder
        returnStr.Append("**************************************************************")
        returnStr.Append(System.Environment.NewLine)

        returnStr.Append(("".PadRight(25) & "RFID SETTINGS") & System.Environment.NewLine)
        returnStr.Append("**************************************************************")
        returnStr.Append(System.Environment.NewLine)
        returnStr.Append(("LibraryVersion: ".PadRight(16) & LibraryVersion) & System.Environment.NewLine)
        returnStr.Append(("isValid: ".PadRight(16) & Me.isValid) & System.Environment.NewLine)
        returnStr.Append(("pagesSkipped: ".PadRight(16) & Me.pagesSkipped) & System.Environment.NewLine)
        returnStr.Append(System.Environment.NewLine)

        returnStr.Append(("CARD SERIAL: ".PadRight(13) & pCardSerial) & System.Environment.NewLine)
        returnStr.Append(System.Environment.NewLine)
        returnStr.Append(("DRIVER_ID: ".PadRight(12) & DRIVER_ID) & System.Environment.NewLine)
        returnStr.Append(("COMPANY: ".PadRight(12) & COMPANY) & System.Environment.NewLine)
        returnStr.Append(("COMPANY_ID: ".PadRight(12) & COMPANY_ID) & System.Environment.NewLine)
        returnStr.Append(("FULL NAME: ".PadRight(12) & FULL_NAME) & System.Environment.NewLine)
        returnStr.Append(System.Environment.NewLine)
        returnStr.Append(("CAN_CLOSE_PREVIOUS_SHIFT: ".PadRight(26) & Me.CAN_CLOSE_PREVIOUS_SHIFT) & System.Environment.NewLine)
        returnStr.Append(("OWNER_KEY: ".PadRight(26) & Me.OWNER_KEY) & System.Environment.NewLine)
        returnStr.Append(("NEXT_WRITE_ADDRESS: ".PadRight(26) & Me.NEXT_WRITE_ADDRESS) & System.Environment.NewLine)
        returnStr.Append(("DEVICE_OF_LAST_ERASE: ".PadRight(26) & Me.DEVICE_OF_LAST_ERASE) & System.Environment.NewLine)
        returnStr.Append(("DATE_OF_LAST_ERASE: ".PadRight(26) & Me.DATE_OF_LAST_ERASE) & System.Environment.NewLine)
        returnStr.Append(("FORMAT_VERSION: ".PadRight(26) & Me.FORMAT_VERSION) & System.Environment.NewLine)
        returnStr.Append("--------------------------------------------------------------")
        returnStr.Append(System.Environment.NewLine)
        returnStr.Append(System.Environment.NewLine)
        Return returnStr.ToString()
    End Function
    ''' <summary>
    ''' Writes a hex dump, as produced by ExportCardData, back into file 2 from offset 0 in 8-byte
    ''' chunks. The write is capped at pTotalMemory bytes, so on an 8kB card at most 15356 hex
    ''' characters are used.
    ''' </summary>
    Public Function ImportCardData(ByVal data As String) As Integer Implements _ComRFID.ImportCardData

        Return WriteBulkData(2, 0, data.Substring(0, Math.Min(pTotalMemory * 2, data.Length)))

    End Function
    ''' <summary>
    ''' Header row for the signed CSV lines: 15 columns, with German names when lang is "Deutsch"
    ''' and English otherwise. ValidateGoBD compares the first input line against this row to skip
    ''' it.
    ''' </summary>
    Public Function GoBD_CSV(ByVal lang As String) As String Implements _ComRFID.GoBD_CSV

        Dim result As New StringBuilder()
        If lang = "Deutsch" Then
            result.Append("TaxameterSeriennummer;")
            result.Append("WagenID;")
            result.Append("FahrerID;")
            result.Append("Befehl;")
            result.Append("SchichtID;")
            result.Append("FahrtID;")
            result.Append("Sequenz;")
            result.Append("StartEvent;")
            result.Append("EndEvent;")
            result.Append("TotalKm;")
            result.Append("Gesamtfahrpreis;")
            result.Append("Ergänzungen;")
            result.Append("MwStProzent;")
            result.Append("Dezimalstellen;")
            result.Append("Signatur")
        Else
            result.Append("TaximeterSerial;")
            result.Append("CarID;")
            result.Append("DriverID;")
            result.Append("Command;")
            result.Append("ShiftID;")
            result.Append("TripID;")
            result.Append("Sequence;")
            result.Append("StartEvent;")
            result.Append("EndEvent;")
            result.Append("TotalKm;")
            result.Append("TotalFare;")
            result.Append("Supplements;")
            result.Append("VatPercent;")
            result.Append("Decimals;")
            result.Append("Signature")
        End If

        Return result.ToString
    End Function
    ''' <summary>
    ''' Checks each line's signature, the text after the last semicolon, against CalculateSignature
    ''' of everything up to and including that semicolon; e.g. "A;B;sig" splits into "A;B;" and
    ''' "sig". Failing lines go to GoBD_Errors, and any exception makes the result False. Option
    ''' Compare Text makes the signature comparison case-insensitive.
    ''' </summary>
    Public Function ValidateGoBD(ByVal input As String, ByVal lang As String) As Boolean Implements _ComRFID.ValidateGoBD

        Dim result As Boolean = True

        pGoBD_Errors = New List(Of String)()

        Try
            ' CRLF is folded to CR before splitting on CR, so lines separated only by LF stay
            ' joined.
            input = input.Replace(vbCrLf, vbCr)

            Dim lines As String() = input.Split(vbCr)

            Dim i As Integer = 0
            ' The header row is skipped only when it matches the row for the same lang.
            If lines(0) = GoBD_CSV(lang) Then
                i = 1
            End If

            For y As Integer = i To lines.Length - 1

                If lines(y) = "" Then
                    Continue For
                End If

                ' A line with no semicolon gives -1, so its header part is empty and the whole
                ' line is treated as the signature.
                Dim lastSemicolonPosition As String = lines(y).LastIndexOf(";")

                Dim header As String = lines(y).Substring(0, lastSemicolonPosition + 1)
                Dim signature As String = lines(y).Substring(lastSemicolonPosition + 1, lines(y).Length - (lastSemicolonPosition + 1))
                Dim created As String = CalculateSignature(header)
                If signature <> created Then
                    result = False
                    pGoBD_Errors.Add(lines(y))
                End If

            Next
        Catch ex As Exception
            result = False
        End Try

        Return result

    End Function
    ''' <summary>
    ''' Prefixes the header part with a fixed text, converts the result to hex and hashes it with
    ''' the SHA helper.
    ''' </summary>
    Private Function CalculateSignature(ByVal csv As String) As String
        CalculateSignature = SHA(convertStingToHex("MilavioGoBD;" & csv))
    End Function
#End Region

#End Region

End Class
