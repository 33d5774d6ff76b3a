''' <summary>
''' Holds one rehab code record as four independent string values (key, code, colour and
''' description), each stored and returned exactly as assigned, with no validation, trimming or link
''' between them.
''' </summary>
Public Class TemplateRehabCode
    ''' <summary>
    ''' No constructor sets these fields, so every property returns Nothing on a new instance until
    ''' it is assigned.
    ''' </summary>
    Private m_CodeKey As String
    Private m_Code As String
    Private m_CodeColor As String
    Private m_CodeDesc As String

    Public Property Code() As String
        Get
            Return m_Code
        End Get
        Set(ByVal Value As String)
            m_Code = Value
        End Set
    End Property

    Public Property CodeColor() As String
        Get
            Return m_CodeColor
        End Get
        Set(ByVal Value As String)
            m_CodeColor = Value
        End Set
    End Property

    Public Property CodeDesc() As String
        Get
            Return m_CodeDesc
        End Get
        Set(ByVal Value As String)
            m_CodeDesc = Value
        End Set
    End Property

    Public Property CodeKey() As String
        Get
            Return m_CodeKey
        End Get
        Set(ByVal Value As String)
            m_CodeKey = Value
        End Set
    End Property
End Class
