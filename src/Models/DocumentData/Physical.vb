' Records a drawing file's size on disk and can write a JPEG thumbnail to a report path. If
' reading the thumbnail fails, the system error icon is saved in its place and the thumbnail is
' left marked invalid.
Imports System.Drawing.Imaging
Imports System.IO
Imports Zalnomex.Common.Services

Namespace Models.DocumentData

  Public Class Physical
    Public Property Size As Long = 0
    Public Property CheckSum As Integer = 0
    Public Property Thumbnail As New Thumbnail

    Sub New(ByRef doc As Autodesk.AutoCAD.Interop.AcadDocument, Optional createThumbNail As Boolean = False)
      ' Chains to the path constructor so Size is read first; FileInfo.Length throws if the file
      ' does not exist.
      Me.New(doc.FullName)
      If createThumbNail Then
        Dim fname As String = FileService.GetReportThumbnailFullName(doc.FullName)
        FileService.DeleteFile(fname)
        ' Set before the Try, so FullName points at the file even when the fallback icon is
        ' written.
        Me.Thumbnail.FullName = fname
        Try
          Using image = AutoCad.Services.AutocadService.GetThumbnail(doc.FullName)
            image.Save(fname, ImageFormat.Jpeg)
          End Using
          Me.Thumbnail.IsValid = True
        Catch ex As Exception
          Using icon = System.Drawing.SystemIcons.Error.ToBitmap
            icon.Save(fname, ImageFormat.Jpeg)
          End Using
        End Try
      End If

    End Sub

    Sub New(fname As String)
      Me.Size = New FileInfo(fname).Length
    End Sub
    Sub New()

    End Sub
  End Class

End Namespace
