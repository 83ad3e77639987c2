' Lets the user pick a camera from the list bound to BSAvailableCamera, watch a live preview,
' freeze a still and hand it as JPEG bytes to goTakingPictureButton. Load fills the binding source
' with the cameras CameraService reports. The change-camera button then builds a CameraFrameSource
' whose NewFrame events store each image in _latestFrame and invalidate pbDisplay, whose Paint
' handler draws it. Capture clones the latest frame into pbResult and enables Save, which encodes
' it. _frameSource is the shared state: thrashOldCamera unhooks and disposes it when the camera is
' switched and when the form closes.
Option Compare Text

Imports Touchless.Vision.Camera
Imports Touchless.Vision.Contracts
Imports R_Common
Imports System.Drawing

Public Class R_TakingPictureForm

    Private _frameSource As CameraFrameSource
    ''' <summary>
    ''' Shared, so every instance of this form reads and writes the same frame; each NewFrame event
    ''' replaces it, and it is not copied until Capture clones it.
    ''' </summary>
    Shared _latestFrame As Bitmap
    ''' <summary>
    ''' The caller must set this before Save is clicked, because rrbSave_Click calls sSetImageData
    ''' on it without checking for Nothing.
    ''' </summary>
    Public goTakingPictureButton As R_TakingPictureButton

#Region "Link Control"

    Private ReadOnly Property CurrentCamera() As Camera
        Get
            ' When the binding source has no current item, DirectCast yields Nothing.
            Return DirectCast(BSAvailableCamera.Current, Camera)

        End Get
    End Property
#End Region

