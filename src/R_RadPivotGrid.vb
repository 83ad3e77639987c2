' A pivot grid with designer-style constructors: the container overload adds the grid to the
' container when one is passed, and both constructors run InitializeComponent.
Imports Telerik.WinControls.UI

<System.Drawing.ToolboxBitmapAttribute(GetType(Telerik.WinControls.UI.RadPivotGrid))> _
Partial Public Class R_RadPivotGrid

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Themes are looked up under RadPivotGrid's type name, and assigned values are discarded.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(Telerik.WinControls.UI.RadPivotGrid).FullName
        End Get
        Set(ByVal value As String)

        End Set
    End Property
End Class
