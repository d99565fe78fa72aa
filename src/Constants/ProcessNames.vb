' Holds the AutoCAD executable's process name as a constant.
Namespace Constants
Public Class ProcessNames
    Public Const AutocadApplicationProcessName As String = "acad.exe"
End Class
End Namespace
