' A stand-in for AutoCAD (Autodesk.AutoCAD.Interop.Common): not AutoCAD, only what the add-in calls.
Imports System.IO
Imports Autodesk.AutoCAD.Interop

Namespace Autodesk.AutoCAD.Interop.Common

    Public Enum AcActiveSpace
        acPaperSpace = 0
        acModelSpace = 1
    End Enum

    Public Enum AcPlotScale
        acScaleToFit = 0
    End Enum

    Public Enum AcPlotType
        acExtents = 1
        acLimits = 2
    End Enum

    Public Enum AcPlotRotation
        ac0degrees = 0
        ac90degrees = 1
        ac180degrees = 2
        ac270degrees = 3
    End Enum

    Public Enum AcRegenType
        acActiveViewport = 0
    End Enum

    Public Class AcadObject
        ''' <summary>
        ''' The list that holds this object in its drawing; Delete takes it out.
        ''' </summary>
        Friend Owner As IList

        Public Property Document As AcadDocument

        Public Sub Delete()
            Owner.Remove(Me)
        End Sub
    End Class

    Public Class AcadEntity
        Inherits AcadObject
    End Class

    ''' <summary>
    ''' An attribute definition.
    ''' </summary>
    Public Class AcadAttribute
        Inherits AcadEntity
        Public Property TagString As String
        Public Property TextString As String
    End Class

    Public Class AcadAttributeReference
        Inherits AcadEntity
        Public Property TagString As String
        Public Property TextString As String
    End Class

    Public Class AcadBlockReference
        Inherits AcadEntity

        Friend ReadOnly Attributes As New List(Of AcadAttributeReference)

        Public Property Name As String
        Public Property XScaleFactor As Double = 1

        ''' <summary>
        ''' This stub always returns Name, unlike AutoCAD, where a dynamic block reference has an
        ''' anonymous Name and EffectiveName gives the block it was made from.
        ''' </summary>
        Public ReadOnly Property EffectiveName As String
            Get
                Return Name
            End Get
        End Property

        Public ReadOnly Property HasAttributes As Boolean
            Get
                Return Attributes.Any()
            End Get
        End Property

        Public Function GetAttributes() As Object
            Return Attributes.ToArray()
        End Function
    End Class

    ''' <summary>
    ''' An insertion of an xref; its path is its block's.
    ''' </summary>
    Public Class AcadExternalReference
        Inherits AcadBlockReference

        Public ReadOnly Property Path As String
            Get
                Return Document.Blocks.Item(Name).Path
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A block: a space, a block definition or an xref. Enumerates its entities.
    ''' </summary>
    Public Class AcadBlock
        Inherits AcadObject
        Implements IEnumerable

        Friend ReadOnly Entities As New List(Of AcadEntity)

        Public Property Name As String
        Public Property IsXRef As Boolean
        Public Property Path As String
        Public Property Layout As AcadLayout

        Public Function AddAttribute(tag As String, value As String) As AcadAttribute
            ' This stub takes only a tag and a value, unlike AutoCAD's AddAttribute, which also
            ' needs a height, a mode, a prompt and an insertion point.
            Return Add(New AcadAttribute With {.TagString = tag, .TextString = value})
        End Function

        ''' <summary>
        ''' The new reference gets an attribute reference for each attribute definition of the block.
        ''' </summary>
        Public Function InsertBlock(name As String, Optional xScale As Double = 1) As AcadBlockReference
            Dim definition = Document.Blocks.Item(name)
            Dim reference = If(definition.IsXRef, New AcadExternalReference, New AcadBlockReference)
            reference.Name = definition.Name
            reference.XScaleFactor = xScale
            For Each attribute In definition.Entities.OfType(Of AcadAttribute)()
                Dim attributeReference = New AcadAttributeReference With {.TagString = attribute.TagString, .TextString = attribute.TextString, .Document = Document}
                attributeReference.Owner = reference.Attributes
                reference.Attributes.Add(attributeReference)
            Next
            Return Add(reference)
        End Function

        Public Function AttachExternalReference(pathName As String, name As String) As AcadExternalReference
            If Document.Blocks.Find(name) Is Nothing Then
                Dim xref = Document.Blocks.Add(name)
                xref.IsXRef = True
                xref.Path = pathName
            End If
            Return DirectCast(InsertBlock(name), AcadExternalReference)
        End Function

        Private Function Add(Of T As AcadEntity)(entity As T) As T
            entity.Document = Document
            entity.Owner = Entities
            Entities.Add(entity)
            Return entity
        End Function

        ''' <summary>
        ''' Fails when the xref's file is missing; a relative path is taken from the drawing's folder.
        ''' </summary>
        Public Sub Reload()
            ' This stub only checks that the file exists and loads nothing, unlike AutoCAD, which
            ' reads the xref's content again from the file.
            Dim folder = System.IO.Path.GetDirectoryName(Document.FullName)
            If Not File.Exists(System.IO.Path.Combine(folder, Path)) Then Throw New Runtime.Exception("Xref file not found: " & Path)
        End Sub

        ''' <summary>
        ''' Removes the xref and its insertions from the drawing.
        ''' </summary>
        Public Sub Detach()
            For Each block As AcadBlock In Document.Blocks
                block.Entities.RemoveAll(Function(e) TypeOf e Is AcadBlockReference AndAlso DirectCast(e, AcadBlockReference).Name = Name)
            Next
            Delete()
        End Sub

        Public Sub Bind(bPrefixName As Boolean)
            ' This stub only clears IsXRef and ignores bPrefixName, unlike AutoCAD, which merges
            ' the xref's objects into the drawing and can prefix their names.
            IsXRef = False
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entities.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' A collection of the drawing. It enumerates a copy, since callers delete while they enumerate.
    ''' </summary>
    Public MustInherit Class AcadCollection(Of T)
        Implements IEnumerable

        Friend ReadOnly Items As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToList().GetEnumerator()
        End Function
    End Class

    Public Class AcadBlocks
        Inherits AcadCollection(Of AcadBlock)

        Private ReadOnly _document As AcadDocument

        Friend Sub New(document As AcadDocument)
            _document = document
        End Sub

        Public Function Item(name As String) As AcadBlock
            Dim block = Find(name)
            If block Is Nothing Then Throw New Runtime.Exception("Block not found: " & name)
            Return block
        End Function

        Friend Function Find(name As String) As AcadBlock
            Return Items.FirstOrDefault(Function(b) String.Equals(b.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Add(name As String) As AcadBlock
            Dim block = New AcadBlock With {.Name = name, .Document = _document, .Owner = Items}
            Items.Add(block)
            Return block
        End Function
    End Class

    ''' <summary>
    ''' A layout and its plot settings. ConfigName and StyleSheet take only the application's known
    ''' printers and plot style tables.
    ''' </summary>
    Public Class AcadLayout
        Inherits AcadObject

        Private _configName As String = "None"
        Private _styleSheet As String = String.Empty
        Private _numerator As Double = 1
        Private _denominator As Double = 1

        Public Property Name As String
        Public Property Block As AcadBlock
        Public Property UseStandardScale As Boolean = True
        Public Property StandardScale As AcPlotScale
        Public Property PlotWithPlotStyles As Boolean
        Public Property PlotRotation As AcPlotRotation
        ''' <summary>
        ''' An unset PlotType here is 0, which names no member in this stub, unlike AutoCAD, where 0
        ''' is acDisplay.
        ''' </summary>
        Public Property PlotType As AcPlotType
        Public Property CenterPlot As Boolean
        Public Property CanonicalMediaName As String = String.Empty

        Public Property ConfigName As String
            Get
                Return _configName
            End Get
            Set(value As String)
                If Not Document.Application.Printers.ContainsKey(value) Then Throw New Runtime.Exception("eInvalidInput: no printer " & value)
                _configName = value
            End Set
        End Property

        Public Property StyleSheet As String
            Get
                Return _styleSheet
            End Get
            Set(value As String)
                If Not Document.Application.PlotStyleTables.Contains(value, StringComparer.OrdinalIgnoreCase) Then Throw New Runtime.Exception("eInvalidInput: no plot style table " & value)
                _styleSheet = value
            End Set
        End Property

        Public Function GetCanonicalMediaNames() As Object
            Return Document.Application.Printers(ConfigName).Keys.ToArray()
        End Function

        Public Function GetLocaleMediaName(name As String) As String
            Return Document.Application.Printers(ConfigName)(name)
        End Function

        Public Sub SetCustomScale(numerator As Double, denominator As Double)
            _numerator = numerator
            _denominator = denominator
        End Sub

        Friend ReadOnly Property Scale As String
            Get
                Return If(UseStandardScale, StandardScale.ToString(), String.Format("{0}:{1}", _numerator, _denominator))
            End Get
        End Property
    End Class

    Public Class AcadLayouts
        Inherits AcadCollection(Of AcadLayout)

        Private ReadOnly _document As AcadDocument

        Friend Sub New(document As AcadDocument)
            _document = document
        End Sub

        ''' <summary>
        ''' A paper layout on a paper space block of its own.
        ''' </summary>
        Public Function Add(name As String) As AcadLayout
            Return Add(name, _document.Blocks.Add("*Paper_Space" & (Items.Count - 2)))
        End Function

        Friend Function Add(name As String, block As AcadBlock) As AcadLayout
            Dim layout = New AcadLayout With {.Name = name, .Block = block, .Document = _document, .Owner = Items}
            block.Layout = layout
            Items.Add(layout)
            Return layout
        End Function
    End Class

    ''' <summary>
    ''' A named page setup.
    ''' </summary>
    Public Class AcadPlotConfiguration
        Inherits AcadObject
        Public Property Name As String
    End Class

    Public Class AcadPlotConfigurations
        Inherits AcadCollection(Of AcadPlotConfiguration)

        Private ReadOnly _document As AcadDocument

        Friend Sub New(document As AcadDocument)
            _document = document
        End Sub

        Public Function Add(name As String) As AcadPlotConfiguration
            Dim configuration = New AcadPlotConfiguration With {.Name = name, .Document = _document, .Owner = Items}
            Items.Add(configuration)
            Return configuration
        End Function
    End Class

    ''' <summary>
    ''' A named dictionary; enumerates its objects.
    ''' </summary>
    Public Class AcadDictionary
        Inherits AcadObject
        Implements IEnumerable

        Private ReadOnly _objects As New List(Of AcadObject)
        Private ReadOnly _names As New Dictionary(Of AcadObject, String)

        Public Function AddObject(keyword As String, objectName As String) As AcadObject
            ' This stub ignores objectName and always creates a plain AcadObject, unlike AutoCAD,
            ' which creates an object of the named class.
            Dim entry = New AcadObject With {.Document = Document, .Owner = _objects}
            _objects.Add(entry)
            _names(entry) = keyword
            Return entry
        End Function

        Public Function GetName(obj As AcadObject) As String
            Return _names(obj)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _objects.ToList().GetEnumerator()
        End Function
    End Class

    Public Class AcadDictionaries
        Private ReadOnly _document As AcadDocument
        Private ReadOnly _dictionaries As New Dictionary(Of String, AcadDictionary)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(document As AcadDocument)
            _document = document
        End Sub

        Public Function Item(name As String) As AcadDictionary
            If Not _dictionaries.ContainsKey(name) Then Throw New Runtime.Exception("Dictionary not found: " & name)
            Return _dictionaries(name)
        End Function

        Public Function Add(name As String) As AcadDictionary
            _dictionaries(name) = New AcadDictionary With {.Document = _document}
            Return _dictionaries(name)
        End Function
    End Class

    ''' <summary>
    ''' Plots the active layout to the command line: layout, printer, paper, rotation, plot type and
    ''' scale.
    ''' </summary>
    Public Class AcadPlot
        Private ReadOnly _document As AcadDocument

        Friend Sub New(document As AcadDocument)
            _document = document
        End Sub

        Public Property QuietErrorMode As Boolean

        ''' <summary>
        ''' This stub only writes the settings to the command line, prints nothing, and ignores
        ''' QuietErrorMode, unlike AutoCAD, which sends the layout to the plot device.
        ''' </summary>
        Public Function PlotToDevice() As Boolean
            Dim layout = _document.ActiveLayout
            _document.Application.WriteLine(String.Format("Plot {0}: {1}, {2}, {3}, {4}, {5}", layout.Name, layout.ConfigName,
                layout.CanonicalMediaName, layout.PlotRotation, layout.PlotType, layout.Scale))
            Return True
        End Function
    End Class

End Namespace
