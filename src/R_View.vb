' Button that opens a view form as a tab in the surrounding RadDock. On click, R_Before_Open_Form
' handlers supply the form and parameter, and R_Access_View_Form handlers may change the access
' code, which starts as "V". The form then gets that access and is either hosted in a new document
' window or dropped in favour of an existing tab with the same caption.
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking

<ToolboxBitmap(GetType(RadButton))>
<System.ComponentModel.LicenseProvider(GetType(R_LicenseProvider))>
Public Class R_View
    Inherits R_RadButton

    Private _RunAsModal As Boolean = True
    Private _cTitle As String
    Private _EnableOnInquiry As Boolean = True

    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Bindable(False)>
    <System.ComponentModel.Description("Set this to true if you want to open form as modal")>
    <System.ComponentModel.Category("Sollania View Button")>
    <System.ComponentModel.DefaultValue(True)>
    Public Property R_Run_As_Modal As Boolean
        Get
            Return _RunAsModal
        End Get
        Set(ByVal value As Boolean)
            _RunAsModal = value
        End Set
    End Property
    <System.ComponentModel.Category("Sollania Form Title")>
    <System.ComponentModel.Description("Set title form")>
    <System.ComponentModel.Browsable(True)>
    Public Property R_Title As String
        Get
            Return _cTitle
        End Get
        Set(value As String)
            _cTitle = value
        End Set
    End Property

    <System.ComponentModel.DefaultValue(True)>
    <System.ComponentModel.Browsable(True)>
    Public Overloads Property R_EnableOnInquiry As Boolean
        Get
            Return _EnableOnInquiry
        End Get
        Set(ByVal value As Boolean)
            _EnableOnInquiry = value
            ' Keeps the base button's setting in step with the value this class returns.
            MyBase.R_EnableOnInquiry = value
        End Set
    End Property


    Public Event R_Before_Open_Form(ByRef poTargetForm As R_FormBase, ByRef poParameter As Object)

    Public Event R_Access_View_Form(ByRef pcViewAccess As String)

    Private Sub R_View_Click(sender As Object, e As EventArgs) Handles Me.Click
        Dim loForm As R_FormBase = Nothing
        Dim loPar As Object = Nothing
        Dim lcRowState As String

        lcRowState = "V"

        ' Both events pass by reference; unless a handler assigns loForm, the click does nothing.
        RaiseEvent R_Before_Open_Form(loForm, loPar)
        RaiseEvent R_Access_View_Form(lcRowState)

        If loForm IsNot Nothing Then
            Dim loIntf As R_IFormAccess

            loIntf = DirectCast(loForm, R_IFormAccess)
            loIntf._SetAccess(lcRowState)
            loIntf = Nothing

            Dim lcFormCaption As String
            lcFormCaption = loForm.Text.ToString.Trim

            'declard to open form in tab
            Dim loDocumentWindow As R_DocumentWindow

            ' Expects the RadDock exactly four parents above this button's form; other nesting
            ' breaks this cast.
            Dim loRadDock = DirectCast(Me.FindForm.Parent.Parent.Parent.Parent, RadDock)
            Try
                ' Tabs are keyed by "DockWindow" plus the trimmed caption, so forms with the same
                ' caption share one tab; the new form is disposed unless it already lives there.
                loDocumentWindow = DirectCast(loRadDock.DockWindows("DockWindow" + lcFormCaption.Trim), R_DocumentWindow)
                If loForm.Parent IsNot loDocumentWindow Then
                    loForm.Dispose()
                End If
            Catch ex As KeyNotFoundException

                loDocumentWindow = New R_DocumentWindow()

                loDocumentWindow.Name = "DockWindow" & lcFormCaption.Trim
                loDocumentWindow.Text = lcFormCaption
                loDocumentWindow.R_Form = loForm
                loDocumentWindow.CloseAction = DockWindowCloseAction.Close
                loDocumentWindow.R_DocumentIndex = loRadDock.DockWindows.Count

                loForm.Owner = Me.FindForm

                DirectCast(loForm, Telerik.WinControls.UI.RadFormControlBase).FormBorderStyle = Windows.Forms.FormBorderStyle.None
                ' Top-level forms cannot be child controls, so the form is made non-top-level and
                ' borderless to fill the tab.
                loForm.TopLevel = False

                loForm.Dock = DockStyle.Fill
                loDocumentWindow.Controls.Add(loForm)

                ' R_Title changes only the tab text, not the name used for lookup.
                If Not (String.IsNullOrEmpty(_cTitle)) Then
                    loDocumentWindow.Text = _cTitle
                End If

                loForm.Show()
                loRadDock.AddDocument(loDocumentWindow)

                ' Runs after docking, passing the event's parameter and this button as caller.
                DirectCast(loForm, R_IFormBase)._InitFromMaster(loPar, R_eFormModel.View, Me, Nothing)

                DirectCast(loDocumentWindow, TabPanel).TabStrip.TabIndex = 0
            Finally
                If loDocumentWindow IsNot Nothing Then
                    ' Runs in both branches, bringing the existing or new tab to the front.
                    loRadDock.ActiveWindow = loDocumentWindow
                End If
            End Try
            loRadDock = Nothing
            Me.FindForm.Enabled = False
        End If
    End Sub
End Class
