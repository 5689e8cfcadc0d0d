' Stand-in for Mach3.exe, the CNC host program, which is not on these machines: it prints the
' arguments it was started with and runs until it is ended.
Module Program
    Sub Main(args As String())
        Console.WriteLine("Mach3 " & String.Join(" ", args))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
