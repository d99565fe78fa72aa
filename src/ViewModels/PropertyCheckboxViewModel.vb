' Reads a block attribute from the AutoCAD drawing and turns its text into the checked state of a
' checkbox view model. Initialize walks the block-to-property mappings in order and stops at the
' first one whose block has an attribute tagged with the mapped property name.
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.AutoCad.Models
Imports Zalnomex.Common.AutoCad.Services
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services

Namespace ViewModels
    Public Class PropertyCheckboxViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property BlockName As String
        Public Property PropertyName As String
        Public Property DataType As InputValidationRule
        ''' <summary>
        ''' Checkbox
        ''' </summary>
        Public Property IsChecked As Boolean

        Sub New()

        End Sub

        Public Sub Initialize(autocadPropertyCheckbox As Views.Controls.PropertyCheckboxControl,
                              blockToPropertyMappings As IEnumerable(Of Models.BlockToPropertyMapping),
                              InputValidationRule As Enums.InputValidationRule)

            ' BlockName, PropertyName and DataType are overwritten on each pass, so if no mapping
            ' matches they hold the last mapping's values. With no mappings, IsChecked keeps its
            ' current value.
            For Each mapping In blockToPropertyMappings

                BlockName = mapping.BlockName
                PropertyName = mapping.PropertyName
                DataType = InputValidationRule

                ' First attribute for block name and property name
                Dim attrOpt = AutocadService.GetAttributes(BlockName)?.FirstOrDefault(Function(attr As AutocadBlockAttribute) attr.Reference.Tag = PropertyName)

                If (attrOpt IsNot Nothing) Then
                    IsChecked = StringService.TextToDataType(attrOpt.Reference.TextString, InputValidationRule)
                    Return

                Else
                    IsChecked = False
                End If

            Next

        End Sub

    End Class
End Namespace
