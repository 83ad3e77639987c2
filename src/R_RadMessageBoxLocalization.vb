Imports Telerik.WinControls
Imports System.Threading
Imports R_Common


Public Class R_RadMessageBoxLocalization
    Inherits RadMessageLocalizationProvider

    Public Overrides Function GetLocalizedString(id As String) As String
        Dim lulture As System.Globalization.CultureInfo
        lulture = Thread.CurrentThread.CurrentUICulture
        ' Keys are "Msg" & id in TallaTec_msgrsc, read for the thread's current UI culture.
        Return R_Common.R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "Msg" & id, lulture, "TallaTec_msgrsc")
    End Function

End Class
