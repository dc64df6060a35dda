''' <summary>
''' Contract to save, list by name, and return a T for a login and password.
''' </summary>
Public Interface iOperador(Of T)
    Sub Salvar(obj As T)
    Function Consultar(nome As String) As List(Of T)
    Function ValidaSenha(login As String, senha As String) As T
End Interface
