''' <summary>
''' Hardware abstraction layer: hands out the platform's providers and settings.
''' </summary>
Public Class HAL
    Private Shared m_LibrariesLoaded As Boolean = False
    Private Shared m_AudioToolbox As Boolean = False

    Private Declare Function SetProcessDPIAware Lib "user32.dll" () As Boolean

    ''' <summary>
    ''' On Windows the process is made DPI-aware; elsewhere there is nothing to do.
    ''' </summary>
    Public Shared Sub SetDPIAware()
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            SetProcessDPIAware()
        End If
    End Sub

    ''' <summary>
    ''' Tries the native libraries that the providers call, once. A missing library is no error;
    ''' its provider is left out.
    ''' </summary>
    Public Shared Sub LoadLibraries()
        If m_LibrariesLoaded Then
            Return
        End If
        m_LibrariesLoaded = True
        Try
            Marshal.PrelinkAll(GetType(AudioToolbox))
            m_AudioToolbox = True
        Catch
        End Try
    End Sub

    Public Shared Function CreateSettings() As DesktopSettingsBase
        Dim s As New DesktopSettingsBase
        s.Load()
        Return s
    End Function

    Public Shared Function CreateAudioProvider() As AudioProviderBase
        Return New SystemAudioProvider(m_AudioToolbox)
    End Function

    Public Shared Function CreateDesktopProvider() As DesktopProviderBase
        Return New ScreenCaptureProvider
    End Function
End Class
