' Label with a resource id and a selectable font type; it turns auto-sizing off and applies
' language-based text at run time once initialized.
Imports Telerik.WinControls.UI
Imports System.ComponentModel

<ToolboxBitmap(GetType(RadLabel))> _
Public Class R_RadLabel
    Inherits RadLabel
    Implements R_IResourceLanguage, R_IFontType

#Region "Resource Init"
    Private _ResourceId As String

    <Category("Sollania Resource Language")> _
    <Description("Resource Id that will be used to get the related language in resource file.")> _
    Public Property R_ResourceId As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(value As String)
            _ResourceId = value
        End Set
    End Property
#End Region

#Region "FontType Init"
    ''' <summary>
    ''' No initializer and no DefaultValue attribute, so the field starts at the enumeration's
    ''' default and the designer serializes it whatever its value.
    ''' </summary>
    Private _FontType As R_FontTypeEnumeration.eFontType
    <Category("Sollania Font Type")> _
    <Description("Font type that will be used in current control.")> _
    Public Property R_FontType As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(value As R_FontTypeEnumeration.eFontType)
            _FontType = value
            Me.setFont(Me)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Theme lookup uses the base label name so stock label styling applies; the setter ignores
    ''' input.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(RadLabel).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Set after component initialization so the label keeps the size it is given instead of
        ' fitting its text.
        Me.AutoSize = False
    End Sub

    Private Sub R_RadLabel_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        If Not Me.DesignMode AndAlso Not String.IsNullOrEmpty(Me.Text) Then
            Me.setTextLanguageBased(Me)
        End If
    End Sub
End Class
