Public MustInherit Class DesktopProviderBase
    Public MustOverride Function GetDisplays() As DesktopDisplay()
    Public MustOverride Function GetWindows() As DesktopWindow()
    Public MustOverride Function Create(ByVal d As DesktopDisplay, ByVal s As DesktopSettingsBase) As DesktopCaptureBase

    Protected Sub New()

    End Sub


    ''' <summary>
    ''' HAL chooses the concrete provider for the platform.
    ''' </summary>
    Public Shared Function Create() As DesktopProviderBase
        Return HAL.CreateDesktopProvider()
    End Function
End Class
