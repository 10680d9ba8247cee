' Stand-in for the outside hex viewer LeePOSRHex.exe, which can't be had: it only says that it ran, and where.
Module LeePOSRHex
    Sub Main()
        Console.WriteLine("LeePOSRHex (stand-in) running in " & Environment.CurrentDirectory)
    End Sub
End Module
