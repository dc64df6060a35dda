' Contract that VendasBLL implements: save a T and list Venda records for a reference.
Imports DTO
Imports DAL

Public Interface iVendas(Of T)
    Function Salvar(obj As T) As Boolean
    Function GetVendaPorReferencia(_referencia As Integer) As List(Of Venda)
End Interface
