''' <summary>
''' Exposes a font type chosen from R_FontTypeEnumeration.eFontType values.
''' </summary>
Friend Interface R_IFontType
    Property R_FontType() As R_FontTypeEnumeration.eFontType
End Interface
