<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: empties the tables a test uses and reads one value straight from the database.
''' </summary>
Public Module Banco
    Public Sub Limpar(ParamArray tabelas As String())
        For Each tabela As String In tabelas
            Call New AcessoDados().ExecuteQuery("TRUNCATE TABLE " & tabela)
        Next
    End Sub

    Public Function Valor(sql As String) As Object
        Dim dr = New AcessoDados().ExecuteAndGetReader(sql)
        dr.Read()
        Valor = dr(0)
        dr.Close()
    End Function
End Module
