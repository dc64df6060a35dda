' Lists and saves colors in the Cores table through AcessoDados. A color carries only a code and a
' name, with no store column. Unlike the other save methods, deleting a color removes its row.
Imports DTO
Imports DAL
Imports MySql.Data.MySqlClient
Imports System.Text

Public Class CorBLL
    Implements iCor(Of DTO.Cor)

    Public Function Consultar(nome As String) As List(Of DTO.Cor) Implements iCor(Of Cor).Consultar
        Dim lista As New List(Of DTO.Cor)
        Dim sql As String
        Dim cor As DTO.Cor

        ' A Nothing name becomes empty, giving like '%%', which returns every color whose name is
        ' not NULL; otherwise the escaped text may appear anywhere in the name.
        sql = "Select * from Cores where nome like '%" & MySqlHelper.EscapeString(If(nome, "")) & "%'"

        Dim dal As New AcessoDados
        Dim dr As MySqlDataReader = dal.ExecuteAndGetReader(sql)

        While dr.Read
            cor = New DTO.Cor

            cor.cod = IIf(IsDBNull(dr("cod_cor")), 0, dr("cod_cor"))
            cor.nome = IIf(IsDBNull(dr("nome")), "", dr("nome"))

            lista.Add(cor)
        End While
        dr.Close()
        Return lista
    End Function

    Public Sub Salvar(obj As Cor) Implements iCor(Of Cor).Salvar

        Dim lista As New List(Of String)
        Dim acesso As AcessoDados
        Dim sqlString As New StringBuilder
        lista.Add(MySqlHelper.EscapeString(If(obj.nome, "")))

        ' Delete issues a real DELETE by cod_cor, and update matches by cod_cor alone; an acao
        ' outside the three handled values leaves the statement empty before it is executed.
        If obj.acao = FlagAcao.Insert Then
            'Inserir
            sqlString.Append("INSERT INTO Cores ")
            sqlString.Append("(nome) ")
            sqlString.AppendFormat("VALUES ('{0}')",
                                   lista.ToArray)

        ElseIf obj.acao = FlagAcao.Update Then
            'Atualizar

            sqlString.Append("UPDATE Cores SET ")
            sqlString.AppendFormat("nome = '{0}' ", lista.ToArray)
            sqlString.AppendFormat("where cod_cor = " & obj.cod)

        ElseIf obj.acao = FlagAcao.Delete Then
            'Excluir
            sqlString.Append("DELETE FROM Cores WHERE cod_cor= " & obj.cod & "")
        End If

        acesso = New AcessoDados
        acesso.ExecuteQuery(sqlString.ToString)

    End Sub


End Class
