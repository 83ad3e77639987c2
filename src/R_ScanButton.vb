' A button that opens a modal scan dialog and passes the scanned image bytes to subscribers. The
' dialog is given this button so image data can be stored through sSetImageData. When the dialog
' closes with OK, R_GetResult is raised with the stored bytes. Errors, including a TWAIN failure
' mapped to a coded message, are shown on the hosting form.
Option Compare Text
Imports TwainDotNet.TwainNative
Imports R_Common

Public Class R_ScanButton
    Inherits R_RadButton

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Because the argument is ByRef and the event is raised with the field itself, a handler that
    ''' assigns to it replaces _oImageData.
    ''' </summary>
    Public Delegate Sub R_GetResultEventHandler(ByRef poPictureResult As Byte())
    Private _oImageData() As Byte

    Public ReadOnly Property oImageData() As Byte()
        Get
            Return _oImageData
        End Get
    End Property

    Public Event R_GetResult As R_GetResultEventHandler

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' This runs the parameterless constructor first so components exists before the control
        ' joins the container.
        MyClass.New()
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub


    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub


    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Private Sub R_ScanButton_Click(sender As Object, e As EventArgs) Handles MyBase.Click
        Dim loEx As New R_Common.R_Exception

        Try
            Using loFormScan As New R_ScanForm
                If (loFormScan IsNot Nothing) Then
                    loFormScan.Owner = Me.FindForm
                    ' The dialog gets a reference back to this button, which lets it store scan
                    ' results through sSetImageData.
                    loFormScan.goScanButton = Me
                    loFormScan.StartPosition = FormStartPosition.CenterScreen
                    Dim loDlg As DialogResult = loFormScan.ShowDialog()
                    If (loDlg = Windows.Forms.DialogResult.OK) Then
                        ' On OK the event carries whatever _oImageData holds at that moment, which
                        ' may still be Nothing.
                        RaiseEvent R_GetResult(_oImageData)
                    End If

                End If
            End Using

        Catch ex As TwainDotNet.TwainException
            ' ReturnCode is nullable; a missing code becomes the enum default and so takes the
            ' general path below.
            If (ex.ReturnCode.GetValueOrDefault = TwainResult.Failure) Then
                loEx.Add("EFC044", R_ExternalException.R_GetClassError("EFC044", "", "", "").ErrDescp)
            Else
                loEx.Add(ex)
            End If

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            ' The hosting form must be an R_FormBase, or this cast throws.
            CType(Me.FindForm(), R_FormBase).R_DisplayException(loEx)
        End If
    End Sub

    Public Sub sSetImageData(ByVal poImageData() As Byte)
        _oImageData = poImageData
    End Sub

    Public Sub New()


        InitializeComponent()

    End Sub
End Class
