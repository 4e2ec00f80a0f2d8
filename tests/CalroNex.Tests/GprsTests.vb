' Drives ComGPRS the way the GPRS tab's download job does, against a local HTTP server that each
' test instance starts on a free port and names in the GPRS_SERVER environment variable. Download
' sets the credentials and a taxi, asks for a day range, expects result 0 and rewinds. ReadAll
' then pulls records with readNext until the byte 100 ends them. The tests check the saved CSV and
' the parsed ComShift and ComTrip records, repeated downloads, a row cut short, the server's error
' answers and the form's field checks.
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports Xunit

' The GPRS tab's download job, through ComGPRS as gprsBackgroundWorker_DoWork calls it, against the
' stand-in data server started in this process.
Public Class GprsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own server and
    ''' port, stopped again in Dispose.
    ''' </summary>
    Private ReadOnly server As HttpListener

    Public Sub New()
        Dim address As String = ""
        server = TestFolder.StartServer(address)
        Environment.SetEnvironmentVariable("GPRS_SERVER", address)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Stop()
        ' Clearing the variable keeps a stopped server's address from carrying over into later
        ' tests in this process.
        Environment.SetEnvironmentVariable("GPRS_SERVER", Nothing)
    End Sub

    ' As DoWork does: credentials, the taxi, the dates as yyyyMMdd.
    Private Function Download(password As String, taxi() As String, fromDate As Date, toDate As Date) As GarlaLix.ComGPRS
        Dim gprs As New GarlaLix.ComGPRS()
        gprs.setCredentials("demo", password)
        ' One identifier is a serial number. Two are a TPID and its number, which the server
        ' answers by putting the TPID in column 1 and inserting the TPID number as column 2.
        If taxi.Length = 2 Then gprs.setTaxiIdentifiers(taxi(0), taxi(1)) Else gprs.setTaxiIdentifiers(taxi(0))
        ' The server takes both days as included, so 28 to 30 November asks for three whole days.
        Assert.Equal(0, CInt(gprs.downloadDataFromServer(fromDate.ToString("yyyyMMdd"), toDate.ToString("yyyyMMdd"))))
        gprs.rewind()
        Return gprs
    End Function

    Private Function ReadAll(gprs As GarlaLix.ComGPRS) As List(Of Object)
        Dim result As New List(Of Object)
        Do
            Dim record As Object = gprs.readNext()
            ' Only a Byte equal to 100 ends the loop. Any other return, including another byte
            ' code such as 255, is kept as a record.
            If TypeOf record Is Byte AndAlso CByte(record) = 100 Then Return result
            result.Add(record)
        Loop
    End Function

    <Fact>
    Public Sub DownloadBySerialNumberGivesTheShiftsBetweenTheDates()
        Dim gprs As GarlaLix.ComGPRS = Download("secret", {"3021001"}, #11/28/2026#, #11/30/2026#)
        Dim file As String = Path.Combine(TestFolder.Create(), "gprs.csv")
        Assert.Equal(0, CInt(gprs.saveDataToFile(file, False)))
        ' Blank lines are dropped, so the header and 12 rows give 13 lines.
        Dim lines() As String = System.IO.File.ReadAllLines(file).Where(Function(l) l <> "").ToArray()
        Assert.StartsWith("timestamp;serialNumber;command;sequence;startTime;endTime;", lines(0))
        Assert.Equal(12, lines.Length - 1)
        Assert.All(lines.Skip(1), Sub(l) Assert.Contains(";3021001;", l))

        ' The same download that was saved gives the records, so the 12 rows come back as 12
        ' records.
        Dim records As List(Of Object) = ReadAll(gprs)
        Assert.Equal(12, records.Count)
        Dim start As GarlaLix.ComShift = Assert.IsType(Of GarlaLix.ComShift)(records(0))
        Assert.Equal("Shift Start", start.DATA_TYPE)
        ' VB date literals are month/day/year, so this is 28 November 2026 at 07:00.
        Assert.Equal(#11/28/2026 7:00:00 AM#, start.DATE_TIME)
        Dim trip As GarlaLix.ComTrip = Assert.IsType(Of GarlaLix.ComTrip)(records(1))
        Assert.Equal("Normal Trip", trip.DATA_TYPE)
        Assert.Equal(8200, trip.TOTAL_DISTANCE)
        Assert.Equal(7700, trip.TOTAL_DISTANCE_HIRED)
        Assert.Equal("HB-TX 42", trip.CAR_ID)
        Assert.Equal("Empty Trip", CType(records(2), GarlaLix.ComTrip).DATA_TYPE)
        Assert.Equal("Break", CType(records(4), GarlaLix.ComTrip).DATA_TYPE)
        ' records(6) closes the first shift, and records(7) opens the second, whose end at
        ' records(11) carries shift serial 102.
        Dim ending As GarlaLix.ComShift = Assert.IsType(Of GarlaLix.ComShift)(records(6))
        Assert.Equal("Shift End", ending.DATA_TYPE)
        Assert.Equal("101", ending.SHIFT_SERIAL)
        Assert.Equal(33000, ending.TOTAL_DISTANCE)
        Assert.Equal("3021001", ending.TAXI_SERIAL)
        Assert.Equal("Shift Start", CType(records(7), GarlaLix.ComShift).DATA_TYPE)
        Assert.Equal("102", CType(records(11), GarlaLix.ComShift).SHIFT_SERIAL)
    End Sub

    <Fact>
    Public Sub DownloadByTpidGivesTheRowsWithTheTpidNumber()
        ' Asking for a single day by TPID gives four records, and the first one still carries the
        ' taxi's serial number.
        Dim gprs As GarlaLix.ComGPRS = Download("secret", {"hb", "143"}, #12/1/2026#, #12/1/2026#)
        Dim records As List(Of Object) = ReadAll(gprs)
        Assert.Equal(4, records.Count)
        Dim start As GarlaLix.ComShift = Assert.IsType(Of GarlaLix.ComShift)(records(0))
        Assert.Equal("3021002", start.TAXI_SERIAL)
        Assert.Equal("Normal Trip", CType(records(1), GarlaLix.ComTrip).DATA_TYPE)
        Assert.Equal("Shift End", CType(records(3), GarlaLix.ComShift).DATA_TYPE)
        Assert.Equal("202", CType(records(3), GarlaLix.ComShift).SHIFT_SERIAL)
    End Sub

    ' The tab downloads again and again in one session: each download is answered.
    <Fact>
    Public Sub ThreeDownloadsInARowAreEachAnswered()
        ' The extra parentheses make each element a String() for the For Each. HB with 142 names
        ' taxi 3021001, so only the 3021002 download expects its own serial.
        For Each taxi As String() In {({"3021001"}), ({"3021002"}), ({"HB", "142"})}
            Dim records As List(Of Object) = ReadAll(Download("secret", taxi, #11/28/2026#, #11/30/2026#))
            Assert.Equal(If(taxi(0) = "3021002", "3021002", "3021001"), CType(records(0), GarlaLix.ComShift).TAXI_SERIAL)
        Next
    End Sub

    ' A downloaded line too short to hold a command, as downloadDataFromServer leaves it in p_data.
    <Fact>
    Public Sub ALineTooShortForARecordGives255AndReadingGoesOn()
        Dim gprs As New GarlaLix.ComGPRS()
        gprs.setTaxiIdentifiers("3021001")
        ' p_data is private, so reflection sets it to a header, a row holding only a timestamp and
        ' serial number, and an empty last line.
        GetType(GarlaLix.ComGPRS).GetField("p_data", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(gprs,
            New String() {"timestamp;serialNumber;command;sequence;startTime;endTime;", "2026-12-20 10:00:00;3021001", ""})
        gprs.rewind()
        Assert.Equal(255, CInt(gprs.readNext()))
        ' After the short row gives 255, the next call gives the end marker 100.
        Assert.Equal(100, CInt(gprs.readNext()))
    End Sub

    <Fact>
    Public Sub WrongCredentialsOrAnUnknownTaxiGive101()
        Dim gprs As New GarlaLix.ComGPRS()
        gprs.setCredentials("demo", "wrong")
        gprs.setTaxiIdentifiers("3021001")
        ' For a wrong password or a serial not in its list, the server sends an error line without
        ' the header, and both give 101.
        Assert.Equal(101, CInt(gprs.downloadDataFromServer("20261128", "20261130")))
        gprs.setCredentials("demo", "secret")
        gprs.setTaxiIdentifiers("9999999")
        Assert.Equal(101, CInt(gprs.downloadDataFromServer("20261128", "20261130")))
    End Sub

    <Fact>
    Public Sub AnEmptyOrUnreadableFieldTurnsPinkAndNothingIsSent()
        ' With every field empty, download marks the user name pink. Once user, password and
        ' serial are filled in, that box is no longer pink, but the empty from date is, and the
        ' background worker never starts.
        Using form As New CalroNex.Form1()
            form.Show()
            form.ApiTabControl.SelectedTab = form.gprsTabPage
            form.downloadButton.PerformClick()
            Assert.Equal(Color.Pink, form.userNameTextBox.BackColor)

            form.userNameTextBox.Text = "demo"
            form.passwordTextBox.Text = "secret"
            form.serialNumberTextBox.Text = "3021001"
            form.downloadButton.PerformClick()
            Assert.NotEqual(Color.Pink, form.userNameTextBox.BackColor)
            Assert.Equal(Color.Pink, form.fromDateMaskedTextBox.BackColor)
            Assert.False(form.gprsBackgroundWorker.IsBusy)
        End Using
    End Sub

End Class
