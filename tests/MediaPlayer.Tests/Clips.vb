Imports System.IO
Imports TORLATIX.Graphics.Video.MediaPlayer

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

    ''' <summary>
    ''' A left click, a right click and a left double click on the player's video area, made by xdotool, as the
    ''' host's ControlMouseclick and ControlMouseDoubleclick events report them.
    ''' </summary>
    Public Shared Function ClickVideo(ByVal oPlayer As AbstractVideoUserControl) As List(Of String)
        Dim oEvents As New List(Of String)
        AddHandler oPlayer.ControlMouseclick, Sub(s, e) oEvents.Add("Click " & e.Button.ToString() & " " & e.X & "," & e.Y)
        AddHandler oPlayer.ControlMouseDoubleclick, Sub(s, e) oEvents.Add("Double " & e.Button.ToString() & " " & e.X & "," & e.Y)
        ' Test assemblies share the display: the form goes to the bottom right corner, above other windows.
        Dim oForm As Form = oPlayer.FindForm()
        oForm.Location = New Point(Screen.PrimaryScreen.Bounds.Right - oForm.Width, Screen.PrimaryScreen.Bounds.Bottom - oForm.Height)
        For Each oClick As Tuple(Of Point, String) In {Tuple.Create(New Point(100, 80), "1"), Tuple.Create(New Point(200, 120), "3"), Tuple.Create(New Point(150, 60), "--repeat 2 --delay 80 1")}
            oForm.BringToFront()
            Pump(0.2)
            Dim pt As Point = oPlayer.PointToScreen(oClick.Item1)
            Process.Start(New ProcessStartInfo("xdotool", "mousemove --sync " & pt.X & " " & pt.Y & " click " & oClick.Item2) With {.UseShellExecute = False}).WaitForExit()
            Pump(0.7)
        Next
        ' On a busy machine the last messages may come later: five events are due.
        Dim dtEnd As DateTime = DateTime.Now.AddSeconds(5)
        While oEvents.Count < 5 AndAlso DateTime.Now < dtEnd
            Pump(0.1)
        End While
        Return oEvents
    End Function

    Public Shared Function Child(ByVal oControl As Control, ByVal sName As String) As Control
        Return oControl.Controls.Find(sName, True)(0)
    End Function
End Class
