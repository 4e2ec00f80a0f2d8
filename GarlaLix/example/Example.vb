' Example FILE.csv: checks the signatures of a GoBD CSV file, such as the one CalroNex's Save data
' writes, and prints the lines whose signature doesn't hold.
' Example card: connects the NFC/RFID reader and prints the card's parameters and records as text.
Imports System.IO
Imports GarlaLix

Module Example

    Function Main(args() As String) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("Usage: Example FILE.csv | Example card")
            Return 2
        End If

        If args(0) = "card" Then
            Dim rfid As New ComRFID()
            If rfid.RFID_Adaptor_Connect() <> 0 OrElse rfid.RFID_Card_Info() <> 0 Then
                Console.WriteLine("No card could be read.")
                Return 1
            End If
            Console.WriteLine(rfid.ExportCardDataToString())
            rfid.RFID_Adaptor_Disconnect()
            Return 0
        End If

        Dim ib As New ComiButton()
        Dim csv As String = File.ReadAllText(args(0))
        Dim lang As String = If(csv.StartsWith(ib.GoBD_CSV("Deutsch")), "Deutsch", "English")
        If ib.ValidateGoBD(csv, lang) Then
            Console.WriteLine("All signatures hold.")
            Return 0
        End If
        Console.WriteLine("These lines' signatures don't hold:")
        For Each line As String In ib.GoBD_Errors
            Console.WriteLine(line)
        Next
        Return 1
    End Function

End Module
