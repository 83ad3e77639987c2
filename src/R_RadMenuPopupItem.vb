' A menu item that, when clicked, opens a popup form supplied by its event handlers. A click can
' first lock the parent form's sub-detail and take the parent's detail access. It then raises
' R_Before_Open_Form and R_Access_PopUp_Form, and initializes, titles and shows the returned form
' either modally or modelessly. After a modal close with OK or Cancel, R_After_Open_Form reports
' the parent's popup result and entity. Exceptions are collected and shown through the parent once
' at the end.
Imports Telerik.WinControls.UI
Imports R_Common
Imports System.ComponentModel

''' <summary>
''' This control is always attached to R_Form.
''' A control that is used to call a form that can be used as inquiry form or master entry.
''' </summary>
Partial Public Class R_RadMenuPopupItem
    Inherits R_RadMenuButtonItem
    Implements R_IPopup


#Region "Definitions"

    ''' <summary>
    ''' When True, a click locks the parent's sub-detail before opening and reads access from the
    ''' parent instead of using the default list.
    ''' </summary>
    Private _lWithLock As Boolean = False
    Private _cTitle As String
    Private _IsShowDialog As Boolean = True

#End Region

#Region "Property"

#Region "Popup Properties"

#Region "With_Lock"
    ''' <summary>
    ''' Set this to True if you want to use locking before opening PopUp Form
    ''' </summary>
    <Category("Sollania PopUp Button"), DefaultValue(False), Bindable(False), Browsable(True), Description("Set this to True if you want to use locking before opening PopUp Form")>
    Public Property R_WithLock() As Boolean Implements R_IPopup.R_WithLock
        Get
            Return _lWithLock
        End Get
        Set(ByVal value As Boolean)
            _lWithLock = value
        End Set
    End Property
#End Region

#Region "Title Form"
    ''' <summary>
    ''' Set title form
    ''' </summary>
    <Category("Sollania Form Title"), Browsable(True), Description("Set title form")>
    Public Property R_Title As String Implements R_IPopup.R_Title
        Get
            Return _cTitle
        End Get
        Set(value As String)
            _cTitle = value
        End Set
    End Property
#End Region

