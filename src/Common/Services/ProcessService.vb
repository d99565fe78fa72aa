Imports System.IO
Imports System.Threading
Imports Zalnomex.Common.AutoCad.Constants

Namespace Global.Zalnomex.Common.Services
    Public Class ProcessService

        ''' <summary>
        ''' Lets pending Windows Forms messages run for the given time.
        ''' </summary>
        Public Shared Sub ProcessEvents(seconds As Double)
            ' The deadline is fixed once, and the test comes at the end of the loop, so zero or
            ' negative seconds still run one pass.
            Dim endTime = Date.Now.AddSeconds(seconds)
            Do
                System.Windows.Forms.Application.DoEvents()
                ' The 10 ms pause stops the wait from spinning, so 0.5 seconds gives about 50
                ' passes or fewer.
                Thread.Sleep(10)
            Loop While Date.Now < endTime
        End Sub

        Public Shared Sub KillAutocad()
            ' GetProcessesByName expects a name without an extension, so the extension is stripped
            ' first.
            For Each autocadProcess In Process.GetProcessesByName(Path.GetFileNameWithoutExtension(ProcessNames.AutocadApplicationProcessName))
                autocadProcess.Kill()
            Next
        End Sub

    End Class
End Namespace
