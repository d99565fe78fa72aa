Namespace Global.Zalnomex.Common.Vault.Enums
    ''' <summary>
    ''' Extents, the first member, is what an unset PrintRange holds.
    ''' </summary>
    Public Enum PrintRange
        Extents
        Limits
    End Enum
End Namespace
