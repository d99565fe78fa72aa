Imports System.Runtime.CompilerServices

Namespace Global.Zalnomex.Common.Utils
    Public Module Extensions

        <Extension>
        Public Function ToSingleArray(Of T)(value As T) As T()
            ' A value of Nothing gives a one-element array holding Nothing, not an empty array.
            Return New T() {value}
        End Function

    End Module
End Namespace
