#Region "<Interface>"
''' <summary>
''' to Enable /Disabled grid view action control in UI
''' </summary>
Public Interface R_IEnableGroup
    ''' <summary>
    ''' to Enable /Disabled grid view action control in UI
    ''' </summary>
    Sub NotifyStatus(ByVal pcStatus As String)
End Interface
#End Region
