''' <summary>
''' A window that a provider can capture; GetWindows lists them.
''' </summary>
Public Class DesktopWindow
End Class
