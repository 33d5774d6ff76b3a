' Shows one observation at a time: a photo that can be zoomed, panned and rotated, a video in a
' Windows Media Player control, and measurements read from a statistics text file, with the file
' paths taken from a clsPathFinder. SetPaths(clsPathFinder, clsInterFace) must run first, since
' navigation, Exit and Closing all use the two objects it stores. A toolbar click moves the path
' finder, reloads all three files, resets the zoom and reports the new folders to the client
' through SendMsgToClient. dZoomFactor is shared by the zoom buttons, ReDrawImage and
' FitImageToNormalSize, and StartPoint links MouseDown to the pan handlers.
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports System.io
Imports System.Text
Namespace Windows
    'The class implements the graphic user interface
    Partial Friend Class frmMain
        Inherits System.Windows.Forms.Form

        Private dlgLanguage As New DlgLanguageSelection
        'caches the informations collected from the case object

        Private objMyArrayList As clsMyArrayList
        ''' <summary>
        ''' Set only by the public SetPaths and then used by navigation and button updates.
        ''' </summary>
        Private objPathFinder As clsPathFinder
        Private objInterface As clsInterFace
        ''' <summary>
        ''' Current scale of the photo, where 1 shows it at 100%; the zoom buttons multiply it by
        ''' 1.2 or 0.8.
        ''' </summary>
        Private dZoomFactor As Double = 1
        Private Const dZoomIncrements As Double = 0.2

        ''' <summary>
        ''' Point where the mouse was pressed, in picture box coordinates.
        ''' </summary>
        Private StartPoint As New System.Drawing.Point
        ''' <summary>
        ''' When True, Closing does not send the CLOSE message to the client.
        ''' </summary>
        Friend NotSendMessageback As Boolean
        ''' <summary>
        ''' Set to True by the Closing handler.
        ''' </summary>
        Private bClosed As Boolean

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Shows the starting factor, "100%".
            setDisplayZoomFactor()
            'Add any initialization after the InitializeComponent() call

            AddHandler ptrBoxJointPhotos.MouseDown, AddressOf ptrBoxJointPhotos_MouseDown
        End Sub

