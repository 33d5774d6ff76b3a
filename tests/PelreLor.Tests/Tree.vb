Imports System.IO
Imports System.Reflection
Imports TORLATIX.PelreLor

''' <summary>
''' A JointExplorer tree made for the tests: project\JointExplorer\1\1\{3,4,10} (each with a photo whose size
''' tells it apart, a statistics file and a short clip made by ffmpeg) and a folder "extra" that is no observation.
''' </summary>
<SetUpFixture>
Public Class Tree
    ''' <summary>
    ''' A GUID makes the folder unique for each run, so leftovers from an earlier run never clash;
    ''' Clear deletes the whole folder.
    ''' </summary>
    Public Shared Project As String
    Public Shared Inspection As String

    <OneTimeSetUp>
    Public Sub Make()
        Project = Path.Combine(Path.GetTempPath(), "pelrelor-tests-" & Guid.NewGuid().ToString("N"))
        Inspection = Path.Combine(Project, "JointExplorer", "1", "1")
        ' The numbers 3, 4 and 10 make text order (10, 3, 4) differ from numeric order (3, 4, 10).
        For Each n As Integer In New Integer() {3, 4, 10}
            Dim obs As String = Path.Combine(Inspection, CStr(n))
            Directory.CreateDirectory(obs)
            ' Each photo is 10n wide and 60n high, for example 30×180 for observation 3 and
            ' 100×600 for observation 10, so the photos can be told apart by size.
            Using bmp As New Bitmap(10 * n, 60 * n)
                bmp.Save(Path.Combine(obs, "P_joint.jpg"), Imaging.ImageFormat.Jpeg)
            End Using
            ' Every value carries n; observation 4, for example, gets medial_width=4.4 and gaps=4.
            File.WriteAllLines(Path.Combine(obs, "T_stats.txt"), {"medial_width=4." & n, "min_width=3." & n, "max_width=5." & n, "standard_deviation=0." & n, "gaps=" & n})
            ' Needs ffmpeg on the PATH. The lavfi test source gives 0.2 s at 10 frames per second,
            ' which is two frames of 32×24, written as MPEG-4 in an AVI. The output path is quoted
            ' in case it contains spaces.
            Using p As Process = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -y -f lavfi -i testsrc=duration=0.2:size=32x24:rate=10 -c:v mpeg4 """ & Path.Combine(obs, "C_clip.avi") & """") With {.UseShellExecute = False})
                ' Waiting makes sure each clip exists before any test runs; the exit code is not
                ' checked.
                p.WaitForExit()
            End Using
        Next
        Directory.CreateDirectory(Path.Combine(Inspection, "extra"))
    End Sub

    <OneTimeTearDown>
    Public Sub Clear()
        Directory.Delete(Project, True)
    End Sub

    ''' <summary>Runs an action that shows a message box, closes the box and gives its text.</summary>
    Public Shared Function NextMessage(ByVal action As Action) As String
        Dim sText As String = Nothing
        ' A Windows Forms timer ticks on the UI thread while the message box runs its modal loop,
        ' so it can find and close the box that the action is blocked on.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim box As Form = Nothing
                               For Each f As Form In Application.OpenForms
                                   ' The box is found by the name of its type, because that class
                                   ' is not public.
                                   If f.GetType().Name = "MessageBoxForm" Then box = f
                               Next
                               If box Is Nothing Then Return
                               ' The timer is stopped before the box is closed, so a later tick
                               ' does not search again.
                               t.Stop()
                               ' The text is read by reflection from the non-public field
                               ' msgbox_text.
                               sText = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                               box.Close()
                           End Sub
        t.Start()
        Try
            ' Any exception from the action is dropped; the caller only gets the text, or Nothing
            ' if no box appeared.
            action()
        Catch ex As Exception
        End Try
        t.Stop()
        Return sText
    End Function

    Public Shared Function Invoke(ByVal target As Object, ByVal method As String, ByVal ParamArray args As Object()) As Object
        ' Finds only non-public instance methods, by name; GetMethod throws if that name is
        ' overloaded.
        Return target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function
End Class

''' <summary>
''' Plays the host: drives clsInterFace, writes down what comes back, and answers CLOSE as Starter does.
''' </summary>
Friend Class Host
    Public WithEvents Viewer As New clsInterFace
    Public ReadOnly Received As New List(Of String)

    Public Sub Send(ByVal msg As String, ByVal parms As String)
        Viewer.MsgFromClient(msg, parms)
    End Sub

    Public Sub Load(ByVal observation As String, ByVal number As String)
        ' The parameters are project|section|inspection|observation|number, so Load("4", "1")
        ' sends "<project>|1|1|4|1".
        Send("LOAD", Tree.Project & "|1|1|" & observation & "|" & number)
    End Sub

    Public ReadOnly Property Window As TORLATIX.PelreLor.Windows.frmMain
        Get
            ' The window is read by reflection from the non-public field frmMain of clsInterFace.
            Return CType(GetType(clsInterFace).GetField("frmMain", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Viewer), TORLATIX.PelreLor.Windows.frmMain)
        End Get
    End Property

    Private Sub Viewer_MsgFromPelreLor(ByVal msg As String, ByVal parms As String) Handles Viewer.MsgFromPelreLor
        Received.Add(msg & " " & parms)
        ' The reply is sent back from inside the event handler, with empty parameters.
        If msg = "CLOSE" Then Viewer.MsgFromClient("CLOSE", "")
    End Sub
End Class
