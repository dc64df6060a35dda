''' <summary>
''' Customer record for a loja, with its Contato and Endereco created along with the object, so
''' callers can set their fields directly; acao selects the save operation.
''' </summary>
Public Class Cliente
    Public Property cod As Integer
    Public Property loja As Integer
    Public Property tipo As String
    Public Property documento As String
    Public Property nome As String
    Public Property apelido As String
    Public Property status As Integer
    Public Property nascimento As String
    Public Property acao As Integer
    Public Property contato As New Contato
    Public Property endereco As New Endereco
End Class
