''' <summary>
''' Header of a pedido with its cliente, funcionario, tipo, total and obs; unlike Venda and
''' Movimentacao, data is a Date rather than text.
''' </summary>
Public Class Pedido
    Public Property cod As Integer
    Public Property loja As Integer
    Public Property data As Date
    Public Property tipo As Integer
    Public Property total As Double
    Public Property obs As String
    Public Property status As Integer
    Public Property acao As Integer
    Public Property cliente As New Cliente
    Public Property funcionario As New Funcionario
End Class
