''' <summary>
''' Login record: login, senha and a lembrete, with status and acao.
''' </summary>
Public Class Operador
    Public Property cod As Integer
    Public Property login As String
    Public Property senha As String
    Public Property lembrete As String
    Public Property status As Integer
    Public Property acao As Integer
End Class
