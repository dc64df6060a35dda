''' <summary>
''' Contract to save a T and list the results for a given T.
''' </summary>
Public Interface iForma(Of T)
    Function Salvar(obj As T) As Boolean
    Function Consultar(obj As T) As List(Of T)
End Interface
