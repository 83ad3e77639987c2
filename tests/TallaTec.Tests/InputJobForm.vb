Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.Serialization
Imports TallaTec

''' <summary>
''' A form derived from R_FormBase that the input-control tests put controls on as the designer
''' does (BeginInit, properties, Controls.Add, EndInit), with a plain button to move the focus to.
''' </summary>
Public Class InputJobForm
    Inherits R_FormBase

    Friend ReadOnly Other As New Button With {.Name = "btnOther", .Text = "Other", .Location = New Point(300, 10)}

    Public Sub New()
        ClientSize = New Size(420, 260)
        Controls.Add(Other)
    End Sub

    ''' <summary>Puts the control on the form as InitializeComponent would.</summary>
    Public Function Place(Of T As Control)(ByVal poControl As T, ByVal poSetup As Action(Of T)) As T
        Dim loInit = TryCast(poControl, ISupportInitialize)
        If loInit IsNot Nothing Then loInit.BeginInit()
        poControl.Location = New Point(10, 10 + 30 * (Controls.Count - 1))
        If poSetup IsNot Nothing Then poSetup(poControl)
        Controls.Add(poControl)
        If loInit IsNot Nothing Then loInit.EndInit()
        Return poControl
    End Function

    ''' <summary>Shows the form and lets it settle.</summary>
    Public Sub Open()
        Show()
        Activate()
        Application.DoEvents()
    End Sub

End Class

''' <summary>The entity of the e-mail form.</summary>
<DataContract>
Public Class InputJobContact
    <DataMember> Public Property CCODE As String
    <DataMember> Public Property CEMAIL As String
End Class

''' <summary>
''' A data-entry form with an e-mail R_RadMaskedEditBox joined to the header conductor, built as
''' the designer builds one; its save handler keeps the records in memory.
''' </summary>
Public Class InputMailForm
    Inherits R_FormBase

    Friend WithEvents conContact As R_Conductor
    Friend bsContact As BindingSource
    Friend txtMail As R_RadMaskedEditBox
    Friend btnEdit As R_Edit
    Friend btnSave As R_Save
    Friend ReadOnly Other As New Button With {.Name = "btnOther", .Text = "Other", .Location = New Point(300, 10)}
    Private components As IContainer

    Public ReadOnly Store As New Dictionary(Of String, InputJobContact)

    Public Sub New()
        components = New Container()
        conContact = New R_Conductor(components)
        bsContact = New BindingSource(components)
        txtMail = New R_RadMaskedEditBox()
        btnEdit = New R_Edit()
        btnSave = New R_Save()
        CType(conContact, ISupportInitialize).BeginInit()
        CType(bsContact, ISupportInitialize).BeginInit()
        CType(txtMail, ISupportInitialize).BeginInit()
        CType(btnEdit, ISupportInitialize).BeginInit()
        CType(btnSave, ISupportInitialize).BeginInit()
        SuspendLayout()
        conContact.R_BindingSource = bsContact
        conContact.R_IsHeader = True
        bsContact.DataSource = GetType(InputJobContact)
        txtMail.DataBindings.Add(New Binding("Text", bsContact, "CEMAIL", True, DataSourceUpdateMode.OnPropertyChanged))
        txtMail.Location = New Point(10, 10)
        txtMail.Name = "txtMail"
        txtMail.R_IsAmount = False
        txtMail.MaskType = Telerik.WinControls.UI.MaskType.EMail
        txtMail.R_ConductorSource = conContact
        txtMail.R_EnableEDIT = True
        btnEdit.Location = New Point(10, 50)
        btnEdit.Name = "btnEdit"
        btnEdit.R_ConductorSource = conContact
        btnEdit.Text = "Edit"
        btnSave.Location = New Point(90, 50)
        btnSave.Name = "btnSave"
        btnSave.R_ConductorSource = conContact
        btnSave.Text = "Save"
        ClientSize = New Size(420, 120)
        Controls.Add(txtMail)
        Controls.Add(btnEdit)
        Controls.Add(btnSave)
        Controls.Add(Other)
        Name = "InputMailForm"
        CType(conContact, ISupportInitialize).EndInit()
        CType(bsContact, ISupportInitialize).EndInit()
        CType(txtMail, ISupportInitialize).EndInit()
        CType(btnEdit, ISupportInitialize).EndInit()
        CType(btnSave, ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Sub conContact_R_ServiceGetRecord(poEntity As Object, ByRef poEntityResult As Object) Handles conContact.R_ServiceGetRecord
        Dim loFound As InputJobContact = Nothing
        If Store.TryGetValue(CType(poEntity, InputJobContact).CCODE, loFound) Then
            poEntityResult = New InputJobContact With {.CCODE = loFound.CCODE, .CEMAIL = loFound.CEMAIL}
        End If
    End Sub

    Private Sub InputMailForm_R_LockUnlock(peLockUnlock As R_eLockUnlock, poEntity As Object, ByRef plSuccessLockUnlock As Boolean) Handles Me.R_LockUnlock
        plSuccessLockUnlock = True
    End Sub

    Private Sub conContact_R_ServiceSave(poEntity As Object, peMode As R_Conductor.e_Mode, ByRef poEntityResult As Object) Handles conContact.R_ServiceSave
        Dim loEntity As InputJobContact = CType(poEntity, InputJobContact)
        Store(loEntity.CCODE) = New InputJobContact With {.CCODE = loEntity.CCODE, .CEMAIL = loEntity.CEMAIL}
        poEntityResult = New InputJobContact With {.CCODE = loEntity.CCODE, .CEMAIL = loEntity.CEMAIL}
    End Sub

End Class

''' <summary>Input as a user gives it: window messages to the control that has the focus.</summary>
Public Module UserInput

    Private ReadOnly _oWndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)

    Private Sub Send(ByVal poTarget As Control, ByVal pnMsg As Integer, ByVal pnWParam As Integer, Optional ByVal pnLParam As Integer = 0)
        Dim loMessage = Message.Create(poTarget.Handle, pnMsg, New IntPtr(pnWParam), New IntPtr(pnLParam))
        _oWndProc.Invoke(poTarget, New Object() {loMessage})
    End Sub

    ''' <summary>Types the characters into the text box (WM_CHAR each, as the keyboard does).</summary>
    Public Sub TypeText(ByVal poBox As Control, ByVal pcText As String)
        For Each lcChar As Char In pcText
            Send(poBox, &H102, AscW(lcChar))
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>Presses and releases a key (WM_KEYDOWN, WM_KEYUP).</summary>
    Public Sub PressKey(ByVal poBox As Control, ByVal peKey As Keys)
        Send(poBox, &H100, CInt(peKey))
        Send(poBox, &H101, CInt(peKey))
        Application.DoEvents()
    End Sub

    ''' <summary>Left mouse button down (True) or up (False) in the middle of the control.</summary>
    Public Sub Mouse(ByVal poControl As Control, ByVal plDown As Boolean)
        Dim lnPoint As Integer = (poControl.Height \ 2) << 16 Or (poControl.Width \ 2)
        Send(poControl, If(plDown, &H201, &H202), If(plDown, 1, 0), lnPoint)
        Application.DoEvents()
    End Sub

    ''' <summary>Moves the focus into the control.</summary>
    Public Sub Enter(ByVal poBox As Control)
        poBox.Focus()
        Application.DoEvents()
    End Sub

    ''' <summary>Moves the focus on to poNext, as Tab or a click would.</summary>
    Public Sub Leave(ByVal poNext As Control)
        poNext.Focus()
        Application.DoEvents()
    End Sub

