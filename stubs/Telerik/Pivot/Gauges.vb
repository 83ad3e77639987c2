' Stand-in for Telerik UI for WinForms (not the real product): the gauge controls
' (Telerik.WinControls.UI.Gauges), written from their callers in src/. They are plain controls.

Namespace Global.Telerik.WinControls.UI.Gauges

    Public Class RadBulletGraph
        Inherits Telerik.WinControls.RadControl
    End Class

    Public Class RadLinearGauge
        Inherits Telerik.WinControls.RadControl
    End Class

    Public Class RadRadialGauge
        Inherits Telerik.WinControls.RadControl
    End Class

End Namespace
