''' <summary>
''' A venda at a caixa: pago, desconto and troco, the Forma used and the Funcionario; data and hora
''' are text, as in Movimentacao.
''' </summary>
Public Class Venda
    Public Property cod As Integer
    Public Property loja As Integer
    Public Property data As String
    Public Property hora As String
    Public Property pago As Double
    Public Property desconto As Double
    Public Property caixa As Integer
    Public Property referencia As Integer
    Public Property troco As Double
    Public Property acao As Integer
    Public Property forma As New Forma
    Public Property funcionario As New Funcionario
End Class
