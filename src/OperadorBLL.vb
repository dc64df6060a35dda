Imports DTO
Imports DAL
Imports MySql.Data.MySqlClient
Imports System.Text


''' <summary>
''' Operator records are saved, checked against a login and password, and listed through AcessoDados
''' using SQL built as text.
''' </summary>
Public Class OperadorBLL
    Implements iOperador(Of Operador)

    Public Sub Salvar(obj As Operador) Implements iOperador(Of Operador).Salvar

        Dim ls As New List(Of String)
        Dim bd As AcessoDados
        Dim sql As New StringBuilder


        ' Login, password and reminder are escaped and turned from Nothing into "", while status
        ' is added as it is.
        ls.Add(MySqlHelper.EscapeString(If(obj.login, "")))
        ls.Add(MySqlHelper.EscapeString(If(obj.senha, "")))
        ls.Add(MySqlHelper.EscapeString(If(obj.lembrete, "")))
        ls.Add(obj.status)


        bd = New AcessoDados

        ' Insert, update and delete share ls, and only insert and update use its four values.
        If obj.acao = FlagAcao.Insert Then
            ' Insert
            sql.Append("INSERT INTO Operadores ")
            sql.Append("(login,senha ,lembrete ,status) ")
            sql.AppendFormat("VALUES ('{0}', '{1}', '{2}', '{3}')", ls.ToArray)
        ElseIf obj.acao = FlagAcao.Update Then
            ' Update
            sql.Append("UPDATE Operadores SET ")
            sql.AppendFormat("login = '{0}',senha = '{1}',lembrete = '{2}',status = '{3}'", ls.ToArray)
            ' The key clause follows the SET list directly, restricting the update to the row with
            ' cod_operador equal to obj.cod.
            sql.AppendFormat("where cod_operador = " & obj.cod)
        ElseIf obj.acao = FlagAcao.Delete Then
            ' Delete
            sql.Append("DELETE from Operadores WHERE cod_operador= " & obj.cod & "")
        End If

        bd.ExecuteQuery(sql.ToString())

    End Sub

    ''' <summary>
    ''' A new Operador is always returned, even when no row matches login and senha; in that case
    ''' none of its fields are read from the table, and when several rows match, the last one read
    ''' sets the values.
    ''' </summary>
    Public Function ValidaSenha(login As String, senha As String) As Operador Implements iOperador(Of Operador).ValidaSenha
        Dim bd As AcessoDados = New AcessoDados
        Dim sql As String = ""
        sql = "select * from Operadores where login = '" & MySqlHelper.EscapeString(If(login, "")) & "' and senha ='" & MySqlHelper.EscapeString(If(senha, "")) & "' "
        Dim dr As MySqlDataReader = bd.ExecuteAndGetReader(sql)
        Dim obj As Operador = New Operador
        While dr.Read()
            obj.cod = IIf(IsDBNull(dr.Item("cod_operador")), 0, dr.Item("cod_operador"))
            obj.login = IIf(IsDBNull(dr.Item("login")), "", dr.Item("login"))
            obj.senha = IIf(IsDBNull(dr.Item("senha")), "", dr.Item("senha"))
            obj.lembrete = IIf(IsDBNull(dr.Item("lembrete")), "", dr.Item("lembrete"))
            ' A null status is read as 1.
            obj.status = IIf(IsDBNull(dr.Item("status")), 1, dr.Item("status"))
        End While
        dr.Close()
        Return obj
    End Function

    ''' <summary>
    ''' Runs an unfiltered select and returns every Operadores row, one new Operador per row.
    ''' </summary>
    Public Function Consultar(ByVal nome As String) As List(Of Operador) Implements iOperador(Of Operador).Consultar
        Dim bd As AcessoDados = New AcessoDados
        Dim sql As String
        sql = "Select * from Operadores"
        Dim dr As MySqlDataReader = bd.ExecuteAndGetReader(sql)
        Dim l As New List(Of Operador)
        Dim obj As Operador
        While dr.Read()
            obj = New Operador
            obj.cod = IIf(IsDBNull(dr.Item("cod_operador")), 0, dr.Item("cod_operador"))
            obj.login = IIf(IsDBNull(dr.Item("login")), "", dr.Item("login"))
            obj.senha = IIf(IsDBNull(dr.Item("senha")), "", dr.Item("senha"))
            obj.lembrete = IIf(IsDBNull(dr.Item("lembrete")), "", dr.Item("lembrete"))
            obj.status = IIf(IsDBNull(dr.Item("status")), 1, dr.Item("status"))
            l.Add(obj)
        End While
        dr.Close()
        Return l
    End Function

End Class
