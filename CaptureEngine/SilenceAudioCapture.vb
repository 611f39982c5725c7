''' <summary>
''' Reports the samples that have passed since the last call, at most one second of them, and
''' writes them as zeros where Data is set.
''' </summary>
Public Class SilenceAudioCapture
    Inherits AudioCaptureBase

    Private m_Watch As Stopwatch = Stopwatch.StartNew()

    Public Overrides Function Capture(ByRef data As AudioCaptureData) As AudioCaptureResult
        data.Samples = CInt(Math.Min(m_Watch.Elapsed.TotalSeconds, 1) * data.SampleRate)
        m_Watch.Restart()
        If data.Data <> IntPtr.Zero Then
            Dim zeros(data.Samples * data.Channels - 1) As Single
            Marshal.Copy(zeros, 0, data.Data, zeros.Length)
        End If
        Return AudioCaptureResult.Success
    End Function
End Class
