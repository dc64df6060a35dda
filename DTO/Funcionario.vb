''' <summary>
''' Employee record identified by cod together with loja, since the tests give each store its own
''' codes; dates are text, and Cargo, Contato and Endereco exist from construction.
''' </summary>
Public Class Funcionario
    Public Property cod As Integer
    Public Property loja As Integer
    Public Property cpf As String
    Public Property rg As String
    Public Property nome As String
    Public Property apelido As String
    Public Property salario As Double
    Public Property admissao As String
    Public Property demissao As String
    Public Property status As Integer
    Public Property acao As Integer
    Public Property cargo As New Cargo
    Public Property contato As New Contato
    Public Property endereco As New Endereco
End Class
