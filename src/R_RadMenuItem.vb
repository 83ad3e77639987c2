' A menu item driven through the R_ interfaces. It carries a resource id for language text and a
' font type that is applied whenever it changes. It links to either a form conductor or a grid
' conductor, never both, and holds flags telling that conductor in which states to enable the
' item. Setting a flag to True registers the item through the conductor's matching Collect method,
' so a conductor must be linked before any flag is set. The owning R_FormBase is injected through
' R_SetFormParent, and the item's border primitive is hidden at construction.
Imports System.ComponentModel
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Primitives
Imports R_Common

''' <summary>
''' Extension RadMenuItem
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class R_RadMenuItem
    Inherits RadMenuItem
    Implements R_IFontType, R_IResourceLanguage, R_IEnableConductor, R_IRadItem

#Region "Definitions"
    Private _ResourceId As String
    Private _FontType As R_FontTypeEnumeration.eFontType = R_FontTypeEnumeration.eFontType.Reguler
    ''' <summary>
    ''' Your Conductor source Link
    ''' </summary>
    Public _Conductor As R_Conductor
    ''' <summary>
    ''' Public like _Conductor, so a direct write to either field skips the exclusivity check done
    ''' in the property setters.
    ''' </summary>
    Public _ConductorGrid As R_ConductorGrid

#Region "Enable Conductor Value"
    ''' <summary>
    ''' Backing flags for the R_Enable properties. ADD and EDIT exclude OTHER, while HASDATA has no
    ''' such rule.
    ''' </summary>
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False
#End Region

#Region "Form Parent"
    ''' <summary>
    ''' Stays Nothing until R_SetFormParent is called.
    ''' </summary>
    Private _FormParent As R_FormBase = Nothing
#End Region
#End Region

#Region "Properties"

#Region "LANGUAGE_PROPERTIES"
    <Category("Sollania Resource Language"), Description("Resource Id that will be used to get the related language in resource file.")>
    Public Property R_ResourceId As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value
        End Set
    End Property
#End Region

