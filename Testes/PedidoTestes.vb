''' <summary>
''' Integration tests for PedidoBLL, MovimentacaoBLL and VendasBLL, run against the MySQL tables
''' they name, with ClienteBLL, CarrinhoBLL and others used to seed related rows. Three factories
''' build fully filled Pedido, Movimentacao and Venda objects with fixed values, so each assertion
''' can compare whole rows as one space-joined string. Each test first calls Limpar with the tables
''' it touches and then expects generated codes to start at 1, so the order of the Salvar calls
''' fixes which code each row gets. Rows are linked by those codes: a movement's venda.cod and a
''' payment's referencia hold the order number.
''' </summary>
Public Class PedidoTestes

    ''' <summary>
    ''' Every order from this factory has tipo 2, total 50.5, obs "entregar" and funcionario 7, so
    ''' only loja, cliente and status differ between rows; acao 1 makes Salvar insert it.
    ''' </summary>
    Private Shared Function NovoPedido(loja As Integer, cliente As Integer, status As Integer) As Pedido
        Dim p As New Pedido With {.loja = loja, .data = #2026-12-16#, .tipo = 2, .total = 50.5, .obs = "entregar", .status = status, .acao = 1}
        p.cliente.cod = cliente
        p.funcionario.cod = 7
        Return p
    End Function

    ''' <summary>
    ''' Builds an item line with qtd 2 and total 19; the pedido argument goes into venda.cod, which
    ''' the tests read back as the order the line belongs to.
    ''' </summary>
    Private Shared Function NovaMovimentacao(pedido As Integer, item As Integer, produto As Integer) As Movimentacao
        Dim m As New Movimentacao With {.loja = 1, .data = "2026-12-16", .hora = "10:30", .item = item, .desconto = 1, .qtd = 2, .total = 19, .caixa = 3, .acao = 1}
        m.produto.cod = produto
        m.produto.modelo = "Camisa"
        m.produto.venda = 10
        m.funcionario.cod = 7
        m.venda.cod = pedido
        Return m
    End Function

    ''' <summary>
    ''' Builds a payment whose referencia is the order number and whose forma.cod picks the payment
    ''' form; pago 50 and troco 0.5 are fixed.
    ''' </summary>
    Private Shared Function NovaVenda(pedido As Integer, forma As Integer) As Venda
        Dim v As New Venda With {.loja = 1, .data = "2026-12-16", .hora = "11:00", .pago = 50, .desconto = 2, .caixa = 3, .referencia = pedido, .troco = 0.5, .acao = 1}
        v.forma.cod = forma
        Return v
    End Function

    <Fact>
    Sub PedidoSalvarInsereAlteraEExclui()
        Limpar("Pedidos")
        Dim bll As New PedidoBLL
        bll.Salvar(NovoPedido(1, 1, 1))
        bll.Salvar(NovoPedido(1, 2, 1))
        ' Order 1 is read back and changed; acao 2 makes the next Salvar an update of that row.
        Dim p = bll.Selecionar(1)
        p.total = 80.25
        p.acao = 2
        Assert.True(bll.Salvar(p))
        ' A delete needs only cod and acao 3, so order 2 goes and one row is left.
        Assert.True(bll.Salvar(New Pedido With {.cod = 2, .acao = 3}))
        ' Expected: count 1, then order 1's columns with the new total 80.25 and the factory's
        ' other values unchanged.
        Assert.Equal("1 1 2026-12-16 2 1 80.25 entregar 1 7", CStr(Valor("SELECT CONCAT_WS(' ', COUNT(*), loja, data, tipo, cod_cliente, total, obs, status, cod_funcionario) FROM Pedidos")))
    End Sub

    <Fact>
    Sub PedidoConsultarPorStatusComApelido()
        Limpar("Pedidos", "Clientes")
        Call New ClienteBLL().Salvar(New Cliente With {.loja = 1, .apelido = "aninha", .status = 1, .acao = 1})
        Dim bll As New PedidoBLL
        bll.Salvar(NovoPedido(1, 1, 1))
        bll.Salvar(NovoPedido(1, 1, 2))
        bll.Salvar(NovoPedido(2, 9, 1))
        ' This filter's loja 5 and cliente 9 match no order, yet orders 1 and 3 come back, so only
        ' status 1 selects here; order 2 has status 2 and is left out.
        Dim filtro = NovoPedido(5, 9, 1)
        ' Order 3's cliente 9 has no Clientes row, and its apelido is expected as "0".
        Assert.Equal({"1 1 aninha", "3 2 0"}, bll.Consultar(filtro).Select(Function(x) $"{x.cod} {x.loja} {x.cliente.apelido}"))
    End Sub

    <Fact>
    Sub PedidoSelecionarTrazClienteContatoEEndereco()
        Limpar("Pedidos", "Clientes", "Contatos", "Enderecos")
        Call New ClienteBLL().Salvar(New Cliente With {.loja = 1, .apelido = "aninha", .documento = "111", .status = 1, .acao = 1})
        Call New ContatoBLL().Salvar(New Contato With {.loja = 1, .telefone = "3333", .codCliente = 1, .status = 0, .acao = 1})
        Call New EnderecoBLL().Salvar(New Endereco With {.loja = 1, .uf = "PE", .codCliente = 1, .status = 2, .acao = 1})
        Dim bll As New PedidoBLL
        bll.Salvar(NovoPedido(1, 1, 1))
        Dim p = bll.Selecionar(1)
        ' The contact with status 0 and the address with status 2 still come back attached to the
        ' client.
        Assert.Equal("1 2026-12-16 50.5 1 1 aninha 111 3333 0 PE 2", $"{p.cod} {p.data:yyyy-MM-dd} {p.total} {p.status} {p.cliente.cod} {p.cliente.apelido} {p.cliente.documento} " &
                     $"{p.cliente.contato.telefone} {p.cliente.contato.status} {p.cliente.endereco.uf} {p.cliente.endereco.status}")
        ' An unknown code gives an object with cod 0 rather than Nothing.
        Assert.Equal(0, bll.Selecionar(99).cod)
    End Sub

    <Fact>
    Sub PedidoGetUltimoCodigoPorLoja()
        Limpar("Pedidos")
        Dim bll As New PedidoBLL
        bll.Salvar(NovoPedido(1, 1, 1))
        bll.Salvar(NovoPedido(2, 1, 1))
        bll.Salvar(NovoPedido(1, 1, 1))
        ' Loja 1 holds orders 1 and 3, so its last code is 3; loja 2 holds only order 2; loja 9
        ' has none and gives 0.
        Assert.Equal({3, 2, 0}, {bll.GetUltimoCodigo(1), bll.GetUltimoCodigo(2), bll.GetUltimoCodigo(9)})
    End Sub

    <Fact>
    Sub ExcluiPedidoLevaItensPagamentosECarrinhoDoPedido()
        Limpar("Pedidos", "Movimentacao", "Vendas", "Carrinho")
        Dim bll As New PedidoBLL
        bll.Salvar(NovoPedido(1, 1, 1))
        bll.Salvar(NovoPedido(1, 1, 1))
        For pedido = 1 To 2
            Call New MovimentacaoBLL().Salvar(NovaMovimentacao(pedido, 1, 5))
            Call New VendasBLL().Salvar(NovaVenda(pedido, 1))
            ' Each cart row points at its order through venda.cod, which the check below reads as
            ' cod_venda.
            Call New CarrinhoBLL().Salvar(New Carrinho With {.caixa = pedido, .venda = New Venda With {.cod = pedido}, .acao = 1})
        Next
        Assert.True(bll.ExcluiPedido(1))
        ' After order 1 is deleted, each of the four tables lists only order 2.
        Assert.Equal("2 2 2 2", CStr(Valor("SELECT CONCAT_WS(' ', (SELECT GROUP_CONCAT(cod_pedido) FROM Pedidos), (SELECT GROUP_CONCAT(cod_pedido) FROM Movimentacao), " &
                                           "(SELECT GROUP_CONCAT(cod_pedido) FROM Vendas), (SELECT GROUP_CONCAT(cod_venda) FROM Carrinho))")))
    End Sub

    <Fact>
    Sub MovimentacaoSalvarInsereAlteraEExclui()
        Limpar("Movimentacao")
        Dim bll As New MovimentacaoBLL
        bll.Salvar(NovaMovimentacao(1, 1, 5))
        bll.Salvar(NovaMovimentacao(1, 2, 0))
        bll.Salvar(NovaMovimentacao(1, 3, 6))
        ' A fresh object with cod 1 rewrites row 1 as a whole: product 0 and qtd 4.
        Dim m = NovaMovimentacao(1, 1, 0)
        m.cod = 1
        m.qtd = 4
        m.acao = 2
        Assert.True(bll.Salvar(m))
        Assert.True(bll.Salvar(New Movimentacao With {.cod = 3, .acao = 3}))
        ' Row 3 is deleted, so order 1 keeps items 1 and 2, both now with product 0.
        Assert.Equal({"1 0 4", "2 0 2"}, bll.GetMovimentacaoPorReferencia(1).Select(Function(x) $"{x.item} {x.produto.cod} {x.qtd}"))
        ' A product code of 0 is written as NULL, on insert and on update.
        Assert.Equal(2, CInt(Valor("SELECT COUNT(*) FROM Movimentacao WHERE cod_produto IS NULL")))
    End Sub

    <Fact>
    Sub MovimentacaoGetPorReferenciaSoDoPedido()
        Limpar("Movimentacao")
        Dim bll As New MovimentacaoBLL
        bll.Salvar(NovaMovimentacao(1, 1, 5))
        bll.Salvar(NovaMovimentacao(2, 1, 6))
        Dim m = bll.GetMovimentacaoPorReferencia(2).Single()
        ' Order 2's only row is row 2, with every factory field read back, product name and price
        ' included.
        Assert.Equal("2 2026-12-16 10:30 1 6 Camisa 10 1 2 19 7 2 3", $"{m.cod} {m.data} {m.hora} {m.item} {m.produto.cod} {m.produto.modelo} {m.produto.venda} {m.desconto} {m.qtd} {m.total} {m.funcionario.cod} {m.venda.cod} {m.caixa}")
    End Sub

    <Fact>
    Sub MovimentacaoLimparSoDoPedido()
        Limpar("Movimentacao")
        Dim bll As New MovimentacaoBLL
        bll.Salvar(NovaMovimentacao(1, 1, 5))
        bll.Salvar(NovaMovimentacao(2, 1, 6))
        ' Limpar here takes an order number; order 2's row must survive.
        Assert.True(bll.Limpar(1))
        Assert.Equal({0, 1}, {bll.GetMovimentacaoPorReferencia(1).Count, bll.GetMovimentacaoPorReferencia(2).Count})
    End Sub

    <Fact>
    Sub VendasSalvarInsereAlteraEApagaOCarrinhoDaVenda()
        Limpar("Vendas", "Carrinho")
        Dim bll As New VendasBLL
        bll.Salvar(NovaVenda(1, 1))
        Dim v = NovaVenda(1, 2)
        v.cod = 1
        v.loja = 9
        v.pago = 60
        v.acao = 2
        Assert.True(bll.Salvar(v))
        Call New CarrinhoBLL().Salvar(New Carrinho With {.venda = New Venda With {.cod = 1}, .acao = 1})
        Call New CarrinhoBLL().Salvar(New Carrinho With {.venda = New Venda With {.cod = 2}, .acao = 1})
        Assert.True(bll.Salvar(New Venda With {.cod = 1, .acao = 3}))
        ' Loja stays 1 although the update set 9, while pago 60 and forma 2 were written; deleting
        ' venda 1 also removed the cart row with cod_venda 1, leaving only 2.
        Assert.Equal("1 60 2 2", CStr(Valor("SELECT CONCAT_WS(' ', loja, pago, cod_forma, (SELECT GROUP_CONCAT(cod_venda) FROM Carrinho)) FROM Vendas")))
    End Sub

    <Fact>
    Sub VendasGetPorReferenciaComAForma()
        Limpar("Vendas", "Formas")
        ' Form 1 is named Pix; form 5 is never created.
        Call New FormaBLL().Salvar(New Forma With {.nome = "Pix", .status = 1, .acao = 1})
        Dim bll As New VendasBLL
        bll.Salvar(NovaVenda(1, 1))
        bll.Salvar(NovaVenda(1, 5))
        bll.Salvar(NovaVenda(2, 1))
        ' Order 1's payments come back in code order; the one with form 5 has no Formas row, so
        ' its name is expected as "0", and payment 3, for order 2, is left out.
        Assert.Equal({"1 2026-12-16 11:00 1 Pix 50 2 3 1 0.5", "2 2026-12-16 11:00 5 0 50 2 3 1 0.5"},
                     bll.GetVendaPorReferencia(1).Select(Function(x) $"{x.cod} {x.data} {x.hora} {x.forma.cod} {x.forma.nome} {x.pago} {x.desconto} {x.caixa} {x.referencia} {x.troco}"))
    End Sub

End Class
