Imports System.Text
Imports MySql.Data.MySqlClient
Imports DTO
Imports DAL

''' <summary>
''' Implements iProduto(Of Produto) by building MySQL statement text for AcessoDados: string values
''' pass through Escapar, and numbers have their decimal comma swapped for a dot before they are
''' spliced into the SQL.
''' </summary>
Public Class ProdutoBLL
    Implements iProduto(Of Produto)

    ''' <summary>
    ''' Subtracts _qtd from est_atual of the product whose cod_produto equals _cod, in a single
    ''' UPDATE that works on the value currently stored in the database. True is returned once
    ''' ExecuteQuery returns.
    ''' </summary>
    Public Function AbateEstoque(_cod As String, _qtd As Double) As Boolean Implements iProduto(Of Produto).AbateEstoque
        Dim acesso As New AcessoDados
        Dim sql As String = ""

        ' Replace turns the culture-formatted Double into a dot-decimal literal, e.g. 2,5 becomes
        ' 2.5, giving "est_atual = est_atual-2.5".
        sql = "UPDATE Produtos SET est_atual = est_atual-" & Replace(_qtd, ",", ".") & " WHERE cod_produto= '" & Escapar(_cod) & "'"

        acesso.ExecuteQuery(sql)
        Return True
    End Function

    ''' <summary>
    ''' Returns the products whose barras, produto, modelo and status each contain the matching
    ''' field of obj. A Nothing field is formatted as an empty string, so it and an empty field both
    ''' produce '%%', which matches every non-NULL value.
    ''' </summary>
    Public Function Consultar(obj As Produto) As System.Collections.Generic.List(Of Produto) Implements iProduto(Of Produto).Consultar
        Dim dr As MySqlDataReader
        Dim valores As New List(Of String)
        Dim lista As List(Of Produto)
        Dim acesso As AcessoDados
        Dim sql As New StringBuilder

        ' The order matters here: positions 0 to 3 are the placeholders used by the two
        ' AppendFormat calls below.
        valores.Add(Escapar(obj.barras))
        valores.Add(Escapar(obj.produto))
        valores.Add(Escapar(obj.modelo))
        valores.Add(Escapar(obj.status))

        ' The LEFT JOINs keep products that have no colour or size; those columns come back NULL
        ' and are mapped to "" below.
        sql.Append("select t1.cod_produto,t1.barras,t1.produto,t1.modelo,t2.nome as 'cor',t3.nome as 'tamanho',est_atual,est_fisico,venda,status from Produtos t1 ")
        sql.Append("LEFT JOIN Cores t2 ON t1.cod_cor = t2.cod_cor ")
        sql.Append("LEFT JOIN Tamanhos t3 ON t1.cod_tamanho = t3.cod_tamanho ")
        ' Both AppendFormat calls receive the full array, so the second call can use {2} and {3}
        ' while the first uses {0} and {1}.
        sql.AppendFormat("where barras like '%{0}%' and  produto like '%{1}%'", valores.ToArray)
        sql.AppendFormat(" and modelo like '%{2}%' and status like '%{3}%' ", valores.ToArray)

        acesso = New AcessoDados
        dr = acesso.ExecuteAndGetReader(sql.ToString)
        lista = New List(Of Produto)
        Dim p As Produto = New Produto
        While dr.Read
            ' IIf evaluates both branches, so dr(...) is read even when the column is NULL; the
            ' reader returns DBNull there, and IsDBNull selects the default instead.
            p.cod = IIf(IsDBNull(dr("cod_produto")), 0, dr("cod_produto"))
            p.barras = IIf(IsDBNull(dr("Barras")), "", dr("Barras"))
            p.produto = IIf(IsDBNull(dr("Produto")), "", dr("Produto"))
            p.modelo = IIf(IsDBNull(dr("Modelo")), "", dr("Modelo"))
            p.cor.nome = IIf(IsDBNull(dr("cor")), "", dr("cor"))
            p.tamanho.nome = IIf(IsDBNull(dr("tamanho")), "", dr("tamanho"))
            p.est_atual = IIf(IsDBNull(dr("Est_Atual")), 0, dr("Est_Atual"))
            p.est_fisico = IIf(IsDBNull(dr("Est_Fisico")), 0, dr("Est_Fisico"))
            p.venda = IIf(IsDBNull(dr("Venda")), 0, dr("Venda"))
            p.status = IIf(IsDBNull(dr("Status")), 1, dr("Status"))


            lista.Add(p)
            ' p is replaced after each Add so that every list entry is its own object, not one
            ' instance overwritten by later rows.
            p = New Produto
        End While

        ' The list is fully built before the reader is closed, so callers never receive an open
        ' reader.
        dr.Close()
        Return lista
    End Function

    ''' <summary>
    ''' Returns the highest cod_produto currently stored, not a reserved next value. On an empty
    ''' table the loop never runs and cod keeps its default of 0.
    ''' </summary>
    Public Function GetUltimoCodigo() As Integer Implements iProduto(Of Produto).GetUltimoCodigo
        Dim cod As Integer
        Dim dr As MySqlDataReader
        Dim acesso As New AcessoDados
        Dim sql As String = ""
        sql = "SELECT cod_produto FROM Produtos ORDER BY cod_produto DESC LIMIT 1"

        dr = acesso.ExecuteAndGetReader(sql)
        While dr.Read
            cod = IIf(IsDBNull(dr("cod_produto")), 0, dr("cod_produto"))
        End While
        dr.Close()
        Return cod
    End Function

    ''' <summary>
    ''' Writes obj according to obj.acao. espec holds 25 values as SQL text, at indexes 0 to 24 in
    ''' the same order as the INSERT column list, and each format string decides per placeholder
    ''' whether a value is quoted.
    ''' </summary>
    Public Function Salvar(obj As Produto) As Boolean Implements iProduto(Of Produto).Salvar
        Dim espec As New List(Of String)
        Dim acesso As AcessoDados
        Dim strSQL As New StringBuilder

        ' An empty ref becomes an unquoted SQL expression, which is why {0} has no quotes in the
        ' INSERT. The expression is '2015' followed by the table's next AUTO_INCREMENT padded to 9
        ' digits, e.g. 42 gives 2015000000042. A non-empty ref is quoted here instead.
        espec.Add(IIf(obj.ref = "", "concat('2015',LPAD((SELECT AUTO_INCREMENT FROM information_schema.tables WHERE TABLE_NAME='Produtos'),9,'0'))", "'" & Escapar(obj.ref) & "'"))
        ' barras follows the same rule, so a new row with both fields empty gets the same
        ' generated value in ref and barras.
        espec.Add(IIf(obj.barras = "", "concat('2015',LPAD((SELECT AUTO_INCREMENT FROM information_schema.tables WHERE TABLE_NAME='Produtos'),9,'0'))", "'" & Escapar(obj.barras) & "'"))
        espec.Add(Escapar(obj.produto))
        espec.Add(Escapar(obj.modelo))
        espec.Add(Escapar(obj.unidade))
        ' Decimal commas become dots so the numbers are valid SQL literals, e.g. 10,75 becomes
        ' 10.75.
        espec.Add(Replace(obj.est_minimo, ",", "."))
        espec.Add(Replace(obj.est_atual, ",", "."))
        espec.Add(Replace(obj.est_fisico, ",", "."))
        ' A code of 0 is written as a bare null, so the column holds SQL NULL rather than 0. The
        ' same rule applies to tamanho, complemento and fornecedor.
        espec.Add(IIf(obj.cor.cod = 0, "null", obj.cor.cod))
        espec.Add(IIf(obj.tamanho.cod = 0, "null", obj.tamanho.cod))
        espec.Add(IIf(obj.complemento.cod = 0, "null", obj.complemento.cod))
        espec.Add(IIf(obj.tecido = 0, "0", obj.tecido))
        espec.Add(IIf(obj.ferragem = 0, "0", obj.ferragem))
        ' Dates are written as yyyy-MM-dd, a text form MySQL accepts for a date value; the time of
        ' day is dropped.
        espec.Add(obj.dt_cadastro.ToString("yyyy-MM-dd"))
        espec.Add(obj.dt_atualizacao.ToString("yyyy-MM-dd"))
        espec.Add(Replace(obj.custo, ",", "."))
        espec.Add(Replace(obj.desconto, ",", "."))
        espec.Add(Replace(obj.ipi, ",", "."))
        espec.Add(Replace(obj.icms, ",", "."))
        espec.Add(Replace(obj.substri, ",", "."))
        espec.Add(Replace(obj.lucro, ",", "."))
        espec.Add(Replace(obj.venda, ",", "."))
        espec.Add(IIf(obj.fornecedor.cod = 0, "null", obj.fornecedor.cod))
        espec.Add(Escapar(obj.status))
        espec.Add(Escapar(obj.entrega))

        acesso = New AcessoDados

        If obj.acao = FlagAcao.Insert Then
            strSQL.Append("INSERT INTO Produtos ")
            strSQL.Append("(ref,barras,produto,modelo,unidade,est_minimo,est_atual,est_fisico, cod_cor,cod_tamanho,cod_complemento,tecido,ferragem,dt_cadastro, ")
            strSQL.Append("dt_atualizacao,custo,desconto,ipi,icms,substri,lucro,venda,cod_fornecedor,status,entrega) ")
            strSQL.AppendFormat("VALUES ({0}, {1}, '{2}', '{3}', '{4}', {5}, {6}, {7}, {8}, {9}, {10}, {11}, '{12}', '{13}', '{14}', '{15}', '{16}', '{17}', '{18}', '{19}', {20}, {21}, {22}, '{23}', '{24}')", espec.ToArray)
        ElseIf obj.acao = FlagAcao.Update Then
            ' The UPDATE skips indexes 0 and 1, so ref and barras keep their stored values and the
            ' generated-code expression is never used on update.
            strSQL.Append("UPDATE Produtos SET ")
            strSQL.AppendFormat("produto = '{2}',modelo = '{3}',unidade = '{4}', est_minimo = {5},est_atual = {6},est_fisico = {7},cod_cor = {8},cod_tamanho = {9},cod_complemento = {10}, ", espec.ToArray)
            strSQL.AppendFormat("tecido = {11},ferragem = '{12}',dt_cadastro = '{13}',dt_atualizacao = '{14}',custo = '{15}', desconto = '{16}',ipi = '{17}',icms = '{18}',substri = '{19}',lucro = '{20}', ", espec.ToArray)
            strSQL.AppendFormat("venda = {21}, cod_fornecedor = {22}, status = '{23}', entrega = '{24}' ", espec.ToArray)
            strSQL.AppendFormat("where cod_produto = " & obj.cod)
        ElseIf obj.acao = FlagAcao.Delete Then
            ' Delete is logical: the row stays and only status is set to 0, so Consultar still
            ' lists it when its status filter is empty or matches 0.
            strSQL.Append("UPDATE Produtos SET status = 0 WHERE cod_produto= " & obj.cod & "")
        End If

        acesso.ExecuteQuery(strSQL.ToString)

        ' True is returned whenever ExecuteQuery returns, whatever the value of acao.
        Return True
    End Function


    ''' <summary>
    ''' Loads one product by cod_produto with its colour, size, complement and supplier tables
    ''' joined. Only the codes of the related rows are copied into p, not their names.
    ''' </summary>
    Public Function Selecionar(cod As Integer) As Produto Implements iProduto(Of Produto).Selecionar
        'objeto leitor 
        Dim dr As MySqlDataReader
        'objeto usado para ter acesso aos dados
        Dim acesso As AcessoDados


        'objeto usado para criar a consulta usando linguagem SQL
        Dim sql As New StringBuilder


        sql.Append("select t1.*, t2.*,t3.*,t4.*,t5.* from Produtos t1 ")
        sql.Append("left join Cores t2 on t1.cod_cor = t2.cod_cor ")
        sql.Append("left join Tamanhos t3 on t1.cod_tamanho = t3.cod_tamanho ")
        sql.Append("left join Complementos  t4 on t1.cod_complemento = t4.cod_complemento ")
        sql.Append("left join Fornecedores t5 on t1.cod_fornecedor = t5.cod_fornecedor ")
        sql.AppendFormat("where t1.cod_produto = {0} ", cod)

        'objeto será usado para executar a respectiva SQL e obter os dados
        acesso = New AcessoDados
        'executa a SQL e armazena os dados retornados no DataReader
        dr = acesso.ExecuteAndGetReader(sql.ToString)

        'cria objeto do tipo PRODUTO que ira representar UM registro
        Dim p As New Produto


        'faz a leitura dos dados armazenados no DataReader

        While dr.Read
            'lê cada tupla e preenche o objeto PRODUTO que será retornado
            p.ref = IIf(IsDBNull(dr("REF")), "", dr("REF"))
            p.barras = IIf(IsDBNull(dr("Barras")), "", dr("Barras"))
            p.produto = IIf(IsDBNull(dr("Produto")), "", dr("Produto"))
            p.modelo = IIf(IsDBNull(dr("Modelo")), "", dr("Modelo"))
            p.unidade = IIf(IsDBNull(dr("Unidade")), "", dr("Unidade"))
            p.est_minimo = IIf(IsDBNull(dr("Est_Minimo")), 0, dr("Est_Minimo"))
            p.est_atual = IIf(IsDBNull(dr("Est_Atual")), 0, dr("Est_Atual"))
            p.est_fisico = IIf(IsDBNull(dr("est_fisico")), 0, dr("est_fisico"))
            p.cor.cod = IIf(IsDBNull(dr("cod_cor")), 0, dr("cod_cor"))
            p.tamanho.cod = IIf(IsDBNull(dr("cod_tamanho")), 0, dr("cod_tamanho"))
            p.complemento.cod = IIf(IsDBNull(dr("cod_complemento")), 0, dr("cod_complemento"))
            p.tecido = IIf(IsDBNull(dr("tecido")), 0, dr("tecido"))
            p.ferragem = IIf(IsDBNull(dr("ferragem")), 0, dr("ferragem"))
            p.dt_cadastro = IIf(IsDBNull(dr("dt_Cadastro")), "", dr("dt_Cadastro"))
            p.dt_atualizacao = IIf(IsDBNull(dr("dt_Atualizacao")), "", dr("dt_Atualizacao"))
            p.custo = IIf(IsDBNull(dr("Custo")), 0, dr("Custo"))
            p.desconto = IIf(IsDBNull(dr("Desconto")), 0, dr("Desconto"))
            p.ipi = IIf(IsDBNull(dr("Ipi")), 0, dr("Ipi"))
            p.icms = IIf(IsDBNull(dr("Icms")), 0, dr("Icms"))
            p.substri = IIf(IsDBNull(dr("SubsTri")), 0, dr("SubsTri"))
            p.lucro = IIf(IsDBNull(dr("Lucro")), 0, dr("Lucro"))
            p.venda = IIf(IsDBNull(dr("Venda")), 0, dr("Venda"))
            p.fornecedor.cod = IIf(IsDBNull(dr("cod_fornecedor")), 0, dr("cod_fornecedor"))
            ' A NULL status is read as 1.
            p.status = IIf(IsDBNull(dr("Status")), 1, dr("Status"))
            p.entrega = IIf(IsDBNull(dr("Entrega")), 0, dr("Entrega"))
            p.cod = IIf(IsDBNull(dr("cod_produto")), 0, dr("cod_produto"))
        End While

        'fecha a conexão do DataReader
        dr.Close()

        ' If no row matches, the loop never runs and p is returned exactly as New Produto created
        ' it.
        Return p
    End Function

    ''' <summary>
    ''' Returns Nothing for Nothing so that EscapeString is never called on null. Otherwise
    ''' MySqlHelper.EscapeString escapes quotes and similar characters so the value can sit inside a
    ''' quoted SQL literal.
    ''' </summary>
    Private Shared Function Escapar(ByVal valor As String) As String
        If valor Is Nothing Then Return Nothing
        Return MySqlHelper.EscapeString(valor)
    End Function
End Class
