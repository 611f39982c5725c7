''' <summary>
''' Describes one capture call. Samples is only meaningful when Data is set.
''' </summary>
Public Class AudioCaptureData
    'Samples/Channels/Rate
    Public SampleRate As Integer
    Public Channels As Integer

    'Pointer to capture Data (if they are Preallocated)
    Public Data As IntPtr

    'How many samples did we capture? (if DATA is Set)
    Public Samples As Integer
End Class
