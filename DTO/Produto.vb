''' <summary>
''' Catalogue entry: ref and barras identify it, produto holds the name and venda the sale price,
''' beside three stock levels and the cost and tax figures. Cor, Tamanho, Complemento and Fornecedor
''' are created with the object, so only their cod needs setting. The dates are real Date values
''' that round-trip through Selecionar.
''' </summary>
Public Class Produto
    Public Property cod As Integer
    Public Property ref As String
    Public Property barras As String
    Public Property produto As String
    Public Property modelo As String
    Public Property unidade As String
    Public Property est_minimo As Double
    Public Property est_atual As Double
    Public Property est_fisico As Double
    Public Property tecido As Integer
    Public Property ferragem As Integer
    Public Property dt_cadastro As Date
    Public Property dt_atualizacao As Date
    Public Property custo As Double
    Public Property desconto As Double
    Public Property ipi As Double
    Public Property icms As Double
    Public Property substri As Double
    Public Property lucro As Double
    Public Property venda As Double
    Public Property status As Integer
    Public Property entrega As String
    Public Property acao As Integer
    Public Property cor As New Cor
    Public Property tamanho As New Tamanho
    Public Property complemento As New Complemento
    Public Property fornecedor As New Fornecedor
End Class
