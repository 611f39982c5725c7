''' <summary>
''' Tests language loading, the capture server's TCP messages, the button colours and firewall
''' rules, using a second fixed port. Read takes one message from a stream: a 16-byte header holding
''' four Int32 values in BitConverter order (kind, A, B and payload length), then exactly that many
''' payload bytes through ReadBytes. Connect opens a client and polls until the server counts the
''' connection, so the server tests read only after the server has registered the client. Each
''' server test stops the server in Finally.
''' </summary>
Public Class ProgramTests
    Inherits SettingsInTempFolder
    Private Const PORT As Integer = 19400

    <Fact>
    Public Sub LangLoadsTheLanguageFileOrFallsBackToUsEnglish()
        ' No file exists for this language, so nothing loads and GetText returns the given
        ' default.
        Assert.Equal(0, Lang.LoadLanguages("*.lng", "zz-ZZ"))
        Assert.Equal("default", Lang.GetText("NoSuchKey", "default"))
        ' As Main does it: US English when the language loads nothing.
        Assert.True(Lang.LoadLanguages("*.lng", "zz-ZZ") <= 0 AndAlso Lang.LoadLanguages("*.lng", "en-US") > 0)
        ' No space is added before "(0 ", so the en-US text for Ready must end in a space to give
        ' "Ready (0 Connections)".
        Assert.Equal("Ready (0 Connections)", Lang.GetText("Ready", "") & "(0 " & Lang.GetText("Connections", "") & ")")
        Dim own As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "xx-XX.lng")
        ' Two key=value lines give a count of 2, and the trailing space in "Bereit " must survive
        ' loading.
        File.WriteAllText(own, "Ready=Bereit " & vbLf & "Log=Protokoll" & vbLf)
        Try
            Assert.Equal(2, Lang.LoadLanguages("*.lng", "xx-XX"))
            Assert.Equal("Bereit ", Lang.GetText("Ready", ""))
        Finally
            File.Delete(own)
            ' Restores US English for the tests that check English texts.
            Lang.LoadLanguages("*.lng", "en-US")
        End Try
    End Sub

    Private Class Message
        Public Kind, A, B As Integer
        Public Data As Byte()
    End Class

    Private Function Read(ByVal s As NetworkStream) As Message
        ' Kind, A and B are at offsets 0, 4 and 8, and the payload length is at 12.
        Dim header As Byte() = ReadBytes(s, 16)
        Dim m As New Message With {.Kind = BitConverter.ToInt32(header, 0), .A = BitConverter.ToInt32(header, 4), .B = BitConverter.ToInt32(header, 8)}
        m.Data = ReadBytes(s, BitConverter.ToInt32(header, 12))
        Return m
    End Function

    Private Function ReadBytes(ByVal s As NetworkStream, ByVal count As Integer) As Byte()
        ' A length of 0 gives an empty array, and the loop never runs.
        Dim bytes(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            Dim n As Integer = s.Read(bytes, done, count - done)
            ' Read returns 0 only when the peer has closed, so an exception is thrown instead of
            ' looping forever.
            If n = 0 Then
                Throw New EndOfStreamException()
            End If
            done += n
        End While
        Return bytes
    End Function

    Private Function Connect(ByVal server As DesktopCaptureServer) As TcpClient
        Dim client As New TcpClient("127.0.0.1", PORT)
        ' A silent server makes Read fail after 5 seconds instead of hanging the test.
        client.ReceiveTimeout = 5000
        ' Polls for at most 50 × 100 ms, which is 5 seconds.
        For i As Integer = 1 To 50
            If server.Connections = 1 Then
                Exit For
            End If
            Thread.Sleep(100)
        Next
        Assert.Equal(1, server.Connections)
        Return client
    End Function

    <Fact>
    Public Sub ServerSendsFramesThenOnlyAudioOnTheAudioDisplay()
        Dim server As New DesktopCaptureServer()
        server.Settings.Port = PORT
        server.Settings.DisplayName = ""
        server.Start()
        Try
            Assert.Equal("Screen", server.CaptureProvider)
            Dim r As Rectangle = DesktopProviderBase.Create().GetDisplays()(0).GetRectangle()
            Using client As TcpClient = Connect(server)
                Dim m As Message
                Do
                    ' Messages of other kinds may arrive before the first kind 1 message.
                    m = Read(client.GetStream())
                Loop Until m.Kind = 1
                ' The payload carries 4 bytes per pixel, so a 1920×1080 display gives 8,294,400
                ' bytes.
                Assert.Equal({r.Width, r.Height, r.Width * r.Height * 4}, {m.A, m.B, m.Data.Length})
            End Using

            Dim s As DesktopSettingsBase = HAL.CreateSettings()
            s.Port = PORT
            s.DisplayName = "Audio"
            ' UpdateSettings must both switch the provider and save the settings, which the next
            ' two asserts check.
            server.UpdateSettings(s)
            Assert.Equal("AudioOnly", server.CaptureProvider)
            Assert.Equal("Audio", HAL.CreateSettings().DisplayName)
            Using client As TcpClient = Connect(server)
                Dim watch As Stopwatch = Stopwatch.StartNew()
                ' For 1.5 seconds, every message must be kind 2 with A = 48000 and B = 2, and have
                ' a non-empty payload whose length is a multiple of 8.
                While watch.ElapsedMilliseconds < 1500
                    Dim m As Message = Read(client.GetStream())
                    Assert.Equal({2, 48000, 2}, {m.Kind, m.A, m.B})
                    Assert.True(m.Data.Length > 0 AndAlso m.Data.Length Mod 8 = 0)
                End While
            End Using
            Assert.Equal("", server.ErrorLog)
        Finally
            server.Stop()
        End Try
        Dim listener As New TcpListener(IPAddress.Any, PORT)
        listener.Start()
        listener.Stop()
    End Sub

    <Fact>
    Public Sub AServerOnATakenPortLogsTheErrorInsteadOfThrowing()
        Dim taken As New TcpListener(IPAddress.Any, PORT)
        taken.Start()
        Dim server As New DesktopCaptureServer()
        server.Settings.Port = PORT
        Try
            server.Start()
            Assert.NotEqual("", server.ErrorLog)
            ' UpdateSettings is also called on the server that failed to bind, and the test
            ' requires only that it does not throw.
            server.UpdateSettings(server.Settings)
        Finally
            server.Stop()
            taken.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Subclassing the button exposes its m_ colour fields, which the button derives from its back
    ''' colour.
    ''' </summary>
    Private Class ProbeButton
        Inherits UIButton
        Public Function Colors() As Color()
            Return {m_BorderColor, m_TextColor, m_DisabledTextColor}
        End Function
    End Class

    <Fact>
    Public Sub ButtonColoursComeFromItsBackColour()
        Assert.Equal({Color.FromArgb(96, 112, 129), Color.FromArgb(223, 226, 230), Color.FromArgb(128, 141, 154)}, New ProbeButton().Colors())
        ' Black brightened by 1.5 gives 24,24,24 rather than 0, so Brighten is not a plain
        ' multiplication of each channel.
        Assert.Equal(Color.FromArgb(24, 24, 24), UIFramework.Brighten(Color.Black, 1.5F))
    End Sub

    <Fact>
    Public Sub FirewallAddsItsRuleAndAllowsTheExecutablesOtherRules()
        Dim exe As String = "C:\Program Files\DesktopCapture\DesktopCapture.exe"
        Assert.False(Firewall.AppRuleExists("DesktopCapture", exe))
        Dim other As Object = CreateObject("HNetCfg.FWRule")
        other.Name = "Older rule"
        ' The upper-cased path checks that OpenApp matches the executable without regard to case;
        ' in the firewall COM API, Action 0 blocks and 1 allows.
        other.ApplicationName = exe.ToUpper()
        other.Action = 0
        CreateObject("HNetCfg.FwPolicy2").Rules.Add(other)
        Firewall.OpenApp("DesktopCapture", exe)
        Assert.Equal(1, other.Action)
        Assert.True(Firewall.AppRuleExists("DesktopCapture", exe))
        ' A rule counts only when both its name and its path match.
        Assert.False(Firewall.AppRuleExists("Another name", exe))
    End Sub
End Class
