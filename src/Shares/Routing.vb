' Keeps one writable file path in a shared field for process-wide access.
Namespace Shares
    Public Class Routing

        Public Shared FileFullnameToExecuteCommandOn As String = "C:\Vault_WF\Designs\Example\AcadOld\Diagram\204-AB.DWG"

        Sub New()

        End Sub


    End Class

End Namespace
