' Shows a pop-up dialog that saves a pivot layout as a named template through a remote pivot
' service. The owner opens it with an R_PivotFormPar. The init handler copies that object's values
' into fields. It also reads the R_InitPivot app setting, which switches the dialog between normal
' "ADD" saving and an "INITPIVOT" mode. The save handler builds a new R_PivotPar from the stored
' values plus the typed name and broadcast flag, then calls the service. It returns a clone and an
' OK result to the owner and closes; Cancel only reports Cancel. Errors are collected into one
' R_Exception and shown after the service client is closed.
Option Compare Text

Imports R_Common
Imports System.ServiceModel
Imports TallaTec.R_ServiceClientWrapper

Public Class R_PivotFormSave
    Private gcCompanyId As String = ""
    Private gcCurrentUser As String = ""
    Private gcProgramId As String = ""
    Private glCurrentUserBroadcast As Boolean = False
    Private glInitPivot As Boolean = False
    ''' <summary>
    ''' Holds the owner's pivot parameters; the save handler takes company, user, program and
    ''' template data from it.
    ''' </summary>
    Private goPivotPar As R_PivotPar
    Private Const C_ServiceName As String = "Helper/R_PivotService.svc"

    Private Sub R_RadButton2_Click(sender As Object, e As EventArgs) Handles R_RadButton2.Click
        DirectCast(Me.FindForm().Owner, R_FormBase).R_SetPopUpResult(Windows.Forms.DialogResult.Cancel)
        Me.FindForm().Close()
    End Sub

    Private Sub R_PivotFormSave_R_Init_From_Master(poParameter As Object) Handles Me.R_Init_From_Master
        Dim loPivotPar As R_PivotFormPar

        Try
            R_RadLabel1.Text = R_Utility.R_GetMessage(Me.GetType(), "SaveAs")
            rrccbBroadcast.Text = R_Utility.R_GetMessage(Me.GetType(), "BroadcastTemplate")
            rrbSaveAs.Text = R_Utility.R_GetMessage(Me.GetType(), "Save")
            R_RadButton2.Text = R_Utility.R_GetMessage(Me.GetType(), "Cancel")
            ' Option Compare Text makes this comparison ignore case. A missing key makes
            ' AppSettings return Nothing, so Trim throws and the Catch falls back to normal mode.
            glInitPivot = IIf(System.Configuration.ConfigurationManager.AppSettings("R_InitPivot").Trim() = "INITIALIZE", True, False)
        Catch ex As Exception
            glInitPivot = False
        End Try

        ' Each field below is read once here and used later by the save handler.
        loPivotPar = DirectCast(poParameter, R_PivotFormPar)
        gcCompanyId = loPivotPar.CCOMPANY_ID.ToString().Trim()
        gcCurrentUser = loPivotPar.CCURRENT_USER.ToString().Trim()
        gcProgramId = loPivotPar.CPROGRAM_ID.ToString().Trim()
        glCurrentUserBroadcast = loPivotPar.LCURRENT_USER_BROADCAST
        goPivotPar = loPivotPar.OPIVOT_PAR
        loPivotPar = Nothing

        ' Init mode locks both inputs. Otherwise broadcast starts unchecked and can be ticked only
        ' if the owner allows broadcasting for the current user.
        If (glInitPivot = True) Then
            rrtbSaveAs.Enabled = False
            rrccbBroadcast.Enabled = False
        Else
            rrccbBroadcast.Checked = False
            rrccbBroadcast.Enabled = glCurrentUserBroadcast
        End If

    End Sub

    Private Sub rrbSaveAs_Click(sender As Object, e As EventArgs) Handles rrbSaveAs.Click
        Dim loEx As R_Exception = New R_Exception()
        Dim lcTemplateName As R_PivotPar
        Dim loPivotService As R_PivotServiceClient = R_ServiceClientWrapper.R_GetServiceClient(Of IR_PivotService, R_PivotServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Try
            ' The name is required only in normal mode. Exit Sub still runs the Finally block, so
            ' the client is closed.
            If (glInitPivot = False) Then
                If String.IsNullOrWhiteSpace(rrtbSaveAs.Text) Then
                    Telerik.WinControls.RadMessageBox.Show(R_Utility.R_GetMessage(Me.GetType(), "_InputTemplateName"), R_Utility.R_GetMessage(Me.GetType(), "_PivotTemplateSaveAs"), System.Windows.Forms.MessageBoxButtons.OK)
                    Exit Sub
                End If
            End If

            lcTemplateName = New R_PivotPar()
            lcTemplateName.CCOMPANY_ID = goPivotPar.CCOMPANY_ID.ToString().Trim()
            lcTemplateName.CUSER_ID = goPivotPar.CUSER_ID.ToString().Trim()
            lcTemplateName.CPROGRAM_ID = goPivotPar.CPROGRAM_ID.ToString().Trim()
            lcTemplateName.CTEMPLATE_ID = rrtbSaveAs.Text.ToString().Trim
            lcTemplateName.LTEMPLATE_BROADCAST = rrccbBroadcast.Checked
            lcTemplateName.OTEMPLATE_DATA = goPivotPar.OTEMPLATE_DATA
            lcTemplateName.CBY = goPivotPar.CUSER_ID.ToString().Trim

            ' The second argument selects the service operation: "INITPIVOT" in init mode, "ADD"
            ' otherwise.
            loPivotService.Svc_R_SavePivotTemplate(lcTemplateName, IIf(glInitPivot = True, "INITPIVOT", "ADD"))

            ' The owner receives a clone of the saved parameters before the OK result is set.
            DirectCast(Me.FindForm().Owner, R_FormBase).R_SetPopUpEntityResult(R_Utility.Clone(lcTemplateName))
            DirectCast(Me.FindForm().Owner, R_FormBase).R_SetPopUpResult(Windows.Forms.DialogResult.OK)
            Telerik.WinControls.RadMessageBox.Show(R_Utility.R_GetMessage(Me.GetType(), "_TemplateSaved"), "Info", System.Windows.Forms.MessageBoxButtons.OK)

            Me.FindForm().Close()
        Catch ex As FaultException(Of R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        Finally
            R_CloseServiceClient(loPivotService)
        End Try

        If loEx.Haserror = True Then
            Me.R_DisplayException(loEx)
        End If
    End Sub
End Class

''' <summary>
''' Carries the values an owner form passes into the save dialog.
''' </summary>
Public Class R_PivotFormPar
    Public Property CCOMPANY_ID As String
    Public Property CCURRENT_USER As String
    Public Property CPROGRAM_ID As String
    Public Property LCURRENT_USER_BROADCAST As Boolean
    Public Property OPIVOT_PAR As R_PivotPar
End Class
