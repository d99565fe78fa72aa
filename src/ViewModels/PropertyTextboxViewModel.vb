' Fills a textbox view model with the converted text of a block attribute from the AutoCAD
' drawing, then applies the input validation rule to the control's textbox. Mappings are tried in
' order until one names a block with an attribute tagged with the mapped property name.
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.AutoCad.Models
Imports Zalnomex.Common.AutoCad.Services
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services

Namespace ViewModels
    Public Class PropertyTextboxViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property BlockName As String
        Public Property PropertyName As String
        Public Property DataType As InputValidationRule
        Public Property IsReadOnly As Boolean = False
        ''' <summary>
        ''' Textbox
        ''' </summary>
        Public Property Text As String

        Sub New()

        End Sub

        Public Sub Initialize(autocadPropertyTextbox As Views.Controls.PropertyTextboxControl,
                              blockToPropertyMappings As IEnumerable(Of Models.BlockToPropertyMapping),
                              inputValidationRule As Enums.InputValidationRule)

            For Each mapping In blockToPropertyMappings

                BlockName = mapping.BlockName
                PropertyName = mapping.PropertyName
                DataType = inputValidationRule

                ' First attribute for block name and property name
                Dim attrOpt = AutocadService.GetAttributes(BlockName)?.FirstOrDefault(Function(attr As AutocadBlockAttribute) attr.Reference.Tag = PropertyName)

                If (attrOpt IsNot Nothing) Then
                    Text = StringService.TextToDataType(attrOpt.Reference.TextString, inputValidationRule)
                    ' Exit For rather than Return, so the validation rule below is still applied
                    ' to the textbox after a match.
                    Exit For

                Else
                    ' Clearing on each miss means the text ends empty if no mapping matches. With
                    ' an empty mapping list the loop never runs and Text keeps its current value.
                    Text = String.Empty

                    ' Continue looping
                End If

            Next

            ' Set Data Type (Inputvalidation)
            StringService.SetInputValidationRule(autocadPropertyTextbox.PropertyTextbox, inputValidationRule)


        End Sub


    End Class
End Namespace
