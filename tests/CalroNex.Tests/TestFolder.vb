Imports System.IO

Module TestFolder

    ' A new empty folder for one test's files.
    Function Create() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "CalroNexTests", Path.GetRandomFileName())).FullName
    End Function

End Module
