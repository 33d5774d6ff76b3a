' Acts as both a COM-visible entry object and the start-up routine of a PDF viewer. Main reads the
' raw command line and passes it to ExecuteCommandLine. That method first applies the quoted
' LANGUAGE and PATH settings, then chooses a mode from a pipe-delimited token: open the path
' through the system, or show the selection form in edit or read-only mode. COM clients instead
' set PDFPath and ReadOnlyMode and call ShowWindow. The selection form is given this instance, so
' the path, the read-only flag and CurrentApplicationType must be set before it is shown.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
<ComClass(clsInterFace.ClassId, clsInterFace.InterfaceId, clsInterFace.EventsId)> _
Public Class clsInterFace

    Public Const ClassId As String = "46109A42-551F-4BE3-9949-FF1E7B71B7F0"
    Public Const InterfaceId As String = "0EB0CD74-C518-45C1-8505-70472E5E10D4"
    Public Const EventsId As String = "3F6E1315-A8E4-4AEC-A0F8-F2EBBEC2A7E2"

    Dim sPDFPath As String = ""
    Dim bReadOnlyMode As Boolean
    Dim objFileSearch As ClsFileSearch
    Dim languageReader As ClsLanguageReader

    ''' <summary>
    ''' This is set before the selection form is created, and the form receives this instance; it is
    ''' Friend so other types in the assembly can read it.
    ''' </summary>
    Friend CurrentApplicationType As ApplicationType
    Dim sApplicationYype As String
    ''' <summary>
    ''' Tokens are matched as case-insensitive substrings, and the enclosing pipes keep one from
    ''' matching inside another: |PDFVIEWER| does not occur in |MULTIPDFVIEWER|, and
    ''' |MULTIPDFVIEWER| does not occur in |MULTIPDFVIEWERREADONLY|.
    ''' </summary>
    Private Const sPdfViewer As String = "|PDFVIEWER|"
    Private Const sMultiPdfViewer As String = "|MULTIPDFVIEWER|"
    Private Const sMultiPdfViewerReadonly As String = "|MULTIPDFVIEWERREADONLY|"
    Friend Const sValvaria As String = "|VALVARIA|"
    Friend Const sValvariaViewer As String = "|WINCANVIEWER|"

    ''' <summary>
    ''' Both markers end with the opening quote, so the value read by SelectLanguage and SetPath
    ''' starts right after it and runs up to the next quote.
    ''' </summary>
    Friend Const sLanguage As String = "LANGUAGE="""
    Friend Const sPath As String = "PATH="""

    Enum ApplicationType
        None
        PdfViewer
        MultiPdfViewer
        MultiPdfViewerReadonly
    End Enum


    Public Property PDFPath() As String
        Get
            Return sPDFPath
        End Get
        Set(ByVal value As String)
            sPDFPath = value
        End Set
    End Property

    ''' <summary>
    ''' This returns True once the modal form closes. If creating or showing the form throws, the
    ''' error goes to debug output and the function returns its default False. Without ReadOnlyMode,
    ''' CurrentApplicationType is left as it was, which is None on a new instance.
    ''' </summary>
    Public Function ShowWindow() As Boolean
        Try
            If bReadOnlyMode Then CurrentApplicationType = ApplicationType.MultiPdfViewerReadonly
            Dim a As New FrmPDFSelection(Me)
            a.ShowDialog()
            Return True
        Catch ex As Exception
            Debug.WriteLine(ex.ToString())
        End Try
    End Function


    ''' <summary>
    ''' The result is True only when PDFPath is non-empty and ClsFileSearch.Search on it with ".pdf"
    ''' yields at least one result; a new searcher is created on each call.
    ''' </summary>
    Public Function HasPDF() As Boolean

        If Not sPDFPath Is Nothing AndAlso Not sPDFPath.Equals("") Then

            objFileSearch = New ClsFileSearch

            If objFileSearch.Search(PDFPath, ".pdf").Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Property ReadOnlyMode() As Boolean
        Get
            Return bReadOnlyMode
        End Get
        Set(ByVal value As Boolean)
            bReadOnlyMode = value
        End Set
    End Property


    <STAThread()> _
    Public Shared Sub Main()
        Dim sCmd As String = Environment.CommandLine
        ' Without a command line of its own (Unix), the runtime rebuilds it and quotes a token that holds a blank; the arguments are intact.
        If Environment.OSVersion.Platform = PlatformID.Unix Then sCmd = String.Join(" ", Environment.GetCommandLineArgs())
        Dim a As New clsInterFace()
        a.ExecuteCommandLine(sCmd)
    End Sub


    ''' <summary>
    ''' Language and path are applied before the mode is chosen, so the form or the shell call
    ''' already sees them. A command line with none of the three tokens does nothing.
    ''' </summary>
    Private Sub ExecuteCommandLine(ByVal scmd As String)
        Try
            If scmd Is Nothing OrElse scmd.Equals("") Then
            Else
                SelectLanguage(scmd)
                SetPath(scmd)

                ' The path is handed to the shell, so whatever handler the system has registered
                ' for the file opens it, and the selection form is not used.
                If StrContains(scmd, sPdfViewer) Then
                    System.Diagnostics.Process.Start(PDFPath)
                ElseIf StrContains(scmd, sMultiPdfViewer) Then
                    CurrentApplicationType = ApplicationType.MultiPdfViewer
                    bReadOnlyMode = False
                    Dim a As New FrmPDFSelection(Me)
                    a.ShowDialog()
                ElseIf StrContains(scmd, sMultiPdfViewerReadonly) Then
                    CurrentApplicationType = ApplicationType.MultiPdfViewerReadonly
                    bReadOnlyMode = True
                    Dim a As New FrmPDFSelection(Me)
                    a.ShowDialog()
                End If
            End If

        Catch ex As Exception
            Debug.WriteLine(ex.ToString())

            ' A current language exists only if SelectLanguage set one; otherwise fixed English
            ' text is shown.
            If Not ClsLanguageReader.getCurrentLanguage Is Nothing Then
                Dim sMessage As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "MsBxValvariaPDFViewerError")
                MessageBox.Show(sMessage, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show("Valvaria PDF Viewer initialisation error in the command line! The default window will be started", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            Try
            Catch ex2 As Exception
                If Not ClsLanguageReader.getCurrentLanguage Is Nothing Then
                    Dim sMessage As String = ClsLanguageReader.getCurrentLanguage.getField("FrmPDFSelection", "MsBxFatalError")
                    MessageBox.Show(sMessage, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show("Impossible to start the application. The application will exit", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try
        End Try
    End Sub


    ''' <summary>
    ''' For example, LANGUAGE="de" puts i on the d, and the loop collects "de". That language is
    ''' used if the reader lists it, otherwise the best default is used. If the marker appears more
    ''' than once, the last occurrence wins. Without the marker no language is set here, and any
    ''' exception falls back to the best default.
    ''' </summary>
    Private Sub SelectLanguage(ByVal scmd As String)
        Dim sSelectedLanguage As String = Nothing
        Try
            If StrContains(scmd, sLanguage) Then
                Dim c As Char = Nothing
                Dim i As Integer = scmd.LastIndexOf(sLanguage, StringComparison.OrdinalIgnoreCase) + sLanguage.Length
                c = scmd.Chars(i)

                While (i <= scmd.Length) And Not c = """"
                    sSelectedLanguage += c
                    i += 1
                    c = scmd.Chars(i)
                End While

                languageReader = New ClsLanguageReader(System.IO.Path.Combine(Application.StartupPath, "ValvaRiaPDFViewerLng"))

                If languageReader.isAvalaible(sSelectedLanguage) Then
                    ClsLanguageReader.setLanguage(sSelectedLanguage)
                Else
                    ClsLanguageReader.setBestDefaultLanguage()
                End If
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.ToString())
            ClsLanguageReader.setBestDefaultLanguage()
        End Try
    End Sub

    ''' <summary>
    ''' This uses the same scan as SelectLanguage, for PATH="...". Because the text runs up to the
    ''' next quote, a path containing blanks is kept whole. Without the marker, PDFPath is left
    ''' unchanged.
    ''' </summary>
    Private Sub SetPath(ByVal scmd As String)
        Dim sNewPath As String = Nothing
        If StrContains(scmd, sPath) Then
            Dim c As Char = Nothing
            Dim i As Integer = scmd.LastIndexOf(sPath, StringComparison.OrdinalIgnoreCase) + sPath.Length
            c = scmd.Chars(i)

            While (i <= scmd.Length) And Not c = """"
                sNewPath += c
                i += 1
                c = scmd.Chars(i)
            End While

            PDFPath = sNewPath
        End If
    End Sub

    ''' <summary>
    ''' InStr returns a 1-based position, or 0 when the value is absent; CompareMethod.Text makes
    ''' the test case-insensitive.
    ''' </summary>
    Public Shared Function StrContains(ByVal source As String, ByVal valueToSearch As String) As Boolean
        Return (InStr(source, valueToSearch, CompareMethod.Text) <> 0)
    End Function

    Private Sub readLanguageFiles()
        Try
            languageReader = New ClsLanguageReader(Application.StartupPath & "\ValvaRiaPDFViewerLng")
        Catch
            MessageBox.Show("Error in the language files", "ValvariaPDFViewer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub


End Class
