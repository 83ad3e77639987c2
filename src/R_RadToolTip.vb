' Thin subclass of Telerik's RadToolTip whose three constructors each pass their argument
' unchanged to the matching base constructor.
Imports System.ComponentModel
Imports Telerik.WinControls

<System.Drawing.ToolboxBitmap(GetType(RadToolTip))> _
Public Class R_RadToolTip
    Inherits RadToolTip
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal poComponent As IContainer)
        MyBase.New(poComponent)
    End Sub
    Public Sub New(ByVal poRoot As RootRadElement)
        MyBase.New(poRoot)
    End Sub
End Class
