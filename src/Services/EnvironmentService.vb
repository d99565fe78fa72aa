' Hooks AutoCAD's application menu Opening event and its Idle event so that UI item creation runs
' later, once AutoCAD is ready, rather than inside the constructor. Only the first instance built
' in the process attaches the handlers, guarded by a shared flag. Each handler detaches itself the
' first time it fires, so each creation step runs at most once per session.
Imports Autodesk.Windows
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Interop

Namespace Services

    Public Class EnvironmentService

        Public Extension As Object
        Public ExtensionService As Zalnomex.Extension.Services.ExtensionService
        ''' <summary>
        ''' Shared across all instances: once set, later constructors skip registration, so the
        ''' handlers stay bound to the first instance created.
        ''' </summary>
        Private Shared _initialized As Boolean

        Sub New(app As AcadApplication, extension As Object, extensionService As Zalnomex.Extension.Services.ExtensionService, Optional ribbonTabNameProduct As String = "Zalnomex")
            Me.New(app, ribbonTabNameProduct)
            Me.Extension = extension
            Me.ExtensionService = extensionService
        End Sub

        Sub New(app As AcadApplication, Optional ribbonTabNameProduct As String = "Zalnomex")

            If (Not _initialized) Then
                AddHandler ComponentManager.ApplicationMenu.Opening, New EventHandler(Of EventArgs)(AddressOf ApplicationMenu_Opening)
                AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.Idle, AddressOf Application_OnIdle
                _initialized = True
            End If

        End Sub

        Private Sub Application_OnIdle(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Idle fires repeatedly, so the handler removes itself first to make quick access and
            ' ribbon creation run a single time.
            RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.Idle, AddressOf Application_OnIdle
            CreateQuickAccessItems()
            CreateRibbonItems()
        End Sub

        Private Sub ApplicationMenu_Opening(ByVal sender As Object, ByVal e As EventArgs)
            ' A new delegate to the same method on the same instance compares equal, so this
            ' removes the handler added in the constructor.
            RemoveHandler ComponentManager.ApplicationMenu.Opening, New EventHandler(Of EventArgs)(AddressOf ApplicationMenu_Opening)
            CreateApplicationItems()
        End Sub

        Public Sub AddToQuickAccess()


        End Sub

        Public Sub AddToRibbon()

        End Sub

        Public Sub AddToApplicationMenu()

        End Sub

        Private Sub CreateQuickAccessItems()

        End Sub

        Private Sub CreateApplicationItems()

        End Sub

        Private Sub CreateRibbonItems()
            For Each tab As Autodesk.Windows.RibbonTab In ComponentManager.Ribbon.Tabs
                For Each panel In tab.Panels

                Next
            Next

        End Sub

    End Class
End Namespace
