' Stand-in for Telerik UI for WinForms (not the real product): the rich-text document model
' (Telerik.WinForms.Documents.Model) with mail merge, written from its callers in src/.
' A document holds sections of paragraphs of text spans and merge fields.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace Global.Telerik.WinForms.Documents.Model

    Public MustInherit Class Inline
        Friend MustOverride Function Copy() As Inline
        ''' <summary>The text the inline shows.</summary>
        Friend MustOverride ReadOnly Property InlineText As String
    End Class

    Public Class Span
        Inherits Inline

        Public Sub New()
        End Sub

        Friend Sub New(ByVal pcText As String)
            Text = pcText
        End Sub

        Public Property Text As String = ""

        Friend Overrides ReadOnly Property InlineText As String
            Get
                Return Text
            End Get
        End Property

        Friend Overrides Function Copy() As Inline
            Return New Span(Text)
        End Function
    End Class

    ''' <summary>A merge field: mail merge puts the record's PropertyPath value in its place.</summary>
    Friend Class MergeField
        Inherits Inline

        Public Sub New()
        End Sub

        Public Sub New(ByVal pcPropertyPath As String)
            PropertyPath = pcPropertyPath
        End Sub

        Public Property PropertyPath As String = ""

        ''' <summary>The field as it shows before a merge: «PropertyPath».</summary>
        Friend Overrides ReadOnly Property InlineText As String
            Get
                Return "«" & PropertyPath & "»"
            End Get
        End Property

        Friend Overrides Function Copy() As Inline
            Return New MergeField(PropertyPath)
        End Function
    End Class

    Public MustInherit Class Block
        Friend MustOverride Function Copy() As Block
    End Class

    Public Class Paragraph
        Inherits Block

        Public ReadOnly Property Inlines As New List(Of Inline)

        Friend ReadOnly Property Text As String
            Get
                Return String.Concat(Inlines.Select(Function(i) i.InlineText))
            End Get
        End Property

        Friend Overrides Function Copy() As Block
            Dim loCopy As New Paragraph
            loCopy.Inlines.AddRange(Inlines.Select(Function(i) i.Copy()))
            Return loCopy
        End Function

        ''' <summary>A paragraph from text; «Name» becomes a merge field.</summary>
        Friend Shared Function FromText(ByVal pcText As String) As Paragraph
            Dim loParagraph As New Paragraph
            Dim lnStart As Integer = 0
            For Each loMatch As Match In Regex.Matches(If(pcText, ""), "«([^«»]+)»")
                If loMatch.Index > lnStart Then loParagraph.Inlines.Add(New Span(pcText.Substring(lnStart, loMatch.Index - lnStart)))
                loParagraph.Inlines.Add(New MergeField(loMatch.Groups(1).Value))
                lnStart = loMatch.Index + loMatch.Length
            Next
            If lnStart < If(pcText, "").Length Then loParagraph.Inlines.Add(New Span(pcText.Substring(lnStart)))
            Return loParagraph
        End Function
    End Class

    Public Class Section
        Public ReadOnly Property Blocks As New List(Of Block)

        Friend Function Copy() As Section
            Dim loCopy As New Section
            loCopy.Blocks.AddRange(Blocks.Select(Function(b) b.Copy()))
            Return loCopy
        End Function
    End Class

    ''' <summary>The records of a mail merge and the current one.</summary>
    Public Class MailMergeDataSource
        Private _oItemsSource As Object
        Private _nPosition As Integer

        Public Property ItemsSource As Object
            Get
                Return _oItemsSource
            End Get
            Set(value As Object)
                _oItemsSource = value
                _nPosition = 0
            End Set
        End Property

        Friend Function Items() As List(Of Object)
            Dim loResult As New List(Of Object)
            Dim loList = If(_oItemsSource Is Nothing, Nothing, TryCast(ListBindingHelper.GetList(_oItemsSource), IEnumerable))
            If loList IsNot Nothing Then
                For Each loItem As Object In loList
                    loResult.Add(loItem)
                Next
            End If
            Return loResult
        End Function

        Friend ReadOnly Property CurrentItem As Object
            Get
                Dim loItems = Items()
                If _nPosition < loItems.Count Then Return loItems(_nPosition)
                Return Nothing
            End Get
        End Property

        Public Function MoveToNext() As Boolean
            If _nPosition >= Items().Count - 1 Then Return False
            _nPosition += 1
            Return True
        End Function
    End Class

    ''' <summary>A document: sections of paragraphs. Mail merge fills its merge fields.</summary>
    Public Class RadDocument
        Public ReadOnly Property Sections As New List(Of Section)
        Public ReadOnly Property MailMergeDataSource As New MailMergeDataSource

        ''' <summary>All records merged into a new document: each record's sections in turn, or
        ''' with startEachRecordOnNewPage False, all records in one section.</summary>
        Public Function MailMerge(ByVal startEachRecordOnNewPage As Boolean) As RadDocument
            Dim loResult As New RadDocument
            For Each loItem In MailMergeDataSource.Items()
                Dim loMerged = Merge(loItem)
                If startEachRecordOnNewPage OrElse loResult.Sections.Count = 0 Then
                    loResult.Sections.AddRange(loMerged.Sections)
                Else
                    loResult.Sections(loResult.Sections.Count - 1).Blocks.AddRange(loMerged.Sections.SelectMany(Function(s) s.Blocks))
                End If
            Next
            Return loResult
        End Function

        ''' <summary>The current record of MailMergeDataSource merged into a new document.</summary>
        Public Function MailMergeCurrentRecord() As RadDocument
            Return Merge(MailMergeDataSource.CurrentItem)
        End Function

        Private Function Merge(ByVal poItem As Object) As RadDocument
            Dim loResult As New RadDocument
            For Each loSection In Sections
                Dim loCopy = loSection.Copy()
                For Each loParagraph In loCopy.Blocks.OfType(Of Paragraph)()
                    For i = 0 To loParagraph.Inlines.Count - 1
                        Dim loField = TryCast(loParagraph.Inlines(i), MergeField)
                        If loField IsNot Nothing AndAlso poItem IsNot Nothing Then
                            loParagraph.Inlines(i) = New Span(FieldValue(poItem, loField.PropertyPath))
                        End If
                    Next
                Next
                loResult.Sections.Add(loCopy)
            Next
            Return loResult
        End Function

        Private Shared Function FieldValue(ByVal poItem As Object, ByVal pcName As String) As String
            Dim loProperty As PropertyDescriptor = TypeDescriptor.GetProperties(poItem).Find(pcName, True)
            If loProperty Is Nothing Then Return ""
            Return Convert.ToString(loProperty.GetValue(poItem))
        End Function

        ''' <summary>The paragraphs of all sections, in order.</summary>
        Friend Function Paragraphs() As List(Of Paragraph)
            Return Sections.SelectMany(Function(s) s.Blocks.OfType(Of Paragraph)()).ToList()
        End Function

        ''' <summary>The text: one line per paragraph.</summary>
        Friend Function GetText() As String
            Return String.Join(vbCrLf, Paragraphs().Select(Function(p) p.Text))
        End Function

        ''' <summary>A one-section document with a paragraph per line of the text.</summary>
        Friend Shared Function FromText(ByVal pcText As String) As RadDocument
            Dim loDocument As New RadDocument
            Dim loSection As New Section
            For Each lcLine In If(pcText, "").Replace(vbCrLf, vbLf).Split(ChrW(10))
                loSection.Blocks.Add(Paragraph.FromText(lcLine))
            Next
            loDocument.Sections.Add(loSection)
            Return loDocument
        End Function
    End Class

End Namespace
