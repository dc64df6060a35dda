' Saves sales (Vendas) through AcessoDados and reads them back by order reference. Salvar copies
' the Venda's fields into a fixed-order list and escapes each non-null entry. It then builds SQL
' text for the action chosen by acao and runs it. GetVendaPorReferencia runs a join with Formas
' and maps each row into a new Venda. Each value's position in the list is its placeholder number
' in the SQL templates.
Imports DTO
Imports DAL
Imports System.Text
Imports MySql.Data.MySqlClient


Public Class VendasBLL
    Implements iVendas(Of Venda)

    Public Function Salvar(obj As Venda) As Boolean Implements iVendas(Of Venda).Salvar

        Dim _param As New List(Of String)
        Dim _acd As AcessoDados
        Dim _str As New StringBuilder

        ' Order matters: entry i fills placeholder {i} below, so loja is {0}, pago is {3} and
        ' troco is {8}.
        _param.Add(obj.loja)
        _param.Add(obj.data)
        _param.Add(obj.hora)
        ' Under some cultures decimal values print with a comma, and swapping it for a dot gives
        ' SQL a numeric literal, so 12,5 becomes 12.5.
        _param.Add(Replace(obj.pago.ToString, ",", "."))
        _param.Add(obj.forma.cod)
        _param.Add(Replace(obj.desconto.ToString, ",", "."))
        _param.Add(obj.caixa)
        _param.Add(obj.referencia)
        _param.Add(Replace(obj.troco, ",", "."))

        ' Null entries are skipped here and later format as empty text, which gives '' in the SQL.
        For i As Integer = 0 To _param.Count - 1
            If _param(i) IsNot Nothing Then
                _param(i) = MySqlHelper.EscapeString(_param(i))
            End If
        Next

        _acd = New AcessoDados

        With obj
            ' Any acao other than Insert, Update or Delete leaves the builder empty, so empty text
            ' reaches ExecuteQuery.
            If .acao = FlagAcao.Insert Then
                _str.Append("INSERT INTO Vendas ")
                ' desc is back-quoted because DESC is a MySQL keyword.
                _str.Append("(loja,data,hora,pago,cod_forma,`desc`,caixa,cod_pedido,troco) ")
                _str.AppendFormat("VALUES ( '{0}', '{1}', '{2}', '{3}', '{4}', '{5}', '{6}', '{7}', '{8}')", _param.ToArray)

            ElseIf .acao = FlagAcao.Update Then
                _str.Append("UPDATE Vendas SET ")
                ' Placeholder {0} (loja) is not used, so an update does not change the store
                ' column.
                _str.AppendFormat("data = '{1}',hora = '{2}',pago = '{3}',cod_forma = '{4}',", _param.ToArray)
                _str.AppendFormat("`desc` = '{5}',caixa = '{6}',cod_pedido = '{7}',troco = '{8}' ", _param.ToArray)
                _str.AppendFormat("where cod_venda = " & .cod)

            ElseIf .acao = FlagAcao.Delete Then
                _str.Append("DELETE from Carrinho WHERE cod_venda= " & .cod & "")
            End If
        End With


        _acd.ExecuteQuery(_str.ToString)

        ' The result is True whenever ExecuteQuery returns, and nothing it produces is checked.
        Return True
    End Function

    Function GetVendaPorReferencia(_referencia As Integer) As List(Of Venda) Implements iVendas(Of Venda).GetVendaPorReferencia
        Dim _acd As New AcessoDados
        Dim _strSQL As String = ""

        Dim _venda As Venda = Nothing
        Dim _vendas As List(Of Venda)
        Dim _reader As MySql.Data.MySqlClient.MySqlDataReader


        _vendas = New List(Of Venda)

        ' The left join keeps sales that have no matching Formas row, and their Nome then comes
        ' back null.
        _strSQL = "Select t1.*,t2.* from Vendas t1 left join Formas t2 on t1.cod_forma = t2.cod_forma where cod_pedido=" & _referencia
        _reader = _acd.ExecuteAndGetReader(_strSQL)

        ' Each row gets a new Venda, and a null column falls back to 0 or an empty string. A
        ' reference with no rows returns an empty list.
        While _reader.Read
            With _reader
                _venda = New Venda
                _venda.cod = IIf(IsDBNull(_reader("cod_venda")), 0, _reader("cod_venda"))
                _venda.funcionario.cod = IIf(IsDBNull(_reader("cod_funcionario")), 0, _reader("cod_funcionario"))
                _venda.data = IIf(IsDBNull(_reader("Data")), "", _reader("Data"))
                _venda.hora = IIf(IsDBNull(_reader("Hora")), "", _reader("Hora"))
                _venda.pago = IIf(IsDBNull(_reader("pago")), 0, _reader("pago"))
                _venda.forma.cod = IIf(IsDBNull(_reader("cod_forma")), 0, _reader("cod_forma"))
                _venda.forma.nome = IIf(IsDBNull(_reader("Nome")), 0, _reader("Nome"))
                _venda.desconto = IIf(IsDBNull(_reader("desc")), 0, _reader("desc"))
                _venda.caixa = IIf(IsDBNull(_reader("Caixa")), 0, _reader("Caixa"))
                _venda.referencia = IIf(IsDBNull(_reader("cod_pedido")), 0, _reader("cod_pedido"))
                _venda.troco = IIf(IsDBNull(_reader("troco")), 0, _reader("troco"))
                _vendas.Add(_venda)
            End With
        End While

        _reader.Close()

        Return _vendas
    End Function
End Class
