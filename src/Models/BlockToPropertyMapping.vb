' Maps a block name to a property name; both start as empty strings, so they hold Nothing only if
' assigned it.
Namespace Models
Public Class BlockToPropertyMapping

    Public Property BlockName As String = String.Empty

    Public Property PropertyName As String = String.Empty

    Public Sub New()

    End Sub

    Public Sub New(mappedBlockName As String, mappedPropertyName As String)
        BlockName = mappedBlockName
        PropertyName = mappedPropertyName
    End Sub
End Class
End Namespace
