Public Class R_TransparentPanel
    Inherits Panel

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
        'Do nothing here
    End Sub

End Class
