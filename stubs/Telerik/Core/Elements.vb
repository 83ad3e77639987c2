' Stand-in for Telerik UI for WinForms (not the real product): visual element types
' (LightVisualElement, primitives, layouts), written from their callers in src/.

Namespace Global.Telerik.WinControls.UI

    ''' <summary>An element that draws its own text, image, fill and border.</summary>
    Public Class LightVisualElement
        Inherits Telerik.WinControls.RadItem
        Public Property BorderWidth As Single = 1.0F
        Public Property DrawBorder As Boolean
        Public Property TextWrap As Boolean
    End Class

End Namespace

Namespace Global.Telerik.WinControls

    Public Enum GradientStyles
        Solid
        Linear
    End Enum

End Namespace

Namespace Global.Telerik.WinControls.Primitives

    ''' <summary>The border drawn around an element.</summary>
    Public Class BorderPrimitive
        Inherits Telerik.WinControls.RadElement
    End Class

    ''' <summary>The fill drawn behind an element.</summary>
    Public Class FillPrimitive
        Inherits Telerik.WinControls.RadElement
        Public Property NumberOfColors As Integer = 2
        Public Property GradientStyle As Telerik.WinControls.GradientStyles
    End Class

    ''' <summary>The text of an element.</summary>
    Friend Class TextPrimitive
        Inherits Telerik.WinControls.RadElement
    End Class

End Namespace

Namespace Global.Telerik.WinControls.Layouts

    Public Enum Dock
        Left
        Right
    End Enum

    ''' <summary>An element that docks its children to its sides.</summary>
    Public Class DockLayoutPanel
        Inherits Telerik.WinControls.RadElement

        ' Elements are not laid out by the stand-in (their controls are), so the side is not kept.
        Public Shared Sub SetDock(ByVal poElement As Telerik.WinControls.RadElement, ByVal peDock As Dock)
        End Sub
    End Class

End Namespace
