' Holds one named section of a language file as field-to-value text pairs, filled while the file
' is read and queried by field name.
Option Strict On



Friend Class clsItem
    Private objHt As Hashtable
    Private TheClassName As String

    Public ReadOnly Property ClassName() As String
        Get
            Return TheClassName
        End Get
    End Property

    Public Sub New(ByVal aClasseName As String)
        objHt = New Hashtable
        TheClassName = aClasseName
    End Sub

    Public Sub setField(ByVal fieldName As String, ByVal value As String)
        ' Keys compare case-sensitively, so "Title" and "title" are separate fields.
        objHt.Add(fieldName, value)
    End Sub

    Public Function getValue(ByVal filedName As String) As String
        If objHt.Contains(filedName) Then
            Return objHt(filedName).ToString
        Else
            Return ""
        End If
    End Function
End Class
