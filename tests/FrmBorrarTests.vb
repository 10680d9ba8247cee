' Drives FrmBorrar as the program joins it, on a POS-B file made here, in a work folder of its own.
Public Class FrmBorrarTests
    Implements IDisposable

    ''' <summary>
    ''' The test framework builds one instance per test, so each test gets its own random folder and
    ''' a fresh POS-B file.
    ''' </summary>
    Private ReadOnly strCarpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    ' La carpeta del archivo lleva un espacio.
    Private ReadOnly strPosB As String = IO.Path.Combine(strCarpeta, "Mi POS", "POS-B")
    ''' <summary>
    ''' Fourteen 256-byte records in file order; RemoveAt in the tests uses these indexes: 1 is "PLU
    ''' DOS", 10 is "CAJA UNO" and 12 is "CAJERO".
    ''' </summary>
    Private ReadOnly lstRegs As New List(Of Byte()) From {
        Reg(1, "001600", 23, "TIENDA DE PRUEBA"),
        Reg(1, "18", 3, "00002", 23, "PLU DOS"),
        Reg(1, "18", 3, "00001", 23, "PLU UNO"),
        Reg(1, "19", 3, "0005", 19, "0001", 23, "EMPLEADO"),
        Reg(1, "19", 3, "0006", 19, "0002"),
        Reg(1, "14", 3, "00010", 12, "1"),
        Reg(1, "14", 3, "00011", 12, "2"),
        Reg(1, "14", 3, "00020", 12, "3"),
        Reg(1, "12", 3, "750000000001", 23, "SKU UNO"),
        Reg(1, "16", 3, "0001", 23, "CLIENTE"),
        Reg(1, "17", 3, "0012", 47, "CAJA UNO"),
        Reg(1, "17000"),
        Reg(1, "001602        01", 23, "CAJERO"),
        Reg(1, "00", 3, "OTRO")}
    Private ReadOnly frm As FrmBorrar

    ''' <summary>
    ''' The current directory is set before the form is created, because the tools are expected to
    ''' appear in the work folder. The WinForms synchronization context lets the background workers'
    ''' completion events come back to this thread, where Esperar pumps them.
    ''' </summary>
    Sub New()
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strPosB))
        IO.File.WriteAllBytes(strPosB, lstRegs.SelectMany(Function(r) r).ToArray)
        IO.File.WriteAllText(strPosB & ".xxx", "xxx")
        IO.Directory.SetCurrentDirectory(strCarpeta)
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        frm = New FrmBorrar
        frm.Show()
    End Sub

    ' Posición en base 1 y texto, alternados; el resto del registro son espacios.
    Shared Function Reg(ParamArray objCampos() As Object) As Byte()
        ' Byte 32 is a space, which is the filler for every unset position.
        Dim bytReg() As Byte = Enumerable.Repeat(CByte(32), 256).ToArray
        For intI = 0 To objCampos.Length - 1 Step 2
            ' The position is 1-based, so Reg(1, "18", 3, "00002") puts "18" at bytes 0 and 1 and
            ' "00002" at bytes 2 to 6.
            Text.Encoding.ASCII.GetBytes(objCampos(intI + 1)).CopyTo(bytReg, objCampos(intI) - 1)
        Next
        Return bytReg
    End Function

    Sub Esperar()
        ' Waiting stops after 60 seconds. The loop body runs at least once, so a click that is
        ' queued before a worker starts is still processed.
        Dim dtFin As Date = Now.AddSeconds(60)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While (frm.BgWLoad.IsBusy OrElse frm.BgwDelete.IsBusy) AndAlso Now < dtFin
    End Sub

    Sub Abrir(Optional strTipo As String = Nothing)
        frm.TxbPosSource.Text = strPosB
        frm.BtnAbrir.PerformClick()
        Esperar()
        If strTipo IsNot Nothing Then frm.CboSource.SelectedItem = strTipo
    End Sub

    Function Columna0() As String()
        Return frm.DGVSourcePlus.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value.ToString).ToArray
    End Function

    Function Registros() As List(Of Byte())
        Dim bytDatos() As Byte = IO.File.ReadAllBytes(strPosB)
        ' A partial record at the end of the file is ignored.
        Return Enumerable.Range(0, bytDatos.Length \ 256).Select(Function(i) bytDatos.Skip(i * 256).Take(256).ToArray).ToList
    End Function

    <Fact>
    Sub Inicio_ExtraeLasHerramientasYMuestraLaRuta()
        For Each strArchivo In {"SNC.cmd", "SNCUT2k.exe", "LeePOSRHex.exe"}
            Assert.True(IO.File.Exists(IO.Path.Combine(strCarpeta, strArchivo)), strArchivo)
        Next
        Assert.Equal("SNCUT2k.exe < SNCd", IO.File.ReadAllText(IO.Path.Combine(strCarpeta, "SNC.cmd")).Trim)
        Assert.Equal("C:\POS\POS-B", frm.TxbPosSource.Text)
    End Sub

    <Fact>
    Sub Abrir_ListaLosTiposPresentesYCuentaLosRegistros()
        ' Un segundo clic que llega durante la carga no hace nada.
        Dim arClic As IAsyncResult = frm.BeginInvoke(New Action(AddressOf frm.BtnAbrir.PerformClick))
        Abrir()
        frm.EndInvoke(arClic)
        Assert.Equal({"Clientes", "Empleados", "PLUs", "SKUs", "Tableros", "Terminales"}, frm.CboSource.Items.Cast(Of String))
        Assert.Equal("TIENDA DE PRUEBA", frm.LblPosSourceInfo.Text.Trim)
        Assert.Equal("11 / 14", frm.LblSrcRecCount.Text)
        ' El terminal 17000 queda fuera; el registro del cajero se suma a Terminales.
        Assert.Equal(2, PosR.lstSrcTerm.Count)
        Assert.Equal(1, PosR.dtPOSSourceTerm.Rows.Count)

        ' A missing file leaves the previous list and counts unchanged.
        frm.TxbPosSource.Text = IO.Path.Combine(strCarpeta, "NoExiste")
        frm.BtnAbrir.PerformClick()
        Esperar()
        Assert.Equal(6, frm.CboSource.Items.Count)
        Assert.Equal("11 / 14", frm.LblSrcRecCount.Text)
    End Sub

    <Fact>
    Sub ElegirTipo_MuestraSusFilasOrdenadas()
        Abrir("PLUs")
        ' The rows come out sorted even though "00002" comes first in the file.
        Assert.Equal({"00001", "00002"}, Columna0())
        Assert.Equal("2", frm.LblCount.Text)
    End Sub

    <Fact>
    Sub Filtro_DejaLasFilasQueEmpiezanPorElTexto()
        Abrir("Tableros")
        Assert.Equal({"00010", "00020"}, Columna0())
        frm.TxbQry0.Text = "0001"
        Assert.Equal({"00010"}, Columna0())
        Assert.Equal("1", frm.LblCount.Text)
        ' An apostrophe in the filter must give no rows instead of an error.
        frm.TxbQry0.Text = "0'"
        Assert.Empty(Columna0())
    End Sub

    <Fact>
    Sub BorrarFila_QuitaEseRegistroYGuardaCopias()
        Abrir("PLUs")
        frm.DGVSourcePlus.ClearSelection()
        ' After sorting, row 1 is "00002", which is file record 1.
        frm.DGVSourcePlus.Rows(1).Selected = True
        frm.BtnDelete.PerformClick()
        Esperar()

        lstRegs.RemoveAt(1)
        Assert.Equal(lstRegs, Registros())
        Dim strCopia As String = IO.Directory.GetDirectories(IO.Path.Combine(strCarpeta, "C:", "POSBK")).Single
        Assert.Equal({"Clientes.bin", "Empleados.bin", "PLUs.bin", "POS-B", "POS-B.xxx", "SKUs.bin", "Tableros.bin", "Terminales.bin"},
                     IO.Directory.GetFiles(strCopia).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
        Assert.Equal("10 / 13", frm.LblSrcRecCount.Text)
    End Sub

    <Fact>
    Sub BorrarTipo_QuitaLosTerminalesYSusCajeros()
        Abrir("Terminales")
        frm.DGVSourcePlus.ClearSelection()
        ' With no row selected, the delete applies to the whole type.
        frm.BtnDelete.PerformClick()
        Esperar()

        ' The higher index is removed first so that index 10 still points to the intended record.
        lstRegs.RemoveAt(12)
        lstRegs.RemoveAt(10)
        Assert.Equal(lstRegs, Registros())
        Assert.DoesNotContain("Terminales", frm.CboSource.Items.Cast(Of String))
    End Sub

    <Fact>
    Sub Cierre_BorraLasHerramientas()
        frm.Close()
        For Each strArchivo In {"SNC.cmd", "SNCUT2k.exe", "LeePOSRHex.exe"}
            Assert.False(IO.File.Exists(IO.Path.Combine(strCarpeta, strArchivo)), strArchivo)
        Next
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        ' The work folder becomes the current directory again only after the form is disposed. The
        ' current directory is then moved away, because Windows will not delete a folder that is a
        ' process's current directory.
        frm.Dispose()
        IO.Directory.SetCurrentDirectory(IO.Path.GetTempPath())
        IO.Directory.Delete(strCarpeta, True)
    End Sub
End Class
