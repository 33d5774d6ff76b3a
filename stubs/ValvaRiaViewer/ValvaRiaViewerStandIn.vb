' Stand-in for the ValvaRiaViewer program (not here). It takes the viewer's command line
' (/P:<project> /mdb/sectionname=<name>; or /P:<project> /S:<startnode>; or /P:<project>), serves the
' IPC contract at ipc://ValvaRiaViewer/Command.rem, and shows each request in its window and appends it
' to ValvaRiaViewer.log beside this program.
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports TORLATIX.IpcChannel.ValvaRiaViewer

Public Class ValvaRiaViewerStandIn
    Inherits MarshalByRefObject
    Implements IValvaRiaViewerSharedLibrary

    Private Shared ms_form As Form
    Private Shared ms_text As TextBox

    Public Sub SetCommandToSearch(ByVal field As String, ByVal value As String, ByVal mdbFullPath As String) _
        Implements IValvaRiaViewerSharedLibrary.SetCommandToSearch
        Report("IPC SetCommandToSearch: " & field & "=" & value & " in " & mdbFullPath)
    End Sub

    Private Shared Sub Report(ByVal line As String)
        IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ValvaRiaViewer.log"), line & Environment.NewLine)
        ms_form.BeginInvoke(New MethodInvoker(Sub() ms_text.AppendText(line & Environment.NewLine)))
    End Sub

    Public Shared Sub Main(ByVal args() As String)
        ms_form = New Form With {.Text = "ValvaRiaViewer (stand-in)", .Width = 640, .Height = 240}
        ms_text = New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill}
        ms_form.Controls.Add(ms_text)
        ' Serves requests once the window is there to show them.
        AddHandler ms_form.Shown, Sub()
                                      Dim props As New Hashtable From {{"portName", "ValvaRiaViewer"}, {"name", "ValvaRiaViewer"}}
                                      ChannelServices.RegisterChannel(New IpcServerChannel(props, Nothing), False)
                                      RemotingConfiguration.RegisterWellKnownServiceType(GetType(ValvaRiaViewerStandIn), "Command.rem", WellKnownObjectMode.Singleton)
                                      Report("Started: " & String.Join(" ", args))
                                  End Sub
        Application.Run(ms_form)
    End Sub
End Class
