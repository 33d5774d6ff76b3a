''' <summary>
''' Builds absolute paths from a project folder through a fixed "JointExplorer" folder to section,
''' inspection and observation subfolders, and finds files by name prefix in the current observation
''' folder. Callers set ProjectFolder, SectionFolder and InspectionFolder first.
''' SetListOfObersevations, or ProbeFolders, then scans the inspection folder for numerically named
''' subfolders and puts them into objMyArrayList. The Go methods and MoveOn pick the current
''' ObservationFolder from that list, which the video, photo and statistics path properties and
''' IsValidFolder then read.
''' </summary>
Friend Class clsPathFinder
    Dim sProjectPath As String
    Const sJointExplorerFolderName As String = "JointExplorer"
    Dim sSectionFolder, sInspectionFolder As String
    Dim sObservationFolder As String
    Dim sObservationNumber As String
    Dim objMyArrayList As New clsMyArrayList

    ' usefull sub path to be used when calling some other external function
    Public ReadOnly Property AbsoluteCurrentInsepction() As String
        Get
            ' Joins the parts with the directory separator exactly as stored, so each folder property
            ' should hold a bare name. A part never set joins as an empty string.
            Return sProjectPath & System.IO.Path.DirectorySeparatorChar & sJointExplorerFolderName & System.IO.Path.DirectorySeparatorChar & sSectionFolder & System.IO.Path.DirectorySeparatorChar & sInspectionFolder
        End Get
    End Property
    ' usefull sub path to be used when calling some other external function
    Public ReadOnly Property AbsoluteCurrentObservationFolder() As String
        Get
            ' If ObservationFolder was never set, the result ends with a trailing directory
            ' separator.
            Return sProjectPath & System.IO.Path.DirectorySeparatorChar & sJointExplorerFolderName & System.IO.Path.DirectorySeparatorChar & sSectionFolder & System.IO.Path.DirectorySeparatorChar & sInspectionFolder & System.IO.Path.DirectorySeparatorChar & sObservationFolder
        End Get
    End Property


    Public ReadOnly Property AbsoluteObservationFolders() As String
        Get
            ' Builds the same string as AbsoluteCurrentInsepction.
            Return sProjectPath & System.IO.Path.DirectorySeparatorChar & sJointExplorerFolderName & System.IO.Path.DirectorySeparatorChar & sSectionFolder & System.IO.Path.DirectorySeparatorChar & sInspectionFolder
        End Get
    End Property

    Public Function GetListOfObservationFolders() As String()
        ' Returns the full paths of the folders directly inside the inspection folder.
        ' Directory.GetDirectories throws if that folder does not exist.
        GetListOfObservationFolders = System.IO.Directory.GetDirectories(AbsoluteObservationFolders)
    End Function

    ' usefull sub path to be used when calling some other external function
    Public Property ProjectFolder() As String
        Get
            Return sProjectPath
        End Get
        Set(ByVal Value As String)
            sProjectPath = Value
        End Set
    End Property


    Public Property SectionFolder() As String
        Get
            Return sSectionFolder
        End Get
        Set(ByVal Value As String)
            sSectionFolder = Value
        End Set
    End Property

    Public Property InspectionFolder() As String
        Get
            Return sInspectionFolder
        End Get
        Set(ByVal Value As String)
            sInspectionFolder = Value
        End Set
    End Property

    Public Property ObservationFolder() As String
        Get
            Return sObservationFolder
        End Get
        Set(ByVal Value As String)
            sObservationFolder = Value
        End Set
    End Property

    Public Property ObservationNumber() As String
        Get
            Return sObservationNumber
        End Get
        Set(ByVal Value As String)
            sObservationNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string when every level exists. Otherwise it returns one line per missing
    ''' level. Each check extends the previous path, so one missing level also fails every check
    ''' below it. For example, a missing section folder produces three messages: section, inspection
    ''' and observation.
    ''' </summary>
    Friend Function IsValidFolder() As String
        Dim sPath As String = ""
        Dim sErr As String = ""
        ' sPath starts empty, so the first check tests the project path on its own.
        sPath = sPath & sProjectPath
        If Not System.IO.Directory.Exists(sPath) Then
            sErr = sErr & " Wrong path to the Projects folders " & vbCrLf
        End If
        ' Uses the literal name, which matches sJointExplorerFolderName.
        sPath = sPath & System.IO.Path.DirectorySeparatorChar & "JointExplorer"
        If Not System.IO.Directory.Exists(sPath) Then
            sErr = sErr & " JointExplorer folder doesn't exist " & vbCrLf
        End If

        sPath = sPath & System.IO.Path.DirectorySeparatorChar & sSectionFolder
        If Not System.IO.Directory.Exists(sPath) Then
            sErr = sErr & " The following section folder doesn't exist " & sPath & vbCrLf
        End If

        sPath = sPath & System.IO.Path.DirectorySeparatorChar & sInspectionFolder
        If Not System.IO.Directory.Exists(sPath) Then
            sErr = sErr & " The following inspection folder doesn't exist " & sPath & vbCrLf
        End If

        sPath = sPath & System.IO.Path.DirectorySeparatorChar & sObservationFolder
        If Not System.IO.Directory.Exists(sPath) Then
            sErr = sErr & " The following observation folder doesn't exist " & sPath & vbCrLf
        End If

        IsValidFolder = sErr
    End Function


    Public ReadOnly Property AbsoluteVideoPath() As String
        Get
            ' Gives the full path of the first file whose name begins with "C_", or an empty
            ' string if there is none. The photo and statistics properties below use "P_" and "T_"
            ' in the same way.
            AbsoluteVideoPath = GetFileStartingWith(AbsoluteCurrentObservationFolder, "C_")
        End Get
    End Property

    Public ReadOnly Property AbsolutePhotoPath() As String
        Get
            AbsolutePhotoPath = GetFileStartingWith(AbsoluteCurrentObservationFolder, "P_")
        End Get
    End Property

    Public ReadOnly Property AbsoluteStatisticsPath() As String
        Get
            AbsoluteStatisticsPath = GetFileStartingWith(AbsoluteCurrentObservationFolder, "T_")
        End Get
    End Property

    ''' <summary>
    ''' Only the file name is matched, and the match is case-sensitive. Directory.GetFiles does not
    ''' promise any order, so if several files share the prefix, which one is returned is not
    ''' defined.
    ''' </summary>
    Private Function GetFileStartingWith(ByVal sAbsolutePath As String, ByVal sStart As String) As String
        Try

            Dim oVfileinfo As System.IO.FileInfo
            Dim sFiles() As String
            Dim sFile As String

            Try
                ' An error from GetFiles, such as a missing observation folder, is rethrown to the
                ' caller instead of returning an empty string.
                sFiles = System.IO.Directory.GetFiles(sAbsolutePath)
                For Each sFile In sFiles
                    oVfileinfo = New System.IO.FileInfo(sFile)
                    If oVfileinfo.Name.StartsWith(sStart) Then
                        Return oVfileinfo.FullName
                    End If
                Next
                Return ""

            Catch exc As Exception
                Throw exc
            End Try
        Finally
        End Try
    End Function


    ' get the list of observation for 
    ' the selected insection
    Public Sub SetListOfObersevations()
        Dim iObservationNumber As Integer
        Dim sObservationFolders() As String
        Dim oVfileinfo As System.IO.FileInfo
        Dim sObservationFolder As String
        Try
            ' GetDirectories runs before Clear. If the inspection folder is missing, the exception
            ' leaves the previous list and its position unchanged.
            sObservationFolders = System.IO.Directory.GetDirectories(AbsoluteCurrentInsepction)
            objMyArrayList.Clear()
            For Each sObservationFolder In sObservationFolders
                oVfileinfo = New System.IO.FileInfo(sObservationFolder)
                ' Only subfolders whose name IsNumeric accepts are kept. For example, folders "3",
                ' "10" and "Notes" add "3" and "10".
                If IsNumeric(oVfileinfo.Name) Then
                    iObservationNumber = CInt(oVfileinfo.Name)
                    ' The folder name is stored as it is, so a folder named "007" stays "007".
                    objMyArrayList.add(oVfileinfo.Name)
                End If
            Next
            ' Sorting happens once, after all names are added, so the navigation methods follow
            ' the sorted order.
            objMyArrayList.Sort()
        Catch exc As System.IO.DirectoryNotFoundException
            ' Only DirectoryNotFoundException is caught here. Other I/O exceptions propagate
            ' without being caught.
            Throw exc
        End Try

    End Sub


    ' go over the list of available observations
    Public Sub ProbeFolders()
        ' Rebuilding the list replaces any earlier scan.
        SetListOfObersevations()
    End Sub

    Public Sub GoFirstObservation()
        If objMyArrayList.HasFirst Then
            ' Only the current folder name changes. ObservationNumber is left as it was.
            sObservationFolder = objMyArrayList.GetFirst
        End If
    End Sub

    Public Sub GoNextObservation()
        If objMyArrayList.HasNext Then
            sObservationFolder = objMyArrayList.GetNext
        End If
    End Sub

    Public Sub GoPreviousObservation()
        If objMyArrayList.HasPrevious Then
            sObservationFolder = objMyArrayList.GetPrevious
        End If
    End Sub

    Public Sub GoLastObservation()
        If objMyArrayList.HasLast Then
            sObservationFolder = objMyArrayList.GetLast
        End If
    End Sub

    Public Sub MoveOn()
        If objMyArrayList.HasFirst Then
            ' The current ObservationFolder goes through CInt, so a name that cannot convert to an
            ' integer makes this throw. The folder is then re-read from the list's current item.
            objMyArrayList.MoveOn(CInt(ObservationFolder))
            sObservationFolder = objMyArrayList.GetCurrent
        End If
    End Sub

    ''' <summary>
    ''' This method and the queries below forward the list's position state, so callers can enable
    ''' or disable navigation before they move.
    ''' </summary>
    Function hasNext() As Boolean
        hasNext = objMyArrayList.HasNext
    End Function

    Function hasFirst() As Boolean
        hasFirst = objMyArrayList.HasFirst
    End Function

    Function hasLast() As Boolean
        hasLast = objMyArrayList.HasLast
    End Function

    Function hasPrevious() As Boolean
        hasPrevious = objMyArrayList.HasPrevious
    End Function

    Function IsFirst() As Boolean
        IsFirst = objMyArrayList.IsFirst
    End Function

    Function IsLast() As Boolean
        IsLast = objMyArrayList.IsLast
    End Function

End Class
