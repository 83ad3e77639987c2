Public Class R_TransparentPanel
    Inherits Panel

    ' Controls whose repainting repaints this panel: the parent and what lies beneath.
    Private ReadOnly _oWatched As New HashSet(Of Control)

    Protected Overrides ReadOnly Property CreateParams() As CreateParams

        Get
            'In WS_EX_TRANSPARENT style parent panel is drawn on child controls in it.
            Const WS_EX_TRANSPARENT As Int32 = &H20
            Dim oCreateParams As CreateParams = MyBase.CreateParams


            oCreateParams.ExStyle = oCreateParams.ExStyle Or WS_EX_TRANSPARENT

            Return oCreateParams
        End Get

    End Property

    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
        ' Where WS_EX_TRANSPARENT is ignored (Mono), what lies beneath is drawn here: the parent
        ' (background and paint), then the siblings this panel covers, bottom one first.
        If Parent Is Nothing Then Return
        Watch(Parent, False)
        DrawBeneath(e.Graphics, Parent, New Point(-Left, -Top), False)
        For lnIndex As Integer = Parent.Controls.Count - 1 To Parent.Controls.GetChildIndex(Me) + 1 Step -1
            Dim loBelow As Control = Parent.Controls(lnIndex)
            If loBelow.Visible AndAlso loBelow.Bounds.IntersectsWith(Bounds) Then
                Watch(loBelow, True)
                DrawBeneath(e.Graphics, loBelow, New Point(loBelow.Left - Left, loBelow.Top - Top), True)
            End If
        Next
    End Sub

    ' Paints poControl at poAt of this panel, with its children when plChildren is set.
    Private Sub DrawBeneath(ByVal poGraphics As Graphics, ByVal poControl As Control, ByVal poAt As Point, ByVal plChildren As Boolean)
        Dim loState = poGraphics.Save()
        poGraphics.TranslateTransform(poAt.X, poAt.Y)
        poGraphics.IntersectClip(New Rectangle(Point.Empty, poControl.Size))
        Using loArgs As New PaintEventArgs(poGraphics, New Rectangle(Point.Empty, poControl.Size))
            InvokePaintBackground(poControl, loArgs)
            InvokePaint(poControl, loArgs)
        End Using
        If plChildren Then
            For lnIndex As Integer = poControl.Controls.Count - 1 To 0 Step -1
                Dim loChild As Control = poControl.Controls(lnIndex)
                If loChild.Visible Then DrawBeneath(poGraphics, loChild, loChild.Location, True)
            Next
        End If
        poGraphics.Restore(loState)
    End Sub

    Private Sub Watch(ByVal poControl As Control, ByVal plChildren As Boolean)
        If _oWatched.Add(poControl) Then AddHandler poControl.Invalidated, AddressOf Beneath_Invalidated
        If plChildren Then
            For Each loChild As Control In poControl.Controls
                Watch(loChild, True)
            Next
        End If
    End Sub

    Private Sub Beneath_Invalidated(sender As Object, e As InvalidateEventArgs)
        Invalidate()
    End Sub

End Class
