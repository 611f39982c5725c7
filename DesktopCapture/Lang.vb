''' <summary>
''' The texts of the user interface, loaded from language files of key=text lines. Texts keep
''' their spaces.
''' </summary>
Public Class Lang
    Private Shared m_Texts As New Dictionary(Of String, String)

    ''' <summary>
    ''' Loads the texts of the file named after the language (en-US.lng for "en-US") among the
    ''' files beside the program that match the pattern, and returns how many it loaded.
    ''' </summary>
    Public Shared Function LoadLanguages(ByVal pattern As String, ByVal language As String) As Integer
        Dim count As Integer = 0
        For Each file As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, pattern)
            If String.Equals(Path.GetFileNameWithoutExtension(file), language, StringComparison.OrdinalIgnoreCase) Then
                For Each line As String In IO.File.ReadAllLines(file)
                    Dim i As Integer = line.IndexOf("="c)
                    If i > 0 Then
                        m_Texts(line.Substring(0, i)) = line.Substring(i + 1)
                        count += 1
                    End If
                Next
            End If
        Next
        Return count
    End Function

    Public Shared Function GetText(ByVal key As String, ByVal defaultText As String) As String
        Dim text As String = Nothing
        If m_Texts.TryGetValue(key, text) Then
            Return text
        End If
        Return defaultText
    End Function
End Class