#Region "Dispose Resources"
        ''' <summary>
        ''' Win32 CloseHandle, called by ReleaseMemory on the media player's handle.
        ''' </summary>
        <DllImport("Kernel32")> _
        Private Shared Function CloseHandle(ByVal handle As IntPtr) As Boolean
        End Function

#End Region
        'this event will be handled by the Toolbar and will serve to display
        'the right photo, video and statistics
        Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar.ButtonClick
            ' The button's Tag picks the action; any other tag skips the move but still resets the
            ' zoom, sends MOVEON and refreshes the buttons.
            Dim strButtonName As String = e.Button.Tag
            Select Case strButtonName
                Case "First"
                    objPathFinder.GoFirstObservation()
                    SetPaths()
                Case "Next"
                    objPathFinder.GoNextObservation()
                    SetPaths()
                Case "Previous"
                    objPathFinder.GoPreviousObservation()
                    SetPaths()
                Case "Last"
                    objPathFinder.GoLastObservation()
                    SetPaths()
            End Select
            ' The zoom is also reset when the new photo is missing, so an old photo left on screen
            ' returns to 100%.
            FitImageToNormalSize()
            ' The client gets the section, inspection and observation folders joined with "|" as
            ' one string.
            objInterface.SendMsgToClient("MOVEON", objPathFinder.SectionFolder & "|" & objPathFinder.InspectionFolder & "|" & objPathFinder.ObservationFolder)
            ' The private SetPaths leaves the buttons alone, so their state is refreshed here
            ' after the move.
            updateButtons()
        End Sub
        'enables or disables the buttons that move the position forward or backward
        Private Sub updateButtons()
            For Each bouton As ToolBarButton In ToolBar.Buttons
                Dim typeDeBonton As String = bouton.Tag
                Select Case typeDeBonton
                    Case "First"
                        ' First and Last stay enabled until the path finder is at that end.
                        bouton.Enabled = Not objPathFinder.IsFirst
                    Case "Next"
                        bouton.Enabled = objPathFinder.hasNext
                    Case "Previous"
                        bouton.Enabled = objPathFinder.hasPrevious
                    Case "Last"
                        bouton.Enabled = Not objPathFinder.IsLast
                End Select
            Next
        End Sub
        ' to close the application using the File/Exit menu
        Private Sub mnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnExit.Click
            ' Only the CLOSE message is sent; the form itself is not closed here.
            objInterface.SendMsgToClient("CLOSE", "")
        End Sub
        'Menü item Help/About
        Private Sub mnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnAbout.Click
            Dim strAbr As String = System.Windows.Forms.Application.ProductVersion
            MessageBox.Show("PelreLor " & strAbr & " © CD LAB AG Murten Switzerland", "PelreLor", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub
        Private Sub mnLanguage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        End Sub

        Private Sub ptrBoxJointPhotos_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ptrBoxJointPhotos.MouseMove
            If e.Button = MouseButtons.Left Then
                ' AutoScrollPosition reads as negative offsets but is set with positive ones, so
                ' subtracting it gives the current scroll. For example, with StartPoint.X 100, e.X
                ' 80 and a scroll of 50, the new scroll is 100 - 80 + 50 = 70, so the grabbed
                ' pixel stays under the cursor.
                Dim p As New Point(StartPoint.X - e.X - Panel.AutoScrollPosition.X, StartPoint.Y - e.Y - Panel.AutoScrollPosition.Y)
                Panel.AutoScrollPosition = p
            End If
        End Sub
        'Sets the drag start that MouseMove and MouseWheel pan by
        Private Sub ptrBoxJointPhotos_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            ' Wired with AddHandler in the constructor rather than with Handles.
            StartPoint = New Point(e.X, e.Y)
            ptrBoxJointPhotos.Cursor = System.Windows.Forms.Cursors.Hand
        End Sub
        Private Sub ptrBoxJointPhotos_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ptrBoxJointPhotos.MouseUp
            ptrBoxJointPhotos.Cursor = System.Windows.Forms.Cursors.Arrow
        End Sub
        'method to set the paths to the files of photo statistics and video
        Friend Sub SetPaths(ByVal objPathFinder As clsPathFinder, ByVal objInterface As clsInterFace)
            ' Keeps the collaborators for later navigation, Exit and Closing, then loads the
            ' current observation. A missing file only shows a message, and the other files still
            ' load.
            Me.objInterface = objInterface
            Me.objPathFinder = objPathFinder
            setPhoto(Me.objPathFinder.AbsolutePhotoPath)
            setStatistics(Me.objPathFinder.AbsoluteStatisticsPath)
            setVideo(Me.objPathFinder.AbsoluteVideoPath)
            txtObservationNo.Text = Me.objPathFinder.ObservationNumber
            updateButtons()
        End Sub
        'for MOVEON case
        Private Sub SetPaths()
            ' Loads the three files for the position the toolbar has just moved to.
            setVideo(objPathFinder.AbsoluteVideoPath)
            setPhoto(objPathFinder.AbsolutePhotoPath)
            setStatistics(objPathFinder.AbsoluteStatisticsPath)
            txtObservationNo.Text = objPathFinder.ObservationNumber
        End Sub

        Private Sub setVideo(ByVal sPath As String)
            If System.IO.File.Exists(sPath) Then
                ' The running video is stopped and closed before the URL changes, and the new one
                ' starts playing at once.
                Me.AxWindowsMediaPlayer1.Ctlcontrols.stop()
                Me.AxWindowsMediaPlayer1.close()
                Me.AxWindowsMediaPlayer1.URL = sPath
                Me.AxWindowsMediaPlayer1.Ctlcontrols.play()
            Else
                ' The previous video stays loaded when the new file is missing.
                MessageBox.Show("Video file not found", "PelreLor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Sub

        Private Sub setPhoto(ByVal sPath As String)
            If System.IO.File.Exists(sPath) Then
                ' The old photo is released before the next one is loaded.
                If Not ptrBoxJointPhotos.Image Is Nothing Then
                    ptrBoxJointPhotos.Image.Dispose()

                    ptrBoxJointPhotos.Image = Nothing
                End If
                ' Shown as a 32-bit copy: under Mono, libgdiplus corrupts its memory when a 24-bit
                ' photo that has been drawn is rotated.
                Using oPhoto As Image = Image.FromFile(sPath, True)
                    ' The copy is independent of oPhoto, so the loaded file can be released when
                    ' the Using block disposes it.
                    ptrBoxJointPhotos.Image = New Bitmap(oPhoto)
                End Using
                ' The new photo is shown at 100%.
                FitImageToNormalSize()
            Else
                ' The previous photo stays on screen when the new file is missing.
                MessageBox.Show("Image file not found", "PelreLor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Sub
        'try to open the file before reading
        Private Sub setStatistics(ByVal sPath As String)
            If System.IO.File.Exists(sPath) Then
                ReadStatistics(sPath)
            Else
                MessageBox.Show("Statistics file not found", "PelreLor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Sub
        'Read statistics from the file and assign the values to the textboxes
        Private Sub ReadStatistics(ByVal sPath As String)

            Dim objReader As StreamReader
            ' The reader is opened outside the Try, so only errors raised while reading are caught
            ' below.
            objReader = New StreamReader(sPath, System.Text.Encoding.UTF8)
            Dim str As String = ""
            Try
                ' Each line is matched by its key prefix and unknown lines are skipped. Text boxes
                ' are never cleared, so a key missing from this file keeps the value from the
                ' previous observation.
                While objReader.Peek() <> -1
                    str = objReader.ReadLine
                    If str.StartsWith("medial_width=") Then
                        txtAverageWidth.Text = EqualationRightPart(str)
                    ElseIf str.StartsWith("min_width=") Then
                        txtMinimumWidth.Text = EqualationRightPart(str)
                    ElseIf str.StartsWith("max_width=") Then
                        txtMaximumWidth.Text = EqualationRightPart(str)
                    ElseIf str.StartsWith("standard_deviation=") Then
                        txtStandardDeviation.Text = EqualationRightPart(str)
                    ElseIf str.StartsWith("gaps") Then
                        ' This key is matched without "=", so any line starting with "gaps" sets
                        ' the box and the last such line wins.
                        txtGaps.Text = EqualationRightPart(str)
                    End If
                End While
            Catch e As Exception
                ' Values read before the error stay in their text boxes.
                MessageBox.Show("Error when attenting to read the statistics file", "PelreLor", MessageBoxButtons.OK)
            Finally
                objReader.Close()
            End Try
        End Sub
        'return the equation's right part, example a=1 gives 1
        Private Function EqualationRightPart(ByVal str As String) As String
            Dim res As String = ""
            ' Everything after the first "=" is returned, so "a=1=2" gives "1=2", and a line
            ' without "=" gives "".
            If str <> "" And str.Contains("=") Then
                res = str.Substring(str.IndexOf("=") + 1)
            End If

            Return res
        End Function
        'release the memory and garbage collect the media player resources
        Friend Sub ReleaseMemory()


            ' The media player is disposed before the form itself; its handle is read while it
            ' still has one.
            CloseHandle(Me.AxWindowsMediaPlayer1.Handle)
            Me.AxWindowsMediaPlayer1.Dispose()
            ' Disposes the form itself after the player.
            Dispose(True)


        End Sub
        'called to resize the image
        Private Sub ReDrawImage(ByVal xPos As Integer, ByVal yPos As Integer)
            ' Resizes the photo to dZoomFactor and scrolls so that the image pixel at xPos, yPos
            ' stays at the same place in the panel. The zoom buttons pass the panel centre in
            ' content coordinates.
            If Not ptrBoxJointPhotos.Image Is Nothing Then

                setDisplayZoomFactor()
                ' Converts xPos from box pixels at the old size to image pixels.
                Dim lPicPheightFactor As Double = xPos / (ptrBoxJointPhotos.Width / ptrBoxJointPhotos.Image.Width)
                Dim lPicPwidthFactor As Double = yPos / (ptrBoxJointPhotos.Height / ptrBoxJointPhotos.Image.Height)
                Dim xPosOnBox, yPosOnBox As Double
                ' Position of the point inside the visible panel.
                xPosOnBox = xPos + Panel.AutoScrollPosition.X
                yPosOnBox = yPos + Panel.AutoScrollPosition.Y

                ptrBoxJointPhotos.Height = ptrBoxJointPhotos.Image.Height * dZoomFactor
                ptrBoxJointPhotos.Width = ptrBoxJointPhotos.Image.Width * dZoomFactor
                ptrBoxJointPhotos.Refresh()


                'set the position to the picture velocity
                Dim x As Integer = (lPicPheightFactor * dZoomFactor - xPosOnBox)
                Dim y As Integer = (lPicPwidthFactor * dZoomFactor - yPosOnBox)
                Panel.AutoScrollPosition = New Point(x, y)

            End If
        End Sub
        'Set the Zooming origin 
        Private Sub ptrBoxJointPhotos_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ptrBoxJointPhotos.MouseWheel
            ' The wheel only pans, with the same formula as MouseMove and only while the left
            ' button is held; the zoom is not changed.
            If e.Button = MouseButtons.Left Then
                Dim p As New Point(StartPoint.X - e.X - Panel.AutoScrollPosition.X, StartPoint.Y - e.Y - Panel.AutoScrollPosition.Y)
                Panel.AutoScrollPosition = p
            End If
        End Sub
        'Calls ReDrawIMage
        Private Sub ptrBoxJointPhotos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptrBoxJointPhotos.Click
            ' Applies the current zoom again around the panel centre. When the box already matches
            ' the zoom, the scroll does not change: with a 1000 px image at 1.2, a 1200 px box, a
            ' 400 px panel and a scroll of 100, x = (200 / 1.2) * 1.2 - 100 = 100.
            If ptrBoxJointPhotos.Image Is Nothing Then Return

            Dim lXPos, lYPos As Integer 'The center of the panel greate enough
            lXPos = Panel.Width / 2
            lYPos = Panel.Height / 2
            Dim lPicPheightFactor As Double = lXPos / (ptrBoxJointPhotos.Width / ptrBoxJointPhotos.Image.Width)
            Dim lPicPwidthFactor As Double = lYPos / (ptrBoxJointPhotos.Height / ptrBoxJointPhotos.Image.Height)
            Dim xPos, yPos As Double
            xPos = lXPos + Panel.AutoScrollPosition.X
            yPos = lYPos + Panel.AutoScrollPosition.Y


            ptrBoxJointPhotos.Height = ptrBoxJointPhotos.Image.Height * dZoomFactor
            ptrBoxJointPhotos.Width = ptrBoxJointPhotos.Image.Width * dZoomFactor
            ptrBoxJointPhotos.Refresh()

            'set the position to the picture velocity
            Dim x As Integer = (lPicPheightFactor * dZoomFactor - xPos)
            Dim y As Integer = (lPicPwidthFactor * dZoomFactor - yPos)
            ' Focus moves to the picture box so that it receives the MouseWheel events.
            ptrBoxJointPhotos.Focus()
            Panel.AutoScrollPosition = New Point(x, y)
        End Sub
        'Button Zoom IN
        Private Sub btnZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoomIn.Click
            ' Zooming in stays allowed while the factor is 2 or less: 1, 1.2, 1.44, 1.728, then
            ' 2.0736 (207%), where it stops.
            If Not ptrBoxJointPhotos.Image Is Nothing And Not IsMaxFactor() Then
                dZoomFactor = dZoomFactor * 1.2
                ' Subtracting AutoScrollPosition, which is zero or negative, turns the panel
                ' centre into content coordinates for ReDrawImage.
                ReDrawImage(CInt(Panel.Width / 2) - Panel.AutoScrollPosition.X, CInt(Panel.Height / 2) - Panel.AutoScrollPosition.Y)
            End If
        End Sub
        'Button Zoom Out
        Private Sub btnZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoomOut.Click
            ' Zooming out stops below 0.3: 0.8, 0.64, 0.512, 0.4096, 0.32768, then 0.262144 (26%).
            ' One step in and one out gives 0.96, not 1.
            If Not ptrBoxJointPhotos.Image Is Nothing And Not IsMinFacor() Then
                dZoomFactor = dZoomFactor * 0.8
                ReDrawImage(CInt(Panel.Width / 2) - Panel.AutoScrollPosition.X, CInt(Panel.Height / 2) - Panel.AutoScrollPosition.Y)
            End If
        End Sub
        'Button Rotate Right
        Private Sub btnRoateRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRoateRight.Click

            If Not ptrBoxJointPhotos.Image Is Nothing Then
                ' RotateFlip changes the displayed bitmap in place, then the box is resized to its
                ' new width and height at the current zoom.
                ptrBoxJointPhotos.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
                ReDrawImage(Panel.Width / 2, Panel.Height / 2)
            End If
        End Sub
        'Button Rotate Left
        Private Sub btnRotateLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRotateLeft.Click
            If Not ptrBoxJointPhotos.Image Is Nothing Then
                ptrBoxJointPhotos.Image.RotateFlip(RotateFlipType.Rotate270FlipNone)
                ReDrawImage(Panel.Width / 2, Panel.Height / 2)
            End If
        End Sub
        'Button Normal image size
        Private Sub btnFit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFit.Click
            FitImageToNormalSize()
        End Sub
        Private Sub FitImageToNormalSize()
            If Not ptrBoxJointPhotos.Image Is Nothing Then
                dZoomFactor = 1
                ' ReDrawImage sizes the box to the image's own pixels and updates the zoom
                ' display, then the view returns to the top left.
                ReDrawImage(Panel.Width / 2, Panel.Height / 2)
                Panel.AutoScrollPosition = New Point(0, 0)
            End If
        End Sub
        'record in the text box the zoom faktor
        Private Sub setDisplayZoomFactor()
            ' The factor is shown rounded to a whole percent, for example 0.96 shows as "96%".
            txtZoomDisplay.Text = Math.Round(100 * dZoomFactor, 0) & "%"
        End Sub
        'check if the zoom factor is too big
        Private Function IsMaxFactor() As Boolean
            Return dZoomFactor > 2
        End Function
        'check if the zoom factor is too small
        Private Function IsMinFacor() As Boolean
            Return dZoomFactor < 0.3
        End Function

        Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
            ' Closing is always cancelled, so the window stays open. Unless NotSendMessageback is
            ' set, the client is only told with CLOSE, and disposal is left to ReleaseMemory.
            e.Cancel = True
            Me.bClosed = True
            If Not NotSendMessageback Then
                objInterface.SendMsgToClient("CLOSE", "")
            End If

        End Sub
        'show message about the app informations
        Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
            ' Shows the runtime version and the name of the current thread's culture.
            Dim strFrameWorkVersion As String = System.Environment.Version.ToString
            Dim cultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
            Dim str As String = "Framework version: " & strFrameWorkVersion & vbCrLf & "Current culture informations: " & cultureInfo.Name & " " & cultureInfo.NativeName
            MessageBox.Show(str, "PelreLor", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End Sub

        Private Sub AxWindowsMediaPlayer1_MediaError(ByVal sender As Object, ByVal e As AxWMPLib._WMPOCXEvents_MediaErrorEvent) Handles AxWindowsMediaPlayer1.MediaError
            ' Playback errors only show a message; nothing is retried or reloaded.
            MessageBox.Show("An error in media player has occured", "Windows media player", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Sub
    End Class
End Namespace
