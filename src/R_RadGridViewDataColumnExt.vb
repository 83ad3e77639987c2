' Extension methods for Telerik grid columns that set a column's header text from a localized
' resource and a text column's max length from a user-defined-type name. Unlike the RadControl
' version, the resource assembly name comes from the form's assembly name, not its namespace. The
' form is found through the optional parent control or, failing that, through the grid that owns
' the column. Errors other than a missing resource manifest end in a message box.
Imports Telerik.WinControls.UI
Imports System.Runtime.CompilerServices

Module R_RadGridViewDataColumnExt

    <Extension()> _
    Public Sub setTextLanguageBased(ByVal poControl As GridViewDataColumn, ByVal poControlLanguage As R_IResourceLanguage, Optional ByVal poParentControl As Telerik.WinControls.RadControl = Nothing)
        Dim lcParentFormNameSpace As String
        Dim lcResourceFile As String

        Try
            ' A Nothing poControlLanguage throws here, before the null check on poControl, and
            ' ends in the message box.
            If Not String.IsNullOrEmpty(poControlLanguage.R_ResourceId) Then
                Dim lcResourceId As String = poControlLanguage.R_ResourceId

                If poControl Is Nothing Then
                    Throw New Exception("Sender cannot null")
                End If

                ' Without a parent control, the form is reached through the grid owning the
                ' column's master template. A column not yet placed in a grid gives a
                ' NullReferenceException and the message box.
                If poParentControl Is Nothing Then
                    lcParentFormNameSpace = poControl.OwnerTemplate.MasterTemplate.Owner.FindForm().GetType.Assembly.GetName.Name.Trim + "Resources"
                Else
                    lcParentFormNameSpace = poParentControl.FindForm().GetType.Assembly.GetName.Name.Trim + "Resources"

                End If

                ' An assembly named "SalesResources" must hold
                ' SalesResources.Resources_Dummy_Class; otherwise the header is left untouched.
                Dim lcTypePath As Type = Type.GetType(lcParentFormNameSpace + ".Resources_Dummy_Class, " + lcParentFormNameSpace)
                If lcTypePath Is Nothing Then
                    Exit Sub
                End If
                lcResourceFile = lcParentFormNameSpace + "_msgrsc"
                Dim lcResourceCultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
                Dim loResourceManager As System.Resources.ResourceManager = New System.Resources.ResourceManager(lcParentFormNameSpace + "." + lcResourceFile, lcTypePath.Assembly)
                loResourceManager.IgnoreCase = True
                ' Unlike the RadControl version, a missing key sets HeaderText to Nothing instead
                ' of keeping the designer text.
                poControl.HeaderText = loResourceManager.GetString(poControlLanguage.R_ResourceId.ToString.Trim(), lcResourceCultureInfo)
            End If
        Catch ex As System.Resources.MissingManifestResourceException
            'prevent value not found

        Catch ex As Exception
            MsgBox("R_RadGridViewDataColumnExt - SetTextLanguageBase - " + ex.Message)
        End Try


    End Sub

    <Extension()> _
    Public Sub setMaxLengthUDTBase(ByVal poControl As Telerik.WinControls.UI.GridViewDataColumn, ByVal poUDT As R_IUserDefineType)
        'Set Max Value
        Try
            ' The text of R_UDT names a field of R_UserDefineTypeEnumeration whose integer value
            ' becomes the max length; an unknown name ends in the message box.
            If Not String.IsNullOrEmpty(poUDT.R_UDT.ToString.Trim) Then
                ' Only text columns (both inherit GridViewTextBoxColumn) accept a length; other
                ' column types end in the message box.
                CType(poControl, Telerik.WinControls.UI.GridViewTextBoxColumn).MaxLength = CType(GetType(R_UserDefineTypeEnumeration).GetField(poUDT.R_UDT.ToString.Trim).GetValue(Nothing), Integer)

            End If

        Catch ex As Exception
            MsgBox("SetMaxLengthUDTBase - " + ex.Message)

        End Try

    End Sub


End Module
