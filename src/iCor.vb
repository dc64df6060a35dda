''' <summary>
''' Contract to save a T and list the matches found by name.
''' </summary>
Public Interface iCor(Of T)
    Sub Salvar(obj As T)
    Function Consultar(nome As String) As List(Of T)
End Interface
