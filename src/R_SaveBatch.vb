' A save-all button tied to a grid conductor rather than the record conductor, and it holds its
' own text, override and access fields. Assigning R_ConductorGrid registers the button with the
' grid, and the enum-based NotifyStatus sets its enabled state. A click raises R_BeforeSaveBatch,
' which can veto the batch save; otherwise the grid saves and R_AfterSaveBatch is raised. The
' caption is localised once on Initialized, and the font is fixed after that.
Imports System.ComponentModel
Imports Telerik.WinControls.UI

<ToolboxBitmap(GetType(RadButton))> _
Partial Public Class R_SaveBatch
    Implements R_IResourceLanguageMenu

    Private _ConductorGrid As R_ConductorGrid
    Private _ResourceIdMenu As String
    Dim _eText As R_eText.R_TextSaveBatch = R_eText.R_TextSaveBatch.SaveAll
    Dim _OverrideText As Boolean = False
    Dim _HasAccess As Boolean = False

    ''' <summary>
    ''' Text enumeration for this button
    ''' </summary>
    <Browsable(True), Description("Text enumeration for this button"), Category("Sollania"), DefaultValue(2), Bindable(False)> _
    Public Property R_Text() As R_eText.R_TextSaveBatch
        Get
            Return _eText
        End Get
        Set(ByVal value As R_eText.R_TextSaveBatch)
            _eText = value
            If R_OverrideText Then Exit Property
            MyBase.Text = value.ToString
        End Set
    End Property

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

    <Category("Sollania Conductor Grid")> Public Property R_ConductorGrid() As R_ConductorGrid
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal value As R_ConductorGrid)
            ' Registration happens on every non-null assignment; assigning Nothing only clears the
            ' reference.
            _ConductorGrid = value
            If _ConductorGrid IsNot Nothing Then
                _ConductorGrid.CollectDATACONTROL(Me)
            End If
        End Set
    End Property

    Public Sub NotifyStatus(ByVal peStatus As R_eGridStatus)
        Select Case peStatus
            Case R_eGridStatus.Init
                Me.Enabled = False
            Case R_eGridStatus.Add
                Me.Enabled = False
            Case R_eGridStatus.Edit
                Me.Enabled = False
            Case R_eGridStatus.Cancel
                ' Cancel, Delete and Normal enable the button regardless of _HasAccess.
                Me.Enabled = True
            Case R_eGridStatus.Delete
                Me.Enabled = True
            Case R_eGridStatus.Normal
                Me.Enabled = True
            Case R_eGridStatus.Save
                ' Save enables the button only with access; without access Enabled keeps its
                ' previous value, for example False left over from an earlier Edit status.
                If _HasAccess Then Me.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Handlers receive the flag by reference and set it to True to stop both the batch save and
    ''' the after event.
    ''' </summary>
    Public Event R_BeforeSaveBatch(ByRef plCancel As Boolean)
    Public Event R_AfterSaveBatch()

    Private Sub R_SaveBatch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        Dim llCancel As Boolean = False

        RaiseEvent R_BeforeSaveBatch(llCancel)

        ' Runs only when no handler cancelled: the grid saves, then R_AfterSaveBatch fires. A
        ' cancel raises nothing further.
        If llCancel = False Then
            Me._ConductorGrid.R_SaveBatchClickConductor()
            RaiseEvent R_AfterSaveBatch()
        End If
    End Sub

    Private Sub R_SaveBatch_Initialized(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Initialized
        If Not Me.DesignMode _
        AndAlso Not String.IsNullOrEmpty(Me.Text) Then

            If Not R_OverrideText Then
                MyBase.Text = _eText.ToString()
                Me._ResourceIdMenu = _eText.ToString()
                R_RadControlExt.setTextLanguageBasedMenu(Me, Me)
            Else
                R_RadControlExt.setTextLanguageBased(Me, Me)
            End If
        End If

        ' Applied after the caption is set, on every initialisation including in design mode.
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
    End Sub

    Public Sub R_SetHasAccess(ByVal plHasAccess As Boolean)
        Me._HasAccess = plHasAccess
    End Sub

End Class
