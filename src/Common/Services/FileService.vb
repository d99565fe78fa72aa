Imports System.IO

Namespace Global.Zalnomex.Common.Services
    Public Class FileService

        ''' <summary>
        ''' Deletes the file if it exists; a missing file is no error. Backslashes are taken as
        ''' separators on every system, as Mono's MONO_IOMAP takes them when a file is opened.
        ''' </summary>
        Public Shared Sub DeleteFile(fileName As String)
            fileName = fileName.Replace("\"c, Path.DirectorySeparatorChar)
            If File.Exists(fileName) Then File.Delete(fileName)
        End Sub

        ''' <summary>
        ''' The report's thumbnail JPEG beside the drawing: its full name with ".jpg" appended.
        ''' </summary>
        Public Shared Function GetReportThumbnailFullName(fileName As String) As String
            Return fileName & ".jpg"
        End Function

    End Class
End Namespace
