''' <summary>
''' Checks FuncionarioBLL against the live database. Employee codes are counted per store, so the
''' local Salvar helper takes each new cod from GetUltimoCodigo(loja) + 1 before saving. The later
''' saves, queries and Selecionar calls identify employees by these codes. Selecionar is also
''' expected to join in the contact and address rows owned through codFuncionario.
''' </summary>
Public Class FuncionarioTestes

    ' The code comes from GetUltimoCodigo(loja) + 1, as a caller takes it.
    Private Shared Function Salvar(bll As FuncionarioBLL, loja As Integer, nome As String, status As Integer) As Funcionario
        ' cpf is "12" followed by the name's length, for example Ana gives 123, and Bruna and
        ' Carla both give 125, which the cpf filter test relies on.
        Dim fun As New Funcionario With {.cod = bll.GetUltimoCodigo(loja) + 1, .loja = loja, .cpf = "12" & nome.Length, .rg = "9",
                                         .nome = nome, .apelido = nome.ToLower, .salario = 1500.5, .admissao = "2020-01-02",
                                         .demissao = "", .status = status, .acao = 1}
        ' cargo.cod 2 is read back through Selecionar in the contact and address test.
        fun.cargo.cod = 2
        bll.Salvar(fun)
        Return fun
    End Function

    <Fact>
    Sub SalvarComOCodigoDaLojaAlteraEDesativa()
        Limpar("Funcionarios")
        Dim bll As New FuncionarioBLL
        Salvar(bll, 1, "Ana", 1)
        Salvar(bll, 2, "Bia", 1)
        ' The codes come out as Ana (1, store 1), Bia (1, store 2) and Caio (2, store 1).
        Dim caio = Salvar(bll, 1, "Caio", 1)
        caio.salario = 2000.25
        caio.acao = 2
        Assert.True(bll.Salvar(caio))
        ' Employee 1 of store 1 is deactivated; employee 1 of store 2 keeps its status.
        Assert.True(bll.Salvar(New Funcionario With {.cod = 1, .loja = 1, .status = 0, .acao = 3}))
        Dim linha = Function(f As Funcionario) $"{f.cod} {f.loja} {f.nome} {f.salario}"
        ' Status 1 leaves Bia and Caio, and Caio shows the updated salario 2000.25.
        Assert.Equal({"1 2 Bia 1500.5", "2 1 Caio 2000.25"}, bll.Consultar(New Funcionario With {.status = 1}).Select(linha))
        Assert.Equal({"1 1 Ana 1500.5"}, bll.Consultar(New Funcionario With {.status = 0}).Select(linha))
    End Sub

    <Fact>
    Sub ConsultarFiltraPorCpfNomeApelidoEStatus()
        Limpar("Funcionarios")
        Dim bll As New FuncionarioBLL
        Salvar(bll, 1, "Ana", 1)
        Salvar(bll, 1, "Bruna", 1)
        Salvar(bll, 1, "Carla", 0)
        ' cpf "125" matches Bruna and Carla; "run", "br" and status 1 leave only Bruna.
        Assert.Equal({"Bruna"}, bll.Consultar(New Funcionario With {.cpf = "125", .nome = "run", .apelido = "br", .status = 1}).Select(Function(f) f.nome))
        ' "a" occurs in all three names, and status 1 drops Carla.
        Assert.Equal({"Ana", "Bruna"}, bll.Consultar(New Funcionario With {.nome = "a", .status = 1}).Select(Function(f) f.nome))
    End Sub

    <Fact>
    Sub SelecionarTrazContatoEEnderecoDaLoja()
        Limpar("Funcionarios", "Contatos", "Enderecos")
        Dim bll As New FuncionarioBLL
        Salvar(bll, 1, "Ana", 1)
        Salvar(bll, 1, "Bruna", 1)
        Call New ContatoBLL().Salvar(New Contato With {.loja = 1, .celular = "9999", .codFuncionario = 2, .status = 1, .acao = 1})
        Call New EnderecoBLL().Salvar(New Endereco With {.loja = 1, .bairro = "Centro", .codFuncionario = 2, .status = 1, .acao = 1})
        Dim bruna = bll.Selecionar(2)
        Assert.Equal((2, "Bruna", 2, 1500.5, "9999", "Centro"), (bruna.cod, bruna.nome, bruna.cargo.cod, bruna.salario, bruna.contato.celular, bruna.endereco.bairro))
        Dim ana = bll.Selecionar(1)
        ' Ana has no address row, and bairro comes back as an empty string.
        Assert.Equal((1, "Ana", ""), (ana.cod, ana.nome, ana.endereco.bairro))
        ' An unknown code still returns an object, since reading .nome on Nothing would throw; its
        ' nome is Nothing.
        Assert.Null(bll.Selecionar(99).nome)
    End Sub

    <Fact>
    Sub GetUltimoCodigoPorLoja()
        Limpar("Funcionarios")
        Dim bll As New FuncionarioBLL
        Salvar(bll, 1, "Ana", 1)
        Salvar(bll, 1, "Bruna", 1)
        Salvar(bll, 2, "Carla", 1)
        ' Store 1 holds codes 1 and 2, store 2 holds 1, and an unused store gives 0.
        Assert.Equal({2, 1, 0}, {bll.GetUltimoCodigo(1), bll.GetUltimoCodigo(2), bll.GetUltimoCodigo(9)})
    End Sub

End Class
