' Declares VaultService in the vault services namespace; it has no members, fields or state.
Namespace Global.Zalnomex.Common.Vault.Services
    Public Class VaultService
    End Class
End Namespace
