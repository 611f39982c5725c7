Namespace My
Partial Friend Class MyApplication
    <STAThread()> _
    Friend Shared Sub Main(ByVal Args() As String)
        ' This has to run before any window is created, because Windows Forms throws once the
        ' first window exists.
        Global.System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(UseCompatibleTextRendering)          'Set application styles
        Dim DefaultLanguage As String = CaptureEngine.HAL.CreateSettings().Language     'Set default
        ' US English is tried only when the user's language loads nothing.
        If Lang.LoadLanguages("*.lng", DefaultLanguage) <= 0 AndAlso Lang.LoadLanguages("*.lng", "en-US") <= 0 Then  'Try to load the language file and exit if it fails
            MessageBox.Show("Language file not found, please check the installation.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        My.Application.Run(Args)
    End Sub
End Class
End Namespace
