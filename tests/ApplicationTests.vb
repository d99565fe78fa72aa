Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.Windows
Imports Xunit
Imports Zalnomex.Common.AutoCad.Services
Imports CoreApplication = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Checks that AutocadService starts an AutoCAD application from a template and closes its
''' drawings, and that EnvironmentService hooks its set-up only once per process. The start test
''' also checks the error text for a missing template. The last test counts event subscribers
''' through the Handlers helper, so it depends on its order of steps: build a service, raise the
''' events, then build a second service.
''' </summary>
Public Class ApplicationTests

    <Fact>
    Public Sub StartAutocadApplicationOpensTheTemplateAndPlacesTheWindow()
        Dim template = OpenDrawing().FullName
        Dim app = AutocadService.StartAutocadApplication(True, setStartPosition:=True, autocadTemplate:=template)

        Assert.True(app.Visible)
        Assert.Equal(1, app.Documents.Count)
        Assert.Equal(0, app.WindowLeft)
        ' The expected top is half the primary screen's height less 10, and the width is a third
        ' of its width; on a 1920 by 1080 screen that is 530 and 640.
        Assert.Equal(CInt(Screen.PrimaryScreen.Bounds.Height / 2 - 10), app.WindowTop)
        Assert.Equal(CInt(Screen.PrimaryScreen.Bounds.Width / 3), app.Width)

        Dim missing = Assert.Throws(Of Exception)(Sub() AutocadService.StartAutocadApplication(False, autocadTemplate:=template & ".missing"))
        Assert.Equal("Template missing " & template & ".missing", missing.Message)
    End Sub

    <Fact>
    Public Sub CloseAllFilesClosesEveryDrawing()
        Dim app = New AcadApplication
        app.Documents.Add()
        app.Documents.Add()
        AutocadService.CloseAllFiles(app)
        Assert.Equal(0, app.Documents.Count)
    End Sub

    ''' <summary>
    ''' Reads by reflection the private delegate field that Visual Basic keeps for an event, named
    ''' as the event plus "Event"; a Nothing target reads a Shared field, and no attached handler
    ''' gives 0.
    ''' </summary>
    Private Shared Function Handlers(owner As Type, target As Object, eventName As String) As Integer
        Dim field = owner.GetField(eventName & "Event", BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance)
        Dim handler = DirectCast(field.GetValue(target), [Delegate])
        Return If(handler Is Nothing, 0, handler.GetInvocationList().Length)
    End Function

    <Fact>
    Public Sub EnvironmentServiceHooksTheSetUpOncePerProcess()
        Dim idle = Function() Handlers(GetType(CoreApplication), Nothing, "Idle")
        Dim opening = Function() Handlers(GetType(ApplicationMenu), ComponentManager.ApplicationMenu, "Opening")
        ComponentManager.Ribbon.Tabs.Add(New RibbonTab)

        Dim service = New EnvironmentService(New AcadApplication)
        Assert.Equal(1, idle())
        Assert.Equal(1, opening())

        ' Raising each event once must unhook its handler, so both counts drop to zero; the second
        ' service must not hook again, which the sum of zero shows.
        CoreApplication.RaiseIdle()
        ComponentManager.ApplicationMenu.RaiseOpening()
        Assert.Equal(0, idle())
        Assert.Equal(0, opening())

        service = New EnvironmentService(New AcadApplication)
        Assert.Equal(0, idle() + opening())
    End Sub

End Class
