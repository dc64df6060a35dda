''' <summary>
''' Contract to save, search, select by code, and get the last code with no store argument.
''' </summary>
Public Interface iFornecedor(Of T)
    Function Salvar(obj As T) As Boolean
    Function Consultar(obj As T) As List(Of T)
    Function Selecionar(cod As Integer) As T
    Function GetUltimoCodigo() As Integer
End Interface
