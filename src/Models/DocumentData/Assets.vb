' Gathers attribute data from an AutoCAD COM document into layouts of blocks, and counts model
' space entities. When the constructor is asked for block data, it walks every layout's entities
' and builds a Block from each block reference with attributes. It filters each Block through
' IsValidBlock and keeps a layout only if at least one block survives. The filter lists are Shared
' and mutable, so changing them affects every later check.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Namespace Models.DocumentData
Public Class Assets

    ''' <summary>
    ''' Names are compared exactly and case-sensitively, so GENINFO excludes GENINFO but not
    ''' Geninfo.
    ''' </summary>
    Public Shared InValidBlocks As List(Of String) = New List(Of String) From {"GENINFO", "PARTSLIST", "positionsballong", "PARTLIST", "LISTA", "TOLERANS", "GENPOS", "HOLE", "RCJTY"}

    ''' <summary>
    ''' Matched as prefixes: a block named GENBALLOON12 is excluded because it starts with
    ''' GENBALLOON.
    ''' </summary>
    Public Shared InValidBlocksStartsWith As List(Of String) = New List(Of String) From {"GENBALOON", "GENBALLOON"}

    Public Shared InValidPropmts As List(Of String) = New List(Of String) From {"POWER_DIM", "STYLE", "MTEXT", "LENGTH"}

    ''' <summary>
    ''' Checks run in the order name, prefix, prompt, returning False at the first match, so a block
    ''' with no prompts and an unlisted name passes.
    ''' </summary>
    Public Shared Function IsValidBlock(block As Block) As Boolean
        If InValidBlocks.Any(Function(b) block.Name = b) Then

            Return False
        End If

        If InValidBlocksStartsWith.Any(Function(b) block.Name.StartsWith(b)) Then

            Return False
        End If

        ' A single prompt whose tag equals one of the listed tags rejects the whole block.
        If block.PromtedEntrys.Any(Function(p) InValidPropmts.Any(Function(p1) p.Prompt = p1)) Then
            Return False
        End If

        Return True
    End Function

    Public Sub New(doc As AcadDocument, Optional ByVal includeBlockData As Boolean = False)
        Try

            If includeBlockData Then
                For Each _layout As AcadLayout In doc.Layouts

                    Dim activeSpace As AcActiveSpace

                    ' The layout whose block has the model space block's name counts as model
                    ' space; every other layout counts as paper space.
                    If _layout.Block.Name = doc.ModelSpace.Name Then
                        activeSpace = AcActiveSpace.acModelSpace

                    Else
                        activeSpace = AcActiveSpace.acPaperSpace

                    End If

                    ' DoEvents lets pending window messages run during the long walk, so UI
                    ' handlers can run in the middle of this loop.
                    System.Windows.Forms.Application.DoEvents()
                    Dim l As New Layout With {
                        .Name = _layout.Name,
                        .Space = activeSpace
                    }
                    For Each item As AcadEntity In _layout.Block

                        System.Windows.Forms.Application.DoEvents()
                        ' Every model space entity is counted, not just block references; when
                        ' includeBlockData is False, the count stays 0.
                        If activeSpace = AcActiveSpace.acModelSpace Then
                            EntityCount += 1
                        End If

                        If TypeOf item Is AcadBlockReference Then
                            Dim blockReference As AcadBlockReference = DirectCast(item, AcadBlockReference)
                            ' Block references without attributes are skipped, so they add nothing
                            ' to the layout.
                            If blockReference.HasAttributes Then
                                Dim aBlock As New Block With {
                                    .Name = blockReference.EffectiveName
                                }
                                Dim attributes = blockReference.GetAttributes()

                                ' GetAttributes returns an array, walked from its lower to its
                                ' upper bound; each attribute's tag becomes the Prompt and its
                                ' text becomes the Value.
                                For i As Integer = LBound(attributes) To UBound(attributes)
                                    aBlock.PromtedEntrys.Add(New PromptedEntry With {
                                                           .Prompt = attributes(i).TagString,
                                                           .Value = attributes(i).textstring
                                                       })
                                Next

                                ' The effective name is used, so a dynamic block is filtered by
                                ' its defining block's name rather than by its anonymous one.
                                If IsValidBlock(aBlock) Then
                                    l.Blocks.Add(aBlock)
                                End If

                            End If
                        End If
                    Next
                    ' Layouts whose blocks were all filtered out, or that had none, are left out
                    ' of Layouts.
                    If l.Blocks.Any Then
                        Layouts.Add(l)

                    End If
                Next


            End If


        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub New()

    End Sub

    Public Property Layouts As List(Of Layout) = New List(Of Layout)

    Public Property EntityCount As Integer = 0
End Class
End Namespace
