Namespace Global.Zalnomex.Common.Enums
    ''' <summary>
    ''' Save, the first member, is what an unset SaveType holds.
    ''' </summary>
    Public Enum SaveType
        Save
        SaveAs
    End Enum
End Namespace
