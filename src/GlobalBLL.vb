Module GlobalBLL
    ''' <summary>
    ''' These values are the acao codes that each Salvar tests.
    ''' </summary>
    Public Enum FlagAcao As Integer
        Insert = 1
        Update = 2
        Delete = 3
        NoAction = 0
    End Enum
End Module
