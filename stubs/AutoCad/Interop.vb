' A stand-in for AutoCAD (Autodesk.AutoCAD.Interop): not AutoCAD, only what the add-in calls. It holds a
' drawing in memory; it reads and writes no DWG file.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.Interop

    ''' <summary>
    ''' The application. CreateObject("AutoCAD.Application") makes one; the newest one is
    ''' ApplicationServices.Application.AcadApplication.
    ''' </summary>
    <ProgId("AutoCAD.Application")>
    Public Class AcadApplication

        Friend Shared Newest As AcadApplication

        Public Sub New()
            Documents = New AcadDocuments(Me)
            Newest = Me
        End Sub

        Public ReadOnly Property Documents As AcadDocuments
        Public Property ActiveDocument As AcadDocument
        Public Property Visible As Boolean
        Public ReadOnly Property HWND As Integer
        Public Property WindowLeft As Integer
        Public Property WindowTop As Integer
        Public Property Width As Integer
        Public Property Height As Integer

        ''' <summary>
        ''' What the command line showed, oldest first.
        ''' </summary>
        Public ReadOnly Property CommandLine As New List(Of String)

        ''' <summary>
        ''' The plotters a caller configures: each printer's papers, canonical name to local name.
        ''' "None" is always a printer, without papers.
        ''' </summary>
        Public ReadOnly Property Printers As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase) From {
            {"None", New Dictionary(Of String, String)}}

        Public ReadOnly Property PlotStyleTables As New List(Of String)

        ''' <summary>
        ''' Ends the application: its drawings close unsaved, and it is no longer the newest.
        ''' </summary>
        Public Sub Quit()
            Documents.Items.Clear()
            ActiveDocument = Nothing
            If Newest Is Me Then Newest = Nothing
        End Sub

        Friend Sub WriteLine(text As String)
            text = text.Trim()
            CommandLine.Add(text)
            Console.WriteLine(text)
        End Sub

        ''' <summary>
        ''' Echoes the text; a command registered with CommandMethod in a loaded assembly runs when
        ''' its name is typed, another single word is reported as unknown.
        ''' </summary>
        Friend Sub Execute(text As String)
            Dim typed = text.Trim()
            WriteLine("Command: " & typed)
            If typed = String.Empty OrElse typed.StartsWith("(") OrElse typed.Contains(" ") Then Return

            For Each assembly In AppDomain.CurrentDomain.GetAssemblies()
                Dim types As Type()
                Try
                    types = assembly.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                End Try
                For Each type In types
                    For Each method In type.GetMethods()
                        Dim command As CommandMethodAttribute
                        Try
                            command = method.GetCustomAttributes(GetType(CommandMethodAttribute), False).Cast(Of CommandMethodAttribute).FirstOrDefault()
                        Catch ex As FileNotFoundException
                            ' A method on a type that can't load here (WPF) is no command.
                            Continue For
                        End Try
                        If command IsNot Nothing AndAlso String.Equals(command.GlobalName, typed, StringComparison.OrdinalIgnoreCase) Then
                            Try
                                method.Invoke(If(method.IsStatic, Nothing, Activator.CreateInstance(type)), Nothing)
                            Catch ex As TargetInvocationException
                                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                            End Try
                            Return
                        End If
                    Next
                Next
            Next
            WriteLine(String.Format("Unknown command ""{0}"".  Press F1 for help.", typed.ToUpper()))
        End Sub
    End Class

    Public Class AcadDocuments
        Inherits AcadCollection(Of AcadDocument)

        Private ReadOnly _application As AcadApplication

        Friend Sub New(application As AcadApplication)
            _application = application
        End Sub

        ''' <summary>
        ''' A new drawing, unsaved, from the template if one is given.
        ''' </summary>
        Public Function Add(Optional template As String = Nothing) As AcadDocument
            Return Activate(New AcadDocument(_application, String.Empty, String.Format("Drawing{0}.dwg", Items.Count + 1)))
        End Function

        Public Function Open(name As String) As AcadDocument
            Return Activate(New AcadDocument(_application, name, System.IO.Path.GetFileName(name)))
        End Function

        Private Function Activate(document As AcadDocument) As AcadDocument
            Items.Add(document)
            _application.ActiveDocument = document
            Return document
        End Function

        Friend Sub Remove(document As AcadDocument)
            Items.Remove(document)
            If _application.ActiveDocument Is document Then _application.ActiveDocument = Items.LastOrDefault()
        End Sub
    End Class

    ''' <summary>
    ''' One drawing: its blocks (model space, paper spaces, block definitions, xrefs), layouts, page
    ''' setups, named dictionaries and system variables.
    ''' </summary>
    Public Class AcadDocument

        Private ReadOnly _variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(application As AcadApplication, fullName As String, name As String)
            Me.Application = application
            Me.FullName = fullName
            Me.Name = name
            Blocks = New AcadBlocks(Me)
            Layouts = New AcadLayouts(Me)
            PlotConfigurations = New AcadPlotConfigurations(Me)
            Dictionaries = New AcadDictionaries(Me)
            Plot = New AcadPlot(Me)
            ModelSpace = Blocks.Add("*Model_Space")
            PaperSpace = Blocks.Add("*Paper_Space")
            Layouts.Add("Model", ModelSpace)
            Layouts.Add("Layout1", PaperSpace)
            ' A Julian date, as AutoCAD keeps it.
            _variables("TDCREATE") = Date.Now.ToOADate() + 2415018.5
            _variables("TDINDWG") = 0.0
            _variables("EXTMIN") = New Double() {1.0E+20, 1.0E+20, 1.0E+20}
            _variables("EXTMAX") = New Double() {-1.0E+20, -1.0E+20, -1.0E+20}
            _variables("LIMMIN") = New Double() {0, 0}
            _variables("LIMMAX") = New Double() {420, 297}
            _variables("FILEDIA") = 1
            _variables("BACKGROUNDPLOT") = 2
        End Sub

        Public ReadOnly Property Application As AcadApplication
        Public ReadOnly Property FullName As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property Blocks As AcadBlocks
        Public ReadOnly Property Layouts As AcadLayouts
        Public ReadOnly Property PlotConfigurations As AcadPlotConfigurations
        Public ReadOnly Property Dictionaries As AcadDictionaries
        Public ReadOnly Property Plot As AcadPlot
        Public ReadOnly Property ModelSpace As AcadBlock
        Public ReadOnly Property PaperSpace As AcadBlock
        Public Property ActiveSpace As AcActiveSpace = AcActiveSpace.acModelSpace

        Public ReadOnly Property ActiveLayout As AcadLayout
            Get
                Return If(ActiveSpace = AcActiveSpace.acModelSpace, ModelSpace, PaperSpace).Layout
            End Get
        End Property

        Public Function GetVariable(name As String) As Object
            If Not _variables.ContainsKey(name) Then Throw New ArgumentException("Unknown system variable: " & name)
            Return _variables(name)
        End Function

        Public Sub SetVariable(name As String, value As Object)
            _variables(name) = value
        End Sub

        Public Sub SendCommand(command As String)
            Application.Execute(command)
        End Sub

        ''' <summary>
        ''' Leaves the file as it is; a read-only file can't be saved.
        ''' </summary>
        Public Sub Save()
            If New FileInfo(FullName).IsReadOnly Then Throw New Runtime.Exception("Can't save read-only file " & FullName)
        End Sub

        Public Sub Close(Optional saveChanges As Boolean = True)
            If saveChanges Then Save()
            Application.Documents.Remove(Me)
        End Sub

        Public Sub Regen(whichViewports As AcRegenType)
            Application.WriteLine("Regenerating model.")
        End Sub
    End Class

End Namespace
