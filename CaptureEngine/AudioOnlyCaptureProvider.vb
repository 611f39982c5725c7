Public Class AudioOnlyCaptureProvider
    Inherits DesktopProviderBase

    Private m_Displays As DesktopDisplay()
    Public Sub New()
        MyBase.New()
        ' ReDim with upper bound 0 gives exactly one element.
        ReDim m_Displays(0)
        m_Displays(0) = New AudioOnlyDisplay
    End Sub
    Public Overrides Function Create(ByVal d As DesktopDisplay, ByVal s As DesktopSettingsBase) As DesktopCaptureBase
        Return New AudioOnlyDesktopCapture(d, s)
    End Function

    Public Overrides Function GetDisplays() As DesktopDisplay()
        Return m_Displays
    End Function

    Public Overrides Function GetWindows() As DesktopWindow()
        ' An empty array rather than Nothing, so callers can loop over it without a null check.
        Return New DesktopWindow() {}
    End Function
End Class
