Option Compare Text

Imports System.IO
Imports System.Net

<Serializable()> _
<System.Runtime.InteropServices.Guid("c5feab85-7f4c-2126-a6e0-7009eaa06c13")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("GarlaLix.ComGPRS")> _
Public Class ComGPRS
    Implements _ComGPRS
    ''' <summary>
    ''' Set together with p_password by setCredentials and sent as the unm and pwd query values of
    ''' every download.
    ''' </summary>
    Private p_username As String
    Private p_password As String

    ''' <summary>
    ''' Only one identifier mode is active at a time: each setTaxiIdentifiers overload fills its own
    ''' fields and clears the others. The URL and column layout are chosen by whether this field is
    ''' empty, so a Nothing or "" value selects the tpId/tpIdNo layout.
    ''' </summary>
    Private p_serialNumber As String
    Private p_tpId As String
    Private p_tpIdNo As String
    Private p_serial_or_tpId As Boolean

    Private p_format As String

    Private p_connectionSettingsAdded As Boolean = False
    Private p_startDate As String
    Private p_endDate As String

    ''' <summary>
    ''' Downloaded lines with line breaks removed. Element 0 is the header, so record reading starts
    ''' at index 1.
    ''' </summary>
    Private p_data() As String
    Private p_currentIndex As Integer
    ''' <summary>
    ''' The last "Shift Start" record read. Later shift and trip records get its data attached, and
    ''' it stays Nothing until one is seen.
    ''' </summary>
    Private pCurrentShift As ComShift

    Public ReadOnly Property USERNAME() As String Implements _ComGPRS.USERNAME
        Get
            Return p_username
        End Get
    End Property

    Public ReadOnly Property PASSWORD() As String Implements _ComGPRS.PASSWORD
        Get
            Return p_password
        End Get
    End Property

    Public ReadOnly Property TAXI_SERIAL_NUMBER() As String Implements _ComGPRS.TAXI_SERIAL_NUMBER
        Get
            Return p_serialNumber
        End Get
    End Property

    Public ReadOnly Property TAXI_TpId() As String Implements _ComGPRS.TAXI_TpId
        Get
            Return p_tpId
        End Get
    End Property

    Public ReadOnly Property TAXI_TpIdNo() As String Implements _ComGPRS.TAXI_TpIdNo
        Get
            Return p_tpIdNo
        End Get
    End Property

    Public Function LibraryVersion() As String Implements _ComGPRS.LibraryVersion
        ' Version.ToString gives "major.minor.build.revision"; any NUL characters are stripped
        ' from it.
        Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString.Replace(vbNullChar, "")
    End Function

    Public Function setCredentials(ByVal username As String, ByVal password As String) As Byte Implements _ComGPRS.setCredentials
        p_username = username
        p_password = password
        p_connectionSettingsAdded = True
        Return cOK
    End Function

    Public Function setTaxiIdentifiers(ByVal serialNumber As String) As Byte Implements _ComGPRS.setTaxiIdentifiers
        p_serialNumber = serialNumber
        p_tpId = ""
        p_tpIdNo = ""
        p_serial_or_tpId = True
        Return cOK
    End Function
    Public Function setTaxiIdentifiers(ByVal tpId As String, ByVal tpIdNo As String) As Byte Implements _ComGPRS.setTaxiIdentifiers
        ' tpId is stored upper-cased, so "ab" is sent as "AB".
        p_tpId = tpId.ToUpper
        p_tpIdNo = tpIdNo
        p_serialNumber = ""
        p_serial_or_tpId = False
        Return cOK
    End Function

    ''' <summary>
    ''' Returns cOK when the header matches, cDOWNLOAD_ERROR when it does not, and cEXCEPTION_ERROR
    ''' on a WebException. In that last case p_data keeps its earlier contents, and other exception
    ''' types propagate to the caller.
    ''' </summary>
    Public Function downloadDataFromServer(ByVal startDate As String, ByVal endDate As String) As Byte Implements _ComGPRS.downloadDataFromServer
        'initiates the file download
        p_startDate = startDate
        p_endDate = endDate
        p_format = "CSV"
        Dim data As String = ""
        Try
            Dim client As New System.Net.WebClient
            Dim strUrl As String = ""
            ' GPRS_SERVER, when set, points at another server than the taximeter data server.
            Dim server As String = Environment.GetEnvironmentVariable("GPRS_SERVER")
            ' Used when GPRS_SERVER is unset or empty.
            If String.IsNullOrEmpty(server) Then server = "https://taxidata.example/"
            ' With a serial number the query carries sn; otherwise it carries tpId and tpIdNo. All
            ' values are escaped so that characters such as & or = in credentials or dates cannot
            ' split the query.
            If p_serialNumber = "" Then
                strUrl = server & "retrieveData.aspx?unm=" & EncodeQueryValue(p_username) & "&pwd=" & EncodeQueryValue(p_password) & "&tpId=" _
                & EncodeQueryValue(p_tpId) & "&tpIdNo=" & EncodeQueryValue(p_tpIdNo) & "&fmt=" & EncodeQueryValue(p_format) & "&sDate=" & EncodeQueryValue(startDate) & "&eDate=" & EncodeQueryValue(endDate) & "&cols=114"
            Else
                strUrl = server & "retrieveData.aspx?unm=" & EncodeQueryValue(p_username) & "&pwd=" & EncodeQueryValue(p_password) & "&sn=" _
                & EncodeQueryValue(p_serialNumber) & "&fmt=" & EncodeQueryValue(p_format) & "&sDate=" & EncodeQueryValue(startDate) & "&eDate=" & EncodeQueryValue(endDate) & "&cols=114"
            End If
            Using stream As Stream = client.OpenRead(strUrl)
                client.Dispose()
                client = Nothing
                Dim contents As New System.Text.StringBuilder
                ' A Decoder keeps state between reads, so a multi-byte UTF-8 character split
                ' across two chunks is still decoded correctly.
                Dim decoder As System.Text.Decoder = System.Text.Encoding.UTF8.GetDecoder()
                While True
                    'Read the downloaded data
                    Dim bytes(4096) As Byte
                    Dim iBytesRead As Integer = stream.Read(bytes, 0, bytes.Length)

                    If iBytesRead <= 0 Then Exit While
                    ' If a chunk ends mid-character, the count can be 0, giving an empty array;
                    ' the pending bytes are completed on the next read.
                    Dim chars(decoder.GetCharCount(bytes, 0, iBytesRead) - 1) As Char
                    Dim charCount As Integer = decoder.GetChars(bytes, 0, iBytesRead, chars, 0)
                    contents.Append(chars, 0, charCount)
                End While
                data = contents.ToString()
            End Using
            ' CChar keeps only the first character of NewLine (vbCr on Windows). The loop below
            ' removes any leftover vbLf or vbCr, so "a\r\nb" becomes {"a", "b"}.
            p_data = data.Split(CChar(Environment.NewLine))
            For i As Integer = 0 To p_data.Length - 1
                p_data(i) = p_data(i).Replace(vbLf, "").Replace(vbCr, "")
            Next
            p_currentIndex = 1
            ' The header must contain one of the two layouts. On failure p_data is emptied, so
            ' readNext then sees index 1 > -1 and returns cEND_OF_DATA.
            If Not p_data(0).Contains("timestamp;serialNumber;command;sequence;startTime;endTime;") And _
                Not p_data(0).Contains("timestamp;tpId;tpIdNo;command;sequence;startTime;endTime;") Then
                p_data = New String() {}
                Return cDOWNLOAD_ERROR 'wrong username/pwd combo or wrong serial number
            End If
        Catch ex As System.Net.WebException
            Return cEXCEPTION_ERROR 'something got wrong with the download
        End Try
        Return cOK
    End Function

    Private Shared Function EncodeQueryValue(ByVal value As String) As String
        ' Nothing becomes an empty query value instead of failing in EscapeDataString.
        If value Is Nothing Then Return ""
        Return Uri.EscapeDataString(value)
    End Function

    ''' <summary>
    ''' Returns a ComShift or ComTrip object, or a status code: cEND_OF_DATA past the last line or
    ''' at an empty line, cEXCEPTION_ERROR if a line cannot be parsed. Calling it before any
    ''' download fails on the Nothing array and returns cEXCEPTION_ERROR.
    ''' </summary>
    Public Function readNext() As Object Implements _ComGPRS.readNext
        Dim record As Object = New Object
        Try
            ' The trailing newline of the download leaves an empty last element, which ends
            ' reading here. An empty line in the middle also stops reading.
            If p_currentIndex > p_data.Length - 1 OrElse p_data(p_currentIndex) = "" Then
                Return cEND_OF_DATA
            End If
            Dim pieces() As String
            pieces = p_data(p_currentIndex).Split(CChar(";"))
            'Retrieves the command of the record
            'For serial numbers
            'timestamp;serialNumber;command;sequence;startTime;endTime;
            'For TPID/TpIdNo
            'timestamp;tpId;tpIdNo;command;sequence;startTime;endTime;
            Dim command As String = ""
            ' The tpId layout has one more column before command: "t;AB;12;trips" gives index 3,
            ' while "t;SN1;trips" gives index 2.
            If p_serialNumber = "" Then
                command = pieces(3)
            Else
                command = pieces(2)
            End If
            ' Under Option Compare Text these cases match without regard to case, so "Trips" also
            ' matches "trips".
            Select Case command
                Case "shifts"
                    record = New ComShift(pieces)
                    ' record is typed Object, so DATA_TYPE and addShiftStartData are bound late at
                    ' run time.
                    If record.DATA_TYPE = "Shift Start" Then
                        pCurrentShift = record
                    Else
                        record.addShiftStartData(pCurrentShift)
                    End If
                Case "trips"
                    record = New ComTrip(pieces)
                    record.addShiftStartData(pCurrentShift)
                Case "EmptyTrip"
                    record = New ComTrip(pieces)
                    record.addShiftStartData(pCurrentShift)
                ' EmptyTripBS, StateChanged and unknown commands get no shift start data.
                Case "EmptyTripBS"
                    record = New ComTrip(pieces)
                Case "SpecialTrip"
                    record = New ComTrip(pieces)
                    record.addShiftStartData(pCurrentShift)
                Case "Break"
                    record = New ComTrip(pieces)
                    record.addShiftStartData(pCurrentShift)
                Case "StateChanged"
                    record = New ComTrip(pieces)
                Case Else
                    record = New ComTrip(pieces)
            End Select
        Catch ex As Exception
            'record is still a plain Object when the line could not be made into a record
            If TypeOf record Is ComShift OrElse TypeOf record Is ComTrip Then record.setValid(False)
            ' The index still advances, so the next call moves past the line that failed.
            p_currentIndex += 1
            Return cEXCEPTION_ERROR
        End Try
        p_currentIndex += 1
        Return record
    End Function

    Public Sub rewind() Implements _ComGPRS.rewind
        ' Index 1 skips the header line.
        p_currentIndex = 1
    End Sub
    Public Sub skipRecord() Implements _ComGPRS.skipRecord
        p_currentIndex += 1
    End Sub
    Public Sub skipRecords(ByVal numberOfRecords As Integer) Implements _ComGPRS.skipRecords
        ' No bounds check is made; an index past the end makes the next readNext return
        ' cEND_OF_DATA.
        p_currentIndex += numberOfRecords
    End Sub

    Public Function saveDataToFile(ByVal path As String, ByVal append As Boolean) As Byte Implements _ComGPRS.saveDataToFile
        'saves the contents of the p_data string array to file
        Dim files As New Text.StringBuilder
        ' The header line is written too. After a rejected download the array is empty, so an
        ' empty string is saved.
        For i As Integer = 0 To p_data.Length - 1
            files.Append(p_data(i) & Environment.NewLine)
        Next
        Return fileModule.saveFile(path, files.ToString, append)
    End Function

    ''' <summary>
    ''' Builds a boxed text report of the library version, credentials and taxi identifiers. Labels
    ''' are padded to 10, 16 or 20 characters so the values line up.
    ''' </summary>
    Public Overrides Function ToString() As String Implements _ComGPRS.ToString
        Dim str As New Text.StringBuilder
        str.Append("**************************************************************")
        str.Append(Environment.NewLine)
        str.Append("".PadRight(25) & "GPRS SETTINGS" & Environment.NewLine)
        str.Append("**************************************************************")
        str.Append(Environment.NewLine)
        str.Append("LibraryVersion: ".PadRight(16) & LibraryVersion & Environment.NewLine)
        str.Append(Environment.NewLine)
        str.Append("USERNAME: ".PadRight(10) & USERNAME & Environment.NewLine)
        str.Append("PASSWORD: ".PadRight(10) & PASSWORD & Environment.NewLine)
        str.Append(Environment.NewLine)
        str.Append("TAXI_SERIAL_NUMBER: ".PadRight(20) & TAXI_SERIAL_NUMBER & Environment.NewLine)
        str.Append("TAXI_TpId: ".PadRight(20) & TAXI_TpId & Environment.NewLine)
        str.Append("TAXI_TpIdNo: ".PadRight(20) & TAXI_TpIdNo & Environment.NewLine)

        str.Append("--------------------------------------------------------------")
        str.Append(Environment.NewLine)
        str.Append(Environment.NewLine)
        Return str.ToString
    End Function

End Class
