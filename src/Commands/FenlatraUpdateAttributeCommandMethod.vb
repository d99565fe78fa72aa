' Declares a class in the Commands namespace that has no members, so it adds no behavior.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Zalnomex.Common.AutoCad.Models
Imports Zalnomex.Common.AutoCad.Shares
Imports Autodesk.AutoCAD.Runtime

Namespace Commands
Public Class FenlatraUpdateAttributeCommandMethod

End Class
End Namespace
