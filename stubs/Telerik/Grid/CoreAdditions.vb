' Stand-in for Telerik UI for WinForms (not the real product): members of shared element types
' that only the grid's callers in src/ use.

Namespace Telerik.WinControls.UI

    Partial Public Class RadScrollViewer
        Public Property ShowFill As Boolean
    End Class

End Namespace
