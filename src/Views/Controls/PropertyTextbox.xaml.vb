' Binds a text box to one block attribute: the constructor makes a PropertyTextboxViewModel the
' data context before any call to Initialize. Initialize hands it the control, the mappings and
' the validation rule, and CommitValue sends the text back through AutocadService.
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.AutoCad.Interfaces
Imports Zalnomex.Common.AutoCad.Models
Imports Zalnomex.Common.AutoCad.Services
Imports Zalnomex.Common.AutoCad.ViewModels
Imports Zalnomex.Common.Enums

Namespace Views.Controls

    ''' <summary>
    '''     Textbox
    ''' </summary>
    Partial Public Class PropertyTextboxControl
        Implements IAutocadControlExtension2

        Public ViewModel As PropertyTextboxViewModel

        Sub New()

            ' This call is required by the designer.
            InitializeComponent()
            ViewModel = New PropertyTextboxViewModel
            DataContext = ViewModel

            ' Add any initialization after the InitializeComponent() call.
        End Sub

        Public Sub Initialize(blockToPropertyMappings As IEnumerable(Of BlockToPropertyMapping), Optional inputValidationRule As InputValidationRule = InputValidationRule.All) Implements IAutocadControlExtension2.Initialize
            ViewModel.Initialize(Me, blockToPropertyMappings, inputValidationRule)
        End Sub

        Public Overridable Sub CommitValue()
            ' Sent as trimmed text with no type conversion, so "  A1 " becomes "A1"; a Nothing
            ' Text stays Nothing through ?.Trim.
            AutocadService.UpdateAttributes(ViewModel.BlockName, ViewModel.PropertyName, ViewModel.Text?.Trim)
        End Sub

    End Class

End Namespace
