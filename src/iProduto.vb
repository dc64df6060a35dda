''' <summary>
''' Contract to save, search, select by code, and get the last code, plus AbateEstoque with a string
''' code and a Double quantity.
''' </summary>
Public Interface iProduto(Of t)
    Function Salvar(obj As t) As Boolean
    Function Consultar(obj As t) As List(Of t)
    Function Selecionar(cod As Integer) As t
    Function GetUltimoCodigo() As Integer
    Function AbateEstoque(_cod As String, _qtd As Double) As Boolean
End Interface
