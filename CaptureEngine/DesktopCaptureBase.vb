Public MustInherit Class DesktopCaptureBase
    Protected m_Display As DesktopDisplay
    Protected m_Settings As DesktopSettingsBase

    Public Sub New(ByVal d As DesktopDisplay, ByVal s As DesktopSettingsBase)
        m_Display = d
        m_Settings = s
    End Sub

    ''' <summary>
    ''' Fills d with the pixels of r, creating d when it is Nothing.
    ''' </summary>
    Public MustOverride Function Capture(ByRef d As DesktopCaptureData, ByVal r As Rectangle) As DesktopCaptureResult
End Class
