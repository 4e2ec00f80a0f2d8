''' <summary>
''' Launches a program or document through the Windows shell with the given arguments and verb,
''' reports any start failure in an error box, and returns at once without waiting for the process.
''' </summary>
Module ProcessModule
    Sub StartProcess(ByVal path As String, ByVal args As String, ByVal verb As String)
        Dim proc As Process = Nothing
        Dim startInfo As New ProcessStartInfo
        startInfo.FileName = path
        ' The verb is set only on OS major version 6 or higher; older systems use the default
        ' shell action.
        If Environment.OSVersion.Version.Major >= 6 Then
            startInfo.Verb = verb
        End If
        startInfo.Arguments = args
        startInfo.WindowStyle = ProcessWindowStyle.Normal
        startInfo.UseShellExecute = True

        Try
            proc = Process.Start(startInfo)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' proc stays Nothing if Start throws or returns Nothing, and Dispose releases only the
            ' handle, not the running process.
            If proc IsNot Nothing Then
                proc.Dispose()
            End If
        End Try
    End Sub
End Module
