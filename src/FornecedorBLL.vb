' Serves supplier data from the Fornecedores table, building SQL text for AcessoDados and mapping
' reader rows onto Fornecedor objects. Consultar filters on several text fields at once, and
' GetUltimoCodigo reports the highest key. Salvar uses the acao flag to choose an insert, an
' update or a status-only update. Selecionar loads one supplier together with a contact and an
' address through joins. Text values are escaped before they are quoted, and each reader is closed
' before its method returns.
Imports DTO
Imports DAL
Imports MySql.Data
Imports MySql.Data.MySqlClient

Public Class FornecedorBLL
    Implements iFornecedor(Of Fornecedor)

    ''' <summary>
    ''' Nothing is returned unchanged; other text is escaped by MySqlHelper for use inside a quoted
    ''' SQL literal.
    ''' </summary>
    Private Shared Function Escapar(valor As String) As String
        If valor Is Nothing Then Return Nothing
        Return MySqlHelper.EscapeString(valor)
    End Function

    Public Function Consultar(obj As Fornecedor) As System.Collections.Generic.List(Of Fornecedor) Implements iFornecedor(Of Fornecedor).Consultar

        Dim listaParametro As New List(Of String)

        Dim SQL As New Text.StringBuilder

        ' The slot order is documento 0, razao 1, fantasia 2 and status 3, and both AppendFormat
        ' calls below index into this same array.
        listaParametro.Add(Escapar(obj.documento))
        listaParametro.Add(Escapar(obj.razao))
        listaParametro.Add(Escapar(obj.fantasia))
        listaParametro.Add(Escapar(obj.status))


        SQL.Append("SELECT * FROM Fornecedores ")
        ' The filters are combined with and, so a row must contain every fragment. An empty filter
        ' gives '%%', which still excludes rows whose column is NULL, because NULL LIKE never
        ' matches.
        SQL.AppendFormat("where documento like '%{0}%' and razao like '%{1}%' and fantasia like '%{2}%' and ", listaParametro.ToArray)
        ' Status is compared with LIKE as well: a filter of 1 gives '%1%', which matches any
        ' status whose text contains 1.
        SQL.AppendFormat("status  like '%{3}%'", listaParametro.ToArray)

        Dim objAcessoDados As New AcessoDados
        Dim DataReader As MySqlDataReader = objAcessoDados.ExecuteAndGetReader(SQL.ToString)
        Dim Lista As New List(Of Fornecedor)
        Dim forn As New Fornecedor

        While DataReader.Read()
            ' Null columns default to 0, empty text or status 1.
            forn.cod = IIf(IsDBNull(DataReader("cod_fornecedor")), 0, DataReader("cod_fornecedor"))
            forn.tipo = IIf(IsDBNull(DataReader("tipo")), "", DataReader("tipo"))
            forn.documento = IIf(IsDBNull(DataReader("documento")), "", DataReader("documento"))
            forn.razao = IIf(IsDBNull(DataReader("razao")), "", DataReader("razao"))
            forn.fantasia = IIf(IsDBNull(DataReader("fantasia")), "", DataReader("fantasia"))
            forn.status = IIf(IsDBNull(DataReader("status")), 1, DataReader("status"))

            Lista.Add(forn)
            ' A new instance for each row makes each list item a separate object.
            forn = New Fornecedor
        End While
        DataReader.Close()

        Return Lista


    End Function

    ''' <summary>
    ''' Sorting in descending order with LIMIT 1 leaves at most one row, so the loop runs zero or
    ''' one time; on an empty table cod keeps its default of 0.
    ''' </summary>
    Public Function GetUltimoCodigo() As Integer Implements iFornecedor(Of Fornecedor).GetUltimoCodigo
        Dim cod As Integer
        Dim objAcessoDados As New AcessoDados
        Dim SQL As String = ""
        SQL = "SELECT cod_fornecedor FROM Fornecedores ORDER BY cod_fornecedor DESC LIMIT 1"

        Dim DataReader As MySqlDataReader = objAcessoDados.ExecuteAndGetReader(SQL)
        While DataReader.Read()
            cod = IIf(IsDBNull(DataReader("cod_fornecedor")), 0, DataReader("cod_fornecedor"))
        End While
        DataReader.Close()
        Return cod
    End Function

    Public Function Salvar(obj As Fornecedor) As Boolean Implements iFornecedor(Of Fornecedor).Salvar
        Dim listaParametro As New List(Of String)

        Dim objAcessoDados As New AcessoDados
        Dim SQL As New Text.StringBuilder


        ' There are five slots: tipo 0, documento 1, razao 2, fantasia 3 and status 4, shared by
        ' all three statements below.
        listaParametro.Add(Escapar(obj.tipo))
        listaParametro.Add(Escapar(obj.documento))
        listaParametro.Add(Escapar(obj.razao))
        listaParametro.Add(Escapar(obj.fantasia))
        listaParametro.Add(Escapar(obj.status))

        If obj.acao = FlagAcao.Insert Then


            SQL.Append("INSERT INTO Fornecedores ")
            ' The column order matches slots 0 to 4, so adding a column means changing the list,
            ' the column names and the VALUES placeholders together.
            SQL.Append("(tipo,documento,razao,fantasia,`status`) ")
            SQL.AppendFormat("VALUES ('{0}', '{1}', '{2}', '{3}', '{4}')", listaParametro.ToArray)

        ElseIf obj.acao = FlagAcao.Update Then
            SQL.Append("UPDATE Fornecedores SET ")
            SQL.AppendFormat("tipo = '{0}',documento = '{1}',razao = '{2}',fantasia = '{3}',status = '{4}' ", listaParametro.ToArray)
            SQL.AppendFormat("where cod_fornecedor = " & obj.cod & "", listaParametro.ToArray)
        ElseIf obj.acao = FlagAcao.Delete Then
            ' Delete leaves the row in place and writes only slot 4, the object's status, for that
            ' key.
            SQL.AppendFormat("UPDATE Fornecedores SET status = '{4}' WHERE cod_fornecedor = " & obj.cod & "", listaParametro.ToArray)
        End If

        objAcessoDados.ExecuteQuery(SQL.ToString)
        ' True is returned whenever ExecuteQuery returns without throwing.
        Return True
    End Function


    Public Function Selecionar(cod As Integer) As Fornecedor Implements iFornecedor(Of Fornecedor).Selecionar
        Dim SQL As New Text.StringBuilder
        ' status and loja exist in more than one joined table, so the aliases give the contact and
        ' address values names that the reads below can tell apart.
        SQL.Append("SELECT *, t2.status AS status_contato, t3.status AS status_endereco, t3.loja AS loja_endereco FROM Fornecedores t1 ")
        ' LEFT JOINs keep the supplier row even when it has no contact or address; those columns
        ' then arrive as NULL and fall back to defaults.
        SQL.Append("LEFT JOIN Contatos t2 ON t1.cod_fornecedor = t2.cod_fornecedor ")
        SQL.Append("LEFT JOIN Enderecos t3 ON t1.cod_fornecedor = t3.cod_fornecedor  ")
        ' cod is an Integer, so it is formatted directly into the SQL without quotes or escaping.
        SQL.AppendFormat("where t1.cod_fornecedor = {0} ", cod)

        Dim objAcessoDados As New AcessoDados
        Dim DataReader As MySqlDataReader = objAcessoDados.ExecuteAndGetReader(SQL.ToString)

        ' If no supplier matches, the loop never runs and this object is returned as constructed.
        Dim objfornecedor As New Fornecedor

        ' A supplier with 2 contacts and 3 addresses yields 2 × 3 = 6 rows. Each pass overwrites
        ' every field, so the object ends up holding the values of the last row read.
        While DataReader.Read
            objfornecedor.tipo = IIf(IsDBNull(DataReader("tipo")), "", DataReader("tipo"))
            objfornecedor.documento = IIf(IsDBNull(DataReader("documento")), "", DataReader("documento"))
            objfornecedor.razao = IIf(IsDBNull(DataReader("razao")), "", DataReader("razao"))
            objfornecedor.fantasia = IIf(IsDBNull(DataReader("fantasia")), "", DataReader("fantasia"))
            objfornecedor.status = IIf(IsDBNull(DataReader("status")), 1, DataReader("status"))
            ' These assignments rely on contato and endereco already being instances on a new
            ' Fornecedor.
            objfornecedor.contato.cod = IIf(IsDBNull(DataReader("cod_contato")), 0, DataReader("cod_contato"))
            objfornecedor.contato.loja = IIf(IsDBNull(DataReader("loja")), 0, DataReader("loja"))
            objfornecedor.contato.representante = IIf(IsDBNull(DataReader("Representante")), "", DataReader("Representante"))
            objfornecedor.contato.email = IIf(IsDBNull(DataReader("Email")), "", DataReader("Email"))
            objfornecedor.contato.telefone = IIf(IsDBNull(DataReader("Telefone")), "", DataReader("Telefone"))
            objfornecedor.contato.celular = IIf(IsDBNull(DataReader("Celular")), "", DataReader("Celular"))
            objfornecedor.contato.fax = IIf(IsDBNull(DataReader("Fax")), "", DataReader("Fax"))
            objfornecedor.contato.status = IIf(IsDBNull(DataReader("status_contato")), 1, DataReader("status_contato"))
            objfornecedor.endereco.cod = IIf(IsDBNull(DataReader("cod_endereco")), 0, DataReader("cod_endereco"))
            objfornecedor.endereco.loja = IIf(IsDBNull(DataReader("loja_endereco")), 0, DataReader("loja_endereco"))
            objfornecedor.endereco.cep = IIf(IsDBNull(DataReader("Cep")), 0, DataReader("Cep"))
            objfornecedor.endereco.tipo = IIf(IsDBNull(DataReader("end_tipo")), "", DataReader("end_tipo"))
            objfornecedor.endereco.logradouro = IIf(IsDBNull(DataReader("Logradouro")), "", DataReader("Logradouro"))
            objfornecedor.endereco.numero = IIf(IsDBNull(DataReader("Numero")), 0, DataReader("Numero"))
            objfornecedor.endereco.complemento = IIf(IsDBNull(DataReader("Complemento")), "", DataReader("Complemento"))
            objfornecedor.endereco.cidade = IIf(IsDBNull(DataReader("Cidade")), "", DataReader("Cidade"))
            objfornecedor.endereco.bairro = IIf(IsDBNull(DataReader("Bairro")), "", DataReader("Bairro"))
            objfornecedor.endereco.uf = IIf(IsDBNull(DataReader("UF")), "", DataReader("UF"))
            objfornecedor.endereco.status = IIf(IsDBNull(DataReader("status_endereco")), 1, DataReader("status_endereco"))
            objfornecedor.cod = IIf(IsDBNull(DataReader("cod_fornecedor")), 0, DataReader("cod_fornecedor"))
        End While
        DataReader.Close()
        Return objfornecedor
    End Function


End Class
