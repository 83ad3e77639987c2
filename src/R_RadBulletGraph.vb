''' <summary>
''' A bullet graph that turns off the root element's default disabled painting once it is
''' initialized.
''' </summary>
<ToolboxBitmap(GetType(Telerik.WinControls.UI.Gauges.RadBulletGraph))> _
Public Class R_RadBulletGraph
    Inherits Telerik.WinControls.UI.Gauges.RadBulletGraph

    Private Sub R_RadBulletGraph_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
        Me.RootElement.UseDefaultDisabledPaint = False
    End Sub

End Class
