' Builds one command line per request and hands it to the shell. Each public method only picks the
' mode token, and startApplication checks that the executable exists before starting it.
Imports System.IO

''' <summary>
''' Starts the viewer executable from the ZaltaVik subfolder beside the host application's startup
''' path. Each Show method launches a new process.
''' </summary>
Public Class ClsZaltaVik

    Private Const m_sDiretory As String = "ZaltaVik"
    Private Const m_sApplicationName As String = "ZaltaVik.exe"
    Private processZaltaVik As Process


    Public Sub ShowPDFVIEWER(ByVal sLanguage As String, ByVal sFilepath As String)
        startApplication("|PDFVIEWER| ", sLanguage, sFilepath)
    End Sub

    Public Sub ShowMULTIPDFVIEWER(ByVal sLanguage As String, ByVal sFolderpath As String)
        startApplication("|MULTIPDFVIEWER| ", sLanguage, sFolderpath)

    End Sub

    Public Sub ShowMULTIPDFVIEWERREADONLY(ByVal sLanguage As String, ByVal sFolderpath As String)
        startApplication("|MULTIPDFVIEWERREADONLY| ", sLanguage, sFolderpath)

    End Sub

    Private Sub startApplication(ByVal sCmd As String, ByVal sLanguage As String, ByVal sMediapath As String)
        Try
            ' Application.StartupPath is the folder of the running host program, so the viewer
            ' must sit in a ZaltaVik subfolder next to it.
            Dim sApplicationpath As String = Path.Combine(Application.StartupPath, m_sDiretory, m_sApplicationName)

            If File.Exists(sApplicationpath) Then
                Dim sProcessName As String = sApplicationpath
                Dim oProcess As Process

                Dim pri As ProcessStartInfo = New ProcessStartInfo(sApplicationpath)
                ' Quotes are stripped from both values so each stays inside its own quotes, e.g.
                ' |PDFVIEWER|  LANGUAGE="UK"  PATH="docs\a.pdf".
                pri.Arguments = sCmd & " LANGUAGE=" & """" & Replace(sLanguage, """", "") & """" & "  PATH=" & """" & Replace(sMediapath, """", "") & """"
                pri.WindowStyle = ProcessWindowStyle.Maximized
                pri.UseShellExecute = True

                ' The started process is neither kept nor waited on; the call returns at once.
                oProcess = Process.Start(pri)

            Else
                MessageBox.Show("ZaltaVik is not installed on your computer!")
            End If

        Catch exception As Exception

            ' Start failures are logged and shown to the user instead of being thrown to the
            ' caller.
            Debug.WriteLine(exception.ToString)
            MessageBox.Show(exception.Message, "ValvaRiaViewer", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub


End Class
