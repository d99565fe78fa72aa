' A stand-in for AutoCAD (Autodesk.AutoCAD.ApplicationServices): not AutoCAD, only what the add-in
' calls. Its Document is the .NET view of the active AcadDocument.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Interop

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Public Shared ReadOnly Property AcadApplication As Object
            Get
                Return Interop.AcadApplication.Newest
            End Get
        End Property
    End Class

    Public Class Document
        Friend Sub New(document As AcadDocument)
            Database = New Database(document)
            Editor = New Editor(document)
            Name = If(document.FullName = String.Empty, document.Name, document.FullName)
        End Sub

        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As Editor
        Public ReadOnly Property Name As String

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property

        ''' <summary>
        ''' This stub ignores the three flags and runs the command at once, unlike AutoCAD, which
        ''' queues the string to run when its command line is next idle.
        ''' </summary>
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            Database.Document.SendCommand(command)
        End Sub
    End Class

    Public Class DocumentCollection
        Public ReadOnly Property MdiActiveDocument As Document
            Get
                Dim active = Interop.AcadApplication.Newest?.ActiveDocument
                Return If(active Is Nothing, Nothing, New Document(active))
            End Get
        End Property
    End Class

    Public Class DocumentLockModeChangedEventArgs
        Inherits EventArgs

        Public Sub New(globalCommandName As String)
            Me.GlobalCommandName = globalCommandName
        End Sub

        Public ReadOnly Property GlobalCommandName As String
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core

    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
        Public Shared ReadOnly Property MainWindow As New Window

        Public Shared Event Idle As EventHandler

        ''' <summary>
        ''' Raises Idle, as AutoCAD does when it has nothing to do.
        ''' </summary>
        Public Shared Sub RaiseIdle()
            RaiseEvent Idle(Nothing, EventArgs.Empty)
        End Sub

        Public Shared Function GetSystemVariable(name As String) As Object
            Return Interop.AcadApplication.Newest.ActiveDocument.GetVariable(name)
        End Function
    End Class

    Public Class Window
        ''' <summary>
        ''' In this stub the handle is always IntPtr.Zero, unlike AutoCAD, where it is the handle of
        ''' the main window.
        ''' </summary>
        Public ReadOnly Property Handle As IntPtr
    End Class

End Namespace
