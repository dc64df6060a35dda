''' <summary>
''' Contract for a cart kept per caixa: save an item, count items, total, list, and cancel an item.
''' </summary>
Public Interface iCarrinho(Of T)
    Function Salvar(obj As T) As Boolean
    Function GetItem(caixa As Integer) As Integer
    Function GetTotal(caixa As Integer) As Double
    Function Consultar(caixa As Integer) As List(Of T)
    Function CancelaCarrinho(item As Integer, caixa As Integer) As Object
End Interface
