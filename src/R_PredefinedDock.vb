' Defines a designer component that describes a predefined dock: its index, header title and
' access-copy flag, plus one conductor source. The host gets the dock's form, parameter and access
' string through methods that raise events, and handlers fill these in ByRef. The host records the
' parent form and a has-data flag through setter methods. Enabling HASDATA registers the component
' with whichever conductor is set.
Option Compare Text

Imports System.ComponentModel

Public Class R_PredefinedDock
    Inherits Component

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    <Description("Index for predefined dock")>
    <Category("Sollania Predefined")>
    Public Property R_DockIndex As Integer = 0

    <Description("Title for predefined dock")>
    <Category("Sollania Predefined")>
    Public Property R_HeaderTitle As String = ""

    <Description("If set to true, access will be copied (Predefined Header). If set to false, access will be set accordingly (Predefined Detail)")>
    <Category("Sollania Predefined")>
    Public Property R_CopyAccess As Boolean = False

    <Browsable(False)>
    <Category("Sollania Predefined")>
    Public ReadOnly Property R_FormParent As R_FormBase
        Get
            Return _formParent
        End Get
    End Property
    Private _formParent As R_FormBase = Nothing

    <Category("Sollania Conductor Source")>
    Public Property R_ConductorSource As R_Conductor
        Get
            Return _Conductor
        End Get
        Set(value As R_Conductor)
            ' Only one of the two conductor sources may be set. While the grid source is set, the
            ' value is dropped, and a warning appears if a conductor was given.
            If _ConductorGrid Is Nothing Then
                _Conductor = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property
    Public _Conductor As R_Conductor

    <Category("Sollania Conductor Source")>
    Public Property R_ConductorGridSource As R_ConductorGrid
        Get
            Return _ConductorGrid
        End Get
        Set(value As R_ConductorGrid)
            ' Mirror of the rule above: a grid source is stored only while no plain conductor is
            ' set, and a Nothing value is dropped without warning when one is.
            If _Conductor Is Nothing Then
                _ConductorGrid = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property
    Public _ConductorGrid As R_ConductorGrid

    <DefaultValue(False)>
    <Category("Sollania_Enable")>
    Public Property R_EnableHASDATA As Boolean
        Get
            Return _HASDATA
        End Get
        Set(value As Boolean)
            ' Object is used because either conductor type may be held; CollectHASDATA is then
            ' resolved at run time on whichever one is set, and the plain conductor is checked
            ' first.
            Dim locond As Object = Nothing


            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    locond = _Conductor
                Else
                    locond = _ConductorGrid
                End If


                If locond IsNot Nothing Then
                    ' The flag is stored only when a conductor exists, so assigning it before
                    ' either source leaves it False and shows the warning; only True registers
                    ' with the conductor, while False merely clears the flag.
                    _HASDATA = value
                    If _HASDATA = True Then
                        locond.CollectHASDATA(Me)
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property
    Dim _HASDATA As Boolean = False

    ''' <summary>
    ''' Separate from R_EnableHASDATA: it starts True and changes only through R_SetHasData.
    ''' </summary>
    Public ReadOnly Property R_HasData As Boolean
        Get
            Return _EnableHasData
        End Get
    End Property
    Dim _EnableHasData As Boolean = True
    Public Event R_InstantiateDock(ByRef poTargetForm As R_FormBase)
    Public Event R_AccessPredefined(ByRef pcAccessPredefined As String)
    Public Event R_PassParameter(ByRef poParameter As Object)

    ''' <summary>
    ''' Raises R_PassParameter and then R_AccessPredefined so handlers fill both ByRef values; with
    ''' no handlers the caller's values come back unchanged.
    ''' </summary>
    Public Sub R_GetParameterAndAccess(ByRef poParameter As Object, ByRef pcAccessPredefined As String)
        RaiseEvent R_PassParameter(poParameter)
        RaiseEvent R_AccessPredefined(pcAccessPredefined)
    End Sub

    ''' <summary>
    ''' Handlers of R_InstantiateDock supply the form to dock through the ByRef argument.
    ''' </summary>
    Public Sub R_GetInstance(ByRef poTargetForm As R_FormBase)
        RaiseEvent R_InstantiateDock(poTargetForm)
    End Sub
    Public Sub R_SetFormParent(poForm As R_FormBase)
        _formParent = poForm
    End Sub
    Public Sub R_SetHasData(poHasData As Boolean)
        _EnableHasData = poHasData
    End Sub

End Class
