' Implements a button that, when clicked, opens a pop-up form supplied by event handlers, and can
' first lock the hosting form's sub-detail. Handlers of R_Before_Open_Form provide the target form
' and its parameter, and handlers of R_Access_PopUp_Form may change the access string it receives.
' Before opening, the owner form's pop-up result is reset to Abort. After a modal dialog closes,
' R_After_Open_Form is raised only if that result became OK or Cancel. Errors from opening and
' from unlocking are gathered and shown once through the owner form.
Option Compare Text

Imports Telerik.WinControls
Imports System.ComponentModel
Imports Telerik.WinControls.UI
Imports System.Windows.Forms

<ToolboxBitmap(GetType(RadButton))>
Public Class R_PopUp
    Inherits R_RadButton

    <Bindable(False), Browsable(True), DefaultValue(False)>
    <Description("Set this to True if you want to use locking before opening PopUp Form")>
    <Category("Sollania Library")>
    Public Property R_WithLock As Boolean
        Get
            Return _lWithLock
        End Get
        Set(value As Boolean)
            _lWithLock = value
        End Set
    End Property
    Private _lWithLock As Boolean = False

    <Browsable(True)>
    <Description("Set title form")>
    <Category("Sollania Library")>
    Public Property R_Title As String
        Get
            Return _cTitle
        End Get
        Set(value As String)
            _cTitle = value
        End Set
    End Property
    Private _cTitle As String

    <Browsable(True), DefaultValue(True)>
    <Description("Set show dialog form")>
    <Category("Sollania Library")>
    Public Property R_IsShowDialog As Boolean
        Get
            Return _IsShowDialog
        End Get
        Set(value As Boolean)
            _IsShowDialog = value
        End Set
    End Property
    Private _IsShowDialog As Boolean = True

    ''' <summary>
    ''' Both parameters are ByRef so a handler can hand back the form to open and its parameter; if
    ''' no handler sets the form, the click does nothing.
    ''' </summary>
    Public Event R_Before_Open_Form(ByRef poTargetForm As R_FormBase, ByRef poParameter As Object)
    Public Event R_Access_PopUp_Form(ByRef pcPopUpAccess As String)
    Public Event R_After_Open_Form(ByVal poPopUpResult As DialogResult, poPopUpEntityResult As Object)

    Private Sub R_PopUp_Click(sender As Object, e As EventArgs) Handles Me.Click
        R_PopUp_Click()
    End Sub

    Private Sub R_PopUp_Click()
        Dim poParent As R_FormBase = Nothing
        Dim loParameter As Object = Nothing
        ' This default is kept only when locking is off; with locking it is replaced by the owner
        ' form's R_AccessDetail, and either value can still be changed by R_Access_PopUp_Form
        ' handlers.
        Dim lcAccess As String = "A,U,D,P,V"
        Dim loEx As New R_Common.R_Exception
        Dim llLocked As Boolean = False

        Try
            If _lWithLock Then
                CType(Me.FindForm(), R_FormBase).R_LockUnlockSubDetail(TallaTec.R_eLockUnlock.Lock)
                ' Set right after locking so the cleanup below unlocks if any later step throws.
                llLocked = True
                lcAccess = CType(Me.FindForm, R_IFormAccess).R_AccessDetail
            End If


            RaiseEvent R_Before_Open_Form(poParent, loParameter)
            RaiseEvent R_Access_PopUp_Form(lcAccess)

            If poParent IsNot Nothing Then
                Dim loAccess As R_IFormAccess = CType(poParent, R_IFormAccess)
                loAccess._SetAccess(lcAccess)
                ' Starts True; the validation call may set it False to stop the opening, which
                ' jumps straight to the shared cleanup.
                Dim llcancel As Boolean = True

                poParent._FormParameter = loParameter
                poParent._ValidationOpenPopupForm(loParameter, llcancel)

                If llcancel = False Then Exit Try

                ' Resetting both results means a dialog that closes without setting them leaves
                ' Abort, so R_After_Open_Form is not raised.
                CType(Me.FindForm(), R_FormBase).R_SetPopUpEntityResult(Nothing)
                CType(Me.FindForm(), R_FormBase).R_SetPopUpResult(DialogResult.Abort)

                CType(poParent, R_IFormBase)._InitFromMaster(loParameter, TallaTec.R_eFormModel.PopUp, Me, Nothing)
                If Not String.IsNullOrEmpty(_cTitle) Then
                    CType(poParent, Form).Text = _cTitle
                End If

                poParent._SetPopupOwner(CType(Me.FindForm, R_FormBase))
                If _IsShowDialog = True Then
                    CType(poParent, Form).Owner = Me.FindForm
                    ' The owner's position is saved before the dialog and written back after it
                    ' closes.
                    Dim location As Point
                    If Me.FindForm IsNot Nothing Then
                        location = CType(Me.FindForm(), Form).Location
                    End If
                    CType(poParent, Form).ShowDialog()
                    CType(Me.FindForm(), Form).Location = location
                    ' Unlock right after the modal dialog closes, clearing llLocked first so the
                    ' cleanup does not unlock a second time.
                    If _lWithLock Then
                        llLocked = False
                        CType(Me.FindForm(), R_FormBase).R_LockUnlockSubDetail(TallaTec.R_eLockUnlock.Unlock)
                    End If

                    With CType(Me.FindForm(), R_FormBase)
                        If .R_PopUpResult = DialogResult.OK OrElse .R_PopUpResult = DialogResult.Cancel Then
                            _After_Open_Form(.R_PopUpResult, .R_PopUpEntityResult)
                        End If
                    End With

                Else
                    ' Modeless path: the owner form is disabled and llLocked is cleared, so any
                    ' lock stays held after this method returns.
                    Me.FindForm.Enabled = False
                    CType(poParent, Form).Show()
                    llLocked = False
                End If
            End If

        Catch ex As Exception
            loEx.Add(ex)

        End Try

        ' Unlocking in its own Try lets an unlock failure be reported together with any earlier
        ' error.
        If llLocked Then
            Try
                CType(Me.FindForm(), R_FormBase).R_LockUnlockSubDetail(TallaTec.R_eLockUnlock.Unlock)
            Catch ex As Exception
                loEx.Add(ex)
            End Try
        End If

        If loEx.Haserror Then
            CType(Me.FindForm, R_FormBase).R_DisplayException(loEx)
        End If
    End Sub
    Friend Sub _After_Open_Form(ByVal poPopupResult As DialogResult, poPopupEntityResult As Object)
        RaiseEvent R_After_Open_Form(poPopupResult, poPopupEntityResult)
    End Sub
End Class
