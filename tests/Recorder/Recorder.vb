' Writes the arguments it was started with to started.txt in the current folder.
Module Recorder
    Sub Main(args() As String)
        IO.File.WriteAllText("started.txt", "started " & String.Join(" ", args))
    End Sub
End Module
