' Stand-in for the Windows shell file operations behind My.Computer.FileSystem.CopyFile(..., UIOption, UICancelOption)
' and DeleteFile(..., UIOption, RecycleOption), which throw in Mono's Visual Basic runtime. Linked into part 006
' (<Compile Include>), it shadows My.Computer.FileSystem there so the calls stay as written: a copy is done for real
' (asking before it replaces a file, as the shell's dialog does), and a file sent to the Recycle Bin is moved to the
' freedesktop trash ($XDG_DATA_HOME/Trash, by default ~/.local/share/Trash) with its .trashinfo.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO

Namespace My

    Partial Friend Class MyComputer
        Private ReadOnly m_FileSystem As New ShellFileSystem()

        Public Shadows ReadOnly Property FileSystem() As ShellFileSystem
            Get
                Return m_FileSystem
            End Get
        End Property
    End Class

    Friend Class ShellFileSystem

        Public Sub CopyFile(ByVal sourceFileName As String, ByVal destinationFileName As String, ByVal showUI As UIOption, ByVal onUserCancel As UICancelOption)
            If showUI = UIOption.AllDialogs AndAlso File.Exists(destinationFileName) Then
                If MessageBox.Show("The file " & destinationFileName & " already exists. Replace it?", "Copy File", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    If onUserCancel = UICancelOption.ThrowException Then Throw New OperationCanceledException()
                    Return
                End If
            End If
            Microsoft.VisualBasic.FileIO.FileSystem.CopyFile(sourceFileName, destinationFileName, True)
        End Sub

        Public Sub DeleteFile(ByVal file As String, ByVal showUI As UIOption, ByVal recycle As RecycleOption)
            If recycle = RecycleOption.DeletePermanently Then
                Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(file)
                Return
            End If
            Dim sFullPath As String = Path.GetFullPath(file)
            If Not IO.File.Exists(sFullPath) Then Throw New FileNotFoundException("File not found", sFullPath)

            Dim sDataHome As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
            If String.IsNullOrEmpty(sDataHome) Then sDataHome = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".local", "share")
            Dim sFiles As String = Path.Combine(sDataHome, "Trash", "files")
            Dim sInfo As String = Path.Combine(sDataHome, "Trash", "info")
            Directory.CreateDirectory(sFiles)
            Directory.CreateDirectory(sInfo)

            ' A name already in the trash gets a number: a.pdf, a.2.pdf, a.3.pdf ...
            Dim sName As String = Path.GetFileName(sFullPath)
            Dim n As Integer = 1
            While IO.File.Exists(Path.Combine(sInfo, sName & ".trashinfo")) OrElse IO.File.Exists(Path.Combine(sFiles, sName)) OrElse Directory.Exists(Path.Combine(sFiles, sName))
                n += 1
                sName = Path.GetFileNameWithoutExtension(sFullPath) & "." & n & Path.GetExtension(sFullPath)
            End While

            Dim sEscaped As String = String.Join("/", Array.ConvertAll(sFullPath.Split("/"c), AddressOf Uri.EscapeDataString))
            IO.File.WriteAllText(Path.Combine(sInfo, sName & ".trashinfo"), "[Trash Info]" & vbLf & "Path=" & sEscaped & vbLf & "DeletionDate=" & Date.Now.ToString("yyyy-MM-ddTHH:mm:ss") & vbLf)
            IO.File.Move(sFullPath, Path.Combine(sFiles, sName))
        End Sub

    End Class

End Namespace
