''' <summary>
''' Holds the texts of one language, grouped by the name of the form or class they belong to. A
''' loader calls setClass to open a group and then setField for each entry, which goes into the
''' group opened last. getField looks a text up by group and field name and returns an empty string
''' when either one is missing.
''' </summary>
Public Class ClsLanguageContainer

    Dim theCulture, theFileName As String
    Dim listOfClass As New ArrayList
    Dim currentClassItem As ClassItem

    Public Property culture() As String
        Get
            Return theCulture
        End Get
        Set(ByVal Value As String)
            ' The raw file name is kept and the culture is derived from it. For example,
            ' "en_ValvaRiaPDFViewer.lng" gives "en", with spaces removed.
            theFileName = Value
            theCulture = getCulture(Value)
        End Set
    End Property

    Public ReadOnly Property fileName() As String
        Get
            Return theFileName
        End Get
    End Property

    Private Function getCulture(ByVal value As String) As String
        Return value.Replace("_ValvaRiaPDFViewer.lng", "").Replace(" ", "")
    End Function


    ''' <summary>
    ''' The search is linear and case-sensitive. The first group with a matching name wins, so
    ''' entries in a later group with the same name are never read.
    ''' </summary>
    Public Function getField(ByVal aClass As String, ByVal Field As String) As String
        Dim theClass As ClassItem = Nothing
        Dim aClassItem As ClassItem

        For Each aClassItem In listOfClass
            If aClassItem.ClassName.Equals(aClass) Then
                theClass = aClassItem
                Exit For
            End If
        Next

        If Not theClass Is Nothing Then
            Return theClass.getValue(Field)
        Else
            Return ""
        End If
    End Function

    Public Sub setClass(ByVal className As String)
        Dim aClassItem As New ClassItem(className)
        listOfClass.Add(aClassItem)
        currentClassItem = aClassItem
    End Sub

    ''' <summary>
    ''' This needs an earlier setClass call; before one, currentClassItem is Nothing and this call
    ''' throws.
    ''' </summary>
    Public Sub setField(ByVal fieldName As String, ByVal value As String)
        currentClassItem.setField(fieldName, value)
    End Sub

End Class

Public Class ClassItem
    Dim ht As New Hashtable
    Dim TheClassName As String

    Public ReadOnly Property ClassName() As String
        Get
            Return TheClassName
        End Get
    End Property

    Public Sub New(ByVal aClasseName As String)
        TheClassName = aClasseName
    End Sub

    Public Sub setField(ByVal fieldName As String, ByVal value As String)
        ' Hashtable.Add throws on a duplicate field name within one group, and field names are
        ' matched case-sensitively.
        ht.Add(fieldName, value)
    End Sub

    Public Function getValue(ByVal filedName As String) As String
        If ht.Contains(filedName) Then
            Return ht.Item(filedName).ToString
        Else
            Return ""
        End If
    End Function
End Class
