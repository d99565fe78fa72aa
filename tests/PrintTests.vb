Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Xunit
Imports Zalnomex.Common.AutoCad.Services
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models

''' <summary>
''' Checks AutocadService.PrintSimple and Print on a document with the PDF.pc3 printer, two papers
''' and a plot style table. Each test reads back the plot line that the last call writes to the
''' command line. Configuration builds a landscape and portrait pair for auto-rotation. The tests
''' show how the drawing's proportions, the print range, the active space and a matched border block
''' choose the paper, rotation, area and scale, and which missing pieces raise errors.
''' </summary>
Public Class PrintTests

    Private ReadOnly _doc As AcadDocument
    Private ReadOnly _service As AutocadService

    Public Sub New()
        _doc = New AcadApplication().Documents.Add()
        AddPrinter(_doc.Application)
        _service = New AutocadService(_doc.Application)
    End Sub

    ''' <summary>
    ''' With AutoRotate on, the drawing's proportions choose between PaperNameLandscape and
    ''' PaperNamePortrait.
    ''' </summary>
    Private Shared Function Configuration(Optional range As PrintRange = PrintRange.Extents) As PrintConfigurationAutocad
        Return New PrintConfigurationAutocad With {.PlotStyleTable = "mono.ctb", .Printer = "PDF.pc3", .AutoRotate = True,
            .PaperNameLandscape = "A3 landscape", .PaperNamePortrait = "A4 portrait", .PaperName = "A3 landscape", .PrintRange = range}
    End Function

    Private Function Plotted(configuration As PrintConfigurationAutocad) As String
        _service.PrintSimple(_doc, configuration)
        Return _doc.Application.CommandLine.Last()
    End Function

    <Fact>
    Public Sub PrintSimpleRotatesToTheDrawingsProportions()
        _doc.SetVariable("EXTMIN", New Double() {0, 0, 0})
        _doc.SetVariable("EXTMAX", New Double() {420, 297, 0})
        ' Extents of 420 by 297 are wider than tall, so the landscape paper ISO_A3 is chosen and
        ' plotted at 270 degrees.
        Assert.Equal("Plot Model: PDF.pc3, ISO_A3, ac270degrees, acExtents, acScaleToFit", Plotted(Configuration()))

        _doc.SetVariable("LIMMAX", New Double() {210, 297})
        ' Limits of 210 by 297 are taller than wide, so the portrait paper ISO_A4 is chosen with
        ' no rotation.
        Assert.Equal("Plot Model: PDF.pc3, ISO_A4, ac0degrees, acLimits, acScaleToFit", Plotted(Configuration(PrintRange.Limits)))

        _doc.ActiveSpace = AcActiveSpace.acPaperSpace
        Dim fixedPaper = Configuration(PrintRange.Limits)
        fixedPaper.AutoRotate = False
        fixedPaper.PlotRotation = AcPlotRotation.ac90degrees
        ' With AutoRotate off, PaperName and PlotRotation are used as given; in paper space the
        ' area plots as extents even though Limits was asked for.
        Assert.Equal("Plot Layout1: PDF.pc3, ISO_A3, ac90degrees, acExtents, acScaleToFit", Plotted(fixedPaper))
    End Sub

    <Fact>
    Public Sub PrintSimpleRejectsWhatItCannotPlot()
        ' Before any extents are set, the layout has no data, so the plot fails.
        Assert.Equal("Layout missing data.", Assert.Throws(Of Exception)(Sub() Plotted(Configuration())).Message)
        _doc.SetVariable("EXTMIN", New Double() {0, 0, 0})
        _doc.SetVariable("EXTMAX", New Double() {420, 297, 0})

        Dim config = Configuration()
        config.PaperNameLandscape = "A0"
        Assert.Equal("Paper not found: A0", Assert.Throws(Of Exception)(Sub() Plotted(config)).Message)
        config.Printer = "Plotter.pc3"
        ' Each change adds one more fault on top of the earlier ones, and each time a new message
        ' appears, so the plot style is checked before the printer and the printer before the
        ' paper.
        Assert.StartsWith("Failed set printer Plotter.pc3", Assert.Throws(Of Exception)(Sub() Plotted(config)).Message)
        config.PlotStyleTable = "color.ctb"
        Assert.StartsWith("Failed set plot style color.ctb", Assert.Throws(Of Exception)(Sub() Plotted(config)).Message)
    End Sub

    <Fact>
    Public Sub PrintTakesTheConfigurationOfTheBorderAndItsScale()
        _doc.Blocks.Add("FRAME")
        _doc.Blocks.Add("FRAME_A3")
        _doc.PaperSpace.InsertBlock("FRAME_A3")
        _doc.PaperSpace.InsertBlock("FRAME", 50)
        _doc.ActiveSpace = AcActiveSpace.acPaperSpace
        Dim other = Configuration()
        other.Borders.Add(New Border With {.Name = "FRAME_A1"})
        Dim matching = Configuration()
        matching.PaperName = "A4 portrait"
        matching.Scale = ScaleMode.Custom
        matching.Borders.Add(New Border With {.Name = "FRAME"})

        ' Print picks the configuration whose border block is in the layout: FRAME_A1 is absent
        ' while FRAME is present, and FRAME_A3 matches neither name. FRAME inserted at scale 50
        ' gives 1:50 under the custom scale, and the document is closed afterwards.
        _service.Print(_doc, {other, matching})
        Assert.Equal("Plot Layout1: PDF.pc3, ISO_A4, ac0degrees, acExtents, 1:50", _doc.Application.CommandLine.Last())
        Assert.Equal(0, _doc.Application.Documents.Count)

        Dim small = _doc.Application.Documents.Add()
        small.ActiveSpace = AcActiveSpace.acPaperSpace
        small.Blocks.Add("FRAME")
        small.PaperSpace.InsertBlock("FRAME", 0.5)
        _service.Print(small, {matching})
        ' A border inserted at 0.5 gives 2:1, the inverse of its insertion scale.
        Assert.Equal("Plot Layout1: PDF.pc3, ISO_A4, ac0degrees, acExtents, 2:1", _doc.Application.CommandLine.Last())
    End Sub

End Class
