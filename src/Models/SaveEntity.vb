' Tracks the save outcome for one item by id, with Skipped and Canceled flags that stay false
' until set.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Namespace Models
  Public Class SaveEntity
    Public Id As String = String.Empty
    Public Skipped As Boolean = False
    Public Canceled As Boolean = False

    Sub New(id As String)
      Me.Id = id
    End Sub

  End Class


End Namespace
