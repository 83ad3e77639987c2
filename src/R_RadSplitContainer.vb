' Telerik split container subclass with no added behaviour, shown with the base control's toolbox
' bitmap.
Imports Telerik.WinControls.UI

<ToolboxBitmap(GetType(Telerik.WinControls.UI.RadSplitContainer))> _
Public Class R_RadSplitContainer
    Inherits RadSplitContainer

End Class
