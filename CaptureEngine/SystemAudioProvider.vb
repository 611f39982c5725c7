''' <summary>
''' The platform's audio devices: Silence always, and the default input where AudioToolbox
''' answered in HAL.LoadLibraries.
''' </summary>
Public Class SystemAudioProvider
    Inherits AudioProviderBase

    Public Const INPUT_NAME As String = "Default Input"

    Private m_Devices As New List(Of AudioDevice)

    Public Sub New(ByVal audioToolbox As Boolean)
        MyBase.New()
        m_Devices.Add(New SystemAudioDevice(AudioDevice.NULL_NAME, False, True))
        If audioToolbox Then
            m_Devices.Add(New SystemAudioDevice(INPUT_NAME, False, False))
        End If
    End Sub

    Public Overrides Function GetDevices() As AudioDevice()
        Return m_Devices.ToArray()
    End Function

    Public Overrides Function Create(ByVal d As AudioDevice) As AudioCaptureBase
        If d.Null Then
            Return New SilenceAudioCapture
        End If
        Return New AudioToolboxCapture
    End Function
End Class

Public Class SystemAudioDevice
    Inherits AudioDevice

    Public Sub New(ByVal name As String, ByVal loopback As Boolean, ByVal null As Boolean)
        MyBase.New(name, loopback, null)
    End Sub
End Class
