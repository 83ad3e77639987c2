' A control that fills a template drop-down from the pivot service and exposes the selected
' template. R_LoadPivotTemplate gets a proxy, requests the template list and binds it to
' BSPivotTemplate. The proxy is then closed and any collected errors are rethrown. The other
' methods read or change BSPivotTemplate.Current, so they only have data once a load has
' succeeded.
Option Compare Text
Imports R_Common
Public Class R_PivotTemplateDropDownListUC
    Private Const C_ServiceName As String = "Helper/R_PivotService.svc"


    Public Sub R_LoadPivotTemplate(ByVal poPivotPar As R_Common.R_PivotPar)
        Dim loEx As New R_Common.R_Exception
        Dim loRtn As R_Common.R_PivotPar
        Dim loResult As List(Of R_Common.R_PivotPar)
        Dim loProxy As R_PivotServiceClient

        ' The proxy is created before the Try, so the Finally can always close it; an error while
        ' creating it escapes directly rather than being collected in loEx.
        loProxy = R_ServiceClientWrapper.R_GetServiceClient(Of IR_PivotService, R_PivotServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Try
            If (poPivotPar Is Nothing) Then

                Throw New Exception("Please input parameter for template")
            End If
            loRtn = poPivotPar

            'Panggil Proxy
            loResult = loProxy.Svc_R_LoadPivotTemplateList(loRtn)
            BSPivotTemplate.DataSource = loResult
        Catch ex As ServiceModel.FaultException(Of R_Common.R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As ServiceModel.FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        Finally
            R_ServiceClientWrapper.R_CloseServiceClient(loProxy)
        End Try

        ' Errors are rethrown only after the proxy has been closed, so a failed load still
        ' releases the client.
        loEx.ThrowExceptionIfErrors()
    End Sub

    Public Function R_GetCurrentData() As R_Common.R_PivotPar
        ' This returns Nothing when the binding source has no current item, for example after an
        ' empty list.
        Return DirectCast(BSPivotTemplate.Current, R_Common.R_PivotPar)
    End Function

    Public Function R_SetCurrentData(ByVal poPivotPar As R_Common.R_PivotPar) As R_Common.R_PivotPar
        ' The returned item is whatever BSPivotTemplate.Current is after the drop-down's selected
        ' value changes.
        R_RadDropDownList1.SelectedValue = poPivotPar.CTEMPLATE_ID
        Return R_GetCurrentData()
    End Function

    Friend Sub _UpdateCurrentData(ByVal plBroadcast As Boolean)
        ' This sets the flag on the bound object itself, so anyone holding that same item sees the
        ' change.
        DirectCast(BSPivotTemplate.Current, R_Common.R_PivotPar).LTEMPLATE_BROADCAST = plBroadcast
    End Sub

End Class
