' Drives AutoCAD in two ways. COM automation through AcadApplication and AcadDocument handles
' starting and quitting, printing, scripts, xrefs and images. The managed database API, through
' transactions on the active document, reads and writes block attributes. Printing takes the
' layout of the active space and sets its style table, printer, plot type, rotation, paper and
' scale before PlotToDevice, with SetPaperSizeByName and GetPlotScale as helpers. Commands sent to
' AutoCAD run asynchronously, so several methods poll SetVariable on FILEDIA until AutoCAD accepts
' it, send Enter or Escape keystrokes and throw after a fixed number of failures. Attribute and
' block readers return clones, because objects opened in a transaction close when it ends.
Imports System.IO
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Zalnomex.Common.AutoCad.Models
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models

Namespace Services
''' <summary>
''' Shared members need no instance. Instance members that read App, such as Recover, need the
''' constructor that takes an AcadApplication.
''' </summary>
Public Class AutocadService
    ''' <summary>
    ''' This is the COM application Recover uses to reach the active document after a script has
    ''' opened another drawing. Only the constructor that takes an application sets it.
    ''' </summary>
    Public App As AcadApplication

    ''' <summary>
    ''' Refers to this object when it is built with an application. After the parameterless
    ''' constructor it stays Nothing, and so does Instance.
    ''' </summary>
    Private WithEvents _instance As AutocadService

    Public ReadOnly Property Instance As AutocadService
        Get
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Leaves App and Instance as Nothing, so on such an object only members that take their
    ''' document as an argument can work.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal app As AcadApplication)
        Me.App = app
        _instance = Me
    End Sub

    Public Shared Function DisposeAutocadApplication()
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the preview image stored inside a drawing file without opening the drawing in AutoCAD.
    ''' The file is shared for reading and writing, so a drawing held open elsewhere can still be
    ''' read. Returns Nothing when no usable preview entry is found.
    ''' </summary>
    Public Shared Function GetThumbnail(fileName As String) As System.Drawing.Bitmap
        Using fs = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using br = New BinaryReader(fs)

                ' The Int32 stored at byte 13, plus 20, is where the preview section starts. Its
                ' first byte is the number of entries.
                fs.Seek(13, SeekOrigin.Begin)
                fs.Seek(20 + br.ReadInt32(), SeekOrigin.Begin)
                Dim previews As Byte = br.ReadByte()
                ' A count of 0 or 1 returns Nothing before any entry is read.
                If previews <= 1 Then
                    Return Nothing
                End If
                ' Each entry is 9 bytes: a type byte, then an Int32 offset and an Int32 length of
                ' its data in the file. Entries of other types are skipped. The first entry of
                ' type 2, 3 or 6 ends the search, so the seeks below never disturb a later entry
                ' read.
                For i = 1 To previews
                    Dim type As Byte = br.ReadByte()
                    Dim offset As Integer = br.ReadInt32()
                    Dim length As Integer = br.ReadInt32()

                    If type = 2 Then
                        ' bpp and the image size are read from the BITMAPINFOHEADER at the
                        ' data's offset, at bytes 14 and 20 of it.
                        fs.Seek(offset, SeekOrigin.Begin)
                        br.ReadBytes(14)
                        Dim bpp As UShort = br.ReadUInt16()
                        br.ReadBytes(4)
                        Dim colors As UInteger = br.ReadUInt32()

                        ' Rewinds to the start of the data, so the whole block, header included,
                        ' becomes the bitmap body.
                        fs.Seek(offset, SeekOrigin.Begin)
                        Dim bitmap As Byte() = br.ReadBytes(length)

                        ' Palette size in bytes is 4 per colour at 8 bits per pixel or fewer, and
                        ' none above that. For 8 bpp this is 4 * 256 = 1024; for 24 bpp it is 0.
                        Dim size As UInteger = If(bpp < 9, 4 * CUInt(Math.Pow(2, bpp)), 0)

                        Using ms = New MemoryStream()
                            Using bw = New BinaryWriter(ms)
                                ' Writes a 14-byte file header (2 + 4 + 2 + 2 + 4 bytes) in front
                                ' of the data read above, so System.Drawing can load the stream as
                                ' a bitmap file. At 8 bpp the last header field is 54 + 1024 =
                                ' 1078.
                                bw.Write(CUShort(19778))
                                bw.Write(54UI + size + colors)
                                bw.Write(CUShort(0))
                                bw.Write(CUShort(0))
                                bw.Write(54UI + size)
                                bw.Write(bitmap)
                                ms.Position = 0
                                ' A GDI+ bitmap built on a stream needs that stream for its whole
                                ' life. A copy is returned, and the stream-backed bitmap is
                                ' disposed along with the streams.
                                Using preview = New System.Drawing.Bitmap(ms)
                                    Return New System.Drawing.Bitmap(preview)
                                End Using
                            End Using
                        End Using
                    End If
                    If type = 6 Then

                        ' With the file stream positioned at the data, the copy holds everything
                        ' from there to the end of the file, which Image.FromStream then decodes.
                        fs.Seek(offset, SeekOrigin.Begin)
                        Using ms = New MemoryStream()
                            fs.CopyTo(ms, offset)
                            ms.Position = 0
                            Using preview = System.Drawing.Image.FromStream(ms)
                                Return New System.Drawing.Bitmap(preview)
                            End Using
                        End Using
                    End If
                    If type = 3 Then
                        Return Nothing
                    End If
                Next
            End Using
        End Using

        ' Reached when there is more than one entry but none has type 2, 3 or 6.
        Return Nothing
    End Function

    ''' <summary>
    ''' Closes every open drawing without saving and then quits the given instance. The process id
    ''' is read from the main window handle first, so the process can still be killed if closing or
    ''' quitting raises an AutoCAD runtime exception.
    ''' </summary>
    Public Shared Sub DisposeAutoCad(app As AcadApplication, Optional raiseError As Boolean = False)
        Dim pid As Integer
        Try

            ' With no application, it returns before any window or process lookup.
            If app Is Nothing Then Return
            NativeMethodsService.GetWindowThreadProcessId(New IntPtr(app.HWND), pid)
            Dim proc = Process.GetProcessById(pid)
            Try
                CloseAllFiles(app)
                app.Quit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                proc.Kill()
            End Try

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions are handled here, and they are rethrown wrapped only
            ' when raiseError is True. Other exception types propagate unchanged.
            If raiseError Then
                Throw New Exception("Failed close autocad: " & ex.Message)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns a visible AutoCAD application, either attached to a running one or newly started. It
    ''' can also open a drawing from a template and place the window. startAutocadClassId is the COM
    ''' class name used for both attaching and creating.
    ''' </summary>
    Public Shared Function StartAutocadApplication(tryGetActiveInstance As Boolean,
                                             Optional setStartPosition As Boolean = False,
                                             Optional killAllAutocadInstancesIfStartError As Boolean = False,
                                             Optional autocadTemplate As String = Nothing,
                                             Optional startAutocadClassId As String = "autocad.application") _
                                             As AcadApplication
        Try
            Dim app As AcadApplication
            app = Nothing
            ' Attaches to a running instance when asked. On failure it waits a second and falls
            ' through to creating one.
            If tryGetActiveInstance Then
                Try
                    app = DirectCast(GetObject(Nothing, startAutocadClassId), AcadApplication)
                    app.Visible = True
                Catch ex As Exception
                    Thread.Sleep(1000)
                End Try
            End If

            If app Is Nothing Then
                Try
                    ' CreateObject starts a new instance, and the two-second pause comes before it
                    ' is made visible. On success the code jumps past the polling loop. Any
                    ' failure is swallowed, and the loop below tries to attach instead.
                    app = DirectCast(CreateObject(startAutocadClassId), AcadApplication)
                    Thread.Sleep(2000)
                    app.Visible = True
                    GoTo started
                Catch ex As Exception
                End Try
            End If
            ' Polls for up to 15 seconds for an instance that is still registering. After 15
            ' failures app is still Nothing, which fails the start.
            For i = 1 To 15

                Try
                    app = DirectCast(GetObject(Nothing, startAutocadClassId), AcadApplication)
                    app.Visible = True
                    Exit For
                Catch ex As Exception
                    Thread.Sleep(1000)
                End Try
            Next
            ' This runtime exception is caught by the outer handler, which may kill all AutoCAD
            ' processes and then rethrows it wrapped.
            If app Is Nothing Then Throw New Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NullObjectPointer, "No instance of " & startAutocadClassId)
