Imports System.IO
Imports System.Text
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Xunit
Imports Zalnomex.Common.AutoCad.Commands
Imports Zalnomex.Common.AutoCad.Shares

''' <summary>
''' Runs two add-in commands by typing their names into a document with SendCommand, which finds
''' each command through its CommandMethod attribute. The tests then check what each command leaves
''' behind. The migrate test checks layouts, page setups and the purge, audit and zoom lines echoed
''' to the command line. The recover test checks the script file written to the temp folder and the
''' SCRIPT line that runs it.
''' </summary>
Public Class CommandTests

    <Fact>
    Public Sub CCMigrateToVaultClearsPlottersAndPageSetups()
        ' NETLOAD: AutoCAD has the add-in's assembly loaded.
        Assert.NotNull(GetType(MigrateToVaultCommand))
        Dim doc = New AcadApplication().Documents.Add()
        AddPrinter(doc.Application)
        doc.Layouts.Add("Layout2").ConfigName = "PDF.pc3"
        doc.PlotConfigurations.Add("A3")
        doc.PlotConfigurations.Add("A4")

        doc.SendCommand("ccmigratetovault" & vbCr)

        Assert.All(doc.Layouts.Cast(Of AcadLayout), Sub(layout) Assert.Equal("None", layout.ConfigName))
        ' The three layouts are Model, the default Layout1 and the added Layout2, and every one
        ' now has the configuration None.
        Assert.Equal(3, doc.Layouts.Cast(Of AcadLayout).Count())
        Assert.Equal(0, doc.PlotConfigurations.Count)
        Assert.Contains("Command: (command ""-purge"" ""all"" ""*"" ""n"")", doc.Application.CommandLine)
        Assert.Contains("Command: (command ""_audit"" ""y"")", doc.Application.CommandLine)
        Assert.Contains("Command: (command ""zoom"" ""e"")", doc.Application.CommandLine)
    End Sub

    <Fact>
    Public Sub CCRecoverWritesANewScriptInTheTempFolderEachTime()
        Dim script = Path.Combine(Path.GetTempPath(), "recover.scr")
        Routing.FileFullnameToExecuteCommandOn = "C:\Drawings\My Plan.dwg"
        Dim doc = New AcadApplication().Documents.Add()

        doc.SendCommand("CCRecover" & vbCr)
        ' The command is sent twice, yet the file holds a single recover sequence, so each run
        ' overwrites the script instead of appending to it.
        doc.SendCommand("CCRecover" & vbCr)

        Dim nl = Environment.NewLine
        ' Backslashes in the drawing path become forward slashes, and the file is read as UTF-16,
        ' which is what Encoding.Unicode means.
        Assert.Equal("recover ""C:/Drawings/My Plan.dwg"" " & nl & "-purge all * n" & nl & "_audit y" & nl & "zoom e" & nl & "qsave " & nl & "close " & nl,
                     File.ReadAllText(script, Encoding.Unicode))
        Assert.Equal("Command: (command ""script"" """ & script.Replace("\", "/") & """)", doc.Application.CommandLine.Last())
    End Sub

End Class
