''' <summary>
''' Keeps Expression objects in a Collection keyed by lowercased name, so lookup ignores case; a
''' duplicate name on add, or an unknown name on lookup, raises ArgumentException.
''' </summary>
Public Class TemplateCommon

    Private m_colExpressions As New Collection

    Public Sub AddExpression(ByVal objExpression As Expression)
        m_colExpressions.Add(objExpression, LCase(objExpression.Name))
    End Sub


    Public Function Expression(ByVal strName As String) As Expression
        Expression = m_colExpressions(strName.ToLower)
    End Function

    Public Sub Clear()
        CollectionClear(m_colExpressions)
    End Sub

End Class