started:
            app.Visible = True

            ' The template is used only when no drawing is open, so an attached instance keeps its
            ' drawings. A missing template throws a plain Exception, which the outer handler does
            ' not catch, so it is not wrapped.
            If Not _
                    String.IsNullOrWhiteSpace(autocadTemplate) Then
                If Not File.Exists(autocadTemplate) Then _
                   Throw New Exception(String.Format("Template missing {0}", autocadTemplate))

                If app.Documents.Count = 0 Then app.Documents.Add(autocadTemplate)

                ' A short pause after the template step, before the window is placed.
                Thread.Sleep(500)
            End If

            ' Places the window at the left edge, in the lower half of the primary screen. On a
            ' 1920 by 1080 screen: top 1080 / 2 - 10 = 530, width 1920 / 3 = 640, height 1080 / 2
            ' - 20 = 520.
            If setStartPosition Then
                app.WindowLeft = 0
                app.WindowTop = CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 2 - 10)
                app.Width = CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 3)
                app.Height = CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 2 - 20)
            End If

            Return app

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions reach here, including the one thrown when no
            ' instance could be obtained.
            If killAllAutocadInstancesIfStartError Then ProcessService.KillAutocad()
            Throw New Exception("Unable to start AutoCAD: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the named attribute on every matching block reference placed directly in the active
    ''' space of the active document. Block names and tags are compared ignoring case. References
    ''' nested inside other block definitions are not visited.
    ''' </summary>
    Public Shared Sub UpdateAttributes(blockName As String, attbName As String, attbValue As String)
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument

        Dim btr As BlockTableRecord
        Using tr As Transaction = doc.TransactionManager.StartTransaction()

            Dim inSpace As ObjectId = GetActiveSpace(doc)

            btr = CType(tr.GetObject(inSpace, OpenMode.ForRead), BlockTableRecord)

            For Each entityId In btr
                ' Entities that are not block references are skipped. For references, the name of
                ' their definition is what gets compared.
                Dim entity As Entity = TryCast(tr.GetObject(entityId, OpenMode.ForRead), Entity)
                If entity IsNot Nothing Then

                    Dim blockReference As BlockReference = TryCast(entity, BlockReference)
                    If blockReference IsNot Nothing Then
                        Dim blockDef As BlockTableRecord =
                                TryCast(tr.GetObject(blockReference.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)

                        If blockDef.Name.ToUpper = blockName.ToUpper Then
                            For Each arId As ObjectId In blockReference.AttributeCollection

                                Dim attRef As AttributeReference = TryCast(tr.GetObject(arId, OpenMode.ForRead), AttributeReference)

                                If Not (attRef Is Nothing) Then

                                    If attRef.Tag.ToUpper = attbName.ToUpper Then
                                        ' The attribute was opened for read, so it must be
                                        ' upgraded to write before its text can change.
                                        attRef.UpgradeOpen()
                                        ' Change the text here
                                        attRef.TextString = attbValue

                                        ' Important: close the object (switch it back to read mode)
                                        attRef.DowngradeOpen()
                                    End If
                                End If

                            Next
                        End If
                    End If
                End If
            Next

            ' Without the commit, the transaction is aborted when disposed and the new text is
            ' lost.
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the attributes of the first reference of the named block in the active space, each
    ''' paired with its definition. The block name is compared ignoring case, and the result is an
    ''' empty array when no reference matches.
    ''' </summary>
    Public Shared Function GetAttributes(blockName As String) As IEnumerable(Of AutocadBlockAttribute)

        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument

        Dim inSpace As ObjectId = GetActiveSpace(doc)

        Dim attributes As New List(Of AutocadBlockAttribute)
        Using tr As Transaction = doc.TransactionManager.StartTransaction

            Dim btr As BlockTableRecord = tr.GetObject(inSpace, OpenMode.ForRead)

            For Each entityId In btr
                Dim entity As Entity = TryCast(tr.GetObject(entityId, OpenMode.ForRead), Entity)
                If entity IsNot Nothing Then

                    Dim blockReference As BlockReference = TryCast(entity, BlockReference)
                    If blockReference IsNot Nothing Then
                        Dim block As BlockTableRecord _
                           = tr.GetObject(blockReference.BlockTableRecord,
                                          OpenMode.ForRead)

                        If block.Name.ToUpper = blockName.ToUpper Then
                            ' The definition's attribute definitions are collected first, so each
                            ' attribute reference below can be paired with one.
                            Dim ads As New List(Of AttributeDefinition)
                            For Each id As ObjectId In block
                                ' TryCast keeps only attribute definitions; other entities in the
                                ' definition are skipped.
                                Dim ad As AttributeDefinition = TryCast(tr.GetObject(id, OpenMode.ForRead), AttributeDefinition)
                                If Not ad Is Nothing Then ads.Add(ad)
                            Next


                            For Each arId As ObjectId In blockReference.AttributeCollection
                                Dim attRef As AttributeReference = TryCast(tr.GetObject(arId, OpenMode.ForRead), AttributeReference)
                                If Not attRef Is Nothing Then
                                    ' The definition is matched by tag with case-sensitive
                                    ' equality. First throws if a reference has no definition with
                                    ' the same tag. Both are copies, as they close with the
                                    ' transaction.
                                    attributes.Add(New AutocadBlockAttribute(attRef.Clone(), ads.First(Function(def) def.Tag = attRef.Tag).Clone()))

                                End If
                            Next
                            ' Only the first matching reference is read. The jump leaves both
                            ' loops and still reaches the commit.
                            GoTo firstReferenceRead
                        End If
                    End If
                End If
            Next
firstReferenceRead:
            tr.Commit()
        End Using

        Return attributes.ToArray

    End Function

    ''' <summary>
    ''' Returns copies of every reference of the named block placed directly in the given space
    ''' block, with names compared ignoring case. The result is an empty array when none match. The
    ''' transaction begun here is disposed by the Using block below.
    ''' </summary>
    Public Shared Function GetBlocks(doc As Document, spaceBlock As ObjectId,
                                     ByVal blockName As String) _
                                     As IEnumerable(Of BlockReference)


        Dim tr As Transaction = doc.TransactionManager.StartTransaction()
        Dim output As New List(Of BlockReference)

        Using tr
            Dim btr As BlockTableRecord _
                    = CType(tr.GetObject(spaceBlock, OpenMode.ForRead),
                            BlockTableRecord)

            For Each entityId As ObjectId In btr
                Dim entity As Entity = TryCast(tr.GetObject(entityId, OpenMode.ForRead), Entity)
                If entity IsNot Nothing Then

                    Dim blockReference As BlockReference = TryCast(entity, BlockReference)
                    If blockReference IsNot Nothing Then
                        Dim block As BlockTableRecord _
                           = DirectCast(tr.GetObject(blockReference.BlockTableRecord,
                                          OpenMode.ForRead), BlockTableRecord)

                        ' A copy, as the reference closes with the transaction below.
                        If block.Name.ToUpper = blockName.ToUpper Then
                            output.Add(DirectCast(blockReference.Clone(), BlockReference))
                        End If

                    End If
                End If
            Next
            tr.Commit()
        End Using
        Return output.ToArray
    End Function

    ''' <summary>
    ''' Returns the model space record when model space is current. Otherwise, whichever paper
    ''' layout is active, it returns the block table's PaperSpace record.
    ''' </summary>
    Public Shared Function GetActiveSpace(doc As Document) As ObjectId

        Dim db As Database = doc.Database

        Dim tr As Transaction = db.TransactionManager.StartTransaction

        ' The model space id is looked up first so it can be compared with the database's current
        ' space.
        Dim id As ObjectId = SymbolUtilityServices.GetBlockModelSpaceId(db)

        Using tr
            Dim symbolTable As BlockTable =
                CType(tr.GetObject(db.BlockTableId,
                                   OpenMode.ForRead), BlockTable)

            Dim inSpace As ObjectId
            If id = db.CurrentSpaceId Then
                inSpace = symbolTable(BlockTableRecord.ModelSpace)
            Else
                inSpace = symbolTable(BlockTableRecord.PaperSpace)
            End If
            tr.Commit()
            Return inSpace
        End Using
    End Function

    ''' <summary>
    ''' Prints the active layout with one configuration. The plot style table and printer must
    ''' exist, and the scale is always fit to paper. Rotation and paper come either fixed from the
    ''' configuration or, with AutoRotate, from the proportions of the drawing's extents or limits.
    ''' </summary>
    Public Sub PrintSimple(ByVal doc As AcadDocument, printConfiguration As PrintConfigurationAutocad)
        Try
            ProcessService.ProcessEvents(1)

            Dim drawingLayout As AcadLayout

            ' The layout of the active space is the one that is configured and plotted.
            If doc.ActiveSpace = AcActiveSpace.acModelSpace Then
                drawingLayout = doc.ModelSpace.Layout
            Else
                drawingLayout = doc.PaperSpace.Layout
            End If

            ProcessService.ProcessEvents(1)
            Try
                ' Setting a style table or device that AutoCAD does not know throws, and each
                ' failure is rethrown with the name that failed.
                drawingLayout.StyleSheet = printConfiguration.PlotStyleTable
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Throw _
                    New Exception(String.Format("Failed set plot style {0}, please verify it exist", printConfiguration.PlotStyleTable))
            End Try

            Try
                drawingLayout.ConfigName = printConfiguration.Printer
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Throw _
                    New Exception(String.Format("Failed set printer {0}, please verify it exist", printConfiguration.Printer))
            End Try

            drawingLayout.UseStandardScale = True
            drawingLayout.StandardScale = AcPlotScale.acScaleToFit
            drawingLayout.PlotWithPlotStyles = True

            ' The system variables come back as arrays whose first two elements are X and Y. All
            ' four are read up front, even when the chosen range uses only two of them.
            Dim extmax = DirectCast(doc.GetVariable("EXTMAX"), Double())
            Dim extmin = DirectCast(doc.GetVariable("EXTMIN"), Double())
            Dim limmax = DirectCast(doc.GetVariable("LIMMAX"), Double())
            Dim limmin = DirectCast(doc.GetVariable("LIMMIN"), Double())

            ' Without AutoRotate, the fixed rotation and PaperName are set here, and the cases
            ' below change only the plot type.
            If Not printConfiguration.AutoRotate Then
                drawingLayout.PlotRotation = printConfiguration.PlotRotation
                SetPaperSizeByName(printConfiguration.PaperName, drawingLayout)
            End If
            Select Case printConfiguration.PrintRange
                Case PrintRange.Extents
                    drawingLayout.PlotType = AcPlotType.acExtents
                    ' An X of -1E+20 is taken to mean a layout with no extents, and the print
                    ' stops with an exception.
                    If extmax(0).ToString = "-1E+20" Then Throw New Exception("Layout missing data.")

                    ' A drawing wider than it is tall is rotated 270 degrees onto landscape paper;
                    ' otherwise it prints upright on portrait paper. Extents from 0,0 to 420,297
                    ' give 420 > 297, so landscape. A square is not wider, so it goes portrait.
                    If printConfiguration.AutoRotate Then
                        If extmax(0) - extmin(0) > extmax(1) - extmin(1) Then
                            drawingLayout.PlotRotation = AcPlotRotation.ac270degrees
                            SetPaperSizeByName(printConfiguration.PaperNameLandscape, drawingLayout)
                        Else
                            drawingLayout.PlotRotation = AcPlotRotation.ac0degrees
                            SetPaperSizeByName(printConfiguration.PaperNamePortrait, drawingLayout)
                        End If
                    End If

                Case PrintRange.Limits

                    ' Limits are plotted only from model space. From paper space the range falls
                    ' back to extents, with the same empty-layout check and rotation rule as
                    ' above.
                    If doc.ActiveSpace = AcActiveSpace.acModelSpace Then
                        drawingLayout.PlotType = AcPlotType.acLimits
                        If printConfiguration.AutoRotate Then
                            If limmax(0) - limmin(0) > limmax(1) - limmin(1) Then
                                drawingLayout.PlotRotation = AcPlotRotation.ac270degrees
                                SetPaperSizeByName(printConfiguration.PaperNameLandscape, drawingLayout)
                            Else
                                drawingLayout.PlotRotation = AcPlotRotation.ac0degrees
                                SetPaperSizeByName(printConfiguration.PaperNamePortrait, drawingLayout)
                            End If
                        End If
                    Else
                        drawingLayout.PlotType = AcPlotType.acExtents
                        If extmax(0).ToString = "-1E+20" Then Throw New Exception("Layout missing data.")

                        If printConfiguration.AutoRotate Then
                            If extmax(0) - extmin(0) > extmax(1) - extmin(1) Then
                                drawingLayout.PlotRotation = AcPlotRotation.ac270degrees
                                SetPaperSizeByName(printConfiguration.PaperNameLandscape, drawingLayout)
                            Else
                                drawingLayout.PlotRotation = AcPlotRotation.ac0degrees
                                SetPaperSizeByName(printConfiguration.PaperNamePortrait, drawingLayout)
                            End If
                        End If
                    End If

                ' Any other range plots extents, without the empty-layout check or AutoRotate.
                Case Else
                    drawingLayout.PlotType = AcPlotType.acExtents
            End Select

            drawingLayout.CenterPlot = True
            ' With background plotting off, the plot runs in the foreground, so PlotToDevice
            ' returns after the job is sent. QuietErrorMode keeps plot errors from being shown in
            ' dialogs.
            doc.SetVariable("BACKGROUNDPLOT", 0)
            doc.Plot.QuietErrorMode = True
            doc.Plot.PlotToDevice()
            ProcessService.ProcessEvents(1)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Prints the active layout using the configuration whose border block is found on it, then
    ''' closes the drawing without saving, so the caller must not use doc afterwards. The pauses
    ''' give AutoCAD time between steps.
    ''' </summary>
    Public Sub Print(doc As AcadDocument, printConfigurations As IEnumerable(Of PrintConfigurationAutocad))
        Try
            Thread.Sleep(2000)
            Dim drawingLayout As AcadLayout

            If doc.ActiveSpace = AcActiveSpace.acModelSpace Then
                drawingLayout = doc.ModelSpace.Layout
            Else
                drawingLayout = doc.PaperSpace.Layout
            End If

            Thread.Sleep(2000)
            SetScaleAndPaperSize(doc, drawingLayout, printConfigurations)
            doc.SetVariable("BACKGROUNDPLOT", 0)
            doc.Plot.QuietErrorMode = True
            doc.Plot.PlotToDevice()
            Thread.Sleep(1000)
            doc.Close(False)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first block reference on the layout whose name is a border of some configuration,
    ''' trying configurations in the given order. It applies that configuration's rotation, style
    ''' table, printer, plot type and paper. The scale follows the border's X scale unless the
    ''' configuration asks for fit. With no match, the layout is fitted to the paper named by
    ''' currPaperSize as passed.
    ''' </summary>
    Private Sub SetScaleAndPaperSize(ByRef doc As AcadDocument, ByRef layout As AcadLayout,
                                     ByRef printConfigurations As IEnumerable(Of PrintConfigurationAutocad), Optional currPaperSize As String = Nothing)

        Dim isset As Boolean = False
        Dim bl As AcadBlockReference _
                  = Nothing
        Dim printconfig As PrintConfigurationAutocad = Nothing

        If Not printConfigurations.Count = 0 Then
            For Each b As AcadEntity In layout.Block
                ' Check for a block reference.
                If TypeOf b Is AcadBlockReference Then
                    bl = DirectCast(b, AcadBlockReference)
                    ' The loop variable is the outer printconfig, so after Exit For it still holds
                    ' the matched configuration that the scale step reads. bl likewise keeps the
                    ' matched reference.
                    For Each printconfig In printConfigurations
                        Dim borders = printconfig.Borders
                        ' Border names are compared with the reference name by case-sensitive
                        ' equality.
                        If borders.FirstOrDefault(Function(x) x.Name = bl.Name) IsNot Nothing _
                        Then
                            isset = True
                            currPaperSize = printconfig.PaperName
                            'FOUND DEFINITION
                            layout.PlotRotation = printconfig.PlotRotation

                            Try
                                ' A style table that fails with its given value is retried by file
                                ' name with an .stb extension. Only if that also fails does the
                                ' outer handler report the error.
                                Try
                                    layout.StyleSheet = printconfig.PlotStyleTable
                                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                    layout.StyleSheet = Path.GetFileNameWithoutExtension(printconfig.PlotStyleTable) & _
                                                        ".stb"
                                End Try
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                Throw _
                                    New Exception("Failed set plot style table: " & printconfig.PlotStyleTable)
                            End Try

                            Try
                                layout.ConfigName = printconfig.Printer
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                Throw _
                                    New Exception("Failed set printer: " & printconfig.Printer)
                            End Try

                            Select Case printconfig.PrintRange
                                Case PrintRange.Extents
                                    layout.PlotType = AcPlotType.acExtents
                                ' Limits are used only in model space; paper space falls back to
                                ' extents.
                                Case PrintRange.Limits
                                    If doc.ActiveSpace = AcActiveSpace.acModelSpace Then
                                        layout.PlotType = AcPlotType.acLimits
                                    Else
                                        layout.PlotType = AcPlotType.acExtents
                                    End If
                                Case Else
                                    layout.PlotType = AcPlotType.acExtents
                            End Select
                            Exit For
                        End If
                    Next

                End If
                If isset Then Exit For
            Next
        End If
        ' Runs whether or not a border matched. SetPaperSizeByName throws when no paper has that
        ' display name.
        SetPaperSizeByName(currPaperSize, layout)

        ' Uses a custom scale taken from the border's X scale through GetPlotScale, then
        ' regenerates the active viewport. A border at X scale 50 gives SetCustomScale(1, 50); one
        ' at 0.5 gives (2, 1).
        If isset AndAlso printconfig.Scale <> ScaleMode.Fit Then
            layout.SetCustomScale(GetPlotScale(bl.XScaleFactor)(0), GetPlotScale(bl.XScaleFactor)(1))
            layout.UseStandardScale = False

            doc.Regen(AcRegenType.acActiveViewport)
        Else
            layout.UseStandardScale = True
            layout.StandardScale = AcPlotScale.acScaleToFit
        End If

        Thread.Sleep(500)

        layout.PlotWithPlotStyles = True
        layout.CenterPlot = True
        Thread.Sleep(500)
    End Sub

    ''' <summary>
    ''' Turns a border's X scale into a pair of plot-scale numbers with one side equal to 1. Scales
    ''' of 1 or more give 1 and the scale; smaller scales give the reciprocal and 1, so 0.25 becomes
    ''' 4 and 1.
    ''' </summary>
    Private Function GetPlotScale(xScaleFactor As Double) As Double()
        Dim output(1) As Double
        ' A mirrored border has a negative X; its size is what counts.
        xScaleFactor = Math.Abs(xScaleFactor)
        If xScaleFactor >= 1 Then
            output(0) = 1
            output(1) = xScaleFactor
        Else
            output(0) = 1 / xScaleFactor
            output(1) = 1
        End If
        Return output
    End Function

    ''' <summary>
    ''' Sets the layout's paper from its display name. Each canonical media name of the layout's
    ''' current device is translated to its locale name and compared with paperName by exact,
    ''' case-sensitive equality, so the printer must be set before this call. Throws when nothing
    ''' matches.
    ''' </summary>
    Private Sub SetPaperSizeByName(paperName As String, ByRef layout As AcadLayout)
        Dim found As Boolean = False

        Dim mediaNamesObj = layout.GetCanonicalMediaNames()

        For Each name In DirectCast(mediaNamesObj, IEnumerable)
            If layout.GetLocaleMediaName(CStr(name)) = paperName Then
                layout.CanonicalMediaName = CStr(name)
                found = True
                Exit For
            End If
        Next

        If Not found Then Throw New Exception("Paper not found: " + paperName)
    End Sub

    ''' <summary>
    ''' Closes every open drawing without saving. It does nothing for a missing application, a
    ''' missing collection or an empty one.
    ''' </summary>
    Public Shared Sub CloseAllFiles(autocadApplication As AcadApplication)
        If (Not autocadApplication Is Nothing) AndAlso (Not autocadApplication.Documents Is Nothing) AndAlso
           (autocadApplication.Documents.Count > 0) Then
            ' A copy of the list, as closing takes each document out of it.
            For Each acadDocument As AcadDocument In autocadApplication.Documents.Cast(Of AcadDocument).ToList()
                acadDocument.Close(False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Makes AutoCAD's main window the owner of a WPF window, so the window stays above AutoCAD.
    ''' EnsureHandle creates the native handle even before the window is shown, so the owner can be
    ''' set first.
    ''' </summary>
    Public Shared Sub SetAutocadAsWindowOwner(mainWindow As System.Windows.Window)
        Dim helper = New System.Windows.Interop.WindowInteropHelper(mainWindow)
        helper.EnsureHandle()
        helper.Owner = New WindowWrapper(Core.Application.MainWindow.Handle).Handle
    End Sub

    ''' <summary>
    ''' Each control is called late-bound, so any object with a CommitValue method works. An object
    ''' without one fails at run time with a missing-member error, and the remaining controls are
    ''' not called.
    ''' </summary>
    Public Shared Sub CommitValues(controls As List(Of Object))
        For Each control In controls
            control.CommitValue()
        Next
    End Sub
#Region "attributes"

    ''' <summary>
    ''' Updates the attribute in model space and in the default paper space of db, including
    ''' references nested in block definitions. It then regenerates and reports the counts on the
    ''' active document's command line. Both names must be passed in upper case to match.
    ''' </summary>
    Public Shared Sub UpdateAttributesInDatabase(db As Database, blockName As String, attbName As String,
                                  attbValue As String)

        Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        ' Start a transaction
        Dim msId As ObjectId
        Dim psId As ObjectId
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable =
                           DirectCast(tr.GetObject(db.BlockTableId,
                                              OpenMode.ForRead), BlockTable)

            ' Only the ids are kept here. UpdateAttributesInBlock opens the records again through
            ' the active document's transaction manager.
            msId = bt(BlockTableRecord.ModelSpace)

            psId = bt(BlockTableRecord.PaperSpace)

            ' Commit the changes and dispose of the transaction
            tr.Commit()
        End Using
        ' Update the attribute in the modelspace (offset)

        Dim msUpdates As Integer = UpdateAttributesInBlock(msId, blockName, attbName, attbValue)

        ' Update the attribute in the default paperspace (offset)

        Dim psUpdates As Integer = UpdateAttributesInBlock(psId, blockName, attbName, attbValue)

        ' Regenerate the drawing so we can see the results of our
        ' modifications

        ed.Regen()

        ' Report the number of instances of the attribute we modified

        ed.WriteMessage("" & vbLf & "Processing file: " & db.Filename)
        ' The message is a composite format in which {1} adds an s unless exactly one instance was
        ' updated, so 1 gives "1 instance" and 0 gives "0 instances".
        ed.WriteMessage("" & vbLf & _
           "Updated {0} instance{1} of attribute {2} in the " & _
           "modelspace.", msUpdates, If((msUpdates = 1), "", "s"), _
           attbName)
        ed.WriteMessage("" & vbLf & _
            "Updated {0} instance{1} of attribute {2} in the " & _
           "default paperspace.", psUpdates, If((psUpdates = 1), "", "s"), _
           attbName)
    End Sub

    ''' <summary>
    ''' Updates and counts matching attributes in one block record and, by recursion, in the
    ''' definitions of every block reference it contains. Only the record side is upper-cased, so
    ''' blockName and attbName must already be upper case; a lower-case name never matches. Each
    ''' call opens its own transaction, nested inside the caller's when recursing.
    ''' </summary>
    Public Shared Function UpdateAttributesInBlock(btrId As ObjectId, blockName As String, attbName As String,
                                     attbValue As String) _
                                     As Integer

        Dim output As Integer = 0
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument

        ' Open the block for read

        Using tr As Transaction = doc.TransactionManager.StartTransaction()

            Dim btr As BlockTableRecord =
                                     DirectCast(tr.GetObject(btrId,
                                                        OpenMode.ForRead), BlockTableRecord)

            ' Loop through the entities in the block

            For Each entId As ObjectId In btr
                Dim ent As Entity = TryCast(tr.GetObject(entId, OpenMode.ForRead), Entity)

                If Not (ent Is Nothing) Then
                    ' If the entity is a blockreference
                    ' (or a dynamic block, since those are
                    ' represented by anonymous blockrefs)...

                    Dim br As BlockReference = TryCast(ent, BlockReference)

                    ' Every block reference is recursed into after its own attributes are handled,
                    ' whether or not its name matched. A match deep inside other blocks is
                    ' therefore still updated and counted.
                    If Not (br Is Nothing) Then

                        ' ... check to see if it is the block of interest
                        Dim bd As BlockTableRecord = DirectCast(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                        If bd.Name.ToUpper = blockName Then

                            ' If it is and has attributes...
                            For Each arId As ObjectId In br.AttributeCollection
                                Dim ar As AttributeReference _
                                           = TryCast(tr.GetObject(arId,
                                                   OpenMode.ForRead),
                                                   AttributeReference)

                                If Not (ar Is Nothing) Then
                                    ' ... check to see if it's
                                    ' the one of interest...

                                    If ar.Tag.ToUpper = attbName Then
                                        ' If so, update the value
                                        ar.UpgradeOpen()
                                        ' Change the text here
                                        ar.TextString = attbValue

                                        ' Important: close the object
                                        ' (switch it back to read mode)
                                        ar.DowngradeOpen()

                                        ' Increment our instance counter
                                        output = output + 1
                                    End If
                                End If
                            Next
                        End If
                        ' Now recurse on the block reference...
                        output = output +
                                 UpdateAttributesInBlock(br.BlockTableRecord, blockName,
                                                         attbName, attbValue)
                    End If
                End If
            Next

            ' Commits this call's writes. When nested, the enclosing transaction must also commit
            ' for them to be kept.
            tr.Commit()
        End Using
        Return output
    End Function

    ''' <summary>
    ''' Every attribute reference of a matching reference, nested ones included, is returned,
    ''' whatever its tag; nothing is written.
    ''' blockName must be upper case, as in UpdateAttributesInBlock.
    ''' </summary>
    Public Shared Function GetAttributesInBlock(btrId As ObjectId, blockName As String, attbName As String,
                                     attbValue As String) _
                                     As IEnumerable(Of AttributeReference)

        ' Records are opened through the active document, so btrId must belong to its database.
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim attrrefs As New List(Of AttributeReference)
        ' Open the block for read

        Using tr As Transaction = doc.TransactionManager.StartTransaction()

            Dim btr As BlockTableRecord =
                                     DirectCast(tr.GetObject(btrId,
                                                        OpenMode.ForRead), BlockTableRecord)

            ' Loop through the entities in the block

            For Each entId As ObjectId In btr
                Dim ent As Entity = TryCast(tr.GetObject(entId, OpenMode.ForRead), Entity)

                If Not (ent Is Nothing) Then
                    ' If the entity is a blockreference
                    ' (or a dynamic block, since those are
                    ' represented by anonymous blockrefs)...

                    Dim br As BlockReference = TryCast(ent, BlockReference)

                    If Not (br Is Nothing) Then

                        ' ... check to see if it is the block of interest
                        Dim bd As BlockTableRecord = DirectCast(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                        ' Nested references are collected by the recursive call below.
                        If bd.Name.ToUpper = blockName Then

                            ' If it is and has attributes...
                            For Each arId As ObjectId In br.AttributeCollection
                                Dim ar As AttributeReference _
                                           = TryCast(tr.GetObject(arId,
                                                   OpenMode.ForRead),
                                                   AttributeReference)

                                If Not (ar Is Nothing) Then
                                    ' A copy, as the reference closes with the transaction.
                                    attrrefs.Add(DirectCast(ar.Clone(), AttributeReference))

                                End If
                            Next

                        End If
                        ' Now recurse on the block reference...
                        attrrefs.AddRange(GetAttributesInBlock(br.BlockTableRecord, blockName,
                                                               attbName, attbValue))
                    End If
                End If
            Next

            tr.Commit()
        End Using
        ' The clones gathered here and from the recursion are not part of the database, so they
        ' remain usable after the transactions end.
        Return attrrefs
    End Function

#End Region

#Region "xrefs"

    ''' <summary>
    ''' Writes a script that checks the drawing in, refreshes, closes the active drawing answering
    ''' N, reopens the same file and refreshes again, then starts it with the SCRIPT command. The
    ''' script is written next to this assembly, so that folder must be writable.
    ''' </summary>
    Public Sub RunScript()

        ' Look in the directory containing our assembly for the script file.

        Dim scriptFolder As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

        Dim newFileName As String = Path.Combine(scriptFolder & "\NewDrawing.scr")

        ' AppendAllLines appends, so any earlier script is deleted first to start from an empty
        ' file.
        FileService.DeleteFile(newFileName)

        File.AppendAllLines(newFileName, String.Format("{0} ", Constants.CommandNames.VaultCheckIn).ToSingleArray)

        File.AppendAllLines(newFileName, String.Format("{0} ", Constants.CommandNames.VaultRefresh).ToSingleArray)

        File.AppendAllLines(newFileName, String.Format("{0} N ", Constants.CommandNames.CloseActiveDrawing).ToSingleArray)
        ' The drawing path is quoted and given forward slashes, so spaces and backslashes survive
        ' on the command line.
        File.AppendAllLines(newFileName, String.Format("open {0}{1}{2} ", """"c, Core.Application.DocumentManager.MdiActiveDocument.Name.Replace("\", "/"), """"c).ToSingleArray)


        File.AppendAllLines(newFileName, String.Format("{0} ", Constants.CommandNames.VaultRefresh).ToSingleArray)

        ' SendStringToExecute queues the command for when AutoCAD is idle, so this method returns
        ' before the script runs. The trailing carriage return submits the LISP expression.
        Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("(command ""SCRIPT"" """ + newFileName.Replace("\", "/") + """)" & vbCr, False, False, False)
    End Sub

    ''' <summary>
    ''' Removes xrefs whose file no longer exists. With scanDeep, references to xrefs found inside
    ''' every block are checked too. An empty xrefsToBind removes every collected xref; otherwise
    ''' only those whose path ends with one of its entries, ignoring case.
    ''' </summary>
    Public Sub DeleteMissingXrefs(doc As AcadDocument, xrefsToBind As IEnumerable(Of String),
                                  Optional scanDeep As Boolean = False)

        ' Typed as Object so external references and xref blocks can share one list; their Path is
        ' read late-bound.
        Dim xrefsToDelete As New List(Of Object)

        For Each blk As AcadBlock In doc.Blocks

            If blk.IsXRef Then
                ' A path already collected, compared ignoring case, is not added twice.
                If Not File.Exists(blk.Path) AndAlso
                    Not xrefsToDelete.Any(Function(x) x.Path.ToUpper = blk.Path.ToUpper) _
                        Then

                    ' The pattern matches any path containing ":\", and such a path is marked at
                    ' once. Any other path is reloaded first and marked only if the reload throws.
                    If blk.Path Like "*:\*" Then
                        xrefsToDelete.Add(blk)
                    Else
                        Try
                            blk.Reload()
                        Catch ex As Exception
                            xrefsToDelete.Add(blk)
                        End Try
                    End If
                End If
            End If
        Next

        If scanDeep _
            Then
            ' Walks the entities of every block, layout blocks included, and picks the references
            ' whose block is an xref.
            For Each blk As AcadBlock In doc.Blocks

                For Each ent As AcadEntity In blk
                    Dim bref As AcadBlockReference
                    ' Check for a block reference.
                    If TypeOf ent Is AcadBlockReference Then
                        bref = DirectCast(ent, AcadBlockReference)
                        If doc.Blocks.Item(bref.Name).IsXRef Then
                            Dim xref As AcadExternalReference =
                                   DirectCast(bref, AcadExternalReference)
                            If Not File.Exists(xref.Path) _
                                Then
                                If Not _
                                xrefsToDelete.Any(Function(x) x.Path.ToUpper = xref.Path.ToUpper) Then
                                    If xref.Path Like "*:\*" Then
                                        xrefsToDelete.Add(xref)
                                    Else
                                        Try
                                            CObj(xref).Reload()
                                        Catch ex As Exception
                                            xrefsToDelete.Add(xref)
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        End If

        ' External references are deleted as entities and xref blocks are detached. Errors on
        ' either are ignored, so the rest are still removed.
        For Each xref In xrefsToDelete
            If xrefsToBind.ToList.Any(Function(x) xref.Path.ToUpper.EndsWith(x.ToUpper)) OrElse
                xrefsToBind.Count _
                = 0 _
                Then

                Try
                    If TypeOf xref Is AcadExternalReference Then
                        DirectCast(xref, AcadExternalReference).Delete()
                    Else
                        DirectCast(xref, AcadBlock).Detach()
                    End If

                Catch ex As Exception

                End Try
            End If
        Next

    End Sub


    ''' <summary>
    ''' Runs RECOVER on a file through a script and waits until AutoCAD accepts input again. It then
    ''' returns the application's active document, which the recovery is expected to have made
    ''' current. Needs App, so the instance must come from the constructor taking an application.
    ''' </summary>
    Public Function Recover(doc As AcadDocument, docToRecover As String) As AcadDocument
        Dim noOfTimes = 0
        Dim scr = Path.Combine(Path.GetTempPath(), "recover.scr")
        FileService.DeleteFile(scr)

        ' With FILEDIA at 0, commands take the file name typed in the script instead of opening a
        ' file dialog.
        doc.SetVariable("FILEDIA", 0)
        ' The script is written to the temp folder as Unicode text.
        File.AppendAllText(scr, "recover " + Chr(34) + docToRecover.Replace("\", "/") + Chr(34) + " " + Environment.NewLine, System.Text.Encoding.Unicode)
        ' SendCommand can return before the command ends; the loop below waits for it.
        doc.SendCommand("(command ""SCRIPT"" """ + scr.Replace("\", "/") + """) ")

        ' SetVariable throws while AutoCAD is busy, so the first success marks the end of the
        ' recovery. From the 21st failure, Enter is sent on each retry to answer prompts. The 41st
        ' failure sends three Escapes and throws.
        Do
            ProcessService.ProcessEvents(1)
            Try
                App.ActiveDocument.SetVariable("FILEDIA", 0)
                Exit Do
            Catch ex As Exception
                noOfTimes = noOfTimes + 1
                If noOfTimes > 20 Then  'ENTER
                    System.Windows.Forms.SendKeys.Send("{ENTER}")
                End If
                If noOfTimes > 40 Then
                    System.Windows.Forms.SendKeys.Send("{ESC}")
                    System.Windows.Forms.SendKeys.Send("{ESC}")
                    System.Windows.Forms.SendKeys.Send("{ESC}")
                    Throw New Exception("Recover failed, timeout")
                End If

            End Try
        Loop
        Return App.ActiveDocument
    End Function
    ''' <summary>
    ''' Runs a script file and waits the same way as Recover: the 14th failed probe sends two
    ''' Escapes, and the 16th throws. Forward slashes keep the path intact inside the LISP string.
    ''' </summary>
    Public Sub RunScript(doc As AcadDocument, script As String)
        Dim noOfTimes = 0
        doc.SendCommand("(command ""SCRIPT"" """ + script.Replace("\", "/") + """)" & vbCr)
        Do
            ProcessService.ProcessEvents(2)
            Try

                doc.SetVariable("FILEDIA", 0)
                Exit Do
            Catch ex As Exception
                noOfTimes = noOfTimes + 1
                If noOfTimes = 14 Then
                    System.Windows.Forms.SendKeys.Send("{ESC}")
                    System.Windows.Forms.SendKeys.Send("{ESC}")
                End If
                If noOfTimes > 15 Then
                    Throw New Exception("Run script failed, timeout")
                End If
            End Try
        Loop

    End Sub


    ''' <summary>
    ''' Binds every xref whose path contains one of the given names, ignoring case. This is a
    ''' substring test, unlike the suffix test in DeleteMissingXrefs. An empty list binds nothing. A
    ''' bind that fails with an AutoCAD runtime error is skipped, and the others still run.
    ''' </summary>
    Public Sub BindXrefs(doc As AcadDocument, xrefsToBind As IEnumerable(Of String))
        If xrefsToBind.Count <> 0 Then
            For Each blk As AcadBlock In doc.Blocks
                If blk.IsXRef AndAlso
                   xrefsToBind.Any(Function(x) blk.Path.ToUpper.Contains(x.ToUpper)) Then
                    Try
                        blk.Bind(False)
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Repoints xrefs whose path starts with a mapping's Source. For example, Source C:\Old, Target
    ''' D:\New and path c:\old\a.dwg give D:\New\a.dwg. The path changes only if the new file
    ''' exists, and failures to set it or reload are ignored.
    ''' </summary>
    Public Sub ChangeXrefPaths(doc As AcadDocument, xrefsToChange As IEnumerable(Of SourceTargetMapping))
        If xrefsToChange.Count <> 0 Then
            For Each blk As AcadBlock In doc.Blocks
                If blk.IsXRef Then
                    For Each x In xrefsToChange
                        ' The prefix test ignores case, and Target takes the place of the prefix.
                        ' Each matching mapping applies in turn, and later ones see the path
                        ' already updated.
                        If blk.Path.ToUpper.StartsWith(x.Source.ToUpper) Then

                            Dim pth = x.Target & blk.Path.Substring(x.Source.Length)
                            If File.Exists(pth) Then
                                Try
                                    blk.Path = pth
                                    blk.Reload()
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    Next
                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' Deletes the image dictionary entries whose names are listed, ignoring case. An empty list or
    ''' a drawing without the dictionary changes nothing, and a failure on one image does not stop
    ''' the others.
    ''' </summary>
    Public Sub DeleteImages(doc As AcadDocument, imagesToDelete As IEnumerable(Of String))

        Dim dictBrowse As AcadDictionary
        If imagesToDelete.Count <> 0 Then
            dictBrowse = Nothing
            Try
                dictBrowse = doc.Dictionaries.Item("ACAD_IMAGE_DICT")
            Catch ex As Exception
                Return
            End Try

            ' A copy of the entries, as deleting takes each one out of the dictionary.
            For Each img In dictBrowse.Cast(Of AcadObject).ToList()
                ' GetName returns the key under which the image is stored, and that key is what
                ' the listed names are compared with.
                Dim name = dictBrowse.GetName(img)
                If imagesToDelete.ToList.Any(Function(x) x.ToUpper = name.ToUpper) OrElse
                imagesToDelete.Count _
                = 0 _
                Then
                    Try
                        img.Delete()
                    Catch ex As Exception

                    End Try
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the names of the image dictionary's entries, or an empty array when the drawing has
    ''' no image dictionary.
    ''' </summary>
    Public Function GetImages(doc As AcadDocument) As IEnumerable(Of String)
        Dim output As New List(Of String)
        Dim dictBrowse As AcadDictionary
        dictBrowse = Nothing
        Try
            dictBrowse = doc.Dictionaries.Item("ACAD_IMAGE_DICT")
        Catch ex As Exception
            Return output.ToArray
        End Try

        For Each img In dictBrowse
            Dim name = dictBrowse.GetName(img)
            output.Add(name)
        Next

        Return output.ToArray

    End Function

    ''' <summary>
    ''' Cleans up a drawing. It purges all named objects without confirming each one, audits with
    ''' fixing, and zooms to extents. It then waits until AutoCAD is idle, sets every layout's
    ''' printer to None and deletes every saved page setup.
    ''' </summary>
    Public Sub RunStandardCode(doc As AcadDocument)

        ProcessService.ProcessEvents(1.5)

        doc.SendCommand("(command ""-purge"" ""all"" ""*"" ""n"")" & vbCr)

        doc.SendCommand("(command ""_audit"" ""y"")" & vbCr)

        doc.SendCommand("(command ""zoom"" ""e"")" & vbCr)

        ' Probes with SetVariable until the three commands finish: the 10th failure sends three
        ' Escapes, and the 13th throws.
        Dim noOfTimes = 0
        Do
            ProcessService.ProcessEvents(0.5)
            Try
                doc.SetVariable("FILEDIA", 0)
                Exit Do
            Catch ex As Exception
                noOfTimes = noOfTimes + 1

                If noOfTimes = 10 Then
                    System.Windows.Forms.SendKeys.Send("{ESC}")
                    System.Windows.Forms.SendKeys.Send("{ESC}")
                    System.Windows.Forms.SendKeys.Send("{ESC}")
                End If
                If noOfTimes > 12 Then

                    Throw _
                        New Exception("Failed run standard code, timeout")
                End If
            End Try
        Loop

        ' After this, no layout has a device, so a later print must set ConfigName again, as both
        ' print methods do.
        For Each ly As AcadLayout In doc.Layouts
            ly.ConfigName = "None"
        Next

        For Each pc As AcadPlotConfiguration In doc.PlotConfigurations

            pc.Delete()
        Next


    End Sub

    ''' <summary>
    ''' Saves the drawing when asked, then always closes it without a second save.
    ''' </summary>
    Public Sub CloseDocument(doc As AcadDocument, save As Boolean)

        If save Then

            Try

                ' The read-only attribute is cleared first so the save can overwrite the file.
                File.SetAttributes(doc.FullName, FileAttributes.Normal)

                doc.Save()
            Catch ex As Exception
                ' Three Escapes cancel a pending command before a single retry. A second failure
                ' propagates, and the drawing stays open.
                System.Windows.Forms.SendKeys.Send("{ESC}")
                System.Windows.Forms.SendKeys.Send("{ESC}")
                System.Windows.Forms.SendKeys.Send("{ESC}")
                doc.Save()
            End Try

        End If
        doc.Close(False)

    End Sub

#End Region


End Class
End Namespace
