' Order data access for a MySQL store: each method builds SQL text, runs it through AcessoDados
' and, for reads, copies reader rows into Pedido objects, putting defaults in place of NULL
' columns. Salvar and Consultar collect their values in a string list, escaped by Escapar where
' they pass through it, and then place them into the SQL by position with AppendFormat. Salvar
' picks insert, update or delete from the object's acao flag. ExcluiPedido clears an order from
' several tables at once. GetUltimoCodigo reads back the highest order code for a store.
Imports DTO
Imports DAL
Imports MySql.Data
Imports System.Text

Public Class PedidoBLL
    Implements iPedido(Of Pedido)

    Public Function Consultar(obj As Pedido) As List(Of Pedido) Implements iPedido(Of Pedido).Consultar
        Dim oReader As MySqlClient.MySqlDataReader
        Dim ltsParams As New List(Of String)
        Dim oLista As List(Of Pedido)
        Dim cmd As New StringBuilder

        ' The list keeps the positional order 0 to 3 that the format string below indexes into.
        ltsParams.Add(obj.data)
        ltsParams.Add(obj.cliente.cod)
        ltsParams.Add(obj.tipo)
        ltsParams.Add(Escapar(obj.status))

        cmd.Append("SELECT * FROM Pedidos t1 ")
        cmd.Append("LEFT JOIN Clientes t2 ON t1.cod_cliente  = t2.cod_cliente ")
        ' Only placeholder {3} is used, so the status is matched as a substring: a status of 2
        ' gives like '%2%', which also matches 12 or 20.
        cmd.AppendFormat("where t1.status  like '%{3}%'", ltsParams.ToArray)

        Dim ado As New AcessoDados

        oReader = ado.ExecuteAndGetReader(cmd.ToString)
        oLista = New List(Of Pedido)

        With oReader
            Dim oDto As Pedido
            While oReader.Read
                ' A fresh Pedido is created for each row, and each NULL column falls back to 0, an
                ' empty string or 1 depending on the field.
                oDto = New Pedido()
                oDto.cod = IIf(IsDBNull(oReader("cod_pedido")), 0, oReader("cod_pedido"))
                oDto.loja = IIf(IsDBNull(oReader("Loja")), 0, oReader("Loja"))
                oDto.data = IIf(IsDBNull(oReader("data")), "", oReader("data"))
                oDto.tipo = IIf(IsDBNull(oReader("tipo")), 1, oReader("tipo"))
                oDto.total = IIf(IsDBNull(oReader("total")), 0, oReader("total"))
                oDto.obs = IIf(IsDBNull(oReader("obs")), "", oReader("obs"))
                oDto.status = IIf(IsDBNull(oReader("status")), 1, oReader("status"))
                ' Setting funcionario.cod and cliente.apelido requires a new Pedido to already
                ' hold non-null funcionario and cliente objects; otherwise a
                ' NullReferenceException is raised.
                oDto.funcionario.cod = IIf(IsDBNull(oReader("cod_funcionario")), 0, oReader("cod_funcionario"))
                oDto.cliente.apelido = IIf(IsDBNull(oReader("apelido")), 0, oReader("apelido"))
                oLista.Add(oDto)
            End While
            oReader.Close()
        End With

        Return oLista

    End Function

    Public Function ExcluiPedido(cod As Integer) As Boolean Implements iPedido(Of Pedido).ExcluiPedido

        Dim ado As New AcessoDados

        ' All four DELETE statements are sent as one semicolon-separated batch. Carrinho is
        ' matched on cod_venda, using the same number as the order code.
        Dim str As String = "DELETE from Movimentacao WHERE cod_pedido = " & cod & "; DELETE from Vendas WHERE cod_pedido= " & cod & "; DELETE from Pedidos WHERE cod_pedido= " & cod & "; DELETE from Carrinho WHERE cod_venda= " & cod

        ado.ExecuteQuery(str)

        ' True is returned whenever ExecuteQuery returns without throwing; affected row counts are
        ' not checked.
        Return True
    End Function
    Public Function GetUltimoCodigo(loja As Integer) As Integer Implements iPedido(Of Pedido).GetUltimoCodigo
        Dim retorno As Integer
        Dim oReader As MySqlClient.MySqlDataReader
        Dim ado As New AcessoDados
        Dim str As String = ""

        ' Sorting descending with LIMIT 1 returns the largest code for the store. For example,
        ' codes 5, 9 and 7 yield 9. If there are no rows, retorno keeps its Integer default of 0.
        str = "SELECT cod_pedido FROM Pedidos WHERE loja = " & loja & " ORDER BY cod_pedido DESC LIMIT 1"

        oReader = ado.ExecuteAndGetReader(str)

        With oReader
            While oReader.Read
                retorno = IIf(IsDBNull(oReader("cod_pedido")), 0, oReader("cod_pedido"))
            End While
            oReader.Close()
        End With

        Return retorno
    End Function
    Public Function Salvar(obj As Pedido) As Boolean Implements iPedido(Of Pedido).Salvar
        Dim ltsParams As New List(Of String)
        Dim ado As AcessoDados
        Dim cmd As New StringBuilder

        ltsParams.Add(Escapar(obj.loja))
        ' yyyy-MM-dd is the literal form MySQL accepts for DATE values, regardless of the
        ' machine's culture.
        ltsParams.Add(obj.data.ToString("yyyy-MM-dd"))
        ltsParams.Add(Escapar(obj.tipo))
        ltsParams.Add(Escapar(obj.cliente.cod))
        ' A decimal comma from a culture-formatted total is turned into a dot, so "12,50" is
        ' stored as 12.50.
        ltsParams.Add(Escapar(Replace(obj.total, ",", ".")))
        ' The If operator replaces Nothing with an empty string before escaping.
        ltsParams.Add(MySqlClient.MySqlHelper.EscapeString(If(obj.obs, "")))
        ltsParams.Add(Escapar(obj.status))
        ltsParams.Add(Escapar(obj.funcionario.cod))

        ado = New AcessoDados

        ' Insert and update both read the same eight positional values, indexes 0 to 7, from
        ' ltsParams.
        If obj.acao = FlagAcao.Insert Then
            cmd.Append("INSERT INTO Pedidos ")
            cmd.Append("(loja,data,tipo,cod_cliente,total,obs,status,cod_funcionario) ")
            cmd.AppendFormat("VALUES ('{0}', '{1}', '{2}', '{3}', '{4}', '{5}', '{6}', '{7}')", ltsParams.ToArray)

        ElseIf obj.acao = FlagAcao.Update Then
            cmd.Append("UPDATE Pedidos SET ")
            cmd.AppendFormat("loja = '{0}',data = '{1}' ,tipo = '{2}',cod_cliente = '{3}', ", ltsParams.ToArray)
            cmd.AppendFormat("total = '{4}' ,obs = '{5}' ,status = '{6}',cod_funcionario = '{7}' ", ltsParams.ToArray)
            ' The key is concatenated here rather than passed as a format argument; the update
            ' targets a single row by cod_pedido.
            cmd.AppendFormat("where cod_pedido = " & obj.cod)

        ElseIf obj.acao = FlagAcao.Delete Then
            ' This branch removes only the Pedidos row, while ExcluiPedido also deletes the
            ' related Movimentacao, Vendas and Carrinho rows.
            cmd.Append("DELETE from Pedidos WHERE cod_pedido = " & obj.cod & "")

        End If

        ado.ExecuteQuery(cmd.ToString)

        Return True
    End Function

    Public Function Selecionar(cod As Integer) As Pedido Implements iPedido(Of Pedido).Selecionar
        Dim oReader As MySqlClient.MySqlDataReader
        Dim cmd As New StringBuilder

        ' The joined tables each have a status column, so aliases keep the contact and address
        ' statuses apart from the order's own status.
        cmd.Append("SELECT *, t4.status AS status_contato, t3.status AS status_endereco FROM Pedidos t1 ")
        cmd.Append("LEFT JOIN Clientes t2 ON t1.cod_cliente  = t2.cod_cliente ")
        cmd.Append("LEFT JOIN Enderecos t3 ON t2.cod_cliente  = t3.cod_cliente ")
        cmd.Append("LEFT JOIN Contatos t4 ON t2.cod_cliente  = t4.cod_cliente ")
        cmd.AppendFormat("where t1.cod_pedido = {0} ", cod)

        Dim ado As New AcessoDados

        oReader = ado.ExecuteAndGetReader(cmd.ToString)
        ' A single object is filled for every row. A client with several addresses or contacts
        ' produces several rows, and the last row's values remain. If no row is found, a new
        ' Pedido with its constructor defaults is returned.
        Dim oDto As New Pedido
        With oReader
            While .Read

                oDto.cod = IIf(IsDBNull(oReader("cod_pedido")), 0, oReader("cod_pedido"))
                oDto.loja = IIf(IsDBNull(oReader("Loja")), 0, oReader("Loja"))
                oDto.data = IIf(IsDBNull(oReader("data")), "", oReader("data"))
                oDto.tipo = IIf(IsDBNull(oReader("tipo")), 1, oReader("tipo"))

                oDto.cliente.cod = IIf(IsDBNull(oReader("cod_cliente")), 0, oReader("cod_cliente"))
                oDto.cliente.apelido = IIf(IsDBNull(oReader("apelido")), 0, oReader("apelido"))
                oDto.cliente.documento = IIf(IsDBNull(oReader("documento")), 0, oReader("documento"))


                oDto.total = IIf(IsDBNull(oReader("total")), 0, oReader("total"))
                oDto.obs = IIf(IsDBNull(oReader("obs")), "", oReader("obs"))
                oDto.status = IIf(IsDBNull(oReader("status")), 1, oReader("status"))
                oDto.funcionario.cod = IIf(IsDBNull(oReader("cod_funcionario")), 0, oReader("cod_funcionario"))

                oDto.cliente.contato.cod = IIf(IsDBNull(oReader("cod_contato")), 0, oReader("cod_contato"))
                ' The contact and the address both take their loja from the same column name,
                ' loja, that filled oDto.loja.
                oDto.cliente.contato.loja = IIf(IsDBNull(oReader("loja")), "", oReader("loja"))
                oDto.cliente.contato.representante = IIf(IsDBNull(oReader("Representante")), "", oReader("Representante"))
                oDto.cliente.contato.email = IIf(IsDBNull(oReader("Email")), "", oReader("Email"))
                oDto.cliente.contato.telefone = IIf(IsDBNull(oReader("Telefone")), "", oReader("Telefone"))
                oDto.cliente.contato.celular = IIf(IsDBNull(oReader("Celular")), "", oReader("Celular"))
                oDto.cliente.contato.fax = IIf(IsDBNull(oReader("Fax")), "", oReader("Fax"))
                oDto.cliente.contato.status = IIf(IsDBNull(oReader("status_contato")), 1, oReader("status_contato"))

                oDto.cliente.endereco.cod = IIf(IsDBNull(oReader("cod_endereco")), 0, oReader("cod_endereco"))
                oDto.cliente.endereco.loja = IIf(IsDBNull(oReader("loja")), "", oReader("loja"))
                oDto.cliente.endereco.cep = IIf(IsDBNull(oReader("Cep")), 0, oReader("Cep"))
                oDto.cliente.endereco.tipo = IIf(IsDBNull(oReader("end_tipo")), "", oReader("end_tipo"))
                oDto.cliente.endereco.logradouro = IIf(IsDBNull(oReader("Logradouro")), "", oReader("Logradouro"))
                oDto.cliente.endereco.numero = IIf(IsDBNull(oReader("Numero")), 0, oReader("Numero"))
                oDto.cliente.endereco.complemento = IIf(IsDBNull(oReader("Complemento")), "", oReader("Complemento"))
                oDto.cliente.endereco.cidade = IIf(IsDBNull(oReader("Cidade")), "", oReader("Cidade"))
                oDto.cliente.endereco.bairro = IIf(IsDBNull(oReader("Bairro")), "", oReader("Bairro"))
                oDto.cliente.endereco.uf = IIf(IsDBNull(oReader("UF")), "", oReader("UF"))
                oDto.cliente.endereco.status = IIf(IsDBNull(oReader("status_endereco")), 1, oReader("status_endereco"))

            End While
            oReader.Close()
        End With

        Return oDto
    End Function

    ''' <summary>
    ''' CStr turns numbers into text using the current culture, and If replaces Nothing with "".
    ''' EscapeString then escapes quotes and backslashes so the value can sit inside the
    ''' single-quoted SQL literals built above.
    ''' </summary>
    Private Shared Function Escapar(valor As Object) As String
        Return MySqlClient.MySqlHelper.EscapeString(If(CStr(valor), ""))
    End Function

End Class
