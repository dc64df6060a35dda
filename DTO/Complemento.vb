''' <summary>
''' Holds only a code, which Produto uses to point at a complemento.
''' </summary>
Public Class Complemento
    Public Property cod As Integer
End Class
