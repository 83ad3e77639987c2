''' <summary>
''' Lets the user choose the mail merge output; R_MailMergeButton takes R_OutputOption over its
''' own R_MailMergeOutput.
''' </summary>
Public Class R_MailMergeOutputOption
    Implements ComponentModel.ISupportInitialize

    ''' <summary>
    ''' View matches the Screen radio, which EndInit turns on when nothing else was set.
    ''' </summary>
    Private _OutputOption As R_eMailMergeOutputOption = R_eMailMergeOutputOption.View

    <System.ComponentModel.DefaultValue(1)> _
    <System.ComponentModel.Category("Sollania Mail Merge")> _
    <System.ComponentModel.Description("Mail Merge Output Option")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Bindable(False)> _
    Public Property R_OutputOption As R_eMailMergeOutputOption
        Get
            Return _OutputOption
        End Get
        Set(ByVal value As R_eMailMergeOutputOption)
            _OutputOption = value
        End Set
    End Property

    ''' <summary>
    ''' Only the switch to On is handled, because the radio being turned Off also raises this event.
    ''' </summary>
    Private Sub rrrbGenerate_ToggleStateChanged(ByVal sender As System.Object, ByVal args As Telerik.WinControls.UI.StateChangedEventArgs) Handles rrrbGenerate.ToggleStateChanged
        If rrrbGenerate.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On Then
            _OutputOption = R_eMailMergeOutputOption.Generate
        End If
    End Sub

    Private Sub rrrbView_ToggleStateChanged(ByVal sender As System.Object, ByVal args As Telerik.WinControls.UI.StateChangedEventArgs) Handles rrrbView.ToggleStateChanged
        If rrrbView.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On Then
            _OutputOption = R_eMailMergeOutputOption.View
        End If
    End Sub

    Private Sub rrrbPrint_ToggleStateChanged(ByVal sender As System.Object, ByVal args As Telerik.WinControls.UI.StateChangedEventArgs) Handles rrrbPrint.ToggleStateChanged
        If rrrbPrint.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On Then
            _OutputOption = R_eMailMergeOutputOption.Print
        End If
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    ''' <summary>
    ''' Runs after the designer has assigned R_OutputOption, so the radio buttons show it.
    ''' </summary>
    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        Select Case _OutputOption
            Case R_eMailMergeOutputOption.Generate
                Me.rrrbGenerate.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On
            Case R_eMailMergeOutputOption.View
                Me.rrrbView.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On
            Case R_eMailMergeOutputOption.Print
                Me.rrrbPrint.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On
        End Select
    End Sub
End Class
