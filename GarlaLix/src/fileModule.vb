Option Explicit On
Option Strict On
Option Compare Binary

Imports System.text
Imports System.IO

''' <summary>
''' Reads and writes UTF-8 text files for the library and reports failure by value rather than by
''' exception: saveFile returns cEXCEPTION_ERROR or cOK, and loadFile returns an empty string.
''' </summary>
Friend Module fileModule


    Friend Function saveFile(ByVal path As String, ByVal data As String, ByVal append As Boolean) As Byte
        Dim sw As StreamWriter = Nothing
        Try
            If File.Exists(path) Then
                ' Clearing attributes such as read-only lets the StreamWriter open an existing
                ' file.
                File.SetAttributes(path, FileAttributes.Normal)
                sw = New StreamWriter(path, append, Encoding.UTF8)
            Else
                ' File.CreateText also writes UTF-8, so both branches match the encoding loadFile
                ' reads.
                sw = File.CreateText(path)
                File.SetAttributes(path, FileAttributes.Normal)
            End If
            sw.Write(data)
            sw.Close()
            sw.Dispose()
        Catch ex As Exception
            Return cEXCEPTION_ERROR
        Finally
            If sw IsNot Nothing Then sw.Close()
        End Try
        Return cOK
    End Function

    Friend Function loadFile(ByVal path As String) As String
        Dim sr As StreamReader = Nothing
        Try
            sr = New StreamReader(path, Encoding.UTF8)
            ' Assigning to the function name sets the value returned on success.
            loadFile = sr.ReadToEnd
            sr.Close()
            sr.Dispose()
        Catch ex As Exception
            Return ""
        Finally
            If sr IsNot Nothing Then sr.Close()
        End Try
    End Function


End Module
