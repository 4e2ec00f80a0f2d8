Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Module TestFolder

    ' A new empty folder for one test's files.
    Function Create() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "CalroNexTests", Path.GetRandomFileName())).FullName
    End Function

    ' Starts the stand-in servers on a free port of this machine and gives their address.
    Function StartServer(ByRef address As String) As HttpListener
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        address = "http://127.0.0.1:" & port & "/"
        Return Servers.Server.Start(port)
    End Function

End Module
