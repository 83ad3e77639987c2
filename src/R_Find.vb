' Button that opens a find form and routes the form's result back to the host form. A click asks
' R_Before_Open_Form handlers for the form and its parameter, disables the host form and shows the
' find form without blocking. R_ReturnLookupAndFind later re-enables the host, unlocks a header
' conductor when the form finds with lock, and lets R_FindModel handlers choose how the result is
' applied before R_Return_Find is raised. Enabled combines the requested value with the host
' form's inquiry state, and NotifyStatus maps form statuses onto it.
Option Compare Text
Imports System.ComponentModel
Imports Telerik.WinControls.UI
Imports R_Common

Partial Public Class R_Find
    Implements R_ILookUpAndFindButton

#Region "Auto Create Save Designer"
    ''' <summary>
    ''' Caption for the opened find form; Nothing or empty keeps the form's own caption.
    ''' </summary>
    Private _cTitle As String
    <Description("Set title form"), _
     Browsable(True), _
     Category("Sollania Form Title")> _
    Public Property R_Title As String
        Get
            Return _cTitle
        End Get
        Set(value As String)
            _cTitle = value
        End Set
    End Property

    ''' <summary>
    ''' Handlers fill both ByRef arguments: the form to open and the parameter passed to its
    ''' _InitFromMaster. Leaving the form Nothing cancels the open.
    ''' </summary>
    Public Delegate Sub R_Before_Open_FormEventHandler(ByRef poTargetForm As R_FormBase, ByRef poParameter As Object)
    Public Event R_Before_Open_Form As R_Find.R_Before_Open_FormEventHandler

    ''' <summary>
    ''' Needs _Conductor; without it only a warning box is shown. The host form is disabled before
    ''' Show, which does not block, and is re-enabled in R_ReturnLookupAndFind.
    ''' </summary>
    Protected Overrides Sub R_CRUD_Click(sender As Object, e As System.EventArgs)
        Dim ltChild As R_FormBase
        Dim loPar As Object

        If Not _Conductor Is Nothing Then
            ltChild = Nothing
            loPar = Nothing

            RaiseEvent R_Before_Open_Form(ltChild, loPar)

            If Not ltChild Is Nothing Then
                ' Owning the find form keeps it in front of the host window and closes it with the
                ' host.
                ltChild.Owner = Me.FindForm

                ltChild.StartPosition = FormStartPosition.CenterScreen
                If Not String.IsNullOrEmpty(_cTitle) Then ltChild.Text = _cTitle

                ' Starts the form in Find mode with the handler's parameter and this button as the
                ' R_ILookUpAndFindButton, whose _ReturnLookUpAndFind is R_ReturnLookupAndFind
                ' below.
                CType(ltChild, R_IFormBase)._InitFromMaster(loPar, R_eFormModel.Find, Me, Nothing)

                Me.FindForm.Enabled = False
                ltChild.Show()
            End If
        Else
            MsgBox("Conductor Source Can't Empty", MsgBoxStyle.Exclamation, "Warning")
        End If
    End Sub

#Region "Enable On Inquiry Form"
    ''' <summary>
    ''' Default False: on an inquiry form the button stays disabled unless this is set.
    ''' </summary>
    Private _EnableOnInquiry As Boolean = False

    <Browsable(True), _
   DefaultValue(False), _
   Description("Set 'true' if this control are enabled on Inquiry Form")> _
    Public Property R_EnableOnInquiry() As Boolean
        Get
            Return _EnableOnInquiry
        End Get

        Set(ByVal Value As Boolean)
            _EnableOnInquiry = Value
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base Enabled so enabling respects inquiry forms: with Value True, a non-inquiry
    ''' host gives True and an inquiry host gives R_EnableOnInquiry; with Value False the control is
    ''' disabled.
    ''' </summary>
    <Browsable(True), _
     DefaultValue(True)> _
    Public Overloads Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get

        Set(ByVal Value As Boolean)
            Dim llEnableOnInquiry As Boolean

            If Value Then
                llEnableOnInquiry = R_EnableOnInquiry

                ' With no host form yet, enabling is ignored; the host is cast to R_FormBase, so
                ' it must derive from it.
                If Not Me.FindForm Is Nothing Then
                    MyBase.Enabled = (Value And Not CType(Me.FindForm, R_FormBase).R_IsInquiryForm) Or _
                                     (Value And CType(Me.FindForm, R_FormBase).R_IsInquiryForm And llEnableOnInquiry)
                End If

            Else
                MyBase.Enabled = Value
            End If
        End Set
    End Property

#End Region

#End Region

#Region "For LookUp And Find Parameter"
    ''' <summary>
    ''' Unlocking happens before any handler runs, so a header conductor's find lock is released
    ''' whatever model is chosen. Without a conductor R_FindModel is not raised and R_Return_Find
    ''' gets the object as returned.
    ''' </summary>
    Private Sub R_ReturnLookupAndFind(poReturnObject As Object) Implements R_ILookUpAndFindButton._ReturnLookUpAndFind
        Dim leFindModel As R_eFindModel = R_eFindModel.Normal
        Dim loForm As R_FormBase = Me.FindForm
        ' Undoes the disable done in R_CRUD_Click.
        loForm.Enabled = True

        If Not _Conductor Is Nothing Then
            If _Conductor.R_IsHeader Then
                If loForm.R_FindWithLock Then
                    _Conductor.R_ReturnFindUnlock()
                End If
            End If

            ' The model starts as Normal and handlers may change it through ByRef. They receive
            ' the result of R_Utility.Clone, not the object later passed to R_Return_Find.
            RaiseEvent R_FindModel(leFindModel, R_Utility.Clone(poReturnObject))
            Select Case leFindModel
                ' NoDisplay hands Nothing to R_Return_Find and, for a header conductor, restores
                ' access from the form's trimmed R_Access, then returns before the later model
                ' handling.
                Case R_eFindModel.NoDisplay
                    poReturnObject = Nothing
                    RaiseEvent R_Return_Find(poReturnObject)

                    If _Conductor.R_IsHeader Then
                        CType(_Conductor, R_IConductor).R_SetMeAndChildAccess(loForm.R_Access.Trim)
                    End If

                    Exit Sub
            End Select
        End If

        ' Normal, Reset and ValueChange all pass the original object here; ValueChange then sets
        ' conductor access to "V".
        RaiseEvent R_Return_Find(poReturnObject)
        If Not _Conductor Is Nothing Then
            Select Case leFindModel
                Case R_eFindModel.Reset
                    If _Conductor.R_IsHeader And Not loForm.R_FindWithLock Then
                    End If

                Case R_eFindModel.ValueChange
                    CType(_Conductor, R_IConductor).R_SetMeAndChildAccess("V")
            End Select
        End If
    End Sub

    Public Delegate Sub R_FindModelEventHandler(ByRef peFindModel As R_eFindModel, ByVal poReturnObject As Object)
    Public Event R_FindModel As R_Find.R_FindModelEventHandler

    Public Delegate Sub R_Return_FindEventHandler(ByVal poReturnObject As Object)
    Public Event R_Return_Find As R_Find.R_Return_FindEventHandler

