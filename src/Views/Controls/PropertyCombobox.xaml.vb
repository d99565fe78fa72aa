' Binds a combo box to one block attribute: the constructor makes a PropertyComboboxViewModel the
' data context. Initialize hands it the control, the mappings and the validation rule. CommitValue
' writes the box's text back through AutocadService.
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.AutoCad.Interfaces
Imports Zalnomex.Common.AutoCad.Models
Imports Zalnomex.Common.AutoCad.Services
Imports Zalnomex.Common.AutoCad.ViewModels
Imports Zalnomex.Common.Enums

Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for PropertyCombobox.xaml
    ''' </summary>
    Partial Public Class PropertyComboboxControl
        Implements IAutocadControlExtension2

        Public ViewModel As PropertyComboboxViewModel

        Sub New()

            ' This call is required by the designer.
            InitializeComponent()
            ViewModel = New PropertyComboboxViewModel
            DataContext = ViewModel

            ' Add any initialization after the InitializeComponent() call.
        End Sub

        Public Sub Initialize(blockToPropertyMappings As IEnumerable(Of BlockToPropertyMapping), Optional inputValidationRule As InputValidationRule = InputValidationRule.All) Implements IAutocadControlExtension2.Initialize
            ViewModel.Initialize(Me, blockToPropertyMappings, inputValidationRule)
        End Sub

        ''' <summary>
        ''' Passes straight through to the inner combo box, so no separate copy of the setting is
        ''' kept here.
        ''' </summary>
        Public Property IsEditable As Boolean
            Set(value As Boolean)
                PropertyCombobox.IsEditable = value
            End Set
            Get
                Return PropertyCombobox.IsEditable
            End Get
        End Property

        Public Overridable Sub CommitValue()
            ' Reads the box's own Text, so text typed into an editable box is what gets committed.
            ' It is trimmed and converted according to the view model's DataType, then CStr makes
            ' it a string again.
            AutocadService.UpdateAttributes(ViewModel.BlockName, ViewModel.PropertyName, CStr(StringService.TextToDataType(PropertyCombobox.Text?.Trim(), ViewModel.DataType)))
        End Sub

    End Class

End Namespace
