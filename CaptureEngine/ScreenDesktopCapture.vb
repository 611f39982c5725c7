Public Class ScreenDesktopCapture
    Inherits DesktopCaptureBase
    Public Sub New(ByVal d As DesktopDisplay, ByVal s As DesktopSettingsBase)
        MyBase.New(d, s)
    End Sub

    Public Overrides Function Capture(ByRef d As DesktopCaptureData, ByVal r As Rectangle) As DesktopCaptureResult
        If r.IsEmpty Then
            Return DesktopCaptureResult.RegionNotReady
        End If
        If d Is Nothing Then
            d = New DesktopCaptureData
        End If
        Using bmp As New Bitmap(r.Width, r.Height, Imaging.PixelFormat.Format32bppArgb)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.CopyFromScreen(r.Location, Point.Empty, r.Size)
            End Using
            ' 32 bits a pixel in memory is B, G, R, A, and the stride is Width*4.
            Dim bits As Imaging.BitmapData = bmp.LockBits(New Rectangle(Point.Empty, r.Size), Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat)
            d.Width = r.Width
            d.Height = r.Height
            ReDim d.Data(r.Width * r.Height * 4 - 1)
            Marshal.Copy(bits.Scan0, d.Data, 0, d.Data.Length)
            bmp.UnlockBits(bits)
        End Using
        Return DesktopCaptureResult.Success
    End Function
End Class
