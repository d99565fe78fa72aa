Imports Autodesk.AutoCAD.Interop.Common
Imports Zalnomex.Common.Vault.Enums

Namespace Global.Zalnomex.Common.Vault.Models
    Public Class PrintConfigurationAutocad
        Public Property PlotStyleTable As String
        Public Property Printer As String
        Public Property AutoRotate As Boolean
        ''' <summary>
        ''' When unset, this is ac0degrees, and PrintRange and Scale likewise start as Extents and
        ''' Fit.
        ''' </summary>
        Public Property PlotRotation As AcPlotRotation
        Public Property PaperName As String
        Public Property PaperNameLandscape As String
        Public Property PaperNamePortrait As String
        Public Property PrintRange As PrintRange
        Public Property Scale As ScaleMode
        ''' <summary>
        ''' Starts as an empty list, never Nothing, so callers can add borders straight away.
        ''' </summary>
        Public Property Borders As New List(Of Border)
    End Class
End Namespace
