Namespace Global.Zalnomex.Common.Vault.Enums
    ''' <summary>
    ''' Fit, the first member, is what an unset ScaleMode holds.
    ''' </summary>
    Public Enum ScaleMode
        Fit
        Custom
    End Enum
End Namespace
