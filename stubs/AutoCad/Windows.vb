' A stand-in for AutoCAD (Autodesk.Windows): not AutoCAD, only what the add-in calls.
Namespace Autodesk.Windows

    Public Class ComponentManager
        Public Shared ReadOnly Property ApplicationMenu As New ApplicationMenu
        Public Shared ReadOnly Property Ribbon As New RibbonControl
    End Class

    Public Class ApplicationMenu
        Public Event Opening As EventHandler(Of EventArgs)

        ''' <summary>
        ''' Raises Opening, as AutoCAD does when its application menu opens.
        ''' </summary>
        Public Sub RaiseOpening()
            RaiseEvent Opening(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class RibbonControl
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
    End Class

    Public Class RibbonTab
        Public ReadOnly Property Panels As New List(Of RibbonPanel)
    End Class

    Public Class RibbonPanel
    End Class

End Namespace
