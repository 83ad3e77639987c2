' Shows a Crystal Reports ReportDocument in the form's viewer and releases it when the form
' closes. The caller sets the export, print and drill-down flags through the three setter subs,
' and only then raises the master init event. The init handler copies those flags and some fixed
' settings onto the viewer, then keeps the document in _gloParam. The closing handler reads
' _gloParam to close and dispose the document, so the form owns the report's lifetime once init
' has run.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Windows.Forms

Public Class R_CrystalForm

#Region "Global Variable"
    ''' <summary>
    ''' The viewer flags default to off and are read only in the init handler, so changing them
    ''' after init has no effect.
    ''' </summary>
    Dim _glShowExportButton As Boolean = False
    Dim _glShowPrintButton As Boolean = False
    Dim _glEnableDrillDown As Boolean = False
    Dim _gloParam As Object

#End Region

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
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

#Region "Master Event Subscriber"
    Private Sub R_CrystalForm_R_FormClosing(ByRef e As Object) Handles Me.R_FormClosing
        ' If init got Nothing or something other than a ReportDocument, _gloParam stays Nothing
        ' and this skips, leaving the caller's object untouched.
        If TypeOf _gloParam Is ReportDocument Then
            CType(_gloParam, ReportDocument).Close()
            CType(_gloParam, ReportDocument).Dispose()
        End If


    End Sub

    Private Sub R_CrystalForm_R_Init_From_Master(ByVal poParameter As Object) Handles Me.R_Init_From_Master
        ' Any other input leaves the viewer empty and _gloParam unset, so the closing handler will
        ' dispose nothing.
        If poParameter Is Nothing OrElse Not TypeOf (poParameter) Is ReportDocument Then
            Exit Sub
        End If

        With CrystalReportViewer1
            .ShowExportButton = _glShowExportButton
            .ShowPrintButton = _glShowPrintButton
            .ShowGroupTreeButton = True
            .ShowRefreshButton = False
            .ShowCopyButton = False
            .ShowParameterPanelButton = False
            .EnableDrillDown = _glEnableDrillDown
            .ReuseParameterValuesOnRefresh = True
            .ReportSource = poParameter
            .EnableRefresh = False
            _gloParam = poParameter
            .Update()
        End With


    End Sub

#End Region

#Region "Public Function/Sub for Properties Crystal Report Viewer"
    ''' <summary>
    ''' Must be called before R_Init_From_Master, since the setters only store the value.
    ''' </summary>
    Public Sub sShowExportButton(ByVal plShowExportButton As Boolean)
        _glShowExportButton = plShowExportButton
    End Sub

    Public Sub sShowPrintButton(ByVal plShowPrintButton As Boolean)
        _glShowPrintButton = plShowPrintButton
    End Sub

    Public Sub sEnableDrillDown(ByVal plEnableDrillDown As Boolean)
        _glEnableDrillDown = plEnableDrillDown
    End Sub

#End Region



End Class