#Region "Form"

    Private Sub R_TakingPictureForm_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If Not Me.DesignMode Then
            Dim items As New List(Of Camera)()
            ' Clearing DataSource first drops the previously bound list before the new one is
            ' attached.
            BSAvailableCamera.DataSource = Nothing

            For Each cam As Camera In CameraService.AvailableCameras
                items.Add(cam)
            Next
            BSAvailableCamera.DataSource = items
            ' Index 0 is selected only when at least one camera exists. Selecting an item does not
            ' start a preview; that waits for rrbChangeCamera.
            If BSAvailableCamera.Count > 0 Then
                rrddlCameraList.SelectedIndex = 0
            End If
            ' Capture stays disabled until startCapturing succeeds, since rrbCapture_Click reads
            ' the frame that capturing produces.
            rrbCapture.Enabled = False

        End If

    End Sub
    Private Sub R_TakingPictureForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Errors from releasing the camera are swallowed so they cannot stop the form from
        ' closing.
        Try
            thrashOldCamera()
        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Initiate DisplayProperty"
    Private Sub rrbChangeCamera_Click(sender As System.Object, e As System.EventArgs) Handles rrbChangeCamera.Click
        ' If the same camera object is already streaming, nothing happens. Otherwise, including
        ' the first click when no source exists, the old source is torn down before the new one
        ' starts.
        If _frameSource IsNot Nothing AndAlso _frameSource.Camera Is BSAvailableCamera.Current Then

        Else

            thrashOldCamera()
            startCapturing()
        End If
    End Sub

    Private Sub rrbCapture_Click(sender As System.Object, e As System.EventArgs) Handles rrbCapture.Click
        'check for corner case
        Try
            ' thrashOldCamera sets _frameSource to Nothing, so a click after teardown does
            ' nothing.
            If _frameSource Is Nothing Then
                'form already closed

                Return
            End If

            'set thumbnailPictureBox's image
            pbResult.Image = DirectCast(_latestFrame.Clone(), Bitmap)
            ' The frame is cloned because every NewFrame event replaces _latestFrame. If no frame
            ' has arrived yet, the Clone call throws, and the catch shows the message.
            rrbSave.Enabled = True

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub rrbConfiguration_Click(sender As System.Object, e As System.EventArgs) Handles rrbConfiguration.Click
        ' The driver's properties dialog is offered only once a frame source exists.
        If _frameSource IsNot Nothing Then
            _frameSource.Camera.ShowPropertiesDialog()
        End If
    End Sub

    Private m_displayPropertyValues As IDictionary(Of String, CameraProperty)
    ''' <summary>
    ''' Built on the first read and reused afterwards. It maps display labels to CameraProperty
    ''' values.
    ''' </summary>
    Private ReadOnly Property DisplayPropertyValues() As IDictionary(Of String, CameraProperty)
        Get
            If m_displayPropertyValues Is Nothing Then
                m_displayPropertyValues = New Dictionary(Of String, CameraProperty) From {
                    {"Pan (Degrees)", CameraProperty.Pan_degrees},
                    {"Tilt (Degrees)", CameraProperty.Tilt_degrees},
                    {"Roll (Degrees)", CameraProperty.Roll_degrees},
                    {"Zoom (mm)", CameraProperty.Zoom_mm},
                    {"Exposure (log2(seconds))", CameraProperty.Exposure_lgSec},
                    {"Iris (10f)", CameraProperty.Iris_10f},
                    {"Focal Length (mm)", CameraProperty.FocalLength_mm},
                    {"Flash", CameraProperty.Flash},
                    {"Brightness", CameraProperty.Brightness},
                    {"Contrast", CameraProperty.Brightness},
                    {"Hue", CameraProperty.Contrast},
                    {"Saturation", CameraProperty.Saturation},
                    {"Sharpness", CameraProperty.Sharpness},
                    {"Gamma", CameraProperty.Gamma},
                    {"Color Enable", CameraProperty.ColorEnable},
                    {"White Balance", CameraProperty.WhiteBalance},
                    {"Backlight Compensation", CameraProperty.BacklightCompensation},
                    {"Gain", CameraProperty.Gain}
                }

            End If
            Return m_displayPropertyValues
        End Get
    End Property

    Private m_CurrentCameraPropertyCapabilities As IDictionary(Of CameraProperty, CameraPropertyCapabilities)
    Private Property CurrentCameraPropertyCapabilities() As IDictionary(Of CameraProperty, CameraPropertyCapabilities)
        Get
            Return m_CurrentCameraPropertyCapabilities
        End Get
        Set(ByVal value As IDictionary(Of CameraProperty, CameraPropertyCapabilities))
            m_CurrentCameraPropertyCapabilities = value
        End Set
    End Property

    Private m_CurrentCameraPropertyRanges As IDictionary(Of CameraProperty, CameraPropertyRange)
    Private Property CurrentCameraPropertyRanges() As IDictionary(Of CameraProperty, CameraPropertyRange)
        Get
            Return m_CurrentCameraPropertyRanges
        End Get
        Set(ByVal value As IDictionary(Of CameraProperty, CameraPropertyRange))
            m_CurrentCameraPropertyRanges = value
        End Set
    End Property

    Private m_IsSelectedCameraPropertySupported As Boolean
    Private Property IsSelectedCameraPropertySupported() As Boolean
        Get
            Return m_IsSelectedCameraPropertySupported
        End Get
        Set(ByVal value As Boolean)
            m_IsSelectedCameraPropertySupported = value
        End Set
    End Property

    Private m_SuppressCameraPropertyValueValueChangedEvent As Boolean
    Private Property SuppressCameraPropertyValueValueChangedEvent() As Boolean
        Get
            Return m_SuppressCameraPropertyValueValueChangedEvent
        End Get
        Set(ByVal value As Boolean)
            m_SuppressCameraPropertyValueValueChangedEvent = value
        End Set
    End Property

    Private m_CameraPropertyControlInitializationComplete As Boolean
    Private Property CameraPropertyControlInitializationComplete() As Boolean
        Get
            Return m_CameraPropertyControlInitializationComplete
        End Get
        Set(ByVal value As Boolean)
            m_CameraPropertyControlInitializationComplete = value
        End Set
    End Property

    Private Sub InitializeCameraPropertyControls()
        ' The completion flag stays False only while the capabilities are read from CurrentCamera
        ' and the range dictionary is reset to empty.
        CameraPropertyControlInitializationComplete = False

        CurrentCameraPropertyCapabilities = CurrentCamera.CameraPropertyCapabilities
        CurrentCameraPropertyRanges = New Dictionary(Of CameraProperty, CameraPropertyRange)()

        CameraPropertyControlInitializationComplete = True
    End Sub
