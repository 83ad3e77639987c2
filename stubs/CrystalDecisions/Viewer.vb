' Stand-in for Crystal Reports (not the real product): the CrystalDecisions.Windows.Forms report viewer.
Imports CrystalDecisions.CrystalReports.Engine

Namespace Global.CrystalDecisions.Windows.Forms

    ''' <summary>
    ''' Shows the report's data as read-only text; the button and refresh settings are only kept.
    ''' </summary>
    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly _oText As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}
        Private _oReportSource As Object

        Public Sub New()
            Controls.Add(_oText)
        End Sub

        Public Property ActiveViewIndex As Integer
        Public Property ShowExportButton As Boolean
        Public Property ShowPrintButton As Boolean
        Public Property ShowGroupTreeButton As Boolean
        Public Property ShowRefreshButton As Boolean
        Public Property ShowCopyButton As Boolean
        Public Property ShowParameterPanelButton As Boolean
        Public Property EnableDrillDown As Boolean
        Public Property EnableRefresh As Boolean
        Public Property ReuseParameterValuesOnRefresh As Boolean

        Public Property ReportSource As Object
            Get
                Return _oReportSource
            End Get
            Set(ByVal value As Object)
                _oReportSource = value
                If TypeOf value Is ReportDocument Then
                    _oText.Lines = CType(value, ReportDocument).GetLines().ToArray()
                Else
                    _oText.Text = ""
                End If
            End Set
        End Property
    End Class

End Namespace
