Imports TallaTec

''' <summary>
''' The example's data-entry form: an R_Conductor on a BindingSource of Customer, bound text
''' boxes enabled per mode, the data buttons, a cancel button, a find button and a navigator grid.
''' The service handlers keep the records in memory; locks go to the locking service.
''' </summary>
Public Class CustomerForm
    Inherits R_FormBase

    Private components As System.ComponentModel.IContainer
    Private WithEvents conCustomer As R_Conductor
    Private bsCustomer As BindingSource
    Private bsGrid As BindingSource
    Private WithEvents gvCustomer As R_RadGridView
    Private WithEvents btnFind As R_Find
    Private WithEvents btnCancel As R_RadButton
    Private txtId, txtName, txtCity As R_RadTextBox

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        conCustomer = New R_Conductor(components)
        bsCustomer = New BindingSource(components) With {.DataSource = GetType(Customer)}
        bsGrid = New BindingSource(components) With {.DataSource = GetType(Customer)}
        gvCustomer = New R_RadGridView()
        btnFind = New R_Find()
        btnCancel = New R_RadButton()
        Dim loAdd As New R_Add(), loEdit As New R_Edit(), loSave As New R_Save(), loDelete As New R_Delete()
        Dim laInit As System.ComponentModel.ISupportInitialize() = {conCustomer, gvCustomer, btnFind, btnCancel, loAdd, loEdit, loSave, loDelete}
        For Each loItem In laInit : loItem.BeginInit() : Next
        SuspendLayout()

        conCustomer.R_BindingSource = bsCustomer
        conCustomer.R_IsHeader = True
        Dim lnTop As Integer = 12
        For Each loPair In {("Customer Id", "CCUSTOMER_ID"), ("Name", "CNAME"), ("City", "CCITY")}
            Dim loLabel As New R_RadLabel() With {.Text = loPair.Item1, .Location = New Point(12, lnTop + 2), .Size = New Size(90, 18)}
            Dim loText As New R_RadTextBox() With {.Name = "txt" & loPair.Item2, .Location = New Point(110, lnTop), .Size = New Size(220, 20)}
            loText.R_ConductorSource = conCustomer
            loText.R_EnableADD = True
            loText.R_EnableEDIT = loPair.Item2 <> "CCUSTOMER_ID"
            loText.DataBindings.Add("Text", bsCustomer, loPair.Item2, True)
            Controls.Add(loLabel)
            Controls.Add(loText)
            lnTop += 28
        Next
        txtId = Controls("txtCCUSTOMER_ID") : txtName = Controls("txtCNAME") : txtCity = Controls("txtCCITY")

        Dim lnLeft As Integer = 12
        For Each loButton As Control In {loAdd, loEdit, loSave, loDelete, btnCancel, btnFind}
            loButton.Location = New Point(lnLeft, lnTop + 4)
            loButton.Size = New Size(80, 24)
            If TypeOf loButton Is R_UpdSavBase Then CType(loButton, R_UpdSavBase).R_ConductorSource = conCustomer
            Controls.Add(loButton)
            lnLeft += 86
        Next
        btnCancel.Text = "Cancel"
        btnFind.Text = "Find"
        loAdd.Text = "Add" : loEdit.Text = "Edit" : loSave.Text = "Save" : loDelete.Text = "Delete"

        gvCustomer.Location = New Point(12, lnTop + 40)
        gvCustomer.Size = New Size(700, 260)
        gvCustomer.R_GridType = R_eGridType.Navigator
        gvCustomer.R_ConductorSource = conCustomer
        gvCustomer.DataSource = bsGrid
        For Each loPair In {("Customer Id", "CCUSTOMER_ID"), ("Name", "CNAME"), ("City", "CCITY")}
            gvCustomer.Columns.Add(New R_GridViewTextBoxColumn With {.Name = loPair.Item2, .FieldName = loPair.Item2, .HeaderText = loPair.Item1, .Width = 200})
        Next
        Controls.Add(gvCustomer)

        Name = "CustomerForm"
        Text = "Customers"
        ClientSize = New Size(730, 420)
        For Each loItem In laInit.Reverse() : loItem.EndInit() : Next
        ResumeLayout(False)
    End Sub

    Private Sub CustomerForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        gvCustomer.R_RefreshGrid("")
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        conCustomer._CANCEL()
    End Sub

#Region "Service handlers (in memory)"
    Private Sub conCustomer_R_ServiceGetRecord(poEntity As Object, ByRef poEntityResult As Object) Handles conCustomer.R_ServiceGetRecord
        poEntityResult = Customer.Find(CType(poEntity, Customer).CCUSTOMER_ID)
    End Sub

    Private Sub conCustomer_R_ServiceSave(poEntity As Object, peMode As R_Conductor.e_Mode, ByRef poEntityResult As Object) Handles conCustomer.R_ServiceSave
        Dim loEntity = CType(poEntity, Customer).Copy()
        Dim lnIndex = Customer.Store.FindIndex(Function(x) x.CCUSTOMER_ID = loEntity.CCUSTOMER_ID)
        If peMode = R_Conductor.e_Mode.AddMode Then
            If String.IsNullOrWhiteSpace(loEntity.CCUSTOMER_ID) OrElse lnIndex >= 0 Then Throw New Exception("Customer id is empty or already used.")
            Customer.Store.Add(loEntity)
        Else
            Customer.Store(lnIndex) = loEntity
        End If
        poEntityResult = loEntity.Copy()
    End Sub

    Private Sub conCustomer_R_ServiceDelete(poEntity As Object) Handles conCustomer.R_ServiceDelete
        Customer.Store.RemoveAll(Function(x) x.CCUSTOMER_ID = CType(poEntity, Customer).CCUSTOMER_ID)
    End Sub

    Private Sub gvCustomer_R_ServiceGetListRecord(poEntity As Object, ByRef poListEntityResult As Object) Handles gvCustomer.R_ServiceGetListRecord
        poListEntityResult = Customer.Store.Select(Function(x) x.Copy()).ToList()
    End Sub

    Private Sub CustomerForm_R_LockUnlock(peLockUnlock As R_eLockUnlock, poEntity As Object, ByRef plSuccessLockUnlock As Boolean) Handles Me.R_LockUnlock
        Dim lcKey As String = "CUSTOMER|" & CType(poEntity, Customer).CCUSTOMER_ID
        Dim loResult As R_LockingResult
        If peLockUnlock = R_eLockUnlock.Lock Then
            loResult = R_LockingClient.R_Lock(New R_Common.R_LockPar With {.RecordKey = lcKey, .UserId = R_GlobalVar.UserId})
        Else
            loResult = R_LockingClient.R_Unlock(New R_Common.R_UnlockPar With {.RecordKey = lcKey, .UserId = R_GlobalVar.UserId})
        End If
        plSuccessLockUnlock = loResult.IsSuccess
        If Not loResult.IsSuccess Then R_DisplayException(loResult.Exception)
    End Sub
#End Region

#Region "Find"
    Private Sub btnFind_R_Before_Open_Form(ByRef poTargetForm As R_FormBase, ByRef poParameter As Object) Handles btnFind.R_Before_Open_Form
        poTargetForm = New CustomerFindForm()
        poParameter = ""
    End Sub

    Private Sub btnFind_R_Return_Find(poReturnObject As Object) Handles btnFind.R_Return_Find
        If poReturnObject IsNot Nothing Then conCustomer.R_GetEntity(poReturnObject)
    End Sub
#End Region

End Class
