Namespace My.Resources
    Friend Module Resources
        Friend ReadOnly Property ResourceManager As New Global.System.Resources.ResourceManager("BorrarRegistros.Resources", GetType(Resources).Assembly)
    End Module
End Namespace