#Region "Is Show Dialog"
    ''' <summary>
    ''' Set show dialog form
    ''' </summary>
    <Category("Sollania"), DefaultValue(True), Browsable(True), Description("Set show dialog form")>
    Public Property R_IsShowDialog As Boolean Implements R_IPopup.R_IsShowDialog
        Get
            Return _IsShowDialog
        End Get
        Set(value As Boolean)
            _IsShowDialog = value
        End Set
    End Property
#End Region
#End Region

#End Region

#Region "Event"

#Region "Event Before Open"
    Public Event R_Before_Open_Form As R_IPopup.R_Before_Open_FormEventHandler Implements R_IPopup.R_Before_Open_Form
#End Region

#Region "Event Access PopUp"
    Public Event R_Access_PopUp_Form As R_IPopup.R_Access_PopUp_FormEventHandler Implements R_IPopup.R_Access_PopUp_Form
#End Region

#Region "Event After Open"
    Public Event R_After_Open_Form As R_IPopup.R_After_Open_FormEventHandler Implements R_IPopup.R_After_Open_Form
#End Region

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor for R_RadMenuPopupItem
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Function & Method"

#Region "Sub_Click"

    Private Sub R_RadMenuPopupItem_Click(sender As Object, e As EventArgs) Handles Me.Click
        R_PopUp_Click()
    End Sub
    Private Sub R_PopUp_Click()
        Dim loNewInstance As R_FormBase = Nothing
        Dim loParameter As Object = Nothing
        ' Default access list used when no lock is taken; R_Access_PopUp_Form is raised with the
        ' current value before it is applied to the form.
        Dim lcAccess As String = "A,U,D,P,V"
        Dim loEx As R_Exception
        ' Tracks whether the Finally block must still unlock. It becomes True only after Lock
        ' succeeds, so a failed Lock is never undone.
        Dim llLocked As Boolean = False

        loEx = New R_Exception
        Try
            _ClosePopupDropDownButton()

            If _lWithLock = True Then
                R_FormParent.R_LockUnlockSubDetail(R_eLockUnlock.Lock)
                llLocked = True
                lcAccess = CType(R_FormParent, R_IFormAccess).R_AccessDetail
            End If

            ' Nothing is opened unless loNewInstance holds a form after these events are raised.
            RaiseEvent R_Before_Open_Form(loNewInstance, loParameter)
            RaiseEvent R_Access_PopUp_Form(lcAccess)

            If loNewInstance IsNot Nothing Then
                With CType(loNewInstance, R_IFormAccess)
                    ._SetAccess(lcAccess)
                End With

                ' Clears the parent's previous entity result, so the after-open event cannot
                ' report a value left over from an earlier popup.
                R_FormParent.R_SetPopUpEntityResult(Nothing)
                loNewInstance._InitFromMasterItem(loParameter, R_eFormModel.PopUp, Me, Nothing)

                If Not String.IsNullOrEmpty(_cTitle) Then
                    loNewInstance.Text = _cTitle
                End If
                loNewInstance._SetPopupOwner(R_FormParent)

                If _IsShowDialog Then
                    ' The owner is set so the dialog belongs to the parent form; ShowDialog blocks
                    ' until the dialog closes.
                    CType(loNewInstance, Windows.Forms.Form).Owner = CType(R_FormParent, Windows.Forms.Form)
                    CType(loNewInstance, Windows.Forms.Form).ShowDialog()
                    ' Cleared before the explicit unlock, so the Finally block does not unlock a
                    ' second time.
                    llLocked = False
                    If _lWithLock = True Then
                        R_FormParent.R_LockUnlockSubDetail(R_eLockUnlock.Unlock)
                    End If

                    With R_FormParent
                        ' Any other dialog result, such as Abort, raises no after-open event.
                        If .R_PopUpResult = Windows.Forms.DialogResult.OK OrElse .R_PopUpResult = Windows.Forms.DialogResult.Cancel Then
                            _After_Open_Form(.R_PopUpResult, .R_PopUpEntityResult)
                        End If
                    End With
                Else
                    ' In the modeless branch the parent form is disabled and any lock stays held.
                    ' llLocked is cleared, so the Finally block does not release the lock either.
                    With CType(R_FormParent, Form)
                        .Enabled = False
                    End With
                    loNewInstance.Show()
                    llLocked = False

                End If
            End If


        Catch ex As Exception
            ' Errors are gathered rather than rethrown, so the unlock in Finally still runs and
            ' all messages appear together.
            loEx.Add(ex)
        Finally
            If llLocked Then
                ' The unlock has its own Try, so a failure there is added to the same error list
                ' instead of replacing the original exception.
                Try
                    R_FormParent.R_LockUnlockSubDetail(R_eLockUnlock.Unlock)
                Catch ex As Exception
                    loEx.Add(ex)
                End Try
            End If
        End Try

        ' Errors are reported once through the parent. For example, if ShowDialog throws, llLocked
        ' is still True, so the sub-detail is unlocked first and the error is shown afterwards.
        If loEx.Haserror Then
            R_FormParent.R_DisplayException(loEx)
        End If
    End Sub
#End Region

#Region "Method"

    ''' <summary>
    ''' Raises the after open event with the popup result
    ''' </summary>
    Friend Sub _After_Open_Form(poPopupResult As Windows.Forms.DialogResult, poPopupEntityResult As Object)
        RaiseEvent R_After_Open_Form(poPopupResult, poPopupEntityResult)
    End Sub

    ''' <summary>
    ''' Interface implementation that forwards to the Friend method. Code holding an R_IPopup can
    ''' then raise R_After_Open_Form, which the modeless branch never raises itself.
    ''' </summary>
    Private Sub _After_Open_Form1(poPopupResult As Windows.Forms.DialogResult, poPopupEntityResult As Object) Implements R_IPopup._After_Open_Form
        _After_Open_Form(poPopupResult, poPopupEntityResult)
    End Sub
#End Region

#End Region

End Class
