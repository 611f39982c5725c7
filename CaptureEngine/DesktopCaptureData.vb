''' <summary>
''' One captured frame. Data holds Width*Height pixels of 4 bytes (B, G, R, A), rows top to bottom.
''' </summary>
Public Class DesktopCaptureData
    Public Width As Integer
    Public Height As Integer
    Public Data As Byte()
End Class
