' Stand-in for Telerik UI for WinForms (not the real product): RadRichTextEditor, written from
' its callers in src/. A multi-line text box shows the document (a line per paragraph, merge
' fields as «Name»); typing in it makes the document anew from the text.
Imports System.Drawing.Printing
Imports Telerik.WinForms.Documents.Model

Namespace Global.Telerik.WinControls.UI

    Public Class RadRichTextEditor
        Inherits Telerik.WinControls.RadControl

        Private ReadOnly _oBox As New TextBox
        Private _oDocument As New RadDocument
        Private _lSetting As Boolean

        Public Sub New()
            With _oBox
                .Multiline = True
                .AcceptsReturn = True
                .AcceptsTab = True
                .ScrollBars = ScrollBars.Vertical
            End With
            HostControl(_oBox)
            AddHandler _oBox.TextChanged, AddressOf Box_TextChanged
        End Sub

        Public Property Document As RadDocument
            Get
                Return _oDocument
            End Get
            Set(value As RadDocument)
                _oDocument = If(value, New RadDocument)
                _lSetting = True
                Try
                    _oBox.Text = _oDocument.GetText()
                Finally
                    _lSetting = False
                End Try
            End Set
        End Property

        Private Sub Box_TextChanged(sender As Object, e As EventArgs)
            If Not _lSetting Then _oDocument = RadDocument.FromText(_oBox.Text)
        End Sub

        ''' <summary>Prints the document's text on the default printer (no dialog in this stand-in).</summary>
        Public Sub Print(ByVal showPrintDialog As Boolean)
            Dim loLines As New Queue(Of String)(_oDocument.GetText().Replace(vbCrLf, vbLf).Split(ChrW(10)))
            Using loPrint As New PrintDocument
                AddHandler loPrint.PrintPage,
                    Sub(sender As Object, e As PrintPageEventArgs)
                        Dim lnY As Single = e.MarginBounds.Top
                        Do While loLines.Count > 0 AndAlso lnY + Font.Height <= e.MarginBounds.Bottom
                            e.Graphics.DrawString(loLines.Dequeue(), Font, Brushes.Black, e.MarginBounds.Left, lnY)
                            lnY += Font.Height
                        Loop
                        e.HasMorePages = loLines.Count > 0
                    End Sub
                loPrint.Print()
            End Using
        End Sub
    End Class

End Namespace
