Imports System.ComponentModel

''' <summary>
''' Drop-down button hosting the R_RadMenu*Item items. When it opens, each item gets the parent
''' form, and the button items get this button so they can close the drop-down.
''' </summary>
<ToolboxBitmap(GetType(Telerik.WinControls.UI.RadDropDownButton))>
Public Class R_RadDropDownButton
    Inherits Telerik.WinControls.UI.RadDropDownButton
    Implements R_IFontType

    Private _FontType As R_FontTypeEnumeration.eFontType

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
            Return GetType(Telerik.WinControls.UI.RadDropDownButton).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Private Sub R_RadDropDownButton_DropDownOpening(sender As Object, e As EventArgs) Handles Me.DropDownOpening
        Dim loForm As R_FormBase = TryCast(Me.FindForm, R_FormBase)

        For Each loItem As Object In Me.Items
            If TypeOf loItem Is R_IRadItem Then
                CType(loItem, R_IRadItem).R_SetFormParent(loForm)
            End If
            If TypeOf loItem Is R_RadMenuButtonItem Then
                CType(loItem, R_RadMenuButtonItem)._SetRadDropDownButton(Me)
            End If
        Next
    End Sub

End Class
