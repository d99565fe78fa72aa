' Builds a snapshot of an open drawing: its creation variable, total editing time in seconds,
' path, file size and thumbnail, and asset summary. When asked, it saves the drawing first, so the
' size and thumbnail are read from the saved file. A Vault entity is attached only when a service
' is passed.
Imports System.IO
Imports Autodesk.AutoCAD.Interop
Imports Zalnomex.Common.AutoCad.Models.DocumentData
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace Models.DocumentData

  Public Class DocumentData
    Public Property InternalName As String = String.Empty
    Public Property Uptime As Double = -1
    Public Property FullName As String

    Public Property Physical As Physical
    Public Property Vault As Zalnomex.Common.Vault.Models.DocumentData.VaultEntity
    Public Property Assets As Assets


    Sub New(doc As AcadDocument, Optional vaultService As VaultService = Nothing, Optional save As Boolean = False, Optional createThumbNail As Boolean = False, Optional includeBlockData As Boolean = False)

      Me.InternalName = CStr(doc.GetVariable(Constants.CommandNames.TdCreate))
      ' TDINDWG holds editing time in days, so multiplying by 86400 gives seconds; 0.25 days
      ' becomes 21600.
      Me.Uptime = CDbl(doc.GetVariable("TDINDWG") * 86400)
      Me.FullName = doc.FullName
      If save Then
        ' Resetting the attributes to Normal clears read-only so Save can write the file.
        File.SetAttributes(doc.FullName, FileAttributes.Normal)
        doc.Save()
      End If

      Me.Physical = New AutoCad.Models.DocumentData.Physical(doc, createThumbNail)
      Me.Assets = New AutoCad.Models.DocumentData.Assets(doc, includeBlockData)
      If vaultService IsNot Nothing Then

        Me.Vault = New Zalnomex.Common.Vault.Models.DocumentData.VaultEntity(doc.FullName)

      End If

    End Sub

    ''' <summary>
    ''' Leaves Uptime at -1 and Physical, Vault and Assets as Nothing.
    ''' </summary>
    Sub New()

    End Sub

  End Class

End Namespace
