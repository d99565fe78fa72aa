' Pairs a prompt text with the value given for it, both empty by default.
Namespace Models.DocumentData
  Public Class PromptedEntry
    Public Property Prompt As String = String.Empty
    Public Property Value As String = String.Empty
  End Class
End Namespace
