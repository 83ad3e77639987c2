Imports System.ComponentModel

''' <summary>
''' Drop-down list with the library's font type and conductor sources.
''' </summary>
<ToolboxBitmap(GetType(Telerik.WinControls.UI.RadDropDownList))>
Public Class R_RadDropDownList
    Inherits Telerik.WinControls.UI.RadDropDownList
    Implements R_IFontType

    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid

    Private _FontType As R_FontTypeEnumeration.eFontType

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

#Region "Conductor Source"
    <Category("Sollania Conductor Source")>
    Public Property R_ConductorSource As R_Conductor
        Get
            Return _Conductor
        End Get
        Set(value As R_Conductor)
            If _ConductorGrid Is Nothing Then
                _Conductor = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <Category("Sollania Conductor Source")>
    Public Property R_ConductorGridSource As R_ConductorGrid
        Get
            Return _ConductorGrid
        End Get
        Set(value As R_ConductorGrid)
            If _Conductor Is Nothing Then
                _ConductorGrid = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property
#End Region

    <Category("Sollania Font Type")>
    <Description("Font type that will be used in current control.")>
    Public Property R_FontType() As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(ByVal value As R_FontTypeEnumeration.eFontType)
            _FontType = value
            R_RadControlExt.setFont(Me, Me)
        End Set
    End Property

    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(Telerik.WinControls.UI.RadDropDownList).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

End Class
