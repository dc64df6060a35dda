''' <summary>
''' Contract to save, search, select by code, get a store's last code, and delete by code.
''' </summary>
Public Interface iPedido(Of T)
    Function Salvar(obj As T) As Boolean
    Function Consultar(obj As T) As List(Of T)
    Function Selecionar(cod As Integer) As T
    Function GetUltimoCodigo(loja As Integer) As Integer
    Function ExcluiPedido(cod As Integer) As Boolean
End Interface
