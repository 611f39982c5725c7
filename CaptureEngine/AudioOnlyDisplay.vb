''' <summary>
''' Display named "Audio" with an empty rectangle, so it offers no screen area to capture.
''' </summary>
Public Class AudioOnlyDisplay
    Inherits DesktopDisplay
    Public Sub New()
        MyBase.New(0)
    End Sub

    Public Overrides Function GetRectangle() As Rectangle
        Return Rectangle.Empty
    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Audio"
        End Get
    End Property


End Class
