''' <summary>
''' The library's start: saves the colour named in the arguments with CorBLL (acao 1), then prints
''' every colour that CorBLL.Consultar finds.
''' </summary>
Public Module Programa
    Public Sub Main(args As String())
        Dim bll As New CorBLL
        bll.Salvar(New Cor With {.nome = args(0), .acao = 1})
        For Each cor As Cor In bll.Consultar("")
            Console.WriteLine(cor.cod & " " & cor.nome)
        Next
    End Sub
End Module
