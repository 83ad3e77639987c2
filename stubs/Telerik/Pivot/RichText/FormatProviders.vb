' Stand-in for Telerik UI for WinForms (not the real product): the rich-text format providers
' (HTML, XAML, DOCX) and their manager, written from their callers in src/. Each writes and
' reads the document's paragraphs, text and merge fields.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Telerik.WinForms.Documents.Model

Namespace Global.Telerik.WinForms.Documents.FormatProviders

    ''' <summary>Base of the providers: stream and byte-array forms of Import and Export.</summary>
    Public MustInherit Class DocumentFormatProviderBase
        Public MustOverride Function Import(ByVal input As Stream) As RadDocument
        Public MustOverride Sub Export(ByVal document As RadDocument, ByVal output As Stream)

        Public Function Import(ByVal input As Byte()) As RadDocument
            Return Import(New MemoryStream(input))
        End Function

        Public Function Export(ByVal document As RadDocument) As Byte()
            Dim loStream As New MemoryStream
            Export(document, loStream)
            Return loStream.ToArray()
        End Function

        Friend Shared ReadOnly Utf8 As New UTF8Encoding(False)

        Friend Shared Function ReadAll(ByVal input As Stream) As Byte()
            Dim loBuffer As New MemoryStream
            input.CopyTo(loBuffer)
            Return loBuffer.ToArray()
        End Function
    End Class

    ''' <summary>Finds the provider for a file extension ("html", "xaml", "docx").</summary>
    Public Class DocumentFormatProvidersManager
        Public Shared Function GetProviderByExtension(ByVal extension As String) As DocumentFormatProviderBase
            Select Case If(extension, "").TrimStart("."c).ToLowerInvariant()
                Case "html", "htm"
                    Return New Html.HtmlFormatProvider
                Case "xaml"
                    Return New Xaml.XamlFormatProvider
                Case "docx"
                    Return New OpenXml.Docx.DocxFormatProvider
            End Select
            Return Nothing
        End Function
    End Class

End Namespace

