' Saves address rows in the Enderecos table through AcessoDados. It turns the DTO's fields into
' escaped text and composes an insert, an update or a status-only update according to acao. An
' address links to a customer, supplier or employee through three code columns that may be NULL.
Imports DTO
Imports DAL
Imports MySql.Data.MySqlClient
Imports System.Text
Public Class EnderecoBLL
    Implements iEndereco(Of DTO.Endereco)

    Public Function Salvar(obj As DTO.Endereco) As Boolean Implements iEndereco(Of Endereco).Salvar
        ' Thirteen values sit at indexes 0 to 12, and the format strings refer to them by
        ' position, so tipo at index 8 fills end_tipo and status at index 12 is also the value
        ' written on delete.
        Dim lista As New List(Of String)
        Dim dal As AcessoDados
        Dim sqlString As New StringBuilder
        lista.Add(MySqlHelper.EscapeString(If(CStr(obj.loja), "")))
        lista.Add(MySqlHelper.EscapeString(If(CStr(obj.cep), "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.logradouro, "")))
        lista.Add(MySqlHelper.EscapeString(If(CStr(obj.numero), "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.complemento, "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.bairro, "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.cidade, "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.uf, "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.tipo, "")))
        ' Codes equal to Nothing become an unquoted null, so an address tied only to customer 7
        ' stores 7, NULL, NULL in the three link columns.
        lista.Add(IIf(obj.codCliente = Nothing, "null", obj.codCliente))
        lista.Add(IIf(obj.codFornecedor = Nothing, "null", obj.codFornecedor))
        lista.Add(IIf(obj.codFuncionario = Nothing, "null", obj.codFuncionario))
        lista.Add(MySqlHelper.EscapeString(If(CStr(obj.status), "")))


        dal = New AcessoDados

        If obj.acao = FlagAcao.Insert Then
            'Inserir
            sqlString.Append("INSERT INTO Enderecos")
            sqlString.Append("(loja,cep,logradouro,numero,complemento,bairro,cidade,uf,end_tipo,cod_cliente,cod_fornecedor,cod_funcionario,`status`)")
            ' cep and numero pass through CStr and are inserted as quoted text, like the string
            ' fields.
            sqlString.AppendFormat("VALUES ('{0}', '{1}', '{2}', '{3}', '{4}', '{5}', '{6}', '{7}', '{8}', {9}, {10}, {11}, '{12}')",
                                   lista.ToArray)
        ElseIf obj.acao = FlagAcao.Update Then
            'Atualizar
            sqlString.Append("UPDATE Enderecos SET ")
            sqlString.AppendFormat("loja = '{0}',cep = '{1}',logradouro = '{2}',numero = '{3}',complemento = '{4}',bairro = '{5}',",
                                   lista.ToArray)
            sqlString.AppendFormat("cidade = '{6}',uf = '{7}',end_tipo = '{8}',cod_cliente = {9},cod_fornecedor = {10},cod_funcionario = {11},`status` = '{12}'",
                                   lista.ToArray)
            ' The row is found by cod_endereco together with the loja being written, so a changed
            ' loja targets a different row.
            sqlString.AppendFormat("where cod_endereco = " & obj.cod & " and loja = '{0}' ",
                                   lista.ToArray)

        ElseIf obj.acao = FlagAcao.Delete Then
            'Excluir
            sqlString.AppendFormat("UPDATE Enderecos SET `status` = '{12}'  WHERE cod_endereco = " & obj.cod & " and loja = '{0}'",
                                   lista.ToArray)
        End If

        ' An acao outside the three handled values leaves sqlString empty, and True is returned
        ' whenever ExecuteQuery does not throw.
        dal.ExecuteQuery(sqlString.ToString)
        Return True

    End Function

End Class
