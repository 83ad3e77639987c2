' Stand-in for Telerik UI for WinForms (not the real product): the localization provider base,
' written from its callers in src/.

Namespace Global.Telerik.WinControls.Localization

    ''' <summary>
    ''' Texts of a control family by string id. CurrentProvider is shared per provider type;
    ''' until one is set, a new T gives the default texts.
    ''' </summary>
    Public Class LocalizationProvider(Of T As {LocalizationProvider(Of T), New})
        Private Shared _oCurrent As T

        Public Shared Property CurrentProvider As T
            Get
                If _oCurrent Is Nothing Then _oCurrent = New T()
                Return _oCurrent
            End Get
            Set(value As T)
                _oCurrent = value
            End Set
        End Property

        ''' <summary>The text for the id; Nothing-free: an unknown id gives "".</summary>
        Public Overridable Function GetLocalizedString(ByVal id As String) As String
            Return ""
        End Function
    End Class

End Namespace