#End Region

#Region "Multi Language Property"
    ''' <summary>
    ''' Statuses are compared after LCase, so "Add" and "ADD" match too. Add and edit disable the
    ''' button, the other listed statuses enable it, and unknown statuses leave it unchanged.
    ''' Me.Enabled is the shadowing property, so the inquiry rule still applies.
    ''' </summary>
    Public Overrides Sub NotifyStatus(status As String, ByVal HasData As Boolean)
        Select Case LCase(status)
            Case "init"
                Me.Enabled = True

            Case "add"
                Me.Enabled = False

            Case "edit"
                Me.Enabled = False

            Case "normal"
                Me.Enabled = True

            Case "save"
                Me.Enabled = True

            Case "cancel"
                Me.Enabled = True

            Case "remove"
                Me.Enabled = True
        End Select
    End Sub
#End Region

    Private Sub R_Find_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' Skipped at design time and when Text is empty; the constructor sets Text, so this runs
        ' unless Text is cleared.
        If Not Me.DesignMode AndAlso Not String.IsNullOrEmpty(Me.Text) Then
            R_RadControlExt.setTextLanguageBasedMenu(Me, Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Adding to the container lets the container dispose this component along with itself.
        MyClass.New()
        If container IsNot Nothing Then
            container.Add(Me)
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The ampersand makes F the button's access key.
        Me.Text = "&Find"
        Me._ResourceIdMenu = "Find"
    End Sub
End Class
