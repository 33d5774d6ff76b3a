' Stand-in: the IPC contract of the ValvaRiaViewer program (not here). A running viewer serves an object
' with this interface at ipc://ValvaRiaViewer/Command.rem; the search tool calls it to show a found record.
Namespace TORLATIX.IpcChannel.ValvaRiaViewer
    Public Interface IValvaRiaViewerSharedLibrary
        Sub SetCommandToSearch(ByVal field As String, ByVal value As String, ByVal mdbFullPath As String)
    End Interface
End Namespace
