''' <summary>
''' Interface to add RadlookupFind as a UserControlr
''' </summary>
Public Interface R_IPopup
    ''' <summary>
    ''' ByRef lets a handler change the popup access string that the raiser then reads.
    ''' </summary>
    Event R_Access_PopUp_Form(ByRef pcPopUpAccess As String)
    ''' <summary>
    ''' Both arguments are ByRef, so handlers may replace the target form and parameter before it
    ''' opens.
    ''' </summary>
    Event R_Before_Open_Form(ByRef poTargetForm As R_FormBase, ByRef poParameter As Object)
    Event R_After_Open_Form(ByVal poPopUpResult As System.Windows.Forms.DialogResult, ByVal poPopUpEntityResult As Object)
    ''' <summary>
    ''' To Determined PopUp is Showing Dialog or Not Showing Dialog
    ''' Example : In Rad Lookup if R_IsShowDialog = true then lookup Form is opened as Dialog if false is opened not as dialog
    ''' </summary>
    Property R_IsShowDialog() As Boolean
    Property R_Title() As String
    Property R_WithLock() As Boolean
    Sub _After_Open_Form(ByVal poPopupResult As System.Windows.Forms.DialogResult, ByVal poPopupEntityResult As Object)

End Interface
