''' <summary>
''' Job roles, the cod_cargo of Funcionarios. Cargos has no status, so acao 3 removes the row, as
''' for colours.
''' </summary>
Public Class CargoBLL
    Implements iCargo(Of DTO.Cargo)

    Public Sub Salvar(obj As Cargo) Implements iCargo(Of Cargo).Salvar
        Dim acesso As New AcessoDados
        Dim sqlString As New StringBuilder

        If obj.acao = FlagAcao.Insert Then
            'Inserir
            sqlString.Append("INSERT INTO Cargos (nome) VALUES (@nome)")
        ElseIf obj.acao = FlagAcao.Update Then
            'Atualizar
            sqlString.Append("UPDATE Cargos SET nome = @nome WHERE cod_cargo = @cod")
        ElseIf obj.acao = FlagAcao.Delete Then
            'Excluir
            sqlString.Append("DELETE FROM Cargos WHERE cod_cargo = @cod")
        End If

        acesso.ExecuteQuery(sqlString.ToString, New MySqlParameter("@nome", obj.nome), New MySqlParameter("@cod", obj.cod))
    End Sub

    ''' <summary>
    ''' The roles whose nome contains the given text; a Nothing or empty name finds all.
    ''' </summary>
    Public Function Consultar(nome As String) As DataTable Implements iCargo(Of Cargo).Consultar
        Dim acesso As New AcessoDados
        Dim tabela As New DataTable
        Dim dr As MySqlDataReader = acesso.ExecuteAndGetReader("SELECT * FROM Cargos WHERE nome LIKE @nome",
                                                               New MySqlParameter("@nome", "%" & nome & "%"))
        tabela.Load(dr)
        dr.Close()
        Return tabela
    End Function

End Class
