''' <summary>
''' Checks ClienteBLL together with ContatoBLL and EnderecoBLL against the live database, truncating
''' the tables first so that codes start at 1. Novo builds customers for a given loja. Selecionar is
''' expected to join in the customer's contact and address, or to return empty defaults when they
''' are absent. The Contato and Endereco tests read the raw columns with Valor to check that only
''' the owning code is stored and the others are NULL.
''' </summary>
Public Class ClienteTestes

    ''' <summary>
    ''' apelido is the lowercased nome, which the apelido filter test searches on.
    ''' </summary>
    Private Shared Function Novo(loja As Integer, nome As String, documento As String, status As Integer) As Cliente
        Return New Cliente With {.loja = loja, .tipo = "F", .documento = documento, .nome = nome, .apelido = nome.ToLower,
                                 .status = status, .nascimento = "1990-05-20", .acao = 1}
    End Function

    <Fact>
    Sub SalvarInsereAlteraEDesativa()
        ' Contatos and Enderecos are emptied too, because Selecionar also reads them.
        Limpar("Clientes", "Contatos", "Enderecos")
        Dim bll As New ClienteBLL
        bll.Salvar(Novo(1, "Ana", "111", 1))
        bll.Salvar(Novo(1, "Bruno", "222", 1))
        Dim ana = bll.Selecionar(1)
        Assert.Equal((1, 1, "F", "111", "ana", "1990-05-20", 1), (ana.cod, ana.loja, ana.tipo, ana.documento, ana.apelido, ana.nascimento, ana.status))
        ana.nome = "Ana Maria"
        ana.acao = 2
        Assert.True(bll.Salvar(ana))
        ' acao 3 stores only status 0, so the customer keeps the name Bruno.
        Assert.True(bll.Salvar(New Cliente With {.cod = 2, .loja = 1, .status = 0, .acao = 3}))
        ' Any other acao writes nothing and still returns True.
        Assert.True(bll.Salvar(New Cliente With {.cod = 1, .loja = 1, .nome = "X", .acao = 0}))
        Assert.Equal({"Ana Maria 1", "Bruno 0"}, {bll.Selecionar(1), bll.Selecionar(2)}.Select(Function(c) c.nome & " " & c.status))
    End Sub

    <Fact>
    Sub ConsultarFiltraEmTodasAsLojas()
        Limpar("Clientes")
        Dim bll As New ClienteBLL
        bll.Salvar(Novo(1, "Ana", "111", 1))
        bll.Salvar(Novo(2, "Joana", "222", 1))
        bll.Salvar(Novo(1, "Bruno", "322", 0))
        ' No loja filter is applied: Ana from store 1 and Joana from store 2 both match status 1.
        Assert.Equal({"Ana", "Joana"}, bll.Consultar(New Cliente With {.status = 1}).Select(Function(c) c.nome))
        ' "22" is in Joana's 222 and in Bruno's 322, and "an" is in Ana and Joana; only Joana
        ' meets every condition and status 1.
        Assert.Equal({"Joana"}, bll.Consultar(New Cliente With {.documento = "22", .nome = "an", .status = 1}).Select(Function(c) c.nome))
        ' Bruno is found only by filtering on status 0, since his saved status is 0.
        Assert.Equal({"Bruno"}, bll.Consultar(New Cliente With {.apelido = "bru", .status = 0}).Select(Function(c) c.nome))
    End Sub

    <Fact>
    Sub SelecionarTrazContatoEEnderecoOuOsPadroes()
        Limpar("Clientes", "Contatos", "Enderecos")
        Dim bll As New ClienteBLL
        bll.Salvar(Novo(1, "Ana", "111", 1))
        bll.Salvar(Novo(1, "Bruno", "222", 1))
        Call New ContatoBLL().Salvar(New Contato With {.loja = 1, .email = "ana@loja", .codCliente = 1, .status = 0, .acao = 1})
        Call New EnderecoBLL().Salvar(New Endereco With {.loja = 1, .cep = 50000100, .logradouro = "Rua A", .numero = 10, .tipo = "R",
                                                         .codCliente = 1, .status = 2, .acao = 1})
        Dim ana = bll.Selecionar(1)
        ' Each status comes from its own row, not from the customer's.
        Assert.Equal((1, 0, 2), (ana.status, ana.contato.status, ana.endereco.status))
        ' The contact and the address each get cod 1 in their own truncated tables and are matched
        ' through codCliente 1.
        Assert.Equal(("Ana", 1, "ana@loja", 1, 50000100, "Rua A", 10, "R"),
                     (ana.nome, ana.contato.cod, ana.contato.email, ana.endereco.cod, ana.endereco.cep, ana.endereco.logradouro, ana.endereco.numero, ana.endereco.tipo))
        Dim bruno = bll.Selecionar(2)
        ' A customer with no contact or address gets empty strings, not Nothing, and 0 for the
        ' numeric fields.
        Assert.Equal(("Bruno", 0, "", 0, 0, ""), (bruno.nome, bruno.contato.cod, bruno.contato.email, bruno.endereco.cod, bruno.endereco.cep, bruno.endereco.uf))
        ' An unknown code returns a Cliente with cod 0 rather than Nothing.
        Assert.Equal(0, bll.Selecionar(99).cod)
    End Sub

    <Fact>
    Sub GetUltimoCodigoPorLoja()
        Limpar("Clientes")
        Dim bll As New ClienteBLL
        bll.Salvar(Novo(1, "Ana", "111", 1))
        bll.Salvar(Novo(2, "Joana", "222", 1))
        bll.Salvar(Novo(1, "Bruno", "333", 1))
        ' Codes are shared across stores, so store 1 holds 1 and 3 and gives 3, store 2 gives 2,
        ' and an unused store gives 0.
        Assert.Equal({3, 2, 0}, {bll.GetUltimoCodigo(1), bll.GetUltimoCodigo(2), bll.GetUltimoCodigo(9)})
    End Sub

    <Fact>
    Sub ContatoSalvarGravaODonoEONullNosOutros()
        Limpar("Contatos")
        Dim bll As New ContatoBLL
        bll.Salvar(New Contato With {.loja = 1, .email = "a@x", .codCliente = 5, .status = 1, .acao = 1})
        bll.Salvar(New Contato With {.loja = 1, .email = "b@x", .codFornecedor = 7, .status = 1, .acao = 1})
        ' acao 2 moves contact 2 from supplier 7 to employee 3, and cod_fornecedor is expected to
        ' become NULL.
        Assert.True(bll.Salvar(New Contato With {.cod = 2, .loja = 1, .email = "c@x", .codFuncionario = 3, .status = 1, .acao = 2}))
        ' acao 3 changes only the status, so contact 1 keeps a@x and customer 5.
        Assert.True(bll.Salvar(New Contato With {.cod = 1, .loja = 1, .status = 0, .acao = 3}))
        ' Valor reads the first column of the first row; COUNT(*) returns exactly one row, so a
        ' count of 1 means the row has every value listed.
        Assert.Equal(1, CInt(Valor("SELECT COUNT(*) FROM Contatos WHERE cod_contato = 1 AND email = 'a@x' AND cod_cliente = 5 AND status = 0 AND cod_fornecedor IS NULL AND cod_funcionario IS NULL")))
        Assert.Equal(1, CInt(Valor("SELECT COUNT(*) FROM Contatos WHERE cod_contato = 2 AND email = 'c@x' AND cod_funcionario = 3 AND status = 1 AND cod_cliente IS NULL AND cod_fornecedor IS NULL")))
    End Sub

    <Fact>
    Sub EnderecoSalvarGravaODonoEONullNosOutros()
        Limpar("Enderecos")
        Dim bll As New EnderecoBLL
        bll.Salvar(New Endereco With {.loja = 1, .cep = 100, .logradouro = "Rua A", .numero = 1, .codCliente = 5, .status = 1, .acao = 1})
        bll.Salvar(New Endereco With {.loja = 1, .cep = 200, .logradouro = "Rua B", .numero = 2, .codFornecedor = 7, .status = 1, .acao = 1})
        ' As with Contatos, the update sets uf to SP and moves the owner to employee 3, and
        ' cod_fornecedor is expected to become NULL.
        Assert.True(bll.Salvar(New Endereco With {.cod = 2, .loja = 1, .cep = 300, .logradouro = "Rua C", .numero = 3, .uf = "SP", .codFuncionario = 3, .status = 1, .acao = 2}))
        ' Only the status changes; cep 100 and cod_cliente 5 survive.
        Assert.True(bll.Salvar(New Endereco With {.cod = 1, .loja = 1, .status = 0, .acao = 3}))
        Assert.Equal(1, CInt(Valor("SELECT COUNT(*) FROM Enderecos WHERE cod_endereco = 1 AND cep = 100 AND cod_cliente = 5 AND status = 0 AND cod_fornecedor IS NULL AND cod_funcionario IS NULL")))
        Assert.Equal(1, CInt(Valor("SELECT COUNT(*) FROM Enderecos WHERE cod_endereco = 2 AND cep = 300 AND uf = 'SP' AND cod_funcionario = 3 AND cod_cliente IS NULL AND cod_fornecedor IS NULL")))
    End Sub

End Class
