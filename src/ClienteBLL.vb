' Reads and writes customer rows in the Clientes table through AcessoDados, building each SQL
' statement as text from escaped DTO field values. Salvar picks an insert, an update or a
' status-only update from the object's acao flag. Consultar filters by partial text matches.
' Selecionar loads one customer with its contact and address through LEFT JOINs. GetUltimoCodigo
' returns the highest customer code in a store, and each reading method closes its reader after
' its read loop.
Imports DTO
Imports DAL
Imports MySql.Data.MySqlClient
Imports System.Text

Public Class ClienteBLL
    Implements iCliente(Of DTO.Cliente)


    Public Function Salvar(obj As DTO.Cliente) As Boolean Implements iCliente(Of Cliente).Salvar
        ' The seven escaped values sit at fixed indexes 0 to 6 (loja, tipo, documento, nome,
        ' apelido, status, nascimento), and the format strings below refer to them only by those
        ' numbers, so the order of these Add calls must match the placeholders.
        Dim lista As New List(Of String)
        Dim dal As AcessoDados
        Dim sqlString As New StringBuilder
        ' If(..., "") turns a Nothing into an empty string before escaping, so a missing text
        ' field is stored as '' instead of failing; non-text fields such as loja and status are
        ' converted with CStr first.
        lista.Add(MySqlHelper.EscapeString(If(CStr(obj.loja), "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.tipo, "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.documento, "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.nome, "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.apelido, "")))
        lista.Add(MySqlHelper.EscapeString(If(CStr(obj.status), "")))
        lista.Add(MySqlHelper.EscapeString(If(obj.nascimento, "")))

        dal = New AcessoDados

        ' Delete does not remove the row: it writes the caller's status value (index 5) to the row
        ' matched by code and store.
        If obj.acao = FlagAcao.Insert Then
            'Inserir
            sqlString.Append("INSERT INTO Clientes ")
            sqlString.Append("(loja,tipo,documento,nome,apelido,`status`,nascimento) ")
            sqlString.AppendFormat("VALUES ('{0}', '{1}', '{2}', '{3}', '{4}', '{5}', '{6}')", lista.ToArray)
        ElseIf obj.acao = FlagAcao.Update Then
            'Atualizar
            sqlString.Append("UPDATE Clientes SET ")
            sqlString.AppendFormat("loja = '{0}',tipo = '{1}',documento = '{2}',nome = '{3}',apelido = '{4}',", lista.ToArray)
            sqlString.AppendFormat("status = '{5}',nascimento = '{6}'", lista.ToArray)
            ' The row is matched on cod_cliente together with the loja value being written (index
            ' 0), so giving the object a different loja makes the update target a different row.
            sqlString.AppendFormat("where cod_cliente = " & obj.cod & " and loja = '{0}'", lista.ToArray)
        ElseIf obj.acao = FlagAcao.Delete Then
            'Excluir
            sqlString.AppendFormat("UPDATE Clientes SET status = '{5}' WHERE cod_cliente = " & obj.cod & " and loja = '{0}'",
                                   lista.ToArray)
        End If

        ' An acao other than the three handled values leaves sqlString empty, and that empty text
        ' is still passed to ExecuteQuery.
        dal.ExecuteQuery(sqlString.ToString)
        ' True is returned whenever ExecuteQuery returns without throwing; affected rows are not
        ' counted, so an update that matches no row also yields True.
        Return True

    End Function


    Public Function GetUltimoCodigo(loja As Integer) As Integer Implements iCliente(Of DTO.Cliente).GetUltimoCodigo
        Dim codigo As Integer
        Dim dal As New AcessoDados

        Dim dr As MySqlDataReader
        Dim sql As String = ""
        ' Sorting by cod_cliente descending with LIMIT 1 yields the highest code in the given
        ' store, e.g. codes 3, 7 and 12 give 12.
        sql = "SELECT cod_cliente FROM Clientes " & _
            "WHERE loja = " & loja & " " & _
            "ORDER BY cod_cliente DESC LIMIT 1"

        dr = dal.ExecuteAndGetReader(sql)

        ' At most one row comes back; when the store has no customers the loop never runs and
        ' codigo keeps its default of 0.
        While dr.Read

            codigo = IIf(IsDBNull(dr("cod_cliente")), 0, dr("cod_cliente"))

        End While
        dr.Close()
        Return codigo
    End Function

    Public Function Consultar(obj As DTO.Cliente) As List(Of DTO.Cliente) Implements iCliente(Of Cliente).Consultar
        Dim listaString As New List(Of String)
        Dim dr As MySqlDataReader
        Dim lista As List(Of DTO.Cliente)
        Dim sqlString As New StringBuilder
        listaString.Add(MySqlHelper.EscapeString(If(obj.documento, "")))
        listaString.Add(MySqlHelper.EscapeString(If(obj.nome, "")))
        listaString.Add(MySqlHelper.EscapeString(If(obj.apelido, "")))
        listaString.Add(MySqlHelper.EscapeString(If(CStr(obj.status), "")))

        sqlString.Append("SELECT * FROM Clientes ")
        ' Each filter wraps its value in % wildcards, so an empty field becomes like '%%' and
        ' matches any non-NULL value, while rows with a NULL in a filtered column are excluded; a
        ' status of 1 becomes like '%1%', which also matches a status such as 10.
        sqlString.AppendFormat("where documento like '%{0}%' and nome like '%{1}%' and apelido like '%{2}%' " & _
           " and ", listaString.ToArray)
        sqlString.AppendFormat("status  like '%{3}%'", listaString.ToArray)

        Dim banco As New AcessoDados

        dr = banco.ExecuteAndGetReader(sqlString.ToString)

        lista = New List(Of DTO.Cliente)
        Dim cliente As DTO.Cliente
        While dr.Read
            cliente = New DTO.Cliente
            With cliente
                ' NULL columns map to defaults: 0 for the code and nascimento, empty text for the
                ' string fields, and 1 for status.
                .cod = IIf(IsDBNull(dr("cod_cliente")), 0, dr("cod_cliente"))
                .loja = IIf(IsDBNull(dr("Loja")), "", dr("Loja"))
                .tipo = IIf(IsDBNull(dr("tipo")), "", dr("tipo"))
                .documento = IIf(IsDBNull(dr("documento")), "", dr("documento"))
                .nome = IIf(IsDBNull(dr("nome")), "", dr("nome"))
                .apelido = IIf(IsDBNull(dr("apelido")), "", dr("apelido"))
                .status = IIf(IsDBNull(dr("status")), 1, dr("status"))
                .nascimento = IIf(IsDBNull(dr("nascimento")), 0, dr("nascimento"))
            End With

            lista.Add(cliente)
        End While
        dr.Close()
        Return lista


    End Function

    ''' <summary>
    ''' Filters on cod_cliente only, so same-code customers from every store are returned. Each LEFT
    ''' JOIN can multiply rows (two contacts and three addresses give six rows), and the loop
    ''' overwrites the same Cliente on each row, so the last row read sets the returned fields. With
    ''' no matching row the freshly created Cliente is returned unchanged.
    ''' </summary>
    Public Function Selecionar(cod As Integer) As Cliente Implements iCliente(Of Cliente).Selecionar

        Dim sqlString As New StringBuilder
        ' The aliases give the contact and address status columns their own names, since SELECT *
        ' brings back a status column from each of the three joined tables.
        sqlString.Append("SELECT *, t2.status AS status_contato, t3.status AS status_endereco FROM Clientes t1 ")
        sqlString.Append("LEFT JOIN Contatos t2 ON t1.cod_cliente = t2.cod_cliente and t1.loja = t2.loja ")
        sqlString.Append("LEFT JOIN Enderecos t3 ON t1.cod_cliente = t3.cod_cliente and t1.loja = t3.loja ")
        sqlString.AppendFormat("where t1.cod_cliente = {0} ", cod)

        Dim dal As New AcessoDados
        Dim dr As MySqlDataReader = dal.ExecuteAndGetReader(sqlString.ToString)

        Dim cliente As New DTO.Cliente
        While dr.Read

            With cliente

                .cod = IIf(IsDBNull(dr("cod_cliente")), 0, dr("cod_cliente"))
                .loja = IIf(IsDBNull(dr("Loja")), "", dr("Loja"))
                .tipo = IIf(IsDBNull(dr("tipo")), "", dr("tipo"))
                .documento = IIf(IsDBNull(dr("documento")), "", dr("documento"))
                .nome = IIf(IsDBNull(dr("nome")), "", dr("nome"))
                .apelido = IIf(IsDBNull(dr("apelido")), "", dr("apelido"))
                .status = IIf(IsDBNull(dr("status")), 1, dr("status"))
                .nascimento = IIf(IsDBNull(dr("nascimento")), 0, dr("nascimento"))
            End With

            ' Writes into the contato and endereco objects that the new Cliente must already hold;
            ' a customer with no contact or address row gets 0, empty text and status 1 there from
            ' the NULL defaults.
            With cliente.contato
                .cod = IIf(IsDBNull(dr("cod_contato")), 0, dr("cod_contato"))
                .loja = IIf(IsDBNull(dr("loja")), "", dr("loja"))
                .representante = IIf(IsDBNull(dr("Representante")), "", dr("Representante"))
                .email = IIf(IsDBNull(dr("Email")), "", dr("Email"))
                .telefone = IIf(IsDBNull(dr("Telefone")), "", dr("Telefone"))
                .celular = IIf(IsDBNull(dr("Celular")), "", dr("Celular"))
                .fax = IIf(IsDBNull(dr("Fax")), "", dr("Fax"))
                .status = IIf(IsDBNull(dr("status_contato")), 1, dr("status_contato"))
            End With

            With cliente.endereco

                .cod = IIf(IsDBNull(dr("cod_endereco")), 0, dr("cod_endereco"))
                .loja = IIf(IsDBNull(dr("loja")), "", dr("loja"))
                .cep = IIf(IsDBNull(dr("Cep")), 0, dr("Cep"))
                .tipo = IIf(IsDBNull(dr("end_tipo")), "", dr("end_tipo"))
                .logradouro = IIf(IsDBNull(dr("Logradouro")), "", dr("Logradouro"))
                .numero = IIf(IsDBNull(dr("Numero")), 0, dr("Numero"))
                .complemento = IIf(IsDBNull(dr("Complemento")), "", dr("Complemento"))
                .cidade = IIf(IsDBNull(dr("Cidade")), "", dr("Cidade"))
                .bairro = IIf(IsDBNull(dr("Bairro")), "", dr("Bairro"))
                .uf = IIf(IsDBNull(dr("UF")), "", dr("UF"))
                .status = IIf(IsDBNull(dr("status_endereco")), 1, dr("status_endereco"))
            End With
        End While
        dr.Close()
        Return cliente

    End Function


End Class
