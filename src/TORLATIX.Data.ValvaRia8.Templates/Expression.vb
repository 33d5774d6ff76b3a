''' <summary>
''' Pairs a name with a string value; TemplateCommon files it under its lowercased name, so the name
''' should be set before the object is added.
''' </summary>
Public Class Expression
    Private m_strName As String
    Private m_strValue As String

    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal value As String)
            m_strName = value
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
