Imports Zalnomex.Common.AutoCad.Models
Imports Zalnomex.Common.Enums

Namespace Interfaces
    ''' <summary>
    ''' A property control bound to block attributes.
    ''' </summary>
    Public Interface IAutocadControlExtension2
        Sub Initialize(blockToPropertyMappings As IEnumerable(Of BlockToPropertyMapping), Optional inputValidationRule As InputValidationRule = InputValidationRule.All)
    End Interface
End Namespace
