' A password text box that masks input with a bullet and places an eye button to the right of the
' text. Holding the mouse down on the button shows the plain text, and releasing it masks the text
' again. The constructor moves the inner text item into a dock panel beside the button. The
' TextChanging and KeyUp handlers call ShowEyeIcon so the icon appears only while there is text.
Imports System.Drawing
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Layouts
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls

Public Class R_RadPasswordBox
    Inherits R_RadTextBox

    Private buttonElement As New RadButtonElement

    Public Sub New()

        MyBase.New()

        With buttonElement
            .Size = New Size(20, 20)
            .MinSize = New Size(20, 20)
            ' Child 0 is cast as the fill and child 2 as the border, so the button draws only its
            ' image.
            CType(.Children(0), FillPrimitive).BackColor = Color.Transparent
            CType(.Children(0), FillPrimitive).NumberOfColors = 1
            CType(.Children(2), BorderPrimitive).ShouldPaint = False

            AddHandler .MouseDown, AddressOf buttonElement_MouseDown
            AddHandler .MouseUp, AddressOf buttonElement_MouseUp
        End With

        Dim therTextBoxPasswordItem As RadTextBoxItem = Me.TextBoxElement.TextBoxItem
        therTextBoxPasswordItem.Alignment = ContentAlignment.MiddleLeft

        ' The text item is taken out of the text box element and re-added inside the dock panel,
        ' which lays it out to the left of the button.
        Me.TextBoxElement.Children.Remove(therTextBoxPasswordItem)

        Dim dockPanel As New DockLayoutPanel
        dockPanel.Children.Add(buttonElement)
        dockPanel.Children.Add(therTextBoxPasswordItem)

        DockLayoutPanel.SetDock(therTextBoxPasswordItem, Dock.Left)
        DockLayoutPanel.SetDock(buttonElement, Dock.Right)

        Me.TextBoxElement.Children.Add(dockPanel)
        With Me
            .Size = New Size(200, 50)
            .Font = New System.Drawing.Font("Segoe UI", 9)
            .PasswordChar = "•"c
        End With

        AddHandler therTextBoxPasswordItem.KeyUp, AddressOf KeyUp

        If Not String.IsNullOrWhiteSpace(therTextBoxPasswordItem.Text) Then
            buttonElement.Image = My.Resources.eyeICON.GetThumbnailImage(18, 18, Nothing, Nothing)
        End If
    End Sub
 
    Private Sub buttonElement_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Chr(0) turns masking off while the button is held, and MouseUp puts the bullet back.
        Me.PasswordChar = Chr(0)
    End Sub
    Private Sub KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim length = CType(sender, RadTextBoxItem).Text.Count
        ShowEyeIcon(length > 0)

    End Sub
    Private Sub buttonElement_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.PasswordChar = "•"c
    End Sub

    Private Sub R_RadPasswordBox_TextChanging(sender As Object, e As TextChangingEventArgs) Handles Me.TextChanging
        ' NewValue is checked because the change has not been applied yet. Text made only of
        ' spaces hides the icon here, though the KeyUp handler, which tests length, shows it.
        ShowEyeIcon(Not String.IsNullOrWhiteSpace(e.NewValue))


    End Sub

    Private Sub ShowEyeIcon(ByVal plShow As Boolean)
        If plShow Then
            If buttonElement.Image Is Nothing Then
                Using loIcon As Image = My.Resources.eyeICON
                    buttonElement.Image = loIcon.GetThumbnailImage(18, 18, Nothing, Nothing)
                End Using
            End If
        Else
            Dim loOld As Image = buttonElement.Image
            buttonElement.Image = Nothing
            If loOld IsNot Nothing Then loOld.Dispose()
        End If
    End Sub
End Class
