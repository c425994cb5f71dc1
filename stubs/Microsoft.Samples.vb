' Stand-in for the Microsoft TaskDialog sample wrapper: only the two enums that frmMain passes to
' clsGlobalFunctions.ShowTaskDialog.

Namespace Global.Microsoft.Samples

    Public Enum TaskDialogIcon
        Information
        [Error]
    End Enum

    Public Enum TaskDialogCommonButtons
        Close
    End Enum

End Namespace
