' Linear gauge that, once initialized, turns off the root element's default disabled painting, so
' stock disabled rendering is skipped.
Imports Telerik.WinControls.UI.Gauges

<System.Drawing.ToolboxBitmap(GetType(RadLinearGauge))> _
Public Class R_RadLinearGauge
    Inherits RadLinearGauge

#Region "Init Methods"
    Private Sub R_RadLinearGauge_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Me.RootElement.UseDefaultDisabledPaint = False
    End Sub
#End Region

End Class
