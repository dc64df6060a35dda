''' <summary>
''' A line item: item number, produto, qtd, desconto and total, recorded with loja, caixa,
''' funcionario and venda; data and hora are kept as strings, not dates.
''' </summary>
Public Class Movimentacao
    Public Property cod As Integer
    Public Property loja As Integer
    Public Property data As String
    Public Property hora As String
    Public Property item As Integer
    Public Property desconto As Double
    Public Property qtd As Double
    Public Property total As Double
    Public Property caixa As Integer
    Public Property acao As Integer
    Public Property produto As New Produto
    Public Property funcionario As New Funcionario
    Public Property venda As New Venda
End Class
