''' <summary>
''' Adds framework state to a docking document window: the hosted R_FormBase, whether the window
''' comes from a predefined dock, whether it is active, whether docking is enabled, and a program id
''' and index. Other code reads and writes these through plain properties. For example, the grid's
''' _SetIsActivePredefined casts the dock's active window to this type and sets R_IsActive while a
''' row is being edited. The constructor hides the document strip buttons.
''' </summary>
Public Class R_DocumentWindow
    Inherits Telerik.WinControls.UI.Docking.DocumentWindow

#Region "Variable"
    Private _IsActive As Boolean = False
    Private _IsPredifined As Boolean = False
    Private _Form As R_FormBase = Nothing
    Private _PredefinedDock As R_PredefinedDock = Nothing
    Private _lEnableDock As Boolean = True
    Private _ProgramId As String
    Private _DocumentIndex As Integer
#End Region

    Public Property R_PredefinedDockComponent As R_PredefinedDock
        Get
            Return _PredefinedDock
        End Get
        Set(value As R_PredefinedDock)
            _PredefinedDock = value
        End Set
    End Property

    Public Property R_Form() As R_FormBase
        Get
            Return _Form
        End Get
        Set(ByVal value As R_FormBase)
            _Form = value
        End Set
    End Property

    Public Property R_IsPredefined() As Boolean
        Get
            Return _IsPredifined
        End Get
        Set(ByVal value As Boolean)
            _IsPredifined = value
        End Set
    End Property

    Public Property R_IsActive() As Boolean
        Get
            Return _IsActive
        End Get
        Set(ByVal value As Boolean)
            _IsActive = value
        End Set
    End Property

    Public Property R_EnableDock() As Boolean
        Get
            Return _lEnableDock
        End Get
        Set(ByVal value As Boolean)
            _lEnableDock = value
        End Set
    End Property

    Public Property R_ProgramId() As String
        Get
            Return _ProgramId
        End Get
        Set(ByVal value As String)
            _ProgramId = value
        End Set
    End Property

    Public Property R_DocumentIndex() As Integer
        Get
            Return _DocumentIndex
        End Get
        Set(ByVal value As Integer)
            _DocumentIndex = value
        End Set
    End Property

    Public Sub New()
        Me.DocumentButtons = Telerik.WinControls.UI.Docking.DocumentStripButtons.None
        ' With CloseAndDispose, closing disposes the window instead of hiding it, so a closed
        ' window cannot be shown again.
        Me.CloseAction = Telerik.WinControls.UI.Docking.DockWindowCloseAction.CloseAndDispose
    End Sub
End Class
