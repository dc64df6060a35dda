''' <summary>
''' Checks FornecedorBLL against the live database, together with the Contatos and Enderecos rows
''' that Selecionar joins in. Novo builds suppliers whose fantasia is the razao followed by " Ltda".
''' Unlike customers, suppliers have no loja, and GetUltimoCodigo takes no store.
''' </summary>
Public Class FornecedorTestes

    Private Shared Function Novo(razao As String, documento As String, status As Integer) As Fornecedor
        Return New Fornecedor With {.tipo = "J", .documento = documento, .razao = razao, .fantasia = razao & " Ltda", .status = status, .acao = 1}
    End Function

    <Fact>
    Sub SalvarInsereAlteraEDesativa()
        Limpar("Fornecedores", "Contatos", "Enderecos")
        Dim bll As New FornecedorBLL
        bll.Salvar(Novo("Alfa", "100", 1))
        bll.Salvar(Novo("Beta", "200", 1))
        Dim alfa = bll.Selecionar(1)
        alfa.razao = "Alfa Tecidos"
        alfa.acao = 2
        Assert.True(bll.Salvar(alfa))
        ' acao 3 needs no razao or documento: only the status changes, so Beta and 200 are read
        ' back with status 0.
        Assert.True(bll.Salvar(New Fornecedor With {.cod = 2, .status = 0, .acao = 3}))
        Assert.Equal({"Alfa Tecidos 100 1", "Beta 200 0"}, {bll.Selecionar(1), bll.Selecionar(2)}.Select(Function(f) f.razao & " " & f.documento & " " & f.status))
    End Sub

    <Fact>
    Sub ConsultarFiltraPorDocumentoRazaoFantasiaEStatus()
        Limpar("Fornecedores")
        Dim bll As New FornecedorBLL
        bll.Salvar(Novo("Alfa", "100", 1))
        bll.Salvar(Novo("Beta", "200", 1))
        bll.Salvar(Novo("Gama", "300", 0))
        Assert.Equal({"Alfa", "Beta"}, bll.Consultar(New Fornecedor With {.status = 1}).Select(Function(f) f.razao))
        ' "20" matches only 200, "et" only Beta, and "Ltda" every fantasia, so the filters narrow
        ' together.
        Assert.Equal({"Beta"}, bll.Consultar(New Fornecedor With {.documento = "20", .razao = "et", .fantasia = "Ltda", .status = 1}).Select(Function(f) f.razao))
    End Sub

    <Fact>
    Sub SelecionarTrazContatoEEndereco()
        Limpar("Fornecedores", "Contatos", "Enderecos")
        Dim bll As New FornecedorBLL
        bll.Salvar(Novo("Alfa", "100", 1))
        bll.Salvar(Novo("Beta", "200", 1))
        Call New ContatoBLL().Salvar(New Contato With {.loja = 1, .representante = "Rui", .codFornecedor = 2, .status = 0, .acao = 1})
        ' The address gets loja 2 while the contact gets loja 1, so the next assertions can tell
        ' which row each value came from.
        Call New EnderecoBLL().Salvar(New Endereco With {.loja = 2, .cidade = "Natal", .codFornecedor = 2, .status = 2, .acao = 1})
        Dim beta = bll.Selecionar(2)
        Assert.Equal((2, "Beta", "Rui", "Natal"), (beta.cod, beta.razao, beta.contato.representante, beta.endereco.cidade))
        ' Each of status and loja comes from its own row.
        Assert.Equal((1, 1, 0, 2, 2), (beta.status, beta.contato.loja, beta.contato.status, beta.endereco.loja, beta.endereco.status))
        ' Alfa has no contact, and representante comes back as an empty string, not Nothing.
        Assert.Equal(("Alfa", ""), (bll.Selecionar(1).razao, bll.Selecionar(1).contato.representante))
        ' An unknown code returns a Fornecedor with cod 0.
        Assert.Equal(0, bll.Selecionar(99).cod)
    End Sub

    <Fact>
    Sub GetUltimoCodigoDeTodos()
        Limpar("Fornecedores")
        Dim bll As New FornecedorBLL
        ' With no rows the result is 0; after two inserts it is the highest code, 2.
        Assert.Equal(0, bll.GetUltimoCodigo())
        bll.Salvar(Novo("Alfa", "100", 1))
        bll.Salvar(Novo("Beta", "200", 1))
        Assert.Equal(2, bll.GetUltimoCodigo())
    End Sub

End Class
