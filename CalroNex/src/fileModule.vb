Option Explicit On
Option Strict On

Imports System.IO
Imports System.Net
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Gathers file helpers for the form: text files, binary files with one byte per character, Base64
''' strings encrypted with Rijndael, and files fetched over the web. encryptData and decryptData are
''' inverses, so both must use the same mode, key, IV and padding. Text reads report failure as an
''' empty string, while saveFile and DownloadFile let exceptions reach the caller. readWebFile gets
''' its text by way of a temporary file and the stream overload of loadFile.
''' </summary>
Module fileModule

    ''' <summary>
    ''' Every cell ends with a semicolon, the last one included, and every row ends with a newline.
    ''' Rows a,b and c,d give a;b; then c;d;, and a table with no rows gives an empty string.
    ''' </summary>
    Public Function convertDataTableToString(ByVal datatable1 As DataTable) As String

        Dim str = ""

        For i1 = 0 To datatable1.Rows.Count - 1
            For i2 = 0 To datatable1.Columns.Count - 1
                str &= datatable1.Rows(i1)(i2).ToString & ";"
            Next
            str &= vbNewLine
        Next

        Return str
    End Function

#Region "Encrypt & Decrypt"
    Public Function encryptData(ByVal data As String) As String

        Dim RijndaelAlg = Rijndael.Create
        Dim enStr As String
        Dim len As Integer

        RijndaelAlg.Mode = CipherMode.CBC


        ' UnicodeEncoding yields two bytes per character, so the key and IV byte lengths are twice
        ' their string lengths. decryptData must derive the same bytes, or decryption fails.
        RijndaelAlg.Key = New System.Text.UnicodeEncoding().GetBytes("KEY_PLACEHOLDER!")
        RijndaelAlg.IV = New System.Text.UnicodeEncoding().GetBytes("@ncrypt1")

        Dim msEncrypt As New MemoryStream
        ' Padding is left at the Rijndael default of PKCS7, which decryptData sets explicitly.
        Dim csEncrypt As New CryptoStream(msEncrypt, RijndaelAlg.CreateEncryptor(RijndaelAlg.Key, RijndaelAlg.IV), CryptoStreamMode.Write)
        Dim FromEncrypt() As Byte = New System.Text.UnicodeEncoding().GetBytes(data)
        len = FromEncrypt.Length
        csEncrypt.Write(FromEncrypt, 0, len)
        ' FlushFinalBlock writes the padded last block; without it, msEncrypt would lack the tail
        ' of the ciphertext.
        csEncrypt.FlushFinalBlock()

        enStr = Convert.ToBase64String(msEncrypt.ToArray) 'Сериализация

        msEncrypt.Close()
        csEncrypt.Close()

        Return enStr
    End Function

    Public Function decryptData(ByVal data As String) As String

        Dim RijndaelAlg = Rijndael.Create
        Dim desStr As String
        Dim len As Integer

        RijndaelAlg.Mode = CipherMode.CBC


        RijndaelAlg.Key = New System.Text.UnicodeEncoding().GetBytes("KEY_PLACEHOLDER!")
        RijndaelAlg.IV = New System.Text.UnicodeEncoding().GetBytes("@ncrypt1")
        RijndaelAlg.Padding = PaddingMode.PKCS7

        Dim base64Str() As Byte = Convert.FromBase64String(data)

        Dim ms As MemoryStream = New MemoryStream(base64Str) ' инициалиация потока объектами ms - объект страоваемый переменной str
        ' Plaintext is never longer than its ciphertext, so a buffer sized from the decoded input
        ' is large enough.
        Dim temp(base64Str.Length) As Byte ' создаем ВРЕМЕННЫЙ массив такого же размера что и ms для последующей записи в него
        Dim cs As CryptoStream = New CryptoStream(ms, RijndaelAlg.CreateDecryptor(RijndaelAlg.Key, RijndaelAlg.IV), CryptoStreamMode.Read) ' инициируем объект для расшифровки

        ' len counts the bytes actually decrypted, so GetString skips the unused tail of temp.
        len = cs.Read(temp, 0, temp.Length)
        desStr = New System.Text.UnicodeEncoding().GetString(temp, 0, len)

        ms.Close()
        cs.Close()
        Return desStr
    End Function

#End Region


#Region "Text file"
    Public Sub saveFile(ByVal path As String, ByVal data As String, ByVal append As Boolean)
        Dim writer As StreamWriter = Nothing
        Try
            If File.Exists(path) Then
                ' An existing file honours append and uses the system ANSI code page. A new file
                ' is created by File.CreateText in UTF-8, where append has no effect.
                writer = New StreamWriter(path, append, System.Text.Encoding.Default)
            Else
                writer = File.CreateText(path)
            End If
            writer.Write(data)
        Catch ex As Exception
            ' The exception is rethrown once Finally has closed the writer.
            Throw
        Finally
            If writer IsNot Nothing Then
                writer.Close()
                writer.Dispose()
            End If
        End Try
    End Sub

    Public Function loadFile(ByVal path As String) As String

        Dim file As StreamReader
        Dim data As String

        Try
            ' A missing or unreadable file yields an empty string, so callers such as Form1_Load
            ' fall back to their defaults.
            file = New StreamReader(path)
            data = file.ReadToEnd
            file.Close()
            file.Dispose()
        Catch ex As Exception
            data = ""
        End Try

        Return data
    End Function

    Public Function loadFile(ByVal fstream As Stream) As String

        Dim file As StreamReader
        Dim data As String

        Try
            ' Closing the reader also closes fstream.
            file = New StreamReader(fstream)
            data = file.ReadToEnd
            file.Close()
            file.Dispose()
        Catch ex As Exception
            data = ""
        End Try

        Return data
    End Function
#End Region


#Region "Bin file"

    Public Sub writeToBinFile(ByVal text As String, ByVal path As String)
        Dim binFile As New System.IO.FileStream(path, System.IO.FileMode.Create, IO.FileAccess.Write)
        Try
            ' Each character becomes one byte through Asc, its ANSI code. FileMode.Create
            ' truncates an existing file, and a failure leaves the bytes written so far.
            For i = 1 To text.Length
                binFile.WriteByte(CByte(Asc(Mid(text, i, 1))))
            Next
        Catch ex As Exception
        Finally
            binFile.Close()
            binFile.Dispose()
        End Try
    End Sub

    Public Function readFromBinFile(ByVal path As String) As String
        Dim text As String = ""
        Dim binFile As System.IO.FileStream = Nothing

        Try
            binFile = New System.IO.FileStream(path, System.IO.FileMode.Open, IO.FileAccess.Read)
            ' Each byte becomes one character through Chr, the inverse of writeToBinFile; bytes 65
            ' and 66 give AB, and a missing file gives an empty string.
            Do Until binFile.Position = binFile.Length
                text &= Chr(binFile.ReadByte)
            Loop
        Catch ex As Exception
        Finally
            If binFile IsNot Nothing Then
                binFile.Close()
                binFile.Dispose()
            End If
        End Try

        Return text
    End Function

#End Region

#Region "Web file"

    Public Function readWebFile(ByVal url As String) As String
        Dim webStream As Stream
        Dim str As String = ""

        ' Any failure during the request, the read or the temporary file leaves str empty.
        Try
            Dim req As WebRequest = WebRequest.Create(url)
            req.Credentials = New NetworkCredential("USERNAME_PLACEHOLDER", "PASSWORD_PLACEHOLDER")
            Dim resp As WebResponse = req.GetResponse
            webStream = resp.GetResponseStream

            ' An upper bound of 100000 gives 100001 bytes. Each time the buffer fills, its length
            ' doubles, for example to 200002 with 100001 bytes free.
            Dim buffer(100000) As Byte
            Dim remaining As Integer = buffer.Length
            Dim offset As Integer = 0

            While (remaining > 0)
                Dim count As Integer = webStream.Read(buffer, offset, remaining)
                If (count = 0) Then
                    Exit While
                End If
                offset = offset + count
                remaining = remaining - count
                If remaining = 0 Then
                    ReDim Preserve buffer(buffer.Length * 2 - 1)
                    remaining = buffer.Length - offset
                End If
            End While
            Dim tempPath As String = Path.GetTempFileName()
            Dim tempFile As New FileStream(tempPath, FileMode.Create, FileAccess.ReadWrite)
            tempFile.Write(buffer, 0, offset)
            ' Rewinding lets loadFile read from the start of what was just written.
            tempFile.Position = 0
            str = loadFile(tempFile)
            webStream.Close()
            resp.Close()
            tempFile.Close()
            File.Delete(tempPath)

        Catch ex As Exception
        End Try


        Return str
    End Function

    Public Sub DownloadFile(ByVal url As String, ByVal path As String)
        Dim myClient As New WebClient
        myClient.Credentials = New NetworkCredential("USERNAME_PLACEHOLDER", "PASSWORD_PLACEHOLDER")
        ' Failures are not caught here and reach the caller.
        myClient.DownloadFile(url, path)
    End Sub

#End Region

End Module
