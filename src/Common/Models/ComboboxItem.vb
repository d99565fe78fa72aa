Namespace Global.Zalnomex.Common.Models
    ''' <summary>
    ''' Carries an Id and a Tag object alongside display Text; ToString returns Text, so a list box
    ''' that shows items by ToString displays Text.
    ''' </summary>
    Public Class ComboboxItem

        Public Sub New(id As String, text As String, tag As Object)
            Me.Id = id
            Me.Text = text
            Me.Tag = tag
        End Sub

        Public Property Id As String
        Public Property Text As String
        Public Property Tag As Object

        ''' <summary>
        ''' The ComboBox shows Text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Text
        End Function

    End Class
End Namespace
