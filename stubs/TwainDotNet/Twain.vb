' Stand-in for TwainDotNet (not the real library): a scanner source that delivers one generated page.
Imports TwainDotNet.TwainNative
Imports TwainDotNet.WinFroms

Namespace Global.TwainDotNet

    ''' <summary>
    ''' One built-in source: StartScanning raises TransferImage with a generated page, then
    ''' ScanningComplete.
    ''' </summary>
    Public Class Twain
        Private ReadOnly _oMessageHook As WinFormsWindowMessageHook
        Private _nPage As Integer

        Public Event TransferImage As EventHandler(Of TransferImageEventArgs)
        Public Event ScanningComplete As EventHandler(Of ScanningCompleteEventArgs)

        ''' <summary>
        ''' False stands for a machine without a TWAIN data source manager: creating a Twain then
        ''' fails with TwainResult.Failure.
        ''' </summary>
        Public Shared Property SourceManagerAvailable As Boolean = True

        Public Sub New(ByVal poMessageHook As WinFormsWindowMessageHook)
            If Not SourceManagerAvailable Then Throw New TwainException("The data source manager could not be opened.", TwainResult.Failure)
            _oMessageHook = poMessageHook
        End Sub

        ' There is only the one source, so there is nothing to choose.
        Public Sub SelectSource()
        End Sub

        Public Sub StartScanning(ByVal poSettings As ScanSettings)
            Try
                _nPage += 1
                RaiseEvent TransferImage(Me, New TransferImageEventArgs(MakePage(_nPage)))
            Finally
                RaiseEvent ScanningComplete(Me, New ScanningCompleteEventArgs())
            End Try
        End Sub

        ' A white page with a frame, a heading and some text lines.
        Private Shared Function MakePage(ByVal pnPage As Integer) As Bitmap
            Dim loPage As New Bitmap(850, 1100)
            Using loGraphics As Graphics = Graphics.FromImage(loPage), loFont As New Font(FontFamily.GenericSansSerif, 20)
                loGraphics.Clear(Color.White)
                loGraphics.DrawRectangle(Pens.Black, 40, 40, 770, 1020)
                loGraphics.DrawString("Scanned page " & pnPage & "  " & Now.ToString("yyyy-MM-dd HH:mm:ss"), loFont, Brushes.Black, 60, 60)
                For lnLine As Integer = 0 To 29
                    loGraphics.FillRectangle(Brushes.Gray, 60, 140 + lnLine * 30, 500 + (lnLine * 37) Mod 230, 8)
                Next
            End Using
            Return loPage
        End Function
    End Class

    Public Class TransferImageEventArgs
        Inherits EventArgs

        Public Sub New(ByVal poImage As Bitmap)
            Image = poImage
        End Sub

        Public ReadOnly Property Image As Bitmap
    End Class

    Public Class ScanningCompleteEventArgs
        Inherits EventArgs
    End Class

    Public Class ScanSettings
        Public Property UseDocumentFeeder As Boolean
        Public Property ShowTwainUI As Boolean
        Public Property ShowProgressIndicatorUI As Boolean
        Public Property UseDuplex As Boolean
        Public Property Resolution As ResolutionSettings
        Public Property Area As AreaSettings
        Public Property ShouldTransferAllPages As Boolean
        Public Property Rotation As RotationSettings
    End Class

    Public Class ResolutionSettings
        Public Shared ReadOnly Property ColourPhotocopier As New ResolutionSettings
    End Class

    Public Class RotationSettings
        Public Property AutomaticRotate As Boolean
        Public Property AutomaticBorderDetection As Boolean
    End Class

    ''' <summary>
    ''' The scan area (top, left, bottom, right in the units given); the generated page ignores it.
    ''' </summary>
    Public Class AreaSettings
        Private ReadOnly _eUnits As Units
        Private ReadOnly _oArea As RectangleF

        Public Sub New(ByVal peUnits As Units, ByVal pnTop As Single, ByVal pnLeft As Single, ByVal pnBottom As Single, ByVal pnRight As Single)
            _eUnits = peUnits
            _oArea = RectangleF.FromLTRB(pnLeft, pnTop, pnRight, pnBottom)
        End Sub
    End Class

    Public Class TwainException
        Inherits Exception

        Public Sub New(ByVal pcMessage As String, ByVal peReturnCode As TwainResult?)
            MyBase.New(pcMessage)
            ReturnCode = peReturnCode
        End Sub

        Public ReadOnly Property ReturnCode As TwainResult?
    End Class

End Namespace

Namespace Global.TwainDotNet.TwainNative

    Public Enum TwainResult
        Success
        Failure
    End Enum

    Public Enum Units
        Centimeters
    End Enum

End Namespace

Namespace Global.TwainDotNet.WinFroms

    ''' <summary>
    ''' Ties the scanner to the form that owns it.
    ''' </summary>
    Public Class WinFormsWindowMessageHook
        Private ReadOnly _oWindow As Form

        Public Sub New(ByVal poWindow As Form)
            _oWindow = poWindow
        End Sub
    End Class

End Namespace
