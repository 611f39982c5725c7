''' <summary>
''' Desktop capture that never yields an image, built by the audio-only provider for its single
''' display.
''' </summary>
Public Class AudioOnlyDesktopCapture
    Inherits DesktopCaptureBase
    Public Sub New(ByVal d As DesktopDisplay, ByVal s As DesktopSettingsBase)
        MyBase.New(d, s)
    End Sub

    Public Overrides Function Capture(ByRef d As DesktopCaptureData, ByVal r As Rectangle) As DesktopCaptureResult
        ' The data argument is never written, and a caller retrying in a loop gets at most one
        ' call per second.
        Threading.Thread.Sleep(1000)
        Return DesktopCaptureResult.RegionNotReady
    End Function

End Class
