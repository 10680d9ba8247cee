' Stand-in for the outside utility SNCUT2k.exe, written from its caller alone (Sncut2 and the
' answers file SNCd): reads a menu choice a line; 4 reports a POS-B file, 3 compacts it without
' the records marked deleted (first byte 0), 9 or the end of input ends it.
Module SNCUT2k
    Sub Main()
        Dim strOpc As String = Console.ReadLine()?.Trim
        Do Until strOpc Is Nothing OrElse strOpc = "9"
            Select Case strOpc
                Case "3", "4"
                    Dim strArchivo As String = Console.ReadLine().Trim
                    Dim bytDatos() As Byte = IO.File.ReadAllBytes(strArchivo)
                    Dim lstRegs As New List(Of Byte())
                    For intI = 0 To bytDatos.Length - 1 Step 256
                        Dim bytReg(Math.Min(256, bytDatos.Length - intI) - 1) As Byte
                        Array.Copy(bytDatos, intI, bytReg, 0, bytReg.Length)
                        lstRegs.Add(bytReg)
                    Next
                    Dim lstVivos As List(Of Byte()) = lstRegs.Where(Function(r) r(0) <> 0).ToList
                    Dim intBorrados As Integer = lstRegs.Count - lstVivos.Count
                    If strOpc = "4" Then
                        Console.WriteLine(strArchivo & ": " & lstRegs.Count & " registros, " & intBorrados & " marcados como borrados")
                    Else
                        IO.File.WriteAllBytes(strArchivo, lstVivos.SelectMany(Function(r) r).ToArray)
                        Console.WriteLine(strArchivo & ": " & lstVivos.Count & " registros conservados, " & intBorrados & " eliminados")
                    End If
                Case Else
                    Console.WriteLine("Opcion desconocida: " & strOpc)
            End Select
            strOpc = Console.ReadLine()?.Trim
        Loop
    End Sub
End Module
