' A stand-in for AutoCAD (Autodesk.AutoCAD.Runtime): not AutoCAD, only what the add-in calls.
Namespace Autodesk.AutoCAD.Runtime

    Public Enum CommandFlags
        Modal = 0
        Session = &H200000
    End Enum

    ''' <summary>
    ''' Registers a method as a command; AcadDocument.SendCommand runs it when its name is typed.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute

        Public Sub New(globalName As String, flags As CommandFlags)
            Me.GlobalName = globalName
            Me.Flags = flags
        End Sub

        Public ReadOnly Property GlobalName As String
        Public ReadOnly Property Flags As CommandFlags
    End Class

    Public Enum ErrorStatus
        NullObjectPointer
    End Enum

    Public Class Exception
        Inherits System.Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(status As ErrorStatus, message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
