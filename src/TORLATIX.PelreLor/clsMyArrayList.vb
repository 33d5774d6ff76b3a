''' <summary>
''' Holds numeric strings with a 1-based cursor, where 1 is the first entry and 0 means none is
''' selected. GetFirst, GetNext, GetPrevious and GetLast move the cursor and return the entry under
''' it; the Has and Is queries test its position. MoveOn places the cursor on the entry equal to a
''' number, or on 0 when none matches, and there GetCurrent returns "?". The Get methods check no
''' bounds: on an empty list, or past either end, ArgumentOutOfRangeException is thrown.
''' </summary>
Friend Class clsMyArrayList
    Private index As Integer = 1
    Private container As ArrayList = New ArrayList
    Public Sub Clear()
        container.Clear()
        index = 1
    End Sub

    Public Sub add(ByVal data As String)
        container.Add(data)
    End Sub

    Public Function GetFirst() As String
        index = 1
        Return CStr(container.Item(0))
    End Function

    Public Function GetNext() As String
        index += 1
        Return CStr(container.Item(index - 1))
    End Function

    Public Function GetPrevious() As String
        index -= 1
        Return CStr(container.Item(index - 1))
    End Function

    Public Function GetLast() As String
        index = container.Count
        Return CStr(container.Item(index - 1))
    End Function

    Public Function GetCurrent() As String
        If index > 0 Then
            Return CStr(container.Item(index - 1))
        Else
            Return "?"
        End If
    End Function

    Public Function HasPrevious() As Boolean
        Return Count > 0 And (index - 1) > 0
    End Function

    Public Function HasNext() As Boolean
        Return (Count > 0 And (index + 1) <= Count)
    End Function

    Public Function HasFirst() As Boolean
        Return Count > 0
    End Function

    Public Function HasLast() As Boolean
        Return HasFirst()
    End Function

    Public Function IsLast() As Boolean
        Return container.Count = index
    End Function

    Public Function IsFirst() As Boolean
        Return index <= 1
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return container.Count
        End Get
    End Property

    ''' <summary>
    ''' Sorting compares the entries as numbers, so "9" sorts before "10".
    ''' </summary>
    Public Sub Sort()
        container.Sort(System.Collections.Generic.Comparer(Of String).Create(Function(a, b) CInt(a).CompareTo(CInt(b))))
    End Sub

    Public Sub MoveOn(ByVal ivalToSearch As Integer)
        index = getIndexOf(ivalToSearch)
    End Sub

    Private Function getIndexOf(ByVal ival As Integer) As Integer
        For i As Integer = 0 To container.Count - 1
            ' Entries are compared as numbers, so "07" matches 7, and the first equal entry wins.
            ' A non-numeric entry throws InvalidCastException.
            If CInt(container(i)) = ival Then
                Return i + 1
            End If
        Next
        Return 0
    End Function
End Class
