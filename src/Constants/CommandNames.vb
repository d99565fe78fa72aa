' Holds command names, and one system variable name, as string constants used when sending
' commands to AutoCAD or comparing the command that is running.
Namespace Constants
Public Class CommandNames
    Public Const VaultCheckIn As String = "vltcheckin"

    Public Const VaultCheckOut As String = "vltcheckout"

    Public Const VaultRefresh As String = "vltrefresh"

    Public Const FenlatraReload As String = "ccreload"

    Public Const FenlatraReload2 As String = "ccreload2"
    Public Const SaveAs As String = "SAVEAS"

    ''' <summary>
    ''' Used as a system variable name rather than a command: OnSaveAs reads it to get the key for
    ''' the current drawing.
    ''' </summary>
    Public Const TdCreate As String = "TDCREATE"

    Public Const Qsave As String = "qsave"

    Public Const CloseActiveDrawing As String = "close"

    Public Const RunScript As String = "script"

End Class
End Namespace
