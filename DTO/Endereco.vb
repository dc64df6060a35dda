''' <summary>
''' Address owned through one of codCliente, codFornecedor or codFuncionario, with NULL expected in
''' the other two; cep is an Integer, so a leading zero is not kept, and acao selects the save
''' operation.
''' </summary>
Public Class Endereco
    Public Property cod As Integer
    Public Property loja As Integer
    Public Property cep As Integer
    Public Property logradouro As String
    Public Property numero As Integer
    Public Property complemento As String
    Public Property bairro As String
    Public Property cidade As String
    Public Property uf As String
    Public Property tipo As String
    Public Property codCliente As Integer
    Public Property codFornecedor As Integer
    Public Property codFuncionario As Integer
    Public Property status As Integer
    Public Property acao As Integer
End Class
