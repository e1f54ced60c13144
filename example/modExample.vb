' Example host: does the scoreboard program's part and no more. It passes every byte of standard
' input to clsConsole and prints what the events bring back.

Module modExample
    Private WithEvents myConsole As New clsConsole

    Sub Main()
        Console.WriteLine("Console: " & myConsole.ConsoleDescription)
        Console.WriteLine("Baud rate: " & myConsole.SerialBaudRate)

        'Read the serial stream to its end, one byte at a time
        Dim myInput = Console.OpenStandardInput()
        Dim iByte As Integer = myInput.ReadByte()
        Do While iByte <> -1
            myConsole.PassByte(CByte(iByte))
            iByte = myInput.ReadByte()
        Loop
    End Sub

    Private Sub myConsole_DataReady(Data_Fields() As String) Handles myConsole.DataReady
        Dim sLine As String = "DataReady:"
        For iField As Integer = 0 To Data_Fields.Length - 1
            sLine &= " " & myConsole.AvailableDataFields(iField) & "=" & Data_Fields(iField)
        Next
        Console.WriteLine(sLine)
    End Sub

    Private Sub myConsole_DataEvent(EventDescription As String) Handles myConsole.DataEvent
        Console.WriteLine("DataEvent: " & EventDescription)
    End Sub

    Private Sub myConsole_ChangeDrawSpeed(HighSpeed As Boolean) Handles myConsole.ChangeDrawSpeed
        Console.WriteLine("ChangeDrawSpeed: " & HighSpeed)
    End Sub
End Module
