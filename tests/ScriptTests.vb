Imports System.IO
Imports System.Text
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Xunit
Imports Zalnomex.Common.AutoCad.Services

''' <summary>
''' Checks AutocadService's script-based work on a drawing opened from disk: writing and sending
''' scripts, recovering a drawing, the standard clean-up and closing documents. Each script run
''' shows up as a SCRIPT line on the command line, which the tests read back as the last entry.
''' </summary>
Public Class ScriptTests

    Private ReadOnly _doc As AcadDocument
    Private ReadOnly _service As AutocadService

    Public Sub New()
        _doc = OpenDrawing()
        _service = New AutocadService(_doc.Application)
    End Sub

    <Fact>
    Public Sub RunScriptChecksInAndReopensTheActiveDrawing()
        Dim script = Path.Combine(Path.GetDirectoryName(GetType(AutocadService).Assembly.Location), "NewDrawing.scr")
        _service.RunScript()
        ' The script is run twice, yet the file holds one set of lines, so NewDrawing.scr, beside
        ' the service's assembly, is rewritten each time.
        _service.RunScript()

        ' The script checks the drawing in, refreshes, closes it without saving, reopens it by its
        ' full name and refreshes again.
        Assert.Equal({"vltcheckin ", "vltrefresh ", "close N ", "open """ & _doc.FullName & """ ", "vltrefresh "}, File.ReadAllLines(script))
        ' Unlike the other scripts, this path is sent with its backslashes kept.
        Assert.Equal("Command: (command ""SCRIPT"" """ & script & """)", _doc.Application.CommandLine.Last())
    End Sub

    <Fact>
    Public Sub RunScriptSendsTheScript()
        _service.RunScript(_doc, "C:\Scripts\plot.scr")
        Assert.Equal("Command: (command ""SCRIPT"" ""C:/Scripts/plot.scr"")", _doc.Application.CommandLine.Last())
    End Sub

    <Fact>
    Public Sub RecoverRunsARecoverScriptFromTheTempFolderAndReturnsTheActiveDocument()
        Dim script = Path.Combine(Path.GetTempPath(), "recover.scr")
        Assert.Same(_doc, _service.Recover(_doc, "C:\Drawings\old.dwg"))
        Assert.Equal("recover ""C:/Drawings/old.dwg"" " & Environment.NewLine, File.ReadAllText(script, Encoding.Unicode))
        ' After Recover, FILEDIA is 0, so the recover command in the script runs without a file
        ' dialog.
        Assert.Equal(0, _doc.GetVariable("FILEDIA"))
        Assert.Equal("Command: (command ""SCRIPT"" """ & script.Replace("\", "/") & """)", _doc.Application.CommandLine.Last())
    End Sub

    <Fact>
    Public Sub RunStandardCodeCleansTheDocument()
        AddPrinter(_doc.Application)
        _doc.ModelSpace.Layout.ConfigName = "PDF.pc3"
        _doc.PlotConfigurations.Add("A3")

        _service.RunStandardCode(_doc)

        Assert.Equal({"None", "None"}, _doc.Layouts.Cast(Of AcadLayout).Select(Function(l) l.ConfigName))
        Assert.Equal(0, _doc.PlotConfigurations.Count)
        ' The three clean-up commands run in this order: purge, audit, then zoom extents.
        Assert.Equal({"Command: (command ""-purge"" ""all"" ""*"" ""n"")", "Command: (command ""_audit"" ""y"")", "Command: (command ""zoom"" ""e"")"},
                     _doc.Application.CommandLine)
    End Sub

    <Fact>
    Public Sub CloseDocumentSavesAReadOnlyFileWhenAsked()
        Dim other = _doc.Application.Documents.Open(_doc.FullName)
        File.SetAttributes(_doc.FullName, FileAttributes.ReadOnly)

        ' Closing with False leaves the read-only flag in place. Closing with True clears the flag
        ' so the file can be saved, and both documents end up closed.
        _service.CloseDocument(other, False)
        Assert.True(New FileInfo(_doc.FullName).IsReadOnly)
        _service.CloseDocument(_doc, True)
        Assert.False(New FileInfo(_doc.FullName).IsReadOnly)
        Assert.Equal(0, _doc.Application.Documents.Count)
    End Sub

End Class
