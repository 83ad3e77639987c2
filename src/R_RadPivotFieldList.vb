Imports Telerik.WinControls.UI

''' <summary>
''' The toolbox shows the RadPivotFieldList icon.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(Telerik.WinControls.UI.RadPivotFieldList))> _
Public Class R_RadPivotFieldList

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor so InitializeComponent runs exactly once. The
        ' container then disposes this component along with itself.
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

End Class
