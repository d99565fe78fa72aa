Imports System.Windows.Forms

Namespace Global.Zalnomex.Common.Utils
    ''' <summary>
    ''' Lets a raw handle be passed where Windows Forms expects an IWin32Window, such as the owner
    ''' of a dialog.
    ''' </summary>
    Public Class WindowWrapper
        Implements IWin32Window

        Public Sub New(handle As IntPtr)
            Me.Handle = handle
        End Sub

        Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle
    End Class
End Namespace
