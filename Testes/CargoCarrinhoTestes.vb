''' <summary>
''' Checks CargoBLL and CarrinhoBLL against the live database, emptying each table first so that
''' generated codes start at 1 and the later cod values are predictable. The Cargo tests run the
''' acao 1, 2, 3 cycle and the search by part of the name. The cart tests build rows with NovoItem,
''' and DoisCaixas prepares two registers. Every query, total, item count and cancel is then
''' expected to touch only the caixa it is given.
''' </summary>
Public Class CargoCarrinhoTestes

    <Fact>
    Sub CargoSalvarInsereRenomeiaEExclui()
        ' TRUNCATE resets the auto-increment, so Caixa and Gerente get cod 1 and 2, which the cod
        ' = 1 and cod = 2 saves below rely on.
        Limpar("Cargos")
        Dim bll As New CargoBLL
        bll.Salvar(New Cargo With {.nome = "Caixa", .acao = 1})
        bll.Salvar(New Cargo With {.nome = "Gerente", .acao = 1})
        bll.Salvar(New Cargo With {.cod = 1, .nome = "Vendedor", .acao = 2})
        ' acao 3 needs only cod; removing Gerente leaves one row, the renamed cod 1, which is what
        ' the single-string assertion reads.
        bll.Salvar(New Cargo With {.cod = 2, .acao = 3})
        Dim tabela = bll.Consultar("")
        Assert.Equal("1 1 Vendedor", $"{tabela.Rows.Count} {tabela.Rows(0)("cod_cargo")} {tabela.Rows(0)("nome")}")
    End Sub

    <Fact>
    Sub CargoConsultarPorParteDoNome()
        Limpar("Cargos")
        Dim bll As New CargoBLL
        For Each nome In {"Caixa", "Gerente", "Estoquista"}
            bll.Salvar(New Cargo With {.nome = nome, .acao = 1})
        Next
        ' Only Gerente contains "ere"; Single throws if zero or several rows match. A Nothing
        ' filter must list all three rows.
        Assert.Equal("Gerente", CStr(bll.Consultar("ere").Rows.Cast(Of Object).Single()("nome")))
        Assert.Equal(3, bll.Consultar(Nothing).Rows.Count)
    End Sub

    ''' <summary>
    ''' Every field but caixa, item and total is fixed, so the desconto 1, qtd 2, produto 5 and
    ''' funcionario 7 values can be checked verbatim after a round trip.
    ''' </summary>
    Private Shared Function NovoItem(caixa As Integer, item As Integer, total As Double) As Carrinho
        Dim c As New Carrinho With {.loja = 1, .data = "2026-12-16", .hora = "12:00", .item = item, .desconto = 1, .qtd = 2,
                                    .total = total, .caixa = caixa, .acao = 1}
        c.produto.cod = 5
        c.produto.modelo = "Camisa"
        c.produto.venda = 10
        c.funcionario.cod = 7
        c.venda.cod = 8
        Return c
    End Function

    ' Register 1 holds items 1 and 2, register 2 item 1.
    Private Shared Function DoisCaixas() As CarrinhoBLL
        Limpar("Carrinho")
        Dim bll As New CarrinhoBLL
        bll.Salvar(NovoItem(1, 1, 20.5))
        bll.Salvar(NovoItem(1, 2, 30))
        bll.Salvar(NovoItem(2, 1, 40))
        Return bll
    End Function

    <Fact>
    Sub CarrinhoSalvarInsereAlteraERemove()
        Limpar("Carrinho")
        Dim bll As New CarrinhoBLL
        Assert.True(bll.Salvar(NovoItem(1, 1, 20)))
        bll.Salvar(NovoItem(1, 2, 30))
        Dim item = NovoItem(1, 1, 25)
        ' cod 1 is the first row inserted above, and acao 2 rewrites it with total 25 instead of
        ' 20.
        item.cod = 1
        item.acao = 2
        Assert.True(bll.Salvar(item))
        ' Deleting needs only cod and acao; row 2 goes, and the only row left in register 1 is cod
        ' 1.
        Assert.True(bll.Salvar(New Carrinho With {.cod = 2, .acao = 3}))
        Assert.Equal({"1 1 25"}, bll.Consultar(1).Select(Function(c) $"{c.cod} {c.item} {c.total}"))
    End Sub

    <Fact>
    Sub CarrinhoConsultarSoOCaixaPorItem()
        Limpar("Carrinho")
        Dim bll As New CarrinhoBLL
        ' The rows are saved out of item order, so they get cod 1 (item 2), cod 2 (register 2) and
        ' cod 3 (item 1). The expected result lists cod 3 before cod 1, which means it is ordered
        ' by item, and it leaves out register 2.
        bll.Salvar(NovoItem(1, 2, 30))
        bll.Salvar(NovoItem(2, 1, 40))
        bll.Salvar(NovoItem(1, 1, 20))
        Assert.Equal({"3 1 2026-12-16 12:00 1 5 Camisa 10 1 2 20 7 8 1", "1 1 2026-12-16 12:00 2 5 Camisa 10 1 2 30 7 8 1"},
                     bll.Consultar(1).Select(Function(c) $"{c.cod} {c.loja} {c.data} {c.hora} {c.item} {c.produto.cod} {c.produto.modelo} {c.produto.venda} {c.desconto} {c.qtd} {c.total} {c.funcionario.cod} {c.venda.cod} {c.caixa}"))
    End Sub

    <Fact>
    Sub CarrinhoGetTotalDoCaixaOuZero()
        Dim bll = DoisCaixas()
        ' Register 1 sums 20.5 + 30 = 50.5, register 2 has 40, and register 3 has no rows, which
        ' must give 0 rather than an error.
        Assert.Equal({50.5, 40, 0}, {bll.GetTotal(1), bll.GetTotal(2), bll.GetTotal(3)})
    End Sub

    <Fact>
    Sub CarrinhoGetItemDoCaixaOuZero()
        Dim bll = DoisCaixas()
        ' Register 1 holds items 1 and 2 and gives 2, register 2 gives 1, and the empty register 3
        ' gives 0.
        Assert.Equal({2, 1, 0}, {bll.GetItem(1), bll.GetItem(2), bll.GetItem(3)})
    End Sub

    <Fact>
    Sub CancelaCarrinhoSoOItemDoCaixa()
        Dim bll = DoisCaixas()
        ' CancelaCarrinho(1, 1) must remove item 1 of register 1 only: register 1 keeps item 2,
        ' and register 2 keeps its own item 1.
        Assert.Equal(True, bll.CancelaCarrinho(1, 1))
        Assert.Equal({"1: 2", "2: 1"}, {1, 2}.Select(Function(caixa) caixa & ": " & String.Join(",", bll.Consultar(caixa).Select(Function(c) c.item))))
    End Sub

End Class
