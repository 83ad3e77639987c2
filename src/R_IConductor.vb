#Region "<Interface>"
''' <summary>
''' Conductors form a tree. R_ConductorParent points up, and R_AddConductorChildCollection registers
''' children for the Child and MeAndChild methods.
''' </summary>
Public Interface R_IConductor
    ''' <summary>
    ''' R Conductor Parent
    ''' </summary>
    Property R_ConductorParent() As R_IConductor
    ''' <summary>
    ''' To Determined that this Conductor is Header or not
    ''' </summary>
    Property R_IsHeader() As Boolean
    ''' <summary>
    ''' R Group to Tie with GroupBox in UI
    ''' </summary>
    Property R_RadGroupBox() As R_IEnableGroup

    Sub R_AddConductorChildCollection(ByVal poConductor As R_IConductor)
    Sub R_SetMeAccess(ByVal pcAccess As String)
    ''' <summary>
    ''' If pcAccess is omitted, it arrives as an empty string.
    ''' </summary>
    Sub R_SetChildAccess(Optional ByVal pcAccess As String = "")
    Sub R_SetMeAndChildAccess(ByVal pcAccess As String)

    Sub R_SetButtonDataControlHasAccess()
    ''' <summary>
    ''' To Enable / Disabled Group Control Together with Group Panel and GroupBox
    ''' Call another child and Notifystatus child
    ''' </summary>
    Sub R_NotifyMeAndChildGroupBox(poSenderConductor As R_IConductor, pcStatus As String)
    Sub R_SetAccessButton(ByVal pcAccess As String)

    Function R_GetCurrentData() As Object
    Function R_CloneCurrentData() As Object

End Interface
#End Region
