' Stand-in for the Windows Firewall's COM objects HNetCfg.FwPolicy2 and HNetCfg.FWRule, which
' DesktopCapture/Firewall.vb creates with CreateObject. There is no COM here:
' CreateObject makes the class whose ProgId fits. The policy keeps the rules that are added, for
' as long as the process runs.

<ProgId("HNetCfg.FwPolicy2")> Public Class FwPolicy2
    Private Shared ReadOnly m_Rules As New List(Of Object)

    Public ReadOnly Property Rules() As List(Of Object)
        Get
            Return m_Rules
        End Get
    End Property
End Class

<ProgId("HNetCfg.FWRule")> Public Class FWRule
    Public Name As String
    Public ApplicationName As String
    Public Enabled As Boolean
    Public Profiles As Integer
    Public Action As Integer
End Class
