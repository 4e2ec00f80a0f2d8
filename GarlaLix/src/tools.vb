Option Compare Text
Option Explicit On
Option Strict On

Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Shared helpers convert between numbers and uppercase hex strings with the most significant byte
''' first, extract bit fields, compute 16-bit sums and CRCs, run the Block TEA cipher over hex text
''' and hash with SHA-1. Most helpers take or return hex text, two digits per byte.
''' </summary>
Friend Module tools
    Friend Const cEXCEPTION_ERROR As Byte = 255
    Friend Const cID_ERROR As Byte = 1
    Friend Const cREAD_ERROR As Byte = 2
    Friend Const cWRITE_ERROR As Byte = 3
    Friend Const cCLEAR_ERROR As Byte = 4
    Friend Const cCRC_ERROR As Byte = 5
    Friend Const cCHECKSUM_ERROR As Byte = 6
    Friend Const cDISCONNECTED As Byte = 7
    Friend Const cUNKNOWN_KEY_ERROR As Byte = 10
    Friend Const cEND_OF_DATA As Byte = 100
    Friend Const cDOWNLOAD_ERROR As Byte = 101
    Friend Const cOK As Byte = 0


    Friend Const cNONE As String = "-"
    Friend Const EFFORTS As Integer = 3
    Friend Const ENCRYPTION As Boolean = False


    Friend Const MINIMUM_DATA_LENGTH As Integer = 32
    Friend Const TRIP_NORMAL_LENGTH As Integer = 64
    Friend Const TRIP_CREDIT_LENGTH As Integer = 32
    Friend Const TRIP_EMPTY_LENGTH As Integer = 32
    Friend Const SHIFT_START_LENGTH As Integer = 64
    Friend Const SHIFT_END_LENGTH As Integer = 128
    Friend Const PARAMETERS_LENGTH As Integer = 64
    Friend Const EXTRA_INFO_LENGTH As Integer = 128

    'OneWire compact data
    Friend Const COMPACT_MINIMUM_DATA_LENGTH As Integer = 9
    Friend Const COMPACT_TRIP_NORMAL_LENGTH As Integer = 18
    Friend Const COMPACT_TRIP_CREDIT_LENGTH As Integer = 27
    Friend Const COMPACT_TRIP_EXTRA_LENGTH As Integer = 9
    Friend Const COMPACT_TRIP_EMPTY_LENGTH As Integer = 9
    Friend Const COMPACT_TRIP_BREAK_LENGTH As Integer = 9
    Friend Const COMPACT_SHIFT_START_LENGTH As Integer = 72
    Friend Const COMPACT_SHIFT_END_LENGTH As Integer = 72
    Friend Const COMPACT_PARAMETERS_LENGTH As Integer = 64
    ''' <summary>
    ''' As an Int32 this literal is negative. The cipher adds it in Long and masks to 32 bits, which
    ''' matches unsigned addition: 0 plus DELTA, masked, is &amp;H9E3779B9. The value is odd, and
    ''' decrypt relies on that to end its loop.
    ''' </summary>
    Private Const DELTA As Int32 = &H9E3779B9

    Friend KEY() As UInt32 = {0UI, 0UI, 0UI, 0UI}

    ''' <summary>
    ''' Expects an even count of hex digits and emits one byte per pair, so "0A1F" gives {10, 31}.
    ''' An empty string gives an empty array because the upper bound is -1.
    ''' </summary>
    Public Function ConvertHexToByteArray(ByVal text As String) As Byte()
        Dim data(CInt(text.Length / 2 - 1)) As Byte
        Dim i As Integer
        For i = 0 To text.Length - 1 Step 2
            data(CInt(i / 2)) = ConvertHexToByte(text.Substring(i, 2))
        Next
        Return data
    End Function

    Public Function ConvertByteArrayToHex(ByVal input() As Byte) As String
        Dim sb As New StringBuilder
        For i As Integer = 0 To input.Length - 1
            sb.Append(convertByteToHex(input(i)))
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Reads only the first two characters as high nibble times 16 plus low nibble, so "7F" is
    ''' 7*16+15 = 127. Letters are uppercased first, and any other non-digit reaches Convert.ToByte,
    ''' which throws FormatException.
    ''' </summary>
    Friend Function ConvertHexToByte(ByVal input As String) As Byte
        input = input.ToUpper
        Dim output As Byte

        If input.Substring(0, 1) = "A" Then
            output = CByte(10 * 16)
        ElseIf input.Substring(0, 1) = "B" Then
            output = CByte(11 * 16)
        ElseIf input.Substring(0, 1) = "C" Then
            output = CByte(12 * 16)
        ElseIf input.Substring(0, 1) = "D" Then
            output = CByte(13 * 16)
        ElseIf input.Substring(0, 1) = "E" Then
            output = CByte(14 * 16)
        ElseIf input.Substring(0, 1) = "F" Then
            output = CByte(15 * 16)
        Else
            output = CByte(Convert.ToByte(input.Substring(0, 1)) * 16)
        End If

        If input.Substring(1, 1) = "A" Then
            output += CByte(10)
        ElseIf input.Substring(1, 1) = "B" Then
            output += CByte(11)
        ElseIf input.Substring(1, 1) = "C" Then
            output += CByte(12)
        ElseIf input.Substring(1, 1) = "D" Then
            output += CByte(13)
        ElseIf input.Substring(1, 1) = "E" Then
            output += CByte(14)
        ElseIf input.Substring(1, 1) = "F" Then
            output += CByte(15)
        Else
            output += Convert.ToByte(input.Substring(1, 1))
        End If

        Return output
    End Function

    ''' <summary>
    ''' The four digits are read most significant byte first: "1234" is &amp;H12*256 + &amp;H34 =
    ''' 4660.
    ''' </summary>
    Friend Function ConvertHexToUShort(ByVal input As String) As UInt16
        Return CUShort(ConvertHexToByte(input.Substring(2, 2)) + ConvertHexToByte(input.Substring(0, 2)) * 256)
    End Function

    ''' <summary>
    ''' Eight digits, most significant byte first. The top byte is converted to UInt32 before
    ''' multiplying by 256^3 because "FF000000" (4278190080) would overflow Int32 arithmetic.
    ''' </summary>
    Friend Function ConvertHexToUInteger(ByVal input As String) As UInt32
        Return CUInt(ConvertHexToByte(input.Substring(6, 2)) + ConvertHexToByte(input.Substring(4, 2)) * 256 + ConvertHexToByte(input.Substring(2, 2)) * 256 * 256 + Convert.ToUInt32(ConvertHexToByte(input.Substring(0, 2))) * 256 * 256 * 256)
    End Function

    ''' <summary>
    ''' Each digit pair becomes one character through Chr. The loop stops at Length - 2, so a
    ''' trailing unpaired digit is dropped, and codes above 127 are mapped through the current ANSI
    ''' code page.
    ''' </summary>
    Friend Function convertHexToString(ByVal data As String) As String
        Dim res As String = ""
        For i As Integer = 0 To data.Length - 2 Step 2
            res &= Chr(ConvertHexToByte(data.Substring(i, 2)))
        Next
        Return res
    End Function

    ''' <summary>
    ''' The low byte is masked off before dividing, so the floating division is exact: 4660 gives
    ''' "12" then "34".
    ''' </summary>
    Friend Function convertShortToHex(ByVal input As UInt16) As String
        Return convertByteToHex(CInt((input And &HFF00) / &H100)) & convertByteToHex(input And &HFF)
    End Function

    Friend Function convertIntegerToHex(ByVal input As UInt32) As String
        Return convertByteToHex(CInt((input And &HFF000000UI) / &H1000000)) & convertByteToHex(CInt((input And &HFF0000) / &H10000)) & convertByteToHex(CInt((input And &HFF00) / &H100)) & convertByteToHex(CInt(input And &HFFUI))
    End Function

    ''' <summary>
    ''' The high digit comes from input \ 16 and the low digit from input Mod 16. Only 0 to 255
    ''' yield exactly two digits; for example, 171 gives "AB".
    ''' </summary>
    Friend Function convertByteToHex(ByVal input As Integer) As String
        Dim output As String = ""
        If (input \ 16) < 10 Then
            output = CStr((input \ 16))
        ElseIf (input \ 16) = 10 Then
            output = "A"
        ElseIf (input \ 16) = 11 Then
            output = "B"
        ElseIf (input \ 16) = 12 Then
            output = "C"
        ElseIf (input \ 16) = 13 Then
            output = "D"
        ElseIf (input \ 16) = 14 Then
            output = "E"
        ElseIf (input \ 16) = 15 Then
            output = "F"
        End If

        If (input Mod 16) < 10 Then
            output &= CStr(input Mod 16)
        ElseIf (input Mod 16) = 10 Then
            output &= "A"
        ElseIf (input Mod 16) = 11 Then
            output &= "B"
        ElseIf (input Mod 16) = 12 Then
            output &= "C"
        ElseIf (input Mod 16) = 13 Then
            output &= "D"
        ElseIf (input Mod 16) = 14 Then
            output &= "E"
        ElseIf (input Mod 16) = 15 Then
            output &= "F"
        End If

        Return output
    End Function

    Friend Function convertStingToHex(ByVal text As String) As String
        Dim res As String = ""
        Dim i As Integer
        For i = 0 To text.Length - 1
            res &= convertByteToHex(Asc(text.Substring(i, 1)))
        Next
        Return res
    End Function

    'only for 64 bits, starting from 0, output MSB at start of data
    Friend Function getBits(ByVal data As String, ByVal start As Integer, ByVal length As Integer) As UInt64
        ' Bits are counted from the most significant bit of the first byte. The substring covers
        ' only the bytes holding bits start to start+length-1, left-padded to eight bytes: data
        ' "ABCD" with start 4 and length 8 gives "000000000000ABCD".
        Dim substr As String = data.Substring((start \ 8) * 2, (((start + length - 1) \ 8) + 1 - (start \ 8)) * 2).PadLeft(16, "0"c)
        Dim ba(7) As Byte
        ' The array is filled last byte first so that BitConverter, reading little-endian, sees
        ' the first hex byte as most significant; the example becomes &HABCD.
        For i As Integer = 0 To ba.Length - 1
            ba(7 - i) = ConvertHexToByte(substr.Substring(i * 2, 2))
        Next
        Dim res As UInt64 = BitConverter.ToUInt64(ba, 0)
        ' Shifting right by 7 - (last bit Mod 8) drops the bits after the field: last bit 11 gives
        ' a shift of 4, which leaves &HABC. The loop below then keeps the low length bits, giving
        ' &HBC, which is bits 4 to 11.
        res = res >> (7 - ((start + length - 1) Mod 8))
        Dim newres As UInt64 = 0
        For i As Integer = 0 To length - 1
            newres = newres Or (res And (1UL << i))
        Next
        Return newres
    End Function


    ''' <summary>
    ''' Empty text counts as 0. Anything else goes through CInt, which parses numeric text (rounding
    ''' to even on .5) and throws InvalidCastException otherwise.
    ''' </summary>
    Friend Function validateNothing(ByVal input As String) As Integer
        If input = "" Then
            Return 0
        Else
            Return CInt(input)
        End If
    End Function

    ''' <summary>
    ''' Reverses the four bytes, so &amp;H11223344 becomes &amp;H44332211. The shifted parts never
    ''' overlap, so the additions cannot carry.
    ''' </summary>
    Friend Function InvertEndian32(ByVal input As UInt32) As UInt32
        Return CUInt((input And &HFFUI) << 24) + ((input And &HFF00UI) << 8) + ((input And &HFF0000UI) >> 8) + (input >> 24)
    End Function


#Region "64bit functions"
    ''' <summary>
    ''' Reads only the first eight digits, like ConvertHexToUInteger, but returns UInt64. The top
    ''' byte goes through Int64 so that multiplying it by 256^3 cannot overflow.
    ''' </summary>
    Public Function ConvertHexToLong(ByVal input As String) As UInt64
        Return CULng(ConvertHexToByte(input.Substring(6, 2)) + ConvertHexToByte(input.Substring(4, 2)) * 256 + ConvertHexToByte(input.Substring(2, 2)) * 256 * 256) + CULng(Convert.ToInt64(ConvertHexToByte(input.Substring(0, 2))) * 256 * 256 * 256)
    End Function

    ''' <summary>
    ''' Writes eight digits for values 0 to &amp;HFFFFFFFF. Each step emits the top remaining byte
    ''' and then masks it off, so &amp;H12345678 gives "12", "34", "56", "78".
    ''' </summary>
    Public Function ConvertLongToHex(ByVal input As Long) As String
        Dim output As String = convertByteToHex(CInt(input >> (8 * 3)))
        input = input And &HFFFFFF
        output &= convertByteToHex(CInt(input >> (8 * 2)))
        input = input And &HFFFF
        output &= convertByteToHex(CInt(input >> (8 * 1)))
        input = input And &HFF
        output &= convertByteToHex(CInt(input))
        Return output
    End Function
#End Region

    ''' <summary>
    ''' Sums the Asc codes in Int64 and keeps the low 16 bits, so "AB" gives 65 + 66 = 131.
    ''' </summary>
    Friend Function Checksum(ByVal data() As Char) As UInt16
        Dim total As Int64 = 0
        For i As Integer = 0 To data.Length - 1
            total += Asc(data(i))
        Next
        Return CUShort(total And 65535)
    End Function

    'input = ONLY DATA
    Friend Function Checksum_HEX(ByVal data As String) As UInt16
        Dim total As Long = 0
        ' The Double counter runs to Length/2 - 1, so empty input gives 0. For odd input such as
        ' "ABC" the bound is 0.5, so only i = 0 runs and the last digit is dropped. "FF01" gives
        ' 255 + 1 = 256.
        For i As Double = 0 To (data.Length / 2 - 1)
            total += ConvertHexToByte(data.Substring(CInt(i * 2), 2))
        Next
        Return CUShort(total And &HFFFFL)
    End Function

#Region "CRC16"
    'input = start byte to and with crc and end byte
    Friend Function CRC16(ByVal data() As Char) As Long
        ' Each character code times &H10000 has zero low 16 bits, so Or with crc acts as addition.
        ' That value modulo 34201 becomes crc, and the running 16-bit sum of the crc values is
        ' returned. For "A", 65*65536 = 4259840, which is 18916 modulo 34201.
        Dim DataLenght As Long = data.Length
        Dim poly As Long = 34201
        Dim i, wordcrc, mincrc, crc As Long
        crc = 0
        mincrc = 0
        For i = 0 To DataLenght - 1
            wordcrc = (((Asc(data(CInt(i))) * &H10000L) Or crc) Mod poly)
            crc = wordcrc And 65535
            mincrc = (mincrc + crc) And 65535
        Next
        Return CLng(mincrc)
    End Function

    'input = start byte to and with crc and end byte
    Friend Function CRC16(ByVal hexdata As String) As String
        ' Shifts right eight times per byte and XORs in &H8408 whenever the dropped bit is 1;
        ' shifts bind tighter than Xor, so the shift happens first. The register starts at 0 with
        ' no final XOR. The result is eight digits whose first four are always 0000.
        Dim CRC As Integer = 0
        Dim data() As Byte = ConvertHexToByteArray(hexdata)
        For i As Integer = 0 To data.Length - 1
            CRC = CRC Xor data(i)
            For j As Integer = 1 To 8
                If (CRC And 1) <> 0 Then
                    CRC = CRC >> 1 Xor &H8408
                Else
                    CRC >>= 1
                End If
            Next
        Next
        Return convertIntegerToHex(CUInt(CRC And 65535))
    End Function


    ''' <summary>
    ''' Same arithmetic as CRC16(Char()) applied to byte values, so both give the same result when
    ''' each character code equals the byte.
    ''' </summary>
    Friend Function CRC16Byte(ByVal data() As Byte) As Long
        Dim DataLenght As Long = data.Length
        Dim poly As Long = 34201
        Dim i, wordcrc, mincrc, crc As Long
        crc = 0
        mincrc = 0
        For i = 0 To DataLenght - 1
            wordcrc = (((data(CInt(i)) * &H10000L) Or crc) Mod poly)
            crc = wordcrc And 65535
            mincrc = (mincrc + crc) And 65535
        Next
        Return CLng(mincrc)
    End Function
#End Region


    ''' <summary>
    ''' The result takes the length of first, so second must be at least that long or indexing
    ''' throws.
    ''' </summary>
    Friend Function XOR_Arrays(ByVal first() As Byte, ByVal second() As Byte) As Byte()
        Dim res(first.Length - 1) As Byte
        For i As Integer = 0 To first.Length - 1
            res(i) = first(i) Xor second(i)
        Next
        Return res
    End Function

    ''' <summary>
    ''' XORs all the bytes together, so the result stays between 0 and 255, and empty input gives 0.
    ''' </summary>
    Friend Function XORcalculation(ByVal input() As Byte) As Integer
        Dim res As Integer = 0
        For i As Integer = 0 To input.Length - 1
            res = res Xor input(i)
        Next
        Return res And &HFFFF
    End Function


#Region "Encrypiton"
    ''' <summary>
    ''' Zero-pads the bytes to a multiple of four and packs them into UInt32 words, first byte most
    ''' significant. It then runs 6 + 52 \ n rounds and writes each word back as eight digits. For
    ''' example, ten digits make 5 bytes, padded to 8, so n = 2, 32 rounds and sixteen output
    ''' digits.
    ''' </summary>
    Friend Function encrypt(ByVal data As String, ByVal cipherKey() As UInt32) As String
        Dim res As String = ""


        'Apply BTEA
        Dim dataToEncrypt(CInt(data.Length / 2 - 1)) As Byte
        If dataToEncrypt.Length Mod 4 <> 0 Then ReDim Preserve dataToEncrypt(dataToEncrypt.Length - 1 + (4 - dataToEncrypt.Length Mod 4))
        For i As Double = 0 To data.Length / 2 - 1
            dataToEncrypt(CInt(i)) = ConvertHexToByte(data.Substring(CInt(i * 2), 2))
        Next

        'encrypt
        Dim n As Integer = CInt(dataToEncrypt.Length / 4)
        Dim v(n - 1) As UInt32
        For i As Integer = 0 To n - 1
            v(i) = CUInt(dataToEncrypt(i * 4 + 3) + dataToEncrypt(i * 4 + 2) * 256UL + dataToEncrypt(i * 4 + 1) * 65536UL + dataToEncrypt(i * 4) * 16777216UL)
        Next
        'the words, sum and MX wrap around at 32 bits, as the cipher needs
        Dim sum As UInt32 = 0
        Dim y As UInt32 = 0
        Dim e As UInt32 = 0
        ' Empty input leaves no words, so reading v(n - 1) fails; at least one byte is needed.
        Dim z As UInt32 = v(n - 1)
        Dim q As Integer = 6 + 52 \ n
        Do
            ' Each round adds DELTA and takes e from bits 2 and 3 of sum. It then updates every
            ' word using its already-updated predecessor z and its next word y; the last word
            ' wraps around to v(0).
            sum = CUInt((sum + DELTA) And &HFFFFFFFFL)
            e = CUInt((sum >> 2) And 3)
            For i As Integer = 0 To n - 2
                y = v(i + 1)
                v(i) = CUInt((v(i) + CLng(MX(z, y, sum, cipherKey, CUInt(i), e))) And &HFFFFFFFFL)
                z = v(i)
            Next
            y = v(0)
            v(n - 1) = CUInt((v(n - 1) + CLng(MX(z, y, sum, cipherKey, CUInt(n - 1), e))) And &HFFFFFFFFL)
            z = v(n - 1)
            q -= 1
        Loop While q > 0

        For i As Integer = 0 To v.Length - 1
            res &= convertIntegerToHex(v(i))
        Next

        Return res
    End Function

    ''' <summary>
    ''' Reverses encrypt with the same key: sum starts at q*DELTA and drops by DELTA each round, and
    ''' the words are updated from last to first. Any zero padding added by encrypt stays in the
    ''' output.
    ''' </summary>
    Friend Function decrypt(ByVal data As String, ByVal cipherKey() As UInt32) As String
        Dim res As String = ""

        Dim dataToDecrypt(CInt(data.Length / 2 - 1)) As Byte
        If dataToDecrypt.Length Mod 4 <> 0 Then ReDim Preserve dataToDecrypt(dataToDecrypt.Length - 1 + (4 - dataToDecrypt.Length Mod 4))
        For i As Double = 0 To data.Length / 2 - 1
            dataToDecrypt(CInt(i)) = ConvertHexToByte(data.Substring(CInt(i * 2), 2))
        Next

        'Decrypt
        Dim n As Integer = CInt(dataToDecrypt.Length / 4)
        Dim v(n - 1) As UInt32
        For i As Integer = 0 To n - 1
            v(i) = CUInt(dataToDecrypt(i * 4 + 3) + dataToDecrypt(i * 4 + 2) * 256UL + dataToDecrypt(i * 4 + 1) * 65536UL + dataToDecrypt(i * 4) * 16777216UL)
        Next
        Dim q As Integer = 6 + 52 \ n
        'the words, sum and MX wrap around at 32 bits, as the cipher needs
        Dim sum As UInt32 = CUInt((q * CLng(DELTA)) And &HFFFFFFFFL)
        Dim y As UInt32 = v(0)
        Dim e As UInt32 = 0
        Dim z As UInt32 = 0
        Do
            e = CUInt((sum >> 2) And 3)
            For i As Integer = n - 1 To 1 Step -1
                z = v(i - 1)
                v(i) = CUInt((v(i) - CLng(MX(z, y, sum, cipherKey, CUInt(i), e))) And &HFFFFFFFFL)
                y = v(i)
            Next
            z = v(n - 1)
            v(0) = CUInt((v(0) - CLng(MX(z, y, sum, cipherKey, 0, e))) And &HFFFFFFFFL)
            y = v(0)
            sum = CUInt((sum - DELTA) And &HFFFFFFFFL)

        Loop While sum <> 0

        For i As Integer = 0 To v.Length - 1
            res &= convertIntegerToHex(v(i))
        Next
        Return res
    End Function


    ''' <summary>
    ''' Both directions share this mixing step. It computes in Long and masks to 32 bits so the sums
    ''' wrap like unsigned arithmetic, and its key index is always 0 to 3.
    ''' </summary>
    Private Function MX(ByVal z As UInt32, ByVal y As UInt32, ByVal sum As UInt32, ByVal cipherKey() As UInt32, ByVal p As UInt32, ByVal e As UInt32) As UInt32
        Return CUInt(((CLng((z >> 5) Xor (y << 2)) + ((y >> 3) Xor (z << 4))) Xor ((sum Xor y) + CLng(cipherKey((CInt(p) And 3) Xor CInt(e)) Xor z))) And &HFFFFFFFFL)
    End Function

#End Region


    ''' <summary>
    ''' Hashes, with SHA-1, the bytes that the hex input decodes to. Any exception, such as a
    ''' non-hex character, is swallowed and the result stays empty.
    ''' </summary>
    Friend Function SHA(ByVal input As String) As String
        'input = value to hash  (hex string!)
        'output = str(5*8) hex value
        Dim output As String = ""
        Try
            Dim sha1 As New SHA1CryptoServiceProvider
            Dim data() As Byte = ConvertHexToByteArray(input)
            data = sha1.ComputeHash(data)
            output = ConvertByteArrayToHex(data)
        Catch ex As Exception
        End Try
        Return output
    End Function

End Module
