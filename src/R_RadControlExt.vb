' Extension methods for Telerik RadControls that set a control's caption from a localized
' resource, a text box's max length from a user-defined-type name, and a font from a font-type
' value. The text lookups build the resource assembly and base name from the owning form's
' namespace plus "Resources", and they read the current thread's UI culture. Each method catches
' its own errors and shows them in a message box rather than throwing, except
' MissingManifestResourceException, which is swallowed.
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports R_Common
Imports LanreNixResources

Module R_RadControlExt

    <Global.System.Runtime.CompilerServices.Extension()> _
    Public Sub setTextLanguageBased(ByVal poControl As Telerik.WinControls.RadControl, ByVal poControlLanguage As Object)
        Try
            If poControl Is Nothing Then
                ' This throw is caught by the general Catch below, so a null control ends in a
                ' message box, not an exception to the caller.
                Throw New Exception("Sender cannot null")

            End If

            ' poControlLanguage is typed Object, so R_ResourceId is late bound. An argument
            ' without that member, or Nothing, ends in the message box.
            ' The data buttons (R_IResourceLanguageMenu) keep their id in R_ResourceIdMenu.
            Dim lcResourceId As String = If(TypeOf poControlLanguage Is R_IResourceLanguageMenu, CType(poControlLanguage, R_IResourceLanguageMenu).R_ResourceIdMenu, poControlLanguage.R_ResourceId)
            If Not String.IsNullOrEmpty(lcResourceId) Then

                If Not String.IsNullOrEmpty(lcResourceId) Then
                    ' A form in namespace "Sales" gives "SalesResources". If the control is not on
                    ' a form, FindForm yields Nothing and the NullReferenceException ends in the
                    ' message box.
                    Dim lcParentFormNameSpace As String = poControl.FindForm().GetType().Namespace.Trim() + "Resources"
                    ' The assembly must be named the same as the namespace and must contain
                    ' Resources_Dummy_Class. Type.GetType returns Nothing when either is missing,
                    ' and the method quietly leaves the text unchanged.
                    Dim lcTypePath As Type = Type.GetType(lcParentFormNameSpace + ".Resources_Dummy_Class, " + lcParentFormNameSpace)
                    If lcTypePath Is Nothing Then
                        Exit Sub
                    End If
                    Dim lcResourceFile As String = lcParentFormNameSpace + "_msgrsc"
                    Dim lcResourceCultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
                    ' For "SalesResources" the base name is
                    ' "SalesResources.SalesResources_msgrsc", read from the marker class's
                    ' assembly.
                    Dim loResourceManager As System.Resources.ResourceManager = New System.Resources.ResourceManager(lcParentFormNameSpace + "." + lcResourceFile, lcTypePath.Assembly)
                    ' Keys match regardless of case, so "BtnSave" and "btnsave" find the same
                    ' entry.
                    loResourceManager.IgnoreCase = True
                    ' GetString returns Nothing for a missing key, which keeps the designer
                    ' text. A missing resource file throws and is ignored below, which leaves the
                    ' text as it was.
                    Dim lcResourceText As String = loResourceManager.GetString(lcResourceId.Trim(), lcResourceCultureInfo)
                    If lcResourceText IsNot Nothing Then
                        poControl.Text = lcResourceText
                    End If
                End If
            End If
        Catch ex As System.Resources.MissingManifestResourceException
            'prevent value not found 

        Catch ex As Exception
            MsgBox("R_RadControlExt - setTextLanguageBased - " + ex.Message)
        End Try
    End Sub

    <Global.System.Runtime.CompilerServices.Extension()> _
    Public Sub setTextLanguageBasedMenu(ByVal poControl As Telerik.WinControls.RadControl, ByVal poControlLanguage As R_IResourceLanguageMenu)
        Try
            ' A Nothing poControlLanguage fails on R_ResourceIdMenu inside the Try and ends in the
            ' message box.
            Dim lcResourceCultureInfo As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
            ' Menu captions come from this library's own TallaTec_msgrsc resource, not from the
            ' form's resource assembly.
            Dim lcResourceText As String = R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), poControlLanguage.R_ResourceIdMenu.ToString.Trim, lcResourceCultureInfo, "TallaTec_msgrsc")

            ' An empty or missing message leaves the caption as designed.
            If Not String.IsNullOrEmpty(lcResourceText) Then
                poControl.Text = lcResourceText
            End If
            
        Catch ex As System.Resources.MissingManifestResourceException
            'prevent value not found 

        Catch ex As Exception
            MsgBox("R_RadControlExt - setTextLanguageBasedMenu - " + ex.Message)
        End Try
    End Sub

    <Global.System.Runtime.CompilerServices.Extension()> _
    Public Sub setMaxLengthUDTBase(ByVal poControl As Telerik.WinControls.RadControl, ByVal poUDT As R_IUserDefineType)
        'Set Max Value
        Try
            ' The text of R_UDT must name a field of R_UserDefineTypeEnumeration, and that field's
            ' value becomes the max length. An unknown name makes GetField return Nothing, and the
            ' resulting NullReferenceException ends in the message box.
            If Not String.IsNullOrEmpty(poUDT.R_UDT.ToString.Trim) Then
                ' Only an R_RadTextBox is accepted; any other control fails the cast and ends in
                ' the message box.
                CType(poControl, R_RadTextBox).MaxLength = CType(GetType(R_UserDefineTypeEnumeration).GetField(poUDT.R_UDT.ToString.Trim).GetValue(Nothing), Integer)
            End If

        Catch ex As Exception
            MsgBox("R_RadControlExt - setMaxLengthUDTBase - " + ex.Message)
        End Try

    End Sub

    <Global.System.Runtime.CompilerServices.Extension()> _
    Public Sub setFont(ByVal poControl As Telerik.WinControls.RadControl, ByVal poFont As R_IFontType)
        ' These defaults of Calibri, size 9, regular style apply when R_FontType matches no case
        ' below.
        Dim lcFontFamily As String = "Calibri" 'defaultnya
        Dim lnFontSize As Integer = 9
        Dim loFont As Font
        Dim llFontStyle As FontStyle = FontStyle.Regular

        Try
            With poFont
                Select Case poFont.R_FontType
                    Case R_FontTypeEnumeration.eFontType.Reguler
                        lcFontFamily = "Calibri"
                        lnFontSize = 9
                    Case R_FontTypeEnumeration.eFontType.Caption
                        lcFontFamily = "Calibri"
                        lnFontSize = 12
                    Case R_FontTypeEnumeration.eFontType.GroupBox
                        lcFontFamily = "Calibri"
                        lnFontSize = 12
                    Case R_FontTypeEnumeration.eFontType.Header
                        lcFontFamily = "Calibri"
                        lnFontSize = 18
                    Case R_FontTypeEnumeration.eFontType.Notes
                        lcFontFamily = "Calibri"
                        lnFontSize = 9
                        llFontStyle = FontStyle.Italic
                End Select
            End With

            ' Buttons and group box headers are always bold, so the Notes italic is dropped for
            ' them. A drop-down button gets the default regular style. Only other controls use the
            ' style chosen above.
            If TypeOf poControl Is R_RadButton Then
                loFont = New Font(lcFontFamily, lnFontSize, FontStyle.Bold)
                poControl.Font = loFont
            ElseIf TypeOf poControl Is R_RadGroupBox Then
                loFont = New Font(lcFontFamily, lnFontSize, FontStyle.Bold)
                ' Only the group box header gets the font; the control's own Font is left as it
                ' was.
                CType(poControl, R_RadGroupBox).GroupBoxElement.Header.Font = loFont
            ElseIf TypeOf poControl Is R_RadDropDownButton Then
                loFont = New Font(lcFontFamily, lnFontSize)
                CType(poControl, R_RadDropDownButton).DropDownButtonElement.Font = loFont
            Else
                loFont = New Font(lcFontFamily, lnFontSize, llFontStyle)
                poControl.Font = loFont
            End If
        Catch ex As Exception
            MsgBox("R_RadControlExt - setFont - " + ex.Message)
        End Try
    End Sub

End Module
