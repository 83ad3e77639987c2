' A dialog that drives a TWAIN scanner and passes the scanned picture to goScanButton. The
' constructor subscribes to the library's TransferImage and ScanningComplete events, the scan
' button starts a scan with fixed settings, each transferred image is shown in PictureBox1 and
' added to images, and ScanningComplete re-enables the form. Save encodes the shown picture as
' JPEG bytes and hands them to goScanButton, whose data Load clears first. Each handler collects
' exceptions in an R_Exception and shows them with R_DisplayException.
Option Compare Text

Imports System.IO
Imports TwainDotNet
Imports TwainDotNet.TwainNative
Imports R_Common
Imports TwainDotNet.WinFroms


Public Class R_ScanForm
    ''' <summary>
    ''' Must be set before the form loads, or Load and Save fail and report the exception.
    ''' </summary>
    Public goScanButton As R_ScanButton

    Private areaSettings As New AreaSettings(Units.Centimeters, 0.1F, 5.7F, 2.6999998F, 8.299999F)
    Private twain As Twain
    Private settings As ScanSettings
    Private images As List(Of Bitmap)

    Public Sub New()
        InitializeComponent()

        ' The library works through this form's window, and the two handlers below are the only
        ' way scanned images and the end of a scan reach the form.
        twain = New Twain(New WinFormsWindowMessageHook(Me))
        AddHandler twain.TransferImage, AddressOf TransferImage
        AddHandler twain.ScanningComplete, AddressOf ScanningComplete

    End Sub

    Private Sub R_ScanForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim lcError As New R_Exception
        Try

            If Me.DesignMode = False Then
                goScanButton.sSetImageData(Nothing)
            End If
        Catch ex As Exception
            lcError.Add(ex)
        End Try

        If lcError.Haserror Then
            Me.R_DisplayException(lcError)
        End If
    End Sub

    Private Sub rrbSelectSource_Click(sender As Object, e As EventArgs) Handles rrbSelectSource.Click
        Dim lcError As New R_Exception
        Try

            twain.SelectSource()
        Catch ex As Exception
            lcError.Add(ex)
        End Try

        If lcError.Haserror Then
            Me.R_DisplayException(lcError)
        End If
    End Sub

    Private Sub rrbScan_Click(sender As Object, e As EventArgs) Handles rrbScan.Click
        Dim lcError As New R_Exception

        Try

            ' The form stays disabled until ScanningComplete re-enables it. A failure to start the
            ' scan re-enables it right here instead.
            Me.Enabled = False

            ' A new list per scan, so images holds only the pages of the current scan.
            images = New List(Of Bitmap)()

            settings = New ScanSettings()
            settings.UseDocumentFeeder = False
            settings.ShowTwainUI = False
            settings.ShowProgressIndicatorUI = True
            settings.UseDuplex = False
            settings.Resolution = ResolutionSettings.ColourPhotocopier
            settings.Area = Nothing
            ' With all pages transferred, TransferImage can fire several times for one scan.
            settings.ShouldTransferAllPages = True
            settings.Rotation = New RotationSettings() With { _
             .AutomaticRotate = False, _
             .AutomaticBorderDetection = False _
            }

            ' A failure to start the scan is caught here, so the form is re-enabled instead of
            ' waiting for a ScanningComplete that may not come.
            Try
                twain.StartScanning(settings)
            Catch ex As TwainException
                lcError.Add(ex)
                Me.Enabled = True
            End Try

        Catch Ex As Exception
            lcError.Add(Ex)
            Me.Enabled = True
        End Try

        If lcError.Haserror Then
            Me.R_DisplayException(lcError)
        End If
    End Sub

    Private Sub rrbSave_Click(sender As Object, e As EventArgs) Handles rrbSave.Click
        Dim lcError As New R_Exception


        Try
            ' With nothing scanned, Save does nothing and goScanButton keeps its earlier data.
            If PictureBox1.Image IsNot Nothing Then

                Dim ms As New MemoryStream()
                'Save image to memory stream
                PictureBox1.Image.Save(ms, Drawing.Imaging.ImageFormat.Jpeg)
                'This is the byte array. Byte Array use for Display the image.
                Dim img As Byte() = ms.ToArray()

                goScanButton.sSetImageData(img)
            End If
        Catch ex As Exception
            lcError.Add(ex)
        End Try

        If lcError.Haserror Then
            Me.R_DisplayException(lcError)
        End If
    End Sub

#Region "From WinForm"

    Private Sub TransferImage(sender As Object, args As TransferImageEventArgs)
        If args.Image IsNot Nothing Then
            ' With several pages, the box ends up showing the last page received.
            PictureBox1.Image = args.Image

            images.Add(args.Image)
        End If
    End Sub

    Private Sub ScanningComplete(sender As Object, e As ScanningCompleteEventArgs)
        Me.Enabled = True
    End Sub

#End Region
End Class
