' Builds a combobox view model whose initial entry comes from a block attribute in the AutoCAD
' drawing. Initialize finds the first block attribute tagged with a mapped property name, adds its
' text as an item and selects it. It then applies the input validation rule to the control's
' combobox. AddItems appends further choices to the same Items collection.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.AutoCad.Models
Imports Zalnomex.Common.AutoCad.Services
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Services

Namespace ViewModels
    Public Class PropertyComboboxViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property BlockName As String
        Public Property PropertyName As String
        Public Property DataType As InputValidationRule
        Public Property IsReadOnly As Boolean = False
        Public Property Items As New ObservableCollection(Of ComboboxItem)


        Public Property SelectedItem As ComboboxItem
        ''' <summary>
        ''' Exposes the selection by Id: reading gives Nothing when nothing is selected, and writing
        ''' an Id that matches no item clears SelectedItem to Nothing; with duplicate Ids the first
        ''' match wins.
        ''' </summary>
        Public Property SelectedItemId As String
            Get
                Return SelectedItem?.Id
            End Get
            Set(value As String)
                SelectedItem = Items.FirstOrDefault(Function(x) x.Id = value)
            End Set
        End Property


        Sub New()

        End Sub

        Public Sub Initialize(autocadPropertyCombobox As Views.Controls.PropertyComboboxControl,
                              blockToPropertyMappings As IEnumerable(Of Models.BlockToPropertyMapping),
                              inputValidationRule As Enums.InputValidationRule)

            For Each mapping In blockToPropertyMappings

                BlockName = mapping.BlockName
                PropertyName = mapping.PropertyName
                DataType = inputValidationRule


                ' Get first attribute with PropertyName and BlockName
                Dim attrOpt = AutocadService.GetAttributes(BlockName)?.FirstOrDefault(Function(attr As AutocadBlockAttribute) attr.Reference.Tag = PropertyName)

                If (attrOpt IsNot Nothing) Then
                    Items.Add(New ComboboxItem(attrOpt.Reference.TextString, attrOpt.Reference.TextString, Nothing))
                    ' Last() is the item just added, even when AddItems ran earlier; for example,
                    ' with three items already present, the new entry becomes the fourth and is
                    ' selected.
                    SelectedItem = Items.Last()

                    Exit For
                End If
            Next

            ' Set Data Type (Inputvalidation)
            StringService.SetInputValidationRule(autocadPropertyCombobox.PropertyCombobox, inputValidationRule)

        End Sub

        Public Sub AddItems(items As IEnumerable(Of ComboboxItem))
            For Each item In items
                Me.Items.Add(item)
            Next
        End Sub

    End Class
End Namespace
