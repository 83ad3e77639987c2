' A Telerik check box that carries a language resource id and a font type, and takes part in a
' conductor's transaction modes. Through the two source setters it holds either a plain conductor
' or a grid conductor, never both. Each mode flag setter (ADD, EDIT, OTHER, HASDATA) uses
' whichever conductor is bound and, when the flag becomes True, registers the control with it
' through a late-bound Collect call. A conductor must therefore be assigned before any flag, or
' the setter warns and keeps the old value. ADD and EDIT exclude OTHER, while HASDATA is
' independent; at run time non-empty text is handed to the language helper.
Imports System.ComponentModel

<ToolboxBitmap(GetType(Telerik.WinControls.UI.RadCheckBox))>
Public Class R_RadCheckBox
    Inherits Telerik.WinControls.UI.RadCheckBox
    Implements R_IResourceLanguage, R_IFontType, R_IEnableConductor

    ''' <summary>
    ''' Public, so other code can read or write it directly; the R_ConductorGridSource setter writes
    ''' it only while _Conductor is Nothing.
    ''' </summary>
    Public _ConductorGrid As R_ConductorGrid
    Public _Conductor As R_Conductor
    ''' <summary>
    ''' Mode flags start False and change only through their setters, which refuse to store anything
    ''' until a conductor is bound.
    ''' </summary>
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False
    Private _ResourceId As String
    ''' <summary>
    ''' Read back through R_FontType; assigning through the property also reapplies the font, while
    ''' writing this field alone does not.
    ''' </summary>
    Private _FontType As R_FontTypeEnumeration.eFontType

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' MyClass.New runs this class's own parameterless constructor, so the control is fully
        ' initialized before the container takes it and later disposes it along with its other
        ' components.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

#Region "Conductor Source"
    <Category("Sollania Conductor Source")>
    Public Property R_ConductorSource As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(value As R_Conductor)
            ' The plain conductor is accepted only while no grid conductor exists. Otherwise the
            ' value is dropped, with a warning when a plain conductor was given.
            If _ConductorGrid Is Nothing Then
                _Conductor = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                    Exit Property
                End If
            End If
        End Set
    End Property

    <Category("Sollania Conductor Source")>
    Public Property R_ConductorGridSource As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(value As R_ConductorGrid)
            ' Mirror of the rule in R_ConductorSource: the grid conductor is stored only while no
            ' plain conductor is set; a non-null value is refused with a warning, and Nothing is
            ' ignored without a message.
            If _Conductor Is Nothing Then
                _ConductorGrid = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                    Exit Property
                End If
            End If
        End Set
    End Property
#End Region
#Region "Transaction Related Property"

    <Category("Sollania_Enable"), DefaultValue(False)>
     Public Property R_EnableADD As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(value As Boolean)
            ' Typed as Object so CollectADD is bound late and resolves at run time on whichever
            ' conductor type is held.
            Dim lrConductor As Object = Nothing
            ' With both conductors empty the warning appears and _ADD keeps its old value, so a
            ' conductor source has to be assigned before this property.
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                ' The plain conductor is used when present; the grid conductor only otherwise.
                If _Conductor IsNot Nothing Then
                    lrConductor = _Conductor
                Else
                    lrConductor = _ConductorGrid
                End If

                If lrConductor IsNot Nothing Then
                    ' While OTHER is on, any value, True or False, is refused with the warning and
                    ' _ADD stays unchanged.
                    If Not Me.R_EnableOTHER Then
                        _ADD = value
                        ' Only turning the flag on registers the control; setting False just
                        ' clears the local flag and makes no call to the conductor, and setting
                        ' True twice calls CollectADD twice.
                        If _ADD = True Then
                            lrConductor.CollectADD(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            End If
        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)> _
    Public Property R_EnableEDIT As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(value As Boolean)
            Dim lrConductor As Object = Nothing
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                If _Conductor IsNot Nothing Then
                    lrConductor = _Conductor
                Else
                    lrConductor = _ConductorGrid
                End If

                If lrConductor IsNot Nothing Then
                    ' EDIT follows the ADD rule: refused while OTHER is on, registered through
                    ' CollectEDIT only when set to True.
                    If Not Me.R_EnableOTHER Then
                        _EDIT = value
                        If _EDIT = True Then
                            lrConductor.CollectEDIT(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            End If
        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)> _
    Public Property R_EnableOTHER As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(value As Boolean)
            Dim lrConductor As Object = Nothing
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                If _Conductor IsNot Nothing Then
                    lrConductor = _Conductor
                Else
                    lrConductor = _ConductorGrid
                End If

                If lrConductor IsNot Nothing Then
                    ' R_EnableEDIT = Nothing compares with the Boolean default False, so the test
                    ' passes only when ADD and EDIT are both off; for example ADD False and EDIT
                    ' True gives True And False, and the value is refused.
                    If Not Me.R_EnableADD And Me.R_EnableEDIT = Nothing Then
                        _OTHER = value
                        If _OTHER = True Then
                            lrConductor.CollectOTHER(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            End If
        End Set
    End Property
    <Category("Sollania_Enable"), DefaultValue(False)> _
    Public Property R_EnableHASDATA As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(value As Boolean)
            Dim lrConductor As Object = Nothing
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                If _Conductor IsNot Nothing Then
                    lrConductor = _Conductor
                Else
                    lrConductor = _ConductorGrid
                End If

                If lrConductor IsNot Nothing Then
                    ' HASDATA has no exclusion with the other modes; it only needs a bound
                    ' conductor, and True registers through CollectHASDATA.
                    _HASDATA = value
                    If _HASDATA = True Then
                        lrConductor.CollectHASDATA(Me)
                    End If
                End If
            End If
        End Set
    End Property
#End Region

    Public Overrides Property ThemeClassName() As String
        Get
            ' Reports the stock RadCheckBox type name so themes defined for the base control are
            ' applied to this subclass; assignments are ignored.
            Return GetType(Telerik.WinControls.UI.RadCheckBox).FullName
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    <Category("Sollania Resource Language"), _
    Description("Resource Id that will be used to get the related language in resource file.")> _
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value
        End Set
    End Property
    <Category("Sollania Font Type"), _
        Description("Font type that will be used in current control.")> _
   Public Property R_FontType() As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(ByVal value As R_FontTypeEnumeration.eFontType)
            _FontType = value
            ' The field is assigned before the helper runs, so any read of R_FontType during
            ' setFont already returns the new value.
            R_RadControlExt.setFont(Me, Me)
        End Set
    End Property

    Private Sub R_RadCheckBox_Initialized(sender As Object, e As System.EventArgs) Handles Me.Initialized
        ' Runs only at run time and only when Text is non-empty; in the designer or with empty
        ' text, the text and focus cues are left as they are.
        If Not Me.DesignMode AndAlso Not String.IsNullOrEmpty(Me.Text) Then
            R_RadControlExt.setTextLanguageBased(Me, Me)
            ' Focus cues are switched on only in this same branch, so a check box with empty text
            ' keeps the base setting.
            Me.AllowShowFocusCues = True
        End If
    End Sub

End Class
