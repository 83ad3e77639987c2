' A radial gauge that turns off the default disabled painting of its root element when it is
' initialized.
Imports Telerik.WinControls.UI.Gauges

<System.Drawing.ToolboxBitmap(GetType(Telerik.WinControls.UI.Gauges.RadRadialGauge))> _
Public Class R_RadRadialGauge
    Inherits RadRadialGauge

    Private Sub R_RadRadialGauge_Initialized(sender As Object, e As System.EventArgs) Handles Me.Initialized
        Me.RootElement.UseDefaultDisabledPaint = False
    End Sub
End Class
