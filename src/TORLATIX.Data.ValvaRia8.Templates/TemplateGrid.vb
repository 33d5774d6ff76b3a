''' <summary>
''' Named grid of TemplateField objects, each stored in a Collection under its lowercased FieldName,
''' so name lookups ignore case and index lookups follow insertion order from 1.
''' </summary>
Public Class TemplateGrid

    Private m_strName As String
    Private m_colFields As New Collection

    Public ReadOnly Property Count() As Integer
        Get
            Return m_colFields.Count
        End Get
    End Property

    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal values As String)
            m_strName = values
        End Set
    End Property

    Public Function Fields(Optional ByVal VisibleOnly As Boolean = False) As Collection
        Dim objField As TemplateField
        Dim colFields As New Collection


        If VisibleOnly Then

            For Each objField In m_colFields


                If objField.Visible Then
                    colFields.Add(objField, LCase(objField.StaticData.FieldName))
                End If
            Next

        Else
            ' Returns the grid's own collection, not a copy, so adding or removing through it
            ' changes the grid; only the visible-only branch builds a new collection, with the
            ' same keys.
            colFields = m_colFields
        End If

        Return colFields

    End Function

    Public Function Field(ByVal strName As String) As TemplateField

        ' An unknown name yields a new field with that name as FieldName and Header; it is not
        ' added, so the grid and Count stay unchanged.
        If m_colFields.Contains(strName.ToLower) Then
            Field = m_colFields.Item(strName.ToLower)
        Else
            Dim objField As New TemplateField
            objField.StaticData.FieldName = strName
            objField.StaticData.Header = strName

            Field = objField
        End If
    End Function

    Public Function Field(ByVal index As Integer) As TemplateField

        ' The index is 1-based; 0 or a value above Count raises an exception.
        Field = m_colFields.Item(index)

    End Function

    Public Function FieldExists(ByVal strName As String, ByVal VisibleOnly As Boolean) As Boolean
        Dim objField As TemplateField
        ' A name that is not in the collection returns False.
        If Not m_colFields.Contains(LCase(strName)) Then
            FieldExists = False
            Exit Function
        End If
        objField = m_colFields.Item(LCase(strName))

        ' With VisibleOnly False, any stored field counts, visible or not.
        If VisibleOnly And objField.Visible = False Then
            FieldExists = False
            Exit Function
        End If

        FieldExists = True

    End Function

    Public Sub AddField(ByVal objField As TemplateField)
        ' A second field whose FieldName matches an existing one, ignoring case, raises
        ' ArgumentException because the key is already taken.
        m_colFields.Add(objField, LCase(objField.StaticData.FieldName))

    End Sub

End Class
