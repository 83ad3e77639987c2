' Stand-in for Telerik UI for WinForms (not the real product): visual element types
' (LightVisualElement, primitives, layouts), written from their callers in src/.

Namespace Global.Telerik.WinControls.UI

    ''' <summary>An element that draws its own text, image, fill and border.</summary>
    Public Class LightVisualElement
        Inherits Telerik.WinControls.RadItem
        Public Property BorderWidth As Single = 1.0F
        Public Property BorderColor As Color
        Public Property DrawBorder As Boolean
        Public Property DrawFill As Boolean
        Public Property DrawText As Boolean = True
        Public Property BackColor2 As Color
        Public Property BackColor3 As Color
        Public Property BackColor4 As Color
        Public Property GradientStyle As Telerik.WinControls.GradientStyles = Telerik.WinControls.GradientStyles.Solid
        Public Property TextWrap As Boolean
        Public Property ImageLayout As ImageLayout
    End Class

End Namespace

Namespace Global.Telerik.WinControls

    Public Enum GradientStyles
        Solid
        Linear
        Radial
        Glass
        OfficeGlass
        Gel
        Vista
    End Enum

End Namespace

Namespace Global.Telerik.WinControls.Primitives

    ''' <summary>The border drawn around an element.</summary>
    Public Class BorderPrimitive
        Inherits Telerik.WinControls.RadElement
        Public Property Width As Single = 1.0F
        Public Property ForeColor2 As Color
        Public Property GradientStyle As Telerik.WinControls.GradientStyles
    End Class

    ''' <summary>The fill drawn behind an element.</summary>
    Public Class FillPrimitive
        Inherits Telerik.WinControls.RadElement
        Public Property NumberOfColors As Integer = 2
        Public Property BackColor2 As Color
        Public Property GradientStyle As Telerik.WinControls.GradientStyles
    End Class

    ''' <summary>The text of an element.</summary>
    Public Class TextPrimitive
        Inherits Telerik.WinControls.RadElement
    End Class

End Namespace

Namespace Global.Telerik.WinControls.Layouts

    Public Enum Dock
        Left
        Top
        Right
        Bottom
    End Enum

    ''' <summary>An element that docks its children to its sides (the last one fills).</summary>
    Public Class DockLayoutPanel
        Inherits Telerik.WinControls.RadElement

        Private Shared ReadOnly _oDocks As New System.Runtime.CompilerServices.ConditionalWeakTable(Of Telerik.WinControls.RadElement, Object)

        Public Property LastChildFill As Boolean = True

        Public Shared Sub SetDock(ByVal poElement As Telerik.WinControls.RadElement, ByVal peDock As Dock)
            _oDocks.Remove(poElement)
            _oDocks.Add(poElement, peDock)
        End Sub

        Public Shared Function GetDock(ByVal poElement As Telerik.WinControls.RadElement) As Dock
            Dim loDock As Object = Nothing
            If _oDocks.TryGetValue(poElement, loDock) Then Return CType(loDock, Dock)
            Return Dock.Left
        End Function
    End Class

End Namespace
