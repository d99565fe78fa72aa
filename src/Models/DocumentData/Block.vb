' Holds a block's name and its prompt-value entries, both set to non-null defaults.
Namespace Models.DocumentData
Public Class Block
    Public Property Name As String = String.Empty

    Public Property PromtedEntrys As List(Of PromptedEntry) = New List(Of PromptedEntry)

End Class
End Namespace
