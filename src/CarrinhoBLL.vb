''' <summary>
''' The cart: the rows a register (caixa) rings up before they become Movimentacao rows. Its
''' columns are Movimentacao's, with cod_venda in place of cod_pedido.
''' </summary>
Public Class CarrinhoBLL
    Implements iCarrinho(Of DTO.Carrinho)

    ''' <summary>
    ''' acao 1 inserts, 2 updates every column and 3 deletes the row. Any other acao runs no SQL.
    ''' </summary>
    Public Function Salvar(obj As Carrinho) As Boolean Implements iCarrinho(Of Carrinho).Salvar
        ' A new AcessoDados is made on each call; nothing is kept between calls.
        Dim acesso As New AcessoDados
        Dim sql As New StringBuilder

        If obj.acao = FlagAcao.Insert Then
            ' Insert
            sql.Append("INSERT INTO Carrinho ")
            ' The column list and the VALUES list are in the same order, one parameter per column.
            sql.Append("(loja,data,hora,item,cod_produto,nome_produto,valor_produto,desconto,qtd,total,cod_funcionario,cod_venda,caixa) ")
            sql.Append("VALUES (@loja, @data, @hora, @item, @cod_produto, @nome_produto, @valor_produto, @desconto, @qtd, @total, @cod_funcionario, @cod_venda, @caixa)")
        ElseIf obj.acao = FlagAcao.Update Then
            ' Update
            sql.Append("UPDATE Carrinho SET ")
            ' An update overwrites every column, so the caller must pass the whole row; any field
            ' left unset is written with its default.
            sql.Append("loja = @loja,data = @data,hora = @hora,item = @item,cod_produto = @cod_produto,nome_produto = @nome_produto,")
            sql.Append("valor_produto = @valor_produto,desconto = @desconto,qtd = @qtd,total = @total,cod_funcionario = @cod_funcionario,cod_venda = @cod_venda,caixa = @caixa")
            sql.Append(" where cod_carrinho = @cod")
        ElseIf obj.acao = FlagAcao.Delete Then
            ' Delete
            sql.Append("DELETE from Carrinho WHERE cod_carrinho = @cod")
        End If

        ' All fourteen parameters go with every statement; each statement uses only those it
        ' names, so a delete reads only @cod.
        acesso.ExecuteQuery(sql.ToString,
                            New MySqlParameter("@loja", obj.loja), New MySqlParameter("@data", obj.data),
                            New MySqlParameter("@hora", obj.hora), New MySqlParameter("@item", obj.item),
                            New MySqlParameter("@cod_produto", obj.produto.cod), New MySqlParameter("@nome_produto", obj.produto.modelo),
                            New MySqlParameter("@valor_produto", obj.produto.venda), New MySqlParameter("@desconto", obj.desconto),
                            New MySqlParameter("@qtd", obj.qtd), New MySqlParameter("@total", obj.total),
                            New MySqlParameter("@cod_funcionario", obj.funcionario.cod), New MySqlParameter("@cod_venda", obj.venda.cod),
                            New MySqlParameter("@caixa", obj.caixa), New MySqlParameter("@cod", obj.cod))
        ' True comes back whenever ExecuteQuery returns without throwing; the affected row count
        ' is not checked.
        Return True
    End Function

    ''' <summary>
    ''' The highest item number in the register's cart, 0 when it is empty.
    ''' </summary>
    Public Function GetItem(caixa As Integer) As Integer Implements iCarrinho(Of Carrinho).GetItem
        Dim item As Integer
        Dim acesso As New AcessoDados
        ' Descending order with LIMIT 1 returns at most one row, the highest item: items 1, 2 and
        ' 3 on a register give 3.
        Dim dr As MySqlDataReader = acesso.ExecuteAndGetReader("SELECT item FROM Carrinho WHERE caixa = @caixa ORDER BY item DESC LIMIT 1",
                                                               New MySqlParameter("@caixa", caixa))
        While dr.Read
            ' With no row the loop never runs and item keeps its initial 0.
            item = IIf(IsDBNull(dr("item")), 0, dr("item"))
        End While
        dr.Close()
        Return item
    End Function

    ''' <summary>
    ''' The sum of the register's cart totals, 0 when it is empty.
    ''' </summary>
    Public Function GetTotal(caixa As Integer) As Double Implements iCarrinho(Of Carrinho).GetTotal
        Dim total As Double
        Dim acesso As New AcessoDados
        ' SUM over no rows still yields one row holding NULL, which is why the loop always runs
        ' once and the null check turns it into 0.
        Dim dr As MySqlDataReader = acesso.ExecuteAndGetReader("SELECT SUM(total) AS total FROM Carrinho WHERE caixa = @caixa",
                                                               New MySqlParameter("@caixa", caixa))
        While dr.Read
            ' For cart totals 19 and 38 this reads 57.
            total = IIf(IsDBNull(dr("total")), 0, dr("total"))
        End While
        dr.Close()
        Return total
    End Function

    ''' <summary>
    ''' The register's cart rows, by item.
    ''' </summary>
    Public Function Consultar(caixa As Integer) As List(Of Carrinho) Implements iCarrinho(Of Carrinho).Consultar
        Dim acesso As New AcessoDados
        ' Rows come back in ascending item order, so the list follows the order items were rung
        ' up.
        Dim dr As MySqlDataReader = acesso.ExecuteAndGetReader("SELECT * FROM Carrinho WHERE caixa = @caixa ORDER BY item",
                                                               New MySqlParameter("@caixa", caixa))
        Dim l As New List(Of Carrinho)
        Dim obj As Carrinho
        While dr.Read()
            ' A new object per row keeps each list entry separate.
            obj = New Carrinho()
            ' Each NULL column becomes 0 for numbers or "" for text, so callers never see DBNull.
            obj.cod = IIf(IsDBNull(dr.Item("cod_carrinho")), 0, dr.Item("cod_carrinho"))
            obj.loja = IIf(IsDBNull(dr.Item("loja")), 0, dr.Item("loja"))
            obj.data = IIf(IsDBNull(dr.Item("data")), "", dr.Item("data"))
            obj.hora = IIf(IsDBNull(dr.Item("hora")), "", dr.Item("hora"))
            obj.item = IIf(IsDBNull(dr.Item("item")), 0, dr.Item("item"))
            obj.produto.cod = IIf(IsDBNull(dr.Item("cod_produto")), 0, dr.Item("cod_produto"))
            ' The product name and price come from the cart row's own columns, as stored when it
            ' was saved.
            obj.produto.modelo = IIf(IsDBNull(dr.Item("nome_produto")), "", dr.Item("nome_produto"))
            obj.produto.venda = IIf(IsDBNull(dr.Item("valor_produto")), 0, dr.Item("valor_produto"))
            obj.desconto = IIf(IsDBNull(dr.Item("desconto")), 0, dr.Item("desconto"))
            obj.qtd = IIf(IsDBNull(dr.Item("qtd")), 0, dr.Item("qtd"))
            obj.total = IIf(IsDBNull(dr.Item("total")), 0, dr.Item("total"))
            obj.funcionario.cod = IIf(IsDBNull(dr.Item("cod_funcionario")), 0, dr.Item("cod_funcionario"))
            ' cod_venda is read into venda.cod, the same field Salvar writes it from.
            obj.venda.cod = IIf(IsDBNull(dr.Item("cod_venda")), 0, dr.Item("cod_venda"))
            obj.caixa = IIf(IsDBNull(dr.Item("caixa")), 0, dr.Item("caixa"))
            l.Add(obj)
        End While
        dr.Close()
        Return l
    End Function

    ''' <summary>
    ''' Removes that item from that register's cart; other registers' carts are untouched.
    ''' </summary>
    Public Function CancelaCarrinho(item As Integer, caixa As Integer) As Object Implements iCarrinho(Of Carrinho).CancelaCarrinho
        Dim acesso As New AcessoDados
        ' Both conditions are needed because item numbers repeat across registers: with item 2 on
        ' registers 1 and 3, CancelaCarrinho(2, 1) deletes only the first.
        acesso.ExecuteQuery("DELETE FROM Carrinho WHERE item = @item AND caixa = @caixa",
                            New MySqlParameter("@item", item), New MySqlParameter("@caixa", caixa))
        ' True is returned as Object whenever the delete does not throw, even when no row matched.
        Return True
    End Function

End Class