#End Region


    ''' <summary>
    ''' Assigns through the ByRef parameter and returns the same value, so an assignment can be used
    ''' inside an expression.
    ''' </summary>
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

    ''' <summary>
    ''' The source is stored first because the Fps, NewFrame and Paint steps all go through
    ''' _frameSource. StartFrameCapture comes after the handlers are attached, and the buttons are
    ''' enabled only once it returns without error. On any exception the dropdown text is reset and
    ''' the message is shown.
    ''' </summary>
    Private Sub startCapturing()
        Try

            Dim c As Camera = DirectCast(BSAvailableCamera.Current, Camera)
            setFrameSource(New CameraFrameSource(c))
            _frameSource.Camera.Fps = 50
            AddHandler _frameSource.NewFrame, AddressOf OnImageCaptured
            AddHandler pbDisplay.Paint, New PaintEventHandler(AddressOf drawLatestImage)
            _frameSource.StartFrameCapture()
            rrbCapture.Enabled = True
            rrbConfiguration.Enabled = True

        Catch cameraException As Exception
            rrddlCameraList.Text = "Select A Camera"
            MessageBox.Show(cameraException.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Draws at the frame's own size from the top-left corner without scaling. Nothing is drawn
    ''' until the first frame arrives.
    ''' </summary>
    Private Sub drawLatestImage(sender As Object, e As PaintEventArgs)
        If _latestFrame IsNot Nothing Then
            e.Graphics.DrawImage(_latestFrame, 0, 0, _latestFrame.Width, _latestFrame.Height)
        End If
    End Sub

    ''' <summary>
    ''' Handler for the frame source's NewFrame event. It keeps only the newest image and
    ''' invalidates pbDisplay so that drawLatestImage repaints it.
    ''' </summary>
    Public Sub OnImageCaptured(frameSource As IFrameSource, frame As Frame, fps As Double)
        _latestFrame = frame.Image
        pbDisplay.Invalidate()
    End Sub

    Private Sub setFrameSource(cameraFrameSource As CameraFrameSource)
        ' Assigning the instance already held is ignored. Passing Nothing clears the source.
        If _frameSource Is cameraFrameSource Then
            Return
        End If
        _frameSource = cameraFrameSource
    End Sub

    Private Sub thrashOldCamera()
        ' The early return makes repeated calls harmless, for example after a switch and again on
        ' close.
        If _frameSource Is Nothing Then
            Return
        End If
        ' NewFrame is unhooked before the camera is disposed. _frameSource is then cleared so that
        ' Capture and Configuration see no source.
        RemoveHandler _frameSource.NewFrame, AddressOf OnImageCaptured

        _frameSource.Camera.Dispose()

        setFrameSource(Nothing)
        RemoveHandler pbDisplay.Paint, New PaintEventHandler(AddressOf drawLatestImage)
    End Sub

    ''' <summary>
    ''' Encodes pbResult's image as JPEG into a memory stream and passes the bytes to
    ''' goTakingPictureButton. With no image it passes Nothing. Any exception is gathered into an
    ''' R_Exception and shown through R_DisplayException only when it holds an error.
    ''' </summary>
    Private Sub rrbSave_Click(sender As System.Object, e As System.EventArgs) Handles rrbSave.Click
        Dim lcRError = New R_Exception
        Try
            If pbResult.Image IsNot Nothing Then
                Dim loBitmap As Bitmap = DirectCast(pbResult.Image, Bitmap)
                Dim imgMem = New IO.MemoryStream
                loBitmap.Save(imgMem, Imaging.ImageFormat.Jpeg)

                Dim bResult = imgMem.ToArray()
                goTakingPictureButton.sSetImageData(bResult)
                loBitmap.Dispose()
                imgMem.Close()
            Else
                goTakingPictureButton.sSetImageData(Nothing)
            End If
        Catch ex As Exception
            lcRError.Add(ex)
        End Try
        If lcRError.Haserror = True Then
            R_DisplayException(lcRError)
        End If
    End Sub

End Class
