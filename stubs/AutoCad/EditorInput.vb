' A stand-in for AutoCAD (Autodesk.AutoCAD.EditorInput): not AutoCAD, only what the add-in calls.
Imports Autodesk.AutoCAD.Interop

Namespace Autodesk.AutoCAD.EditorInput

    Public Class Editor
        Private ReadOnly _document As AcadDocument

        Friend Sub New(document As AcadDocument)
            _document = document
        End Sub

        Public Sub WriteMessage(message As String, ParamArray parameter() As Object)
            ' This stub trims the text and ends the line, unlike AutoCAD, which writes the text as
            ' given.
            _document.Application.WriteLine(String.Format(message, parameter))
        End Sub

        Public Sub Regen()
            _document.Regen(Interop.Common.AcRegenType.acActiveViewport)
        End Sub
    End Class

End Namespace
