Imports System.Text
Imports MySql.Data.MySqlClient
Imports DTO
Imports DAL

''' <summary>
''' Follows the same pattern as the product class, for the Tamanhos table with only cod_tamanho and
''' nome.
''' </summary>
Public class TamanhoBLL
    Implements iTamanho(Of Tamanho)

    ''' <summary>
    ''' Returns the sizes whose nome contains the given text. An empty or Nothing argument
    ''' concatenates as '%%' and matches every non-NULL name.
    ''' </summary>
    Public Function Consultar(ByVal nome As String) As System.Collections.Generic.List(Of Tamanho) Implements iTamanho(Of Tamanho).Consultar
        Dim dr As MySqlDataReader
        Dim lista As New List(Of Tamanho)
        Dim acesso As AcessoDados
        Dim sql As String = "Select * from Tamanhos where nome like '%" + Escapar(nome) + "%'"
        acesso = New AcessoDados
        dr = acesso.ExecuteAndGetReader(sql)

        Dim obj As Tamanho = New Tamanho()
        While dr.Read
            obj.cod = IIf(IsDBNull(dr("cod_tamanho")), 0, dr("cod_tamanho"))
            obj.nome = IIf(IsDBNull(dr("nome")), "", dr("nome"))
            lista.Add(obj)
            ' A fresh Tamanho per row keeps the list entries distinct.
            obj = New Tamanho
        End While

        dr.Close()
        Return lista
    End Function

    ''' <summary>
    ''' The statement is chosen from obj.acao. Unlike products, Delete here removes the row itself
    ''' instead of changing a status.
    ''' </summary>
    Public Sub Salvar(ByVal obj As Tamanho) Implements iTamanho(Of Tamanho).Salvar

        Dim espec As New List(Of String)
        Dim acesso As AcessoDados

        Dim strSQL As New StringBuilder

        espec.Add(Escapar(obj.nome))


        If obj.acao = FlagAcao.Insert Then
            strSQL.Append("INSERT INTO Tamanhos ")
            strSQL.Append("(nome) ")
            strSQL.AppendFormat("VALUES ('{0}')", espec.ToArray)
        ElseIf obj.acao = FlagAcao.Update Then
            strSQL.Append("UPDATE Tamanhos SET ")
            strSQL.AppendFormat("nome = '{0}' ", espec.ToArray)
            strSQL.AppendFormat("where cod_tamanho = " & obj.cod)
        ElseIf obj.acao = FlagAcao.Delete Then
            strSQL.Append("DELETE FROM Tamanhos WHERE cod_tamanho= " & obj.cod & "")

        End If

        acesso = New AcessoDados
        acesso.ExecuteQuery(strSQL.ToString)
    End Sub

    ''' <summary>
    ''' Same rule as in ProdutoBLL: Nothing passes through, and anything else is escaped for use
    ''' inside a quoted literal.
    ''' </summary>
    Private Shared Function Escapar(ByVal valor As String) As String
        If valor Is Nothing Then Return Nothing
        Return MySqlHelper.EscapeString(valor)
    End Function
End Class
