' Declares ExtensionService in the extension services namespace; it has no members, fields or
' state.
Namespace Global.Zalnomex.Extension.Services
    Public Class ExtensionService
    End Class
End Namespace
