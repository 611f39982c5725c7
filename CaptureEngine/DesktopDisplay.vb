Public MustInherit Class DesktopDisplay
    Protected m_Index As Integer

    Public Sub New(ByVal index As Integer)
        m_Index = index
    End Sub

    Public MustOverride Function GetRectangle() As Rectangle

    ''' <summary>
    ''' Numbered from 1, so the first display is "Display 1".
    ''' </summary>
    Public Overridable ReadOnly Property Name() As String
        Get
            Return "Display " & (m_Index + 1)
        End Get
    End Property
End Class
