''' <summary>
''' Checks TamanhoBLL, FormaBLL, OperadorBLL and ProdutoBLL against the live database, truncating
''' the tables each test uses so that codes start at 1. Most tests save rows with acao 1, then
''' change them with acao 2 and remove or deactivate them with acao 3. The tests then read the rows
''' back through Consultar or Selecionar. NovoProduto supplies a product with every column set, so a
''' round trip can be compared field by field.
''' </summary>
Public Class CatalogoTestes

    <Fact>
    Sub TamanhoSalvarInsereRenomeiaEExclui()
        Limpar("Tamanhos")
        Dim bll As New TamanhoBLL
        bll.Salvar(New Tamanho With {.nome = "P", .acao = 1})
        bll.Salvar(New Tamanho With {.nome = "M", .acao = 1})
        ' A rename needs cod, nome and acao 2; the following acao 3 deletes cod 2 outright, so
        ' only "1 PP" remains.
        bll.Salvar(New Tamanho With {.cod = 1, .nome = "PP", .acao = 2})
        bll.Salvar(New Tamanho With {.cod = 2, .acao = 3})
        Assert.Equal({"1 PP"}, bll.Consultar("").Select(Function(t) t.cod & " " & t.nome))
    End Sub

    <Fact>
    Sub TamanhoConsultarPorParteDoNome()
        Limpar("Tamanhos")
        Dim bll As New TamanhoBLL
        For Each nome In {"Pequeno", "Medio", "Grande"}
            bll.Salvar(New Tamanho With {.nome = nome, .acao = 1})
        Next
        ' "d" is in Medio and Grande but not in Pequeno; the expected order matches the order of
        ' insertion.
        Assert.Equal({"Medio", "Grande"}, bll.Consultar("d").Select(Function(t) t.nome))
    End Sub

    <Fact>
    Sub FormaSalvarInsereAlteraEDesativa()
        Limpar("Formas")
        Dim bll As New FormaBLL
        bll.Salvar(New Forma With {.nome = "Dinheiro", .taxa = "0", .status = 1, .acao = 1})
        bll.Salvar(New Forma With {.nome = "Cartao", .taxa = "2.5", .status = 1, .acao = 1})
        Assert.True(bll.Salvar(New Forma With {.cod = 2, .nome = "Credito", .taxa = "3.1", .status = 1, .acao = 2}))
        ' For Formas, acao 3 keeps the row and stores the given status 0, so Dinheiro is still
        ' listed with its taxa "0" intact.
        Assert.True(bll.Salvar(New Forma With {.cod = 1, .status = 0, .acao = 3}))
        ' An empty Forma as the filter lists every row, and taxa comes back as the text it was
        ' saved with, for example "3.1".
        Assert.Equal({"Dinheiro 0 0", "Credito 3.1 1"}, bll.Consultar(New Forma).Select(Function(f) $"{f.nome} {f.taxa} {f.status}"))
    End Sub

    <Fact>
    Sub FormaConsultarPorParteDoNomeUmObjetoPorLinha()
        Limpar("Formas")
        Dim bll As New FormaBLL
        For Each nome In {"Cheque", "Pix", "Credito"}
            bll.Salvar(New Forma With {.nome = nome, .status = 1, .acao = 1})
        Next
        ' A row with no status reads as status 1.
        Call New AcessoDados().ExecuteQuery("INSERT INTO Formas (nome) VALUES ('Cartao')")
        ' Cheque, Credito and Cartao have only a capital C, so matching "c" depends on a
        ' case-insensitive comparison; Pix is left out, and each row yields one object.
        Assert.Equal({"Cheque 1", "Credito 1", "Cartao 1"}, bll.Consultar(New Forma With {.nome = "c"}).Select(Function(f) $"{f.nome} {f.status}"))
    End Sub

    <Fact>
    Sub OperadorSalvarInsereAlteraEExclui()
        Limpar("Operadores")
        Dim bll As New OperadorBLL
        bll.Salvar(New Operador With {.login = "ana", .senha = "1", .status = 1, .acao = 1})
        bll.Salvar(New Operador With {.login = "rui", .senha = "2", .status = 1, .acao = 1})
        ' acao 2 rewrites senha and lembrete of cod 1 while login stays "ana".
        bll.Salvar(New Operador With {.cod = 1, .login = "ana", .senha = "9", .lembrete = "nove", .status = 1, .acao = 2})
        ' acao 3 with only cod removes rui, leaving the single row asserted below.
        bll.Salvar(New Operador With {.cod = 2, .acao = 3})
        Assert.Equal({"1 ana 9 nove"}, bll.Consultar("").Select(Function(o) $"{o.cod} {o.login} {o.senha} {o.lembrete}"))
    End Sub

    <Fact>
    Sub OperadorValidaSenhaDaOOperadorOuUmVazio()
        Limpar("Operadores")
        Dim bll As New OperadorBLL
        bll.Salvar(New Operador With {.login = "ana", .senha = "1", .status = 1, .acao = 1})
        bll.Salvar(New Operador With {.login = "rui", .senha = "2", .status = 1, .acao = 1})
        ' A matching login and senha return the stored operator, here rui with cod 2.
        Assert.Equal(("rui", 2), (bll.ValidaSenha("rui", "2").login, bll.ValidaSenha("rui", "2").cod))
        ' A wrong password still returns an Operador, not Nothing, because reading .cod on Nothing
        ' would throw; its cod is 0.
        Assert.Equal(0, bll.ValidaSenha("rui", "1").cod)
    End Sub

    <Fact>
    Sub OperadorConsultarListaTodos()
        Limpar("Operadores")
        Dim bll As New OperadorBLL
        bll.Salvar(New Operador With {.login = "ana", .senha = "1", .status = 1, .acao = 1})
        bll.Salvar(New Operador With {.login = "rui", .senha = "2", .status = 1, .acao = 1})
        ' The "ana" argument does not narrow the result: both operators are expected.
        Assert.Equal({"ana", "rui"}, bll.Consultar("ana").Select(Function(o) o.login))
    End Sub

    ''' <summary>
    ''' The cor argument sets both cor.cod and tamanho.cod, so one value links a product to a colour
    ''' and a size with the same code.
    ''' </summary>
    Private Shared Function NovoProduto(ref As String, barras As String, produto As String, cor As Integer) As Produto
        Dim p As New Produto With {.ref = ref, .barras = barras, .produto = produto, .modelo = produto & "-M", .unidade = "UN",
                                   .est_minimo = 1, .est_atual = 10, .est_fisico = 9, .tecido = 1, .ferragem = 2,
                                   .dt_cadastro = #2026-01-02#, .dt_atualizacao = #2026-03-04#, .custo = 5.5, .desconto = 0.5,
                                   .ipi = 1, .icms = 2, .substri = 3, .lucro = 4, .venda = 12.75, .status = 1, .entrega = "7", .acao = 1}
        p.cor.cod = cor
        p.tamanho.cod = cor
        p.complemento.cod = 3
        p.fornecedor.cod = 4
        Return p
    End Function

    <Fact>
    Sub ProdutoSalvarGeraRefEBarrasVaziosAlteraEDesativa()
        Limpar("Produtos")
        Dim bll As New ProdutoBLL
        bll.Salvar(NovoProduto("R1", "B1", "Camisa", 1))
        ' An empty ref and a Nothing barras are both expected to be filled by Salvar, with the
        ' same generated value, as the assertion below shows.
        bll.Salvar(NovoProduto("", Nothing, "Calca", 1))
        ' Selecionar loads every column, so the acao 2 save below rewrites the row with only venda
        ' and acao changed.
        Dim calca = bll.Selecionar(2)
        calca.venda = 99.9
        calca.acao = 2
        Assert.True(bll.Salvar(calca))
        ' acao 3 writes only the status: Camisa keeps R1, B1 and 12.75, and only its status drops
        ' to 0.
        Assert.True(bll.Salvar(New Produto With {.cod = 1, .acao = 3}))
        Assert.Equal({"R1 B1 Camisa 12.75 0", "2015000000002 2015000000002 Calca 99.9 1"},
                     {bll.Selecionar(1), bll.Selecionar(2)}.Select(Function(p) $"{p.ref} {p.barras} {p.produto} {p.venda} {p.status}"))
    End Sub

    <Fact>
    Sub ProdutoConsultarComCorETamanho()
        ' Cores and Tamanhos are emptied too, so Azul and G both get cod 1, matching the cor
        ' argument 1 of Camisa and Camiseta.
        Limpar("Produtos", "Cores", "Tamanhos")
        Call New CorBLL().Salvar(New Cor With {.nome = "Azul", .acao = 1})
        Call New TamanhoBLL().Salvar(New Tamanho With {.nome = "G", .acao = 1})
        Dim bll As New ProdutoBLL
        bll.Salvar(NovoProduto("R1", "B1", "Camisa", 1))
        ' With cor 0 no colour or size row matches, yet Calca is still listed, and the two blank
        ' names in the expected string come from that.
        bll.Salvar(NovoProduto("R2", "B2", "Calca", 0))
        ' Its barras C3 does not contain "B", so the first query leaves Camiseta out.
        bll.Salvar(NovoProduto("R3", "C3", "Camiseta", 1))
        Assert.Equal({"1 Camisa Azul G 10 12.75", "2 Calca   10 12.75"},
                     bll.Consultar(New Produto With {.barras = "B", .status = 1}).Select(Function(p) $"{p.cod} {p.produto} {p.cor.nome} {p.tamanho.nome} {p.est_atual} {p.venda}"))
        ' "Cami" matches Camisa and Camiseta, but "eta-" appears only in Camiseta-M, so the
        ' filters are combined with AND.
        Assert.Equal({"Camiseta"}, bll.Consultar(New Produto With {.produto = "Cami", .modelo = "eta-", .status = 1}).Select(Function(p) p.produto))
    End Sub

    <Fact>
    Sub ProdutoSelecionarTodasAsColunas()
        Limpar("Produtos")
        Dim bll As New ProdutoBLL
        bll.Salvar(NovoProduto("R1", "B1", "Camisa", 5))
        Dim p = bll.Selecionar(1)
        ' The expected string follows the column order of Selecionar: cor 5, tamanho 5 and
        ' complemento 3 appear between the stock levels and tecido, and fornecedor 4 appears after
        ' venda.
        Assert.Equal("1 R1 B1 Camisa Camisa-M UN 1 10 9 5 5 3 1 2 2026-01-02 2026-03-04 5.5 0.5 1 2 3 4 12.75 4 1 7",
                     $"{p.cod} {p.ref} {p.barras} {p.produto} {p.modelo} {p.unidade} {p.est_minimo} {p.est_atual} {p.est_fisico} " &
                     $"{p.cor.cod} {p.tamanho.cod} {p.complemento.cod} {p.tecido} {p.ferragem} {p.dt_cadastro:yyyy-MM-dd} {p.dt_atualizacao:yyyy-MM-dd} " &
                     $"{p.custo} {p.desconto} {p.ipi} {p.icms} {p.substri} {p.lucro} {p.venda} {p.fornecedor.cod} {p.status} {p.entrega}")
    End Sub

    <Fact>
    Sub ProdutoGetUltimoCodigo()
        Limpar("Produtos")
        Dim bll As New ProdutoBLL
        ' An empty table gives 0, not an error.
        Assert.Equal(0, bll.GetUltimoCodigo())
        bll.Salvar(NovoProduto("R1", "B1", "Camisa", 1))
        bll.Salvar(NovoProduto("R2", "B2", "Calca", 1))
        Assert.Equal(2, bll.GetUltimoCodigo())
    End Sub

    <Fact>
    Sub ProdutoAbateEstoqueSoDoProduto()
        Limpar("Produtos")
        Dim bll As New ProdutoBLL
        bll.Salvar(NovoProduto("R1", "B1", "Camisa", 1))
        bll.Salvar(NovoProduto("R2", "B2", "Calca", 1))
        ' The code is passed as text; product 2 drops from 10 to 10 − 2.5 = 7.5, and product 1
        ' stays at 10.
        Assert.True(bll.AbateEstoque("2", 2.5))
        Assert.Equal({10, 7.5}, {bll.Selecionar(1).est_atual, bll.Selecionar(2).est_atual})
    End Sub

End Class
