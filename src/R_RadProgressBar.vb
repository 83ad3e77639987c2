' A progress bar with designer-style constructors that reports RadProgressBar's name as its theme
' class and turns off default disabled painting once it is initialized.
Imports Telerik.WinControls.UI

<System.Drawing.ToolboxBitmap(GetType(Telerik.WinControls.UI.RadProgressBar))> _
Public Class R_RadProgressBar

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

    ''' <summary>
    ''' Returns RadProgressBar's type name for theme lookup; the setter discards assignments.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(Telerik.WinControls.UI.RadProgressBar).FullName
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Private Sub R_RadProgressBar_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' This runs whenever the control raises Initialized, in the designer as well, unlike
        ' R_RadPanel, which skips design mode.
        Me.RootElement.UseDefaultDisabledPaint = False
    End Sub
End Class
