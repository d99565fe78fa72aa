' Pairs an attribute reference with its attribute definition in one object; the constructor stores
' both as given, and both properties stay settable.
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Models
Public Class AutocadBlockAttribute

    Public Sub New(ByVal attributeReference As AttributeReference, ByVal attributeDefinition As AttributeDefinition)
        Me.Reference = attributeReference
        Me.Definition = attributeDefinition
    End Sub

    Public Property Reference As AttributeReference

    Public Property Definition As AttributeDefinition
End Class
End Namespace
