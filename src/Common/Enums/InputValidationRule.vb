Namespace Global.Zalnomex.Common.Enums
    ''' <summary>
    ''' StringService passes the text through unchanged for All, while GermanDate allows only digits
    ''' and dots to be typed.
    ''' </summary>
    Public Enum InputValidationRule
        All
        GermanDate
    End Enum
End Namespace
