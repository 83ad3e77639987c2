#Region "<Interface>"

''' <summary>
''' R_FormBase itnerface
''' </summary>
Friend Interface R_IFormBase
    ''' <summary>
    ''' For R_FormBase _InitFromMaster without Data
    ''' </summary>
    Sub _InitFromMaster(ByVal poParameter As Object, ByVal peFormModel As R_eFormModel, ByVal poButton As Telerik.WinControls.UI.RadButton, Optional ByVal poGridLookUp As R_RadGridView = Nothing)
    ''' <summary>
    ''' Return From Detail to main form
    ''' </summary>
    Sub _ReturnFromDetail(ByVal poOwnedForm As R_FormBase, ByVal poButton As Telerik.WinControls.UI.RadButton)
    ''' <summary>
    ''' Return From View to main form
    ''' </summary>
    Sub _ReturnFromView(ByVal poOwnedForm As R_FormBase, ByVal poButton As Telerik.WinControls.UI.RadButton)
    ''' <summary>
    ''' Return From PRint Process to main form
    ''' </summary>
    Sub _ReturnFromPrint(ByVal poOwnedForm As R_FormBase, ByVal poButton As Telerik.WinControls.UI.RadButton)
    ''' <summary>
    ''' Return From Runform (ex : Saldo ) to main form
    ''' </summary>
    Sub _ReturnFromRunForm(ByVal poOwnedForm As R_FormBase, ByVal poButton As Telerik.WinControls.UI.RadButton)
    ''' <summary>
    ''' Return From RunProg (im/ex-port data) to main form
    ''' </summary>
    Sub _ReturnFromRunProg(ByVal poOwnedForm As R_FormBase, ByVal poButton As Telerik.WinControls.UI.RadButton)
    ''' <summary>
    ''' Return From Inquiry to main form
    ''' </summary>
    Sub _ReturnFromInquiry(ByVal poOwnedForm As R_FormBase, ByVal poButton As Telerik.WinControls.UI.RadButton)

    ''' <summary>
    ''' pcStatus is a plain string, not an enum. Its values must match what each conductor's
    ''' NotifyStatus handles.
    ''' </summary>
    Sub _NotifyAllConductor(ByVal poSenderConductor As R_IConductor, ByVal pcStatus As String)
    ''' <summary>
    ''' R_eFormModel members are implicitly numbered, so any stored value depends on declaration
    ''' order.
    ''' </summary>
    Function _getFormModel() As R_eFormModel
    ''' <summary>
    ''' Returns Object rather than RadButton, so callers must cast the result.
    ''' </summary>
    Function _getActionButton() As Object
    ''' <summary>
    ''' The grid argument of _InitFromMaster is optional and defaults to Nothing. Callers of this
    ''' getter should handle Nothing.
    ''' </summary>
    Function _getGridLookUp() As R_RadGridView
End Interface

''' <summary>
''' Form Access as an interface
''' </summary>
Public Interface R_IFormAccess
    ''' <summary>
    ''' to Check access model
    ''' </summary>
    Property R_AccessDetail() As String
    ''' <summary>
    ''' To Set Access Form
    ''' </summary>
    Sub _SetAccess(ByVal pcAccess As String)
End Interface
#End Region
