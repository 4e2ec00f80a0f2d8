' STAND-IN: the taximeter data web server that ComGPRS asks and the update web server that Update
' asks can't be had here. This plain replacement listens on 127.0.0.1 and the port given on its
' command line. retrieveData.aspx answers from the files in data\ beside it: users.txt (user name;
' password), taxis.txt (serial number;TPID;TPID number) and rows.csv (a header line, then one row a
' record with the taxi's serial number in column 1 and its start time in column 4). Every other
' path is a file of the updates\ folder beside it.

Imports System.Collections.Specialized
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text

Public Module Server

    Private ReadOnly Folder As String = Path.GetDirectoryName(GetType(Server).Assembly.Location)

    Public Sub Main(args() As String)
        Start(CInt(args(0)))
        Console.WriteLine("Listening on http://127.0.0.1:" & args(0) & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ' Serves on a background thread until the listener is stopped.
    Public Function Start(port As Integer) As HttpListener
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim worker As New Threading.Thread(Sub() Serve(listener))
        worker.IsBackground = True
        worker.Start()
        Return listener
    End Function

    Private Sub Serve(listener As HttpListener)
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As Exception
                Exit Sub
            End Try
            Dim body() As Byte = {}
            Dim requested As String = Uri.UnescapeDataString(context.Request.Url.AbsolutePath).TrimStart("/"c)
            If requested.EndsWith("retrieveData.aspx") Then
                body = Encoding.UTF8.GetBytes(RetrieveData(context.Request.QueryString))
            ElseIf File.Exists(Path.Combine(Folder, "updates", requested)) Then
                body = File.ReadAllBytes(Path.Combine(Folder, "updates", requested))
            Else
                context.Response.StatusCode = 404
            End If
            Try
                context.Response.ContentLength64 = body.Length
                context.Response.OutputStream.Write(body, 0, body.Length)
            Catch ex As HttpListenerException
            End Try
            context.Response.Close()
        End While
    End Sub

    ' The taxi's rows whose start time lies between sDate and eDate (yyyyMMdd, both days included),
    ' under the header; a line without the header for a wrong user or an unknown taxi. A taxi asked
    ' for by TPID gets the TPID in column 1 and its TPID number inserted as column 2.
    Private Function RetrieveData(query As NameValueCollection) As String
        Dim data As String = Path.Combine(Folder, "data")
        If Not File.ReadAllLines(Path.Combine(data, "users.txt")).Contains(query("unm") & ";" & query("pwd")) Then
            Return "Error: wrong user name or password" & vbCrLf
        End If

        Dim taxi() As String = Nothing
        For Each line As String In File.ReadAllLines(Path.Combine(data, "taxis.txt"))
            Dim fields() As String = line.Split(";"c)
            If If(query("sn") Is Nothing, fields(1) = query("tpId") AndAlso fields(2) = query("tpIdNo"), fields(0) = query("sn")) Then taxi = fields
        Next
        If taxi Is Nothing Then Return "Error: unknown taxi" & vbCrLf

        Dim firstDay As Date, lastDay As Date
        If Not Date.TryParseExact(query("sDate"), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, firstDay) OrElse _
           Not Date.TryParseExact(query("eDate"), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, lastDay) Then
            Return "Error: wrong dates" & vbCrLf
        End If

        Dim rows() As String = File.ReadAllLines(Path.Combine(data, "rows.csv"))
        Dim result As New StringBuilder
        result.Append(If(query("sn") Is Nothing, rows(0).Replace("timestamp;serialNumber;", "timestamp;tpId;tpIdNo;"), rows(0)) & vbCrLf)
        For Each row As String In rows.Skip(1)
            Dim columns As List(Of String) = row.Split(";"c).ToList()
            Dim started As Date = Date.ParseExact(columns(4), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            If columns(1) <> taxi(0) OrElse started.Date < firstDay OrElse started.Date > lastDay Then Continue For
            If query("sn") Is Nothing Then
                columns(1) = taxi(1)
                columns.Insert(2, taxi(2))
            End If
            result.Append(String.Join(";", columns) & vbCrLf)
        Next
        Return result.ToString
    End Function

End Module
