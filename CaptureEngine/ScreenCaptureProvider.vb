''' <summary>
''' Captures the screens through System.Drawing, one display per screen.
''' </summary>
Public Class ScreenCaptureProvider
    Inherits DesktopProviderBase

    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Function Create(ByVal d As DesktopDisplay, ByVal s As DesktopSettingsBase) As DesktopCaptureBase
        Return New ScreenDesktopCapture(d, s)
    End Function

    Public Overrides Function GetDisplays() As DesktopDisplay()
        Dim displays(Screen.AllScreens.Length - 1) As DesktopDisplay
        For i As Integer = 0 To displays.Length - 1
            displays(i) = New ScreenDisplay(i)
        Next
        Return displays
    End Function

    Public Overrides Function GetWindows() As DesktopWindow()
        Return New DesktopWindow() {}
    End Function
End Class
