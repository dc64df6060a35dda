''' <summary>
''' Contract to save a T and look up matches by name as a DataTable.
''' </summary>
Public Interface iCargo(Of T)
    Sub Salvar(obj As T)
    Function Consultar(nome As String) As DataTable
End Interface
