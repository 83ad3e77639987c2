' Abstract base for record-conductor buttons. Subclasses supply NotifyStatus for status-based
' enabling and R_CRUD_Click, which runs on Click. Assigning R_ConductorSource registers the button
' with that conductor. OnClick shows a wait cursor on the owning form while the click runs, and
' Initialized checks the license and sets the font.
Imports System.ComponentModel
Imports Telerik.WinControls.UI

<LicenseProvider(GetType(R_LicenseProvider))> _
<ToolboxBitmap(GetType(RadButton))> _
Partial Public MustInherit Class R_UpdSavBase
    Implements R_IResourceLanguageMenu

    Protected _Conductor As R_Conductor
    Protected _ResourceIdMenu As String
    Protected _HasAccess As Boolean = False

    <Category("Sollania Conductor Source")> Public Property R_ConductorSource() As R_Conductor
        Get
            Return _Conductor
        End Get
        Set(value As R_Conductor)
            _Conductor = value
            If _Conductor IsNot Nothing Then
                _Conductor.CollectUPDSAV(Me)
            End If
        End Set
    End Property

    Dim loLicense As R_License = Nothing
    Private _OverrideText As Boolean = False

    ''' <summary>
    ''' if false default text is Edit
    ''' </summary>
    <Browsable(True), Description("if false default text is Edit"), DefaultValue(False)> _
    Public Property R_OverrideText() As Boolean
        Get
            Return _OverrideText
        End Get
        Set(ByVal value As Boolean)
            _OverrideText = value
        End Set
    End Property

    <Category("Sollania Resource Language"), Description("Resource Id that will be used to get the related language in resource file.")> Public Property R_ResourceIdMenu() As String Implements R_IResourceLanguageMenu.R_ResourceIdMenu
        Get
            Return Me._ResourceIdMenu
        End Get
        Set(ByVal value As String)
            Me._ResourceIdMenu = value
        End Set
    End Property

    ''' <summary>
    ''' Reports RadButton's type name so the theme engine styles this control as a RadButton;
    ''' assignments are ignored.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(RadButton).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public MustOverride Sub NotifyStatus(ByVal status As String, ByVal HasData As Boolean)

    ''' <summary>
    ''' Because of Handles Me.Click here, each subclass override runs as the Click handler without
    ''' wiring its own.
    ''' </summary>
    Protected MustOverride Sub R_CRUD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click

    Public Sub R_SetHasAccess(ByVal plHasAccess As Boolean)
        Me._HasAccess = plHasAccess
    End Sub

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        Try
            If Me.FindForm IsNot Nothing Then
                ' The wait cursor is set before MyBase.OnClick raises Click, so it covers the
                ' synchronous handler, such as the conductor call.
                Me.FindForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
            End If
            MyBase.OnClick(e)
        Catch ex As Exception
            Me.FindForm.Cursor = System.Windows.Forms.Cursors.Default
            ' Throw rethrows the original exception, and the Finally block still runs afterwards.
            Throw
        Finally
            If Me.FindForm IsNot Nothing Then
                Me.FindForm.Cursor = System.Windows.Forms.Cursors.Default
            End If
        End Try
    End Sub

    Private Sub R_UpdSavBase_Initialized(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Initialized
        ' Validate throws a LicenseException when no valid license is granted, which stops
        ' initialisation.
        loLicense = DirectCast(System.ComponentModel.LicenseManager.Validate(GetType(R_UpdSavBase), Me), R_License)

        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
    End Sub

End Class
