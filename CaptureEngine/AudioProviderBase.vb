''' <summary>
''' Subclasses list audio devices and build a capture for one, while shared Create obtains the
''' concrete provider from HAL.
''' </summary>
Public MustInherit Class AudioProviderBase
    Public MustOverride Function GetDevices() As AudioDevice()
    Public MustOverride Function Create(ByVal d As AudioDevice) As AudioCaptureBase

    Protected Sub New()

    End Sub


    Public Shared Function Create() As AudioProviderBase
        Return HAL.CreateAudioProvider()
    End Function
End Class
