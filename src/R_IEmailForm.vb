' Declares what an email form exposes: its dialog result, the email engine result, address and
' subject values, and flags that enable those fields.
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
#Region "<Interface>"

#End Region
#Region "<Interface>"
''' <summary>
''' Form yang digunakan untuk penggunaan email
''' </summary>
Public Interface R_IEmailForm
    Property R_DialogResult As System.Windows.Forms.DialogResult
    Property R_EmailEngineResult As R_Common.R_EmailEngineFrontPar
    Property R_Reply_To As String
    Property R_To As String
    Property R_Subject As String
    Property R_Enable_ReplyTo As Boolean
    Property R_Enable_To As Boolean
    ''' <summary>
    ''' R_Additional_To is a Boolean flag, unlike the string R_To.
    ''' </summary>
    Property R_Additional_To As Boolean
    Property R_Enable_Subject As Boolean
End Interface
#End Region
