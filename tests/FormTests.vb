''' <summary>
''' Tests for the main window and its dialogs, which put the window in a known state by first saving
''' US English texts and fixed settings through HAL.CreateSettings. Pump keeps the message loop
''' running while a test waits, so the window's timers and events can update the labels. WithDialog
''' starts a Windows Forms timer before running an action that opens a modal dialog, and the timer's
''' tick answers that dialog on the UI thread. Each test closes the window and checks what happened
''' to the listening port.
''' </summary>
Public Class FormTests
    Inherits SettingsInTempFolder
    ''' <summary>
    ''' A different port from the one ProgramTests uses.
    ''' </summary>
    Private Const PORT As Integer = 19500

    Public Sub New()
        Lang.LoadLanguages("*.lng", "en-US")
        Dim s As DesktopSettingsBase = HAL.CreateSettings()
        s.Port = PORT
        ' The first test expects an empty name to come up as "Display 1" with the Screen provider.
        s.DisplayName = ""
        s.Minimise = False
        s.Save()
    End Sub

    ''' <summary>
    ''' Sleeps in 10 ms steps and calls DoEvents between them, so form timers and events still fire
    ''' during the wait, which a single Sleep would block.
    ''' </summary>
    Private Sub Pump(ByVal milliseconds As Integer)
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While watch.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' Runs open, and answers the dialog of type T that it shows.
    ''' </summary>
    Private Sub WithDialog(Of T As Form)(ByVal open As Action, ByVal answer As Action(Of T))
        ' open() stays inside the modal dialog's own message loop until the dialog closes, so only
        ' a tick of this UI-thread timer can reach the dialog and answer it.
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is T AndAlso f.Visible Then
                                           ' Stopped before answer runs, so a tick raised while
                                           ' answer pumps messages cannot answer the same dialog
                                           ' twice.
                                           timer.Stop()
                                           answer(f)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        open()
        timer.Dispose()
    End Sub

    <Fact>
    Public Sub MainWindowShowsTheStatusAppliesSettingsAndStopsOnClose()
        Using frm As New frmmain()
            frm.Show()
            Pump(2500)
            Assert.Equal("Ready (0 Connections)", frm.lblStatus.Text)
            Assert.Equal("Screen", frm.lblProvider.Text)
            Assert.Matches("^[1-9][0-9]* FPS$", frm.lblFPS.Text)

            ' Picking Audio and then cancelling must leave the setting unchanged, which the second
            ' dialog checks with "Display 1".
            WithDialog(Of frmSettings)(AddressOf frm.cmdSettings.PerformClick, Sub(d)
                                                                                  d.cboDisplay.SelectedItem = "Audio"
                                                                                  d.cmdCancel.PerformClick()
                                                                              End Sub)
            WithDialog(Of frmSettings)(AddressOf frm.cmdSettings.PerformClick, Sub(d)
                                                                                  Assert.Equal("Display 1", d.cboDisplay.SelectedItem)
                                                                                  d.cboDisplay.SelectedItem = "Audio"
                                                                                  d.chkMinimise.Checked = True
                                                                                  d.cmdOK.PerformClick()
                                                                              End Sub)
            ' Waits for the window to apply the saved settings: the provider switches to
            ' AudioOnly, the frame rate falls to 0, and Minimise is kept.
            Pump(2500)
            Assert.Equal("AudioOnly", frm.lblProvider.Text)
            Assert.Equal("0 FPS", frm.lblFPS.Text)
            Assert.True(HAL.CreateSettings().Minimise)
            frm.Close()
        End Using
        ' Start throws if the port is still bound, so this proves that closing the window released
        ' the port.
        Dim listener As New TcpListener(IPAddress.Any, PORT)
        listener.Start()
        listener.Stop()
    End Sub

    <Fact>
    Public Sub ATakenPortTurnsTheStatusRedAndAClickShowsTheLog()
        ' Holds the port before the window opens, so the server inside it cannot bind the port.
        Dim taken As New TcpListener(IPAddress.Any, PORT)
        taken.Start()
        Try
            Using frm As New frmmain()
                frm.Show()
                Pump(1500)
                Assert.Equal("Error (click for more)", frm.lblStatus.Text)
                Assert.Equal(Color.Red, frm.lblStatus.ForeColor)
                Dim log As String = Nothing
                ' Control.OnClick is protected, so reflection calls it on the label to raise the
                ' label's Click event.
                WithDialog(Of frmLog)(Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm.lblStatus, {EventArgs.Empty}),
                                      Sub(d)
                                          log = d.txtLog.Text
                                          d.Close()
                                      End Sub)
                Assert.NotEqual("", log)
                frm.Close()
            End Using
        Finally
            ' In Finally so the port is freed even when an assertion fails.
            taken.Stop()
        End Try
    End Sub
End Class
