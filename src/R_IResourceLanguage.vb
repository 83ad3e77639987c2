''' <summary>
''' Exposes a writable resource id string, kept apart from the menu resource id interface.
''' </summary>
Friend Interface R_IResourceLanguage
    Property R_ResourceId() As String
End Interface

Friend Interface R_IResourceLanguageMenu
    Property R_ResourceIdMenu() As String
End Interface
