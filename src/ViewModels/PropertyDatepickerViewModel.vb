' Fills a date picker view model from the first block attribute in the drawing that matches one of
' the given block-to-property mappings.
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.AutoCad.Models
Imports Zalnomex.Common.AutoCad.Services
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services

Namespace ViewModels
    Public Class PropertyDatepickerViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property BlockName As String
        Public Property PropertyName As String
        ''' <summary>
        ''' Initialize never sets this, so attribute text is converted with the GermanDate rule
        ''' unless a caller changes it before calling Initialize.
        ''' </summary>
        Public Property DataType As InputValidationRule = InputValidationRule.GermanDate
        Public Property SelectedDate As Nullable(Of DateTime)

        Sub New()

        End Sub

        Public Sub Initialize(autocadPropertyDatepicker As Views.Controls.PropertyDatepickerControl,
                              blockToPropertyMappings As IEnumerable(Of Models.BlockToPropertyMapping))

            For Each mapping In blockToPropertyMappings

                BlockName = mapping.BlockName
                PropertyName = mapping.PropertyName

                ' First attribute for block name and property name
                Dim attrOpt = AutocadService.GetAttributes(BlockName)?.FirstOrDefault(Function(attr As AutocadBlockAttribute) attr.Reference.Tag = PropertyName)

                ' Stops at the first match. When no mapping matches, SelectedDate keeps its
                ' previous value, which is Nothing on a new instance, while BlockName and
                ' PropertyName hold the last mapping tried.
                If (attrOpt IsNot Nothing) Then
                    ' An attributname attached with BlockName
                    SelectedDate = StringService.TextToDataType(attrOpt.Reference.TextString, DataType)
                    Return
                End If

            Next
        End Sub


    End Class
End Namespace
