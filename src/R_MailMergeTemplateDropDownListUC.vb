Option Compare Text
''' <summary>
''' Drop-down of mail merge templates (name and XAML bytes); R_MailMergeButton merges the one
''' chosen.
''' </summary>
Public Class R_MailMergeTemplateDropDownListUC

    ''' <summary>
    ''' Binds the caller's templates (name and bytes); the first becomes current.
    ''' </summary>
    Public Sub R_LoadMailMergeTemplate(ByVal poTemplates As Dictionary(Of String, Byte()))
        BSMailMergeTemplate.DataSource = poTemplates.ToList()
    End Sub

    ''' <summary>
    ''' The bytes of the chosen template, or Nothing when the list is empty.
    ''' </summary>
    Public Function R_GetByteFromCurrentData() As Byte()
        If BSMailMergeTemplate.Current Is Nothing Then
            Return Nothing
        End If
        Return DirectCast(BSMailMergeTemplate.Current, KeyValuePair(Of String, Byte())).Value
    End Function

End Class
