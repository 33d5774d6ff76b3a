''' <summary>
''' Colour entry with a level, a button caption and two texts. The values are stored as given, and
''' nothing here links Level to Color or checks their range.
''' </summary>
Public Class TemplateColorDefinition

    Private m_Color As Long
    Public Property Color() As Long
        Get
            Return m_Color
        End Get
        Set(ByVal value As Long)
            m_Color = value
        End Set
    End Property

    Private m_Level As String
    Public Property Level() As String
        Get
            Return m_Level
        End Get
        Set(ByVal value As String)
            m_Level = value
        End Set
    End Property

    Private m_Caption As String
    Public Property Caption() As String
        Get
            Return m_Caption
        End Get
        Set(ByVal value As String)
            m_Caption = value
        End Set
    End Property

    Private m_TextA As String
    Public Property TextA() As String
        Get
            Return m_TextA
        End Get
        Set(ByVal value As String)
            m_TextA = value
        End Set
    End Property


    Private m_TextB As String
    Public Property TextB() As String
        Get
            Return m_TextB
        End Get
        Set(ByVal value As String)
            m_TextB = value
        End Set
    End Property

   
End Class
