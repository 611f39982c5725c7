''' <summary>
''' Records the default input through an AudioToolbox input queue: 48000 Hz, 2 channels, 32-bit
''' float interleaved. Capture hands over the samples kept since its last call, planar, at most
''' one second of them.
''' </summary>
Public Class AudioToolboxCapture
    Inherits AudioCaptureBase

    Private Const SAMPLE_RATE As Integer = 48000
    Private Const CHANNELS As Integer = 2
    Private Const BYTES_PER_FRAME As Integer = CHANNELS * 4
    ' Three buffers of 100 ms each.
    Private Const BUFFER_COUNT As Integer = 3
    Private Const BUFFER_BYTES As Integer = SAMPLE_RATE \ 10 * BYTES_PER_FRAME

    Private Const kAudioFormatLinearPCM As UInt32 = &H6C70636DUI ' 'lpcm'
    Private Const kAudioFormatFlagIsFloat As UInt32 = 1
    Private Const kAudioFormatFlagIsPacked As UInt32 = 8

    Private m_Queue As IntPtr
    ' Referenced here for as long as the queue may call it.
    Private m_Callback As AudioToolbox.AudioQueueInputCallback
    Private m_Kept As New IO.MemoryStream

    Public Sub New()
        Dim format As New AudioToolbox.AudioStreamBasicDescription
        format.mSampleRate = SAMPLE_RATE
        format.mFormatID = kAudioFormatLinearPCM
        format.mFormatFlags = kAudioFormatFlagIsFloat Or kAudioFormatFlagIsPacked
        format.mBytesPerPacket = BYTES_PER_FRAME
        format.mFramesPerPacket = 1
        format.mBytesPerFrame = BYTES_PER_FRAME
        format.mChannelsPerFrame = CHANNELS
        format.mBitsPerChannel = 32

        m_Callback = AddressOf OnInput
        Check(AudioToolbox.AudioQueueNewInput(format, Marshal.GetFunctionPointerForDelegate(m_Callback), IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, 0, m_Queue), "AudioQueueNewInput")
        For i As Integer = 1 To BUFFER_COUNT
            Dim buffer As IntPtr
            Check(AudioToolbox.AudioQueueAllocateBuffer(m_Queue, BUFFER_BYTES, buffer), "AudioQueueAllocateBuffer")
            Check(AudioToolbox.AudioQueueEnqueueBuffer(m_Queue, buffer, 0, IntPtr.Zero), "AudioQueueEnqueueBuffer")
        Next
        Check(AudioToolbox.AudioQueueStart(m_Queue, IntPtr.Zero), "AudioQueueStart")
    End Sub

    Private Sub Check(ByVal status As Integer, ByVal name As String)
        If status <> 0 Then
            Throw New Exception(name & " failed (" & status & ")")
        End If
    End Sub

    Private Sub OnInput(ByVal inUserData As IntPtr, ByVal inAQ As IntPtr, ByVal inBuffer As IntPtr, ByVal inStartTime As IntPtr, ByVal inNumberPacketDescriptions As UInt32, ByVal inPacketDescs As IntPtr)
        Dim b As AudioToolbox.AudioQueueBuffer = Marshal.PtrToStructure(inBuffer, GetType(AudioToolbox.AudioQueueBuffer))
        Dim bytes(CInt(b.mAudioDataByteSize) - 1) As Byte
        Marshal.Copy(b.mAudioData, bytes, 0, bytes.Length)
        SyncLock m_Kept
            m_Kept.Write(bytes, 0, bytes.Length)
        End SyncLock
        AudioToolbox.AudioQueueEnqueueBuffer(inAQ, inBuffer, 0, IntPtr.Zero)
    End Sub

    Public Overrides Function Capture(ByRef data As AudioCaptureData) As AudioCaptureResult
        Dim bytes As Byte()
        SyncLock m_Kept
            bytes = m_Kept.ToArray()
            m_Kept.SetLength(0)
        End SyncLock
        ' The helpers' arrays hold one second of up to 4 channels; older samples are dropped.
        Dim frames As Integer = Math.Min(bytes.Length \ BYTES_PER_FRAME, SAMPLE_RATE)
        If frames * BYTES_PER_FRAME < bytes.Length Then
            Array.Copy(bytes, bytes.Length - frames * BYTES_PER_FRAME, bytes, 0, frames * BYTES_PER_FRAME)
            ReDim Preserve bytes(frames * BYTES_PER_FRAME - 1)
        End If
        data.SampleRate = SAMPLE_RATE
        data.Channels = CHANNELS
        data.Samples = frames
        If data.Data <> IntPtr.Zero AndAlso frames > 0 Then
            AudioInterleavedToStride32F32FByte(frames, CHANNELS, frames, bytes, data.Data)
        End If
        Return AudioCaptureResult.Success
    End Function

    Protected Overrides Sub DisposeInternal()
        If m_Queue <> IntPtr.Zero Then
            AudioToolbox.AudioQueueDispose(m_Queue, True)
            m_Queue = IntPtr.Zero
        End If
    End Sub
End Class
