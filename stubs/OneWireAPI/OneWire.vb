' STAND-IN: the 1-Wire adapter library and the i-Buttons on its adapter are a device that can't be
' had here. This is a plain replacement with only the members ComiButton calls. Each key is a
' memory image, one file a key named by its 16-digit address (family code last), in the folder
' that the ONEWIRE_KEYS environment variable names (default: the OneWireKeys folder beside the
' program, filled by the build from stubs/OneWireAPI/keys). What is written on a key lands in its file.

Imports System.IO

Namespace java.util

    Public Class Enumeration
        Private items As IList
        Private index As Integer = 0

        Public Sub New(ByVal items As IList)
            Me.items = items
        End Sub

        Public Function hasMoreElements() As Boolean
            Return index < items.Count
        End Function

        Public Function nextElement() As Object
            index += 1
            Return items(index - 1)
        End Function
    End Class

End Namespace

Namespace com.dalsemi.onewire

    Public Class OneWireAccessProvider
        ' A USB adapter and a serial one, each with the ports it answers on.
        Private Shared ReadOnly adapters As String(,) = {{"DS9490", "USB"}, {"DS9097U", "COM"}}

        Public Shared Function enumerateAllAdapters() As java.util.Enumeration
            Dim list As New ArrayList
            For i As Integer = 0 To adapters.GetLength(0) - 1
                list.Add(New adapter.DSPortAdapter(adapters(i, 0), ""))
            Next
            Return New java.util.Enumeration(list)
        End Function

        Public Shared Function getAdapter(ByVal adapterName As String, ByVal portName As String) As adapter.DSPortAdapter
            For i As Integer = 0 To adapters.GetLength(0) - 1
                Dim number As Integer
                If adapterName = adapters(i, 0) AndAlso portName IsNot Nothing AndAlso portName.StartsWith(adapters(i, 1)) _
                    AndAlso Integer.TryParse(portName.Substring(adapters(i, 1).Length), number) AndAlso number >= 1 Then
                    Return New adapter.DSPortAdapter(adapterName, portName)
                End If
            Next
            Throw New IOException("No adapter " & adapterName & " on port " & portName)
        End Function
    End Class

End Namespace

Namespace com.dalsemi.onewire.adapter

    Public Class DSPortAdapter
        Public Const SPEED_REGULAR As Integer = 0
        Private name As String
        Private port As String

        Public Sub New(ByVal name As String, ByVal port As String)
            Me.name = name
            Me.port = port
        End Sub

        Public Overrides Function ToString() As String
            Return name & " adapter " & port
        End Function

        ' The keys in the folder, then the adapter's own ID chip (family 81).
        Public Function getAllDeviceContainers() As java.util.Enumeration
            Dim list As New ArrayList
            Dim folder As String = Environment.GetEnvironmentVariable("ONEWIRE_KEYS")
            If String.IsNullOrEmpty(folder) Then folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OneWireKeys")
            If Directory.Exists(folder) Then
                For Each file As String In Directory.GetFiles(folder)
                    If Path.GetFileName(file).Length = 16 Then list.Add(New container.OneWireContainer(Path.GetFileName(file).ToUpper(), file))
                Next
            End If
            list.Add(New container.OneWireContainer("6D0000000A1B2C81", Nothing))
            Return New java.util.Enumeration(list)
        End Function

        ''' <summary>
        ''' Always False in this stub, where the library asks the adapter whether it can run
        ''' overdrive speed.
        ''' </summary>
        Public Function canOverdrive() As Boolean
            Return False
        End Function

        Public Function canProgram() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Does nothing here, while the library changes the adapter's 1-Wire speed.
        ''' </summary>
        Public Sub setSpeed(ByVal speed As Integer)
        End Sub

        ''' <summary>
        ''' Returns True at once without claiming the port, while the library's call gets exclusive
        ''' use of the adapter and, when blocking is True, waits for it.
        ''' </summary>
        Public Function beginExclusive(ByVal blocking As Boolean) As Boolean
            Return True
        End Function

        Public Sub endExclusive()
        End Sub

        Public Sub setSearchAllDevices()
        End Sub

        Public Sub targetAllFamilies()
        End Sub

        Public Sub freePort()
        End Sub
    End Class

End Namespace

Namespace com.dalsemi.onewire.container

    Public Class OneWireContainer
        Private address As String
        Private image As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal address As String, ByVal image As String)
            Me.address = address
            Me.image = image
        End Sub

        Public Function getAddressAsString() As String
            Return address
        End Function

        Public Function getMaxSpeed() As Integer
            Return 0
        End Function

        Public Sub setSpeed(ByVal speed As Integer, ByVal fallBack As Boolean)
        End Sub

        ' A scratchpad first, then the main memory that the image file holds.
        Public Function getMemoryBanks() As java.util.Enumeration
            Dim list As New ArrayList
            list.Add(New MemoryBank("Scratchpad", Nothing))
            If image IsNot Nothing Then list.Add(New MemoryBank("Main Memory", image))
            Return New java.util.Enumeration(list)
        End Function
    End Class

    Public Class MemoryBank
        Private description As String
        Private image As String
        Private scratchpad(31) As Byte

        Public Sub New(ByVal description As String, ByVal image As String)
            Me.description = description
            Me.image = image
        End Sub

        Public Function getBankDescription() As String
            Return description
        End Function

        Public Function needsProgramPulse() As Boolean
            Return False
        End Function

        ' The bank's memory, once start and length are seen to lie inside it.
        Private Function Memory(ByVal startAddr As Integer, ByVal len As Integer) As Byte()
            Dim bytes As Byte() = If(image Is Nothing, scratchpad, File.ReadAllBytes(image))
            If startAddr < 0 OrElse startAddr + len > bytes.Length Then Throw New IOException("Past the end of the memory bank")
            Return bytes
        End Function

        ''' <summary>
        ''' readContinue is ignored here; the library uses it to continue from the last read without
        ''' selecting the device again.
        ''' </summary>
        Public Sub read(ByVal startAddr As Integer, ByVal readContinue As Boolean, ByVal readBuf As SByte(), ByVal offset As Integer, ByVal len As Integer)
            Dim bytes As Byte() = Memory(startAddr, len)
            For i As Integer = 0 To len - 1
                readBuf(offset + i) = CSByte(CInt(bytes(startAddr + i)) - If(bytes(startAddr + i) > 127, 256, 0))
            Next
        End Sub

        Public Sub write(ByVal startAddr As Integer, ByVal writeBuf As SByte(), ByVal offset As Integer, ByVal len As Integer)
            Dim bytes As Byte() = Memory(startAddr, len)
            For i As Integer = 0 To len - 1
                bytes(startAddr + i) = CByte(writeBuf(offset + i) And &HFF)
            Next
            If image IsNot Nothing Then File.WriteAllBytes(image, bytes)
        End Sub
    End Class

End Namespace

Namespace com.dalsemi.onewire.utils

    Public Class Convert
        Public Shared Function toHexString(ByVal data As SByte()) As String
            Dim result As New System.Text.StringBuilder
            For Each b As SByte In data
                result.Append((CInt(b) And &HFF).ToString("X2"))
            Next
            Return result.ToString
        End Function
    End Class

End Namespace