Namespace Global.Telerik.WinForms.Documents.FormatProviders.Html

    Public Enum StylesExportMode
        Classes
        Inline
    End Enum

    Public Enum DocumentExportLevel
        Document
        Fragment
    End Enum

    ''' <summary>How HTML is written; only DocumentExportLevel changes the output here.</summary>
    Public Class HtmlExportSettings
        Public Property StylesExportMode As StylesExportMode = StylesExportMode.Classes
        Public Property DocumentExportLevel As DocumentExportLevel = DocumentExportLevel.Document
        Public Property ExportFontStylesAsTags As Boolean
    End Class

    ''' <summary>
    ''' HTML: a &lt;p&gt; per paragraph (merge fields as «Name»), inside html/body unless the
    ''' export level is Fragment. Import takes the text of each &lt;p&gt; (or of &lt;br&gt; lines).
    ''' </summary>
    Public Class HtmlFormatProvider
        Inherits DocumentFormatProviderBase

        Public Property ExportSettings As New HtmlExportSettings

        Public Overrides Sub Export(ByVal document As RadDocument, ByVal output As Stream)
            Dim loHtml As New StringBuilder
            Dim llFragment = ExportSettings IsNot Nothing AndAlso ExportSettings.DocumentExportLevel = DocumentExportLevel.Fragment
            If Not llFragment Then loHtml.Append("<!DOCTYPE html><html><head><meta charset=""utf-8"" /><title></title></head><body>")
            For Each loParagraph In document.Paragraphs()
                loHtml.Append("<p>").Append(WebUtility.HtmlEncode(loParagraph.Text)).Append("</p>")
            Next
            If Not llFragment Then loHtml.Append("</body></html>")
            Dim loBytes = Utf8.GetBytes(loHtml.ToString())
            output.Write(loBytes, 0, loBytes.Length)
        End Sub

        Public Overrides Function Import(ByVal input As Stream) As RadDocument
            Dim lcHtml = Utf8.GetString(ReadAll(input))
            Dim loBody = Regex.Match(lcHtml, "<body[^>]*>(.*)</body>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If loBody.Success Then lcHtml = loBody.Groups(1).Value
            Dim loParts As New List(Of String)
            For Each loMatch As Match In Regex.Matches(lcHtml, "<p[^>]*>(.*?)</p>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                loParts.Add(loMatch.Groups(1).Value)
            Next
            If loParts.Count = 0 Then loParts.AddRange(Regex.Split(lcHtml, "<br\s*/?>", RegexOptions.IgnoreCase))

            Dim loDocument As New RadDocument
            Dim loSection As New Section
            For Each lcPart In loParts
                Dim lcText = WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(lcPart, "\s*[\r\n]+\s*", " "), "<[^>]*>", ""))
                loSection.Blocks.Add(Paragraph.FromText(lcText))
            Next
            loDocument.Sections.Add(loSection)
            Return loDocument
        End Function
    End Class

End Namespace

Namespace Global.Telerik.WinForms.Documents.FormatProviders.Xaml

    ''' <summary>
    ''' XAML: RadDocument / Section / Paragraph / Span Text="..." and MergeField PropertyPath="...".
    ''' Import matches the element names whatever their XML namespace.
    ''' </summary>
    Public Class XamlFormatProvider
        Inherits DocumentFormatProviderBase

        Private Const C_Namespace As String = "clr-namespace:Telerik.WinForms.Documents.Model;assembly=Telerik.WinControls"

        Public Overrides Sub Export(ByVal document As RadDocument, ByVal output As Stream)
            Dim t As XNamespace = C_Namespace
            Dim loRoot As New XElement(t + "RadDocument", New XAttribute(XNamespace.Xmlns + "t", C_Namespace))
            For Each loSection In document.Sections
                Dim loSectionElement As New XElement(t + "Section")
                For Each loParagraph In loSection.Blocks.OfType(Of Paragraph)()
                    Dim loParagraphElement As New XElement(t + "Paragraph")
                    For Each loInline In loParagraph.Inlines
                        If TypeOf loInline Is MergeField Then
                            loParagraphElement.Add(New XElement(t + "MergeField", New XAttribute("PropertyPath", DirectCast(loInline, MergeField).PropertyPath)))
                        Else
                            loParagraphElement.Add(New XElement(t + "Span", New XAttribute("Text", loInline.InlineText)))
                        End If
                    Next
                    loSectionElement.Add(loParagraphElement)
                Next
                loRoot.Add(loSectionElement)
            Next
            Using loWriter As New StreamWriter(output, Utf8, 1024, True)
                Call New XDocument(loRoot).Save(loWriter)
            End Using
        End Sub

        Public Overrides Function Import(ByVal input As Stream) As RadDocument
            Dim loRoot = XDocument.Load(New MemoryStream(ReadAll(input))).Root
            Dim loDocument As New RadDocument
            Dim loSections = loRoot.Descendants().Where(Function(e) e.Name.LocalName = "Section").ToList()
            If loSections.Count = 0 Then loSections.Add(loRoot)
            For Each loSectionElement In loSections
                Dim loSection As New Section
                For Each loParagraphElement In loSectionElement.Descendants().Where(Function(e) e.Name.LocalName = "Paragraph")
                    Dim loParagraph As New Paragraph
                    For Each loInline In loParagraphElement.Elements()
                        Select Case loInline.Name.LocalName
                            Case "Span"
                                loParagraph.Inlines.Add(New Span(If(loInline.Attribute("Text")?.Value, loInline.Value)))
                            Case "MergeField"
                                loParagraph.Inlines.Add(New MergeField(If(loInline.Attribute("PropertyPath")?.Value, loInline.Value)))
                        End Select
                    Next
                    loSection.Blocks.Add(loParagraph)
                Next
                loDocument.Sections.Add(loSection)
            Next
            Return loDocument
        End Function
    End Class

End Namespace

Namespace Global.Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx

    ''' <summary>
    ''' DOCX: a minimal Word package (zip) with word/document.xml: a w:p per paragraph, a page
    ''' break between sections, merge fields as MERGEFIELD simple fields.
    ''' </summary>
    Public Class DocxFormatProvider
        Inherits DocumentFormatProviderBase

        Private Const C_W As String = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"

        Public Overrides Sub Export(ByVal document As RadDocument, ByVal output As Stream)
            Dim w As XNamespace = C_W
            Dim loBody As New XElement(w + "body")
            For lnSection = 0 To document.Sections.Count - 1
                If lnSection > 0 Then
                    loBody.Add(New XElement(w + "p", New XElement(w + "r", New XElement(w + "br", New XAttribute(w + "type", "page")))))
                End If
                For Each loParagraph In document.Sections(lnSection).Blocks.OfType(Of Paragraph)()
                    Dim loP As New XElement(w + "p")
                    For Each loInline In loParagraph.Inlines
                        Dim loRun = New XElement(w + "r", New XElement(w + "t", New XAttribute(XNamespace.Xml + "space", "preserve"), loInline.InlineText))
                        If TypeOf loInline Is MergeField Then
                            loP.Add(New XElement(w + "fldSimple", New XAttribute(w + "instr", " MERGEFIELD " & DirectCast(loInline, MergeField).PropertyPath & " "), loRun))
                        Else
                            loP.Add(loRun)
                        End If
                    Next
                    loBody.Add(loP)
                Next
            Next
            loBody.Add(New XElement(w + "sectPr"))
            Dim loDocumentXml As New XDocument(New XDeclaration("1.0", "utf-8", "yes"),
                                               New XElement(w + "document", New XAttribute(XNamespace.Xmlns + "w", C_W), loBody))

            Dim loEntries As New List(Of KeyValuePair(Of String, Byte()))
            loEntries.Add(New KeyValuePair(Of String, Byte())("[Content_Types].xml", Utf8.GetBytes(
                "<?xml version=""1.0"" encoding=""utf-8"" standalone=""yes""?>" &
                "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types"">" &
                "<Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/>" &
                "<Default Extension=""xml"" ContentType=""application/xml""/>" &
                "<Override PartName=""/word/document.xml"" ContentType=""application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml""/>" &
                "</Types>")))
            loEntries.Add(New KeyValuePair(Of String, Byte())("_rels/.rels", Utf8.GetBytes(
                "<?xml version=""1.0"" encoding=""utf-8"" standalone=""yes""?>" &
                "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" &
                "<Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""word/document.xml""/>" &
                "</Relationships>")))
            Dim loXml As New MemoryStream
            Using loWriter As New StreamWriter(loXml, Utf8)
                loDocumentXml.Save(loWriter)
            End Using
            loEntries.Add(New KeyValuePair(Of String, Byte())("word/document.xml", loXml.ToArray()))
            SimpleZip.Write(output, loEntries)
        End Sub

        Public Overrides Function Import(ByVal input As Stream) As RadDocument
            Dim loParts = SimpleZip.Read(ReadAll(input))
            Dim w As XNamespace = C_W
            Dim loXml = XDocument.Load(New MemoryStream(loParts("word/document.xml")))
            Dim loDocument As New RadDocument
            Dim loSection As New Section
            loDocument.Sections.Add(loSection)
            For Each loP In loXml.Root.Element(w + "body").Elements(w + "p")
                If loP.Descendants(w + "br").Any(Function(b) CStr(b.Attribute(w + "type")) = "page") AndAlso
                   Not loP.Descendants(w + "t").Any() Then
                    loSection = New Section
                    loDocument.Sections.Add(loSection)
                    Continue For
                End If
                Dim loParagraph As New Paragraph
                For Each loChild In loP.Elements()
                    If loChild.Name = w + "r" Then
                        loParagraph.Inlines.Add(New Span(String.Concat(loChild.Elements(w + "t").Select(Function(t) t.Value))))
                    ElseIf loChild.Name = w + "fldSimple" Then
                        Dim loField = Regex.Match(CStr(loChild.Attribute(w + "instr")), "MERGEFIELD\s+(\S+)")
                        If loField.Success Then
                            loParagraph.Inlines.Add(New MergeField(loField.Groups(1).Value))
                        Else
                            loParagraph.Inlines.Add(New Span(String.Concat(loChild.Descendants(w + "t").Select(Function(t) t.Value))))
                        End If
                    End If
                Next
                loSection.Blocks.Add(loParagraph)
            Next
            Return loDocument
        End Function
    End Class

End Namespace
