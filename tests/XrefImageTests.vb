Imports System.IO
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Xunit
Imports Zalnomex.Common.AutoCad.Services
Imports Zalnomex.Common.Models

''' <summary>
''' Exercises AutocadService's xref and raster-image operations against a drawing opened fresh for
''' each test, since xUnit builds a new instance per test. The constructor plants four xrefs whose
''' paths and file presence differ. Each test calls one service method, then inspects the drawing's
''' block table, model space or image dictionary. Xrefs collects the names of blocks still flagged
''' as external references, so a deleted or bound xref drops out of it.
''' </summary>
Public Class XrefImageTests

    Private ReadOnly _doc As AcadDocument
    Private ReadOnly _folder As String
    Private ReadOnly _service As AutocadService

    ''' <summary>
    ''' Xrefs beside the drawing: OK (relative, its file there), GONE (relative, missing), ABS and
    ''' KEEP (absolute, missing). OK is inserted in the definition of block NEST, the others in
    ''' model space.
    ''' </summary>
    Public Sub New()
        _doc = OpenDrawing()
        _folder = Path.GetDirectoryName(_doc.FullName)
        Directory.CreateDirectory(Path.Combine(_folder, "xrefs"))
        ' An empty file is enough to make OK's file exist, which sets it apart from the missing
        ' ones.
        File.WriteAllText(Path.Combine(_folder, "xrefs", "ok.dwg"), "")
        _doc.Blocks.Add("NEST").AttachExternalReference("xrefs/ok.dwg", "OK")
        _doc.ModelSpace.AttachExternalReference("xrefs/gone.dwg", "GONE")
        _doc.ModelSpace.AttachExternalReference("C:\Missing\abs.dwg", "ABS")
        _doc.ModelSpace.AttachExternalReference("C:\Missing\keep.dwg", "KEEP")
        _service = New AutocadService(_doc.Application)
    End Sub

    Private Function Xrefs() As String()
        Return _doc.Blocks.Cast(Of AcadBlock).Where(Function(b) b.IsXRef).Select(Function(b) b.Name).ToArray()
    End Function

    <Fact>
    Public Sub DeleteMissingXrefsRemovesTheNamedOnesWhoseFileIsMissing()
        ' Names match by file name without regard to case, so ABS and GONE go while KEEP, which is
        ' not named, stays.
        _service.DeleteMissingXrefs(_doc, {"abs.dwg", "GONE.DWG"})
        Assert.Equal({"OK", "KEEP"}, Xrefs())
        Assert.Equal({"KEEP"}, _doc.ModelSpace.Cast(Of AcadBlockReference).Select(Function(r) r.Name))
        ' Without scanDeep, the insertion of OK inside NEST is left in place.
        Assert.Single(_doc.Blocks.Item("NEST").Cast(Of AcadEntity))

        ' An empty list is expected to remove every xref whose file is missing, which here is
        ' KEEP.
        _service.DeleteMissingXrefs(_doc, {})
        Assert.Equal({"OK"}, Xrefs())
    End Sub

    <Fact>
    Public Sub DeleteMissingXrefsScanningDeepErasesInsertionsInsideBlocks()
        ' With scanDeep, the insertion inside NEST is erased even though the OK definition
        ' remains.
        _service.DeleteMissingXrefs(_doc, {"ok.dwg"}, scanDeep:=True)
        Assert.Empty(_doc.Blocks.Item("NEST").Cast(Of AcadEntity))
        Assert.Contains("OK", Xrefs())
    End Sub

    <Fact>
    Public Sub BindXrefsBindsTheNamedOnes()
        ' The name matches ABS by a path fragment without extension or case, and a bound xref is
        ' no longer flagged as an xref.
        _service.BindXrefs(_doc, {"missing\abs"})
        Assert.Equal({"OK", "GONE", "KEEP"}, Xrefs())
    End Sub

    <Fact>
    Public Sub ChangeXrefPathsRepointsToFilesThatExist()
        Dim source = Path.Combine(_folder, "old")
        Dim target = Path.Combine(_folder, "new")
        Directory.CreateDirectory(target)
        File.WriteAllText(Path.Combine(target, "a.dwg"), "")
        _doc.ModelSpace.AttachExternalReference(Path.Combine(source, "a.dwg"), "A")
        _doc.ModelSpace.AttachExternalReference(Path.Combine(source, "b.dwg"), "B")

        _service.ChangeXrefPaths(_doc, {New SourceTargetMapping With {.Source = source, .Target = target}})

        Assert.Equal(Path.Combine(target, "a.dwg"), _doc.Blocks.Item("A").Path)
        ' B keeps its old path because new\b.dwg was never created.
        Assert.Equal(Path.Combine(source, "b.dwg"), _doc.Blocks.Item("B").Path)
    End Sub

    <Fact>
    Public Sub ImagesAreListedAndDeletedByName()
        Assert.Empty(_service.GetImages(_doc))
        ' Deleting before the image dictionary exists must not throw.
        _service.DeleteImages(_doc, {"photo"})

        Dim images = _doc.Dictionaries.Add("ACAD_IMAGE_DICT")
        images.AddObject("photo", "AcDbRasterImageDef")
        images.AddObject("plan", "AcDbRasterImageDef")
        Assert.Equal({"photo", "plan"}, _service.GetImages(_doc))

        ' Image names match without regard to case.
        _service.DeleteImages(_doc, {"PHOTO"})
        Assert.Equal({"plan"}, _service.GetImages(_doc))
    End Sub

End Class
