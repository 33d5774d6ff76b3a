' Looks up a record by a field name and value across Access databases and hands the first match to
' a viewer application. Load registers the IPC channel, reads settings through LoadINI and takes a
' NAME=value pair from the command line. StartSearch then runs SearchProjects, which walks every
' DB folder under the configured paths and queries each .mdb through SearchMDB. The first hit goes
' to StartValvaRiaViewer, which first asks a running viewer over IPC and otherwise starts the
' viewer executable with switches. A successful hand-off closes the form; otherwise the inputs are
' re-enabled for a manual search, and all progress and errors are appended to txtOutput.
Imports TORLATIX.Core
Imports TORLATIX.IpcChannel.ValvaRiaViewer

Public Class frmViewerSearch

    ''' <summary>
    ''' The channel is registered once in Load so that StartValvaRiaViewer can reach a running viewer.
    ''' Registering the same channel again throws.
    ''' </summary>
    Public m_oIpc As New System.Runtime.Remoting.Channels.Ipc.IpcChannel

    Friend m_config As clsConfiguration
    ''' <summary>
    ''' Root folders from the INI; each is scanned for folders named DB at any depth.
    ''' </summary>
    Friend m_searchPath() As String
    Friend m_viewerExe As String
    ''' <summary>
    ''' When True, only files ending in _viewer.mdb are queried.
    ''' </summary>
    Friend m_viewerMDBOnly As Boolean
    ''' <summary>
    ''' Entries of the form NAME=DBFIELD; SearchProjects replaces a parameter equal to NAME with
    ''' DBFIELD before querying.
    ''' </summary>
    Friend m_dbFieldMap() As String
    Const separatorLine As String = "-----------------------------------------------------------------------------------------------"


    Private Sub frmViewerSearch_Load(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Every step of Load sits in one Try, so a failure here skips reading the INI and the
            ' command-line search, and the error only appears in txtOutput.
            System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(m_oIpc, False)


            Me.m_config = New clsConfiguration("ValvaRiaViewerSearch", "Search.ini")

            Call LoadINI()

            ' The whole raw command line is split on "=". For example, a command line of the exe
            ' path followed by MANHOLE=12 splits into two parts, and the text after the last space
            ' of the first part becomes the field name.
            If Environment.GetCommandLineArgs.Length >= 2 Then
                ' S_SECTIONNAME='Z13270.100433'
                Dim parameters As String = Environment.CommandLine
                Dim searchParts() As String = parameters.Split(New Char() {"="c})
                ' A value that itself contains "=" gives more than two parts, and then no field is
                ' filled from the command line.
                If searchParts.Length = 2 Then
                    cboParam.Text = searchParts(0).Replace("""", "")
                    ' Quotes are stripped first so a quoted exe path ending in a space cannot hide
                    ' the name; "…exe" MANHOLE becomes MANHOLE.
                    cboParam.Text = cboParam.Text.Substring(cboParam.Text.LastIndexOf(" ")).Replace(" ", "") 'remove preceeding parameters
                    txtValue.Text = searchParts(1).Replace("""", "")
                    btnStartSearch.Enabled = True
                    txtOutput.Text &= "Search params: '" & cboParam.Text & "=" & txtValue.Text & "' (" & _
                                      (Environment.GetCommandLineArgs.Length - 1).ToString & _
                                      " arg(s))" & vbCrLf
                End If
            Else
                btnStartSearch.Enabled = False
            End If

            ' The search only runs when the command line supplied a pair, because StartSearch does
            ' nothing while the button is disabled.
            Call StartSearch()
            lblStatus.Text &= strEnterSearchParams.Text

        Catch ex As Exception
            txtOutput.Text &= vbCrLf & "*** ERROR ***:" & ex.Message & vbCrLf
        End Try
    End Sub

    Private Sub LoadINI()
        If Not m_config Is Nothing Then
            m_searchPath = m_config.GetStrings("Path", "ProjectPaths", "C:\ValvaRia8_Projects", ";"c)
            m_viewerExe = m_config.GetString("Path", "Viewer", "C:\Program Files\ValvaRia v8\ValvaRia\ValvaRiaViewer\Viewer\ValvaRiaViewer.exe")
            m_viewerMDBOnly = m_config.GetBool("Path", "ViewerMDBOnly", False)
            m_dbFieldMap = m_config.GetStrings("General", "dbFieldMap", "MANHOLE=S_STARTNODE;SECTIONNAME=S_SECTIONNAME", ";"c)

            ' Each value read, defaults included, is handed back to Set, so the configuration
            ' holds every key even if the file lacked some.
            m_config.Set("Path", "ProjectPaths", String.Join(";", m_searchPath))
            m_config.Set("Path", "Viewer", m_viewerExe)
            m_config.Set("Path", "ViewerMDBOnly", m_viewerMDBOnly)
            ' dbFieldMap is written from the raw string rather than from the split array.
            m_config.Set("General", "dbFieldMap", m_config.GetString("General", "dbFieldMap", "MANHOLE=S_STARTNODE;SECTIONNAME=S_SECTIONNAME"))

            txtOutput.Text &= "INI-file     : " & m_config.DocumentFullName & vbCrLf
            txtOutput.Text &= "Viewer app.  : " & m_viewerExe & vbCrLf
            ' The existence checks only report problems; searching still proceeds and skips
            ' missing paths.
            If System.IO.File.Exists(m_viewerExe) = False Then
                txtOutput.Text &= vbCrLf & "*** ERROR ***: Viewer app. doesn't exist!" & vbCrLf & vbCrLf
            End If
            For Each path As String In m_searchPath
                txtOutput.Text &= "Search path  : " & path & vbCrLf
                If System.IO.Directory.Exists(path) = False Then
                    txtOutput.Text &= vbCrLf & "*** ERROR ***: Search path " & path & " doesn't exist!" & vbCrLf & vbCrLf
                End If
            Next
        End If
    End Sub


    Sub StartSearch()
        ' The button's Enabled state acts as the guard: it is False while a search runs or when
        ' either field is empty, so Enter or a repeated call cannot start a second search.
        If btnStartSearch.Enabled = True Then
            If SearchProjects(m_searchPath, cboParam.Text, txtValue.Text) Then
                ' A successful hand-off to the viewer ends the program's job, so the form closes.
                Me.Close()
            Else
                cboParam.Enabled = True
                txtValue.Enabled = True
                btnStartSearch.Enabled = True
                txtOutput.Text &= separatorLine & vbCrLf
                lblStatus.Text = strNothingFound.Text & ". "
            End If
        End If
    End Sub

    'search for given param and value in all projects in given path(s)
    'stop searching when a match is found...
    Function SearchProjects(ByVal searchPath() As String, _
                            ByVal param As String, _
                            ByVal value As String) As Boolean
        Dim S_ID As String = ""
        Dim S_SECTIONNAME As String = ""
        Dim S_STARTNODE As String = ""

        ' Normalising makes " manhole " into MANHOLE and '12' into 12, so the map lookup and the
        ' query see clean text.
        param = param.ToUpper.Replace(" ", "").Replace("'", "")
        value = value.Replace("'", "").Replace("""", "").Trim

        ' determine if 'param' needs a mapping to another dbfield
        For Each dbFiedlDef As String In m_dbFieldMap
            ' Entries are checked in order against the current param, so a later entry can map an
            ' already mapped name again. With the default map, MANHOLE becomes S_STARTNODE and
            ' SECTIONNAME becomes S_SECTIONNAME.
            Dim dbfields() As String = dbFiedlDef.Split("="c)
            ' ['MANHOLE'],['SECTIONNAME']
            ' ['S_STARTNODE'],['S_SECTIONNAME']
            If param = dbfields(0) Then
                param = dbfields(1)
            End If
        Next
        txtOutput.Text &= "Resolved par.: " & param & "='" & value & "'" & vbCrLf

        txtOutput.Text &= separatorLine & vbCrLf
        ' Inputs stay locked until StartSearch re-enables them after a search that finds nothing.
        cboParam.Enabled = False
        txtValue.Enabled = False
        btnStartSearch.Enabled = False


        For Each path As String In searchPath
            ' Only folders named DB, at any depth below each search path, are searched. A missing
            ' search path is skipped; LoadINI has reported it.
            If Not System.IO.Directory.Exists(path) Then Continue For
            For Each Dir As String In System.IO.Directory.GetDirectories(path, "DB", System.IO.SearchOption.AllDirectories) 'get all subdirs

                txtOutput.Text &= "Directory: " & Dir & vbCrLf
                ' The sort key is False for _viewer.mdb files, and False orders before True, so
                ' those files come first; OrderBy is stable, so the other files keep their
                ' GetFiles order.
                For Each MDB As String In System.IO.Directory.GetFiles(Dir, "*.mdb", System.IO.SearchOption.TopDirectoryOnly).OrderBy(Function(f) Not f.EndsWith("_viewer.mdb")) 'get all mdb's in db dir, _viewer.mdb first
                    lblStatus.Text = strSearch.Text & " " & MDB
                    ' Lets the status label repaint and the window respond during a long scan.
                    Application.DoEvents()
                    If MDB.EndsWith("_viewer.mdb") Then
                        If SearchMDB(MDB, param, value, S_ID, S_SECTIONNAME, S_STARTNODE) Then
                            ' The first match ends the whole search, and the viewer start result
                            ' becomes the search result, so a failed start returns False without
                            ' looking further.
                            Return StartValvaRiaViewer(MDB, param, value, S_ID, S_SECTIONNAME, S_STARTNODE)
                        End If
                    End If
                    ' The EndsWith test drops names that the *.mdb pattern can also return on
                    ' Windows, where a three-letter extension pattern matches longer extensions.
                    If m_viewerMDBOnly = False And MDB.EndsWith(".mdb") Then
                        If SearchMDB(MDB, param, value, S_ID, S_SECTIONNAME, S_STARTNODE) Then
                            Return StartValvaRiaViewer(MDB, param, value, S_ID, S_SECTIONNAME, S_STARTNODE)
                        End If
                    End If
                Next
            Next
        Next
        Return False
    End Function

    Function SearchMDB(ByVal mdb As String, _
                       ByVal param As String, _
                       ByVal value As String, _
                       ByRef S_ID As String, _
                       ByRef S_SECTIONNAME As String, _
                       ByRef S_STARTNODE As String) As Boolean

        Dim db As System.Data.IDbConnection

        Dim dbCmd As Object

        Dim dbReader As System.Data.OleDb.OleDbDataReader

        Dim m_strConnection As String

        Dim sSQL As String = ""

        ' Each call opens its own connection to the given file; nothing is kept between files.
        m_strConnection = "Provider=Microsoft.Jet.OLEDB.4.0; Ole DB Services=-4; Data Source=" & mdb

        db = New System.Data.OleDb.OleDbConnection(m_strConnection)

        Try
            db.Open()

            ' The field name is bracketed and any "]" removed so it cannot end the identifier; the
            ' value is bound through the positional ? placeholder, since OleDb ignores parameter
            ' names.
            sSQL = "SELECT S_ID, S_SECTIONNAME, S_STARTNODE FROM S_T where [" & param.Replace("]", "") & "] = ?"
            dbCmd = New System.Data.OleDb.OleDbCommand(sSQL, db)
            dbCmd.Parameters.AddWithValue("@value", value)
            dbReader = dbCmd.ExecuteReader()

            ' Only the first matching row is used. DBNull.ToString gives an empty string, so an
            ' empty section name lets StartValvaRiaViewer fall through to the start node.
            If dbReader.Read Then
                S_ID = dbReader("S_ID").ToString
                S_SECTIONNAME = dbReader("S_SECTIONNAME").ToString
                S_STARTNODE = dbReader("S_STARTNODE").ToString
                SearchMDB = True
            Else
                SearchMDB = False
            End If

            dbReader.Close()
            db.Close()

        Catch ex As Exception
            ' A file without table S_T or the named column lands here and counts as no match, so
            ' the scan moves on to the next file.
            txtOutput.Text &= vbCrLf & "*** ERROR ***: Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & ": " & ex.ToString & vbCrLf
            If db.State = ConnectionState.Open Then
                db.Close()
            End If
            SearchMDB = False
        End Try

    End Function


    Function StartValvaRiaViewer(ByVal mdb As String, _
                               ByVal param As String, _
                               ByVal value As String, _
                               ByVal S_ID As String, _
                               ByVal S_SECTIONNAME As String, _
                               ByVal S_STARTNODE As String) As Boolean

        Dim paramString As String
        Try
            Dim mdbFile As New System.IO.FileInfo(mdb)
            ' This is the project folder, the parent of the DB folder. For example,
            ' C:\ValvaRia8_Projects\P1\DB\P1.mdb gives C:\ValvaRia8_Projects\P1.
            Dim dbPath As String = mdbFile.Directory.Parent.FullName
            ' Get a reference to an ValvaRiaViewer SharedLibrary object
            Dim nSearch As IValvaRiaViewerSharedLibrary = CType(Activator.GetObject(GetType(IValvaRiaViewerSharedLibrary), _
                                    "ipc://ValvaRiaViewer/Command.rem"), IValvaRiaViewerSharedLibrary)
            Try 'try to send a search-req. to a running viewer
                ' Both the field name and the value are sent upper-cased.
                nSearch.SetCommandToSearch(param.ToUpper, value.ToUpper, mdbFile.FullName)
                Return True
            Catch ex As Exception
                'no running viewer found at main-form level, open new viewer here as backup
                Call KillViewerIfRunning()
            End Try

            paramString = ""
            ' Launching needs both the project folder and the viewer exe; otherwise the method
            ' reports and returns False.
            If System.IO.Directory.Exists(dbPath) And System.IO.File.Exists(m_viewerExe) Then
                ' Section name wins over start node, which wins over the project alone. For
                ' example, folder C:\P\P1 and section A1 give /P:C:\P\P1 /mdb/sectionname=A1;
                If S_SECTIONNAME <> "" Then
                    paramString = "/P:" & dbPath & " /mdb/sectionname=" & S_SECTIONNAME & ";"
                    System.Diagnostics.Process.Start(m_viewerExe, paramString)
                    Return True
                End If
                If S_STARTNODE <> "" Then
                    paramString = "/P:" & dbPath & " /S:" & S_STARTNODE & ";"
                    System.Diagnostics.Process.Start(m_viewerExe, paramString)
                    Return True
                End If
                paramString = "/P:" & dbPath
                System.Diagnostics.Process.Start(m_viewerExe, paramString)
                Return True
            Else
                txtOutput.Text &= vbCrLf & "*** ERROR ***: MDB or viewer not existing" & vbCrLf
            End If
        Catch ex As Exception
            txtOutput.Text &= vbCrLf & "*** ERROR ***: Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & ": " & ex.ToString & vbCrLf
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Gets the processes named ValvaRiaViewer and kills each one whose upper-cased name passes the
    ''' prefix test; the result is always False and the caller ignores it.
    ''' </summary>
    Private Function KillViewerIfRunning() As Boolean
        Dim processes() As System.Diagnostics.Process
        processes = System.Diagnostics.Process.GetProcessesByName("ValvaRiaViewer")
        For Each p As System.Diagnostics.Process In processes
            If p.ProcessName.ToUpper.StartsWith("WINCANVIEWER") Then
                p.Kill()
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Uses the same name and prefix tests as KillViewerIfRunning, returning True at the first
    ''' process that passes.
    ''' </summary>
    Private Function ViewerIsRunning() As Boolean
        Dim processes() As System.Diagnostics.Process
        processes = System.Diagnostics.Process.GetProcessesByName("ValvaRiaViewer")
        For Each p As System.Diagnostics.Process In processes
            If p.ProcessName.ToUpper.StartsWith("WINCANVIEWER") Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub mnuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    Private Sub mnuFileOpenINI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileOpenINI.Click
        Dim file As String = System.Windows.Forms.Application.StartupPath & "\" & "ValvaRiaViewerHistory.txt"
        If System.IO.File.Exists(m_config.DocumentFullName) Then
            ' Shell waits for Notepad to exit, so LoadINI re-reads the edited file only afterwards
            ' and appends its report again.
            Call Shell("notepad.exe " & m_config.DocumentFullName, AppWinStyle.NormalFocus, True)

            Call LoadINI()
            txtOutput.Text &= separatorLine & vbCrLf
        End If
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        Dim HelpDlg As New dlgHelp
        HelpDlg.ShowDialog()
    End Sub

    Private Sub btnStartSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartSearch.Click
        Call StartSearch()
    End Sub

    Private Sub txtParam_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboParam.TextChanged
        ' Search is possible only when both the field name and the value are non-empty; the value
        ' handler below applies the same rule.
        btnStartSearch.Enabled = cboParam.Text <> "" And txtValue.Text <> ""
    End Sub

    Private Sub txtValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtValue.TextChanged
        btnStartSearch.Enabled = cboParam.Text <> "" And txtValue.Text <> ""
    End Sub

    Private Sub txtValue_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtValue.KeyDown
        ' Enter goes through StartSearch, so it is ignored while the button is disabled.
        If e.KeyCode = Keys.Enter Then
            Call StartSearch()
        End If
    End Sub
End Class
