' Stand-in for Touchless.Vision (not the real library): one camera whose frame source sends generated frames.
Imports Touchless.Vision.Contracts

Namespace Global.Touchless.Vision.Contracts

    Public Interface IFrameSource
    End Interface

    Public Class Frame
        Public Sub New(ByVal poImage As Bitmap)
            Image = poImage
        End Sub

        Public ReadOnly Property Image As Bitmap
    End Class

End Namespace

Namespace Global.Touchless.Vision.Camera

    Public Class CameraService
        Private Shared ReadOnly _oCameras As New List(Of Camera) From {New Camera("Stand-in camera")}

        Public Shared ReadOnly Property AvailableCameras As IList(Of Camera)
            Get
                Return _oCameras.AsReadOnly()
            End Get
        End Property
    End Class

    Public Class Camera
        Implements IDisposable

        Friend Sub New(ByVal pcName As String)
            Name = pcName
        End Sub

        Public ReadOnly Property Name As String
        Public Property Fps As Integer = 30

        ''' <summary>
        ''' No adjustable properties: the dictionary is empty.
        ''' </summary>
        Public ReadOnly Property CameraPropertyCapabilities As IDictionary(Of CameraProperty, CameraPropertyCapabilities)
            Get
                Return New Dictionary(Of CameraProperty, CameraPropertyCapabilities)()
            End Get
        End Property

        ' There is no device settings dialog here.
        Public Sub ShowPropertiesDialog()
        End Sub

        ''' <summary>
        ''' Stops the frame source running on this camera.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            RaiseEvent Disposed()
        End Sub

        Friend Event Disposed()
    End Class

    ''' <summary>
    ''' After StartFrameCapture: one frame at once, then one per 1/Fps second on the UI timer,
    ''' until the camera is disposed.
    ''' </summary>
    Public Class CameraFrameSource
        Implements IFrameSource

        Private WithEvents _oTimer As Timer
        Private WithEvents _oCamera As Camera
        Private _nFrame As Integer

        Public Event NewFrame(ByVal frameSource As IFrameSource, ByVal frame As Frame, ByVal fps As Double)

        Public Sub New(ByVal poCamera As Camera)
            _oCamera = poCamera
        End Sub

        Public ReadOnly Property Camera As Camera
            Get
                Return _oCamera
            End Get
        End Property

        Public Sub StartFrameCapture()
            _oTimer = New Timer With {.Interval = Math.Max(1, 1000 \ Math.Max(1, _oCamera.Fps))}
            SendFrame()
            _oTimer.Start()
        End Sub

        Private Sub _oTimer_Tick(sender As Object, e As EventArgs) Handles _oTimer.Tick
            SendFrame()
        End Sub

        Private Sub _oCamera_Disposed() Handles _oCamera.Disposed
            If _oTimer IsNot Nothing Then _oTimer.Dispose()
            _oTimer = Nothing
        End Sub

        ' A colour that changes per frame, with the frame number and time on it.
        Private Sub SendFrame()
            _nFrame += 1
            Dim loImage As New Bitmap(320, 240)
            Using loGraphics As Graphics = Graphics.FromImage(loImage), loFont As New Font(FontFamily.GenericSansSerif, 12)
                loGraphics.Clear(Color.FromArgb((_nFrame * 5) Mod 256, 96, 160))
                loGraphics.DrawString(_oCamera.Name & " #" & _nFrame & " " & Now.ToString("HH:mm:ss.fff"), loFont, Brushes.White, 8, 8)
            End Using
            RaiseEvent NewFrame(Me, New Frame(loImage), _oCamera.Fps)
        End Sub
    End Class

    Public Enum CameraProperty
        Pan_degrees
        Tilt_degrees
        Roll_degrees
        Zoom_mm
        Exposure_lgSec
        Iris_10f
        FocalLength_mm
        Flash
        Brightness
        Contrast
        Saturation
        Sharpness
        Gamma
        ColorEnable
        WhiteBalance
        BacklightCompensation
        Gain
    End Enum

    Public Class CameraPropertyCapabilities
    End Class

    Public Class CameraPropertyRange
    End Class

End Namespace
