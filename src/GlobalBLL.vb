Module GlobalBLL
    ''' <summary>
    ''' These values match the acao codes tested in VendasBLL.Salvar.
    ''' </summary>
    Public Enum FlagAcao As Integer
        Insert = 1
        Update = 2
        Delete = 3
        NoAction = 0
    End Enum
End Module
