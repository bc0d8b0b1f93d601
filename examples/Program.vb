' A licensed program's start: it shows the serial number a key is made for, then checks its key file.
Module Program

    Sub Main()
        Console.WriteLine("This machine's serial number: " & KEY_00.GetSerialNum())

        KEY_00.GetKeyFileName()
        If Not KEY_00.KeyFileExists Then
            Console.WriteLine("no key file")
            Return
        End If

        Dim wkey As Short, wResult As Boolean, wCompany As String = "", wContemporary As String = "", wCUpath As String = ""
        KEY_00.ChiaveIntSW(wkey, wResult, wCompany, False, wContemporary, wCUpath)
        Console.WriteLine("Key file " & KEY_00.KeyFileName & ": wResult " & wResult & ", wkey " & wkey & ", company '" & wCompany & "', company path '" & wCUpath & "'")
    End Sub

End Module
