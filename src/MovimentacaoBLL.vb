Imports DAL
Imports System.Text
Imports MySql.Data.MySqlClient

''' <summary>
''' Each method creates its own AcessoDados and builds its SQL as plain text, so the class keeps no
''' state between calls.
''' </summary>
Public Class MovimentacaoBLL
    Implements iMovimentacao(Of DTO.Movimentacao)

    ''' <summary>
    ''' Deletes every movement row whose cod_pedido equals cod and returns True without checking how
    ''' many rows were removed.
    ''' </summary>
    Public Function Limpar(ByVal cod As Integer) As Boolean Implements iMovimentacao(Of DTO.Movimentacao).Limpar

        Dim bd As AcessoDados = New AcessoDados
        Dim sql As String = "DELETE from Movimentacao WHERE cod_pedido= " & cod & ""
        bd.ExecuteQuery(sql)

        Return True
    End Function

    Public Function Salvar(obj As DTO.Movimentacao) As Boolean Implements iMovimentacao(Of DTO.Movimentacao).Salvar

        ' ls collects thirteen values whose order must match placeholders {0} to {12} in both the
        ' INSERT and UPDATE templates; adding or moving a value shifts every later column.
        Dim ls As New List(Of String)
        Dim bd As AcessoDados
        Dim sql As New StringBuilder

        ls.Add(obj.loja)
        ls.Add(obj.data)
        ls.Add(obj.hora)
        ls.Add(obj.item)

        ' A product code of 0 is stored as the unquoted SQL literal null in slot {4}, so the row
        ' gets no product reference.
        If obj.produto.cod = 0 Then
            ls.Add("null")
        Else
            ls.Add(obj.produto.cod)
        End If

        ' If turns a Nothing modelo into an empty string before escaping, so the name column
        ' receives '' rather than failing.
        ls.Add(MySqlHelper.EscapeString(If(obj.produto.modelo, "")))
        ' Replacing the comma with a dot keeps decimals valid in SQL under a comma-decimal
        ' culture, for example 12,5 becomes 12.5.
        ls.Add(Replace(obj.produto.venda.ToString, ",", "."))
        ls.Add(Replace(obj.desconto.ToString, ",", "."))
        ls.Add(Replace(obj.qtd.ToString, ",", "."))
        ls.Add(Replace(obj.total.ToString, ",", "."))
        ls.Add(obj.funcionario.cod)

        ls.Add(obj.venda.cod)
        ls.Add(obj.caixa)

        bd = New AcessoDados

        ' If acao matches none of the three flags, sql stays empty and an empty string is passed
        ' to ExecuteQuery.
        If obj.acao = FlagAcao.Insert Then
            ' Insert
            sql.Append("INSERT INTO Movimentacao ")
            sql.Append("(loja,data,hora,item,cod_produto,nome_produto,valor_produto,desconto,qtd,total,cod_funcionario,cod_pedido,caixa) ")
            ' Only item {3}, cod_produto {4} and total {9} are left unquoted; the rest are written
            ' as quoted literals.
            sql.AppendFormat("VALUES ('{0}', '{1}', '{2}', {3}, {4}, '{5}', '{6}', '{7}', '{8}', {9}, '{10}', '{11}', '{12}')", ls.ToArray)
        ElseIf obj.acao = FlagAcao.Update Then
            ' Update
            sql.Append("UPDATE Movimentacao SET ")
            sql.AppendFormat("loja = '{0}',data = '{1}',hora = '{2}',item = '{3}',cod_produto = {4},", ls.ToArray)
            sql.AppendFormat("nome_produto = '{5}',valor_produto = '{6}',desconto = '{7}',qtd = '{8}',total = '{9}',cod_funcionario = '{10}',cod_pedido = '{11}',caixa = '{12}'", ls.ToArray)
            ' The WHERE clause is appended after the SET list, so only the row whose cod_movi
            ' equals obj.cod is changed.
            sql.AppendFormat(" where cod_movi = " & obj.cod)
        ElseIf obj.acao = FlagAcao.Delete Then
            ' Delete
            sql.Append("DELETE from Movimentacao WHERE cod_movi= " & obj.cod & "")
        End If

        bd.ExecuteQuery(sql.ToString())

        ' True is returned whatever action ran.
        Return True
    End Function

    ''' <summary>
    ''' Builds one DTO per row whose cod_pedido equals _referencia; no matching rows gives an empty
    ''' list.
    ''' </summary>
    Public Function GetMovimentacaoPorReferencia(_referencia As Integer) As List(Of DTO.Movimentacao) Implements iMovimentacao(Of DTO.Movimentacao).GetMovimentacaoPorReferencia
        Dim bd As AcessoDados = New AcessoDados
        Dim sql As String = ""
        Dim dr As MySqlDataReader
        Dim obj As DTO.Movimentacao = Nothing

        sql = "Select * from Movimentacao where cod_pedido= " & _referencia
        dr = bd.ExecuteAndGetReader(sql)
        Dim l As New List(Of DTO.Movimentacao)
        While dr.Read()
            obj = New DTO.Movimentacao()
            ' IIf evaluates both branches, and each DBNull column becomes 0 or "" before being
            ' assigned.
            obj.cod = IIf(IsDBNull(dr.Item("cod_movi")), 0, dr.Item("cod_movi"))
            obj.data = IIf(IsDBNull(dr.Item("Data")), "", dr.Item("Data"))
            obj.hora = IIf(IsDBNull(dr.Item("Hora")), "", dr.Item("Hora"))
            obj.item = IIf(IsDBNull(dr.Item("Item")), 0, dr.Item("Item"))

            obj.produto.cod = IIf(IsDBNull(dr.Item("cod_produto")), 0, dr.Item("cod_produto"))
            obj.produto.modelo = IIf(IsDBNull(dr.Item("nome_produto")), "", dr.Item("nome_produto"))
            obj.produto.venda = IIf(IsDBNull(dr.Item("valor_produto")), 0, dr.Item("valor_produto"))
            obj.desconto = IIf(IsDBNull(dr.Item("Desconto")), 0, dr.Item("Desconto"))
            obj.qtd = IIf(IsDBNull(dr.Item("Qtd")), 0, dr.Item("Qtd"))
            obj.total = IIf(IsDBNull(dr.Item("Total")), 0, dr.Item("Total"))

            obj.funcionario.cod = IIf(IsDBNull(dr.Item("cod_funcionario")), 0, dr.Item("cod_funcionario"))
            obj.venda.cod = IIf(IsDBNull(dr.Item("cod_pedido")), 0, dr.Item("cod_pedido"))
            obj.caixa = IIf(IsDBNull(dr.Item("Caixa")), 0, dr.Item("Caixa"))

            l.Add(obj)
        End While
        ' The reader is closed only after the loop finishes.
        dr.Close()

        Return l
    End Function

End Class
