Imports System.IO
Imports System.Reflection
Imports TORLATIX.PelreLor
Imports TORLATIX.PelreLor.Windows

''' <summary>One test a job: the host sends its messages to clsInterFace and uses frmMain as a user does.</summary>
<TestFixture>
Public Class JobTests
    ''' <summary>
    ''' A new host is created for each test.
    ''' </summary>
    Private host As Host

    <SetUp>
    Public Sub Start()
        host = New Host
    End Sub

    <TearDown>
    Public Sub Finish()
        ' Ends each test with the same CLOSE FINIALIZE message that a later test shows disposes
        ' the window.
        host.Send("CLOSE", "FINIALIZE")
    End Sub

    Private Shared Sub Press(ByVal w As frmMain, ByVal tag As String)
        ' The ToolBar property is not public, so it is read by reflection.
        Dim bar As ToolBar = CType(GetType(frmMain).GetProperty("ToolBar", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(w), ToolBar)
        For Each b As ToolBarButton In bar.Buttons
            ' Buttons are found by their Tag text, and each one that matches is clicked through
            ' OnButtonClick.
            If CStr(b.Tag) = tag Then Tree.Invoke(bar, "OnButtonClick", New ToolBarButtonClickEventArgs(b))
        Next
    End Sub

    Private Shared Function Enabled(ByVal w As frmMain) As String
        ' Gives the enabled states of First, Previous, Next and Last, in that order and
        ' comma-separated.
        Return String.Join(",", New Boolean() {w.toolBtnFirst.Enabled, w.toolBtnPrevious.Enabled, w.toolBtnNext.Enabled, w.toolBtnLast.Enabled})
    End Function

    <Test>
    Public Sub Load_ShowsTheObservationsPhotoStatisticsVideoAndNumber()
        ' Loads observation folder 4 below Tree.Inspection under observation number 333.
        host.Load("4", "333")
        Dim w As frmMain = host.Window
        Assert.That(w.Visible, [Is].True)
        ' Folder 4's photo is 40x240 and is shown at 100%.
        Assert.That(w.ptrBoxJointPhotos.Image.Size, [Is].EqualTo(New Size(40, 240)))
        Assert.That({w.txtAverageWidth.Text, w.txtMinimumWidth.Text, w.txtMaximumWidth.Text, w.txtStandardDeviation.Text, w.txtGaps.Text}, [Is].EqualTo({"4.4", "3.4", "5.4", "0.4", "4"}))
        Assert.That(w.AxWindowsMediaPlayer1.URL, [Is].EqualTo(Path.Combine(Tree.Inspection, "4", "C_clip.avi")))
        Assert.That(w.txtObservationNo.Text, [Is].EqualTo("333"))
        Assert.That(w.txtZoomDisplay.Text, [Is].EqualTo("100%"))
    End Sub

    <Test>
    Public Sub Move_ShowsAnotherObservation()
        host.Load("4", "333")
        ' The last two fields pick observation folder 10 and number 555.
        host.Send("MOVE", "1|1|10|555")
        Dim w As frmMain = host.Window
        Assert.That(w.ptrBoxJointPhotos.Image.Size, [Is].EqualTo(New Size(100, 600)))
        Assert.That(w.txtGaps.Text, [Is].EqualTo("10"))
        Assert.That(w.txtObservationNo.Text, [Is].EqualTo("555"))
    End Sub

    <Test>
    Public Sub Move_ToAnotherSectionAndInspection_ShowsIt_AndTheToolbarStepsThere()
        ' JointExplorer\3\2\{40,100}: copies of observations 4 and 10.
        For Each n As String In {"4", "10"}
            ' Folder names are n followed by "0", giving 40 and 100.
            Dim obs As String = Path.Combine(Tree.Project, "JointExplorer", "3", "2", n & "0")
            Directory.CreateDirectory(obs)
            For Each f As String In Directory.GetFiles(Path.Combine(Tree.Inspection, n))
                File.Copy(f, Path.Combine(obs, Path.GetFileName(f)), True)
            Next
        Next
        host.Load("3", "1")
        ' Moving to section 3, inspection 2, folder 40 must go through without a message.
        Assert.That(Tree.NextMessage(Sub() host.Send("MOVE", "3|2|40|7")), [Is].Null)
        Dim w As frmMain = host.Window
        Assert.That(w.ptrBoxJointPhotos.Image.Size, [Is].EqualTo(New Size(40, 240)))
        ' Folder 40 is the first of that inspection, so First and Previous are off.
        Assert.That(Enabled(w), [Is].EqualTo("False,False,True,True"))
        Press(w, "Next")
        Assert.That(w.txtGaps.Text, [Is].EqualTo("10"))
        ' The step tells the host MOVEON with section, inspection and the new folder, without any
        ' observation number.
        Assert.That(host.Received, [Is].EqualTo({"MOVEON 3|2|100"}))
    End Sub

    <Test>
    Public Sub Toolbar_StepsThroughTheObservations_AndTellsTheHost()
        ' Inspection 1/1 holds folders 3, 4 and 10, stepped through in number order rather than
        ' text order, where "10" would come before "3".
        host.Load("3", "1")
        Dim w As frmMain = host.Window
        ' Folder 3 is the first, so First and Previous are off.
        Assert.That(Enabled(w), [Is].EqualTo("False,False,True,True"))
        Press(w, "Next")
        Assert.That(w.ptrBoxJointPhotos.Image.Size, [Is].EqualTo(New Size(40, 240)))
        ' In the middle, at folder 4, every button is on.
        Assert.That(Enabled(w), [Is].EqualTo("True,True,True,True"))
        Press(w, "Next")
        Assert.That(w.txtGaps.Text, [Is].EqualTo("10"))
        ' At the last folder, 10, Next and Last are off.
        Assert.That(Enabled(w), [Is].EqualTo("True,True,False,False"))
        Press(w, "Previous")
        Press(w, "First")
        Assert.That(w.txtGaps.Text, [Is].EqualTo("3"))
        Press(w, "Last")
        ' Each press sends one MOVEON: Next 4, Next 10, Previous 4, First 3, Last 10.
        Assert.That(host.Received, [Is].EqualTo({"MOVEON 1|1|4", "MOVEON 1|1|10", "MOVEON 1|1|4", "MOVEON 1|1|3", "MOVEON 1|1|10"}))
    End Sub

    <Test>
    Public Sub Load_ShowsTheFirstPhotoAtItsSize()
        host.Load("4", "1")
        ' The picture box itself takes the photo's 40x240 size on load.
        Assert.That(host.Window.ptrBoxJointPhotos.Size, [Is].EqualTo(New Size(40, 240)))
    End Sub

    <Test>
    Public Sub PhotoTools_ZoomRotateFitAndDrag()
        host.Load("10", "1")
        Dim w As frmMain = host.Window
        w.btnZoomIn.PerformClick()
        w.btnZoomIn.PerformClick()
        ' Each zoom-in multiplies by 1.2: 100 to 120 to 144%. The 100x600 photo becomes 144x864.
        Assert.That(w.txtZoomDisplay.Text, [Is].EqualTo("144%"))
        Assert.That(w.ptrBoxJointPhotos.Size, [Is].EqualTo(New Size(144, 864)))

        ' A drag from y 300 to 250 scrolls the photo up by 50 and shows the drag cursor until the button is let go.
        Dim box As PictureBox = w.ptrBoxJointPhotos
        ' Scrolled to the top first, so the drag starts from a known position.
        w.Panel.AutoScrollPosition = New Point(0, 0)
        Tree.Invoke(box, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 20, 300, 0))
        Assert.That(box.Cursor, [Is].EqualTo(Cursors.Hand))
        Tree.Invoke(box, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 20, 250, 0))
        ' AutoScrollPosition reads back negative, so scrolling down by 50 shows as (0, -50).
        Assert.That(w.Panel.AutoScrollPosition, [Is].EqualTo(New Point(0, -50)))
        Tree.Invoke(box, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 20, 250, 0))
        Assert.That(box.Cursor, [Is].EqualTo(Cursors.Arrow))

        w.btnZoomOut.PerformClick()
        ' One zoom-out from 144% gives 115%, not the 120% that dividing by 1.2 would give, so
        ' zooming out does not exactly undo a zoom-in.
        Assert.That(w.txtZoomDisplay.Text, [Is].EqualTo("115%"))
        w.btnFit.PerformClick()
        Assert.That(w.txtZoomDisplay.Text, [Is].EqualTo("100%"))
        ' Fit returns to 100% here, with the photo at its own 100x600.
        Assert.That(w.ptrBoxJointPhotos.Size, [Is].EqualTo(New Size(100, 600)))
        w.btnRoateRight.PerformClick()
        ' Rotating right swaps the width and height.
        Assert.That(w.ptrBoxJointPhotos.Size, [Is].EqualTo(New Size(600, 100)))
        w.btnRotateLeft.PerformClick()
        w.btnRotateLeft.PerformClick()
        ' One right turn and two left turns make a net quarter turn, so the image stays 600x100.
        Assert.That(w.ptrBoxJointPhotos.Image.Size, [Is].EqualTo(New Size(600, 100)))
    End Sub

    <Test>
    Public Sub HideAndClose_HideTheWindow_AndFinializeDisposesIt()
        host.Load("4", "1")
        Dim w As frmMain = host.Window
        ' HIDE hides the window, and the MOVE after it shows the window again.
        host.Send("HIDE", "")
        Assert.That(w.Visible, [Is].False)
        host.Send("MOVE", "1|1|3|2")
        Assert.That(w.Visible, [Is].True)
        host.Send("CLOSE", "")
        ' CLOSE with an empty argument only hides the window. Only FINIALIZE disposes it.
        Assert.That(w.Visible Or w.IsDisposed, [Is].False)
        host.Send("CLOSE", "FINIALIZE")
        Assert.That(w.IsDisposed, [Is].True)
        ' None of these host messages is echoed back to the host.
        Assert.That(host.Received, [Is].Empty)
    End Sub

    <Test>
    Public Sub ReleaseMemory_DisposesThePlayerAndTheWindow()
        host.Load("4", "1")
        Dim w As frmMain = host.Window
        ' ReleaseMemory disposes both the media player control and the window.
        w.ReleaseMemory()
        Assert.That(w.AxWindowsMediaPlayer1.IsDisposed And w.IsDisposed, [Is].True)
    End Sub

    <Test>
    Public Sub ExitAndClosingTheWindow_AskTheHostToClose()
        host.Load("4", "1")
        Dim w As frmMain = host.Window
        ' The Exit menu hides the window and sends the host "CLOSE " with an empty argument.
        w.mnExit.PerformClick()
        Assert.That(w.Visible, [Is].False)
        ' The MOVE shows the window again, so that closing it can be checked from a visible state.
        host.Send("MOVE", "1|1|4|1")
        w.Close()
        ' Closing the window hides it without disposing it, and it also sends "CLOSE ".
        Assert.That(w.Visible Or w.IsDisposed, [Is].False)
        Assert.That(host.Received, [Is].EqualTo({"CLOSE ", "CLOSE "}))
    End Sub

    <Test>
    Public Sub Language_IsSetFromTheShippedFiles()
        ' The language name is accepted in lower case.
        host.Send("LANGUAGE", "uk")
        Assert.That(clsLanguageReader.getCurrentLanguage.getField("frmMain", "mnExit"), [Is].EqualTo("Exit"))
        ' An unknown language is reported with a message.
        Assert.That(Tree.NextMessage(Sub() host.Send("LANGUAGE", "XX")), [Is].EqualTo("Language not found"))
    End Sub

    <Test>
    Public Sub Help_ShowsAboutAndFrameworkInformation()
        host.Load("4", "1")
        Dim w As frmMain = host.Window
        Assert.That(Tree.NextMessage(Sub() w.mnAbout.PerformClick()), Does.StartWith("PelreLor ").And.EndsWith("Murten Switzerland"))
        ' The second help item's message starts with the running framework's Environment.Version.
        Assert.That(Tree.NextMessage(Sub() w.MenuItem2.PerformClick()), Does.StartWith("Framework version: " & Environment.Version.ToString))
    End Sub

    <Test>
    Public Sub Load_OfAMissingObservationFolder_SaysSo()
        ' A missing folder 99 is reported with the folder's path, and the window stays hidden.
        Dim msg As String = Tree.NextMessage(Sub() host.Load("99", "1"))
        Assert.That(msg, Does.Contain("The following observation folder doesn't exist " & Tree.Inspection).And.EndsWith("Therefore no data will be displayed. "))
        Assert.That(host.Window.Visible, [Is].False)
    End Sub
End Class
