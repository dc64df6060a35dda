' Saves contact rows in the Contatos table through AcessoDados, building the SQL text from escaped
' DTO values and choosing the statement from the object's acao flag. A contact links to a
' customer, supplier or employee through three code columns that may be NULL. Deletion writes a
' status value instead of removing the row.
Imports DTO
Imports DAL
Imports MySql.Data.MySqlClient
Imports System.Text
Public Class ContatoBLL
    Implements iContato(Of DTO.Contato)

    Public Function Salvar(obj As DTO.Contato) As Boolean Implements iContato(Of Contato).Salvar
        Dim lista As New List(Of String)
        Dim dal As AcessoDados
        Dim sqlString As New StringBuilder
        lista.Add(MySqlHelper.EscapeString(If(CStr(obj.loja), "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.representante, "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.email, "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.telefone, "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.celular, "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.fax, "")))
        ' A code equal to Nothing (zero for a numeric type) becomes the literal null; these three
        ' slots are left unquoted in the SQL, so codCliente 15 and codFornecedor 0 produce 15,
        ' null and store NULL for the supplier.
        lista.Add(IIf(obj.codCliente = Nothing, "null", obj.codCliente))
        lista.Add(IIf(obj.codFornecedor = Nothing, "null", obj.codFornecedor))
        lista.Add(IIf(obj.codFuncionario = Nothing, "null", obj.codFuncionario))
        lista.Add(MySqlHelper.EscapeString(If(CStr(obj.status), "")))

        dal = New AcessoDados

        If obj.acao = FlagAcao.Insert Then
            'Inserir
            sqlString.Append("INSERT INTO Contatos ")
            sqlString.Append("(loja,representante,email,telefone,celular,fax,cod_cliente,cod_fornecedor,cod_funcionario,`status`)")
            sqlString.AppendFormat("VALUES ('{0}', '{1}', '{2}', '{3}', '{4}', '{5}', {6}, {7}, {8}, '{9}')",
                                   lista.ToArray)

        ElseIf obj.acao = FlagAcao.Update Then
            'Atualizar

            sqlString.Append("UPDATE Contatos SET ")
            sqlString.AppendFormat("loja = '{0}',representante = '{1}',email = '{2}',telefone = '{3}',celular = '{4}',fax = '{5}',",
                                   lista.ToArray)
            sqlString.AppendFormat("cod_cliente = {6},cod_fornecedor = {7},cod_funcionario = {8},`status` = '{9}'",
                                   lista.ToArray)
            ' The row is matched on cod_contato together with the loja being written, index 0.
            sqlString.AppendFormat("where cod_contato = " & obj.cod & " and loja = '{0}'",
                                   lista.ToArray)

        ElseIf obj.acao = FlagAcao.Delete Then
            'Excluir
            sqlString.AppendFormat("UPDATE Contatos SET status = '{9}'  WHERE cod_contato = " & obj.cod & " and loja = '{0}'",
                                   lista.ToArray)
        End If

        dal.ExecuteQuery(sqlString.ToString)
        ' True is returned whenever ExecuteQuery does not throw; an acao outside the three handled
        ' values sends an empty statement.
        Return True


    End Function

End Class
