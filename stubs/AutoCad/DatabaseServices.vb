' A stand-in for AutoCAD (Autodesk.AutoCAD.DatabaseServices): not AutoCAD, only what the add-in calls.
' Each object is a view of the drawing's AcadObject, so what one API writes, the other reads.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    Public Structure ObjectId
        Friend ReadOnly Target As Object

        Friend Sub New(target As Object)
            Me.Target = target
        End Sub

        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.Target Is b.Target
        End Operator

        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return a.Target IsNot b.Target
        End Operator
    End Structure

    Public Class Database
        Friend ReadOnly Document As AcadDocument

        Friend Sub New(document As AcadDocument)
            Me.Document = document
        End Sub

        Public ReadOnly Property TransactionManager As New TransactionManager

        Public ReadOnly Property Filename As String
            Get
                Return Document.FullName
            End Get
        End Property

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return New ObjectId(Document.Blocks)
            End Get
        End Property

        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                Return New ObjectId(If(Document.ActiveSpace = AcActiveSpace.acModelSpace, Document.ModelSpace, Document.PaperSpace))
            End Get
        End Property
    End Class

    Public NotInheritable Class SymbolUtilityServices
        Public Shared Function GetBlockModelSpaceId(db As Database) As ObjectId
            Return New ObjectId(db.Document.ModelSpace)
        End Function
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction
        End Function
    End Class

    ''' <summary>
    ''' Closes the objects it opened when it is disposed, as AutoCAD does when a transaction ends.
    ''' </summary>
    Public Class Transaction
        Implements IDisposable

        Private ReadOnly _opened As New List(Of DBObject)

        ''' <summary>
        ''' This stub ignores the mode, so an object opened ForRead can still be written, unlike
        ''' AutoCAD, which raises eNotOpenForWrite.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Dim opened = Open(id)
            _opened.Add(opened)
            Return opened
        End Function

        Private Function Open(id As ObjectId) As DBObject
            Select Case True
                Case TypeOf id.Target Is AcadBlocks
                    Return New BlockTable(DirectCast(id.Target, AcadBlocks))
                Case TypeOf id.Target Is AcadBlock
                    Return New BlockTableRecord(DirectCast(id.Target, AcadBlock))
                Case TypeOf id.Target Is AcadBlockReference
                    Return New BlockReference(DirectCast(id.Target, AcadBlockReference))
                Case TypeOf id.Target Is AcadAttributeReference
                    Return New AttributeReference(DirectCast(id.Target, AcadAttributeReference))
                Case TypeOf id.Target Is AcadAttribute
                    Return New AttributeDefinition(DirectCast(id.Target, AcadAttribute))
                Case Else
                    ' Other objects open as a plain Entity here, unlike AutoCAD, which opens each
                    ' object as its own type.
                    Return New Entity
            End Select
        End Function

        ''' <summary>
        ''' This stub writes each change at once and keeps it whether or not Commit is called,
        ''' unlike AutoCAD, where disposing an uncommitted transaction rolls its changes back.
        ''' </summary>
        Public Sub Commit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _opened.ForEach(Sub(o) o.IsClosed = True)
        End Sub
    End Class

    Public Class DBObject
        Friend IsClosed As Boolean

        ''' <summary>
        ''' Reading a closed object fails, as in AutoCAD.
        ''' </summary>
        Friend Sub AssertOpen()
            If IsClosed Then Throw New Runtime.Exception("eNotOpenForRead")
        End Sub

        ''' <summary>
        ''' A copy that no transaction closes; it reads the same drawing object.
        ''' </summary>
        Public Function Clone() As Object
            Return MemberwiseClone()
        End Function

        ''' <summary>
        ''' UpgradeOpen and DowngradeOpen do nothing in this stub, unlike AutoCAD, where they change
        ''' the mode the object is open in.
        ''' </summary>
        Public Sub UpgradeOpen()
        End Sub

        Public Sub DowngradeOpen()
        End Sub
    End Class

    Public Class Entity
        Inherits DBObject
    End Class

    Public Class BlockTable
        Inherits DBObject

        Private ReadOnly _blocks As AcadBlocks

        Friend Sub New(blocks As AcadBlocks)
            _blocks = blocks
        End Sub

        Default Public ReadOnly Property Item(key As String) As ObjectId
            Get
                Return New ObjectId(_blocks.Item(key))
            End Get
        End Property
    End Class

    Public Class BlockTableRecord
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)

        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"

        Private ReadOnly _block As AcadBlock

        Friend Sub New(block As AcadBlock)
            _block = block
        End Sub

        Public ReadOnly Property Name As String
            Get
                AssertOpen()
                Return _block.Name
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            AssertOpen()
            Return _block.Entities.Select(Function(e) New ObjectId(e)).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class BlockReference
        Inherits Entity

        Private ReadOnly _reference As AcadBlockReference

        Friend Sub New(reference As AcadBlockReference)
            _reference = reference
        End Sub

        Public ReadOnly Property BlockTableRecord As ObjectId
            Get
                AssertOpen()
                Return New ObjectId(_reference.Document.Blocks.Item(_reference.Name))
            End Get
        End Property

        Public ReadOnly Property AttributeCollection As IEnumerable(Of ObjectId)
            Get
                AssertOpen()
                Return _reference.Attributes.Select(Function(a) New ObjectId(a)).ToList()
            End Get
        End Property
    End Class

    Public Class AttributeReference
        Inherits Entity

        Private ReadOnly _attribute As AcadAttributeReference

        Friend Sub New(attribute As AcadAttributeReference)
            _attribute = attribute
        End Sub

        Public ReadOnly Property Tag As String
            Get
                AssertOpen()
                Return _attribute.TagString
            End Get
        End Property

        Public Property TextString As String
            Get
                AssertOpen()
                Return _attribute.TextString
            End Get
            Set(value As String)
                ' This stub does not check that the object is open, so the value can be written
                ' after its transaction is disposed, unlike AutoCAD.
                _attribute.TextString = value
            End Set
        End Property
    End Class

    Public Class AttributeDefinition
        Inherits Entity

        Private ReadOnly _attribute As AcadAttribute

        Friend Sub New(attribute As AcadAttribute)
            _attribute = attribute
        End Sub

        Public ReadOnly Property Tag As String
            Get
                AssertOpen()
                Return _attribute.TagString
            End Get
        End Property
    End Class

End Namespace
