' Stand-in for the Microsoft TaskDialog sample wrapper: only the two enums that frmMain passes to
' clsGlobalFunctions.ShowTaskDialog.

Namespace Global.Microsoft.Samples

    Public Enum TaskDialogIcon
        None
        Information
        [Error]
    End Enum

    Public Enum TaskDialogCommonButtons
        None
        Close
    End Enum

End Namespace
