' A panel that keeps a selected state and draws a red dotted border while selected. A
' Ctrl+left-click toggles that state, clears the block and unblock flight selections held by the
' nearest R_GolfReservation ancestor, and raises R_MouseSelectedChanged. When
' R_IsSelectedFromOutsideOnly is True, clicks are ignored and only the property sets the state.
' When it is False, the R_IsSelected setter accepts only False, so selection then comes only from
' clicks.
Imports System.ComponentModel
Imports System.Drawing

Public Class R_SelectedPanel
    Inherits Panel

    Public Event R_MouseSelectedChanged(ByVal poSender As Object)

    Private _IsSelected As Boolean
    Private _IsSelectedFromOutsideOnly As Boolean = False
    Private _GR As R_GolfReservation

    ''' <summary>
    ''' The ancestor is looked up on first use by walking the Parent chain and then cached in _GR.
    ''' </summary>
    Private ReadOnly Property ParentGolfReserv As R_GolfReservation
        Get
            If _GR Is Nothing Then
                _GetGolfResvParent(Me)
            End If

            Return _GR
        End Get
    End Property

    ''' <summary>
    ''' Needs an exact type match, so a subclass of R_GolfReservation is not found, and the panel
    ''' must sit inside an R_GolfReservation before it is Ctrl+clicked.
    ''' </summary>
    Private Sub _GetGolfResvParent(ByVal poControl As Control)
        If (poControl.GetType().Equals(GetType(R_GolfReservation))) Then
            _GR = poControl
        Else
            _GetGolfResvParent(poControl.Parent)
        End If
    End Sub

    <Category("Sollania")> _
    Public Property R_IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            ' With outside-only False a True value is ignored; every other combination stores the
            ' value and repaints.
            If _IsSelectedFromOutsideOnly = False AndAlso value = True Then
            Else
                _IsSelected = value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property R_IsSelectedFromOutsideOnly As Boolean
        Get
            Return _IsSelectedFromOutsideOnly
        End Get
        Set(value As Boolean)
            _IsSelectedFromOutsideOnly = value
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        If _IsSelected = True Then
            Using laPen As New Pen(Color.Red, 3)
                laPen.DashStyle = Drawing2D.DashStyle.Dot
                ' Width - 2 and Height - 2 keep the 3-pixel border's right and bottom edges inside
                ' the panel.
                e.Graphics.DrawRectangle(laPen, New Rectangle(0, 0, Me.Width - 2, Me.Height - 2))
            End Using
        End If
    End Sub

    Private Sub R_SelectedPanel_MouseClick(sender As Object, e As MouseEventArgs) Handles MyClass.MouseClick
        If _IsSelectedFromOutsideOnly = True Then
            Exit Sub
        End If

        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                ' Equality needs Ctrl alone, so Ctrl+Shift+click does nothing.
                If (Control.ModifierKeys = Keys.Control) Then
                    ' Writing the field directly bypasses the setter rule, so a click can select
                    ' even when the property would refuse True.
                    _IsSelected = Not _IsSelected

                    ' Both flight lists are cleared whether this click selected or deselected the
                    ' panel.
                    If ParentGolfReserv._GlobalGolfVariable.R_BlockSelectedGolfFlights.Count > 0 Then
                        For Each laFlight As R_GolfFlight In ParentGolfReserv._GlobalGolfVariable.R_BlockSelectedGolfFlights
                            laFlight.R_IsFlightSelected = False
                        Next

                        ParentGolfReserv._GlobalGolfVariable.R_BlockSelectedGolfFlights.Clear()
                    End If

                    If ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights.Count > 0 Then
                        For Each laFlight As R_GolfFlight In ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights
                            laFlight.R_IsFlightSelected = False
                        Next

                        ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights.Clear()
                    End If

                    Me.Invalidate()
                    RaiseEvent R_MouseSelectedChanged(Me)
                End If
            Case Else

        End Select
    End Sub
End Class
