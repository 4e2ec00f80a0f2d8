' Runs Form1's i-Button jobs on key image files that each test instance copies into a fresh
' temporary folder and names in ONEWIRE_KEYS, so what a test writes lands only in its own copies.
' Run packs an operation number, adapter DS9490 on port USB1 and the tab's fields into the list
' that iButtonOperation takes. The tests then read the status at index 2 and the CSV text at index
' 4 of the record it returns. As these tests use them, operation 1 connects, 2 disconnects, 3
' reads, 4 formats, 5 erases and 6 saves data. Other tests turn binary key data into text and
' check the flag byte and the error codes.
Imports System.IO
Imports Xunit

' The i-Button tab's jobs, through Form1.iButtonOperation (what ibuttonBackgroundWorker runs) on
' copies of the stand-in keys.
Public Class IButtonTests
    Implements IDisposable

    ''' <summary>
    ''' File names of the two key images: DataKey holds company, driver and trip data, and BlankKey
    ''' is the one that the format and import tests write.
    ''' </summary>
    Const BlankKey As String = "9B0000012A4C7D23"
    Const DataKey As String = "E20000012A4C7E23"

    ''' <summary>
    ''' xUnit creates the class anew for each test, so each test gets its own folder of keys.
    ''' </summary>
    Private ReadOnly keys As String = TestFolder.Create()
    Private ReadOnly form As New CalroNex.Form1()

    Public Sub New()
        For Each file As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OneWireKeys"))
            System.IO.File.Copy(file, Path.Combine(keys, Path.GetFileName(file)))
        Next
        ' The stub reads this variable on each device search, so it has to be set before Connect.
        Environment.SetEnvironmentVariable("ONEWIRE_KEYS", keys)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Environment.SetEnvironmentVariable("ONEWIRE_KEYS", Nothing)
    End Sub

    ' Runs one operation as the tab's buttons start it and gives the record ProgressChanged reads.
    Private Function Run(operation As Integer, Optional key As String = "", Optional companyId As String = "", Optional company As String = "",
                         Optional driverId As String = "", Optional flags As Byte = 0, Optional name As String = "",
                         Optional quick As Boolean = False, Optional csvPath As String = "") As Object()
        ' Port USB1 passes the stub's check that a DS9490 port starts with USB and is followed by
        ' a number of 1 or more.
        Return form.iButtonOperation(New List(Of Object) From {operation, "DS9490", "USB1", key, companyId, company, driverId, flags, name, quick, csvPath, "English"})
    End Function

    Private Sub Connect()
        Assert.Equal(0, CInt(Run(1)(2)))
    End Sub

    <Fact>
    Public Sub ConnectListsBothKeysAndDisconnectEnds()
        Connect()
        ' Only the two key files are expected, not the adapter's own ID chip that the device
        ' search also yields.
        Assert.Equal({BlankKey, DataKey}, form.ib.iButtonList().OrderBy(Function(k) k).ToArray())
        Assert.Equal(0, CInt(Run(2)(2)))
        Assert.False(form.ib.isAdaptorConnected())
    End Sub

    <Fact>
    Public Sub ReadingAKeyGivesItsFields()
        Connect()
        Assert.Equal(0, CInt(Run(3, DataKey)(2)))
        Assert.Equal("4kb EEPROM iButton", form.ib.DESCRIPTION)
        Assert.Equal("Taxi Nord", form.ib.COMPANY)
        Assert.Equal("A1B2C3", form.ib.COMPANY_ID)
        Assert.Equal("D00042", form.ib.DRIVER_ID)
        Assert.True(form.ib.CAN_CLOSE_PREVIOUS_SHIFT)
        Assert.True(form.ib.COLLECT_DATA)
        Assert.False(form.ib.OWNER_KEY)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub FormatThenReadShowsWhatWasEntered(quick As Boolean)
        Connect()
        ' One bit a box, with the third box inverted: here 2 + 8 + 32 = 42.
        Dim flags As Byte = form.ConfigurationFlags(False, True, True, True, False, True)
        Assert.Equal(0, CInt(Run(4, BlankKey, "C0FFEE", "Funk Taxi", "D7", flags, "Erika Mustermann", quick)(2)))
        Assert.Equal(0, CInt(Run(3, BlankKey)(2)))
        Assert.Equal("Funk Taxi", form.ib.COMPANY)
        Assert.Equal("C0FFEE", form.ib.COMPANY_ID)
        ' Driver ID D7 comes back padded with underscores to six characters.
        Assert.Equal("____D7", form.ib.DRIVER_ID)
        Assert.Equal("Erika Mustermann", form.ib.FULL_NAME)
        Assert.True(form.ib.OWNER_KEY)
        Assert.True(form.ib.AUTO_ERASE_KEY)
        Assert.False(form.ib.CAN_CLOSE_PREVIOUS_SHIFT)
    End Sub

    <Fact>
    Public Sub SaveDataGivesTheHeaderAndOneLineARecord()
        Connect()
        Dim csv As String = Run(6, DataKey, csvPath:="data.csv")(4)
        ' The header and three records make four lines.
        Dim lines() As String = csv.Split({vbNewLine}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(form.ib.GoBD_CSV("English"), lines(0))
        Assert.Equal(4, lines.Length)
        Assert.StartsWith("TX100042;CAR-0042;D00042;Shift Start;17;", lines(1))
        Assert.StartsWith("TX100042;CAR-0042;D00042;Normal Trip;", lines(2))
        Assert.Contains(";Shift End;", lines(3))
    End Sub

    <Fact>
    Public Sub EraseKeepsTheHeaderAndDropsTheData()
        Connect()
        Run(3, DataKey)
        Assert.Equal(0, CInt(Run(5, DataKey)(2)))
        Dim record() As Object = Run(6, DataKey)
        Assert.Equal(0, CInt(record(2)))
        ' After erasing, saving gives only the header line and its line break, while the company
        ' read from the key stays.
        Assert.Equal(form.ib.GoBD_CSV("English") & vbNewLine, record(4))
        Assert.Equal("Taxi Nord", form.ib.COMPANY)
    End Sub

    <Fact>
    Public Sub SavedBinaryDataWrittenBackGivesTheSameKey()
        Connect()
        Run(3, DataKey)
        Dim file As String = Path.Combine(keys, "key.bin")
        ' exportData's text goes to a binary file and back. Importing it after BlankKey was read
        ' must make the two image files equal byte for byte.
        CalroNex.fileModule.writeToBinFile(form.ib.exportData(), file)
        Run(3, BlankKey)
        Assert.Equal(0, CInt(form.ib.importData(CalroNex.fileModule.readFromBinFile(file))))
        Assert.Equal(System.IO.File.ReadAllBytes(Path.Combine(keys, DataKey)), System.IO.File.ReadAllBytes(Path.Combine(keys, BlankKey)))
    End Sub

    <Fact>
    Public Sub BinaryKeyDataBecomesText()
        Dim text As String = form.ib.BinToText(CalroNex.fileModule.readFromBinFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "keydata.bin")))
        Assert.Contains("Shift Start", text)
        Assert.Contains("Normal Trip", text)
        Assert.Contains("Shift End", text)
        Assert.DoesNotContain("Pages Skipped", text)
    End Sub

    ' A hex block with its checksum byte appended: the low byte of the sum of its bytes.
    Private Function Block(hex As String) As String
        Dim sum As Integer = 0
        For i As Integer = 0 To hex.Length - 2 Step 2
            ' For "0102FF" the sum is 1 + 2 + 255 = 258, whose low byte 02 is appended, giving
            ' "0102FF02".
            sum += Convert.ToInt32(hex.Substring(i, 2), 16)
        Next
        Return hex & (sum And 255).ToString("X2")
    End Function

    <Fact>
    Public Sub ExtraBlocksAndACreditTripBecomeText()
        Dim data As String = CalroNex.fileModule.readFromBinFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "keydata.bin"))
        ' Firmware bits 38 (152) in the start record; the trip paid by a credit card.
        Dim start As String = Block(data.Substring(0, 140) & "98")
        ' Hex 144–173 is kept, and B050 with a new checksum fills up to hex 180, where the rest of
        ' the sample resumes, so the length stays 18 bytes.
        Dim trip As String = Block(data.Substring(144, 30) & "B050")
        ' Extra start block: sealing date 15.03.2024 (BCD). Credit card: 19-byte number, 12/25.
        Dim extraStart As String = Block(("64" & "".PadLeft(24, "0"c) & "240315").PadRight(268, "0"c))
        Dim credit As String = Block("43" & "01" & "0007" & "34313131313131313131313131313131000000" & "0C19" & "00")
        ' Extra trip block: tariff 1 "A" with time value 100 and distance value 250.
        Dim extraTrip As String = Block(("68" & "41" & "0064" & "00FA").PadRight(178, "0"c))
        ' Extra end block: program date 30.11.2023 (BCD), VAT 1 of 19 % with 500 cash and 3000 credit.
        Dim extraEnd As String = Block("6E" & "".PadLeft(24, "0"c) & "231130" & "00" & "0013".PadRight(24, "0"c) & "000001F4".PadRight(48, "0"c) & "00000BB8".PadRight(48, "0"c) & "000000")

        ' Order: start, its extra block, trip, credit card, extra trip, the sample's remaining
        ' records, then the extra end block.
        Dim text As String = form.ib.BinToText(start & extraStart & trip & credit & extraTrip & data.Substring(180) & extraEnd)
        Assert.DoesNotContain("Unknown", text)
        Assert.DoesNotContain("Pages Skipped", text)
        Assert.Contains("FORMAT_VERSION: ".PadRight(18) & "1.52", text)
        Assert.Contains(#3/15/2024#.ToString("dd/MM/yyyy"), text)
        Assert.Contains("CREDIT_CARD_NUMBER: ".PadRight(28) & "4111111111111111", text)
        ' Stored values appear divided by 100: time value 100 (0064) shows as 1.00, and VAT
        ' amounts 500 and 3000 show as 5.00 and 30.00.
        Assert.Contains("TARIFF 1" & " TIME VALUE: ".PadRight(36) & (1.0).ToString("0.00"), text)
        Assert.Contains(#11/30/2023#.ToString("dd/MM/yyyy"), text)
        Assert.Contains("VAT_CASH 1 : ".PadRight(20) & (5.0).ToString("0.00"), text)
        Assert.Contains("VAT_CREDIT 1 : ".PadRight(20) & (30.0).ToString("0.00"), text)
    End Sub

    <Fact>
    Public Sub ClearToNextAddressErasesTheUsedArea()
        Connect()
        Run(3, DataKey)
        Assert.Equal(0, CInt(form.ib.ClearToNextAddress()))
        Assert.Equal(0, form.ib.readAllData())
        ' The text that lay in the key's used area is gone from its image file.
        Assert.DoesNotContain("STX100042", Text.Encoding.ASCII.GetString(System.IO.File.ReadAllBytes(Path.Combine(keys, DataKey))))
    End Sub

    <Fact>
    Public Sub BinaryDataThatEndsInsideATelegramStops()
        Dim image As String = BitConverter.ToString(System.IO.File.ReadAllBytes(Path.Combine(keys, DataKey))).Replace("-", "")
        Dim text As String = Nothing
        ' The raw image is not a telegram stream and ends inside one, so the 20-second wait limits
        ' how long BinToText may run on it.
        Assert.True(Threading.Tasks.Task.Run(Sub() text = New GarlaLix.ComiButton().BinToText(image)).Wait(20000))
        Assert.Contains("Unknown: 255", text)
    End Sub

    <Fact>
    Public Sub FlagByteHasOneBitABoxAndCollectDataInverted()
        ' All boxes off gives only bit 2 (value 4), because that box counts inverted. All on but
        ' the third gives 1 + 2 + 4 + 8 + 16 + 32 = 63.
        Assert.Equal(4, form.ConfigurationFlags(False, False, False, False, False, False))
        Assert.Equal(0, form.ConfigurationFlags(False, False, True, False, False, False))
        Assert.Equal(63, form.ConfigurationFlags(True, True, False, True, True, True))
        Assert.Equal(3, form.ConfigurationFlags(True, True, True, False, False, False))
    End Sub

    <Fact>
    Public Sub KeyWithAWrongChecksumIsNotRead()
        Dim image() As Byte = System.IO.File.ReadAllBytes(Path.Combine(keys, DataKey))
        ' Overwriting byte 5 spoils a checksum, so reading gives 6 and saving gives 255.
        image(5) = CByte(AscW("X"))
        System.IO.File.WriteAllBytes(Path.Combine(keys, DataKey), image)
        Connect()
        Assert.Equal(6, CInt(Run(3, DataKey)(2)))
        Assert.Equal(Byte.MaxValue, CByte(Run(6, DataKey)(2)))
    End Sub

    <Fact>
    Public Sub NothingRunsWithoutAConnectedAdapter()
        ' Without Connect, read and erase give 7. Port LPT1 fails the stub's port check for
        ' DS9490, so connecting gives 255 and the adapter stays disconnected.
        Assert.Equal(7, CInt(Run(3, DataKey)(2)))
        Assert.Equal(7, CInt(Run(5, DataKey)(2)))
        Assert.Equal(Byte.MaxValue, CByte(form.iButtonOperation(New List(Of Object) From {1, "DS9490", "LPT1", "", "", "", "", 0, "", False, "", "English"})(2)))
        Assert.False(form.ib.isAdaptorConnected())
    End Sub

End Class
