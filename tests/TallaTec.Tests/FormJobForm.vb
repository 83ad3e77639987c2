Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports TallaTec

''' <summary>The small entity of the data-entry form of the form-job tests.</summary>
<DataContract>
Public Class FormJobCustomer
    <DataMember> Public Property CCODE As String
    <DataMember> Public Property CNAME As String
End Class

''' <summary>The child record of the form (its conductor has the panel that follows the header).</summary>
<DataContract>
Public Class FormJobContact
    <DataMember> Public Property CCONTACT As String
End Class

''' <summary>
''' A data-entry form built as a caller builds one in the designer: a header R_Conductor on a
''' BindingSource, text boxes registered with R_Enable* flags, the data buttons, and a child
''' conductor whose R_RadPanel follows the header's status. Its service handlers keep the records
''' in memory; Log lists the conductor events in the order they came.
''' </summary>
Public Class FormJobForm
    Inherits R_FormBase

    Friend WithEvents conCustomer As R_Conductor
    Friend WithEvents conContact As R_Conductor
    Friend bsCustomer As BindingSource
    Friend bsContact As BindingSource
    Friend grpCustomer As R_RadGroupBox
    Friend lblCode As R_RadLabel
    Friend txtCode As R_RadTextBox
    Friend txtName As R_RadTextBox
    Friend btnAdd As R_Add
    Friend btnEdit As R_Edit
    Friend btnSave As R_Save
    Friend btnDelete As R_Delete
    Friend pnlContact As R_RadPanel
    Friend txtContact As R_RadTextBox
    Friend errCustomer As R_ErrorProvider
    Private components As IContainer

    ''' <summary>The "server" records, by code.</summary>
    Public ReadOnly Store As New Dictionary(Of String, FormJobCustomer)
    Public ReadOnly Log As New List(Of String)
    Public CancelAdd As Boolean
    Public ServiceSaveReturnsNothing As Boolean
    Public ClosingSeen As Integer
    Public CancelClosing As Boolean
    ''' <summary>Lock and unlock requests: "Lock C1", "Unlock C1".</summary>
    Public ReadOnly Locks As New List(Of String)

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        components = New Container()
        conCustomer = New R_Conductor(components)
        conContact = New R_Conductor(components)
        bsCustomer = New BindingSource(components)
        bsContact = New BindingSource(components)
        grpCustomer = New R_RadGroupBox()
        lblCode = New R_RadLabel()
        txtCode = New R_RadTextBox()
        txtName = New R_RadTextBox()
        btnAdd = New R_Add()
        btnEdit = New R_Edit()
        btnSave = New R_Save()
        btnDelete = New R_Delete()
        pnlContact = New R_RadPanel()
        txtContact = New R_RadTextBox()
        errCustomer = New R_ErrorProvider(components)
        CType(conCustomer, ISupportInitialize).BeginInit()
        CType(conContact, ISupportInitialize).BeginInit()
        CType(bsCustomer, ISupportInitialize).BeginInit()
        CType(bsContact, ISupportInitialize).BeginInit()
        CType(grpCustomer, ISupportInitialize).BeginInit()
        CType(lblCode, ISupportInitialize).BeginInit()
        CType(txtCode, ISupportInitialize).BeginInit()
        CType(txtName, ISupportInitialize).BeginInit()
        CType(btnAdd, ISupportInitialize).BeginInit()
        CType(btnEdit, ISupportInitialize).BeginInit()
        CType(btnSave, ISupportInitialize).BeginInit()
        CType(btnDelete, ISupportInitialize).BeginInit()
        CType(pnlContact, ISupportInitialize).BeginInit()
        CType(txtContact, ISupportInitialize).BeginInit()
        CType(Me, ISupportInitialize).BeginInit()
        SuspendLayout()
        '
        'conCustomer
        '
        conCustomer.R_BindingSource = bsCustomer
        conCustomer.R_IsHeader = True
        '
        'conContact
        '
        conContact.R_BindingSource = bsContact
        conContact.R_ConductorParent = conCustomer
        conContact.R_RadGroupBox = pnlContact
        '
        'bsCustomer, bsContact
        '
        bsCustomer.DataSource = GetType(FormJobCustomer)
        bsContact.DataSource = GetType(FormJobContact)
        '
        'grpCustomer
        '
        grpCustomer.Controls.Add(lblCode)
        grpCustomer.Controls.Add(txtCode)
        grpCustomer.Controls.Add(txtName)
        grpCustomer.Location = New Drawing.Point(10, 10)
        grpCustomer.Size = New Drawing.Size(300, 90)
        grpCustomer.Text = "Customer"
        '
        'lblCode
        '
        lblCode.Location = New Drawing.Point(10, 20)
        lblCode.Text = "Code"
        '
        'txtCode
        '
        txtCode.DataBindings.Add(New Binding("Text", bsCustomer, "CCODE", True, DataSourceUpdateMode.OnPropertyChanged))
        txtCode.Location = New Drawing.Point(100, 20)
        txtCode.Name = "txtCode"
        txtCode.R_ConductorSource = conCustomer
        txtCode.R_EnableADD = True
        '
        'txtName
        '
        txtName.DataBindings.Add(New Binding("Text", bsCustomer, "CNAME", True, DataSourceUpdateMode.OnPropertyChanged))
        txtName.Location = New Drawing.Point(100, 50)
        txtName.Name = "txtName"
        txtName.R_ConductorSource = conCustomer
        txtName.R_EnableADD = True
        txtName.R_EnableEDIT = True
        '
        'data buttons
        '
        btnAdd.Location = New Drawing.Point(10, 110)
        btnAdd.Name = "btnAdd"
        btnAdd.R_ConductorSource = conCustomer
        btnAdd.Text = "Add"
        btnEdit.Location = New Drawing.Point(90, 110)
        btnEdit.Name = "btnEdit"
        btnEdit.R_ConductorSource = conCustomer
        btnEdit.Text = "Edit"
        btnSave.Location = New Drawing.Point(170, 110)
        btnSave.Name = "btnSave"
        btnSave.R_ConductorSource = conCustomer
        btnSave.Text = "Save"
        btnDelete.Location = New Drawing.Point(250, 110)
        btnDelete.Name = "btnDelete"
        btnDelete.R_ConductorSource = conCustomer
        btnDelete.Text = "Delete"
        '
        'pnlContact
        '
        pnlContact.Controls.Add(txtContact)
        pnlContact.Location = New Drawing.Point(10, 150)
        pnlContact.Size = New Drawing.Size(300, 40)
        '
        'txtContact
        '
        txtContact.DataBindings.Add(New Binding("Text", bsContact, "CCONTACT", True, DataSourceUpdateMode.OnPropertyChanged))
        txtContact.Location = New Drawing.Point(10, 10)
        txtContact.Name = "txtContact"
        txtContact.R_ConductorSource = conContact
        txtContact.R_EnableEDIT = True
        '
        'errCustomer
        '
        errCustomer.R_ConductorSource = conCustomer
        '
        'FormJobForm
        '
        ClientSize = New Drawing.Size(330, 200)
        Controls.Add(grpCustomer)
        Controls.Add(btnAdd)
        Controls.Add(btnEdit)
        Controls.Add(btnSave)
        Controls.Add(btnDelete)
        Controls.Add(pnlContact)
        Name = "FormJobForm"
        Text = "Customer"
        CType(conCustomer, ISupportInitialize).EndInit()
        CType(conContact, ISupportInitialize).EndInit()
        CType(bsCustomer, ISupportInitialize).EndInit()
        CType(bsContact, ISupportInitialize).EndInit()
        CType(grpCustomer, ISupportInitialize).EndInit()
        CType(lblCode, ISupportInitialize).EndInit()
        CType(txtCode, ISupportInitialize).EndInit()
        CType(txtName, ISupportInitialize).EndInit()
        CType(btnAdd, ISupportInitialize).EndInit()
        CType(btnEdit, ISupportInitialize).EndInit()
        CType(btnSave, ISupportInitialize).EndInit()
        CType(btnDelete, ISupportInitialize).EndInit()
        CType(pnlContact, ISupportInitialize).EndInit()
        CType(txtContact, ISupportInitialize).EndInit()
        CType(Me, ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>Types into a text box as a user does (the hosted text box of the control).</summary>
    Public Shared Sub TypeInto(ByVal poBox As R_RadTextBox, ByVal pcText As String)
        poBox.TextBoxElement.TextBoxItem.HostedControl.Text = pcText
    End Sub

#Region "Conductor handlers"

    Private Sub conCustomer_R_ServiceGetRecord(poEntity As Object, ByRef poEntityResult As Object) Handles conCustomer.R_ServiceGetRecord
        Log.Add("GetRecord")
        Dim loFound As FormJobCustomer = Nothing
        If Store.TryGetValue(CType(poEntity, FormJobCustomer).CCODE, loFound) Then
            poEntityResult = New FormJobCustomer With {.CCODE = loFound.CCODE, .CNAME = loFound.CNAME}
        End If
    End Sub

    Private Sub conCustomer_R_ServiceSave(poEntity As Object, peMode As R_Conductor.e_Mode, ByRef poEntityResult As Object) Handles conCustomer.R_ServiceSave
        Log.Add("ServiceSave " & peMode.ToString())
        If ServiceSaveReturnsNothing Then Return
        Dim loEntity As FormJobCustomer = CType(poEntity, FormJobCustomer)
        ' The "server" keeps names upper case, so a rebound result shows.
        Dim loSaved As New FormJobCustomer With {.CCODE = loEntity.CCODE, .CNAME = UCase(loEntity.CNAME)}
        Store(loSaved.CCODE) = loSaved
        poEntityResult = New FormJobCustomer With {.CCODE = loSaved.CCODE, .CNAME = loSaved.CNAME}
    End Sub

    Private Sub conCustomer_R_ServiceDelete(poEntity As Object) Handles conCustomer.R_ServiceDelete
        Log.Add("ServiceDelete")
        Store.Remove(CType(poEntity, FormJobCustomer).CCODE)
    End Sub

    Private Sub conCustomer_R_Display(poEntity As Object, peMode As R_Conductor.e_Mode) Handles conCustomer.R_Display
        Log.Add("Display " & If(poEntity Is Nothing, "-", CType(poEntity, FormJobCustomer).CCODE))
    End Sub

    Private Sub conCustomer_R_EvaluateEntity(poEntity As Object) Handles conCustomer.R_EvaluateEntity
        Log.Add("Evaluate " & CType(poEntity, FormJobCustomer).CCODE)
    End Sub

    Private Sub conCustomer_R_BeforeAdd(ByRef plCancel As Boolean) Handles conCustomer.R_BeforeAdd
        Log.Add("BeforeAdd")
        plCancel = CancelAdd
    End Sub

    Private Sub conCustomer_R_AfterAdd(ByRef poEntity As Object) Handles conCustomer.R_AfterAdd
        Log.Add("AfterAdd")
        CType(poEntity, FormJobCustomer).CNAME = "(new)"
    End Sub

    Private Sub conCustomer_R_Validation(poEntity As Object, peMode As R_Conductor.e_Mode, ByRef plCancel As Boolean) Handles conCustomer.R_Validation
        Log.Add("Validation")
        Dim loEntity As FormJobCustomer = CType(poEntity, FormJobCustomer)
        If String.IsNullOrWhiteSpace(loEntity.CCODE) Then
            plCancel = True
        End If
        errCustomer.SetError(txtName, If(String.IsNullOrWhiteSpace(loEntity.CNAME), "Name is required", ""))
    End Sub

    Private Sub conCustomer_R_Saving(ByRef poEntity As Object, peMode As R_Conductor.e_Mode) Handles conCustomer.R_Saving
        Log.Add("Saving")
        CType(poEntity, FormJobCustomer).CNAME = Trim(CType(poEntity, FormJobCustomer).CNAME)
    End Sub

    Private Sub conCustomer_R_AfterSave(poEntity As Object, peMode As R_Conductor.e_Mode) Handles conCustomer.R_AfterSave
        Log.Add("AfterSave " & peMode.ToString())
    End Sub

    Private Sub conCustomer_R_AfterDelete() Handles conCustomer.R_AfterDelete
        Log.Add("AfterDelete")
    End Sub

    ''' <summary>Locks are always granted here (the lock jobs have their own tests).</summary>
    Private Sub FormJobForm_R_LockUnlock(peLockUnlock As R_eLockUnlock, poEntity As Object, ByRef plSuccessLockUnlock As Boolean) Handles Me.R_LockUnlock
        Locks.Add(peLockUnlock.ToString() & " " & CType(poEntity, FormJobCustomer).CCODE)
        plSuccessLockUnlock = True
    End Sub

    Private Sub FormJobForm_R_FormClosing(ByRef e As Object) Handles Me.R_FormClosing
        ClosingSeen += 1
        If CancelClosing Then e.Cancel = True
    End Sub

#End Region

End Class
