''' <summary>
''' Captures the display and the audio device named in the settings and sends them to every TCP
''' client connected on the settings' port. Each message is four little-endian Int32 values, Kind,
''' A, B and Length, then Length bytes: Kind 1 is a video frame (A width, B height, 32-bit B, G, R,
''' A pixels), Kind 2 is audio (A sample rate, B channels, planar Single samples).
''' </summary>
Public Class DesktopCaptureServer
    Private Const KIND_VIDEO As Integer = 1
    Private Const KIND_AUDIO As Integer = 2
    Private Const SAMPLE_RATE As Integer = 48000
    Private Const CHANNELS As Integer = 2

    Private m_Settings As DesktopSettingsBase
    Private m_Listener As TcpListener
    Private m_Clients As New List(Of TcpClient)
    Private m_ErrorLog As New Text.StringBuilder
    Private m_Running As Boolean = False
    Private m_VideoThread As Thread
    Private m_AudioThread As Thread
    Private m_Provider As DesktopProviderBase
    Private m_Display As DesktopDisplay
    Private m_AudioProvider As AudioProviderBase
    Private m_AudioDevice As AudioDevice
    Private m_FPS As Integer = 0

    Public Sub New()
        m_Settings = HAL.CreateSettings()
    End Sub

    ''' <summary>
    ''' The platform's screen provider, then the audio-only one; their displays are the choices.
    ''' </summary>
    Public Shared Function GetProviders() As DesktopProviderBase()
        Return New DesktopProviderBase() {DesktopProviderBase.Create(), New AudioOnlyCaptureProvider()}
    End Function

    Public ReadOnly Property Settings() As DesktopSettingsBase
        Get
            Return m_Settings
        End Get
    End Property

    ''' <summary>
    ''' Frames captured in the last whole second.
    ''' </summary>
    Public ReadOnly Property FPS() As Integer
        Get
            Return m_FPS
        End Get
    End Property

    Public ReadOnly Property CaptureProvider() As String
        Get
            Return m_Provider.GetType().Name.Replace("CaptureProvider", "")
        End Get
    End Property

    Public ReadOnly Property Connections() As Integer
        Get
            SyncLock m_Clients
                Return m_Clients.Count
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' The errors of listening, capturing and sending, a line each with its time; empty when there
    ''' is none.
    ''' </summary>
    Public ReadOnly Property ErrorLog() As String
        Get
            SyncLock m_ErrorLog
                Return m_ErrorLog.ToString()
            End SyncLock
        End Get
    End Property

    Private Sub LogError(ByVal ex As Exception)
        SyncLock m_ErrorLog
            m_ErrorLog.AppendLine(DateTime.Now.ToString() & " " & ex.Message)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Listens on the settings' port and starts the capture. The display falls back to the first
    ''' screen and the audio device to Silence when the settings name none of them.
    ''' </summary>
    Public Sub Start()
        Dim providers As DesktopProviderBase() = GetProviders()
        m_Provider = providers(0)
        m_Display = m_Provider.GetDisplays()(0)
        For Each p As DesktopProviderBase In providers
            For Each d As DesktopDisplay In p.GetDisplays()
                If d.Name = m_Settings.DisplayName Then
                    m_Provider = p
                    m_Display = d
                End If
            Next
        Next
        m_AudioProvider = AudioProviderBase.Create()
        m_AudioDevice = Nothing
        For Each d As AudioDevice In m_AudioProvider.GetDevices()
            If d.Name = m_Settings.AudioDeviceName OrElse (m_AudioDevice Is Nothing AndAlso d.Null) Then
                m_AudioDevice = d
            End If
        Next

        m_Running = True
        Try
            m_Listener = New TcpListener(IPAddress.Any, m_Settings.Port)
            m_Listener.Start()
            m_Listener.BeginAcceptTcpClient(AddressOf OnAccept, m_Listener)
        Catch ex As Exception
            m_Listener = Nothing
            LogError(ex)
        End Try
        m_VideoThread = New Thread(AddressOf CaptureVideo)
        m_VideoThread.IsBackground = True
        m_VideoThread.Start()
        m_AudioThread = New Thread(AddressOf CaptureAudio)
        m_AudioThread.IsBackground = True
        m_AudioThread.Start()
    End Sub

    Private Sub OnAccept(ByVal ar As IAsyncResult)
        Dim listener As TcpListener = ar.AsyncState
        Try
            Dim client As TcpClient = listener.EndAcceptTcpClient(ar)
            SyncLock m_Clients
                m_Clients.Add(client)
            End SyncLock
            listener.BeginAcceptTcpClient(AddressOf OnAccept, listener)
        Catch ex As ObjectDisposedException
            ' The listener was stopped.
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one message to every client; a client that can't take it is dropped.
    ''' </summary>
    Private Sub Send(ByVal kind As Integer, ByVal a As Integer, ByVal b As Integer, ByVal data As Byte())
        Dim message(15 + data.Length) As Byte
        Buffer.BlockCopy(New Integer() {kind, a, b, data.Length}, 0, message, 0, 16)
        Buffer.BlockCopy(data, 0, message, 16, data.Length)
        SyncLock m_Clients
            For Each client As TcpClient In m_Clients.ToArray()
                Try
                    client.GetStream().Write(message, 0, message.Length)
                Catch ex As Exception
                    LogError(ex)
                    client.Close()
                    m_Clients.Remove(client)
                End Try
            Next
        End SyncLock
    End Sub

    Private Sub CaptureVideo()
        Dim frames As Integer = 0
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Dim data As DesktopCaptureData = Nothing
        Try
            Dim capture As DesktopCaptureBase = m_Provider.Create(m_Display, m_Settings)
            While m_Running
                If capture.Capture(data, m_Display.GetRectangle()) = DesktopCaptureResult.Success Then
                    frames += 1
                    Send(KIND_VIDEO, data.Width, data.Height, data.Data)
                End If
                If watch.ElapsedMilliseconds >= 1000 Then
                    m_FPS = frames
                    frames = 0
                    watch.Restart()
                End If
            End While
        Catch ex As Exception
            LogError(ex)
        End Try
        m_FPS = 0
    End Sub

    Private Sub CaptureAudio()
        Dim data As New AudioCaptureData
        data.SampleRate = SAMPLE_RATE
        data.Channels = CHANNELS
        ' Room for one second, the most that a capture hands over at once.
        data.Data = Marshal.AllocHGlobal(SAMPLE_RATE * CHANNELS * 4)
        Try
            Using capture As AudioCaptureBase = m_AudioProvider.Create(m_AudioDevice)
                While m_Running
                    If capture.Capture(data) = AudioCaptureResult.Success AndAlso data.Samples > 0 Then
                        Dim samples(data.Samples * data.Channels * 4 - 1) As Byte
                        Marshal.Copy(data.Data, samples, 0, samples.Length)
                        Send(KIND_AUDIO, data.SampleRate, data.Channels, samples)
                    End If
                    Thread.Sleep(20)
                End While
            End Using
        Catch ex As Exception
            LogError(ex)
        Finally
            Marshal.FreeHGlobal(data.Data)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the settings and applies them at once.
    ''' </summary>
    Public Sub UpdateSettings(ByVal s As DesktopSettingsBase)
        s.Save()
        m_Settings = s
        [Stop]()
        Start()
    End Sub

    ''' <summary>
    ''' Closes the listener, drops the clients and ends the capture.
    ''' </summary>
    Public Sub [Stop]()
        m_Running = False
        If m_Listener IsNot Nothing Then
            m_Listener.Stop()
            m_Listener = Nothing
        End If
        SyncLock m_Clients
            For Each client As TcpClient In m_Clients
                client.Close()
            Next
            m_Clients.Clear()
        End SyncLock
        m_VideoThread.Join()
        m_AudioThread.Join()
    End Sub
End Class
