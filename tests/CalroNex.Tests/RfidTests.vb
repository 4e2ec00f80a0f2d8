Imports System.IO
Imports Xunit

' The NFC/RFID tab's jobs, through ComRFID and Form1 as the tab's buttons call them, on copies of the
' stand-in reader's cards.
Public Class RfidTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, and field initializers run before New, so each
    ''' test gets its own folder and form.
    ''' </summary>
    Private ReadOnly folder As String = TestFolder.Create()
    Private ReadOnly form As New CalroNex.Form1()

    Public Sub New()
        ' Cards are copied from the build output into the test folder, so tests that change a card
        ' file change only their own copy.
        For Each card As String In {"MasterRD.card", "blank.card"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, card), Path.Combine(folder, card))
        Next
        ' The card on the reader is chosen through MASTERRD_CARD; tests switch cards during a test
        ' by calling UseCard again.
        UseCard("MasterRD.card")
        Assert.Equal(0, form.rfid.RFID_Adaptor_Connect())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.rfid.RFID_Adaptor_Disconnect()
        form.Dispose()
        ' Environment variables belong to the whole process, so they are cleared here to keep one
        ' test's card or reader model out of the next; the assembly turns off parallel tests,
        ' which keeps this orderly.
        Environment.SetEnvironmentVariable("MASTERRD_CARD", Nothing)
        Environment.SetEnvironmentVariable("MASTERRD_MODEL", Nothing)
    End Sub

    Private Sub UseCard(name As String)
        Environment.SetEnvironmentVariable("MASTERRD_CARD", Path.Combine(folder, name))
    End Sub

    Private Function Records() As String()
        ' Empty entries are dropped, so a trailing line break does not count as a record.
        Return form.RFID_Card_CSV().Split({vbNewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub ConnectShowsTheReadersNameAndModel()
        Assert.Equal("USB-RF", form.rfid.Device_Name)
        Assert.Contains("SMRF800809", form.rfid.Device_Version)
        Assert.Equal(0, form.rfid.RFID_Adaptor_Disconnect())
    End Sub

    <Fact>
    Public Sub CardInfoReadsAFormattedCardAndNamesAnUnformattedOne()
        Assert.Equal(0, form.rfid.RFID_Card_Info())
        Assert.Equal("04536A92C25E80", form.rfid.Card_Serial)
        Assert.Equal("8kB", form.rfid.Card_Size)
        Assert.Equal("Taxi Sued", form.rfid.COMPANY)
        Assert.Equal("B7C8D9", form.rfid.COMPANY_ID)
        Assert.Equal("__D314", form.rfid.DRIVER_ID)
        Assert.True(form.rfid.COLLECT_DATA)

        UseCard("blank.card")
        Assert.NotEqual(0, form.rfid.RFID_Card_Info())
        Assert.Equal("Unformated Mifare DesFire 8kB", form.rfid.Card_Model)
    End Sub

    <Fact>
    Public Sub FormatThenInfoShowsWhatWasFormatted()
        UseCard("blank.card")
        form.rfid.RFID_Card_Info()
        ' The byte packs six booleans; the three flags read back after Info (two true,
        ' COLLECT_DATA false) come from it.
        Dim flags As Byte = form.ConfigurationFlags(True, False, False, True, True, False)
        Assert.Equal(0, form.rfid.RFID_Card_Format("0A0B0C", "Funk Taxi", "D9", flags, "Max Mustermann"))
        Assert.Equal(0, form.rfid.RFID_Card_Info())
        Assert.Equal("Funk Taxi", form.rfid.COMPANY)
        Assert.Equal("0A0B0C", form.rfid.COMPANY_ID)
        ' The driver ID "D9" comes back padded on the left with underscores to six characters, as
        ' "__D314" does on the formatted card.
        Assert.Equal("____D9", form.rfid.DRIVER_ID)
        Assert.Equal("Max Mustermann", form.rfid.FULL_NAME)
        Assert.True(form.rfid.CAN_CLOSE_PREVIOUS_SHIFT)
        Assert.True(form.rfid.IGNORE_OWNER_CODE)
        Assert.False(form.rfid.COLLECT_DATA)
    End Sub

    <Fact>
    Public Sub SaveDataGivesTheHeaderAndOneLineARecord()
        Dim lines() As String = Records()
        Assert.Equal(form.rfid.GoBD_CSV("English"), lines(0))
        ' There is one header line and three records: Shift Start, Normal Trip and Shift End.
        Assert.Equal(4, lines.Length)
        Assert.StartsWith("TX100042;CAR-0042;D00042;Shift Start;17;", lines(1))
        Assert.StartsWith("TX100042;CAR-0042;D00042;Normal Trip;17;121;1;202612010815;202612010840;12000;2450;", lines(2))
        Assert.Contains(";Shift End;", lines(3))
    End Sub

    <Fact>
    Public Sub EraseKeepsTheHeaderAndDropsTheRecords()
        Assert.Equal(0, form.RFID_Card_Erase())
        ' Erasing leaves only the header line, while the company, company ID and driver ID stay on
        ' the card.
        Assert.Equal({form.rfid.GoBD_CSV("English")}, Records())
        Assert.Equal("Taxi Sued", form.rfid.COMPANY)
        Assert.Equal("B7C8D9", form.rfid.COMPANY_ID)
        Assert.Equal("__D314", form.rfid.DRIVER_ID)
    End Sub

    <Fact>
    Public Sub ExportedDataImportedAgainGivesTheRecordsBack()
        form.rfid.RFID_Card_Info()
        Dim exported As String = form.rfid.ExportCardData()
        ' The export comes to 2 × 7678 = 15356 characters.
        Assert.Equal(2 * 7678, exported.Length)
        CalroNex.fileModule.writeToBinFile(exported, Path.Combine(folder, "card.bin"))
        Dim before() As String = Records()

        form.RFID_Card_Erase()
        ' Info is read again after the erase, so ImportCardData starts from the empty card; the
        ' import must then give back exactly the records read before.
        form.rfid.RFID_Card_Info()
        Assert.Equal(0, form.rfid.ImportCardData(CalroNex.fileModule.readFromBinFile(Path.Combine(folder, "card.bin"))))
        Assert.Equal(before, Records())
    End Sub

    <Fact>
    Public Sub NoCardOnTheReaderIsAnError()
        UseCard("none.card")
        Assert.NotEqual(0, form.rfid.RFID_Card_Info())
        ' With no card, the CSV is Nothing rather than an empty string.
        Assert.Null(form.RFID_Card_CSV())
        Assert.NotEqual(0, form.RFID_Card_Erase())
    End Sub

    <Fact>
    Public Sub AReaderOfAnotherModelIsRefused()
        Environment.SetEnvironmentVariable("MASTERRD_MODEL", "OTHER-READER")
        ' A new ComRFID is used so that the fixture's connected reader is left alone; 1 is the
        ' result of the refused connect.
        Assert.Equal(1, New GarlaLix.ComRFID().RFID_Adaptor_Connect())
    End Sub

    <Fact>
    Public Sub ACardWhoseChecksumDoesNotMatchIsNotRead()
        Dim card() As Byte = File.ReadAllBytes(Path.Combine(folder, "MasterRD.card"))
        ' The card file's second data file starts at byte 54; its header starts 16 bytes into it.
        card(54 + 16 + 5) = CByte(AscW("X"))
        File.WriteAllBytes(Path.Combine(folder, "MasterRD.card"), card)
        Assert.Equal(6, form.rfid.RFID_Card_Info())
    End Sub

    <Fact>
    Public Sub SavedDataKeepsItsSignaturesAndAChangedFieldBreaksItsLine()
        Dim csv As String = form.RFID_Card_CSV()
        Dim ib As New GarlaLix.ComiButton()
        Assert.True(ib.ValidateGoBD(csv, "English"))
        Assert.Empty(ib.GoBD_Errors)

        ' Only the Normal Trip line changes (2450 becomes 2451), so exactly one error is expected,
        ' and it names that line; the signatures are therefore checked line by line.
        Dim changed As String = csv.Replace(";12000;2450;", ";12000;2451;")
        Assert.False(ib.ValidateGoBD(changed, "English"))
        Assert.Equal(1, ib.GoBD_Errors.Length)
        Assert.Contains(";Normal Trip;", ib.GoBD_Errors(0))
        Assert.False(form.rfid.ValidateGoBD(changed, "English"))
    End Sub

    ' Where the card file's header of the shift data begins: its size stands at 25, the next write
    ' address at 27 and the checksum of the 62 bytes before it at 62, each two bytes high first.
    Private Function Header(card() As Byte) As Integer
        ' The offsets in the comment above count from the first "SEM" found when the card is read
        ' as ASCII.
        Return Text.Encoding.ASCII.GetString(card).IndexOf("SEM")
    End Function

    <Fact>
    Public Sub EraseOnA4kBCardWritesTheSizeOfA4kBCard()
        Dim file As String = Path.Combine(folder, "MasterRD.card")
        Dim card() As Byte = System.IO.File.ReadAllBytes(file)
        card(7) = &H18
        System.IO.File.WriteAllBytes(file, card)
        Assert.Equal(0, form.RFID_Card_Erase())
        card = System.IO.File.ReadAllBytes(file)
        Dim h As Integer = Header(card)
        ' Both values are read high byte first and summed: size at h+25 and h+26 plus the next
        ' write address at h+27 and h+28 must come to 3582.
        Assert.Equal(3582, card(h + 25) * 256 + card(h + 26) + card(h + 27) * 256 + card(h + 28))
    End Sub

    <Fact>
    Public Sub TheCardAsTextStopsWhereTheLastRecordIsCutShort()
        Dim file As String = Path.Combine(folder, "MasterRD.card")
        Dim card() As Byte = System.IO.File.ReadAllBytes(file)
        Dim h As Integer = Header(card)
        ' The low byte of the next write address moves 4 bytes further on, and the low byte of the
        ' checksum at h+63 moves by the same 4 so the changed header is still accepted.
        card(h + 28) = CByte(card(h + 28) + 4)
        card(h + 63) = CByte(card(h + 63) + 4)
        System.IO.File.WriteAllBytes(file, card)
        form.rfid.RFID_Card_Info()
        Dim text As String = Nothing
        ' The export runs on a task limited to 20 seconds, so a loop that never ends on the
        ' cut-short record fails the test instead of hanging it.
        Assert.True(Threading.Tasks.Task.Run(Sub() text = form.rfid.ExportCardDataToString()).Wait(20000))
        Assert.Contains("Shift End", text)
        Assert.Contains("Unknown: 255", text)
    End Sub

    <Fact>
    Public Sub TheCardAsTextGivesItsParametersAndRecords()
        form.rfid.RFID_Card_Info()
        Dim text As String = form.rfid.ExportCardDataToString()
        Assert.Contains("CARD SERIAL: 04536A92C25E80", text)
        Assert.Contains("COMPANY:    Taxi Sued", text)
        Assert.Contains("Shift Start", text)
        Assert.Contains("Normal Trip", text)
        Assert.Contains("Shift End", text)
        ' An intact card's text must not report skipped pages.
        Assert.DoesNotContain("Pages Skipped", text)
    End Sub

End Class
