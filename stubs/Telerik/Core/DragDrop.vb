' Stand-in for Telerik UI for WinForms (not the real product): the drag and drop service of
' the elements and its event args, written from their callers in src/.
Imports System.ComponentModel

Namespace Global.Telerik.WinControls

    Public Class PreviewDragStartEventArgs
        Inherits CancelEventArgs
        Friend Sub New()
        End Sub
        Public Property CanStart As Boolean = True
    End Class

    Public Class RadDragOverEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal poDragInstance As Object, ByVal poHitTarget As Object)
            DragInstance = poDragInstance
            HitTarget = poHitTarget
        End Sub
        Public ReadOnly Property DragInstance As Object
        Public ReadOnly Property HitTarget As Object
        Public Property CanDrop As Boolean
    End Class

    Public Class RadDropEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal poDragInstance As Object, ByVal poHitTarget As Object, ByVal poDropLocation As Point)
            DragInstance = poDragInstance
            HitTarget = poHitTarget
            DropLocation = poDropLocation
        End Sub
        Public ReadOnly Property DragInstance As Object
        Public ReadOnly Property HitTarget As Object
        Public ReadOnly Property DropLocation As Point
        ' A field, so that callers can pass it ByRef.
        Public Handled As Boolean
    End Class

    ''' <summary>
    ''' Drag and drop between elements. Start begins a drag of an element (PreviewDragStart may
    ''' refuse it); DragOver and DropAt stand for the mouse moving over and releasing on a target
    ''' element (PreviewDragOver, then PreviewDragDrop when the target accepts).
    ''' </summary>
    Public Class RadDragDropService
        Public Event PreviewDragStart As EventHandler(Of PreviewDragStartEventArgs)
        Public Event PreviewDragOver As EventHandler(Of RadDragOverEventArgs)
        Public Event PreviewDragDrop As EventHandler(Of RadDropEventArgs)

        Private _oContext As Object

        Public Sub New()
        End Sub

        Friend Sub New(ByVal poOwner As Object)
            Owner = poOwner
        End Sub

        ''' <summary>The element that owns the service.</summary>
        Public Property Owner As Object

        Friend ReadOnly Property IsDragging As Boolean
            Get
                Return _oContext IsNot Nothing
            End Get
        End Property

        Public Overridable Sub Start(ByVal poContext As Object)
            Dim loArgs As New PreviewDragStartEventArgs()
            OnPreviewDragStart(loArgs)
            If Not loArgs.CanStart OrElse loArgs.Cancel Then Return
            _oContext = poContext
        End Sub

        Friend Overridable Sub [Stop](ByVal plCommit As Boolean)
            _oContext = Nothing
        End Sub

        ''' <summary>Asks whether the dragged element can be dropped on the target.</summary>
        Friend Overridable Function DragOver(ByVal poHitTarget As Object) As Boolean
            If _oContext Is Nothing Then Return False
            Dim loArgs As New RadDragOverEventArgs(_oContext, poHitTarget)
            loArgs.CanDrop = poHitTarget IsNot Nothing
            OnPreviewDragOver(loArgs)
            Return loArgs.CanDrop
        End Function

        ''' <summary>Drops the dragged element on the target at the point (in target coordinates).</summary>
        Public Overridable Function DropAt(ByVal poHitTarget As Object, ByVal poDropLocation As Point) As Boolean
            If _oContext Is Nothing Then Return False
            Dim llDropped As Boolean = False
            If DragOver(poHitTarget) Then
                Dim loArgs As New RadDropEventArgs(_oContext, poHitTarget, poDropLocation)
                OnPreviewDragDrop(loArgs)
                If Not loArgs.Handled Then PerformDrop(loArgs)
                llDropped = True
            End If
            [Stop](llDropped)
            Return llDropped
        End Function

        ''' <summary>The service's own drop when no handler marked the drop handled.</summary>
        Friend Overridable Sub PerformDrop(ByVal e As RadDropEventArgs)
        End Sub

        Friend Overridable Sub OnPreviewDragStart(ByVal e As PreviewDragStartEventArgs)
            RaiseEvent PreviewDragStart(Me, e)
        End Sub

        Friend Overridable Sub OnPreviewDragOver(ByVal e As RadDragOverEventArgs)
            RaiseEvent PreviewDragOver(Me, e)
        End Sub

        Friend Overridable Sub OnPreviewDragDrop(ByVal e As RadDropEventArgs)
            RaiseEvent PreviewDragDrop(Me, e)
        End Sub
    End Class

End Namespace
