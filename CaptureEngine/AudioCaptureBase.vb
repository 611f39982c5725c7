Imports System.Runtime.InteropServices
Public MustInherit Class AudioCaptureBase
    Implements IDisposable

    Public MustOverride Function Capture(ByRef data As AudioCaptureData) As AudioCaptureResult

#Region "Friend Helper Functions"
    ''' <summary>
    ''' VB bounds are inclusive, so each array holds 48000*4+1 floats. Both helpers share these
    ''' arrays, so only one call per instance may run at a time.
    ''' </summary>
    Private m_Src32(48000 * 4) As Single
    Private m_Dst32(48000 * 4) As Single

    ''' <summary>
    ''' Interleaved to planar conversion. Channel c starts at c*SampleStride in dst. Example: 2
    ''' channels, stride 4, 3 samples turns L0 R0 L1 R1 L2 R2 into L0 L1 L2 _ R0 R1 R2 _. Needs
    ''' NumSamples &lt;= SampleStride, and dst must hold SampleStride*Channels Singles.
    ''' </summary>
    Protected Sub AudioInterleavedToStride32F32F(ByVal NumSamples As Integer, ByVal Channels As Integer, ByVal SampleStride As Integer, ByVal src As IntPtr, ByVal srcLen As Integer, ByVal dst As IntPtr)
        'Do De-Interleave
        Marshal.Copy(src, m_Src32, 0, CInt(srcLen / 4))
        Dim soffset As Integer = 0
        For i As Integer = 0 To NumSamples - 1
            For ii As Integer = 0 To Channels - 1
                m_Dst32(SampleStride * ii + i) = m_Src32(soffset)
                soffset += 1
            Next
        Next
        Marshal.Copy(m_Dst32, 0, dst, SampleStride * Channels)
    End Sub
    Protected Sub AudioInterleavedToStride32F32FByte(ByVal NumSamples As Integer, ByVal Channels As Integer, ByVal SampleStride As Integer, ByVal src As Byte(), ByVal dst As IntPtr)
        'Do De-Interleave
        Buffer.BlockCopy(src, 0, m_Src32, 0, src.Length)
        Dim soffset As Integer = 0
        For i As Integer = 0 To NumSamples - 1
            For ii As Integer = 0 To Channels - 1
                m_Dst32(SampleStride * ii + i) = m_Src32(soffset)
                soffset += 1
            Next
        Next
        Marshal.Copy(m_Dst32, 0, dst, SampleStride * Channels)
    End Sub
#End Region
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Sub New()
    End Sub

    ' Key hardware resources to release first.
    Protected Overridable Sub DisposeInternal()

    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Runs DisposeInternal at most once. It also runs from the finalizer, so overrides must
        ' work without touching other managed objects.
        If Not Me.disposedValue Then
            DisposeInternal()
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Protected Overrides Sub Finalize()
        Dispose(False)      'NEVER set to true here
        MyBase.Finalize()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
