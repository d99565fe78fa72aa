Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Xunit
Imports Zalnomex.Common.AutoCad.Services

''' <summary>
''' Checks AutocadService's attribute reading and writing on the TITLE block the constructor sets
''' up, with references in model space, in paper space and inside the NEST definition. Each test
''' gets a new document, so values written in one test are not seen in another. The calls differ in
''' which references they reach: the active space only, the whole database, or the active space
''' together with nested definitions. Names are passed in mixed case, and matching still succeeds.
''' </summary>
Public Class AttributeTests

    Private ReadOnly _doc As AcadDocument
    Private ReadOnly _active As Document

    ''' <summary>
    ''' Block TITLE (NUMBER, NAME): twice in model space, once in paper space, and once in the
    ''' definition of NEST, which model space holds.
    ''' </summary>
    Public Sub New()
        _doc = New AcadApplication().Documents.Add()
        Dim title = _doc.Blocks.Add("TITLE")
        title.AddAttribute("NUMBER", "1")
        title.AddAttribute("NAME", "plan")
        _doc.ModelSpace.InsertBlock("TITLE")
        _doc.ModelSpace.InsertBlock("TITLE")
        _doc.PaperSpace.InsertBlock("TITLE")
        _doc.Blocks.Add("NEST").InsertBlock("TITLE")
        _doc.ModelSpace.InsertBlock("NEST")
        ' The tests assume the core API's active document is the one just added; GetBlocks,
        ' GetActiveSpace and UpdateAttributesInDatabase take this Document rather than the
        ' AcadDocument.
        _active = Core.Application.DocumentManager.MdiActiveDocument
    End Sub

    ''' <summary>
    ''' Returns the first attribute's text, NUMBER, of each direct TITLE reference in a space or
    ''' block definition; references inside NEST are not seen from model space.
    ''' </summary>
    Private Function Numbers(space As AcadBlock) As String()
        Return space.Cast(Of AcadBlockReference).Where(Function(r) r.Name = "TITLE").
            Select(Function(r) CStr(DirectCast(r.GetAttributes(), Object())(0).TextString)).ToArray()
    End Function

    <Fact>
    Public Sub UpdateAttributesSetsEveryReferenceInTheActiveSpaceOnly()
        AutocadService.UpdateAttributes("title", "number", "42")
        ' Both direct model-space references read 42. The TITLE inside NEST keeps 1, even though
        ' NEST is inserted in model space.
        Assert.Equal({"42", "42"}, Numbers(_doc.ModelSpace))
        Assert.Equal({"1"}, Numbers(_doc.PaperSpace))
        Assert.Equal({"1"}, Numbers(_doc.Blocks.Item("NEST")))
    End Sub

    <Fact>
    Public Sub GetAttributesReadsTheFirstReferenceWithItsDefinitions()
        Dim attributes = AutocadService.GetAttributes("Title").ToList()
        Assert.Equal({"NUMBER", "NAME"}, attributes.Select(Function(a) a.Reference.Tag))
        Assert.Equal({"NUMBER", "NAME"}, attributes.Select(Function(a) a.Definition.Tag))
        Assert.Equal("plan", attributes(1).Reference.TextString)
        ' NEST has no attribute definitions of its own, so nothing is returned for it.
        Assert.Empty(AutocadService.GetAttributes("NEST"))
    End Sub

    <Fact>
    Public Sub GetBlocksListsTheReferencesOfTheActiveSpace()
        Dim blocks = AutocadService.GetBlocks(_active, AutocadService.GetActiveSpace(_active), "title")
        Assert.Equal(2, blocks.Count(Function(b) b.AttributeCollection.Any()))
        _doc.ActiveSpace = AcActiveSpace.acPaperSpace
        Assert.Equal(1, AutocadService.GetBlocks(_active, AutocadService.GetActiveSpace(_active), "title").Count())
    End Sub

    <Fact>
    Public Sub UpdateAttributesInDatabaseCountsNestedReferences()
        AutocadService.UpdateAttributesInDatabase(_active.Database, "TITLE", "NUMBER", "7")
        Assert.Equal({"7", "7"}, Numbers(_doc.ModelSpace))
        Assert.Equal({"7"}, Numbers(_doc.PaperSpace))
        Assert.Equal({"7"}, Numbers(_doc.Blocks.Item("NEST")))
        ' The 3 counts the two direct model-space references plus the one reached through NEST;
        ' for a count of 1 the message uses the singular "instance".
        Assert.Contains("Updated 3 instances of attribute NUMBER in the modelspace.", _doc.Application.CommandLine)
        Assert.Contains("Updated 1 instance of attribute NUMBER in the default paperspace.", _doc.Application.CommandLine)
    End Sub

    <Fact>
    Public Sub GetAttributesInBlockCollectsNestedReferencesAndWritesNothing()
        Dim modelSpace = AutocadService.GetActiveSpace(_active)
        Dim attributes = AutocadService.GetAttributesInBlock(modelSpace, "TITLE", "NUMBER", "7")
        ' Three TITLE references are reached, two direct and one through NEST, and each gives both
        ' tags in definition order, so six tags come back.
        Assert.Equal({"NUMBER", "NAME", "NUMBER", "NAME", "NUMBER", "NAME"}, attributes.Select(Function(a) a.Tag))
        ' Although 7 is passed as a value, the nested reference still reads 1, so this call writes
        ' nothing.
        Assert.Equal({"1"}, Numbers(_doc.Blocks.Item("NEST")))
    End Sub

End Class
