''' <summary>
''' Contract with one member that saves a T and returns a Boolean.
''' </summary>
Public Interface iEndereco(Of T)
    Function Salvar(obj As T) As Boolean
End Interface
