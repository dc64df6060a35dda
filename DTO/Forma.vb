''' <summary>
''' Payment method; taxa is kept as text, and status 0 marks it deactivated.
''' </summary>
Public Class Forma
    Public Property cod As Integer
    Public Property nome As String
    Public Property taxa As String
    Public Property status As Integer
    Public Property acao As Integer
End Class
