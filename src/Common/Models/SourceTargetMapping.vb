Namespace Global.Zalnomex.Common.Models
    ''' <summary>
    ''' Both strings start as Nothing, because no constructor sets them.
    ''' </summary>
    Public Class SourceTargetMapping
        Public Property Source As String
        Public Property Target As String
    End Class
End Namespace
