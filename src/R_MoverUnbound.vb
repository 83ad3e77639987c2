' A control whose four buttons reorder rows of an attached R_RadGridUnbound by copying cell values
' between rows rather than moving row objects. The grid must be assigned through R_GridUnbound,
' which also points the grid's _MoverUnbound back at this control. Each click handler calls
' swapRows. swapRows finds the first selected row and saves its values, then either exchanges them
' with a neighbour or hands them to reshuffleRows for a move to the first or last position.
' toSelect then marks the destination row selected and current, and EndInit disables the control
' at run time when no grid was assigned.
Option Compare Text
Public Class R_MoverUnbound
    Implements System.ComponentModel.ISupportInitialize
    ''' <summary>
    ''' swapRows uses this value to choose its path: up and down exchange values with an adjacent
    ''' row, while top and bottom go through reshuffleRows.
    ''' </summary>
    Enum mode
        top = 0
        up = 1
        down = 2
        bottom = 3
    End Enum

    Private _GridUnbound As R_RadGridUnbound = Nothing
    Private _TopButton As R_RadButton = btnTop
    Private _UpButton As R_RadButton = btnUp
    Private _DownButton As R_RadButton = btnDown
    Private _BottomButton As R_RadButton = btnBottom

    Private WithEvents _CrystalCls As R_RadGridUnbound
    <System.ComponentModel.CategoryAttribute("Sollania Mover Grid")> _
    Public Property R_GridUnbound() As R_RadGridUnbound
        Get
            Return _GridUnbound
        End Get
        Set(ByVal value As R_RadGridUnbound)
            _GridUnbound = value
            If _GridUnbound IsNot Nothing Then
                _GridUnbound._MoverUnbound = Me
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing happens when no row is selected, because iSelectedRow stays -1; when several rows
    ''' are selected, only the first one found is moved.
    ''' </summary>
    Private Sub swapRows(ByVal range As mode)

        Dim i, iPos As Integer
        Dim sTmp As List(Of Object)
        Dim iSelectedRow As Integer = -1
        'search selectrow
        For i = 0 To (_GridUnbound.Rows.Count - 1)
            If _GridUnbound.Rows(i).IsSelected Then
                iSelectedRow = i
                Exit For
            End If
        Next


        If iSelectedRow <> -1 Then
            'first storage row before swap
            sTmp = New List(Of Object)
            For iCol As Integer = 0 To _GridUnbound.Columns.Count - 1 Step 1
                sTmp.Add(_GridUnbound.Rows(iSelectedRow).Cells(iCol).Value)

            Next

            'Find row according to range
            If range = mode.down Then
                iPos = iSelectedRow + 1
            ElseIf range = mode.up Then
                iPos = iSelectedRow - 1
            End If

            'swap row
            If range = mode.up Or range = mode.down Then
                For iCol As Integer = 0 To _GridUnbound.Columns.Count - 1 Step 1
                    _GridUnbound.Rows(iSelectedRow).Cells(iCol).Value = _GridUnbound.Rows(iPos).Cells(iCol).Value
                    _GridUnbound.Rows(iPos).Cells(iCol).Value = sTmp.Item(iCol)
                Next
                'give current row focus to new row

                toSelect(iPos)
            ElseIf range = mode.top Or range = mode.bottom Then
                reshuffleRows(sTmp, iSelectedRow, range)
            End If

        End If

    End Sub
    Private Sub toSelect(ByVal iNewRow As Integer)
        _GridUnbound.Rows(iNewRow).IsSelected = True
        _GridUnbound.Rows(iNewRow).IsCurrent = True

    End Sub

    ''' <summary>
    ''' Moves the saved values to one end by shifting the rows in between by one place. Nothing
    ''' changes when the row is already at that end.
    ''' </summary>
    Private Sub reshuffleRows(ByVal sTmp As List(Of Object), ByVal iSelectedRow As Integer, ByVal Range As mode)
        Dim iFirst, iLast, i, iCurRow As Integer

        If Range = mode.top Then
            iFirst = 0

            ' For top with row 3 selected, rows 2, 1 and 0 are copied into rows 3, 2 and 1,
            ' walking downward so each row is read before it is overwritten, and then sTmp fills
            ' row 0.
            If iSelectedRow > iFirst Then
                'shift the data from first up to current row -1.
                'then current row become equal to first.
                For iCurRow = iSelectedRow To 1 Step -1
                    For iCol As Integer = 0 To _GridUnbound.Columns.Count - 1 Step 1
                        _GridUnbound.Rows(iCurRow).Cells(iCol).Value = _GridUnbound.Rows(iCurRow - 1).Cells(iCol).Value
                    Next
                Next

                For i = 0 To _GridUnbound.Columns.Count - 1

                    _GridUnbound.Rows(iFirst).Cells(i).Value = sTmp(i)

                Next

                toSelect(iFirst)

            End If
        Else
            ' For bottom with row 1 of 4 selected, rows 2 and 3 are copied into rows 1 and 2,
            ' walking upward, and the saved values land in row 3.
            iLast = _GridUnbound.Rows.Count - 1
            If iSelectedRow < iLast Then
                'shift the data from current+1 down to last row.
                'the last becoe equal to current
                For iCurRow = iSelectedRow To iLast - 1
                    For iCol As Integer = 0 To _GridUnbound.Columns.Count - 1 Step 1
                        _GridUnbound.Rows(iCurRow).Cells(iCol).Value = _GridUnbound.Rows(iCurRow + 1).Cells(iCol).Value
                    Next
                Next


                For i = 0 To _GridUnbound.Columns.Count - 1

                    _GridUnbound.Rows(iLast).Cells(i).Value = sTmp(i)

                Next
                toSelect(iLast)
            End If


        End If


    End Sub

    ''' <summary>
    ''' The buttons depend only on whether the grid has any rows, not on the selected position, so
    ''' the click handlers and swapRows must cope with boundary rows themselves.
    ''' </summary>
    Public Sub EnableDisableButton()
        If _GridUnbound.Rows.Count = 0 Then
            btnTop.Enabled = False
            btnUp.Enabled = False
            btnDown.Enabled = False
            btnBottom.Enabled = False
        Else
            btnTop.Enabled = True
            btnUp.Enabled = True
            btnDown.Enabled = True
            btnBottom.Enabled = True
        End If
    End Sub
    Private Sub btnTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTop.Click
        swapRows(mode.top)
    End Sub

    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        ' Skipping index 0 stops swapRows from computing iPos as -1.
        If _GridUnbound.CurrentRow.Index <> 0 Then
            swapRows(mode.up)
        End If
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        ' Skipping the last index stops iPos from going past the final row.
        If _GridUnbound.CurrentRow.Index <> _GridUnbound.Rows.Count - 1 Then
            swapRows(mode.down)
        End If
    End Sub

    Private Sub btnBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBottom.Click
        swapRows(mode.bottom)
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    ''' <summary>
    ''' Runs only outside design mode. A missing grid shows a message and disables the whole
    ''' control, and the tooltips are set in either case.
    ''' </summary>
    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        If Not Me.DesignMode Then
            If _GridUnbound Is Nothing Then
                MsgBox("You have to choose Unbound Grid", MsgBoxStyle.Critical, "R_MoverUnbound")
                Me.Enabled = False
            End If

            btnTop.ButtonElement.ToolTipText = "First"
            btnBottom.ButtonElement.ToolTipText = "Last"
            btnUp.ButtonElement.ToolTipText = "Up"
            btnDown.ButtonElement.ToolTipText = "Down"
        End If
    End Sub
End Class
