' An auto-complete box that registers with a conductor or conductor grid through its enable flags,
' and that can restrict what is typed. Each R_Enable setter picks whichever source is set and
' enforces the rule between OTHER and ADD/EDIT; when the flag becomes True, it passes the control
' to that source's matching Collect method. Without a source, the setters show a warning and store
' nothing. The event handlers at the end clear the text on init, turn IME off for single-byte
' boxes, swallow typed apostrophes, and keep focus on the box when its text is not ASCII.
Option Compare Text
Imports System.ComponentModel

<ToolboxBitmap(GetType(Telerik.WinControls.UI.RadAutoCompleteBox))> _
Public Class R_RadAutoCompleteBox
    Inherits Telerik.WinControls.UI.RadAutoCompleteBox
    Implements R_IEnableConductor

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Variable"
    ''' <summary>
    ''' Public fields: writing them directly skips the checks in R_ConductorSource and
    ''' R_ConductorGridSource.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    ''' <summary>
    ''' OTHER and ADD/EDIT exclude each other. A setter refuses any change to one side while the
    ''' other side is True.
    ''' </summary>
    Private _OTHER As Boolean = False
    ''' <summary>
    ''' HASDATA has no exclusivity rule; it only needs a source to be set.
    ''' </summary>
    Private _HASDATA As Boolean = False
#End Region

#Region "Property"

    <Category("Sollania Library")> _
    Public Property R_ConductorSource() As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(ByVal Value As R_Conductor)

            ' The conductor source and the grid source are exclusive. While the grid source is
            ' set, this value is dropped, and a warning appears when a conductor was given.
            If _ConductorGrid Is Nothing Then
                _Conductor = Value
            Else
                If Value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If

        End Set
    End Property

    <Category("Sollania Library")> _
    Public Property R_ConductorGridSource() As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(value As R_ConductorGrid)
            ' Mirror of R_ConductorSource. While a conductor is set, this value is dropped, and a
            ' warning appears when a grid source was given.
            If _Conductor Is Nothing Then
                _ConductorGrid = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <Category("Sollania Library"), DefaultValue(False)> _
    Property R_EnableADD() As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(value As Boolean)

            ' Typed Object so that CollectADD is resolved late-bound on either R_Conductor or
            ' R_ConductorGrid, whichever is set.
            Dim loTempConductor As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then

                ' The conductor is used when both sources are set. The two source setters normally
                ' keep that from happening.
                If _Conductor IsNot Nothing Then
                    loTempConductor = _Conductor
                Else
                    loTempConductor = _ConductorGrid
                End If

                If loTempConductor IsNot Nothing Then

                    ' Both True and False are refused while OTHER is True. A False value is
                    ' stored, but no Collect call is made for it.
                    If Not R_EnableOTHER Then
                        _ADD = value
                        If _ADD Then
                            loTempConductor.CollectADD(Me)

                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If

                End If

            Else
                ' With no source, the flag keeps its previous value and only a warning box
                ' appears.
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <Category("Sollania Library"), DefaultValue(False)> _
    Property R_EnableEDIT() As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(value As Boolean)

            Dim loTempConductor As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then

                If _Conductor IsNot Nothing Then
                    loTempConductor = _Conductor
                Else
                    loTempConductor = _ConductorGrid
                End If

                If loTempConductor IsNot Nothing Then

                    If Not R_EnableOTHER Then
                        _EDIT = value
                        If _EDIT Then
                            loTempConductor.CollectEDIT(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If

                End If

            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <Category("Sollania Library"), DefaultValue(False)> _
    Property R_EnableOTHER() As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(value As Boolean)

            Dim loTempConductor As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then

                If _Conductor IsNot Nothing Then
                    loTempConductor = _Conductor
                Else
                    loTempConductor = _ConductorGrid
                End If

                If loTempConductor IsNot Nothing Then

                    ' Reads both getters, so ADD and EDIT must both be False before OTHER can
                    ' change. For example, with EDIT True, even setting OTHER to False is refused.
                    If Not R_EnableADD And Not R_EnableEDIT Then
                        _OTHER = value
                        If _OTHER Then
                            loTempConductor.CollectOTHER(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", MsgBoxStyle.Exclamation, "Warning")
                    End If

                End If

            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <Category("Sollania Library"), DefaultValue(False)> _
    Property R_EnableHASDATA() As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(value As Boolean)
            Dim loTempConductor As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then

                If _Conductor IsNot Nothing Then
                    loTempConductor = _Conductor
                Else
                    loTempConductor = _ConductorGrid
                End If

                If loTempConductor IsNot Nothing Then
                    ' The value is stored first and Collect is called only when it is True, so
                    ' clearing HASDATA makes no call to the source.
                    _HASDATA = value
                    If _HASDATA Then
                        loTempConductor.CollectHASDATA(Me)
                    End If
                End If

            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property
#End Region

    Private _IsSingleByte As Boolean = False
    <Browsable(True), Description("Set true if input only accept single byte character."), DefaultValue(False)>
    Public Property R_IsSingleByte As Boolean
        Get
            Return _IsSingleByte
        End Get
        Set(value As Boolean)
            _IsSingleByte = value
        End Set
    End Property

    Private _AllowSingleQuote As Boolean = False
    <Browsable(True), Description("Set true if allow single quote."), DefaultValue(False)>
    Public Property R_AllowSingleQuote As Boolean
        Get
            Return _AllowSingleQuote
        End Get
        Set(value As Boolean)
            _AllowSingleQuote = value
        End Set
    End Property


    Private Sub R_RadAutoCompleteBox_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' Any text set in the designer is cleared when the control finishes initializing.
        Me.Text = ""
        If _IsSingleByte Then
            ' IME is turned off so composed multi-byte input cannot be typed into a single-byte
            ' box. Pasted text is still checked in Validating.
            Me.ImeMode = System.Windows.Forms.ImeMode.Off
        End If
    End Sub

    Private Sub R_RadAutoCompleteBox_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If Not _AllowSingleQuote Then
            ' Only the apostrophe is blocked, and only as a keystroke. Text pasted in is not
            ' checked here.
            If CType(e.KeyChar, String) = "'" Then
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub R_RadAutoCompleteBox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        Dim llValid As Boolean = True
        If _IsSingleByte Then
            Try
                ' If the ASCII check throws, the text counts as invalid instead of the error
                ' propagating.
                If Not R_Common.R_Utility.R_IsAscii(CType(sender, R_RadAutoCompleteBox).Text) Then
                    llValid = False
                End If
            Catch ex As Exception
                llValid = False
            End Try
            If Not llValid Then
                R_RadMessageBox.Show("This field must fill with character.")
                ' Setting Cancel keeps focus in the box until its text passes the check.
                e.Cancel = True
            End If
        End If

    End Sub

End Class
