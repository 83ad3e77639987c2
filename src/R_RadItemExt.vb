' Extension methods for Telerik RadItems that set an item's text from a localized resource and its
' font from a font-type value. They follow the RadControl versions, but the owning form is read
' from R_IRadItem.R_FormParent, so text localization works only for items that implement that
' interface. Resource names are built from that form's namespace plus "Resources", and the current
' UI culture picks the translation. Failures other than a missing resource manifest show a message
' box instead of reaching the caller.
Imports Telerik.WinControls
Imports Telerik.WinControls.UI

Module R_RadItemExt

    <Global.System.Runtime.CompilerServices.Extension()> _
    Public Sub setTextLanguageBased(ByVal poControl As Telerik.WinControls.RadItem, ByVal poControlLanguage As Object)
        Try
            If poControl Is Nothing Then
                Throw New Exception("Sender cannot null")

            End If

            ' R_ResourceId is late bound on Object, so Nothing or an object without that member
            ' ends in the message box.
            If Not String.IsNullOrEmpty(poControlLanguage.R_ResourceId) Then
                Dim lcResourceId As String = poControlLanguage.R_ResourceId
                If Not String.IsNullOrEmpty(lcResourceId) Then
                    ' An item not implementing R_IRadItem fails the cast, and a Nothing
                    ' R_FormParent fails on GetType; both end in the message box.
                    Dim lcParentFormNameSpace As String = CType(poControl, R_IRadItem).R_FormParent.GetType().Namespace.Trim() + "Resources"
                    ' A missing resource assembly or marker class makes Type.GetType return
                    ' Nothing, and the text is left unchanged.
                    Dim lcTypePath As Type = Type.GetType(lcParentFormNameSpace + ".Resources_Dummy_Class, " + lcParentFormNameSpace)
                    If lcTypePath Is Nothing Then
                        Exit Sub
                    End If
                    Dim lcResourceFile As String = lcParentFormNameSpace + "_msgrsc"
                    Dim lcResourceCultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
                    ' For a form in namespace "Sales" the base name is
                    ' "SalesResources.SalesResources_msgrsc".
                    Dim loResourceManager As System.Resources.ResourceManager = New System.Resources.ResourceManager(lcParentFormNameSpace + "." + lcResourceFile, lcTypePath.Assembly)
                    loResourceManager.IgnoreCase = True
                    ' A missing key or a missing resource file keeps the current text.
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
    Public Sub setFont(ByVal poControl As Telerik.WinControls.RadItem, ByVal poFont As R_IFontType)
        ' Calibri, size 9, regular style is kept when R_FontType matches no case below.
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

            ' No item type gets special handling here, so Notes always gives italic, and buttons
            ' are not made bold as they are for controls.
            loFont = New Font(lcFontFamily, lnFontSize, llFontStyle)
            poControl.Font = loFont
        Catch ex As Exception
            MsgBox("R_RadControlExt - setFont - " + ex.Message)
        End Try

    End Sub

End Module
