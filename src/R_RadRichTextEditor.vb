' Extends the Telerik rich text editor with the same conductor hookup as the other wrapped
' controls, and with loading and saving its content as HTML bytes. R_GetByte exports the current
' document as an HTML fragment, and R_SetDocument imports such bytes back and replaces the whole
' document, so the pair round-trips content through storage. R_ClearDocument swaps in a new empty
' document. A conductor source must be assigned before any R_Enable flag, and a flag set to True
' hands this editor to the matching Collect method of that source.
Imports Telerik.WinControls.UI
Imports Telerik.WinForms.Documents.FormatProviders.Html
Imports Telerik.WinForms.Documents.FormatProviders
Imports Telerik.WinForms.Documents.Model
Imports System.IO
Imports Telerik.WinForms.Documents
Imports System.ComponentModel
Imports R_Common
Imports R_CommonControl

<ToolboxBitmap(GetType(RadRichTextEditor))> _
Public Class R_RadRichTextEditor
    Inherits RadRichTextEditor

    Implements R_IEnableConductor


#Region "Member"

    ''' <summary>
    ''' These fields are public, so writing them directly bypasses the check that only one source is
    ''' held; if both are set, the enable setters pick _Conductor.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False

#End Region

#Region "Property Conductor and Grid"
    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorSource() As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(ByVal Value As R_Conductor)
            ' While a grid source is held, a non-null conductor is refused with a warning and
            ' Nothing is a no-op, so R_ConductorGridSource must be cleared before switching.
            If _ConductorGrid Is Nothing Then
                _Conductor = Value
            Else
                If Not Value Is Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorGridSource() As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal Value As R_ConductorGrid)
            ' This is the same rule in reverse: with a conductor held, this setter changes
            ' nothing.
            If _Conductor Is Nothing Then
                _ConductorGrid = Value
            Else
                If Not Value Is Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property
#End Region


#Region "Property Enable"

    <Category("Sollania_Enable"), _
        DefaultValue(False)> _
    Public Property R_EnableADD() As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal Value As Boolean)
            ' Object typing makes the Collect call late-bound, so it resolves on R_Conductor or
            ' R_ConductorGrid at run time; _Conductor wins when both are set.
            Dim content As Object = Nothing
            If Not (_Conductor Is Nothing AndAlso _ConductorGrid Is Nothing) Then
                If Not _Conductor Is Nothing Then
                    content = _Conductor
                Else
                    content = _ConductorGrid
                End If
                If Not content Is Nothing Then
                    ' While EnableOTHER is True, even False is refused; only a True value calls
                    ' CollectADD, and clearing the flag makes no call on the source.
                    If Me.R_EnableOTHER = False Then
                        _ADD = Value
                        If _ADD = True Then
                            content.CollectADD(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
                    End If
                Else
                End If
            Else
                ' Reached when no source is set yet; _ADD keeps its previous value.
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <Category("Sollania_Enable"), _
    DefaultValue(False)> _
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal Value As Boolean)
            Dim content As Object = Nothing
            If Not (_Conductor Is Nothing AndAlso _ConductorGrid Is Nothing) Then
                If Not _Conductor Is Nothing Then
                    content = _Conductor
                Else
                    content = _ConductorGrid
                End If
                If Not content Is Nothing Then
                    ' EDIT follows ADD: it is blocked by EnableOTHER and registered with
                    ' CollectEDIT only when True.
                    If Me.R_EnableOTHER = False Then
                        _EDIT = Value
                        If _EDIT = True Then
                            content.CollectEDIT(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
                    End If
                Else
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <Category("Sollania_Enable"), _
    DefaultValue(False)> _
    Public Property R_EnableOTHER() As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(ByVal Value As Boolean)
            Dim content As Object = Nothing
            If Not (_Conductor Is Nothing AndAlso _ConductorGrid Is Nothing) Then
                If Not _Conductor Is Nothing Then
                    content = _Conductor
                Else
                    content = _ConductorGrid
                End If
                If Not content Is Nothing Then
                    ' OTHER is refused while ADD or EDIT is True; for example, with ADD True,
                    ' setting OTHER to True shows the warning and leaves _OTHER False.
                    If Me.R_EnableADD = False And Me.R_EnableEDIT = False Then
                        _OTHER = Value
                        If _OTHER = True Then
                            content.CollectOTHER(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
                    End If
                Else
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <Category("Sollania_Enable"), _
    DefaultValue(False)> _
    Public Property R_EnableHASDATA() As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(ByVal Value As Boolean)
            Dim content As Object = Nothing
            If Not (_Conductor Is Nothing AndAlso _ConductorGrid Is Nothing) Then
                If Not _Conductor Is Nothing Then
                    content = _Conductor
                Else
                    content = _ConductorGrid
                End If
                If Not content Is Nothing Then
                    ' HASDATA has no exclusivity and stores any value once a source exists; only
                    ' True calls CollectHASDATA.
                    _HASDATA = Value
                    If _HASDATA = True Then
                        content.CollectHASDATA(Me)
                    End If
                Else
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

#End Region

#Region "Method"

    Public Function R_GetByte() As Byte()
        Dim loMemoryStream As New MemoryStream()

        ' Inline styles, fragment export level and font styles written as tags keep the formatting
        ' inside the exported markup itself, with no separate stylesheet.
        Dim loSettings As New HtmlExportSettings()
        ' TryCast yields Nothing if the provider registered for "html" is missing or is not an
        ' HtmlFormatProvider, and the With block's assignment then throws NullReferenceException.
        Dim loProvider = TryCast(DocumentFormatProvidersManager.GetProviderByExtension("html"), HtmlFormatProvider)
        With loSettings
            .StylesExportMode = StylesExportMode.Inline
            .DocumentExportLevel = DocumentExportLevel.Fragment
            .ExportFontStylesAsTags = True
        End With
        ' The settings are placed on the provider before Export so that the export uses them.
        loProvider.ExportSettings = loSettings

        loProvider.Export(Me.Document, loMemoryStream)

        ' ToArray copies only the written bytes, so the result length equals the exported HTML
        ' size rather than the stream's buffer capacity.
        Return loMemoryStream.ToArray
    End Function

    Public Sub R_SetDocument(ByVal poByte As Byte())
        Dim loProvider = TryCast(DocumentFormatProvidersManager.GetProviderByExtension("html"), HtmlFormatProvider)
        ' The method expects bytes in the HTML form R_GetByte produces; a Nothing array makes the
        ' MemoryStream constructor throw ArgumentNullException before any import.
        Dim loResult As RadDocument = loProvider.Import(New MemoryStream(poByte))
        ' Assigning Document replaces the entire content, discarding whatever the editor held.
        Me.Document = loResult
    End Sub

    Public Sub R_ClearDocument()
        ' A fresh RadDocument leaves the editor empty.
        Me.Document = New RadDocument()
    End Sub

#End Region

End Class
