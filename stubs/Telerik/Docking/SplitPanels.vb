' Stand-in for Telerik UI for WinForms (not the real product): split panels and split
' containers, written from their callers in src/. A split container lays its panels out side by
' side or one above the other.
Imports Telerik.WinControls
Imports Telerik.WinControls.UI.Docking

Namespace Global.Telerik.WinControls.UI

    Public Enum TabStripAlignment
        [Default]
        Bottom
        Right
    End Enum

    ''' <summary>How a split panel is sized inside its container.</summary>
    Public Class SplitPanelSizeInfo
        Public Property AbsoluteSize As Size = New Size(200, 200)
        Public Property SplitterCorrection As Size
        Public Property SizeMode As SplitPanelSizeMode = SplitPanelSizeMode.Auto
    End Class

    ''' <summary>A panel of a split container.</summary>
    Public Class SplitPanel
        Inherits RadControl

        Public ReadOnly Property SizeInfo As New SplitPanelSizeInfo()
        Public Property IsCleanUpTarget As Boolean
    End Class

    ''' <summary>Lays its split panels out along Orientation (Horizontal: one above the other).</summary>
    Public Class RadSplitContainer
        Inherits SplitPanel

        Public Property Orientation As Orientation = Orientation.Vertical
        Friend Property SplitterWidth As Integer = 4

        Friend ReadOnly Property SplitPanels As List(Of SplitPanel)
            Get
                Return Controls.OfType(Of SplitPanel)().ToList()
            End Get
        End Property

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            PerformLayout()
        End Sub

        Protected Overrides Sub OnControlRemoved(e As ControlEventArgs)
            MyBase.OnControlRemoved(e)
            PerformLayout()
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            Dim laPanels As List(Of SplitPanel) = SplitPanels.Where(Function(x) x.Visible OrElse Not IsHandleCreated).ToList()
            If laPanels.Count = 0 Then Return
            Dim loArea As Rectangle = DisplayRectangle
            Dim llHorizontal As Boolean = (Orientation = Orientation.Horizontal)
            Dim lnTotal As Integer = If(llHorizontal, loArea.Height, loArea.Width) - SplitterWidth * (laPanels.Count - 1)

            ' Fill panels share what the others leave; without one, the last panel fills.
            Dim laFill As List(Of SplitPanel) = laPanels.Where(Function(x) x.SizeInfo.SizeMode = SplitPanelSizeMode.Fill).ToList()
            If laFill.Count = 0 Then laFill.Add(laPanels.Last())
            Dim lnFixed As Integer = 0
            For Each loPanel As SplitPanel In laPanels
                If Not laFill.Contains(loPanel) Then lnFixed += If(llHorizontal, loPanel.SizeInfo.AbsoluteSize.Height, loPanel.SizeInfo.AbsoluteSize.Width)
            Next
            Dim lnFillSize As Integer = Math.Max(0, (lnTotal - lnFixed) \ laFill.Count)

            Dim lnPos As Integer = If(llHorizontal, loArea.Top, loArea.Left)
            For Each loPanel As SplitPanel In laPanels
                Dim lnSize As Integer = If(laFill.Contains(loPanel), lnFillSize, If(llHorizontal, loPanel.SizeInfo.AbsoluteSize.Height, loPanel.SizeInfo.AbsoluteSize.Width))
                lnSize = Math.Max(0, lnSize)
                If llHorizontal Then
                    loPanel.Bounds = New Rectangle(loArea.Left, lnPos, loArea.Width, lnSize)
                Else
                    loPanel.Bounds = New Rectangle(lnPos, loArea.Top, lnSize, loArea.Height)
                End If
                lnPos += lnSize + SplitterWidth
            Next
        End Sub
    End Class

End Namespace

Namespace Global.Telerik.WinControls.UI.Docking

    Public Enum SplitPanelSizeMode
        Auto
        Fill
    End Enum

End Namespace
