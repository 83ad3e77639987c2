' Extends the Telerik menu button item with resource-language text, a selectable font type, a
' fixed default text color and links to a conductor object. The conductor source and the conductor
' grid source exclude each other: whichever is set first blocks the other while it is non-null.
' Each Enable flag needs a conductor assigned first, and setting ADD, EDIT, OTHER or HASDATA to
' true hands this item to that conductor's matching Collect method. The owning form, supplied
' through R_SetFormParent, gets a wait cursor during clicks, and a linked drop-down button can be
' closed through _ClosePopupDropDownButton.
Imports System.ComponentModel

Public Class R_RadMenuButtonItem
    Inherits Telerik.WinControls.UI.RadMenuButtonItem
    Implements R_IFontType
    Implements R_IResourceLanguage
    Implements R_IEnableConductor
    Implements R_IRadItem



#Region "Propeties"

    Private _ResourceId As String

    <Description("Resource Id that will be used to get the related language in resource file.")>
    <Category("Sollania Resource Language")>
    Public Property R_ResourceId As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value
        End Set
    End Property

    Private _FontType As R_FontTypeEnumeration.eFontType = R_FontTypeEnumeration.eFontType.Reguler

    <Category("Sollania Font Type")> _
    <Description("Font type that will be used in current control.")> _
    <DefaultValue(R_FontTypeEnumeration.eFontType.Reguler)> _
    Public Property R_FontType As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(value As R_FontTypeEnumeration.eFontType)
            _FontType = value

            ' The new type is applied at once through R_RadItemExt.setFont, with this item passed
            ' in both argument positions.
            R_RadItemExt.setFont(Me, Me)
        End Set
    End Property

    ''' <summary>
    ''' Public fields behind the two conductor properties; the rule that only one is set is kept by
    ''' the property setters alone, so writing these fields directly skips it.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid

    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorSource() As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(loConductor As R_Conductor)
            ' Accepted only while no grid conductor is set; otherwise a non-null value raises a
            ' warning and is dropped, and Nothing is ignored without a message.
            If _ConductorGrid Is Nothing Then
                _Conductor = loConductor
            Else
                If loConductor IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set

    End Property

    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorGridSource() As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(loConductor As R_ConductorGrid)
            ' Mirror of R_ConductorSource: accepted only while no plain conductor is set.
            If _Conductor Is Nothing Then
                _ConductorGrid = loConductor
            Else
                If loConductor IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set

    End Property

    Private _ADD As Boolean = False
    <DefaultValue(False)>
    <Category("Sollania_Enable")>
    Public Property R_EnableADD As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            ' Declared As Object so CollectADD is bound at run time, letting one call serve either
            ' an R_Conductor or an R_ConductorGrid.
            Dim loConductor As Object = Nothing

            ' A conductor of either kind must be assigned before this flag; otherwise the value is
            ' discarded with a warning.
            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then

                If _Conductor IsNot Nothing Then
                    loConductor = _Conductor
                Else
                    loConductor = _ConductorGrid
                End If
                If loConductor IsNot Nothing Then

                    ' ADD and OTHER exclude each other: while OTHER is true any new value is
                    ' refused, so setting ADD to False then also leaves _ADD unchanged.
                    If R_EnableOTHER = False Then

                        _ADD = value
                        ' Only a True value calls CollectADD; False just clears the local flag
                        ' without telling the conductor, and setting True twice calls CollectADD
                        ' twice.
                        If _ADD = True Then
                            loConductor.CollectADD(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property


    Private _EDIT As Boolean = False
    <DefaultValue(False)>
    <Category("Sollania_Enable")>
    Public Property R_EnableEDIT As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            Dim loConductor As Object = Nothing
            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then

                If _Conductor IsNot Nothing Then
                    loConductor = _Conductor
                Else
                    loConductor = _ConductorGrid
                End If
                If loConductor IsNot Nothing Then

                    ' Same exclusivity as ADD: refused while OTHER is true, and only True reaches
                    ' CollectEDIT.
                    If R_EnableOTHER = False Then

                        _EDIT = value
                        If _EDIT = True Then
                            loConductor.CollectEDIT(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    Private _OTHER As Boolean = False
    <DefaultValue(False)>
    <Category("Sollania_Enable")>
    Public Property R_EnableOTHER As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(ByVal value As Boolean)
            Dim loConductor As Object = Nothing
            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then

                If _Conductor IsNot Nothing Then
                    loConductor = _Conductor
                Else
                    loConductor = _ConductorGrid
                End If
                If loConductor IsNot Nothing Then

                    ' OTHER is accepted only when both ADD and EDIT are false; And evaluates both
                    ' getters, which only read fields.
                    If R_EnableADD = False And R_EnableEDIT = False Then
                        _OTHER = value
                        If _OTHER = True Then
                            loConductor.CollectOTHER(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    Private _HASDATA As Boolean = False
    <Category("Sollania_Enable")>
    <DefaultValue(False)>
    Public Property R_EnableHASDATA As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(ByVal value As Boolean)
            Dim loConductor As Object = Nothing
            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loConductor = _Conductor
                Else
                    loConductor = _ConductorGrid
                End If
                ' Unlike the other flags, HASDATA has no exclusivity check, so any assigned
                ' conductor lets it be set.
                If loConductor IsNot Nothing Then
                    _HASDATA = value
                    If _HASDATA = True Then
                        loConductor.CollectHASDATA(Me)
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only stored here; nothing in this class reads it.
    ''' </summary>
    Private _EnableOnInquiry As Boolean = False
    <DefaultValue(False)>
    <Browsable(True)>
    <Description("Set 'true' if this control are enabled on Inquiry Form")>
    Public Property R_EnableOnInquiry As Boolean
        Get
            Return _EnableOnInquiry
        End Get
        Set(value As Boolean)
            _EnableOnInquiry = value
        End Set
    End Property

    Private _FormParent As R_FormBase = Nothing

    ''' <summary>
    ''' Default text color RGB 21, 66, 139, matching the DefaultValue string below so the designer
    ''' treats this value as unchanged.
    ''' </summary>
    Private _FontColor As Color = Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
    <DefaultValue(GetType(System.Drawing.Color), "21, 66, 139")>
    <Browsable(True)>
    Public Overloads Property ForeColor As Color
        Get
            Return _FontColor
        End Get
        Set(value As Color)
            _FontColor = value
            Me.ButtonElement.ForeColor = _FontColor
        End Set
    End Property

    ''' <summary>
    ''' Nothing until R_SetFormParent is called, in which case OnClick makes no cursor changes.
    ''' </summary>
    Public ReadOnly Property R_FormParent As R_FormBase Implements R_IRadItem.R_FormParent
        Get
            Return _FormParent
        End Get
    End Property

    <Description("Set 'true' if this control are text wrap")>
    <DefaultValue(False)>
    <Category("Sollania FrontEnd Library")>
    <Browsable(True)>
    Public Property R_TextWrap() As Boolean
        Get
            Return ButtonElement.TextWrap
        End Get
        Set(value As Boolean)
            ButtonElement.TextWrap = value
        End Set
    End Property

    ''' <summary>
    ''' Shows a wait cursor on the owning form while the base click handling runs; Throw rethrows
    ''' the original exception, and Finally restores the default cursor on every path.
    ''' </summary>
    Protected Overrides Sub OnClick(e As EventArgs)
        Try
            If R_FormParent IsNot Nothing Then
                R_FormParent.Cursor = Cursors.WaitCursor
            End If

            MyBase.OnClick(e)
        Catch ex As Exception
            If R_FormParent IsNot Nothing Then
                R_FormParent.Cursor = Cursors.Default
            End If
            Throw
        Finally
            If R_FormParent IsNot Nothing Then
                R_FormParent.Cursor = Cursors.Default
            End If
        End Try
    End Sub

#End Region

    Public Sub New()
        ' The field initializer only sets _FontColor, so the default color is pushed to
        ' ButtonElement here.
        Me.ButtonElement.ForeColor = _FontColor
        If Not Me.DesignMode Then
            ' Outside design mode, the first BorderPrimitive child is kept from painting; if no
            ' such child exists nothing changes.
            Dim loBorder As Telerik.WinControls.Primitives.BorderPrimitive = TryCast(Children.Where(Function(x) TypeOf (x) Is Telerik.WinControls.Primitives.BorderPrimitive).FirstOrDefault, Telerik.WinControls.Primitives.BorderPrimitive)
            If loBorder IsNot Nothing Then
                loBorder.ShouldPaint = False
            End If
        End If
    End Sub

    Public Sub New(pcText As String)
        ' Same setup as the parameterless constructor, with the text handed to the base item.
        MyBase.New(pcText)
        Me.ButtonElement.ForeColor = _FontColor

        If Not Me.DesignMode Then
            Dim loBorder As Telerik.WinControls.Primitives.BorderPrimitive = TryCast(Children.Where(Function(x) TypeOf (x) Is Telerik.WinControls.Primitives.BorderPrimitive).FirstOrDefault, Telerik.WinControls.Primitives.BorderPrimitive)
            If loBorder IsNot Nothing Then
                loBorder.ShouldPaint = False
            End If
        End If
    End Sub

    Protected Overrides Sub InitializeFields()
        MyBase.InitializeFields()

    End Sub

    ''' <summary>
    ''' Friend, so only code in the same assembly can attach the owning form.
    ''' </summary>
    Friend Sub R_SetFormParent(poFormParent As R_FormBase) Implements R_IRadItem.R_SetFormParent
        _FormParent = poFormParent
    End Sub

    Public Sub R_SetResourcesId() Implements R_IRadItem.R_SetResourcesId
        ' Text is set through R_RadItemExt.setTextLanguageBased, with this item passed in both
        ' argument positions.
        R_RadItemExt.setTextLanguageBased(Me, Me)
    End Sub

    Public Sub R_SetSizeItem(poSize As Size) Implements R_IRadItem.R_SetSizeItem
        ' Setting both Size and MaxSize pins the element, so layout cannot grow it beyond poSize.
        Me.ButtonElement.Size = poSize
        Me.ButtonElement.MaxSize = poSize
    End Sub

#Region "Private Variable And Methods For DropDownButton"
    ''' <summary>
    ''' Drop-down button hosting this item; stays Nothing until _SetRadDropDownButton is called.
    ''' </summary>
    Private _RadDropDownButton As R_RadDropDownButton = Nothing

    Friend Sub _SetRadDropDownButton(poRadDropDownButton As R_RadDropDownButton)
        _RadDropDownButton = poRadDropDownButton
    End Sub

    Friend Sub _ClosePopupDropDownButton()
        ' With no linked drop-down button this does nothing, so calling it on a standalone item is
        ' harmless.
        If _RadDropDownButton IsNot Nothing Then
            _RadDropDownButton.HideDropDown()
        End If
    End Sub


#End Region

End Class
