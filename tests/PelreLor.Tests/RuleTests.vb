Imports System.IO
Imports TORLATIX.PelreLor
Imports TORLATIX.PelreLor.Windows

''' <summary>The rules the jobs rest on: the path finder, stepping through the observations, the statistics and the zoom.</summary>
<TestFixture>
Public Class RuleTests

    ''' <summary>
    ''' Inspection is fixed at "1" because the test tree only holds
    ''' project\JointExplorer\&lt;section&gt;\1\&lt;observation&gt;, so each test varies only the
    ''' project, section and observation.
    ''' </summary>
    Private Shared Function Finder(ByVal project As String, ByVal section As String, ByVal observation As String) As clsPathFinder
        Return New clsPathFinder With {.ProjectFolder = project, .SectionFolder = section, .InspectionFolder = "1", .ObservationFolder = observation}
    End Function

    ''' <summary>
    ''' Counts the CRLF-separated lines that are not empty, so an IsValidFolder report counts one
    ''' per line and an empty report counts zero.
    ''' </summary>
    Private Shared Function Lines(ByVal s As String) As Integer
        Return s.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Length
    End Function

    <Test>
    Public Sub PathFinder_FindsTheFilesByPrefix_AndReportsEveryMissingLevel()
        Dim f As clsPathFinder = Finder(Tree.Project, "1", "4")
        Assert.That(f.IsValidFolder, [Is].EqualTo(""))
        Dim obs As String = Path.Combine(Tree.Inspection, "4")
        ' Each file is expected by its letter prefix inside observation 4: P_ for the photo, T_
        ' for the statistics and C_ for the clip.
        Assert.That({f.AbsolutePhotoPath, f.AbsoluteStatisticsPath, f.AbsoluteVideoPath}, [Is].EqualTo({Path.Combine(obs, "P_joint.jpg"), Path.Combine(obs, "T_stats.txt"), Path.Combine(obs, "C_clip.avi")}))
        ' The folder "extra" exists but holds no files, so no photo path is expected.
        Assert.That(Finder(Tree.Project, "1", "extra").AbsolutePhotoPath, [Is].EqualTo(""))
        ' Section 2 is missing, so its section, inspection and observation levels give three
        ' lines. With the project itself missing, the project, JointExplorer, section, inspection
        ' and observation levels give five.
        Assert.That(Lines(Finder(Tree.Project, "2", "4").IsValidFolder), [Is].EqualTo(3))
        Assert.That(Lines(Finder(Path.Combine(Tree.Project, "none"), "1", "4").IsValidFolder), [Is].EqualTo(5))
    End Sub

    <Test>
    Public Sub Stepping_GoesThroughTheNumberedFoldersInNumericOrder()
        ' Starting at "10" checks numeric order: as text "10" sorts before "3", but as a number it
        ' is the last of 3, 4 and 10.
        Dim f As clsPathFinder = Finder(Tree.Project, "1", "10")
        f.ProbeFolders()
        ' Every stepping test calls ProbeFolders and then MoveOn before it reads the flags or
        ' moves.
        f.MoveOn()
        Assert.That({f.IsLast, f.hasNext, f.hasPrevious}, [Is].EqualTo({True, False, True}))
        ' At the last observation, GoNextObservation stays on "10".
        f.GoNextObservation()
        Assert.That(f.ObservationFolder, [Is].EqualTo("10"))
        f.GoFirstObservation()
        Assert.That({f.IsFirst, f.hasPrevious, f.hasNext}, [Is].EqualTo({True, False, True}))
        Dim seen As New List(Of String) From {f.ObservationFolder}
        While f.hasNext
            f.GoNextObservation()
            seen.Add(f.ObservationFolder)
        End While
        ' "extra" is not a number, so the stepping never visits it.
        Assert.That(seen, [Is].EqualTo({"3", "4", "10"}))
        f.GoPreviousObservation()
        Assert.That(f.ObservationFolder, [Is].EqualTo("4"))
        ' Section 5 gets a folder named "007", so that asking for "7" shows the folder is matched
        ' by its number, not its text.
        Directory.CreateDirectory(Path.Combine(Tree.Project, "JointExplorer", "5", "1", "007"))
        Dim zeros As clsPathFinder = Finder(Tree.Project, "5", "7")
        zeros.ProbeFolders()
        zeros.MoveOn()
        Assert.That(Directory.Exists(zeros.AbsoluteCurrentObservationFolder), [Is].True, "a folder named 007")
    End Sub

    <Test>
    Public Sub Stepping_ToAnObservationThatIsNotThere_GivesAQuestionMark()
        Dim f As clsPathFinder = Finder(Tree.Project, "1", "99")
        f.ProbeFolders()
        f.MoveOn()
        Assert.That(f.ObservationFolder, [Is].EqualTo("?"))
    End Sub

    <Test>
    Public Sub Statistics_TakeTheTextAfterTheFirstEqualsSign_AndKeepValuesTheFileLacks()
        Dim file1 As String = Path.Combine(Tree.Project, "stats1.txt")
        Dim file2 As String = Path.Combine(Tree.Project, "stats2.txt")
        ' Worked case: "min_width=a=b" keeps "a=b", which is everything after the first "=".
        ' "width=9" matches no box, and "gaps" has no "=", so the gaps box stays empty.
        File.WriteAllLines(file1, {"medial_width=1.5", "min_width=a=b", "width=9", "gaps"})
        File.WriteAllLines(file2, {"max_width=7"})
        Using w As New frmMain
            Tree.Invoke(w, "ReadStatistics", file1)
            ' The second file only sets max_width, so the average and minimum read from the first
            ' file are expected to stay.
            Tree.Invoke(w, "ReadStatistics", file2)
            Assert.That({w.txtAverageWidth.Text, w.txtMinimumWidth.Text, w.txtMaximumWidth.Text, w.txtGaps.Text}, [Is].EqualTo({"1.5", "a=b", "7", ""}))
        End Using
    End Sub

    <Test>
    Public Sub Zoom_StopsAbove200PercentAndBelow30Percent()
        Dim host As New Host
        host.Load("4", "1")
        Dim w As frmMain = host.Window
        Dim shown As New List(Of String)
        ' Each zoom-in multiplies by 1.2 from 100%, giving 120, 144, 173 and 207. At 207, which is
        ' already above 200, the fifth click changes nothing.
        For i As Integer = 1 To 5
            w.btnZoomIn.PerformClick()
            shown.Add(w.txtZoomDisplay.Text)
        Next
        w.btnFit.PerformClick()
        ' After Fit, each zoom-out multiplies by 0.8, giving 80, 64, 51, 41, 33 and 26. At 26,
        ' which is already below 30, the seventh click is refused.
        For i As Integer = 1 To 7
            w.btnZoomOut.PerformClick()
            shown.Add(w.txtZoomDisplay.Text)
        Next
        host.Send("CLOSE", "FINIALIZE")
        Assert.That(shown, [Is].EqualTo({"120%", "144%", "173%", "207%", "207%", "80%", "64%", "51%", "41%", "33%", "26%", "26%"}))
    End Sub
End Class
