' Classifies a lock-mode change as SaveAs when the global command name equals SAVEAS in any case,
' and as Save otherwise. It then finds the tracked entry keyed by the TDCREATE system variable
' read as a string. An unknown key gets a new entry that is not added to the list. A found entry
' marked canceled or skipped is removed from the caller's list but stays in SaveEntity.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Zalnomex.Common.Enums
Namespace Models
Public Class OnSaveAs

    Public Property SaveType As SaveType
    Public Property SaveEntity As SaveEntity

    Public Sub New(ByRef _saveEntities As List(Of SaveEntity), e As DocumentLockModeChangedEventArgs)
        Dim isGlobalSaveAs As Boolean = e.GlobalCommandName.ToUpper().Equals(Constants.CommandNames.SaveAs.ToUpper())
        SaveType = If(isGlobalSaveAs, SaveType.SaveAs, SaveType.Save)

        Dim currentDoc As String = CStr(Core.Application.GetSystemVariable(Constants.CommandNames.TdCreate))

        SaveEntity = _saveEntities.FirstOrDefault(Function(ent) ent.Id = currentDoc)
        If SaveEntity Is Nothing Then
            SaveEntity = New SaveEntity(currentDoc)
        Else
            If SaveEntity.Id = currentDoc Then
                If SaveEntity.Canceled OrElse SaveEntity.Skipped Then
                    _saveEntities.Remove(SaveEntity)
                End If
            End If
        End If
    End Sub
End Class
End Namespace
