' Stand-in for Telerik UI for WinForms (not the real product): RadMaskedEditBox, its element and
' mask providers, written from their callers in src/. The element keeps its provider in the
' private field "provider" (src replaces it by reflection) and always reads it from there.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Telerik.WinControls

Namespace Global.Telerik.WinControls.UI

    Public Enum MaskType
        None
        Standard
        Numeric
        DateTime
        EMail
        FreeFormDateTime
    End Enum

    ''' <summary>What a masked box asks of its mask: typed keys, the value, and validation of the text.</summary>
    Public Interface IMaskProvider
        ''' <summary>The value of the text; setting it writes the formatted text.</summary>
        Property Value As Object
        ''' <summary>Whether the text fits the mask; a fitting text becomes the value.</summary>
        Function Validate(ByVal pcText As String) As Boolean
        ''' <summary>Called for each typed character; Handled refuses it.</summary>
        Sub KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
    End Interface

    ''' <summary>Base of the providers: keeps mask, culture and owner.</summary>
    Public MustInherit Class MaskTextBoxProviderBase
        Implements IMaskProvider

        Private ReadOnly _cMask As String
        Private ReadOnly _oCulture As CultureInfo

        Friend Sub New(ByVal pcMask As String, ByVal poCulture As CultureInfo, ByVal poOwner As RadMaskedEditBoxElement)
            _cMask = pcMask
            _oCulture = If(poCulture, CultureInfo.CurrentCulture)
            Owner = poOwner
        End Sub

        Friend ReadOnly Property Owner As RadMaskedEditBoxElement

        Friend ReadOnly Property Mask As String
            Get
                Return _cMask
            End Get
        End Property

        Friend ReadOnly Property Culture As CultureInfo
            Get
                Return _oCulture
            End Get
        End Property

        Public MustOverride Property Value As Object Implements IMaskProvider.Value

        Public Overridable Function Validate(ByVal pcText As String) As Boolean Implements IMaskProvider.Validate
            Return True
        End Function

        Public Overridable Sub KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Implements IMaskProvider.KeyPress
        End Sub

        Friend Sub WriteText(ByVal pcText As String)
            If Owner IsNot Nothing Then Owner.TextBoxItem.Text = pcText
        End Sub

        Friend ReadOnly Property CurrentText As String
            Get
                If Owner Is Nothing Then Return ""
                Return Owner.TextBoxItem.Text
            End Get
        End Property
    End Class

    ''' <summary>Plain text: any key, the text is the value.</summary>
    Public Class TextBoxProvider
        Inherits MaskTextBoxProviderBase

        Friend Sub New(ByVal pcMask As String, ByVal poCulture As CultureInfo, ByVal poOwner As RadMaskedEditBoxElement)
            MyBase.New(pcMask, poCulture, poOwner)
        End Sub

        Public Overrides Property Value As Object
            Get
                Return CurrentText
            End Get
            Set(value As Object)
                WriteText(If(value Is Nothing, "", value.ToString()))
            End Set
        End Property
    End Class

    ''' <summary>A WinForms-style mask (0, 9, L, A...) checked with MaskedTextProvider.</summary>
    Friend Class StandardMaskTextBoxProvider
        Inherits TextBoxProvider

        Public Sub New(ByVal pcMask As String, ByVal poCulture As CultureInfo, ByVal poOwner As RadMaskedEditBoxElement)
            MyBase.New(pcMask, poCulture, poOwner)
        End Sub

        Public Overrides Function Validate(ByVal pcText As String) As Boolean
            If String.IsNullOrEmpty(Mask) Then Return True
            Dim loProvider As New System.ComponentModel.MaskedTextProvider(Mask, Culture)
            Return loProvider.Set(If(pcText, "")) AndAlso loProvider.MaskCompleted
        End Function
    End Class

    ''' <summary>
    ''' A number shown with a .NET numeric format such as "n2" in the culture given. Typing takes
    ''' digits, the separators and the sign; Validate reads the number and writes it formatted.
    ''' </summary>
    Public Class NumericMaskTextBoxProvider
        Inherits MaskTextBoxProviderBase

        Private _nValue As Decimal

        Public Sub New(ByVal pcMask As String, ByVal poCulture As CultureInfo, ByVal poOwner As RadMaskedEditBoxElement)
            MyBase.New(pcMask, poCulture, poOwner)
        End Sub

        Public Overrides Property Value As Object
            Get
                Return _nValue
            End Get
            Set(value As Object)
                _nValue = If(value Is Nothing OrElse IsDBNull(value), 0D, Convert.ToDecimal(value, Culture))
                WriteText(FormatValue(_nValue))
            End Set
        End Property

        Friend Overridable Function FormatValue(ByVal pnValue As Decimal) As String
            Dim lcFormat As String = If(String.IsNullOrEmpty(Mask), "n2", Mask)
            Return pnValue.ToString(lcFormat, Culture)
        End Function

        Friend Overridable Function ParseText(ByVal pcText As String, ByRef pnValue As Decimal) As Boolean
            If String.IsNullOrWhiteSpace(pcText) Then
                pnValue = 0D
                Return True
            End If
            Return Decimal.TryParse(pcText, NumberStyles.Number Or NumberStyles.AllowCurrencySymbol, Culture, pnValue)
        End Function

        Public Overrides Function Validate(ByVal pcText As String) As Boolean
            Dim lnValue As Decimal
            If Not ParseText(pcText, lnValue) Then
                WriteText(FormatValue(_nValue))
                Return False
            End If
            Value = lnValue
            Return True
        End Function

        Public Overrides Sub KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            If Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) Then Return
            Dim lcChar As String = e.KeyChar.ToString()
            Dim loFormat As NumberFormatInfo = Culture.NumberFormat
            If lcChar = loFormat.NumberDecimalSeparator OrElse lcChar = loFormat.NumberGroupSeparator OrElse
               lcChar = loFormat.NegativeSign OrElse lcChar = loFormat.PositiveSign Then Return
            e.Handled = True
        End Sub
    End Class

    ''' <summary>An e-mail address; an invalid one shows ErrorMessage on ErrorProvider when checked on leaving.</summary>
    Public Class EMailMaskTextBoxProvider
        Inherits TextBoxProvider

        Private Shared ReadOnly _oPattern As New Regex("^[^@\s]+@[^@\s]+\.[^@\s]+$")

        Friend Sub New(ByVal pcMask As String, ByVal poCulture As CultureInfo, ByVal poOwner As RadMaskedEditBoxElement)
            MyBase.New(pcMask, poCulture, poOwner)
        End Sub

        Public Property ErrorProvider As ErrorProvider
        Public Property ErrorMessage As String = "Invalid e-mail address"

        ''' <summary>True for an empty text or a well-formed address.</summary>
        Public Overrides Function Validate(ByVal pcText As String) As Boolean
            If String.IsNullOrEmpty(pcText) Then Return True
            Return _oPattern.IsMatch(pcText.Trim())
        End Function
    End Class

    ''' <summary>
    ''' The text item of a masked box. The mask decides what may be typed, so MaxLength is only
    ''' kept (src counts the integer digits of an amount against it) and does not cut typed text.
    ''' </summary>
    Friend Class MaskedTextBoxItem
        Inherits RadTextBoxItem

        Private _nMaxLength As Integer = 32767

        Public Overrides Property MaxLength As Integer
            Get
                Return _nMaxLength
            End Get
            Set(value As Integer)
                _nMaxLength = If(value <= 0, 32767, value)
            End Set
        End Property
    End Class

    ''' <summary>Gives the masked box element its public Provider (VB cannot declare it beside the field "provider").</summary>
    Public MustInherit Class MaskedEditBoxElementBase
        Inherits RadTextBoxElement

        Friend Sub New(ByVal poItem As RadTextBoxItem)
            MyBase.New(poItem)
        End Sub

        Public ReadOnly Property Provider As IMaskProvider
            Get
                Return GetProvider()
            End Get
        End Property

        Friend MustOverride Function GetProvider() As IMaskProvider
    End Class

    ''' <summary>The element of a masked box: a text box element with a mask provider.</summary>
    Public Class RadMaskedEditBoxElement
        Inherits MaskedEditBoxElementBase

        ' Read on every use: src replaces it by reflection.
        Private Shadows provider As IMaskProvider
        Private _eMaskType As MaskType = MaskType.None
        Private _cMask As String = ""
        Private _oCulture As CultureInfo

        Public Sub New()
            MyBase.New(New MaskedTextBoxItem())
            provider = New TextBoxProvider(_cMask, Culture, Me)
            AddHandler TextBoxItem.KeyPress, AddressOf Item_KeyPress
            AddHandler TextBoxItem.LostFocus, AddressOf Item_LostFocus
        End Sub

        Friend Overrides Function GetProvider() As IMaskProvider
            Return provider
        End Function

        Friend Property Culture As CultureInfo
            Get
                Return If(_oCulture, CultureInfo.CurrentCulture)
            End Get
            Set(value As CultureInfo)
                _oCulture = value
                CreateProvider()
            End Set
        End Property

        Public Property MaskType As MaskType
            Get
                Return _eMaskType
            End Get
            Set(value As MaskType)
                _eMaskType = value
                CreateProvider()
            End Set
        End Property

        Friend Property Mask As String
            Get
                Return _cMask
            End Get
            Set(value As String)
                _cMask = If(value, "")
                CreateProvider()
            End Set
        End Property

        Public Property Value As Object
            Get
                Return provider.Value
            End Get
            Set(value As Object)
                provider.Value = value
            End Set
        End Property

        Private Sub CreateProvider()
            Select Case _eMaskType
                Case MaskType.Numeric
                    provider = New NumericMaskTextBoxProvider(_cMask, Culture, Me)
                    provider.Value = 0D
                Case MaskType.EMail
                    provider = New EMailMaskTextBoxProvider(_cMask, Culture, Me)
                Case MaskType.Standard
                    provider = New StandardMaskTextBoxProvider(_cMask, Culture, Me)
                Case Else
                    provider = New TextBoxProvider(_cMask, Culture, Me)
            End Select
        End Sub

        Private Sub Item_KeyPress(sender As Object, e As KeyPressEventArgs)
            If Not e.Handled Then provider.KeyPress(sender, e)
        End Sub

        ' Leaving the box commits the text through the provider.
        Private Sub Item_LostFocus(sender As Object, e As EventArgs)
            If _eMaskType = MaskType.Numeric Then
                provider.Validate(TextBoxItem.Text)
            End If
        End Sub
    End Class

    ''' <summary>A text box with a mask (numeric, e-mail, standard...).</summary>
    Public Class RadMaskedEditBox
        Inherits RadTextBoxBase

        Public Sub New()
            MyBase.New(New RadMaskedEditBoxElement())
        End Sub

        Public ReadOnly Property MaskedEditBoxElement As RadMaskedEditBoxElement
            Get
                Return CType(BaseTextBoxElement, RadMaskedEditBoxElement)
            End Get
        End Property

        Public Property MaskType As MaskType
            Get
                Return MaskedEditBoxElement.MaskType
            End Get
            Set(value As MaskType)
                MaskedEditBoxElement.MaskType = value
            End Set
        End Property

        Public Property Mask As String
            Get
                Return MaskedEditBoxElement.Mask
            End Get
            Set(value As String)
                MaskedEditBoxElement.Mask = value
            End Set
        End Property

        Public Property Value As Object
            Get
                Return MaskedEditBoxElement.Value
            End Get
            Set(value As Object)
                MaskedEditBoxElement.Value = value
            End Set
        End Property
    End Class

End Namespace
