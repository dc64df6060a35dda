''' <summary>
''' A row of a register's cart (caixa): the fields of Movimentacao, with venda.cod standing for
''' cod_venda where Movimentacao has cod_pedido.
''' </summary>
Public Class Carrinho
    Inherits Movimentacao
End Class
