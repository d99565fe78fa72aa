Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop
Imports Xunit
Imports Zalnomex.Common.AutoCad.Models
Imports Zalnomex.Common.AutoCad.Models.DocumentData
Imports Zalnomex.Common.AutoCad.Services
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Services

''' <summary>
''' Checks how AutocadService.GetThumbnail reads previews stored inside drawing files and what
''' DocumentData reports about a saved drawing. It also checks how OnSaveAs matches save events to
''' tracked drawings. Drawing files come from the Drawings helpers, which place a preview image of a
''' given type after a block of header data. In the DocumentData tests, block names, prefixes and
''' tags decide which blocks the report keeps.
''' </summary>
Public Class DocumentDataTests

    ''' <summary>
    ''' A 2x2 8-bit BMP without its file header: BITMAPINFOHEADER, 256-colour palette, then the rows
    ''' bottom up. Bottom row: red, green; top row: blue, black.
    ''' </summary>
    Private Shared Function IndexedBitmap() As Byte()
        ' BinaryWriter writes each Integer as four little-endian bytes and each Short as two,
        ' which is the layout the header fields take.
        Using stream = New MemoryStream(), writer = New BinaryWriter(stream)
            writer.Write(40) : writer.Write(2) : writer.Write(2)
            writer.Write(CShort(1)) : writer.Write(CShort(8))
            writer.Write(0) : writer.Write(8) : writer.Write(New Byte(15) {})
            Dim palette = New Byte(1023) {}
            palette(6) = 255 : palette(9) = 255 : palette(12) = 255
            writer.Write(palette)
            ' Each pixel row is padded to four bytes, because BMP rows are aligned on 4-byte
            ' boundaries.
            writer.Write(New Byte() {1, 2, 0, 0, 3, 0, 0, 0})
            Return stream.ToArray()
        End Using
    End Function

    Private Shared Function PngImage() As Byte()
        Using image = New Bitmap(2, 1), stream = New MemoryStream()
            image.SetPixel(1, 0, Color.Red)
            image.Save(stream, ImageFormat.Png)
            Return stream.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub GetThumbnailReadsBmpAndPngPreviews()
        ' Because the rows are stored bottom up, the bottom row appears at y = 1 and the top row
        ' at y = 0. Color.Lime is the pure green, not Color.Green.
        Dim bmp = AutocadService.GetThumbnail(OpenDrawing(WithPreview(2, IndexedBitmap())).FullName)
        Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(0, 1).ToArgb())
        Assert.Equal(Color.Lime.ToArgb(), bmp.GetPixel(1, 1).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(0, 0).ToArgb())

        Dim png = AutocadService.GetThumbnail(OpenDrawing(WithPreview(6, PngImage())).FullName)
        Assert.Equal(Color.Red.ToArgb(), png.GetPixel(1, 0).ToArgb())

        ' A preview of a type the reader does not handle gives Nothing rather than an exception.
        Assert.Null(AutocadService.GetThumbnail(OpenDrawing(WithPreview(3, New Byte(7) {})).FullName))
    End Sub

    ''' <summary>
    ''' Model space: TITLE (valid), GENINFO (an invalid name), GENBALLOON2 (an invalid prefix),
    ''' DIM (an invalid tag) and a reference without attributes. Layout1: GENINFO only.
    ''' </summary>
    <Fact>
    Public Sub DocumentDataReportsTheSavedDrawing()
        Dim doc = OpenDrawing(WithPreview(2, IndexedBitmap()))
        ' TDINDWG counts days, so 0.5 is the 43200 seconds expected as Uptime below.
        doc.SetVariable("TDINDWG", 0.5)
        For Each name In {"TITLE", "GENINFO", "GENBALLOON2", "DIM", "PLAIN"}
            Dim block = doc.Blocks.Add(name)
            If name <> "PLAIN" Then block.AddAttribute(If(name = "DIM", "STYLE", "NUMBER"), "1")
            doc.ModelSpace.InsertBlock(name)
        Next
        doc.PaperSpace.InsertBlock("GENINFO")
        ' The file is made read-only so the test can check that saving clears the flag.
        File.SetAttributes(doc.FullName, FileAttributes.ReadOnly)

        Dim data = New DocumentData(doc, New VaultService, save:=True, createThumbNail:=True, includeBlockData:=True)

        Assert.False(New FileInfo(doc.FullName).IsReadOnly)
        Assert.Equal(CStr(doc.GetVariable("TDCREATE")), data.InternalName)
        Assert.Equal(43200, data.Uptime)
        Assert.Equal(New FileInfo(doc.FullName).Length, data.Physical.Size)
        Assert.True(data.Physical.Thumbnail.IsValid)
        Assert.Equal(ImageFormat.Jpeg.Guid, Image.FromFile(doc.FullName & ".jpg").RawFormat.Guid)
        ' Only model space holds a valid block, so Layout1, with its lone GENINFO, is left out and
        ' a single layout remains.
        Dim layout = Assert.Single(data.Assets.Layouts)
        Assert.Equal("Model", layout.Name)
        Assert.Equal("TITLE", Assert.Single(layout.Blocks).Name)
        ' The count of 5 matches the five references in model space, whatever their names or tags.
        Assert.Equal(5, data.Assets.EntityCount)
        Assert.Equal(doc.FullName, data.Vault.FullName)
    End Sub

    <Fact>
    Public Sub DocumentDataWithoutPreviewOrVaultWritesTheErrorIcon()
        Dim doc = OpenDrawing()
        ' Without a preview, the thumbnail is the error icon: the file is still written to disk
        ' but marked invalid. With no Vault service passed, Vault stays Nothing.
        Dim data = New DocumentData(doc, createThumbNail:=True)
        Assert.False(data.Physical.Thumbnail.IsValid)
        Assert.True(File.Exists(data.Physical.Thumbnail.FullName))
        Assert.Null(data.Vault)
        Assert.Empty(data.Assets.Layouts)
    End Sub

    <Fact>
    Public Sub OnSaveAsTracksDrawingsByCreationTime()
        Dim doc = New AcadApplication().Documents.Add()
        Dim id = CStr(doc.GetVariable("TDCREATE"))
        Dim entities = New List(Of SaveEntity)

        ' With an empty list, a new SaveEntity is made, keyed by the drawing's TDCREATE value.
        Dim first = New OnSaveAs(entities, New DocumentLockModeChangedEventArgs("SAVEAS"))
        Assert.Equal(id, first.SaveEntity.Id)
        Assert.Equal(SaveType.SaveAs, first.SaveType)

        Dim kept = New SaveEntity(id)
        entities.Add(kept)
        ' A QSAVE whose id matches returns the stored entity and adds nothing to the list.
        Assert.Same(kept, New OnSaveAs(entities, New DocumentLockModeChangedEventArgs("QSAVE")).SaveEntity)
        Assert.Single(entities)

        kept.Canceled = True
        ' A canceled entity is still returned but is taken out of the list, and the lower-case
        ' command name matches too.
        Assert.Same(kept, New OnSaveAs(entities, New DocumentLockModeChangedEventArgs("saveas")).SaveEntity)
        Assert.Empty(entities)
    End Sub

End Class
