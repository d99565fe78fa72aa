Namespace Global.Zalnomex.Common.Vault.Models
    ''' <summary>
    ''' A border block, by name, that selects its print configuration.
    ''' </summary>
    Public Class Border
        Public Property Name As String
    End Class
End Namespace
