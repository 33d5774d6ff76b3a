' Holds one language: its file name, the culture derived from it, and the file's sections in read
' order. readLanguage calls setClass at each section header, and setField stores the fields that
' follow in the section opened most recently. getField later finds values by section and field
' name.
Option Strict On
Option Explicit On 

Friend Class clsLanguagesContainer
    Private theCulture As String
    Private theFileName As String
    Private listOfClass As New ArrayList
    Private currentClassItem As clsItem

    Public Property culture() As String
        Get
            Return theCulture
        End Get
        Set(ByVal value As String)
            ' The setter takes the file name, and culture is derived from it.
            ' "UK_ValvaRiaViewer.lng" gives "UK", with spaces removed.
            theFileName = value
            theCulture = getCulture(value)
        End Set
    End Property

    Public ReadOnly Property fileName() As String
        Get
            Return theFileName
        End Get
    End Property

    Public Function getField(ByVal aClass As String, ByVal Field As String) As String
        Dim objClass As clsItem = Nothing
        ' The first section with a matching name wins, so fields under a repeated header are never
        ' reached. An unknown section or field gives "".
        For Each item As clsItem In listOfClass
            If item.ClassName.Equals(aClass) Then
                objClass = item
                Exit For
            End If
        Next
        If Not objClass Is Nothing Then
            Return objClass.getValue(Field)
        Else
            Return ""
        End If
    End Function

    Public Sub setClass(ByVal className As String)
        Dim item As clsItem = New clsItem(className)
        listOfClass.Add(item)
        currentClassItem = item
    End Sub

    Public Sub setField(ByVal fieldName As String, ByVal value As String)
        currentClassItem.setField(fieldName, value)
    End Sub

    Private Function getCulture(ByVal value As String) As String
        Return value.Replace("_ValvaRiaViewer.lng", "").Replace(" ", "")
    End Function
End Class
