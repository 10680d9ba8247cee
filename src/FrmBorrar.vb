''' <summary>
''' Loads a POS file made of 256-byte records, sorts the records into categories by the hex prefix
''' of each record, shows them in a grid for filtering, and overwrites chosen records so that their
''' first byte becomes zero. OpenPOSFile reads the whole file into PosR.POSRSourceArray as
''' 512-character hex strings. BgWLoad then runs LoadPosSource, which fills the PosR lists (entries
''' of the form "hex,recordNumber") and the DataTables that the combo box and grid show. Borrar
''' backs up the file, its ".xxx" companion and per-category .bin copies into a timestamped folder
''' under C:\POSBK. BgwDelete then writes the changed records in place, copies SNCUT2k.exe and
''' SNC.cmd next to the file and runs SNC.cmd. When deletion ends the file is reopened, so lists,
''' tables and record numbers are rebuilt from disk; both workers share the PosR data and the fields
''' here.
''' </summary>
Public Class FrmBorrar
    ''' <summary>
    ''' Number of classified records found by LoadPosSource, shown beside the file's total record
    ''' count; records matching no category are not counted.
    ''' </summary>
    Dim intCountSrc As Integer
    Dim intCountDes As Integer
    ''' <summary>
    ''' Backup root. Load creates it, and OpenPOSFile replaces it with a timestamped subfolder
    ''' ending in a backslash, so file names are appended to it directly.
    ''' </summary>
    Dim strPathDestFiles As String = "C:\POSBK\"
    Dim strPathDestPosB As String
    Dim strPathPosB As String
    ''' <summary>
    ''' Category names collected on the worker thread and copied into CboSource in
    ''' BgWLoad_RunWorkerCompleted, since WinForms controls may only be changed on the UI thread.
    ''' </summary>
    Dim lstCboItems As New List(Of String)
    ''' <summary>
    ''' Set by the write routines when a pass has finished; removeRecs resets it first and runs
    ''' Sncut2 only when it is True afterwards.
    ''' </summary>
    Dim bolDeletedRec As Boolean = False
    Dim intRegsPosR As Integer
    ''' <summary>
    ''' itemToRem holds the combo text captured on the UI thread in Borrar so the worker can pick a
    ''' category; strToRem holds the last record number processed, which BgwDelete_ProgressChanged
    ''' shows.
    ''' </summary>
    Dim stPOSLine, itemToRem, strToRem As String

    ''' <summary>
    ''' Extracts the helper files, makes sure the backup root exists and hides the helper output
    ''' box.
    ''' </summary>
    Private Sub FrmBorrar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        getResources()
        System.IO.Directory.CreateDirectory(strPathDestFiles.Replace("\", IO.Path.DirectorySeparatorChar))
        ' Only a default; OpenPOSFile reads whatever path the text box holds when the button is
        ' clicked.
        TxbPosSource.Text = "C:\POS\POS-B"

        TxbSNCUTvis(False)
    End Sub

    ''' <summary>
    ''' Removes the extracted helpers and scripts from the working directory and from the current
    ''' backup folder. Each delete has its own empty Try, so one missing or locked file does not
    ''' stop the others.
    ''' </summary>
    Private Sub FrmBorrar_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            System.IO.File.Delete(CurDir() & "\SNC.cmd")
        Catch ex As Exception
        End Try
        Try
            System.IO.File.Delete(CurDir() & "\SNCd")
        Catch ex As Exception
        End Try
        Try
            System.IO.File.Delete(CurDir() & "\SNCUT2k.exe")
        Catch ex As Exception
        End Try
        Try
            System.IO.File.Delete(CurDir() & "\LeePOSRHex.exe")
        Catch ex As Exception
        End Try
        Try
            System.IO.File.Delete(strPathDestFiles & "\SNC.cmd")
        Catch ex As Exception
        End Try
        Try
            System.IO.File.Delete(strPathDestFiles & "\SNCd")
        Catch ex As Exception
        End Try
        Try
            System.IO.File.Delete(strPathDestFiles & "\SNCUT2k.exe")
        Catch ex As Exception
        End Try
        Try
            System.IO.File.Delete(strPathDestFiles & "\LeePOSRHex.exe")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BtnAbrir_Click(sender As Object, e As EventArgs) Handles BtnAbrir.Click
        ' Opening is refused while either worker runs, because reloading clears the PosR lists and
        ' the array that the workers read.
        If Not BgWLoad.IsBusy AndAlso Not BgwDelete.IsBusy Then OpenPOSFile()
    End Sub

    ''' <summary>
    ''' Reads the file named in TxbPosSource and starts BgWLoad; nothing happens if the file does
    ''' not exist. BgwDelete_RunWorkerCompleted also calls it to reload after every delete pass.
    ''' </summary>
    Sub OpenPOSFile()
        strPathPosB = TxbPosSource.Text
        ' Each open picks a new backup folder named by local time, with underscores in place of
        ' the colons that Windows file names cannot contain. Borrar creates the folder; opening
        ' does not.
        strPathDestFiles = "C:\POSBK\" & DateTime.Now.ToString("yyyy-MM-dd HH_mm_ss") & "\"

        If System.IO.File.Exists(strPathPosB) Then
            Dim strBytes As String
            Dim POSRArrayIndex As Integer
            Dim intChars As Integer

            LblSrcRecCount.Text = String.Empty
            LblPosSourceInfo.Text = String.Empty
            CboSource.Items.Clear()
            lstCboItems.Clear()

            ' Each byte becomes two uppercase hex digits, so one 256-byte record becomes 512
            ' characters.
            strBytes = String.Join("", IO.File.ReadAllBytes(strPathPosB).Select(Function(b) b.ToString("X2")).ToArray())

            intChars = 512
            ' The upper bound is (characters - 1) \ 512. A 1,024-byte file gives 2,048 characters,
            ' bound 3 and four elements; the loop then starts substrings at 1, 513, 1,025 and
            ' 1,537. Substring needs a full 512 characters each time, so the file length must be a
            ' whole number of records.
            ReDim PosR.POSRSourceArray((Len(strBytes) - 1) \ intChars)

            For intI = 1 To Len(strBytes) Step intChars
                ' Element i holds record i + 1; that 1-based number is the one used by the lists,
                ' the Rec column and FilePut.
                PosR.POSRSourceArray(POSRArrayIndex) = strBytes.Substring(intI - 1, intChars)
                POSRArrayIndex += 1
            Next
            DGVSourcePlus.DataSource = Nothing
            ProgressBar1.Value = 0
            ' LoadPosSource reports the array index, 0 to count - 1, as its progress value, so the
            ' bar's maximum is the record count.
            ProgressBar1.Maximum = POSRArrayIndex
            BgWLoad.RunWorkerAsync()
            Application.DoEvents()
        End If
    End Sub

    Private Sub BgWLoad_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BgWLoad.DoWork
        LoadPosSource(strPathPosB)
    End Sub

    Private Sub BgWLoad_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BgWLoad.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
        ' The progress value is an array index, so the label shows that record's hex text.
        LblMsg.Text = PosR.POSRSourceArray(e.ProgressPercentage)
    End Sub

    Private Sub BgWLoad_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BgWLoad.RunWorkerCompleted
        ' Runs on the UI thread after loading, so the collected names can be added here; Sorted
        ' puts them in alphabetical order.
        CboSource.Items.AddRange(lstCboItems.ToArray)
        CboSource.Sorted = True
        ' The second figure is ProgressBar1.Maximum, the file's record count.
        LblSrcRecCount.Text = intCountSrc.ToString("##,##0") & " / " & ProgressBar1.Maximum.ToString("##,##0")
        LblMsg.Text = ""
    End Sub

    Sub LoadPosSource(strPOS As String)
        ' Clearing first keeps entries from an earlier load out of the lists.
        PosR.lstSrcPlus.Clear()
        PosR.lstSrcEmps.Clear()
        PosR.lstSrcTabs.Clear()
        PosR.lstSrcSKU.Clear()
        PosR.lstSrcHAGC.Clear()

        PosR.lstSrcTermNums.Clear()
        PosR.lstSrcTerm.Clear()
        Try
            PosR.PrepSourceDataTables()
            For intI = 0 To PosR.POSRSourceArray.Length - 1
                ' Each record goes to the first branch whose PosR.StrToHex marker prefix it
                ' matches. A record matching none is neither listed nor counted; the info record
                ' handled in the last branch only sets a label.
                If (PosR.POSRSourceArray(intI).StartsWith(PosR.StrToHex("18"))) Then
                    CargaSourcePLUaTabla(PosR.POSRSourceArray(intI), intI + 1)
                    ' List entries are "hex,recordNumber". Hex text contains no commas, so
                    ' Split(",") later yields exactly these two parts.
                    PosR.lstSrcPlus.Add(PosR.POSRSourceArray(intI) & "," & intI + 1)
                ElseIf (PosR.POSRSourceArray(intI).StartsWith(PosR.StrToHex("19"))) Then
                    CargaSourceEmpaTabla(PosR.POSRSourceArray(intI), intI + 1)
                    PosR.lstSrcEmps.Add(PosR.POSRSourceArray(intI) & "," & intI + 1)

                ElseIf (PosR.POSRSourceArray(intI).StartsWith(PosR.StrToHex("14"))) Then
                    CargaSourceTabaTabla(PosR.POSRSourceArray(intI), intI + 1)
                    PosR.lstSrcTabs.Add(PosR.POSRSourceArray(intI) & "," & intI + 1)

                ElseIf (PosR.POSRSourceArray(intI).StartsWith(PosR.StrToHex("12"))) Then
                    CargaSourceSKUaTabla(PosR.POSRSourceArray(intI), intI + 1)
                    PosR.lstSrcSKU.Add(PosR.POSRSourceArray(intI) & "," & intI + 1)

                ElseIf (PosR.POSRSourceArray(intI).StartsWith(PosR.StrToHex("16"))) Then
                    CargaSourceHAGCaTabla(PosR.POSRSourceArray(intI), intI + 1)
                    PosR.lstSrcHAGC.Add(PosR.POSRSourceArray(intI) & "," & intI + 1)

                ElseIf (PosR.POSRSourceArray(intI).StartsWith(PosR.StrToHex("17"))) Then
                    ' Records with either of these longer prefixes are skipped entirely. Continue
                    ' For also jumps past ReportProgress, so no progress is reported for them.
                    If PosR.POSRSourceArray(intI).StartsWith(PosR.StrToHex("17000")) OrElse PosR.POSRSourceArray(intI).StartsWith(PosR.StrToHex("17991")) Then
                        Continue For
                    End If

                    CargaSourceTermaTabla(PosR.POSRSourceArray(intI), intI + 1)
                    PosR.lstSrcTerm.Add(PosR.POSRSourceArray(intI) & "," & intI + 1)
                    ' Takes hex characters 4 to 9, which are bytes 2 to 4 of the record, and
                    ' converts them with HexToStr; the search below uses characters 1 and 2 of
                    ' that result.
                    PosR.lstSrcTermNums.Add(PosR.HexToStr(PosR.POSRSourceArray(intI).Substring(4, 6)))
                ElseIf (PosR.POSRSourceArray(intI).StartsWith(PosR.StrToHex("001600"))) Then
                    ' Hex characters 44 to 91 are bytes 22 to 45, 24 bytes of the record. They are
                    ' shown through LblPosSourceInfoTxt, which marshals the call to the UI thread.
                    LblPosSourceInfoTxt(PosR.HexToStr(PosR.POSRSourceArray(intI).Substring(44, 48)))
                End If
                BgWLoad.ReportProgress(intI)
            Next
            ' For each terminal, five more record kinds are searched by a prefix built from a
            ' marker, eight spaces and two characters of the terminal number. A match is added to
            ' lstSrcTerm but not to the Term table, so it is counted and deleted with "Terminales"
            ' yet never appears in the grid. Two terminals that share those two characters add the
            ' same record twice.
            If PosR.lstSrcTermNums.Count > 0 Then
                Dim strNum, strFindStr As String
                Dim intPosIndex As Integer = 0
                strFindStr = String.Empty
                For Each strNum In PosR.lstSrcTermNums
                    ' Buscar nombre del cajero en el grupo de una cifra
                    strFindStr = PosR.StrToHex("001602        " & strNum.Substring(1, 2))
                    ' Array.Find returns the first record that has the prefix, or Nothing; only
                    ' that first match is used.
                    strFindStr = Array.Find(PosR.POSRSourceArray, Function(x) x.StartsWith(strFindStr))
                    If strFindStr IsNot Nothing Then
                        ' FindIndex looks the record up again by full equality to get its index.
                        ' If an earlier record has identical text, that earlier index is returned;
                        ' adding 1 gives the record number.
                        intPosIndex = Array.FindIndex(PosR.POSRSourceArray, Function(s) s = strFindStr)
                        PosR.lstSrcTerm.Add(strFindStr & "," & intPosIndex + 1)
                    End If

                    ' Buscar nombre del cajero en el grupo de dos cifras
                    strFindStr = PosR.StrToHex("001604        " & strNum.Substring(1, 2))
                    strFindStr = Array.Find(PosR.POSRSourceArray, Function(x) x.StartsWith(strFindStr))
                    If strFindStr IsNot Nothing Then
                        intPosIndex = Array.FindIndex(PosR.POSRSourceArray, Function(s) s = strFindStr)
                        PosR.lstSrcTerm.Add(strFindStr & "," & intPosIndex + 1)
                    End If

                    ' Buscar nombre del cajero en el grupo de tres cifras
                    strFindStr = PosR.StrToHex("001606        " & strNum.Substring(1, 2))
                    strFindStr = Array.Find(PosR.POSRSourceArray, Function(x) x.StartsWith(strFindStr))
                    If strFindStr IsNot Nothing Then
                        intPosIndex = Array.FindIndex(PosR.POSRSourceArray, Function(s) s = strFindStr)
                        PosR.lstSrcTerm.Add(strFindStr & "," & intPosIndex + 1)
                    End If

                    ' Buscar nombre del cajero en el grupo de cuatro cifras
                    strFindStr = PosR.StrToHex("001607        " & strNum.Substring(1, 2))
                    strFindStr = Array.Find(PosR.POSRSourceArray, Function(x) x.StartsWith(strFindStr))
                    If strFindStr IsNot Nothing Then
                        intPosIndex = Array.FindIndex(PosR.POSRSourceArray, Function(s) s = strFindStr)
                        PosR.lstSrcTerm.Add(strFindStr & "," & intPosIndex + 1)
                    End If

                    ' Buscar nombre del cajero en el grupo de cinco cifras
                    strFindStr = PosR.StrToHex("001608        " & strNum.Substring(1, 2))
                    strFindStr = Array.Find(PosR.POSRSourceArray, Function(x) x.StartsWith(strFindStr))
                    If strFindStr IsNot Nothing Then
                        intPosIndex = Array.FindIndex(PosR.POSRSourceArray, Function(s) s = strFindStr)
                        PosR.lstSrcTerm.Add(strFindStr & "," & intPosIndex + 1)
                    End If
                Next
            End If

            ' Only categories that have records become combo items. These names must match the
            ' StartsWith tests in CboSource_SelectedIndexChanged, Borrar and removeRecs.
            If PosR.lstSrcSKU.Count > 0 Then
                lstCboItems.Add("SKUs")
            End If
            If PosR.lstSrcTabs.Count > 0 Then
                lstCboItems.Add("Tableros")
            End If
            If PosR.lstSrcHAGC.Count > 0 Then
                lstCboItems.Add("Clientes")
            End If
            If PosR.lstSrcTerm.Count > 0 Then
                lstCboItems.Add("Terminales")
            End If
            If PosR.lstSrcPlus.Count > 0 Then
                lstCboItems.Add("PLUs")
            End If
            If PosR.lstSrcEmps.Count > 0 Then
                lstCboItems.Add("Empleados")
            End If

            ' Sumamos, todos registros menos promos. y cambios de precio
            intCountSrc = PosR.lstSrcEmps.Count + PosR.lstSrcHAGC.Count +
                PosR.lstSrcPlus.Count + PosR.lstSrcSKU.Count +
                PosR.lstSrcTabs.Count + PosR.lstSrcTerm.Count
        Catch ex As Exception
            MsgBox("1 - " & ex.Message)
        End Try
    End Sub

    Sub CargaSourcePLUaTabla(strP As String, rec As String)
        Try
            Dim dtRowPLU As DataRow

            dtRowPLU = PosR.dtPOSSourcePlus.NewRow()
            ' The positions passed to PosR.LeerPOStringHex fix where each column is read from in
            ' the record. Rec keeps the record number, so a selected grid row can be deleted by
            ' number.
            dtRowPLU.Item("PLU") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 3, 5))
            dtRowPLU.Item("Short") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 47, 8))
            dtRowPLU.Item("Long") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 23, 24))
            dtRowPLU.Item("Rec") = rec
            PosR.dtPOSSourcePlus.Rows.Add(dtRowPLU)

        Catch ex As Exception
            MsgBox("CargaSrcPLUaTabla - " & ex.Message)
        End Try
    End Sub

    Sub CargaSourceEmpaTabla(strP As String, rec As String)
        Try
            Dim dtRowEmp As DataRow
            Dim strTipoEmp As String = PosR.HexToStr(PosR.LeerPOStringHex(strP, 19, 4))
            ' Employee records of these two types get no table row, yet LoadPosSource still adds
            ' them to lstSrcEmps. They are therefore counted and included in a bulk delete of
            ' "Empleados" while hidden from the grid.
            If strTipoEmp = "0002" Or strTipoEmp = "0003" Then
                Exit Sub
            End If
            dtRowEmp = PosR.dtPOSSourceEmp.NewRow()
            dtRowEmp.Item("numEmp") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 3, 4))
            dtRowEmp.Item("Short") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 47, 12))
            dtRowEmp.Item("Long") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 23, 24))
            dtRowEmp.Item("Rec") = rec
            PosR.dtPOSSourceEmp.Rows.Add(dtRowEmp)

        Catch ex As Exception
            MsgBox("CargaSrcEmpaTabla - " & ex.Message)
        End Try
    End Sub

    Sub CargaSourceTabaTabla(strP As String, rec As String)
        Try
            Dim dtRowTab As DataRow

            Dim strTipoTab As String = PosR.HexToStr(PosR.LeerPOStringHex(strP, 12, 1))
            ' Tab records of type "2" or "4" are kept out of the table in the same way, but they
            ' remain in lstSrcTabs.
            If strTipoTab = "2" Or strTipoTab = "4" Then
                Exit Sub
            End If
            dtRowTab = PosR.dtPOSSourceTab.NewRow()
            dtRowTab.Item("numTab") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 3, 5))
            dtRowTab.Item("Rec") = rec
            PosR.dtPOSSourceTab.Rows.Add(dtRowTab)

        Catch ex As Exception
            MsgBox("CargaSrcTabaTabla - " & ex.Message)
        End Try
    End Sub

    Sub CargaSourceSKUaTabla(strP As String, rec As String)
        Try
            Dim dtRowSK As DataRow

            ' Only UPC, long name and record number are set; no short name is read for this kind.
            dtRowSK = PosR.dtPOSSourceSKUs.NewRow()
            dtRowSK.Item("UPC") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 3, 12))
            dtRowSK.Item("Long") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 23, 24))
            dtRowSK.Item("Rec") = rec
            PosR.dtPOSSourceSKUs.Rows.Add(dtRowSK)

        Catch ex As Exception
            MsgBox("CargaSrcSKUaTabla - " & ex.Message)
        End Try
    End Sub

    Sub CargaSourceHAGCaTabla(strP As String, rec As String)
        Try
            Dim dtRowHA As DataRow

            dtRowHA = PosR.dtPOSSourceHAGC.NewRow()
            dtRowHA.Item("Cli") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 3, 4))
            dtRowHA.Item("Long") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 23, 24))
            dtRowHA.Item("Rec") = rec
            PosR.dtPOSSourceHAGC.Rows.Add(dtRowHA)

        Catch ex As Exception
            MsgBox("CargaSrcHAGCaTabla - " & ex.Message)
        End Try
    End Sub

    Sub CargaSourceTermaTabla(strP As String, rec As String)
        Try
            Dim dtRowTerm As DataRow

            dtRowTerm = PosR.dtPOSSourceTerm.NewRow()
            ' Term and Name are read from the same positions that the employee loader uses for its
            ' number and short name.
            dtRowTerm.Item("Term") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 3, 4))
            dtRowTerm.Item("Name") = PosR.HexToStr(PosR.LeerPOStringHex(strP, 47, 12))
            dtRowTerm.Item("Rec") = rec
            PosR.dtPOSSourceTerm.Rows.Add(dtRowTerm)

        Catch ex As Exception
            MsgBox("CargaSrcTermaTabla - " & ex.Message)
        End Try
    End Sub

    Private Sub BtnPOSR_Click(sender As Object, e As EventArgs) Handles BtnPOSR.Click
        Try
            ' Starts the extracted LeePOSRHex.exe from the working directory; any failure, such as
            ' the file not being there, is ignored.
            Process.Start(CurDir() & "\LeePOSRHex.exe")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes every embedded resource to the working directory under its key with underscores
    ''' removed, unless a file of that name already exists. Each value is cast to Byte(), so a
    ''' resource of another type makes the cast throw and the outer Catch ends the loop.
    ''' </summary>
    Sub getResources()
        Try
            ' Obtenemos todos los resources en un bucle
            For Each r As DictionaryEntry In My.Resources.ResourceManager.GetResourceSet(Globalization.CultureInfo.CurrentCulture, True, True)
                ' Comprobamos si existe el archivo que queremos extraer
                If Not IO.File.Exists(CurDir() & "\" & r.Key.ToString.Replace("_", "")) Then
                    ' Si NO existe, lo extraemos (resuource to file)
                    System.IO.File.WriteAllBytes(CurDir() & "\" & r.Key.ToString.Replace("_", ""), CType(r.Value, Byte()))
                End If

                ' The extension-less extracted names are renamed to runnable names, replacing any
                ' earlier copy. These checks run on every loop pass, so each file is renamed in
                ' the pass that writes it and later passes find nothing to rename.
                If System.IO.File.Exists(CurDir() & "\SNCUT2k") Then
                    Try
                        Try
                            If System.IO.File.Exists(CurDir() & "\SNCUT2k.exe") Then
                                System.IO.File.Delete(CurDir() & "\SNCUT2k.exe")
                            End If
                        Catch ex As Exception

                        End Try
                        My.Computer.FileSystem.RenameFile(CurDir() & "\SNCUT2k", "SNCUT2k.exe")
                    Catch ex As Exception

                    End Try
                End If
                If System.IO.File.Exists(CurDir() & "\SNCdat") Then
                    Try
                        Try
                            If System.IO.File.Exists(CurDir() & "\SNC.cmd") Then
                                System.IO.File.Delete(CurDir() & "\SNC.cmd")
                            End If
                        Catch ex As Exception

                        End Try
                        My.Computer.FileSystem.RenameFile(CurDir() & "\SNCdat", "SNC.cmd")
                    Catch ex As Exception

                    End Try
                End If
                If System.IO.File.Exists(CurDir() & "\LeePOSRHex") Then
                    Try
                        Try
                            If System.IO.File.Exists(CurDir() & "\LeePOSRHex.exe") Then
                                System.IO.File.Delete(CurDir() & "\LeePOSRHex.exe")
                            End If
                        Catch ex As Exception

                        End Try
                        My.Computer.FileSystem.RenameFile(CurDir() & "\LeePOSRHex", "LeePOSRHex.exe")
                    Catch ex As Exception

                    End Try
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CboSource_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboSource.SelectedIndexChanged
        Dim strCbo As String = CboSource.SelectedItem.ToString()
        ' Select Case True runs the first branch whose StartsWith test holds; the prefixes match
        ' the item names added in LoadPosSource.
        Select Case True
            Case strCbo.StartsWith("PLU")
                LoadSourceDGV(PosR.dtPOSSourcePlus, DGVSourcePlus)
            Case strCbo.StartsWith("SKU")
                LoadSourceDGV(PosR.dtPOSSourceSKUs, DGVSourcePlus)
            Case strCbo.StartsWith("Tableros")
                LoadSourceDGV(PosR.dtPOSSourceTab, DGVSourcePlus)
            Case strCbo.StartsWith("Emp")
                LoadSourceDGV(PosR.dtPOSSourceEmp, DGVSourcePlus)
            Case strCbo.StartsWith("Cli")
                LoadSourceDGV(PosR.dtPOSSourceHAGC, DGVSourcePlus)
            Case strCbo.StartsWith("Ter")
                LoadSourceDGV(PosR.dtPOSSourceTerm, DGVSourcePlus)
            Case Else
                DGVSourcePlus.DataSource = Nothing
        End Select
        ' Counts the rows visible through the current binding, so a filter lowers the count.
        LblCount.Text = DGVSourcePlus.Rows.Count.ToString("##,##0")
    End Sub

    Sub LoadSourceDGV(dt As DataTable, dgv As DataGridView)
        ' The grid is unbound, then formatted before and after binding. The dgv argument is
        ' formatted while DGVSourcePlus is bound; every call here passes DGVSourcePlus.
        DGVSourcePlus.DataSource = Nothing
        If dt.Rows.Count > 0 Then
            ' Sorting by the first column and copying with ToTable binds the grid to a new sorted
            ' table. Later RowFilter changes in qryData act on that copy, not on the PosR table,
            ' and an empty table is bound as it is.
            dt.DefaultView.Sort = dt.Columns(0).ColumnName & " ASC"
            dt = dt.DefaultView.ToTable()
        End If
        PosR.FormatoDataGridView(dgv, False, True)
        DGVSourcePlus.DataSource = dt
        PosR.FormatoDataGridView(dgv, True, True)
    End Sub

    Dim dtTableQry As New DataTable
    Dim strQry0, strQry1, strQry2, strQry3, strQry4 As String
    Dim colQry0, colQry1, colQry2, colQry3, colQry4 As String

    Private Sub TxbQry0_TextChanged(sender As Object, e As EventArgs) Handles TxbQry0.TextChanged
        qryData(0)
    End Sub

    ''' <summary>
    ''' Filters the bound table by the text in TxbQry0. qrystrData replaces the column name set here
    ''' with column 0, so the sort always uses the first column.
    ''' </summary>
    Sub qryData(intCol As Integer)
        Try
            ' The DataSource is the table bound in LoadSourceDGV, and setting RowFilter on its
            ' DefaultView filters the grid in place.
            dtTableQry = DGVSourcePlus.DataSource
            Dim strQry As String
            Try
                colQry0 = dtTableQry.Columns(intCol).ColumnName
            Catch ex As Exception
                colQry0 = String.Empty
            End Try

            strQry = qrystrData()

            dtTableQry.DefaultView.RowFilter = strQry
            dtTableQry.DefaultView.Sort = colQry0 & " ASC"

            DGVSourcePlus.ClearSelection()
            LblCount.Text = DGVSourcePlus.Rows.Count.ToString("##,##0")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Set again after the Try so the count is updated even when filtering failed.
        LblCount.Text = DGVSourcePlus.Rows.Count.ToString("##,##0")
    End Sub

    Function qrystrData()
        ' Builds a LIKE filter. Columns 1 and 2 are included only when the table has them; a
        ' missing column makes the index throw, and its name stays empty. Typing O'K with first
        ' column A gives the first condition [A] like 'O''K%'.
        strQry0 = TxbQry0.Text

        Try
            colQry0 = dtTableQry.Columns(0).ColumnName
        Catch ex As Exception
            colQry0 = String.Empty
        End Try
        Try
            colQry1 = dtTableQry.Columns(1).ColumnName
        Catch ex As Exception
            colQry1 = String.Empty
        End Try
        Try
            colQry2 = dtTableQry.Columns(2).ColumnName
        Catch ex As Exception
            colQry2 = String.Empty
        End Try
        ' Single quotes in the typed text are doubled so they cannot end the filter's string
        ' literal. Each column is matched as a prefix, and a column the table lacks is left out.
        Return "[" & colQry0 & "] like '" & strQry0.Replace("'", "''") & "%'" &
               If(colQry1 = "", "", " AND [" & colQry1 & "] like '" & strQry1 & "%'") &
               If(colQry2 = "", "", " AND [" & colQry2 & "] like '" & strQry2 & "%'")
    End Function

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        Borrar()
    End Sub

    Sub Borrar()
        Try
            ' Creamos el directorio donde guardaremos la copia del archivo original
            System.IO.Directory.CreateDirectory(strPathDestFiles.Replace("\", IO.Path.DirectorySeparatorChar))

            ' Writes each non-empty category to its .bin file in the new backup folder before the
            ' POS file is changed.
            SaveBins(1)

            strPathDestPosB = strPathDestFiles & System.IO.Path.GetFileName(strPathPosB)
            System.IO.File.Copy(strPathPosB, strPathDestPosB, True)
            ' The companion is read as the full file name plus ".xxx" but saved as the base name
            ' plus ".xxx": for C:\POS\POS-B.dat it reads POS-B.dat.xxx and saves POS-B.xxx. If
            ' either copy fails, the Catch shows the error and no deletion starts.
            strPathDestPosB = strPathDestFiles & System.IO.Path.GetFileNameWithoutExtension(strPathPosB) & ".xxx"
            System.IO.File.Copy(strPathPosB & ".xxx", strPathDestPosB, True)

            ' The combo text is captured here on the UI thread for the worker to use.
            itemToRem = CboSource.Text
            ProgressBar1.Value = 0
            ' With rows selected, only those rows are deleted and the bar counts them; otherwise
            ' the whole category list is processed and its size is the maximum.
            If DGVSourcePlus.SelectedRows.Count > 0 Then
                ProgressBar1.Maximum = DGVSourcePlus.SelectedRows.Count
            Else
                Select Case True
                    Case itemToRem.StartsWith("PLU")
                        ProgressBar1.Maximum = PosR.lstSrcPlus.Count
                    Case itemToRem.StartsWith("SKU")
                        ProgressBar1.Maximum = PosR.lstSrcSKU.Count
                    Case itemToRem.StartsWith("Tab")
                        ProgressBar1.Maximum = PosR.lstSrcTabs.Count
                    Case itemToRem.StartsWith("Emp")
                        ProgressBar1.Maximum = PosR.lstSrcEmps.Count
                    Case itemToRem.StartsWith("Cli")
                        ProgressBar1.Maximum = PosR.lstSrcHAGC.Count
                    Case itemToRem.StartsWith("Term")
                        ProgressBar1.Maximum = PosR.lstSrcTerm.Count
                End Select

            End If
            ' If a delete pass is already running, the click only refreshes the backups and does
            ' not queue another pass.
            If Not BgwDelete.IsBusy Then
                BgwDelete.RunWorkerAsync()
            End If
            Application.DoEvents()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Sub removeRecs()
        Dim intCountLines As Integer = 0
        ' This reset keeps the SaveRecsToBin calls in Borrar, which also set the flag, from
        ' starting Sncut2 on their own.
        bolDeletedRec = False
        If DGVSourcePlus.SelectedRows.Count > 0 Then
            For Each drPosR As DataGridViewRow In DGVSourcePlus.SelectedRows
                ' Each selected row is deleted through its Rec value, and the file is opened and
                ' closed for every row.
                DeleteRec(drPosR.Cells("Rec").Value.ToString)
                intCountLines += 1
                BgwDelete.ReportProgress(intCountLines)
                ' strToRem is set after the progress report, so the label can show the previous
                ' row's number.
                strToRem = drPosR.Cells("Rec").Value.ToString
            Next
        Else
            Select Case True
                Case itemToRem.StartsWith("PLU")
                    BulkDeleteRecs(PosR.lstSrcPlus)
                Case itemToRem.StartsWith("SKU")
                    BulkDeleteRecs(PosR.lstSrcSKU)
                Case itemToRem.StartsWith("Tab")
                    BulkDeleteRecs(PosR.lstSrcTabs)
                Case itemToRem.StartsWith("Emp")
                    BulkDeleteRecs(PosR.lstSrcEmps)
                Case itemToRem.StartsWith("Cli")
                    BulkDeleteRecs(PosR.lstSrcHAGC)
                Case itemToRem.StartsWith("Term")
                    BulkDeleteRecs(PosR.lstSrcTerm)
            End Select
        End If

        ' Sncut2 runs on this worker thread after all writes, and only when a write pass
        ' completed.
        If bolDeletedRec Then
            Sncut2(strPathPosB)
        End If
    End Sub

    Function BulkDeleteRecs(lstR As List(Of String)) As Boolean
        BulkDeleteRecs = False

        Dim strRecord As String = String.Empty
        Dim lngRec As Integer
        Dim bytBytes() As Byte
        Dim iCount As Integer = 0

        Try
            ' Random mode with 256-byte records; record numbers are 1-based and match the numbers
            ' kept in the list entries.
            FileOpen(1, strPathPosB, OpenMode.Random, , , 256)
            For Each strRecord In lstR
                Try
                    ' The text after the comma is converted to Integer implicitly.
                    lngRec = strRecord.Split(",")(1)
                    ' The first two hex digits are replaced by "00", so the written record differs
                    ' from the original only in its first byte, which becomes zero. For an entry
                    ' "4142...,37", the bytes of "0042..." are written over record 37.
                    bytBytes = PosR.HexStrToBytes(strRecord.Split(",")(0).Remove(0, 2).Insert(0, "00"))
                    ' With ArrayIsDynamic False, FilePut writes only the bytes, with no array
                    ' descriptor.
                    FilePut(1, bytBytes, lngRec, False)

                    iCount += 1
                    strToRem = lngRec
                    BgwDelete.ReportProgress(iCount)

                Catch ex As Exception
                    ' An entry that fails is reported, and the loop goes on with the next one.
                    MsgBox(ex.Message)
                End Try
            Next

            ' Set after the loop even if some entries failed, so Sncut2 still runs.
            bolDeletedRec = True
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(1)
        End Try
    End Function

    Function DeleteRec(strR As String)
        DeleteRec = False

        Dim strRecord As String = String.Empty
        Dim lngRec As Integer
        Dim bytBytes() As Byte
        Try
            lngRec = strR
            ' The record text comes from the loaded array at index Rec - 1 and gets the same
            ' first-byte zeroing as in BulkDeleteRecs.
            bytBytes = PosR.HexStrToBytes(PosR.POSRSourceArray(lngRec - 1).Remove(0, 2).Insert(0, "00"))

            FileOpen(1, strPathPosB, OpenMode.Random, , , 256)
            FilePut(1, bytBytes, lngRec, False)
            bolDeletedRec = True
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(1)
        End Try
    End Function

    Function Sncut2(strPOSF As String) As Boolean
        Try
            Dim outputDir As String

            outputDir = IO.Path.GetDirectoryName(strPathPosB)
            Dim fileName As String = IO.Path.GetFileName(strPathPosB)

            Try
                Dim sw As New System.IO.StreamWriter(outputDir & "\SNCd", False)
                sw.Write("4" & vbCrLf)
                sw.Write(fileName & vbCrLf)
                sw.Write("3" & vbCrLf)
                sw.Write(fileName & vbCrLf)
                sw.Write("9" & vbCrLf)
                sw.Close()
            Catch ex As Exception
                Return False
            End Try

            ' The helpers come from the working directory, where getResources extracted them; a
            ' missing helper makes Copy throw into the outer Catch.
            System.IO.File.Copy(CurDir() & "\SNCUT2k.exe", outputDir & "\SNCUT2k.exe", True)
            System.IO.File.Copy(CurDir() & "\SNC.cmd", outputDir & "\SNC.cmd", True)

            ' cmd runs SNC.cmd with its standard output redirected into output.txt in the same
            ' folder. That file is read back after cmd exits and appended to TxbSNCUT.
            Dim outputFile As String = IO.Path.Combine(outputDir, "output.txt")
            Dim batchFile As String = IO.Path.Combine(outputDir, "SNC.cmd")

            ' Initialize a list containing all of the commands that need to be run in the batch file
            Dim BatchCommandsArray As New List(Of String) From
            {
                """" & batchFile & """ > """ & outputFile & """"
            }

            ' Pass the list to this function, and the results will be output in the txt file
            ExecuteDosScript(BatchCommandsArray)
            Dim stOutput As String = System.IO.File.ReadAllText(outputFile)
            TxbSNCUTTxt(stOutput)
            Try
                ' The copied helpers and SNCd are removed afterwards; output.txt is left in place.
                System.IO.File.Delete(outputDir & "\SNC.cmd")
            Catch ex As Exception

            End Try
            Try
                System.IO.File.Delete(outputDir & "\SNCd")
            Catch ex As Exception

            End Try
            Try
                System.IO.File.Delete(outputDir & "\SNCUT2k.exe")
            Catch ex As Exception

            End Try
            Return True
        Catch ex As Exception
            MsgBox("Error SNCUT2: " & ex.Message)
            Return False
        End Try
    End Function

    ' Starts a new instance of a process that runs the batch commands passed to it, and returns the results as a string
    Function ExecuteDosScript(ByVal BatchScriptLines As List(Of String)) As String
        ' Create a new process object
        Using Prs As New Process()
            ' POR receives each line that cmd writes to standard output, on a thread other than
            ' the UI thread.
            AddHandler Prs.OutputDataReceived, AddressOf POR

            ' Set the filename to "cmd" and put the information about the batch file to run in the starting information of the process object
            Prs.StartInfo.FileName = "cmd"
            Prs.StartInfo.UseShellExecute = False
            Prs.StartInfo.CreateNoWindow = True
            Prs.StartInfo.RedirectStandardInput = True
            Prs.StartInfo.RedirectStandardOutput = True
            Prs.StartInfo.RedirectStandardError = True
            ' The working directory is the POS file's folder, where Sncut2 placed SNC.cmd, SNCd
            ' and SNCUT2k.exe.
            Prs.StartInfo.WorkingDirectory = IO.Path.GetDirectoryName(strPathPosB)
            ' After starting the process, we can now access an input stream
            Prs.Start()
            ' Asynchronous reading can only begin after Start; it feeds POR.
            Prs.BeginOutputReadLine()
            ' Write all of the commands listed in the ByVal list object BatchScriptLines to the input stream
            Using sw As IO.StreamWriter = Prs.StandardInput
                ' Turn the autoflush off for efficiency
                sw.AutoFlush = False

                ' Loop through each line in BatchScriptLines and write it to the input stream of the process
                For Each Line In BatchScriptLines
                    ' Each line ends in CRLF so cmd runs it as a command. Disposing the writer at
                    ' End Using flushes and closes standard input, which lets cmd finish after the
                    ' last command; without it HasExited would not become true.
                    sw.Write(Line & vbCrLf)
                Next
            End Using
            ' Wait until the process has ended before moving on, so the function doesn't return too early and get the entire output
            Do
                ' Polls until cmd exits and pumps messages between checks.
                Application.DoEvents()
            Loop While Not Prs.HasExited
        End Using
        ' Return the output as a string
        Return OutputString
    End Function

    ''' <summary>
    ''' Collects output lines across calls. Nothing here resets it, so the returned text also holds
    ''' lines from earlier runs.
    ''' </summary>
    Private OutputString As String = String.Empty
    ''' <summary>
    ''' Data is Nothing for the end-of-stream event, which adds an empty line.
    ''' </summary>
    Sub POR(ByVal sender As Object, ByVal LineOut As DataReceivedEventArgs)
        ' Append the newly recieved line of text to the OutputString variable
        OutputString = OutputString & LineOut.Data & vbCrLf
        ' Show the line in TxbSNCUT; TxbSNCUTTxt invokes the UI thread when called from another thread
        TxbSNCUTTxt(LineOut.Data & vbCrLf)
    End Sub

    ''' <summary>
    ''' Writes one category's records unchanged into a .bin file in the backup folder, packed from
    ''' record 1 in list order. Record n of the .bin is the list's nth entry, not record n of the
    ''' POS file.
    ''' </summary>
    Function SaveRecsToBin(lstR As List(Of String), intF As Integer) As Boolean
        SaveRecsToBin = False

        Dim strRecord As String = String.Empty
        Dim lngRec As Integer = 1
        Dim bytBytes() As Byte
        Dim arrFile As String = String.Empty
        Try

            ' intF must be 0 to 5, in the order SaveBins uses; any other value returns False
            ' without writing.
            Select Case intF
                Case 0
                    arrFile = strPathDestFiles & "SKUs.bin"
                Case 1
                    arrFile = strPathDestFiles & "Tableros.bin"
                Case 2
                    arrFile = strPathDestFiles & "Clientes.bin"
                Case 3
                    arrFile = strPathDestFiles & "Terminales.bin"
                Case 4
                    arrFile = strPathDestFiles & "PLUs.bin"
                Case 5
                    arrFile = strPathDestFiles & "Empleados.bin"
                Case Else
                    SaveRecsToBin = False
                    Exit Function
            End Select

            FileOpen(1, arrFile, OpenMode.Random, OpenAccess.Write, , 256)
            For Each strRecord In lstR
                Try
                    ' Only the hex part before the comma is written; the record number is dropped.
                    bytBytes = PosR.HexStrToBytes(strRecord.Split(",")(0))
                    FilePut(1, bytBytes, lngRec, False)
                    lngRec += 1
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            Next
            ' Setting the flag here does not affect deletion, because removeRecs resets it before
            ' its own writes.
            bolDeletedRec = True
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(1)
        End Try
    End Function

    Sub SaveBins(Optional intSav As Integer = 0)
        ' With the default intSav of 0 nothing is saved; any non-zero value saves each non-empty
        ' list.
        If (PosR.lstSrcSKU.Count > 0 AndAlso intSav <> 0) Then
            SaveRecsToBin(PosR.lstSrcSKU, 0)
        End If
        If (PosR.lstSrcTabs.Count > 0 AndAlso intSav <> 0) Then
            SaveRecsToBin(PosR.lstSrcTabs, 1)
        End If
        If (PosR.lstSrcHAGC.Count > 0 AndAlso intSav <> 0) Then
            SaveRecsToBin(PosR.lstSrcHAGC, 2)
        End If
        If (PosR.lstSrcTerm.Count > 0 AndAlso intSav <> 0) Then
            SaveRecsToBin(PosR.lstSrcTerm, 3)
        End If
        If (PosR.lstSrcPlus.Count > 0 AndAlso intSav <> 0) Then
            SaveRecsToBin(PosR.lstSrcPlus, 4)
        End If
        If (PosR.lstSrcEmps.Count > 0 AndAlso intSav <> 0) Then
            SaveRecsToBin(PosR.lstSrcEmps, 5)
        End If
    End Sub

    Private Delegate Sub TxbMsgTextInvoker(ByVal str As String)
    Sub TxbMsgText(ByVal str As String)
        ' BeginInvoke queues the call on the UI thread and returns at once, so worker threads
        ' never wait for the UI; the queued call then takes the Else branch.
        If Me.LblMsg.InvokeRequired Then
            Dim x As New TxbMsgTextInvoker(AddressOf TxbMsgText)
            Me.LblMsg.BeginInvoke(x, New Object() {str})
        Else
            Me.LblMsg.Text = Me.LblMsg.Text & str & vbCrLf
        End If
    End Sub
    Private Delegate Sub LblPosSourceInfoInvoker(ByVal str As String)
    ''' <summary>
    ''' Replaces the label text, unlike the methods that append.
    ''' </summary>
    Sub LblPosSourceInfoTxt(ByVal str As String)
        If Me.LblPosSourceInfo.InvokeRequired Then
            Dim x As New LblPosSourceInfoInvoker(AddressOf LblPosSourceInfoTxt)
            Me.LblPosSourceInfo.BeginInvoke(x, New Object() {str})
        Else
            Me.LblPosSourceInfo.Text = str
        End If
    End Sub

    Private Delegate Sub TxbSNCUTTxtInvoker(ByVal str As String)
    ''' <summary>
    ''' Appends the text plus CRLF and scrolls to the end. POR's lines already end in CRLF, so each
    ''' line is followed by a blank line.
    ''' </summary>
    Sub TxbSNCUTTxt(ByVal str As String)
        If Me.TxbSNCUT.InvokeRequired Then
            Dim x As New TxbSNCUTTxtInvoker(AddressOf TxbSNCUTTxt)
            Me.TxbSNCUT.BeginInvoke(x, New Object() {str})
        Else
            Me.TxbSNCUT.Text = Me.TxbSNCUT.Text & str & vbCrLf

            'to make the end of the content of textarea
            TxbSNCUT.SelectionStart = TxbSNCUT.Text.Length
            'scroll it automatically
            TxbSNCUT.ScrollToCaret()
            TxbSNCUT.Refresh()
        End If
    End Sub

    Private Delegate Sub TxbSNCUTVisInvoker(ByVal st As Boolean)
    ''' <summary>
    ''' Sets the visibility of TxbSNCUT; Load calls it with False.
    ''' </summary>
    Sub TxbSNCUTvis(ByVal st As Boolean)
        If Me.TxbSNCUT.InvokeRequired Then
            Dim x As New TxbSNCUTVisInvoker(AddressOf TxbSNCUTvis)
            Me.TxbSNCUT.BeginInvoke(x, New Object() {st})
        Else
            Me.TxbSNCUT.Visible = st
        End If
    End Sub

    Private Sub BgwDelete_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BgwDelete.DoWork
        ' Runs removeRecs on the worker thread, including the Sncut2 helper run.
        removeRecs()
    End Sub

    Private Sub BgwDelete_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BgwDelete.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
        ' strToRem is read when the UI handles the report, which may be after the worker has moved
        ' on.
        LblMsg.Text = strToRem
    End Sub

    Private Sub BgwDelete_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BgwDelete.RunWorkerCompleted
        ' Reloads the modified file so that lists, tables and record numbers match its new
        ' contents; this also picks a new backup folder for the next deletion.
        OpenPOSFile()
    End Sub

End Class
