Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' Update against the stand-in update server, in a folder whose CalroNex.exe is a stand-in
' application that records how it was started.
Public Class UpdateTests
    Implements IDisposable

    ''' <summary>
    ''' The output folder holds Update.exe, Recorder.exe and the updates folder whose files the
    ''' server hands out.
    ''' </summary>
    Private ReadOnly bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly folder As String = TestFolder.Create()
    Private ReadOnly server As HttpListener
    Private ReadOnly address As String = ""
    Private ReadOnly startedFile As String = Path.Combine(folder, "started.txt")

    Public Sub New()
        ' StartServer fills address through ByRef, so this must come before anything that uses
        ' address.
        server = TestFolder.StartServer(address)
        ' Starting "CalroNex.exe" in the folder runs Recorder, which writes started.txt with its
        ' arguments.
        File.Copy(Path.Combine(bin, "Recorder.exe"), Path.Combine(folder, "CalroNex.exe"))
        File.WriteAllText(Path.Combine(folder, "notes.txt"), "old notes")
        ' The local and server copies of notes.txt differ, so a test can tell whether the download
        ' replaced the file.
        File.WriteAllText(Path.Combine(bin, "updates", "notes.txt"), "new notes")
        File.Copy(Path.Combine(bin, "Recorder.exe"), Path.Combine(bin, "updates", "CalroNex.exe"), True)
        ' Downloads and started.txt are written relative to the current folder, so it must be the
        ' test folder.
        Directory.SetCurrentDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Stop()
    End Sub

    ' Update's Form1 as its Form1_Load leaves it for -p "CalroNex.exe;notes.txt;URL://address;".
    Private Function UpdateForm(Optional second As String = "notes.txt") As Form
        Dim form As New Update.Form1()
        ' CObj gives the three anonymous objects the same type, so they fit in one array.
        For Each field In {New With {.Name = "downloads", .Value = CObj(New String() {"CalroNex.exe", second})},
                           New With {.Name = "applicationName", .Value = CObj("CalroNex.exe")},
                           New With {.Name = "url", .Value = CObj(address)}}
            ' The fields are not public, so they are set by reflection; a name that does not match
            ' a field gives Nothing from GetField, and SetValue then throws.
            GetType(Update.Form1).GetField(field.Name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, field.Value)
        Next
        Return form
    End Function

    Private Sub Click(form As Form, handler As String)
        ' The private handler is called directly with a Nothing sender, as if its button had been
        ' clicked.
        GetType(Update.Form1).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {Nothing, EventArgs.Empty})
    End Sub

    Private Function Started() As String
        ' The application starts as a separate process, so this polls 100 times at 100 ms, about
        ' 10 seconds, and returns Nothing if started.txt never appears.
        For i As Integer = 1 To 100
            If File.Exists(startedFile) Then Return File.ReadAllText(startedFile)
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub AnApplicationWithoutALineQuitsAtOnceAndOneWithALineWaits()
        Dim startInfo As New ProcessStartInfo("mono", """" & Path.Combine(bin, "Update.exe") & """ -p ""Unknown.exe;URL://" & address & ";""")
        startInfo.UseShellExecute = False
        Using update As Process = Process.Start(startInfo)
            Assert.True(update.WaitForExit(20000))
        End Using

        startInfo.Arguments = """" & Path.Combine(bin, "Update.exe") & """ -p ""CalroNex.exe;URL://" & address & ";"""
        Using update As Process = Process.Start(startInfo)
            ' This run must still be going after 5 seconds, so it is killed; since started.txt is
            ' never written, it did not start the application.
            Assert.False(update.WaitForExit(5000))
            update.Kill()
        End Using
        Assert.Null(Started())
    End Sub

    <Fact>
    Public Sub AFileOfMoreThanAHundredKilobytesIsReadWhole()
        ' 20000 lines make the file larger than 100 kB, and readWebFile must return all of it.
        Dim text As String = String.Join(vbCrLf, Enumerable.Range(1, 20000).Select(Function(i) "App" & i & ".exe;1.0." & i & ";"))
        File.WriteAllText(Path.Combine(bin, "updates", "long.txt"), text)
        Assert.Equal(text, CalroNex.fileModule.readWebFile(address & "long.txt"))
    End Sub

    <Fact>
    Public Sub UpdateDownloadsEachNamedFileAndStartsTheApplication()
        Using form As Form = UpdateForm()
            Click(form, "UpdateButton_Click")
        End Using
        Assert.Equal("new notes", File.ReadAllText(Path.Combine(folder, "notes.txt")))
        ' The trailing space is there because no arguments follow "started ".
        Assert.Equal("started ", Started())
    End Sub

    <Fact>
    Public Sub AFileTheServerDoesNotHaveIsToldAndTheApplicationIsNotStarted()
        Dim told As Boolean = False
        ' The error box would block UpdateButton_Click; the timer ticks on the same thread while
        ' the box waits, closes any open form titled "Error" and records that one appeared.
        Using form As Form = UpdateForm("missing.txt"), closer As New Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                            If box.Text = "Error" Then
                                                told = True
                                                box.Close()
                                            End If
                                        Next
                                    End Sub
            closer.Start()
            Click(form, "UpdateButton_Click")
        End Using
        Assert.True(told)
        Assert.Null(Started())
    End Sub

    <Fact>
    Public Sub SkipStartsTheApplicationWithSkipUpdate()
        Using form As Form = UpdateForm()
            Click(form, "SkipButton_Click")
        End Using
        ' Skip starts the application with -SkipUpdate and downloads nothing, so notes.txt keeps
        ' its old contents.
        Assert.Equal("started -SkipUpdate", Started())
        Assert.Equal("old notes", File.ReadAllText(Path.Combine(folder, "notes.txt")))
    End Sub

End Class
