Imports System.IO
Imports Autodesk.AutoCAD.Interop
Imports Xunit

' The tests share AutoCAD's one active application and document, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drawings on the AutoCAD stand-in for the tests.
''' </summary>
Module Drawings

    ''' <summary>
    ''' A drawing file in a folder of its own, opened in a new application.
    ''' </summary>
    Function OpenDrawing(Optional content As Byte() = Nothing) As AcadDocument
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim drawing = Path.Combine(folder, "drawing.dwg")
        File.WriteAllBytes(drawing, If(content, New Byte(31) {}))
        Return New AcadApplication().Documents.Open(drawing)
    End Function

    ''' <summary>
    ''' A drawing file's bytes with a preview: the Int32 at byte 13 plus 20 points at the directory,
    ''' which holds the header-data entry, then the image entry of the given type; then their data.
    ''' The header data is 80 bytes of 255, which no image read may take for its own.
    ''' </summary>
    Function WithPreview(type As Byte, image As Byte()) As Byte()
        Using stream = New MemoryStream(), writer = New BinaryWriter(stream)
            writer.Write(New Byte(12) {})
            writer.Write(12)
            writer.Write(New Byte(14) {})
            writer.Write(CByte(2))
            writer.Write(CByte(1)) : writer.Write(51) : writer.Write(80)
            writer.Write(type) : writer.Write(131) : writer.Write(image.Length)
            writer.Write(Enumerable.Repeat(CByte(255), 80).ToArray())
            writer.Write(image)
            Return stream.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' A printer with two papers and a plot style table.
    ''' </summary>
    Sub AddPrinter(app As AcadApplication)
        app.Printers("PDF.pc3") = New Dictionary(Of String, String) From {{"ISO_A3", "A3 landscape"}, {"ISO_A4", "A4 portrait"}}
        app.PlotStyleTables.Add("mono.ctb")
    End Sub

End Module
