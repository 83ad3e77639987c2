Option Compare Text

Imports R_Common

<Global.System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.ErrorProvider))> _
Public Class R_ErrorProvider
    Inherits System.Windows.Forms.ErrorProvider

    'Component overrides dispose to clean up the component list.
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

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected _Conductor As R_Conductor
    Private _oControl As New List(Of Control)
    Private _lHasError As Boolean

    <System.ComponentModel.Category("Sollania Conductor Source")> _
    Public Property R_ConductorSource As R_Conductor
        Get
            Return _Conductor
        End Get
        Set(ByVal value As R_Conductor)
            _Conductor = value
            If _Conductor IsNot Nothing Then
                _Conductor.CollectErrorProvider(Me)
            End If
        End Set
    End Property

    Public ReadOnly Property R_HasError As Boolean
        Get
            Return GetErrorList().Haserror
        End Get
    End Property

    Public Shadows Sub SetError(ByVal poControl As Control, ByVal pcError As String)
        MyBase.SetError(poControl, pcError)
        Dim loControl As Control

        If Not String.IsNullOrWhiteSpace(pcError) Then
            loControl = _oControl.Where(Function(x) x Is poControl).FirstOrDefault()
            If loControl Is Nothing Then
                _oControl.Add(poControl)
            End If
        Else
            _oControl.Remove(poControl)
        End If
    End Sub

    Public Function GetErrorList() As R_Exception
        Dim loException As New R_Exception

        For Each loControl As Control In _oControl
            If Not String.IsNullOrWhiteSpace(GetError(loControl)) Then
                loException.Add("", GetError(loControl))
            End If
        Next

        Return loException
    End Function

    Friend Sub _ClearControl()
        _oControl.Clear()
    End Sub

End Class
