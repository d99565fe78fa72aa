' Holds string ids for panels and a help control as constants.
Namespace Constants
Public Class PanelNames

    Public Const PanelAccessId As String = "ID_PanelAccess"
    Public Const PanelFileStatusId As String = "ID_PanelFileStatus"

    Public Const PanelControlId As String = "ID_PanelControl"

    Public Const HelpControlId As String = "ID_HelpControl"

End Class
End Namespace
