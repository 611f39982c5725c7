Public Class ScreenDisplay
    Inherits DesktopDisplay
    Public Sub New(ByVal index As Integer)
        MyBase.New(index)
    End Sub

    Public Overrides Function GetRectangle() As Rectangle
        Return Screen.AllScreens(m_Index).Bounds
    End Function
End Class
