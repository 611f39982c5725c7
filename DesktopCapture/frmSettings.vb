''' <summary>
''' Edits the settings. Each time it opens it shows the settings in force; OK closes it with
''' DialogResult.OK and Settings gives the edited settings, Cancel changes nothing.
''' </summary>
Public Class frmSettings
    Private m_Settings As DesktopSettingsBase

    Public ReadOnly Property Settings() As DesktopSettingsBase
        Get
            Return m_Settings
        End Get
    End Property

    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The server saves the settings that it applies, so the kept ones are those in force.
        m_Settings = HAL.CreateSettings()
        cboDisplay.Items.Clear()
        For Each p As DesktopProviderBase In DesktopCaptureServer.GetProviders()
            For Each d As DesktopDisplay In p.GetDisplays()
                cboDisplay.Items.Add(d.Name)
            Next
        Next
        cboAudio.Items.Clear()
        For Each d As AudioDevice In AudioProviderBase.Create().GetDevices()
            cboAudio.Items.Add(d.Name)
        Next
        ' A name that matches none shows the first, as the server falls back to it.
        cboDisplay.SelectedIndex = Math.Max(0, cboDisplay.Items.IndexOf(m_Settings.DisplayName))
        cboAudio.SelectedIndex = Math.Max(0, cboAudio.Items.IndexOf(m_Settings.AudioDeviceName))
        nudPort.Value = m_Settings.Port
        chkMinimise.Checked = m_Settings.Minimise
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        m_Settings.DisplayName = cboDisplay.Text
        m_Settings.AudioDeviceName = cboAudio.Text
        m_Settings.Port = nudPort.Value
        m_Settings.Minimise = chkMinimise.Checked
    End Sub
End Class
