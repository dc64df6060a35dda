Imports DTO

Public Class FuncionarioBLL
    Implements iFuncionario(Of Funcionario)

    ''' <summary>
    ''' Each filter is wrapped in %...% so it matches as a substring. An empty value gives LIKE
    ''' '%%', which matches every non-null value in that column. Example: cpf "123" matches a row
    ''' with CPF "01234".
    ''' </summary>
    Public Function Consultar(obj As Funcionario) As List(Of Funcionario) Implements iFuncionario(Of Funcionario).Consultar
        Dim valores As New List(Of String)
        Dim sql As New Text.StringBuilder

        valores.Add(Escapar(obj.cpf))
        valores.Add(Escapar(obj.nome))
        valores.Add(Escapar(obj.apelido))
        valores.Add(Escapar(obj.status))

        sql.Append("SELECT * FROM Funcionarios t1 ")
        ' The whole value array is passed to both AppendFormat calls, so the placeholder indexes
        ' stay tied to the list order: cpf 0, nome 1, apelido 2, status 3.
        sql.AppendFormat("where CPF like '%{0}%' and Nome like '%{1}%' and Apelido like '%{2}%'  and ", valores.ToArray())
        sql.AppendFormat("status  like '%{3}%'", valores.ToArray())

        Dim da As New DAL.AcessoDados
        Dim retorno As MySql.Data.MySqlClient.MySqlDataReader = da.ExecuteAndGetReader(sql.ToString())

        Dim lstFunci = New List(Of Funcionario)

        Dim fun As Funcionario

        ' Each row becomes a new Funcionario. IIf evaluates both branches before choosing, and
        ' DBNull columns fall back to 0, including text columns such as Nome.
        While retorno.Read
            fun = New Funcionario()
            fun.cod = IIf(IsDBNull(retorno("cod_funcionario")), 0, retorno("cod_funcionario"))
            fun.loja = IIf(IsDBNull(retorno("Loja")), 0, retorno("Loja"))
            fun.cpf = IIf(IsDBNull(retorno("CPF")), 0, retorno("CPF"))
            fun.rg = IIf(IsDBNull(retorno("RG")), 0, retorno("RG"))
            fun.nome = IIf(IsDBNull(retorno("Nome")), 0, retorno("Nome"))
            fun.apelido = IIf(IsDBNull(retorno("Apelido")), 0, retorno("Apelido"))
            ' This writes into the object held in fun.cargo rather than replacing it, so it
            ' expects Funcionario to create that object.
            fun.cargo.cod = IIf(IsDBNull(retorno("cod_cargo")), 0, retorno("cod_cargo"))
            fun.salario = IIf(IsDBNull(retorno("Salario")), 0, retorno("Salario"))
            fun.admissao = IIf(IsDBNull(retorno("Admissao")), 0, retorno("Admissao"))
            fun.demissao = IIf(IsDBNull(retorno("Demissao")), 0, retorno("Demissao"))
            fun.status = IIf(IsDBNull(retorno("Status")), 0, retorno("Status"))
            lstFunci.Add(fun)
        End While

        retorno.Close()

        Return lstFunci

    End Function

    ''' <summary>
    ''' Returns the highest cod_funcionario for one store. Example: codes 3, 7 and 5 give 7. With no
    ''' rows the loop never runs and cont keeps its Integer default of 0.
    ''' </summary>
    Public Function GetUltimoCodigo(loja As Integer) As Integer Implements iFuncionario(Of Funcionario).GetUltimoCodigo
        Dim cont As Integer
        Dim da As New DAL.AcessoDados
        Dim sql As String = ""
        sql = "SELECT cod_funcionario FROM Funcionarios WHERE loja = " & loja & " ORDER BY cod_funcionario DESC LIMIT 1"
        Dim retorno As MySql.Data.MySqlClient.MySqlDataReader = da.ExecuteAndGetReader(sql)
        While retorno.Read
            cont = IIf(IsDBNull(retorno("cod_funcionario")), 0, retorno("cod_funcionario"))
        End While
        retorno.Close()
        Return cont
    End Function

    Public Function Salvar(obj As Funcionario) As Boolean Implements iFuncionario(Of Funcionario).Salvar
        Dim valores As New List(Of String)
        ' Index order here is what the SQL below depends on: loja 0, cpf 1, rg 2, nome 3, apelido
        ' 4, cargo 5, salario 6, admissao 7, demissao 8, status 9.
        valores.Add(obj.loja)
        valores.Add(Escapar(obj.cpf))
        valores.Add(Escapar(obj.rg))
        valores.Add(Escapar(obj.nome))
        valores.Add(Escapar(obj.apelido))
        ' Cargo code 0 becomes the bare word null. That is why {5} is left unquoted in both
        ' statements, so the column gets SQL NULL rather than the text 'null'.
        valores.Add(IIf(obj.cargo.cod = 0, "null", obj.cargo.cod))
        ' A decimal comma becomes a point so the literal reads as a number in SQL. Example:
        ' "1500,50" becomes "1500.50".
        valores.Add(Replace(obj.salario, ",", "."))
        valores.Add(Escapar(obj.admissao))
        valores.Add(Escapar(obj.demissao))
        valores.Add(Escapar(obj.status))

        Dim da As New DAL.AcessoDados
        'Insert
        Dim sql As New Text.StringBuilder

        If obj.acao = FlagAcao.Insert Then 'Inclusao
            sql.Append("INSERT INTO Funcionarios ")
            sql.Append("(cod_funcionario,loja,cpf,rg,nome,apelido,cod_cargo,salario,admissao,demissao,status) ")
            ' The code is concatenated into the format string before formatting. Only the
            ' remaining values come from the array.
            sql.AppendFormat("VALUES ('" & obj.cod & "', '{0}', '{1}', '{2}', '{3}', '{4}', {5}, '{6}', '{7}', '{8}', '{9}')", valores.ToArray())

        ElseIf obj.acao = FlagAcao.Update Then 'Update

            sql.Append("UPDATE Funcionarios SET ")
            sql.AppendFormat("loja = '{0}',cpf = '{1}',rg = '{2}',nome = '{3}',apelido = '{4}',cod_cargo = {5}, ", valores.ToArray())
            sql.AppendFormat("salario = '{6}',admissao = '{7}',demissao = '{8}',status = '{9}' ", valores.ToArray())
            ' The WHERE clause reuses index 0, so a row is matched by both code and store.
            sql.AppendFormat("where cod_funcionario = " & obj.cod & " and loja = '{0}' ", valores.ToArray())

        ElseIf obj.acao = FlagAcao.Delete Then 'Delete

            ' Deletion is a status update, not a row removal. Whatever status the caller set on
            ' obj is written for that code and store.
            sql.AppendFormat("UPDATE Funcionarios SET status = '{9}' WHERE cod_funcionario = " & obj.cod & " and loja = '{0}' ", valores.ToArray())
        End If

        da.ExecuteQuery(sql.ToString)

        ' The result is True on every path that reaches this line. It does not reflect how many
        ' rows were affected.
        Return True

    End Function

    Public Function Selecionar(cod As Integer) As Funcionario Implements iFuncionario(Of Funcionario).Selecionar

        Dim sql As New Text.StringBuilder

        ' SELECT * returns three status columns, one from each table. The aliases give the contact
        ' and address statuses their own names so they can be read separately below.
        sql.Append("SELECT *, t2.status AS status_contato, t3.status AS status_endereco FROM Funcionarios t1 ")
        ' LEFT JOINs keep the employee row even when no contact or address exists. In that case
        ' those columns come back as DBNull and take the defaults below.
        sql.Append("LEFT JOIN Contatos t2 ON t1.cod_funcionario = t2.cod_funcionario and t1.loja = t2.loja ")
        sql.Append("LEFT JOIN Enderecos t3 ON t1.cod_funcionario = t3.cod_funcionario and t1.loja = t3.loja ")
        ' Only the code is filtered, not the store. Several stores, contacts or addresses can
        ' therefore yield several rows. Each row overwrites the same object, so the last row read
        ' wins. With no rows, a blank Funcionario is returned.
        sql.AppendFormat("where t1.cod_funcionario = {0} ", cod)

        Dim da As New DAL.AcessoDados
        Dim retorno As MySql.Data.MySqlClient.MySqlDataReader = da.ExecuteAndGetReader(sql.ToString())

        Dim fun As New Funcionario

        While retorno.Read
            fun.cod = IIf(IsDBNull(retorno("cod_funcionario")), 0, retorno("cod_funcionario"))
            fun.loja = IIf(IsDBNull(retorno("Loja")), 0, retorno("Loja"))

            fun.cpf = IIf(IsDBNull(retorno("CPF")), 0, retorno("CPF"))
            fun.rg = IIf(IsDBNull(retorno("RG")), 0, retorno("RG"))
            fun.nome = IIf(IsDBNull(retorno("Nome")), 0, retorno("Nome"))
            fun.apelido = IIf(IsDBNull(retorno("Apelido")), 0, retorno("Apelido"))
            fun.cargo.cod = IIf(IsDBNull(retorno("cod_cargo")), 0, retorno("cod_cargo"))
            fun.salario = IIf(IsDBNull(retorno("Salario")), 0, retorno("Salario"))
            fun.admissao = IIf(IsDBNull(retorno("Admissao")), 0, retorno("Admissao"))
            fun.demissao = IIf(IsDBNull(retorno("Demissao")), 0, retorno("Demissao"))
            fun.status = IIf(IsDBNull(retorno("Status")), 0, retorno("Status"))

            'Contato
            fun.contato.cod = IIf(IsDBNull(retorno("cod_contato")), 0, retorno("cod_contato"))
            fun.contato.loja = IIf(IsDBNull(retorno("loja")), "", retorno("loja"))
            fun.contato.representante = IIf(IsDBNull(retorno("Representante")), "", retorno("Representante"))
            fun.contato.email = IIf(IsDBNull(retorno("Email")), "", retorno("Email"))
            fun.contato.telefone = IIf(IsDBNull(retorno("Telefone")), "", retorno("Telefone"))
            fun.contato.celular = IIf(IsDBNull(retorno("Celular")), "", retorno("Celular"))
            fun.contato.fax = IIf(IsDBNull(retorno("Fax")), "", retorno("Fax"))
            ' A missing contact or address gets status 1, while missing text fields get "".
            fun.contato.status = IIf(IsDBNull(retorno("status_contato")), 1, retorno("status_contato"))

            'Endereco
            fun.endereco.cod = IIf(IsDBNull(retorno("cod_endereco")), 0, retorno("cod_endereco"))
            fun.endereco.loja = IIf(IsDBNull(retorno("loja")), "", retorno("loja"))
            fun.endereco.cep = IIf(IsDBNull(retorno("Cep")), 0, retorno("Cep"))
            fun.endereco.tipo = IIf(IsDBNull(retorno("end_tipo")), "", retorno("end_tipo"))
            fun.endereco.logradouro = IIf(IsDBNull(retorno("Logradouro")), "", retorno("Logradouro"))
            fun.endereco.numero = IIf(IsDBNull(retorno("Numero")), 0, retorno("Numero"))
            fun.endereco.complemento = IIf(IsDBNull(retorno("Complemento")), "", retorno("Complemento"))
            fun.endereco.cidade = IIf(IsDBNull(retorno("Cidade")), "", retorno("Cidade"))
            fun.endereco.bairro = IIf(IsDBNull(retorno("Bairro")), "", retorno("Bairro"))
            fun.endereco.uf = IIf(IsDBNull(retorno("UF")), "", retorno("UF"))
            fun.endereco.status = IIf(IsDBNull(retorno("status_endereco")), 1, retorno("status_endereco"))
        End While

        retorno.Close()

        Return fun

    End Function

    Private Shared Function Escapar(valor As String) As String
        If valor Is Nothing Then Return Nothing
        ' Escapes quote and backslash characters so the value can sit inside a quoted SQL literal.
        ' Nothing passes through unchanged and formats as empty text.
        Return MySql.Data.MySqlClient.MySqlHelper.EscapeString(valor)
    End Function
End Class
