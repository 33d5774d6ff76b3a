' Tests of part 012, the viewer search tool: its four jobs as a user starts them, then the rules they rest on.
' Each test builds a tree of projects with stand-in databases (the Jet stand-in's text format) and the
' tool's INI file under its own $XDG_CONFIG_HOME. The viewer is played by a script that records its
' arguments, or by an IPC server in this process that records the calls.
Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports NUnit.Framework
Imports TORLATIX.IpcChannel.ValvaRiaViewer
Imports ValvaRiaViewerSearch

''' <summary>
''' The remoting runtime creates this object as a singleton, so the test cannot reach the instance;
''' the calls are kept in a shared list instead.
''' </summary>
Public Class RecordingViewer
    Inherits MarshalByRefObject
    Implements IValvaRiaViewerSharedLibrary
    Public Shared Calls As New List(Of String)
    Public Sub SetCommandToSearch(ByVal field As String, ByVal value As String, ByVal mdbFullPath As String) Implements IValvaRiaViewerSharedLibrary.SetCommandToSearch
        ' Remoting calls arrive on a channel thread, hence the lock.
        SyncLock Calls
            Calls.Add(field & "|" & value & "|" & mdbFullPath)
        End SyncLock
    End Sub
End Class

''' <summary>
''' STA is needed for the Windows Forms controls. The tests cannot run in parallel because they
''' change process-wide environment variables, the current directory and the shared call list.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class ViewerSearchTests
    Private m_root, m_ini, m_viewer, m_argsFile As String
    Private m_form As frmViewerSearch

    <SetUp>
    Public Sub SetUp()
        m_root = Path.Combine(Path.GetTempPath(), "viewersearch-" & Guid.NewGuid.ToString("N"))
        ' Rows are S_ID|S_SECTIONNAME|S_STARTNODE. In P2, row 8 has an empty section name and
        ' start node K9, and only P2_viewer.mdb holds A-200-V.
        WriteDb("Area1/P1/DB/P1.mdb", "1|Z1|M1", "2|Z2|M2")
        WriteDb("Area2/P2/DB/P2.mdb", "7|A-200|K7", "8||K9")
        WriteDb("Area2/P2/DB/P2_viewer.mdb", "70|A-200-V|K7")
        ' Points XDG_CONFIG_HOME into this test's root; m_ini is where the tool's INI file is
        ' expected below it.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(m_root, "cfg"))
        m_ini = Path.Combine(m_root, "cfg", "TORLATIX", "ValvaRiaViewerSearch", "Search.ini")
        m_argsFile = Path.Combine(m_root, "viewer-args.txt")
        ' The script appends its arguments as one line per start, so the line count equals the
        ' number of viewer starts.
        m_viewer = WriteScript("viewer.sh", "echo ""$@"" >> '" & m_argsFile & "'")
        ' Two roots separated by ";", ViewerMDBOnly off, and a field map of KEY=COLUMN pairs
        ' separated by ";".
        WriteIni(Root("Area1") & ";" & Root("Area2"), "False", "MANHOLE=S_STARTNODE;SECTIONNAME=S_SECTIONNAME")
        Environment.CurrentDirectory = TestContext.CurrentContext.TestDirectory
    End Sub

    <TearDown>
    Public Sub TearDown()
        If m_form IsNot Nothing Then
            If Not m_form.IsDisposed Then m_form.Dispose()
            ' The form holds a registered IPC channel; unregistering it lets the next test's form
            ' register again.
            ChannelServices.UnregisterChannel(m_form.m_oIpc)
            m_form = Nothing
        End If
        Directory.Delete(m_root, True)
    End Sub

    ' ---- helpers ----
    Private Function Root(ByVal relative As String) As String
        Return Path.Combine(m_root, relative)
    End Function

    ''' <summary>A stand-in .mdb: table S_T, rows given as "S_ID|S_SECTIONNAME|S_STARTNODE".</summary>
    Private Sub WriteDb(ByVal relative As String, ByVal ParamArray rows() As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Root(relative)))
        ' The file has an "[S_T]" line, a tab-separated header, then the rows with their pipes
        ' turned into tabs; every line ends in LF.
        File.WriteAllText(Root(relative), "[S_T]" & vbLf & "S_ID" & vbTab & "S_SECTIONNAME" & vbTab & "S_STARTNODE" & vbLf &
                          String.Join(vbLf, rows).Replace("|", vbTab) & vbLf)
    End Sub

    Private Function WriteScript(ByVal name As String, ByVal body As String) As String
        Dim file As String = Root(name)
        IO.File.WriteAllText(file, "#!/bin/sh" & vbLf & body & vbLf)
        ' The script is made executable so it can be started directly, and the test waits so the
        ' mode is set before use.
        Process.Start("chmod", "+x '" & file & "'").WaitForExit()
        Return file
    End Function

    Private Sub WriteIni(ByVal paths As String, ByVal viewerOnly As String, ByVal map As String)
        Directory.CreateDirectory(Path.GetDirectoryName(m_ini))
        File.WriteAllText(m_ini, "[Path]" & vbLf & "ProjectPaths=" & paths & vbLf & "Viewer=" & m_viewer & vbLf &
                          "ViewerMDBOnly=" & viewerOnly & vbLf & "[General]" & vbLf & "dbFieldMap=" & map & vbLf)
    End Sub

    ''' <summary>Opens the tool's form as the program does (its Load reads the INI file).</summary>
    Private Function OpenForm() As frmViewerSearch
        m_form = New frmViewerSearch
        m_form.Show()
        ' DoEvents lets the messages queued by Show and Load be handled before the test reads the
        ' controls.
        Application.DoEvents()
        Return m_form
    End Function

    Private Function Ctl(Of T As Control)(ByVal name As String) As T
        ' Searches every child level and takes the first match; a name that is not found throws.
        Return CType(m_form.Controls.Find(name, True)(0), T)
    End Function

    Private Function Menu(ByVal name As String) As ToolStripMenuItem
        ' Looks only at the top items and one level of their drop-downs.
        For Each top As ToolStripMenuItem In m_form.MainMenuStrip.Items
            If top.Name = name Then Return top
            For Each item As ToolStripItem In top.DropDownItems
                If item.Name = name Then Return CType(item, ToolStripMenuItem)
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>The argument lines the viewer script was started with (waits a little for a start).</summary>
    Private Function ViewerStarts(Optional ByVal expected As Integer = 1) As String()
        Dim until As DateTime = DateTime.Now.AddSeconds(10)
        Do
            ' If no file exists yet, even an expected count of 0 waits the full ten seconds, which
            ' gives a late start time to show up before a test asserts there was none.
            If File.Exists(m_argsFile) AndAlso File.ReadAllLines(m_argsFile).Length >= expected Then Exit Do
            Threading.Thread.Sleep(50)
        Loop While DateTime.Now < until
        Return If(File.Exists(m_argsFile), File.ReadAllLines(m_argsFile), New String() {})
    End Function

    ''' <summary>Runs the program from its start with one argument, as a user does; returns its exit code.</summary>
    Private Function RunProgram(ByVal argument As String) As Integer
        ' Runs the exe under mono. The argument is not quoted, so the tests pass values without
        ' spaces.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(TestContext.CurrentContext.TestDirectory, "ValvaRiaViewerSearch.exe") & """ " & argument)
        psi.UseShellExecute = False
        ' Passed to the child process so the program reads this test's INI file.
        psi.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(m_root, "cfg")
        Using p As Process = Process.Start(psi)
            ' Sixty seconds covers the search and the viewer call; a program that hangs is killed
            ' and the test fails.
            If Not p.WaitForExit(60000) Then p.Kill() : Assert.Fail("the program did not close after a hit")
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>The form's search below the given project roots.</summary>
    Private Function Search(ByVal field As String, ByVal value As String, ByVal ParamArray roots() As String) As Boolean
        ' Roots are given relative to the test root and made absolute.
        Return m_form.SearchProjects(Array.ConvertAll(roots, AddressOf Root), field, value)
    End Function

    ' ---- the jobs ----

    <Test>
    Public Sub Job1_CommandLineSearchIsSentToTheRunningViewer()
        ' The program's IPC client must reach this port, and the URI registered below, for its
        ' call to be recorded.
        Dim props As New Hashtable From {{"portName", "ValvaRiaViewer"}, {"name", "test-viewer"}}
        Dim server As New IpcServerChannel(props, Nothing)
        ChannelServices.RegisterChannel(server, False)
        RemotingConfiguration.RegisterWellKnownServiceType(GetType(RecordingViewer), "Command.rem", WellKnownObjectMode.Singleton)
        Try
            ' The value 'z2' is quoted and in lower case, yet the recorded call carries the stored
            ' value Z2.
            Assert.AreEqual(0, RunProgram("S_SECTIONNAME='z2'"))
        Finally
            ' Unregistered in Finally so that a failure does not keep the port.
            ChannelServices.UnregisterChannel(server)
        End Try
        CollectionAssert.AreEqual({"S_SECTIONNAME|Z2|" & Root("Area1/P1/DB/P1.mdb")}, RecordingViewer.Calls)
        Assert.IsEmpty(ViewerStarts(0), "a running viewer is not started again")
    End Sub

    <Test>
    Public Sub Job1_CommandLineSearchStartsTheViewerWhenNoneAnswers()
        ' No server answers here. MANHOLE maps to S_STARTNODE, and M2 is in row 2 of P1.mdb, whose
        ' section Z2 goes to the viewer. The /P: argument names the project folder above DB.
        Assert.AreEqual(0, RunProgram("MANHOLE='M2'"))
        CollectionAssert.AreEqual({"/P:" & Root("Area1/P1") & " /mdb/sectionname=Z2;"}, ViewerStarts())
    End Sub

    <Test>
    Public Sub Job2_SearchTypedIntoTheFormStartsTheViewerAndCloses()
        OpenForm()
        Ctl(Of TextBox)("txtValue").Text = "a-200"
        Ctl(Of ComboBox)("cboParam").Text = "SECTIONNAME"
        Dim search As Button = Ctl(Of Button)("btnStartSearch")
        Assert.IsTrue(search.Enabled, "a field chosen after the value enables Search")
        search.PerformClick()
        ' The typed "a-200" is expected to match the stored A-200 in P2.mdb regardless of case.
        CollectionAssert.AreEqual({"/P:" & Root("Area2/P2") & " /mdb/sectionname=A-200;"}, ViewerStarts())
        Assert.IsTrue(m_form.IsDisposed, "the form closes after a hit")
    End Sub

    <Test>
    Public Sub Job2_ValueThatIsNowhereLeavesTheFormWithItsMessage()
        ' The first search path is missing: the others are searched.
        WriteIni(Root("Gone") & ";" & Root("Area1") & ";" & Root("Area2"), "False", "MANHOLE=S_STARTNODE;SECTIONNAME=S_SECTIONNAME")
        OpenForm()
        ' A column name can be given directly instead of a map key.
        Ctl(Of ComboBox)("cboParam").Text = "S_STARTNODE"
        Dim value As TextBox = Ctl(Of TextBox)("txtValue")
        value.Text = "NOWHERE"
        ' Enter in the value box starts the search.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(value, {New KeyEventArgs(Keys.Enter)})
        Assert.IsFalse(m_form.IsDisposed)
        StringAssert.StartsWith("Nothing found", Ctl(Of Label)("lblStatus").Text)
        Assert.IsTrue(value.Enabled And Ctl(Of Button)("btnStartSearch").Enabled, "the inputs are enabled again")
        ' Area2/P2/DB appearing in the output shows the search went on past the missing Gone root.
        StringAssert.Contains("Directory: " & Root("Area2/P2/DB"), Ctl(Of TextBox)("txtOutput").Text)
        Assert.IsEmpty(ViewerStarts(0))
    End Sub

    <Test>
    Public Sub Job3_IniFileIsEditedAndReloaded()
        ' The editor that notepad hands on to: the user keeps only the second project root.
        Environment.SetEnvironmentVariable("EDITOR", WriteScript("editor.sh", "sed -i 's#^ProjectPaths=.*#ProjectPaths=" & Root("Area2") & "#' ""$1"""))
        Try
            OpenForm()
            ' The output is read straight after the click, so the click must return only after the
            ' editor has run and the INI file has been reloaded.
            Menu("mnuFileOpenINI").PerformClick()
        Finally
            ' EDITOR is reset in Finally so later tests do not pick up the sed script.
            Environment.SetEnvironmentVariable("EDITOR", Nothing)
        End Try
        Dim output As String = Ctl(Of TextBox)("txtOutput").Text
        ' Only the text after the last "INI-file" is checked, because that is the listing written
        ' by the reload.
        Dim reloaded As String = output.Substring(output.LastIndexOf("INI-file"))
        StringAssert.Contains("Search path  : " & Root("Area2"), reloaded)
        StringAssert.DoesNotContain(Root("Area1"), reloaded)
        Ctl(Of ComboBox)("cboParam").Text = "S_SECTIONNAME"
        Ctl(Of TextBox)("txtValue").Text = "Z1"
        Ctl(Of Button)("btnStartSearch").PerformClick()
        ' Z1 exists only below Area1.
        Assert.IsEmpty(ViewerStarts(0), "the first root is no longer searched")
    End Sub

    <Test>
    Public Sub Job4_HelpShowsTheHelpDialog()
        OpenForm()
        Dim shown As String = Nothing
        ' The dialog is modal. Application.Idle is raised in its loop once it is shown, so the
        ' handler reads the text of the first control and closes the dialog.
        Dim closer As EventHandler = Sub()
                                         Dim dlg As Form = Application.OpenForms.OfType(Of dlgHelp).FirstOrDefault
                                         If dlg IsNot Nothing Then shown = dlg.Controls(0).Text : dlg.Close()
                                     End Sub
        AddHandler Application.Idle, closer
        Try
            Menu("mnuHelp").PerformClick()
        Finally
            ' Removed in Finally so the handler cannot close dialogs in later tests.
            RemoveHandler Application.Idle, closer
        End Try
        StringAssert.Contains("ProjectPaths", shown)
    End Sub

    ' ---- the rules the jobs rest on ----

    <Test>
    Public Sub FieldNamesAreCleanedAndMappedThroughDbFieldMap()
        WriteIni(Root("Area1") & ";" & Root("Area2"), "False", "MANHOLE=S_STARTNODE;NODE=S_STARTNODE;SECTIONNAME=S_SECTIONNAME")
        OpenForm()
        ' s_sectionname is not a map key, so it is searched as a column name, and no section is
        ' named K9.
        Assert.IsFalse(Search("s_sectionname", "K9", "Area1", "Area2"), "an unmapped field is searched as it is")
        ' " no'de " is cleaned to NODE and mapped to S_STARTNODE, and the value loses its quotes
        ' to become k9. The hit is row 8 of P2, whose empty section name leads to /S: with the
        ' stored K9.
        Assert.IsTrue(Search(" no'de ", "'k9'", "Area1", "Area2"))
        StringAssert.Contains("Resolved par.: S_STARTNODE='k9'", Ctl(Of TextBox)("txtOutput").Text)
        CollectionAssert.AreEqual({"/P:" & Root("Area2/P2") & " /S:K9;"}, ViewerStarts())
    End Sub

    <Test>
    Public Sub ViewerMdbIsSearchedFirstAndAloneWhenViewerMdbOnly()
        ' A project whose folder lists the plain .mdb before the _viewer.mdb.
        For Each name As String In "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
            WriteDb("Area3/" & name & "/DB/" & name & "_viewer.mdb", "1|" & name & "-V|N1")
            WriteDb("Area3/" & name & "/DB/" & name & ".mdb", "1|" & name & "|N1")
            If Directory.GetFiles(Root("Area3/" & name & "/DB"))(0).EndsWith(name & ".mdb") Then Exit For
            Directory.Delete(Root("Area3/" & name), True)
        Next
        WriteIni(Root("Area3"), "False", "")
        OpenForm()
        Assert.IsTrue(Search("S_STARTNODE", "N1", "Area3"))
        ' Both files hold N1, yet the single start names the section ending in -V, which comes
        ' from the _viewer.mdb.
        StringAssert.EndsWith("-V;", ViewerStarts().Single)

        ' Starts over on a fresh tree for the second case.
        TearDown() : SetUp()
        WriteIni(Root("Area1") & ";" & Root("Area2"), "True", "")
        OpenForm()
        ' Z1 is only in the plain P1.mdb.
        Assert.IsFalse(Search("S_SECTIONNAME", "Z1", "Area1", "Area2"), "only _viewer.mdb files are searched")
        Assert.IsTrue(Search("S_SECTIONNAME", "A-200-V", "Area1", "Area2"))
        StringAssert.EndsWith("sectionname=A-200-V;", ViewerStarts().Single)
    End Sub

    <Test>
    Public Sub ViewerArgumentsPreferSectionNameThenStartNodeThenProject()
        OpenForm()
        Dim mdb As String = Root("Area1/P1/DB/P1.mdb")
        ' The same row is started three ways: with a section name, with only a start node, and
        ' with neither.
        Assert.IsTrue(m_form.StartValvaRiaViewer(mdb, "S_ID", "1", "1", "Z1", "M1"))
        Assert.IsTrue(m_form.StartValvaRiaViewer(mdb, "S_ID", "1", "1", "", "M1"))
        Assert.IsTrue(m_form.StartValvaRiaViewer(mdb, "S_ID", "1", "1", "", ""))
        Dim project As String = "/P:" & Root("Area1/P1")
        ' AreEquivalent is used because the three script processes may append their lines in any
        ' order.
        CollectionAssert.AreEquivalent({project & " /mdb/sectionname=Z1;", project & " /S:M1;", project}, ViewerStarts(3))
    End Sub

    <Test>
    Public Sub IniFileIsReadAndWrittenBackWhole()
        ' The section and key are in lower case, with spaces around "=", a trailing ";" and
        ' ViewerMDBOnly=1.
        File.WriteAllText(m_ini, "[path]" & vbLf & "projectpaths = " & Root("Area1") & ";" & Root("Area2") & ";" & vbLf &
                          "Viewer=" & m_viewer & vbLf & "ViewerMDBOnly=1" & vbLf & "[General]" & vbLf & "dbFieldMap=NODE=S_STARTNODE" & vbLf)
        OpenForm()
        ' Each root is listed on its own line ending in CRLF.
        StringAssert.Contains("Search path  : " & Root("Area1") & vbCrLf & "Search path  : " & Root("Area2") & vbCrLf, Ctl(Of TextBox)("txtOutput").Text)
        Dim text As String = File.ReadAllText(m_ini)
        ' The rewrite keeps both roots and drops the trailing ";".
        StringAssert.Contains("=" & Root("Area1") & ";" & Root("Area2") & vbLf, text, "every root is kept")
        ' The value 1 is read as True and written back as True.
        StringAssert.Contains("ViewerMDBOnly=True", text, "a True is kept")
        StringAssert.Contains("dbFieldMap=NODE=S_STARTNODE" & vbLf, text)

        ' With no INI file the program starts on its defaults and writes them.
        File.Delete(m_ini)
        ' TearDown removes the whole tree, so the recreated root has no cfg folder and no INI
        ' file.
        TearDown() : Directory.CreateDirectory(m_root)
        OpenForm()
        text = File.ReadAllText(m_ini)
        ' The defaults written are the Windows project path, the two-entry field map and
        ' ViewerMDBOnly False.
        StringAssert.Contains("ProjectPaths=C:\ValvaRia8_Projects", text)
        StringAssert.Contains("dbFieldMap=MANHOLE=S_STARTNODE;SECTIONNAME=S_SECTIONNAME", text)
        StringAssert.Contains("ViewerMDBOnly=False", text)
    End Sub
End Class
