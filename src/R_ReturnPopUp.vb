' A user control with OK and Cancel buttons that closes its hosting popup form and reports the
' outcome to that form's R_PopupOwner. Either button first raises R_ValidationPopUpResult, so a
' handler can veto the action and keep the form open. OK then raises R_SetPopUpResult so a handler
' can supply a result entity, which is cloned and handed to the owner before the OK result. Both
' click handlers cast FindForm to R_FormBase, so the control must sit on such a form with an owner
' set. Any exception reports Abort to the owner and is shown through the form's exception display.
Option Compare Text
Imports R_Common
<ToolboxBitmap(GetType(Telerik.WinControls.UI.RadButton))>
Public Class R_ReturnPopUp
    Implements System.ComponentModel.ISupportInitialize


#Region "Component & Events"
    ''' <summary>
    ''' Property delegate for returning value 
    ''' </summary>
    ''' <remarks>on Property :event R_SetPopUpResult as R_SetPopUpResultEventHandler</remarks>
    Public Event R_SetPopUpResult(ByRef poEntityResult As Object)

    ''' <summary>
    ''' Property delegate for validate the result, true = cancel action. false = success action
    ''' </summary>
    ''' <remarks>on Property :event R_ValidationPopUpResult as R_ValidationPopUpResultEventHandler</remarks>
    Public Event R_ValidationPopUpResult(ByRef plCancel As Boolean, poButton As DialogResult)

#End Region

#Region "Properties"
    <ComponentModel.Category("Sollania Library"), _
     ComponentModel.Browsable(False), _
     ComponentModel.Description("Button OK on R_ReturnPopUp")>
    Public ReadOnly Property R_OKButton() As R_RadButton
        Get
            Return btnOk
        End Get
    End Property

    <ComponentModel.Browsable(False), _
     ComponentModel.Description("Button Cancel on R_ReturnPopUp"), _
     ComponentModel.Category("Sollania Library")>
    Public ReadOnly Property R_CancelButton() As R_RadButton
        Get
            Return btnCancel
        End Get
    End Property
#End Region

#Region "Components"
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim loEx As New R_Exception
        Dim llIsCancel As Boolean
        Dim loVar As Object

        Try
            loVar = Nothing
            ' The flag starts False, so the action goes ahead unless a handler sets it True; the
            ' DialogResult tells the handler which button it is validating.
            RaiseEvent R_ValidationPopUpResult(llIsCancel, DialogResult.OK)
            If llIsCancel = True Then
                Exit Sub
            End If
            ' loVar starts as Nothing; a handler returns the entity through the ByRef argument,
            ' and if none assigns it, no entity is sent.
            RaiseEvent R_SetPopUpResult(loVar)

            If loVar Is Nothing = False Then
                ' A clone is passed, so later changes to the handler's object do not reach the
                ' owner.
                CType(Me.FindForm, R_FormBase).R_PopupOwner.R_SetPopUpEntityResult(R_Utility.Clone(loVar))
            End If

            ' The result is set before Close, so the owner already holds OK when the form closes.
            CType(Me.FindForm, R_FormBase).R_PopupOwner.R_SetPopUpResult(DialogResult.OK)
            Me.FindForm.Close()

        Catch ex As Exception
            ' A failure in a handler or an owner call reports Abort instead of OK, and the error
            ' is kept for display after the Try.
            CType(Me.FindForm, R_FormBase).R_PopupOwner.R_SetPopUpResult(DialogResult.Abort)
            loEx.Add(ex)
        End Try

        If loEx.Haserror = True Then
            CType(Me.FindForm, R_FormBase).R_DisplayException(loEx)
        End If

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Dim loEx As New R_Exception
        Dim llIsCancel As Boolean

        Try
            RaiseEvent R_ValidationPopUpResult(llIsCancel, DialogResult.Cancel)
            If llIsCancel = True Then
                ' Returning here leaves the form open and sends nothing to the owner.
                Exit Sub
            End If
            CType(Me.FindForm, R_FormBase).R_PopupOwner.R_SetPopUpResult(DialogResult.Cancel)
            Me.FindForm.Close()
        Catch ex As Exception
            CType(Me.FindForm, R_FormBase).R_PopupOwner.R_SetPopUpResult(DialogResult.Abort)
            loEx.Add(ex)
        End Try

        If loEx.Haserror = True Then
            CType(Me.FindForm, R_FormBase).R_DisplayException(loEx)
        End If

    End Sub
#End Region

#Region "Public Functions"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

   
#End Region

#Region "Overloading"
    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        ' Captions are looked up from message resources only at run time, so the designer never
        ' calls the resource lookup.
        If DesignMode = False Then
            btnCancel.Text = R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "Cancel", Nothing, "TallaTec_msgrsc")
            btnOk.Text = R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "MsgOK", Nothing, "TallaTec_msgrsc")
        End If
    End Sub

#End Region

End Class
