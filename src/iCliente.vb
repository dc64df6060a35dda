''' <summary>
''' Contract to save, search, select by code, and get a store's last code.
''' </summary>
Public Interface iCliente(Of T)
    Function Salvar(obj As T) As Boolean
    Function Consultar(obj As T) As List(Of T)
    Function Selecionar(cod As Integer) As T
    Function GetUltimoCodigo(loja As Integer) As Integer
End Interface
