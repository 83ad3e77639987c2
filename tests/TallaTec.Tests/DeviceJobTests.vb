Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports TallaTec

''' <summary>S7 scan and S8 webcam: the button on a caller's form opens its dialog, the stand-in device delivers the image, R_GetResult hands over the JPEG bytes.</summary>
Public Class DeviceJobTests

    Public Sub New()
        TestSession.InitGlobals()
    End Sub

    ''' <summary>A caller's form with a device button; R_GetResult bytes are kept in Result.</summary>
    Private Class DeviceHost(Of TButton As {R_RadButton, New})
        Inherits R_FormBase

        Public ReadOnly Button As New TButton With {.Text = "Device"}
        Public Result As Byte()
        Public Results As Integer

        Public Sub New()
            CType(Me, R_IFormAccess)._SetAccess("A,U,D,P,V")
            Controls.Add(Button)
            Dim loScan = TryCast(Button, R_ScanButton)
            If loScan IsNot Nothing Then AddHandler loScan.R_GetResult, AddressOf GetResult
            Dim loCamera = TryCast(Button, R_TakingPictureButton)
            If loCamera IsNot Nothing Then AddHandler loCamera.R_GetResult, AddressOf GetResult
        End Sub

        Private Sub GetResult(ByRef poPictureResult As Byte())
            Result = poPictureResult
            Results += 1
        End Sub
    End Class

    ''' <summary>The JPEG of the image that the dialog shows, as the dialog's save encodes it.</summary>
    Private Shared Function Jpeg(ByVal poImage As Image) As Byte()
        Using loStream As New MemoryStream()
            poImage.Save(loStream, Imaging.ImageFormat.Jpeg)
            Return loStream.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub ScanButtonHandsOverTheScannedPage()
        Using loHost As New DeviceHost(Of R_ScanButton)
            loHost.Show()
            Dim laEnabled As New List(Of Boolean)
            Dim laShown As Byte() = Nothing
            Using loDialog = Modal.Forms(Of R_ScanForm)(
                Sub(f)
                    AddHandler f.EnabledChanged, Sub() laEnabled.Add(f.Enabled)
                    f.rrbSelectSource.PerformClick()
                    f.rrbScan.PerformClick()
                    laShown = Jpeg(f.PictureBox1.Image)
                    f.rrbSave.PerformClick()
                End Sub)
                loHost.Button.PerformClick()
                Assert.Single(loDialog.Seen)
            End Using
            ' Disabled while scanning, enabled again by ScanningComplete.
            Assert.Equal({False, True}, laEnabled)
            Assert.Equal(1, loHost.Results)
            Assert.Same(loHost.Button.oImageData, loHost.Result)
            ' Exactly the shown page's JPEG, nothing behind it.
            Assert.Equal(laShown, loHost.Result)
            Using loImage = Image.FromStream(New MemoryStream(loHost.Result))
                Assert.Equal(Imaging.ImageFormat.Jpeg.Guid, loImage.RawFormat.Guid)
                Assert.Equal(New Size(850, 1100), loImage.Size)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ScanWithoutPageOrScannerGivesNoImage()
        Using loHost As New DeviceHost(Of R_ScanButton)
            loHost.Show()
            loHost.Button.sSetImageData({1, 2, 3})
            ' Saved without scanning: still OK, and the data the dialog cleared on opening is handed over.
            Using Modal.Forms(Of R_ScanForm)(Sub(f) f.rrbSave.PerformClick())
                loHost.Button.PerformClick()
            End Using
            Assert.Equal(1, loHost.Results)
            Assert.Null(loHost.Result)
            Assert.Null(loHost.Button.oImageData)

            ' Closed without saving: nothing is handed over.
            Using Modal.Forms(Of R_ScanForm)()
                loHost.Button.PerformClick()
            End Using
            Assert.Equal(1, loHost.Results)

            ' No TWAIN source manager: EFC044 on the caller's form.
            Dim laErrors As New List(Of String)
            TwainDotNet.Twain.SourceManagerAvailable = False
            Try
                Using Modal.Errors(laErrors, Function(x) x.ErrNo & " " & x.ErrDescp.Trim())
                    loHost.Button.PerformClick()
                End Using
            Finally
                TwainDotNet.Twain.SourceManagerAvailable = True
            End Try
            Assert.Equal({"EFC044 The scanner reported a failure."}, laErrors)
            Assert.Equal(1, loHost.Results)
        End Using
    End Sub

    <Fact>
    Public Sub TakingPictureButtonHandsOverTheCapturedFrame()
        Using loHost As New DeviceHost(Of R_TakingPictureButton)
            loHost.Show()
            Dim loForm As R_TakingPictureForm = Nothing
            ' Closed without saving: the camera is released and nothing is handed over.
            Using Modal.Forms(Of R_TakingPictureForm)(Sub(f)
                                                          loForm = f
                                                          f.rrbChangeCamera.PerformClick()
                                                      End Sub)
                loHost.Button.PerformClick()
            End Using
            Assert.Null(GetType(R_TakingPictureForm).GetField("_frameSource", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(loForm))
            Assert.Equal(0, loHost.Results)

            Dim laSteps As New List(Of String)
            Dim laShown As Byte() = Nothing
            Using loDialog = Modal.Forms(Of R_TakingPictureForm)(
                Sub(f)
                    loForm = f
                    laSteps.Add(f.rrddlCameraList.Text & " " & f.BSAvailableCamera.Count & " " & f.rrbCapture.Enabled & " " & f.rrbSave.Enabled)
                    f.rrbChangeCamera.PerformClick()
                    laSteps.Add("capture " & f.rrbCapture.Enabled)
                    f.rrbCapture.PerformClick()
                    laSteps.Add("result " & (f.pbResult.Image IsNot Nothing) & " save " & f.rrbSave.Enabled)
                    laShown = Jpeg(f.pbResult.Image)
                    f.rrbSave.PerformClick()
                End Sub)
                loHost.Button.PerformClick()
                Assert.Single(loDialog.Seen)
            End Using
            Assert.Equal({"Stand-in camera 1 False False", "capture True", "result True save True"}, laSteps)
            ' Closing released the camera.
            Assert.Null(GetType(R_TakingPictureForm).GetField("_frameSource", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(loForm))
            Assert.Equal(1, loHost.Results)
            Assert.Same(loHost.Button.oImageData, loHost.Result)
            Assert.Equal(laShown, loHost.Result)
            Using loImage = Image.FromStream(New MemoryStream(loHost.Result))
                Assert.Equal(Imaging.ImageFormat.Jpeg.Guid, loImage.RawFormat.Guid)
                Assert.Equal(New Size(320, 240), loImage.Size)
            End Using
        End Using
    End Sub

End Class
