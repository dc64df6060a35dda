''' <summary>
''' Supplier with razao and fantasia names, plus a Contato and an Endereco created along with the
''' object; acao selects the save operation.
''' </summary>
Public Class Fornecedor
    Public Property cod As Integer
    Public Property tipo As String
    Public Property documento As String
    Public Property razao As String
    Public Property fantasia As String
    Public Property status As Integer
    Public Property acao As Integer
    Public Property contato As New Contato
    Public Property endereco As New Endereco
End Class
