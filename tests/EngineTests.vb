<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Settings go to a folder of the tests', not the user's.
''' </summary>
Public MustInherit Class SettingsInTempFolder
    Protected Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "DesktopCaptureTests"))
    End Sub
End Class

Public Class EngineTests
    Inherits SettingsInTempFolder

    <Fact>
    Public Sub AudioOnlyProviderHasOneAudioDisplayThatNeverYieldsAFrame()
        Dim provider As New AudioOnlyCaptureProvider()
        Dim displays As DesktopDisplay() = provider.GetDisplays()
        Assert.Single(displays)
        Assert.Equal("Audio", displays(0).Name)
        Assert.True(displays(0).GetRectangle().IsEmpty)
        Assert.Empty(provider.GetWindows())
        Dim data As DesktopCaptureData = Nothing
        Assert.Equal(DesktopCaptureResult.RegionNotReady, provider.Create(displays(0), HAL.CreateSettings()).Capture(data, displays(0).GetRectangle()))
    End Sub

    <Fact>
    Public Sub ScreenProviderCapturesAFrameOfTheDisplaysSize()
        Dim provider As DesktopProviderBase = DesktopProviderBase.Create()
        Dim display As DesktopDisplay = provider.GetDisplays()(0)
        Dim r As Rectangle = display.GetRectangle()
        Dim data As DesktopCaptureData = Nothing
        Assert.Equal(DesktopCaptureResult.Success, provider.Create(display, HAL.CreateSettings()).Capture(data, r))
        Assert.Equal(r.Width, data.Width)
        Assert.Equal(r.Height, data.Height)
        Assert.Equal(r.Width * r.Height * 4, data.Data.Length)
    End Sub

    <Fact>
    Public Sub SilenceReportsTheSamplesSinceTheLastCallAsZeros()
        Dim provider As AudioProviderBase = AudioProviderBase.Create()
        Dim silence As AudioDevice = provider.GetDevices().Single(Function(d) d.Name = AudioDevice.NULL_NAME)
        Assert.True(silence.Null)
        Dim data As New AudioCaptureData With {.SampleRate = 48000, .Channels = 2, .Data = Marshal.AllocHGlobal(48000 * 2 * 4)}
        Try
            Dim samples(48000 * 2 - 1) As Single
            For i As Integer = 0 To samples.Length - 1
                samples(i) = 1
            Next
            Marshal.Copy(samples, 0, data.Data, samples.Length)
            Using capture As AudioCaptureBase = provider.Create(silence)
                capture.Capture(data)
                Thread.Sleep(250)
                capture.Capture(data)
            End Using
            Assert.InRange(data.Samples, 48000 * 0.2, 48000 * 0.4)
            Marshal.Copy(data.Data, samples, 0, samples.Length)
            Assert.All(samples.Take(data.Samples * 2), Sub(s) Assert.Equal(0.0F, s))
            Assert.Equal(1.0F, samples(data.Samples * 2))
        Finally
            Marshal.FreeHGlobal(data.Data)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsComeBackAsSavedOrAsDefaults()
        File.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DesktopCapture.settings"))
        Dim s As DesktopSettingsBase = HAL.CreateSettings()
        Assert.Equal(9000, s.Port)
        Assert.False(s.Minimise)
        Assert.Equal(Globalization.CultureInfo.CurrentUICulture.Name, s.Language)
        s.Port = 12345
        s.Minimise = True
        s.DisplayName = "Audio"
        s.Language = "fr-FR"
        s.Save()
        s = HAL.CreateSettings()
        Assert.Equal(12345, s.Port)
        Assert.True(s.Minimise)
        Assert.Equal("Audio", s.DisplayName)
        Assert.Equal("fr-FR", s.Language)
    End Sub

    <Fact>
    Public Sub AudioToolboxInputReturnsTheFileSamplesPlanar()
        Dim input As String = Path.GetTempFileName()
        Dim interleaved As Single() = {0.1F, -0.1F, 0.2F, -0.2F, 0.3F, -0.3F}
        Dim bytes(interleaved.Length * 4 - 1) As Byte
        Buffer.BlockCopy(interleaved, 0, bytes, 0, bytes.Length)
        File.WriteAllBytes(input, bytes)
        Environment.SetEnvironmentVariable("AUDIOTOOLBOX_INPUT", input)
        HAL.LoadLibraries()
        Dim provider As AudioProviderBase = AudioProviderBase.Create()
        Dim device As AudioDevice = provider.GetDevices().Single(Function(d) d.Name = SystemAudioProvider.INPUT_NAME)
        Dim data As New AudioCaptureData With {.SampleRate = 48000, .Channels = 2, .Data = Marshal.AllocHGlobal(48000 * 2 * 4)}
        Try
            Using capture As AudioCaptureBase = provider.Create(device)
                Thread.Sleep(400)
                capture.Capture(data)
            End Using
            Assert.InRange(data.Samples, 3, 48000)
            Dim planar(data.Samples * 2 - 1) As Single
            Marshal.Copy(data.Data, planar, 0, planar.Length)
            Assert.Equal({0.1F, 0.2F, 0.3F, 0.0F}, planar.Take(4))
            Assert.Equal({-0.1F, -0.2F, -0.3F, 0.0F}, planar.Skip(data.Samples).Take(4))
        Finally
            Marshal.FreeHGlobal(data.Data)
            File.Delete(input)
        End Try
    End Sub
End Class
