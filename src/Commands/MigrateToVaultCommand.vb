' Cleans up the active drawing by sending AutoLISP command strings: purge all named items without
' verifying each, audit with fixes, zoom to extents. It then sets each layout's plotter
' configuration name to None and deletes every plot configuration. The Session flag runs the
' command in the application context.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime

Namespace Commands
Public Class MigrateToVaultCommand
    <CommandMethod("CCMigrateToVault", CommandFlags.Session)>
    Public Sub MigrateToVault()

        Dim app = DirectCast(Application.AcadApplication, AcadApplication)

        ' Chr(34) wraps each word in double quotes so AutoLISP receives string arguments, and the
        ' trailing carriage return submits the expression.
        app.ActiveDocument.SendCommand("(command " & Chr(34) & "-purge" & Chr(34) & " " & Chr(34) & "all" & Chr(34) & " " & Chr(34) & "*" & Chr(34) & " " & Chr(34) & "n" & Chr(34) & ")" & vbCr)
        app.ActiveDocument.SendCommand("(command " & Chr(34) & "_audit" & Chr(34) & " " & Chr(34) & "y" & Chr(34) & ")" & vbCr)
        app.ActiveDocument.SendCommand("(command " & Chr(34) & "zoom" & Chr(34) & " " & Chr(34) & "e" & Chr(34) & ")" & vbCr)
        For Each layout As AcadLayout In app.ActiveDocument.Layouts


            layout.ConfigName = "None"
        Next
        For Each plotConfig As AcadPlotConfiguration In app.ActiveDocument.PlotConfigurations


            plotConfig.Delete()

        Next
    End Sub

End Class
End Namespace
