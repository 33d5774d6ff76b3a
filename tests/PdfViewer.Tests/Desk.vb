Imports System.IO
Imports System.Reflection
Imports TORLATIX.Data.PDF.Viewer

''' <summary>
''' A folder of PDFs, a desktop opener that writes down what it was asked to open (first on PATH, as xdg-open),
''' a trash of its own, and the languages read once (the reader's tables are shared by the whole process).
''' </summary>
<SetUpFixture>
Public Class Desk
    Public Shared Root As String
    Public Shared Folder As String
    Public Shared Opened As String

    <Runtime.InteropServices.DllImport("libc")>
    Private Shared Function chmod(ByVal path As String, ByVal mode As Integer) As Integer
    End Function

    <OneTimeSetUp>
    Public Sub Prepare()
        Root = Path.Combine(Path.GetTempPath(), "pdfviewer-tests-" & Guid.NewGuid().ToString("N"))
        Folder = Path.Combine(Root, "project")
        Directory.CreateDirectory(Path.Combine(Folder, "sub", "deep dir"))
        File.WriteAllText(Path.Combine(Folder, "a.pdf"), New String("a"c, 3000))
        File.WriteAllText(Path.Combine(Folder, "sub", "B.PDF"), New String("b"c, 900))
        File.WriteAllText(Path.Combine(Folder, "sub", "deep dir", "c.pdf"), New String("c"c, 1000))
        File.WriteAllText(Path.Combine(Folder, "notes.txt"), "not a pdf")

        Dim bin As String = Path.Combine(Root, "bin")
        Directory.CreateDirectory(bin)
        Opened = Path.Combine(Root, "opened.txt")
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> '" & Opened & "'" & vbLf)
        chmod(Path.Combine(bin, "xdg-open"), &O755)
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Root, "data"))

        ' The shipped UK file beside a file holding the reader's edge cases.
        Dim lng As String = Path.Combine(Root, "lng")
        Directory.CreateDirectory(lng)
        File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "ValvaRiaPDFViewerLng", "UK_ValvaRiaPDFViewer.lng"), Path.Combine(lng, "UK_ValvaRiaPDFViewer.lng"))
        File.WriteAllLines(Path.Combine(lng, "TEST_ValvaRiaPDFViewer.lng"), {
            "; a comment", "", "[Frm PDF Selection]", "MeText=a=b", "btnClose=", "btnOpen=a=", "Spaced = kept",
            "[Second]", "MeText=second", "MeText=repeated", "afterRepeat=lost"})
        Dim reader As New ClsLanguageReader(lng)
        ClsLanguageReader.setLanguage("UK")
    End Sub

    <OneTimeTearDown>
    Public Sub Clear()
        Directory.Delete(Root, True)
    End Sub

    ''' <summary>What the opener was asked to open, waiting a little for it to run.</summary>
    Public Shared Function OpenedFiles() As String()
        For i As Integer = 1 To 100
            If File.Exists(Opened) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Threading.Thread.Sleep(200)
        If Not File.Exists(Opened) Then Return New String() {}
        Dim lines As String() = File.ReadAllLines(Opened)
        File.Delete(Opened)
        Return lines
    End Function

    Public Shared Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Try
            Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function
End Class
