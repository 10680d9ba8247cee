Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.BorrarRegistros.FrmBorrar
        End Sub
    End Class
End Namespace
