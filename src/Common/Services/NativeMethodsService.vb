Namespace Global.Zalnomex.Common.Services
    Public Class NativeMethodsService

        ''' <summary>
        ''' Returns the id of the window's thread and writes the id of the owning process into
        ''' processId.
        ''' </summary>
        Public Declare Function GetWindowThreadProcessId Lib "user32.dll" (hWnd As IntPtr, ByRef processId As Integer) As Integer

    End Class
End Namespace
