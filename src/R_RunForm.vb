Option Compare Text
Imports R_Common
Public Class R_RunForm
    Inherits System.ComponentModel.Component

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' MyClass.New runs this class's parameterless constructor, so InitializeComponent
        ' completes before the component joins the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            ' Once added, the container disposes this component along with its other members.
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#Region "Component & Events"
    ''' <summary>
    ''' retrun form that will be open
    ''' </summary>
    ''' <remarks>Don't forget to do casting</remarks>
    Public Event R_Before_Open_Form(ByRef poTargetForm As R_FormBase, ByRef poParameter As Object)
    Public Event R_Access_Run_Form(ByRef pcAccessDetail As String)
#End Region

#Region "Properties"
    ''' <summary>
    ''' These fields are stored exactly as given, with no validation, so Nothing is accepted.
    ''' </summary>
    Private _cTitle As String
    Private _cTargetForm As String
    Private _cTargetObject As Object

    <ComponentModel.Description("Set title form"), _
     ComponentModel.Category("Sollania R_RunForm"), _
     ComponentModel.Browsable(True)>
    Public Property R_Title() As String
        Get
            Return _cTitle
        End Get
        Set(ByVal value As String)
            _cTitle = value
        End Set

    End Property

    <ComponentModel.Description("Set target form name"), _
     ComponentModel.Category("Sollania R_RunForm"), _
    ComponentModel.Browsable(True)>
    Public Property R_TargetForm() As String
        Get
            Return _cTargetForm
        End Get
        Set(ByVal value As String)
            _cTargetForm = value
        End Set
    End Property

    <ComponentModel.Description("Set target form object"), _
    ComponentModel.Category("Sollania R_RunForm"), _
    ComponentModel.Browsable(True)>
    Public Property R_TargetObject() As Object
        Get
            Return _cTargetObject
        End Get
        Set(ByVal value As Object)
            _cTargetObject = value
        End Set
    End Property
#End Region

#Region "Public Function"
    ''' <summary>
    ''' Function raise EVENT
    ''' </summary>
    ''' <param name="poTargetForm">form that will be open on Client FrmRunMdiChild</param>
    Public Sub _BeforeOpenForm(ByRef poTargetForm As R_FormBase, ByRef poParam As Object)
        ' Both arguments are ByRef, so a subscriber may replace the form or the parameter, and the
        ' caller sees the replacements. With no subscribers, both come back unchanged.
        RaiseEvent R_Before_Open_Form(poTargetForm, poParam)
    End Sub
#End Region

End Class
