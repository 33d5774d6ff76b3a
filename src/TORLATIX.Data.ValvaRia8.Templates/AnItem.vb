''' <summary>
''' Holds a key string and a value string, set either through the two-argument constructor or the
''' properties; the parameterless constructor leaves both Nothing, and neither value is checked or
''' trimmed.
''' </summary>
Public Class AnItem

    Private m_strKey As String
    Private m_strValue As String

    Sub New()
    End Sub

    Sub New(ByVal strKey As String, ByVal strValue As String)
        m_strKey = strKey
        m_strValue = strValue
    End Sub

    Public Property Key() As String
        Get
            Return m_strKey
        End Get
        Set(ByVal value As String)
            m_strKey = value
        End Set
    End Property

    Public Property value() As String
        Get
            Return m_strValue
        End Get
        Set(ByVal value As String)
            m_strValue = value
        End Set
    End Property

End Class
