Imports System.IO
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Zalnomex.Common.AutoCad.Shares

''' <summary>
''' Plays AutoCAD's part on its stand-in: opens the drawing named first, then types each further
''' argument at the command line, as a user would.
''' Usage: Example.exe drawing.dwg [command ...]
''' </summary>
Module Program
    Sub Main(args As String())
        Dim app = New AcadApplication
        Dim drawing = Path.GetFullPath(args(0))
        app.Documents.Open(drawing)
        Routing.FileFullnameToExecuteCommandOn = drawing

        For Each typed As String In args.Skip(1)
            app.ActiveDocument.SendCommand(typed & vbCr)
        Next

        Dim doc = app.ActiveDocument
        For Each layout As AcadLayout In doc.Layouts
            Console.WriteLine("Layout {0}: printer {1}", layout.Name, layout.ConfigName)
        Next
        Console.WriteLine("Page setups: {0}", doc.PlotConfigurations.Count)
    End Sub
End Module