#Region "Font Properties"
    ''' <summary>
    ''' Control's font type
    ''' </summary>
    <Category("Sollania Font Type"), DefaultValue(R_FontTypeEnumeration.eFontType.Reguler), Description("Font type that will be used in current control.")>
    Public Property R_FontType As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(ByVal value As R_FontTypeEnumeration.eFontType)
            _FontType = value
            ' The value is stored first, then the font is applied at once through
            ' R_RadItemExt.setFont with this item as both arguments.
            R_RadItemExt.setFont(Me, Me)
        End Set
    End Property

#End Region

#Region "Source Conductor"
    ''' <summary>
    ''' Conductor as source for control's audit
    ''' </summary>
    <Category("Sollania Conductor Source")>
    Public Property R_ConductorSource As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(ByVal value As R_Conductor)
            ' The form conductor and the grid conductor exclude each other. The value is stored
            ' only while no grid conductor is set. Otherwise it is dropped, and the warning
            ' appears when a conductor was given.
            If _ConductorGrid Is Nothing Then
                _Conductor = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Conductor as source for control's audit that associate to control the same as it's DataSource Member
    ''' </summary>
    <Category("Sollania Conductor Source")>
    Public Property R_ConductorGridSource As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal value As R_ConductorGrid)
            ' Mirrors R_ConductorSource: the grid conductor is stored only while no form conductor
            ' is set. A Nothing assignment while a form conductor exists is ignored without a
            ' warning.
            If _Conductor Is Nothing Then
                _ConductorGrid = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                End If
            End If
        End Set
    End Property

#End Region

#Region "Enable Conductor Property"
    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            ' Declared as Object so one variable can hold either conductor type; CollectADD is
            ' then resolved by late binding at run time.
            Dim loConductor As Object = Nothing

            ' If neither conductor is linked, the value is dropped and a warning shown, whatever
            ' the value. The conductor properties must therefore be assigned before any R_Enable
            ' flag.
            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loConductor = _Conductor
                Else
                    loConductor = _ConductorGrid
                End If
                If loConductor IsNot Nothing Then
                    ' While R_EnableOTHER is True, the assignment is refused whatever its value,
                    ' False included, and only a warning appears.
                    If R_EnableOTHER = False Then
                        _ADD = value

                        ' Only True registers the item. Setting False later clears the flag here
                        ' but sends nothing to the conductor.
                        If _ADD = True Then
                            loConductor.CollectADD(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
            End If
        End Set
    End Property
    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(value As Boolean)
            Dim loConductor As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loConductor = _Conductor
                Else
                    loConductor = _ConductorGrid
                End If
                If loConductor IsNot Nothing Then
                    ' Same rule as R_EnableADD: EDIT is not stored while OTHER is set, and True
                    ' registers through CollectEDIT.
                    If R_EnableOTHER = False Then
                        _EDIT = value
                        If _EDIT = True Then
                            loConductor.CollectEDIT(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
            End If
        End Set
    End Property
    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableOTHER As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(value As Boolean)
            Dim loConductor As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loConductor = _Conductor
                Else
                    loConductor = _ConductorGrid
                End If
                If loConductor IsNot Nothing Then
                    ' OTHER is accepted only while both ADD and EDIT are False. For example, with
                    ' ADD True, setting OTHER to True shows the warning and leaves _OTHER
                    ' unchanged.
                    If R_EnableADD = False And R_EnableEDIT = False Then
                        _OTHER = value
                        If _OTHER = True Then
                            loConductor.CollectOTHER(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
            End If
        End Set
    End Property
    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableHASDATA As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(value As Boolean)
            Dim loConductor As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loConductor = _Conductor
                Else
                    loConductor = _ConductorGrid
                End If
                If loConductor IsNot Nothing Then
                    ' HASDATA has no exclusivity check, so it can be combined with ADD, EDIT or
                    ' OTHER.
                    _HASDATA = value
                    If _HASDATA = True Then
                        loConductor.CollectHASDATA(Me)
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
            End If
        End Set
    End Property

#End Region

#Region "FormParent Properties"
    Public ReadOnly Property R_FormParent As R_FormBase Implements R_IRadItem.R_FormParent
        Get
            Return _FormParent
        End Get
    End Property

#End Region

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        ' Border hiding is skipped in design mode, so the designer still paints the border.
        If Not Me.DesignMode Then
            Dim lborder As BorderPrimitive
            'Find the border element of the item
            lborder = (From x In Me.Children Where TypeOf x Is BorderPrimitive Select TryCast(x, BorderPrimitive)).FirstOrDefault
            If lborder IsNot Nothing Then
                'Hide the border
                lborder.ShouldPaint = False
            End If
        End If
    End Sub
    Public Sub New(ByVal pcText As String)
        MyBase.New(pcText)

        ' Same border hiding as the parameterless constructor, done after the base has set the
        ' text.
        If Not Me.DesignMode Then
            Dim lborder As BorderPrimitive
            'Find the border element of the item
            lborder = (From x In Me.Children Where TypeOf x Is BorderPrimitive Select TryCast(x, BorderPrimitive)).FirstOrDefault
            If lborder IsNot Nothing Then
                'Hide the border
                lborder.ShouldPaint = False
            End If
        End If
    End Sub

    Protected Overrides Sub InitializeFields()
        MyBase.InitializeFields()
    End Sub

#End Region

#Region "Method"

#Region "Methodo Form Parent"
    ''' <summary>
    ''' Friend setter, called directly and through the interface method below.
    ''' </summary>
    Friend Sub R_SetFormParent(ByVal poFormParent As R_FormBase)
        _FormParent = poFormParent
    End Sub

    ''' <summary>
    ''' Explicit interface implementation that forwards to R_SetFormParent, so _FormParent is
    ''' written in one place only.
    ''' </summary>
    Private Sub R_SetFormParent1(poFormParent As R_FormBase) Implements R_IRadItem.R_SetFormParent
        R_SetFormParent(poFormParent)
    End Sub

#End Region

#Region "Method Language"
    Public Sub R_SetResourcesId() Implements R_IRadItem.R_SetResourcesId
        ' Delegates language text to R_RadItemExt.setTextLanguageBased with this item as both
        ' arguments.
        R_RadItemExt.setTextLanguageBased(Me, Me)
    End Sub
#End Region

#Region "Method Set Size"
    Public Sub R_SetSizeItem(poSize As Size) Implements R_IRadItem.R_SetSizeItem
        ' Only the maximum layout size is set, so the item can still be laid out smaller.
        Me.Layout.MaxSize = poSize
    End Sub
#End Region
#End Region

End Class
