Imports Zalnomex.Common.Services
Imports Zalnomex.Common.AutoCad.Interfaces
Imports Zalnomex.Common.AutoCad.Models
Imports Zalnomex.Common.AutoCad.Services
Imports Zalnomex.Common.AutoCad.ViewModels

Namespace Views.Controls

    ''' <summary>
    '''     Datepicker
    ''' </summary>
    Partial Public Class PropertyDatepickerControl
        Implements IAutocadControlExtension2

        Public ViewModel As PropertyDatepickerViewModel

        Sub New()

            ' This call is required by the designer.
            InitializeComponent()
            ViewModel = New PropertyDatepickerViewModel
            DataContext = ViewModel

            ' Add any initialization after the InitializeComponent() call.
        End Sub

        ''' <summary>
        ''' Takes the validation rule of the other property controls but passes it nowhere: the view
        ''' model parses dates with its own DataType.
        ''' </summary>
        Public Sub Initialize(blockToPropertyMappings As IEnumerable(Of BlockToPropertyMapping), Optional inputValidationRule As Enums.InputValidationRule = Enums.InputValidationRule.All) Implements IAutocadControlExtension2.Initialize
            ViewModel.Initialize(Me, blockToPropertyMappings)
        End Sub

        Public Overridable Sub CommitValue()
            ' A missing date and Date.MinValue both count as no date.
            If ViewModel.SelectedDate.HasValue AndAlso ViewModel.SelectedDate.Value <> Date.MinValue Then
                ' Stored as a German date, whatever the machine's regional settings, as the view
                ' model reads it back.
                AutocadService.UpdateAttributes(ViewModel.BlockName, ViewModel.PropertyName,
                                                ViewModel.SelectedDate.Value.ToString("dd.MM.yyyy"))
                Return
            End If

            ' When there is no date, the attribute is cleared with an empty string.
            AutocadService.UpdateAttributes(ViewModel.BlockName, ViewModel.PropertyName, String.Empty)
        End Sub

    End Class

End Namespace
