''' <summary>
''' Size record: code and name, with acao selecting the save operation.
''' </summary>
Public Class Tamanho
    Public Property cod As Integer
    Public Property nome As String
    Public Property acao As Integer
End Class
