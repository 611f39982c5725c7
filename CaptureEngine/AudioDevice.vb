''' <summary>
''' Describes one audio source by a name and two flags, loopback and null. The constructor sets
''' them, read-only properties expose them, and subclasses can still change the protected fields.
''' </summary>
Public MustInherit Class AudioDevice
    Public Const NULL_NAME As String = "Silence"
    Public Const LOOPBACK_NAME As String = "Loopback"

    ''' <summary>
    ''' Values are stored as given, and nothing here checks that a null device is named NULL_NAME.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal loopback As Boolean, ByVal null As Boolean)
        m_Name = name
        m_Loopback = loopback
        m_Null = null
    End Sub

    Protected m_Name As String
    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property
    Protected m_Loopback As Boolean
    Public ReadOnly Property Loopback() As Boolean
        Get
            Return m_Loopback
        End Get
    End Property
    Protected m_Null As Boolean
    Public ReadOnly Property Null() As Boolean
        Get
            Return m_Null
        End Get
    End Property
End Class
