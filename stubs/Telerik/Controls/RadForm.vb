' Stand-in for Telerik UI for WinForms (not the real product): RadForm, a plain Form that
' implements ISupportInitialize, written from its callers in src/.
Imports System.ComponentModel
Imports Telerik.WinControls

Namespace Global.Telerik.WinControls.UI

    Public Class RadFormControlBase
        Inherits Form
        Implements ISupportInitialize

        Private _oElementTree As ComponentThemableElementTree
        Private _nInitCount As Integer

        ''' <summary>Raised at EndInit (the outermost one when calls nest).</summary>
        Public Event Initialized As EventHandler

        Friend ReadOnly Property ElementTree As ComponentThemableElementTree
            Get
                If _oElementTree Is Nothing Then _oElementTree = New ComponentThemableElementTree(Me)
                Return _oElementTree
            End Get
        End Property

        Public ReadOnly Property RootElement As RootRadElement
            Get
                Return ElementTree.RootElement
            End Get
        End Property

        Public Property ThemeName As String

        Public Overridable Sub BeginInit() Implements ISupportInitialize.BeginInit
            _nInitCount += 1
        End Sub

        Public Overridable Sub EndInit() Implements ISupportInitialize.EndInit
            If _nInitCount > 0 Then _nInitCount -= 1
            If _nInitCount = 0 Then OnInitialized(EventArgs.Empty)
        End Sub

        Friend Overridable Sub OnInitialized(ByVal e As EventArgs)
            RaiseEvent Initialized(Me, e)
        End Sub
    End Class

    Public Class RadForm
        Inherits RadFormControlBase
    End Class

End Namespace
