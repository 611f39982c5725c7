Imports CaptureEngine

Public Class frmmain
    Private m_Server As DesktopCaptureServer
    ''' <summary>
    ''' The last error log read by the timer, shown when the status label is clicked.
    ''' </summary>
    Private m_ErrorLog As String = Nothing

    Public Sub New()
        ' Set before InitializeComponent so the form is built in a DPI-aware process.
        CaptureEngine.HAL.SetDPIAware()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub timFPS_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timFPS.Tick
        ' The timer is enabled in the designer, so it can tick while m_Server is still Nothing.
        If m_Server IsNot Nothing Then
            lblFPS.Text = m_Server.FPS & " FPS"
            lblProvider.Text = m_Server.CaptureProvider

            m_ErrorLog = m_Server.ErrorLog
            If Not String.IsNullOrEmpty(m_ErrorLog) Then
                lblStatus.Text = Lang.GetText("ErrorMore", "")
                lblStatus.ForeColor = Color.Red
            Else
                lblStatus.Text = Lang.GetText("Ready", "") & "(" & m_Server.Connections & " " & Lang.GetText("Connections", "") & ")"
            End If
        End If
    End Sub

    Private Sub cmdSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSettings.Click
        If frmSettings.ShowDialog() = DialogResult.OK Then
            m_Server.UpdateSettings(frmSettings.Settings)
        End If
    End Sub

    Private Sub frmmain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Errors while stopping are ignored so closing is never blocked.
        Try
            If m_Server IsNot Nothing Then
                m_Server.Stop()
            End If
        Catch
        End Try
    End Sub

    Private Sub frmmain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            HAL.LoadLibraries()

            ' Runs before the server starts because it may exit this process to relaunch elevated.
            Firewall.CheckFirewall()

            m_Server = New DesktopCaptureServer()
            m_Server.Start()

            If (m_Server.Settings.Minimise) Then
                Me.WindowState = FormWindowState.Minimized
            End If
        Catch ex As Exception
            MsgBox("An error has occurred setting up Desktop Capture" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
            End
        End Try
    End Sub

    Private Sub CheckUpdates()
    End Sub

    Private Sub lblStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblStatus.Click
        If Not String.IsNullOrEmpty(m_ErrorLog) Then
            frmLog.txtLog.Text = m_ErrorLog
            frmLog.ShowDialog()
        End If
    End Sub
End Class