End Module

''' <summary>
''' The session cultures set through R_IGlobalVarInitiator as a host sets them (UI culture, then
''' number and date formats of a culture, optionally adjusted); en-US is put back on Dispose.
''' </summary>
Public Class SessionCulture
    Implements IDisposable

    Public Sub New(ByVal peCulture As R_Common.eCulture, ByVal pcFormats As String, Optional ByVal poAdjust As Action(Of CultureInfo) = Nothing)
        Apply(peCulture, pcFormats, poAdjust)
    End Sub

    Private Shared Sub Apply(ByVal peCulture As R_Common.eCulture, ByVal pcFormats As String, ByVal poAdjust As Action(Of CultureInfo))
        Dim loInit As R_IGlobalVarInitiator = New R_GlobalVar()
        loInit.Set_CultureUI(peCulture)
        Dim loFormats As New CultureInfo(pcFormats)
        If poAdjust IsNot Nothing Then poAdjust(loFormats)
        loInit.Set_CultureFormat(loFormats.NumberFormat, loFormats.DateTimeFormat)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Apply(R_Common.eCulture.English, "en-US", Nothing)
    End Sub

End Class

''' <summary>
''' The caller's resource assembly that R_ResourceId captions are read from: for forms in the
''' namespace TallaTec.Tests it is "TallaTec.TestsResources", holding Resources_Dummy_Class and the
''' resource "TallaTec.TestsResources_msgrsc". It is written once into the temp folder and handed
''' to the loader when the library asks for it by name.
''' </summary>
Public Module CallerResources

    Public Const Name As String = "TallaTec.TestsResources"
    Private _cPath As String

    ''' <summary>Captions of the caller's resource file.</summary>
    Public ReadOnly Captions As New Dictionary(Of String, String) From {
        {"lblCustomerCode", "Customer code"},
        {"btnPost", "Post invoice"},
        {"Qty", "Quantity"}}

    Public Sub Register()
        SyncLock Captions
            If _cPath IsNot Nothing Then Return
            Dim lcFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "tallatec-tests-" & Guid.NewGuid().ToString("N"))
            IO.Directory.CreateDirectory(lcFolder)
            Dim loBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName(Name), Emit.AssemblyBuilderAccess.Save, lcFolder)
            Dim loModule = loBuilder.DefineDynamicModule(Name, Name & ".dll")
            loModule.DefineType(Name & ".Resources_Dummy_Class", TypeAttributes.Public).CreateType()
            Dim loWriter = loModule.DefineResource(Name & "." & Name & "_msgrsc.resources", "", ResourceAttributes.Public)
            For Each loPair In Captions
                loWriter.AddResource(loPair.Key, loPair.Value)
            Next
            loBuilder.Save(Name & ".dll")
            _cPath = IO.Path.Combine(lcFolder, Name & ".dll")
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, Function(s, e)
                                                                    If New AssemblyName(e.Name).Name = Name Then Return Assembly.LoadFrom(_cPath)
                                                                    Return Nothing
                                                                End Function
        End SyncLock
    End Sub

End Module
