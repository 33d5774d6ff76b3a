Imports System.IO

''' <summary>
''' Short clips made with ffmpeg for the tests: a plain-coloured one and one with 16:15 pixels
''' (its left half white).
''' </summary>
<SetUpFixture>
Public Class Clips
    Public Shared Folder As String
    Public Shared Plain As String
    Public Shared Wide As String
    Public Shared ReadOnly Colour As Color = Color.FromArgb(&H30, &H60, &HC0)

    <OneTimeSetUp>
    Public Sub MakeClips()
        Folder = Path.Combine(Path.GetTempPath(), "MediaPlayerTests")
        Directory.CreateDirectory(Folder)
        Plain = Make("plain.avi", "")
        Wide = Make("wide.avi", ",drawbox=w=80:h=120:c=white:t=fill,setsar=16/15")
    End Sub

    Private Shared Function Make(ByVal sName As String, ByVal sFilter As String) As String
        Dim sFile As String = Path.Combine(Folder, sName)
        Dim oProc As Process = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -y -f lavfi -i color=c=0x3060C0:size=160x120:rate=25:duration=20" & sFilter &
            " -f lavfi -i sine=duration=20 -c:v mpeg4 -q:v 2 -c:a mp2 -shortest " & sFile) With {.UseShellExecute = False})
        oProc.WaitForExit()
        Return sFile
    End Function

    ''' <summary>Lets the form's timer run for the given time.</summary>
    Public Shared Sub Pump(ByVal dSeconds As Double)
        Dim dtEnd As DateTime = DateTime.Now.AddSeconds(dSeconds)
        While DateTime.Now < dtEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Public Shared Function Child(ByVal oControl As Control, ByVal sName As String) As Control
        Return oControl.Controls.Find(sName, True)(0)
    End Function
End Class
