''' <summary>
''' Preview of a mail merge: the template merged with all records. OK lets the caller write the
''' files to the export path, Cancel writes nothing.
''' </summary>
Public Class R_MailMergeForm

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The template bytes are XAML, as R_MailMergeClass reads them.
    ''' </summary>
    Public Sub fSetDataMailMerge(ByVal poData As Object, ByVal poTemplate As Byte(), ByVal pcExportFilePath As String)
        Dim loRichEditor As New R_RadRichTextEditor
        Dim loXamlImporter As New Telerik.WinForms.Documents.FormatProviders.Xaml.XamlFormatProvider

        loRichEditor.Document = loXamlImporter.Import(poTemplate)
        loRichEditor.Document.MailMergeDataSource.ItemsSource = poData
        rrtePreview.Document = loRichEditor.Document.MailMerge(True)
        rlblExportFilePath.Text = pcExportFilePath
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

End Class
