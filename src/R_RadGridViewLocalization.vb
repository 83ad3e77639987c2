Imports Telerik.WinControls.UI.Localization
Imports R_Common
Imports System.Threading

Public Class R_RadGridViewLocalization
    Inherits RadGridLocalizationProvider

    Public Overrides Function GetLocalizedString(id As String) As String
        Dim lculture As System.Globalization.CultureInfo
        lculture = Thread.CurrentThread.CurrentUICulture
        ' Keys are "Grid" & id in TallaTec_msgrsc, read for the thread's current UI culture.
        Return R_Common.R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "Grid" & id, lculture, "TallaTec_msgrsc")
    End Function
End Class
