''' <summary>
''' Contract to save, clear by code, and list the entries for a reference number.
''' </summary>
Public Interface iMovimentacao(Of T)
    Function Salvar(obj As T) As Boolean
    Function Limpar(cod As Integer) As Boolean
    Function GetMovimentacaoPorReferencia(_referencia As Integer) As List(Of T)
End Interface
