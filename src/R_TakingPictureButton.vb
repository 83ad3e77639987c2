' A button that opens a modal picture-taking dialog and passes the captured image bytes to
' subscribers. The dialog is given this button so it can store data through sSetImageData.
' R_GetResult is raised with those bytes only when the dialog returns OK. Any exception is
' collected and shown on the hosting form.
Option Compare Text
Imports TwainDotNet.TwainNative
Imports R_Common

Public Class R_TakingPictureButton
    Inherits R_RadButton

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' The ByRef argument is the field itself, so a handler assigning to it overwrites _oImageData.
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
        ' The parameterless constructor creates components before the control is added to the
        ' container.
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

    Private Sub R_TakingPictureButton_Click(sender As Object, e As EventArgs) Handles MyBase.Click
        Dim loEx As New R_Common.R_Exception

        Try
            Using loFormTakingPicture As New R_TakingPictureForm
                If (loFormTakingPicture IsNot Nothing) Then
                    loFormTakingPicture.Owner = Me.FindForm
                    ' Passing this button back lets the dialog hand over the captured image.
                    loFormTakingPicture.goTakingPictureButton = Me
                    loFormTakingPicture.StartPosition = FormStartPosition.CenterScreen
                    Dim loDlg As DialogResult = loFormTakingPicture.ShowDialog()
                    If (loDlg = Windows.Forms.DialogResult.OK) Then
                        ' Cancel or close raises no event; the data from an earlier capture stays
                        ' in _oImageData.
                        RaiseEvent R_GetResult(_oImageData)
                    End If

                End If
            End Using

        Catch ex As Exception
            ' All exceptions, including TWAIN ones, are reported here without special mapping.
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            ' The cast requires the hosting form to derive from R_FormBase.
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
