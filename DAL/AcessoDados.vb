''' <summary>
''' Runs the BLL's SQL on the MySQL-dialect server. The connection string is the setting
''' LOJA_CONEXAO (an environment variable); without it, the database loja on this machine.
''' </summary>
Public Class AcessoDados

    Private Shared ReadOnly conexao As String =
        If(Environment.GetEnvironmentVariable("LOJA_CONEXAO"), "Server=localhost;Database=loja;User Id=loja;Password=loja")

    ''' <summary>
    ''' Runs a command that returns no rows. An empty sql (an acao outside 1 to 3) runs nothing.
    ''' </summary>
    Public Sub ExecuteQuery(sql As String, ParamArray parametros As MySqlParameter())
        If String.IsNullOrEmpty(sql) Then Return
        Using con As New MySqlConnection(conexao)
            Dim cmd As New MySqlCommand(sql, con)
            cmd.Parameters.AddRange(parametros)
            con.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The reader owns its connection: dr.Close() closes both.
    ''' </summary>
    Public Function ExecuteAndGetReader(sql As String, ParamArray parametros As MySqlParameter()) As MySqlDataReader
        Dim con As New MySqlConnection(conexao)
        Dim cmd As New MySqlCommand(sql, con)
        cmd.Parameters.AddRange(parametros)
        Try
            con.Open()
            Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            con.Close()
            Throw
        End Try
    End Function

End Class
