Imports System.Globalization
Imports System.Windows
Imports System.Windows.Input
Imports Zalnomex.Common.Enums

Namespace Global.Zalnomex.Common.Services
    Public Class StringService

        ''' <summary>
        ''' All gives the text back; GermanDate gives the dd.MM.yyyy date, or Nothing for empty or
        ''' unparsable text.
        ''' </summary>
        Public Shared Function TextToDataType(text As String, rule As InputValidationRule) As Object
            If rule = InputValidationRule.GermanDate Then
                Dim value As Date
                If Date.TryParseExact(text, "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, value) Then Return value
                Return Nothing
            End If
            Return text
        End Function

        ''' <summary>
        ''' All lets any input through; GermanDate lets only digits and dots be typed.
        ''' </summary>
        Public Shared Sub SetInputValidationRule(control As UIElement, rule As InputValidationRule)
            RemoveHandler control.PreviewTextInput, AddressOf AllowGermanDateInput
            If rule = InputValidationRule.GermanDate Then AddHandler control.PreviewTextInput, AddressOf AllowGermanDateInput
        End Sub

        Private Shared Sub AllowGermanDateInput(sender As Object, e As TextCompositionEventArgs)
            e.Handled = Not e.Text.All(Function(c) Char.IsDigit(c) OrElse c = "."c)
        End Sub

    End Class
End Namespace
