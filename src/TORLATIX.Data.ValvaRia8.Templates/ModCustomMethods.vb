''' <summary>
''' Shared helpers for the template classes: a case-insensitive substring test, a routine that
''' empties a Visual Basic Collection, and a name lookup over collections that hold template static
''' fields and grids.
''' </summary>
Module ModCustomMethods

    Function StrContains(ByVal source As String, ByVal valueToSearch As String) As Boolean
        ' InStr returns the 1-based position of the match or 0, and CompareMethod.Text ignores
        ' case, so "Abc" contains "bC".
        Return InStr(source, valueToSearch, CompareMethod.Text) <> 0
    End Function

    'Remove all elements from a collection
    Sub CollectionClear(ByRef collection As Collection)
        With collection
            Dim i As Integer
            ' Removing from the last index down leaves the indexes of the items still to be
            ' removed unchanged; counting up would shift the remaining items and run past the end.
            For i = .Count To 1 Step -1
                collection.Remove(i)
            Next
        End With
    End Sub

    'Helper Function, that lets you check for "Key=value" using a collection
    '------------------------------------------------------------------------
    Function CollectionContains(ByRef collection As Collection, Optional ByVal Key As String = "") As Boolean
        Dim index As Integer

        ' Both sides are lowercased, so the match ignores case; items that are neither
        ' TemplateStaticField nor TemplateGrid are skipped, and if none matches the function ends
        ' with its default result, False.
        If Not Key Is Nothing Then Key = Key.ToLower
        'Loop through collection
        With collection
            For index = 1 To .Count

                If TypeOf (collection.Item(index)) Is TemplateStaticField Then

                    Dim objStaticField As TemplateStaticField
                    objStaticField = collection.Item(index)
                    If (Key.Equals(objStaticField.FieldName.ToLower)) Then
                        Return True
                    End If
                ElseIf TypeOf (collection.Item(index)) Is TemplateGrid Then
                    Dim objGridField As TemplateGrid
                    objGridField = collection.Item(index)
                    If (Key.Equals(objGridField.Name.ToLower)) Then
                        Return True
                    End If
                End If
            Next index
        End With
    End Function

End Module
