Imports System.IO
Imports System.Collections.Specialized

Public Class ClsFileSearch

    Private sFileExtention As String
    Private sDirectory As String
    Private PathCollection As StringCollection

    Public Function Search(ByVal sFullPathDirectory As String, ByVal sFileExtention As String) As StringCollection
        ' Upper-casing here and on each file's extension makes the match case-insensitive. The
        ' argument needs its leading dot, since Extension includes it: ".pdf" becomes ".PDF" and
        ' matches "a.Pdf".
        sFileExtention = sFileExtention.ToUpper()
        ' PathCollection is a shared field that the recursion appends to, so it is reset on every
        ' call. Otherwise paths from an earlier search would carry over.
        PathCollection = New StringCollection()
        If Directory.Exists(sFullPathDirectory) Then
            Me.sFileExtention = sFileExtention
            PathCollection = New StringCollection()
            SearchRecursiveFiles(sFullPathDirectory, sFileExtention)
        End If
        ' A missing directory gives an empty collection, never Nothing, so callers can read Count
        ' directly.
        Return PathCollection
    End Function

    Private Function SearchRecursiveFiles(ByVal path As String, ByVal sFileExtention As String) As Boolean
        Dim di As New DirectoryInfo(path)
        Dim sfilePath As FileSystemInfo
        ' Every subdirectory is searched recursively, so files at any depth are collected.
        For Each sfilePath In di.GetFileSystemInfos
            ' Attributes is a flag set, so masking keeps only the Directory bit. A hidden or
            ' read-only folder still recurses.
            If (sfilePath.Attributes And FileAttributes.Directory) = FileAttributes.Directory Then
                SearchRecursiveFiles(sfilePath.FullName, sFileExtention)
            Else
                If sfilePath.Extension.ToUpper.Equals(sFileExtention) Then
                    PathCollection.Add(sfilePath.FullName)
                End If
            End If
        Next
        ' The result is only ever True. The found paths reach the caller through PathCollection
        ' instead.
        Return (True)
    End Function
End Class
