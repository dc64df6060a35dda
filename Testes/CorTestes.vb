''' <summary>
''' Checks CorBLL's save cycle and search against the live database, and runs the Exemplo program
''' with the console redirected to capture what it prints.
''' </summary>
Public Class CorTestes

    <Fact>
    Sub SalvarInsereRenomeiaEExclui()
        Limpar("Cores")
        Dim bll As New CorBLL
        bll.Salvar(New Cor With {.nome = "Azul", .acao = 1})
        bll.Salvar(New Cor With {.nome = "Verde", .acao = 1})
        ' Single fails unless exactly one colour contains "Azul", so the code read here is that
        ' row's.
        Dim azul = bll.Consultar("Azul").Single()
        ' Renaming keeps the code, so Anil stays in Azul's place in the listing.
        bll.Salvar(New Cor With {.cod = azul.cod, .nome = "Anil", .acao = 2})
        Assert.Equal({"Anil", "Verde"}, bll.Consultar("").Select(Function(c) c.nome))
        ' For Cores, acao 3 deletes the row, so only Verde is listed afterwards.
        bll.Salvar(New Cor With {.cod = azul.cod, .acao = 3})
        Assert.Equal({"Verde"}, bll.Consultar("").Select(Function(c) c.nome))
    End Sub

    <Fact>
    Sub ConsultarPorParteDoNome()
        Limpar("Cores")
        Dim bll As New CorBLL
        bll.Salvar(New Cor With {.nome = "Azul", .acao = 1})
        bll.Salvar(New Cor With {.nome = "Verde", .acao = 1})
        Assert.Equal({"Azul"}, bll.Consultar("zu").Select(Function(c) c.nome))
        ' A Nothing filter lists every colour, just as "" does.
        Assert.Equal(2, bll.Consultar(Nothing).Count)
    End Sub

    <Fact>
    Sub ExemploSalvaACorEListaTodas()
        Limpar("Cores")
        Dim saida As New IO.StringWriter
        ' Console output is redirected to the StringWriter, so what Main prints can be compared as
        ' text.
        Console.SetOut(saida)
        Exemplo.Programa.Main({"Rosa"})
        ' The table was emptied, so Rosa gets cod 1 and is the only line printed.
        Assert.Equal("1 Rosa", saida.ToString.Trim)
    End Sub

End Class
