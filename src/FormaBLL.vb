' Reads and writes rows of the Formas table by building SQL text and passing it to AcessoDados.
' Consultar filters by a name fragment and maps each reader row onto a new Forma. Salvar uses the
' object's acao flag to choose an insert, an update or a status-only update. Text values go
' through Escapar before they are quoted into the SQL.
Imports DAL
Imports DTO
Imports MySql.Data
Imports MySql.Data.MySqlClient

Public Class FormaBLL
    Implements iForma(Of Forma)

    ''' <summary>
    ''' Nothing is returned unchanged; other text is escaped by MySqlHelper so it can sit inside a
    ''' quoted SQL literal.
    ''' </summary>
    Private Shared Function Escapar(valor As String) As String
        If valor Is Nothing Then Return Nothing
        Return MySqlHelper.EscapeString(valor)
    End Function

    Public Function Consultar(obj As Forma) As System.Collections.Generic.List(Of Forma) Implements iForma(Of Forma).Consultar
        Dim listaFormas As New List(Of Forma)
        Dim objFormas As New Forma

        ' The fragment can match anywhere in nome, so "ab" becomes like '%ab%'; a Nothing name
        ' concatenates as empty text, and '%%' then matches every non-null name.
        Dim SQL As String = "Select * from Formas where nome like '%" & Escapar(obj.nome) & "%'"

        Dim objAcessoDados As New AcessoDados
        Dim dtrFormas As MySqlDataReader = objAcessoDados.ExecuteAndGetReader(SQL)

        While dtrFormas.Read
            ' Null columns fall back to 0, empty text or status 1, so the DTO never receives
            ' DBNull.
            objFormas.cod = IIf(IsDBNull(dtrFormas("cod_Forma")), 0, dtrFormas("cod_Forma"))
            objFormas.nome = IIf(IsDBNull(dtrFormas("nome")), "", dtrFormas("nome"))
            objFormas.taxa = IIf(IsDBNull(dtrFormas("taxa")), "", dtrFormas("taxa"))
            objFormas.status = IIf(IsDBNull(dtrFormas("status")), 1, dtrFormas("status"))
            listaFormas.Add(objFormas)
            ' A new instance after each Add keeps the list entries from sharing one object.
            objFormas = New Forma
        End While

        dtrFormas.Close()
        Return listaFormas
    End Function

    Public Function Salvar(obj As Forma) As Boolean Implements iForma(Of Forma).Salvar
        Dim listaParametro As New List(Of String)

        Dim objAcessoDados As New AcessoDados
        Dim SQL As New Text.StringBuilder


        ' The order matters: these values become format slots 0, 1 and 2 in every branch below.
        listaParametro.Add(Escapar(obj.nome))
        listaParametro.Add(Escapar(obj.taxa))
        listaParametro.Add(Escapar(obj.status))

        If obj.acao = FlagAcao.Insert Then


            SQL.Append("INSERT INTO Formas ")
            SQL.Append("(nome,taxa,status) ")
            SQL.AppendFormat("VALUES ('{0}', '{1}', '{2}')", listaParametro.ToArray)

        ElseIf obj.acao = FlagAcao.Update Then
            SQL.Append("UPDATE Formas SET ")
            SQL.AppendFormat("nome = '{0}',taxa = '{1}', status = '{2}' ", listaParametro.ToArray)
            SQL.AppendFormat("where cod_forma = " & obj.cod & "", listaParametro.ToArray)
        ElseIf obj.acao = FlagAcao.Delete Then
            ' Delete keeps the row and writes only slot 2, the object's current status, for that
            ' key.
            SQL.AppendFormat("UPDATE Formas SET status = '{2}' WHERE cod_forma = " & obj.cod & "", listaParametro.ToArray)
        End If

        objAcessoDados.ExecuteQuery(SQL.ToString)
        ' True is returned whenever ExecuteQuery returns without throwing.
        Return True
    End Function

End Class
