''' <summary>
''' The program's settings, kept as name=value lines in one file in the user's application-data
''' folder. HAL.CreateSettings loads them; fields missing from the file keep their defaults.
''' </summary>
Public Class DesktopSettingsBase
    Public Language As String = CultureInfo.CurrentUICulture.Name
    Public Minimise As Boolean = False
    ' A name that matches no display or device selects the first screen or Silence.
    Public DisplayName As String = ""
    Public AudioDeviceName As String = AudioDevice.NULL_NAME
    Public Port As Integer = 9000

    Private Shared ReadOnly Property FileName() As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DesktopCapture.settings")
        End Get
    End Property

    Friend Sub Load()
        If Not File.Exists(FileName) Then
            Return
        End If
        For Each line As String In File.ReadAllLines(FileName)
            Dim i As Integer = line.IndexOf("="c)
            If i > 0 Then
                Dim f As Reflection.FieldInfo = GetType(DesktopSettingsBase).GetField(line.Substring(0, i))
                If f IsNot Nothing Then
                    f.SetValue(Me, Convert.ChangeType(line.Substring(i + 1), f.FieldType, CultureInfo.InvariantCulture))
                End If
            End If
        Next
    End Sub

    Public Sub Save()
        Dim lines As New List(Of String)
        For Each f As Reflection.FieldInfo In GetType(DesktopSettingsBase).GetFields()
            lines.Add(f.Name & "=" & Convert.ToString(f.GetValue(Me), CultureInfo.InvariantCulture))
        Next
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        File.WriteAllLines(FileName, lines)
    End Sub
End Class
