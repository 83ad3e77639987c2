' A top-level Telerik menu item that adds a resource id for language-based text, a font type and a
' reference to its owning form. The owner sets the parent form through R_SetFormParent. It calls
' R_SetResourcesId to apply the language text and R_SetSizeItem to cap the item's layout size. The
' font setter reapplies the font immediately, and both constructors stop the item's border from
' painting outside design mode.
Imports Telerik.WinControls
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class R_RadMenuHeaderItem
    Inherits Telerik.WinControls.UI.RadMenuItem
    Implements R_IFontType, R_IResourceLanguage, R_IRadItem

    Private _ResourceId As String
    ''' <summary>
    ''' Regular font unless changed; the setter reapplies whatever value it is given.
    ''' </summary>
    Private _FontType As R_FontTypeEnumeration.eFontType = R_FontTypeEnumeration.eFontType.Reguler
    Private _FormParent As R_FormBase = Nothing

    <Category("Sollania Resource Language")> _
    <Description("Resource Id that will be used to get the related language in resource file.")> _
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal pcValue As String)
            _ResourceId = pcValue
        End Set
    End Property

    <DefaultValue(0)> _
    <Category("Sollania Font Type")> _
    <Description("Font type that will be used in current control.")> _
    Public Property R_FontType As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(ByVal value As R_FontTypeEnumeration.eFontType)
            _FontType = value
            Call R_RadItemExt.setFont(Me, Me)
        End Set
    End Property

    Public ReadOnly Property R_FormParent() As R_FormBase Implements R_IRadItem.R_FormParent
        Get
            Return _FormParent
        End Get
    End Property
    ''' <summary>
    ''' Outside design mode, hides the first BorderPrimitive among the direct children, the same as
    ''' the combo item.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        If DesignMode = False Then
            Dim poBorderPrimitive = TryCast(Me.Children.Where(Function(x) TypeOf x Is Telerik.WinControls.Primitives.BorderPrimitive).FirstOrDefault(), Telerik.WinControls.Primitives.BorderPrimitive)
            If poBorderPrimitive IsNot Nothing Then
                poBorderPrimitive.ShouldPaint = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same border handling as the parameterless constructor, with the caption passed to the base
    ''' item.
    ''' </summary>
    Public Sub New(ByVal pcText As String)
        MyBase.New(pcText)

        If DesignMode = False Then
            Dim poBorderPrimitive = TryCast(Me.Children.Where(Function(x) TypeOf x Is Telerik.WinControls.Primitives.BorderPrimitive).FirstOrDefault(), Telerik.WinControls.Primitives.BorderPrimitive)
            If poBorderPrimitive IsNot Nothing Then
                poBorderPrimitive.ShouldPaint = False
            End If
        End If
    End Sub

    Protected Overrides Sub InitializeFields()
        MyBase.InitializeFields()
    End Sub

    Public Sub R_SetFormParent(poFormParent As R_FormBase) Implements R_IRadItem.R_SetFormParent
        _FormParent = poFormParent
    End Sub
    Public Sub R_SetResourcesId() Implements R_IRadItem.R_SetResourcesId
        ' Delegates the language lookup to R_RadItemExt, passing this item as both arguments.
        Call R_RadItemExt.setTextLanguageBased(Me, Me)
    End Sub

    Public Sub R_SetSizeItem(poSize As System.Drawing.Size) Implements R_IRadItem.R_SetSizeItem
        ' Limits the item's layout element rather than the item itself.
        Me.Layout.MaxSize = poSize
    End Sub
End Class
