Namespace Global.Zalnomex.Common.Vault.Models.DocumentData
    Public Class VaultEntity

        ''' <summary>
        ''' The constructor sets FullName, but it can still be written afterwards.
        ''' </summary>
        Public Sub New(fullName As String)
            Me.FullName = fullName
        End Sub

        Public Property FullName As String
    End Class
End Namespace
