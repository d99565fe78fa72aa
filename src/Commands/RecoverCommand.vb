' Writes a script into the temp folder that recovers the drawing at the routed path, purges,
' audits, zooms to extents, saves and closes it. The script is written one line at a time as
' UTF-16 text. The active document is then told to run it through the script command, so the steps
' run in the order they were appended.
Imports System.IO
Imports System.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Runtime
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.AutoCad.Shares
Namespace Commands
Public Class RecoverCommand
    <CommandMethod("CCRecover", CommandFlags.Session)>
    Public Sub Recover()
        Dim theFile = Path.Combine(Path.GetTempPath(), "recover.scr")
        ' Every later write appends, so without this delete the lines of an earlier run would stay
        ' in front of the new ones.
        FileService.DeleteFile(theFile)

        ' The path is quoted because a space in a script ends the input, so an unquoted path with
        ' spaces would be split into several answers.
        System.IO.File.AppendAllText(theFile, "recover " & Chr(34) & Routing.FileFullnameToExecuteCommandOn.Replace("\", "/") & Chr(34) & " " + Environment.NewLine, Encoding.Unicode)
        System.IO.File.AppendAllText(theFile, "-purge all * n" + Environment.NewLine, Encoding.Unicode)
        System.IO.File.AppendAllText(theFile, "_audit y" + Environment.NewLine, Encoding.Unicode)
        System.IO.File.AppendAllText(theFile, "zoom e" + Environment.NewLine, Encoding.Unicode)
        System.IO.File.AppendAllText(theFile, Constants.CommandNames.Qsave & " " + Environment.NewLine, Encoding.Unicode)
        System.IO.File.AppendAllText(theFile, Constants.CommandNames.CloseActiveDrawing & " " + Environment.NewLine, Encoding.Unicode)

        ' Forward slashes for the AutoLISP string below, where a backslash is an escape character.
        theFile = theFile.Replace("\", "/")
        Dim acadApp = DirectCast(Application.AcadApplication, AcadApplication)

        acadApp.ActiveDocument.SendCommand("(command " & Chr(34) & Constants.CommandNames.RunScript & Chr(34) & " " & Chr(34) & theFile & Chr(34) & ")" & vbCrLf)

    End Sub
End Class
End Namespace
