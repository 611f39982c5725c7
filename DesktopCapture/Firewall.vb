Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Devices
Imports System.Runtime.InteropServices
Imports System.Security.Principal

''' <summary>
''' Manages the Windows Firewall rule that lets this program's executable accept network
''' traffic.
''' </summary>
Public Class Firewall
    Private Const NET_FW_IP_PROTOCOL_UDP As Integer = 17
    Private Const NET_FW_IP_PROTOCOL_TCP As Integer = 6

    Private Const NET_FW_SCOPE_ALL As Integer = 0
    Private Const NET_FW_SCOPE_LOCAL_SUBNET As Integer = 1
    Private Const NET_FW_SCOPE_CUSTOM As Integer = 2

    Private Const NET_FW_ACTION_ALLOW As Integer = 1
    Private Const NET_FW_ACTION_BLOCK As Integer = 0

    ''' <summary>
    ''' Matches on the exact rule name and a case-insensitive executable path. Rules with no
    ''' application path are skipped, and a missing rules collection counts as no rule.
    ''' </summary>
    Public Shared Function AppRuleExists(ByVal name As String, ByVal filename As String) As Boolean
        filename = filename.ToLower()

        Dim rules As Object = CreateObject("HNetCfg.FwPolicy2").Rules

        If rules IsNot Nothing Then
            For Each r As Object In rules
                Dim rName As String = r.Name
                Dim rFilename As String = r.ApplicationName

                If rFilename IsNot Nothing Then
                    rFilename = rFilename.ToLower()

                    If rName = name And rFilename = filename Then
                        Return True
                    End If
                End If
            Next
            Return False
        Else
            Return False
        End If
    End Function

    Public Shared Sub OpenApp(ByVal name As String, ByVal filename As String)
        ' Allow any existing rules for this application
        Dim rules As Object = CreateObject("HNetCfg.FwPolicy2").Rules

        If rules IsNot Nothing Then
            For Each r As Object In rules
                Dim rFilename As String = r.ApplicationName

                If rFilename IsNot Nothing Then
                    ' Any existing rule for this executable is switched to allow, whatever its
                    ' name.
                    If rFilename.ToLower() = filename.ToLower() Then
                        r.Action = NET_FW_ACTION_ALLOW
                    End If
                End If
            Next

            ' A new named rule is always added as well, because CheckFirewall only calls this
            ' when no rule with this name and path exists.
            Dim rule As Object = CreateObject("HNetCfg.FWRule")
            rule.Name = name
            rule.ApplicationName = filename
            rule.Enabled = True
            ' Every profile bit is set, so the rule applies in all network profiles.
            rule.Profiles = Int32.MaxValue
            rule.Action = NET_FW_ACTION_ALLOW

            rules.Add(rule)
        End If

    End Sub

    ''' <summary>
    ''' Any failure is ignored, so startup goes on without a rule.
    ''' </summary>
    Public Shared Sub CheckFirewall()
        Try
            Dim dcName As String = "DesktopCapture"
            Dim dcLocation As String = System.Reflection.Assembly.GetExecutingAssembly().Location

            If Not AppRuleExists(dcName, dcLocation) Then
                If Not IsElevated() Then
                    Try
                        ' Try relaunching elevated
                        If My.Application.CommandLineArgs.Count = 0 Then
                            Dim procStartInfo As New ProcessStartInfo()
                            procStartInfo.UseShellExecute = True
                            procStartInfo.FileName = dcLocation
                            procStartInfo.Verb = "runas"
                            procStartInfo.Arguments = "elevated"

                            Process.Start(procStartInfo)
                            ' The unelevated instance ends here. If the elevation prompt is
                            ' declined, Process.Start throws and this instance keeps running.
                            Environment.Exit(0)
                        End If
                    Catch
                    End Try
                Else
                    OpenApp(dcName, dcLocation)
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Treated as elevated when the token's owner SID differs from the user SID.
    ''' </summary>
    Private Shared Function IsElevated() As Boolean
        Dim wid As WindowsIdentity = WindowsIdentity.GetCurrent()

        Return wid.Owner <> wid.User
    End Function

End Class
