''' <summary>
''' Wraps a TemplateStaticField with display settings for one use: editable and visible flags, a
''' position, and a field size string that falls back to "0.05" when unset.
''' </summary>
Public Class TemplateField

    ''' <summary>
    ''' Created with the field, so StaticData is never Nothing unless a caller assigns Nothing;
    ''' TemplateGrid reads FieldName through it.
    ''' </summary>
    Private m_objStaticData As New TemplateStaticField

    Public Property StaticData() As TemplateStaticField
        Get
            StaticData = m_objStaticData
        End Get
        Set(ByVal Value As TemplateStaticField)
            m_objStaticData = Value
        End Set
    End Property


    Private m_blnEditable As Boolean
    Public Property Editable() As Boolean
        Get
            Editable = m_blnEditable
        End Get
        Set(ByVal value As Boolean)
            m_blnEditable = value
        End Set
    End Property

    Private m_blnVisible As Boolean
    Public Property Visible() As Boolean
        Get
            Visible = m_blnVisible
        End Get
        Set(ByVal value As Boolean)
            m_blnVisible = value
        End Set
    End Property

    Private m_intPosition As Integer
    Public Property Position() As Integer
        Get
            Position = m_intPosition
        End Get
        Set(ByVal value As Integer)
            m_intPosition = value
        End Set
    End Property

    Private m_strFieldSize As String
    Public Property FieldSize() As String
        Get
            ' Len of Nothing or of an empty string is 0, which converts to False, so both fall
            ' back to "0.05"; any stored text is returned as given, not parsed.
            If Len(m_strFieldSize) Then
                FieldSize = m_strFieldSize
            Else
                FieldSize = "0.05"
            End If
        End Get
        Set(ByVal value As String)
            m_strFieldSize = value
        End Set
    End Property

    Private Function needPointToComma(ByVal value As String) As String

        ' Rewrites the decimal separator to the current culture's, so "0.05" becomes "0,05" under
        ' a comma culture; a culture with any other separator gets the text back unchanged.
        If System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator.Equals(",") Then
            Return value.Replace(".", ",")
        ElseIf System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator.Equals(".") Then
            Return value.Replace(",", ".")
        End If
        Return value
    End Function

End Class
