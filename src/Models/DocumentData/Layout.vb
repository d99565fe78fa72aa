' Holds a layout's name, its space (model by default) and the blocks placed on it.
Imports Autodesk.AutoCAD.Interop.Common

Namespace Models.DocumentData

  Public Class Layout

    Public Property Name As String = String.Empty
    Public Property Space As AcActiveSpace = AcActiveSpace.acModelSpace
    Public Property Blocks As New List(Of AutoCad.Models.DocumentData.Block)

  End Class

End Namespace
