' Calls a few CommonUtility jobs on the text, password and number given as arguments.
Module Program
    Function Main(args As String()) As Integer
        ' Fewer than three arguments print the usage line and return 1 as the exit code; nothing
        ' is encrypted or formatted in that case.
        If args.Length < 3 Then
            Console.WriteLine("usage: CommonUtilityExample.exe <text> <password> <number>")
            Return 1
        End If
        Dim text As String = args(0)
        ' CLng throws InvalidCastException on text that is not a number, so a bad third argument
        ' stops the run before any output.
        Dim number As Long = CLng(args(2))
        Dim encrypted As String = Utils.EncryptString(text, args(1))
        Console.WriteLine("DES encrypted: " & encrypted)
        Console.WriteLine("DES decrypted: " & Utils.DecryptString(encrypted, args(1)))
        Console.WriteLine("MD5:           " & Utils.MD5(text))
        Console.WriteLine("Trimmed to 10: " & StringHelper.TrimString(text, 10))
        Console.WriteLine("As size:       " & SizeHelper.SizeToFormatted(number))
        Console.WriteLine("As time:       " & TimeHelper.SecondToFormattedTime(number))
        Return 0
    End Function
End Module
