''' <summary>
''' Holds the records of a POS-B file as uppercase hex strings, sorts them into per-type lists of
''' "hex,recordNumber" entries and into string-only DataTables, and provides the hex and grid
''' helpers used to read and show them. PrepSourceDataTables must run before any of the six tables
''' is filled, since until then they are Nothing. LeerPOStringHex cuts one field out of a hex
''' record. StrToHex and HexToStr both use the system default encoding, so text round-trips through
''' hex only for characters that encoding can represent.
''' </summary>
Module PosR
    ' Un registro del archivo POS-B por entrada: 256 bytes en hex mayúsculas, 512 caracteres.
    Public POSRSourceArray() As String

    ' Cada entrada es "hex,numeroDeRegistro".
    Public lstSrcPlus As New List(Of String)
    Public lstSrcEmps As New List(Of String)
    Public lstSrcTabs As New List(Of String)
    Public lstSrcSKU As New List(Of String)
    Public lstSrcHAGC As New List(Of String)
    Public lstSrcTerm As New List(Of String)
    Public lstSrcTermNums As New List(Of String)

    ''' <summary>
    ''' Each table stays Nothing until PrepSourceDataTables runs, and running it again replaces all
    ''' six with empty tables.
    ''' </summary>
    Public dtPOSSourcePlus, dtPOSSourceEmp, dtPOSSourceTab, dtPOSSourceSKUs, dtPOSSourceHAGC, dtPOSSourceTerm As DataTable

    Sub PrepSourceDataTables()
        dtPOSSourcePlus = NuevaTabla("PLU", "Short", "Long", "Rec")
        dtPOSSourceEmp = NuevaTabla("numEmp", "Short", "Long", "Rec")
        dtPOSSourceTab = NuevaTabla("numTab", "Rec")
        dtPOSSourceSKUs = NuevaTabla("UPC", "Long", "Rec")
        dtPOSSourceHAGC = NuevaTabla("Cli", "Long", "Rec")
        dtPOSSourceTerm = NuevaTabla("Term", "Name", "Rec")
    End Sub

    Function NuevaTabla(ParamArray strColumnas() As String) As DataTable
        NuevaTabla = New DataTable
        For Each strCol In strColumnas
            ' Every column is String, so values such as "00001" keep their leading zeros.
            NuevaTabla.Columns.Add(strCol, GetType(String))
        Next
    End Function

    Function StrToHex(str As String) As String
        ' Each byte becomes two uppercase digits, so "AB" in an ASCII-compatible encoding gives
        ' "4142".
        Return String.Join("", Text.Encoding.Default.GetBytes(str).Select(Function(b) b.ToString("X2")).ToArray())
    End Function

    Function HexToStr(strHex As String) As String
        Return Text.Encoding.Default.GetString(HexStrToBytes(strHex))
    End Function

    Function HexStrToBytes(strHex As String) As Byte()
        ' Integer division drops a trailing odd character, and a non-hex pair makes Convert.ToByte
        ' throw.
        Return Enumerable.Range(0, strHex.Length \ 2).Select(Function(i) Convert.ToByte(strHex.Substring(i * 2, 2), 16)).ToArray()
    End Function

    ' intPos es el byte en base 1; el hex lleva dos caracteres por byte.
    Function LeerPOStringHex(strRec As String, intPos As Integer, intLen As Integer) As String
        ' For example, intPos 3 and intLen 5 give Substring(4, 10), which is the hex of bytes 3 to
        ' 7.
        Return strRec.Substring((intPos - 1) * 2, intLen * 2)
    End Function

    ' Se llama con bolAjustar False antes de enlazar la tabla y True después, para ajustar las columnas.
    Sub FormatoDataGridView(dgv As DataGridView, bolAjustar As Boolean, bolSoloLectura As Boolean)
        dgv.ReadOnly = bolSoloLectura
        ' Adding and deleting rows in the grid are only allowed when it is editable.
        dgv.AllowUserToAddRows = Not bolSoloLectura
        dgv.AllowUserToDeleteRows = Not bolSoloLectura
        dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        If bolAjustar Then
            dgv.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End If
    End Sub
End Module
