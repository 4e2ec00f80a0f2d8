Option Explicit On
Option Strict On

Imports System.IO
Imports System.Net
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports System.Text

Module fileModule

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


        RijndaelAlg.Key = New System.Text.UnicodeEncoding().GetBytes("KEY_PLACEHOLDER!")
        RijndaelAlg.IV = New System.Text.UnicodeEncoding().GetBytes("@ncrypt1")

        Dim msEncrypt As New MemoryStream
        Dim csEncrypt As New CryptoStream(msEncrypt, RijndaelAlg.CreateEncryptor(RijndaelAlg.Key, RijndaelAlg.IV), CryptoStreamMode.Write)
        Dim FromEncrypt() As Byte = New System.Text.UnicodeEncoding().GetBytes(data)
        len = FromEncrypt.Length
        csEncrypt.Write(FromEncrypt, 0, len)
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
        Dim temp(base64Str.Length) As Byte ' создаем ВРЕМЕННЫЙ массив такого же размера что и ms для последующей записи в него
        Dim cs As CryptoStream = New CryptoStream(ms, RijndaelAlg.CreateDecryptor(RijndaelAlg.Key, RijndaelAlg.IV), CryptoStreamMode.Read) ' инициируем объект для расшифровки

        len = cs.Read(temp, 0, temp.Length)
        desStr = New System.Text.UnicodeEncoding().GetString(temp, 0, len)

        ms.Close()
        cs.Close()
        Return desStr
    End Function

#End Region


#Region "Text file"
    Public Sub saveFile(ByVal path As String, ByVal data As String, ByVal append As Boolean)
        Dim str As StreamWriter = Nothing
        Try
            If File.Exists(path) Then
                str = New StreamWriter(path, append, System.Text.Encoding.Default)
            Else
                str = File.CreateText(path)
            End If
            str.Write(data)
        Catch ex As Exception
            Throw
        Finally
            If str IsNot Nothing Then
                str.Close()
                str.Dispose()
            End If
        End Try
    End Sub

    Public Function loadFile(ByVal path As String) As String

        Dim file As StreamReader
        Dim data As String

        Try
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

        Try
            Dim req As WebRequest = WebRequest.Create(url)
            req.Credentials = New NetworkCredential("USERNAME_PLACEHOLDER", "PASSWORD_PLACEHOLDER")
            Dim resp As WebResponse = req.GetResponse
            webStream = resp.GetResponseStream

            Dim mas(100000) As Byte
            Dim lng As Integer = mas.Length
            Dim offset As Integer = 0

            While (lng > 0)
                Dim r As Integer = webStream.Read(mas, offset, lng)
                If (r = 0) Then
                    Exit While
                End If
                offset = offset + r
                lng = lng - r
                If lng = 0 Then
                    ReDim Preserve mas(mas.Length * 2 - 1)
                    lng = mas.Length - offset
                End If
            End While
            Dim tempPath As String = Path.GetTempFileName()
            Dim FSC As New FileStream(tempPath, FileMode.Create, FileAccess.ReadWrite)
            FSC.Write(mas, 0, offset)
            FSC.Position = 0
            str = loadFile(FSC)
            webStream.Close()
            resp.Close()
            FSC.Close()
            File.Delete(tempPath)

        Catch ex As Exception
        End Try


        Return str
    End Function

    Public Sub DownloadFile(ByVal url As String, ByVal path As String)
        Dim myClient As New WebClient
        myClient.Credentials = New NetworkCredential("USERNAME_PLACEHOLDER", "PASSWORD_PLACEHOLDER")
        myClient.DownloadFile(url, path)
    End Sub

#End Region

End Module
