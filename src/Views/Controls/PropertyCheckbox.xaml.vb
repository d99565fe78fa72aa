' Binds a checkbox to one block attribute: the constructor creates a PropertyCheckboxViewModel and
' makes it the data context. Initialize hands the view model the control, the block-to-property
' mappings and the validation rule. CommitValue then writes the checked state back through
' AutocadService.
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.AutoCad.Interfaces
Imports Zalnomex.Common.AutoCad.Models
Imports Zalnomex.Common.AutoCad.Services
Imports Zalnomex.Common.AutoCad.ViewModels
Imports Zalnomex.Common.Enums

Namespace Views.Controls

    ''' <summary>
    '''     Checkbox
    ''' </summary>
    Partial Public Class PropertyCheckboxControl
        Implements IAutocadControlExtension2

        Public ViewModel As PropertyCheckboxViewModel

        Sub New()

            ' This call is required by the designer.
            InitializeComponent()
            ViewModel = New PropertyCheckboxViewModel
            DataContext = ViewModel

            ' Add any initialization after the InitializeComponent() call.
        End Sub

        Public Sub Initialize(blockToPropertyMappings As IEnumerable(Of BlockToPropertyMapping), Optional inputValidationRule As InputValidationRule = InputValidationRule.All) Implements IAutocadControlExtension2.Initialize
            ViewModel.Initialize(Me, blockToPropertyMappings, inputValidationRule)
        End Sub

        Public Overridable Sub CommitValue()
            ' CStr turns the Boolean into the text "True" or "False", so the attribute stores that
            ' word rather than a number.
            AutocadService.UpdateAttributes(ViewModel.BlockName, ViewModel.PropertyName, CStr(ViewModel.IsChecked))
        End Sub

    End Class

End Namespace
