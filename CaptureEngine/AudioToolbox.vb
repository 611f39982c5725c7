''' <summary>
''' Managed bindings to the macOS AudioToolbox audio queue API for recording input. The usual order
''' is AudioQueueNewInput with a format and callback pointer, then AudioQueueAllocateBuffer and
''' AudioQueueEnqueueBuffer for each buffer, then AudioQueueStart. The callback receives each filled
''' buffer and enqueues it again, and AudioQueueDispose releases the queue along with its buffers.
''' </summary>
Public Class AudioToolbox
#Region "Callbacks"
    ''' <summary>
    ''' Passed to AudioQueueNewInput as a function pointer, so the delegate must stay referenced
    ''' while the queue runs, and inBuffer points to an AudioQueueBuffer.
    ''' </summary>
    Public Delegate Sub AudioQueueInputCallback(ByVal inUserData As IntPtr, ByVal inAQ As IntPtr, ByVal inBuffer As IntPtr, ByVal inStartTime As IntPtr, ByVal inNumberPacketDescriptions As UInt32, ByVal inPacketDescs As IntPtr)
#End Region


#Region "Structures"
    ''' <summary>
    ''' Fields follow the native struct order, and for interleaved PCM mBytesPerFrame is
    ''' mChannelsPerFrame times mBitsPerChannel / 8, so 2 channels of 32-bit float give 8.
    ''' </summary>
    Public Structure AudioStreamBasicDescription
        Public mSampleRate As Double
        Public mFormatID As UInt32
        Public mFormatFlags As UInt32
        Public mBytesPerPacket As UInt32
        Public mFramesPerPacket As UInt32
        Public mBytesPerFrame As UInt32
        Public mChannelsPerFrame As UInt32
        Public mBitsPerChannel As UInt32
        Public mReserved As UInt32
    End Structure
    ''' <summary>
    ''' mAudioDataByteSize is how many bytes the queue actually filled, at most
    ''' mAudioDataBytesCapacity, and only that many bytes at mAudioData hold samples.
    ''' </summary>
    Public Structure AudioQueueBuffer
        Public mAudioDataBytesCapacity As UInt32
        Public mAudioData As IntPtr
        Public mAudioDataByteSize As UInt32
        Public mUserData As IntPtr
        Public mPacketDescriptionCapacity As UInt32
        Public mPacketDescriptions As IntPtr
        Public mPacketDescriptionCount As UInt32
    End Structure
#End Region

#Region "Audio Queues"
    ''' <summary>
    ''' Each call returns an OSStatus where zero means success.
    ''' </summary>
    Declare Function AudioQueueNewInput Lib "/System/Library/Frameworks/AudioToolbox.framework/AudioToolbox" (ByRef inFormat As AudioStreamBasicDescription, ByVal inCallbackProc As IntPtr, ByVal inUserData As IntPtr, ByVal inCallbackRunLoop As IntPtr, ByVal inCallbackRunLoopMode As IntPtr, ByVal inFlags As UInt32, ByRef outAQ As IntPtr) As Integer
    Declare Function AudioQueueFreeBuffer Lib "/System/Library/Frameworks/AudioToolbox.framework/AudioToolbox" (ByVal inAQ As IntPtr, ByVal inBuffer As IntPtr) As Integer
    Declare Function AudioQueueStart Lib "/System/Library/Frameworks/AudioToolbox.framework/AudioToolbox" (ByVal inAQ As IntPtr, ByVal inStartTime As IntPtr) As Integer
    Declare Function AudioQueueDispose Lib "/System/Library/Frameworks/AudioToolbox.framework/AudioToolbox" (ByVal inAQ As IntPtr, ByVal inImmediate As Boolean) As Integer
    Declare Function AudioQueueAllocateBuffer Lib "/System/Library/Frameworks/AudioToolbox.framework/AudioToolbox" (ByVal inAQ As IntPtr, ByVal inBufferByteSize As UInt32, ByRef outBuffer As IntPtr) As Integer
    Declare Function AudioQueueEnqueueBuffer Lib "/System/Library/Frameworks/AudioToolbox.framework/AudioToolbox" (ByVal inAQ As IntPtr, ByVal inBuffer As IntPtr, ByVal inNumPacketDescs As UInt32, ByVal inPacketDescs As IntPtr) As Integer

#End Region
End Class
