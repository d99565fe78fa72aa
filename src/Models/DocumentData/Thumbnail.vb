' Records where a thumbnail image was written and whether it rendered successfully.
Namespace Models.DocumentData
  Public Class Thumbnail
    Public Property IsValid As Boolean = False
    Public Property FullName As String = String.Empty
  End Class
End Namespace
