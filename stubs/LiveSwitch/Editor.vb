' Stand-in for LiveSwitch.TextControl (not the real library): an HTML editor that is a plain text box.
Imports System.Text.RegularExpressions

Namespace Global.LiveSwitch.TextControl

    ''' <summary>
    ''' The HTML body is typed into the box. Images are the local files named by img tags.
    ''' </summary>
    Public Class Editor
        Inherits TextBox

        Public Sub New()
            Multiline = True
            AcceptsReturn = True
            AcceptsTab = True
            ScrollBars = ScrollBars.Both
        End Sub

        ''' <summary>
        ''' The HTML with each local img source replaced by "cid:" and its FileId, and those images.
        ''' </summary>
        Public Function toDTOHtml() As DTOHtml
            Dim loResult As New DTOHtml
            loResult.HtmlText = Regex.Replace(Text, "(<img\b[^>]*?\bsrc\s*=\s*[""'])([^""']+)([""'])",
                Function(m As Match)
                    Dim lcSource As String = m.Groups(2).Value
                    If Regex.IsMatch(lcSource, "^(cid|data|https?|ftp):", RegexOptions.IgnoreCase) Then Return m.Value
                    Dim loImage As New DTOImage With {.FileSrc = lcSource, .FileId = "img" & loResult.Images.Count.ToString("00")}
                    loResult.Images.Add(loImage)
                    Return m.Groups(1).Value & "cid:" & loImage.FileId & m.Groups(3).Value
                End Function, RegexOptions.IgnoreCase)
            Return loResult
        End Function
    End Class

    Public Class DTOHtml
        Public Property HtmlText As String
        Public ReadOnly Property Images As New List(Of DTOImage)
    End Class

    Public Class DTOImage
        Public Property FileSrc As String
        Public Property FileId As String
    End Class

End Namespace
