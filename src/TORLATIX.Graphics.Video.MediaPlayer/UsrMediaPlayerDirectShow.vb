' Hosts a video player as a WinForms control: command buttons, a position scrollbar, time and
' speed labels and a status bar sit around a picture box that the single clsVideoPlayer instance
' draws into. Most properties forward straight to that player, while this control itself writes
' the player's PlaybackGetState (Playing, Paused, Stopped or MediaFinished), and the handlers and
' predicates below branch on that value. The expected order is MediaUrl to load, PlayPause to
' start or pause, then Timer ticks that refresh the labels and scrollbar, emulate speeds other
' than 1 by jumping the position, and call Stop when the end is reached. Stop calls DestroyAll on
' the player, so the next PlayPause loads the file again. Mouse messages are caught in WndProc and
' raised as the base class's click, double-click and wheel events.
Imports System.ComponentModel
Imports System.Threading

Public Class UsrMediaPlayerDirectShow
    Inherits AbstractVideoUserControl

    ''' <summary>
    ''' The one player instance for the control's whole life; DisposeVideoPlayer destroys its graph
    ''' but keeps the object, and later Load calls reuse it.
    ''' </summary>
    Private m_objVideoPlayer As New clsVideoPlayer
    Private m_oHWndOwner As IntPtr

    Private m_oHWndOwnerPic As IntPtr

    ''' <summary>
    ''' An empty or Nothing value means no media: PlayPause then does nothing, and the MediaUrl
    ''' setter skips loading.
    ''' </summary>
    Private m_strVideoURL As String = ""
    ''' <summary>
    ''' Playback multiplier shown in lbSpeed, where 1 is normal rate. The player itself always runs
    ''' at 1, and Timer_Tick adds the extra movement for other values. Read and write it through the
    ''' Speed property so the lock is taken.
    ''' </summary>
    Private m_Speed As Double = 1
    ''' <summary>
    ''' Upper limit checked by SpeedIncrease and btnIncreaseSpeed_Click before a speed is accepted.
    ''' </summary>
    Private m_SpeedMax As Double = 10
    Private m_SpeedMin As Double = 1
    ''' <summary>
    ''' When True, turning the wheel toward the user (negative delta) moves forward in the clip;
    ''' when False, a positive delta moves forward.
    ''' </summary>
    Private m_bMouseWheelDownMoveForward As Boolean
    ''' <summary>
    ''' Number of scrollbar units moved per wheel message, and the scrollbar runs from 0 at the
    ''' start of the clip to about 100 at the end.
    ''' </summary>
    Private m_iMouseWheelStep As Integer = 1

    Private m_sPathPhotoFileName As String

    ''' <summary>
    ''' The designer's play icon, saved so that pause, stop, finish and a new MediaUrl can put it
    ''' back after ImageList1 image 0 has replaced it during playback.
    ''' </summary>
    Dim ImagePlay As Image
    Dim isLicensed As Boolean = True
    ''' <summary>
    ''' Created together with the control, so MediaUrl and Hide can call Hide on it without a null
    ''' check.
    ''' </summary>
    Friend WithEvents FrmShowFilterGraph As New FrmShowFilterGraph

    Sub New()
        MyBase.New()
        InitializeComponent()
        'remember which image 
        ImagePlay = btnPlayPause.Image
    End Sub

    'VIRTUAL CONTROL PLAYER AREA

    Public Overrides Property MouseWheelStep() As Integer
        Get
            Return m_iMouseWheelStep
        End Get
        Set(ByVal value As Integer)
            m_iMouseWheelStep = value
        End Set
    End Property

    Public Overrides Property MouseWheelDownMoveForward() As Boolean
        Get
            Return m_bMouseWheelDownMoveForward
        End Get
        Set(ByVal value As Boolean)
            m_bMouseWheelDownMoveForward = value
        End Set
    End Property

    Public Overrides Property CtlBarVisible() As Boolean
        Get
            Return Me.pnlCommands.Visible
        End Get
        Set(ByVal value As Boolean)
            ' The helpers also resize the picture box and the movie area, so setting this property
            ' is not the same as toggling pnlCommands.Visible.
            If value Then
                ShowCtl()
            Else
                HideCtlBar()
            End If
        End Set
    End Property

    Public Overrides Property BackColorVideo() As Drawing.Color
        Get
            Return m_objVideoPlayer.BackColorVideo
        End Get
        Set(ByVal value As Drawing.Color)
            m_objVideoPlayer.BackColorVideo = value
        End Set
    End Property

    Public Overrides Property BtnGrabPictureVisible() As Boolean
        Get
            Return btnGrabPicture.Visible
        End Get
        Set(ByVal value As Boolean)
            btnGrabPicture.Visible = value
        End Set
    End Property

    Public Overrides Property BtnOpenFileVisible() As Boolean
        Get
            Return btnOpenFile.Visible
        End Get
        Set(ByVal value As Boolean)
            btnOpenFile.Visible = value
        End Set
    End Property

    Public Overrides Property bntSpeakerVisible() As Boolean
        Get
            Return bntSpeaker.Visible
        End Get
        Set(ByVal value As Boolean)
            bntSpeaker.Visible = value
        End Set
    End Property

    Public Overrides Property btnFullSizeVisible() As Boolean
        Get
            Return btnFullSize.Visible
        End Get
        Set(ByVal value As Boolean)
            btnFullSize.Visible = value
        End Set
    End Property

    Public Overrides Property ImageBackGround() As Drawing.Image
        Get
            Return PicBackgroungVideoArea.Image
        End Get
        Set(ByVal value As Drawing.Image)
            PicBackgroungVideoArea.Image = value
        End Set
    End Property
    Public Overrides Property BackColorVideoArea() As Drawing.Color
        Get
            Return PicBackgroungVideoArea.BackColor
        End Get
        Set(ByVal value As Drawing.Color)
            PicBackgroungVideoArea.BackColor = value
        End Set
    End Property

    <Category("VideoSettings"), DefaultValue(16.0R), Description("Set the upper range for the maximum speed")> _
    Public Overrides Property MaxIncreaseSpeed() As Double
        Get
            Return m_SpeedMax
        End Get
        Set(ByVal value As Double)
            m_SpeedMax = value
        End Set
    End Property

    Public Overrides Property MaxDecreaseSpeed() As Double
        Get
            Return m_SpeedMin
        End Get
        Set(ByVal value As Double)
            m_SpeedMin = value
        End Set
    End Property

    ''' <summary>
    ''' Named mutexes are operating-system objects, so every instance of this control in any process
    ''' on the machine shares these three locks. The position properties of separate players
    ''' therefore wait on one another.
    ''' </summary>
    Dim mutex1 As New Mutex(False, "Mutex position")
    Dim mutex2 As New Mutex(False, "Mutex position formated")
    Dim mutex As New Mutex(False, "Mutex Speed")
    ''' <summary>
    ''' The read and the write both hold the same lock, so a read never overlaps a write made
    ''' through this property. Values are in seconds: Timer_Tick adds Interval/1000 to this value
    ''' and compares the sum against Duration.
    ''' </summary>
    Public Overrides Property CurrentPosition() As Double
        Get
            mutex1.WaitOne()
            Try
                Return m_objVideoPlayer.CurrentPosition
            Catch ex As Exception
                Throw ex
            Finally
                mutex1.ReleaseMutex()
            End Try

        End Get
        Set(ByVal value As Double)
            mutex1.WaitOne()
            Try
                m_objVideoPlayer.CurrentPosition = value
            Catch ex As Exception
                Throw ex
            Finally
                mutex1.ReleaseMutex()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Uses its own lock, separate from CurrentPosition's, so a caller of the text form never waits
    ''' on a caller of the numeric form.
    ''' </summary>
    Public Overrides Property CurrentPositionFormated() As String
        Get
            mutex2.WaitOne()
            Try
                Return m_objVideoPlayer.CurrentPositionAsString

            Catch ex As Exception
                Throw ex

            Finally
                mutex2.ReleaseMutex()
            End Try
        End Get

        Set(ByVal value As String)
            mutex2.WaitOne()
            Try
                m_objVideoPlayer.CurrentPositionAsString = value
            Catch ex As Exception
                Throw ex
            Finally
                mutex2.ReleaseMutex()
            End Try

        End Set
    End Property

    Public Overrides ReadOnly Property Duration() As Double
        Get
            Return m_objVideoPlayer.Duration
        End Get
    End Property

    Public Overrides ReadOnly Property FormatedDuration() As String
        Get
            Return m_objVideoPlayer.DurationToString

        End Get
    End Property

    ''' <summary>
    ''' Failures are shown in a message box and not thrown, so the caller cannot tell whether the
    ''' file was written.
    ''' </summary>
    Public Overrides Sub GrabPicture(ByVal sFileName As String, ByVal ImgFormat As System.Drawing.Imaging.ImageFormat)
        Try
            m_objVideoPlayer.GrabPicture(sFileName, ImgFormat)
        Catch ex As Exception
            MessageBox.Show("Error ocurrs when taking the picture", "Video playback", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing after showing the error, so callers must check the result before using it.
    ''' </summary>
    Public Overrides Function GrabPicture() As Image
        Try
            Return m_objVideoPlayer.GrabPicture()
        Catch ex As Exception
            MessageBox.Show("Error ocurrs when taking the picture", "Video playback", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Private accessor over m_Speed that takes the machine-wide "Mutex Speed" lock, so the Timer
    ''' and the button handlers read and write the value one at a time.
    ''' </summary>
    Private Property Speed() As Double
        Get
            Try
                mutex.WaitOne()
                Dim valSpeed As Double = m_Speed
                Return valSpeed
            Catch ex As Exception
                Throw ex
            Finally
                mutex.ReleaseMutex()
            End Try

        End Get
        Set(ByVal value As Double)
            Try
                mutex.WaitOne()
                m_Speed = value
            Catch ex As Exception
                Throw ex
            Finally
                mutex.ReleaseMutex()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The step is always +1 whatever dValue is. The new speed is kept only if it stays at or
    ''' below m_SpeedMax; Timer_Tick plays it by position jumps while the player's rate stays 1.
    ''' </summary>
    Public Overrides Function SpeedIncrease(Optional ByVal dValue As Double = 1) As Boolean
        ' Trace: Speed 9 with m_SpeedMax 10 gives 10, which is accepted and returns True. Speed 10
        ' gives 11, which exits early and returns the default False.
        Dim newSpeed As Double = Speed
        newSpeed += 1
        If newSpeed = 0 Then
            newSpeed += 1
        End If
        If newSpeed > m_SpeedMax Then
            Exit Function
        End If
        Speed = newSpeed
        ' Writes the bare number, for example "2", and the next Timer tick replaces it with the "x
        ' 2.0" form.
        lbSpeed.Text = Speed
        Return True
    End Function

    ''' <summary>
    ''' The new speed is Speed + dValue, -1 by default. It is rejected below m_SpeedMin.
    ''' </summary>
    Public Overrides Function SpeedDecrease(Optional ByVal dValue As Double = -1) As Boolean
        ' Trace with the default m_SpeedMin of 1: Speed 2 gives 1, which is accepted. Speed 1
        ' gives 0, which becomes 0.5 and is rejected, returning False. If m_SpeedMin is set to
        ' 0.5, the same call sets Speed to 0.5.
        Dim newSpeed As Double = Speed + dValue
        If newSpeed = 0 Then
            newSpeed = Speed - 0.5
        End If
        If m_SpeedMin > newSpeed Then
            Exit Function

        End If
        Speed = newSpeed
        lbSpeed.Text = Speed
        Return True

    End Function

    Public Overrides Property MediaUrl() As String
        Get

            Return m_strVideoURL
        End Get
        Set(ByVal value As String)
            Try
                ' Whatever was playing is stopped first, even when the new value is empty, so
                ' assigning Nothing acts as an unload.
                m_objVideoPlayer.PlaybackStop()
                FrmShowFilterGraph.Hide()
                scrlbarPosition.Value = 0
                ' Marking the state as finished makes the scrollbar and wheel handlers ignore
                ' input until PlayPause sets Playing.
                m_objVideoPlayer.PlaybackGetState = clsVideoPlayer.MediaPlayerState.MediaFinished
                btnPlayPause.Image = ImagePlay
                statusBar.Text = m_objVideoPlayer.PlaybackGetState.ToString
                m_strVideoURL = value
                If Not value Is Nothing AndAlso Not value.Equals("") Then
                    ' Here the control's own handle is passed for both window arguments, unlike
                    ' PlayPause, which passes m_oHWndOwner as the owner. OnRun is raised only when
                    ' Load reports success.
                    Dim bRet As Boolean = m_objVideoPlayer.Load(m_strVideoURL, Me.Handle, Me.Handle, Me.PicBackgroungVideoArea)

                    If bRet Then
                        OnRun(Me, New EventArgs)
                    End If
                End If
            Catch ex As System.Runtime.InteropServices.COMException
                ' Load failures are reported to the user here, and the property keeps the new URL
                ' even though nothing was loaded.
                MessageBox.Show("Media Player cannot play the file. " & Environment.NewLine & _
                    "The Player might not support the file type or might not have the appropriated codec", "Media Player", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As Exception
                MessageBox.Show("Media Player cannot play the file. " & Environment.NewLine & _
                                "The Player might not support the file type or might not have the appropriated codec", "Media Player", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try
        End Set
    End Property
    Public Overrides Sub PlayPause()
        Try
            ' All three guards return silently, so a path that does not name an existing local
            ' file never starts playing through this method.
            If (m_strVideoURL Is Nothing) Then
                Exit Sub
            End If
            If m_strVideoURL.Equals("") Then Exit Sub
            If System.IO.File.Exists(m_strVideoURL) = False Then
                Exit Sub
            End If
            'play the graph
            If m_objVideoPlayer.PlaybackGetState <> clsVideoPlayer.MediaPlayerState.Playing Then
                m_objVideoPlayer.PlaybackGetState = clsVideoPlayer.MediaPlayerState.Playing
                ' A start from stopped or finished reloads the file; a paused graph resumes where
                ' it is. The owner window here is m_oHWndOwner, which stays IntPtr.Zero until Init
                ' is called.
                If m_objVideoPlayer.PlaybackGetState <> clsVideoPlayer.MediaPlayerState.Paused Then m_objVideoPlayer.Load(m_strVideoURL, m_oHWndOwner, Me.Handle, Me.PicBackgroungVideoArea)
                ' Read after the Load so the label shows the duration of the newly loaded graph.
                lbDurationTime.Text = m_objVideoPlayer.DurationToString()
                ' The timer starts before the graph runs, so the first tick already updates the
                ' labels and scrollbar.
                Timer.Start()
                m_objVideoPlayer.PlaybackStart()
                ' Image 0 of ImageList1 is shown while playing, and ImagePlay is shown in every
                ' other state.
                btnPlayPause.Image = ImageList1.Images.Item(0)
                statusBar.Text = m_objVideoPlayer.PlaybackGetState.ToString
                OnRun(Me, New EventArgs)
            Else
                'pause the graph
                m_objVideoPlayer.PlaybackPause()
                btnPlayPause.Image = ImagePlay
                m_objVideoPlayer.PlaybackGetState = clsVideoPlayer.MediaPlayerState.Paused
                statusBar.Text = m_objVideoPlayer.PlaybackGetState.ToString
                OnPaused(Me, New EventArgs)

            End If
        Catch ex As System.Runtime.InteropServices.COMException
            ' COM exceptions come from the media graph and are reported as codec errors; any other
            ' failure falls through to the general message.
            MessageBox.Show("Codecs error ->" & ex.Message(), "Basic Video Player")

        Catch ex As System.Exception
            MessageBox.Show("The video clip cannot be played. Reason ->" & ex.Message(), "Basic Video Player")

        End Try

    End Sub
    Public Overrides Sub [Stop]()
        ' A no-op when the state is Stopped or MediaFinished, so a second call raises no second
        ' OnStoped.
        If IsPlaying() Or IsPaused() Then
            m_objVideoPlayer.PlaybackStop()
            OnStoped(Me, New EventArgs)
            scrlbarPosition.Value = 0
            btnPlayPause.Image = ImagePlay
            m_objVideoPlayer.PlaybackGetState = clsVideoPlayer.MediaPlayerState.Stopped
            statusBar.Text = m_objVideoPlayer.PlaybackGetState.ToString ' MediaState "Stopped"
            Timer.Stop()
            ' After this call the graph is gone; PlayPause must Load again before anything can
            ' play.
            DisposeVideoPlayer()
            lbCurrentTime.Text = "00:00:00"
            lbDurationTime.Text = "00:00:00"
            lbSpeed.Text = "x 1.0"
        End If
    End Sub  'Stop

    ''' <summary>
    ''' Always reports True, and the setter discards its value.
    ''' </summary>
    Public Overrides Property HasLicense() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
    Public Overrides Sub InvalidateBackGroundVideo()
        m_objVideoPlayer.InvalidateBackGroundVideo()
    End Sub
    Public Overrides Sub DisposeVideoPlayer()
        m_objVideoPlayer.DestroyAll()
    End Sub

    Public Overrides Function AudioEnable() As Boolean
        ' A failed check turns the speaker button red, and nothing in this control sets the colour
        ' back.
        Dim bRet As Boolean = m_objVideoPlayer.SpeakersActivated()
        If bRet Then
            Return True
        Else
            bntSpeaker.BackColor = Color.Red
            Return False
        End If
    End Function

    Public Overrides Sub FocusScroll()
        scrlbarPosition.Focus()
    End Sub

    'handle the mouse wheel
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)


        ' Each handled branch raises the matching base class event. The coordinates come from
        ' LParam: for example, LParam &H00320064 gives x = &H64 = 100 from the low word and y =
        ' &H32 = 50 from the high word by integer division.
        Select Case m.Msg
            Case &H203
                Dim lParam As Integer = m.LParam.ToInt32
                Dim xCursor As Integer = lParam And &HFFFF
                Dim yCursor As Integer = lParam \ &H10000

                OnControlMouseDoubleclick(Me, New MouseEventArgs(MouseButtons.Left, 2, xCursor, yCursor, 0))
            Case &H206
                Dim lParam As Integer = m.LParam.ToInt32 'Parameter in the message,  lower word of value passed is the coordinates
                Dim xCursor As Integer = lParam And &HFFFF
                Dim yCursor As Integer = lParam \ &H10000 'high-order word of value passed is the coordinates
                ' The coordinates are computed here, but the event gets a click count and position
                ' of zero.
                OnControlMouseDoubleclick(Me, New MouseEventArgs(MouseButtons.Right, 0, 0, 0, 0))
            Case &H20A 'Mouse wheel scrolling
                ' The high word of the low 32 bits of WParam is the signed wheel delta, e.g. 120
                ' or -120 per notch; a 64-bit process may hand them on without the sign. Shifting
                ' them to the top of the Int64 and back keeps the sign.
                Dim delta As Integer = CInt(m.WParam.ToInt64() << 32 >> 48)  'Higher order bits holds the amount and direction
                ' The scrollbar handler seeks first, and then the wheel event is raised with the
                ' same delta.
                scrlbarPosition_MouseWheel(Me, New MouseEventArgs(MouseButtons.None, 0, 0, 0, delta))
                OnControlMouseWheel(Me, New MouseEventArgs(MouseButtons.None, 0, 0, 0, delta))

            Case &H202
                Dim lParam As Integer = m.LParam.ToInt32 'Parameter in the message,  lower word of value passed is the coordinates
                Dim xCursor As Integer = lParam And &HFFFF
                Dim yCursor As Integer = lParam \ &H10000 'high-order word of value passed is the coordinates
                OnControlMouseclick(Me, New MouseEventArgs(MouseButtons.Left, 1, xCursor, yCursor, 0))
            Case &H204
                Dim lParam As Integer = m.LParam.ToInt32 'Parameter in the message,  lower word of value passed is the coordinates
                Dim xCursor As Integer = lParam And &HFFFF
                Dim yCursor As Integer = lParam \ &H10000 'high-order word of value passed is the coordinates
                OnControlMouseclick(Me, New MouseEventArgs(MouseButtons.Right, 1, xCursor, yCursor, 0))

        End Select
        ' Runs for every message, including those handled above, so the standard WinForms mouse
        ' events still fire after the custom ones.
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Stores the owner window handle that PlayPause passes to Load. The MediaUrl setter ignores
    ''' this value and uses the control's own handle.
    ''' </summary>
    Public Sub Init(ByVal oHWndOwner As IntPtr)
        m_oHWndOwner = oHWndOwner
    End Sub
    ' Let's see wich are the filters loaded inside the directshow
    Public Function GetCurrentFilterGraph() As String
        ' Unlike GetFilterGraph, this passes any exception from the player on to the caller.
        Return m_objVideoPlayer.GetFilterGraphPins
    End Function
    '    'Hide the Bar CtLbar
    Private Sub HideCtlBar()
        pnlCommands.Hide()
        statusBar.Hide()
        ' The picture box is resized before ReSizeMovieArea runs, so the player works from the
        ' enlarged area.
        PicBackgroungVideoArea.Size = Me.Size
        m_objVideoPlayer.ReSizeMovieArea()
    End Sub


    'panel bar
    Private Sub ShowCtl()
        ' Example: a 640x480 control with a 40-pixel panel and a 22-pixel status bar gives a
        ' 640x418 video area.
        PicBackgroungVideoArea.Size = New Size(Me.Width, Me.Height - (pnlCommands.Height + statusBar.Height))
        pnlCommands.Show()
        statusBar.Show()
        m_objVideoPlayer.ReSizeMovieArea()
    End Sub



    '    'adjust video window whenever the viewer  changes size
    Private Sub UsrMediaPlayer_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged

        ' Resize below makes the same call, so one size change usually resizes the movie area
        ' twice.
        m_objVideoPlayer.ReSizeMovieArea()
    End Sub



    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick

        ' Only a playing clip is moved forward. A paused clip keeps its speed, and any other state
        ' resets the speed to 1.
        If m_objVideoPlayer.PlaybackGetState() = clsVideoPlayer.MediaPlayerState.Playing Then
            Dim value As Double
            ' Trace: with an Interval of 100 ms and Speed 3, each tick adds 100 × 2 / 1000 = 0.2 s
            ' on top of the 0.1 s of normal playback, which gives 3x overall. With Speed 0.5, each
            ' tick moves back 0.05 s.
            value = (Timer.Interval * (Speed - 1)) / 1000
            If (Speed <> 1) Then
                m_objVideoPlayer.CurrentPosition += value
            End If
        ElseIf Not m_objVideoPlayer.PlaybackGetState() = clsVideoPlayer.MediaPlayerState.Paused Then
            Speed = 1
        End If


        lbSpeed.Text = "x " & Speed.ToString("0.0")
        lbCurrentTime.Text = m_objVideoPlayer.CurrentPositionAsString
        moveScrollbarPosition()
        ' The end is detected one tick ahead, rounded to one decimal. Example: position 59.95 s,
        ' Interval 100 ms, duration 60 s gives round(60.05, 1) = 60.1, which is at least 60.0, so
        ' playback finishes.
        If Math.Round(CurrentPosition + (Timer.Interval / 1000), 1) >= Math.Round(Duration, 1) Then
            Speed = 1
            lbSpeed.Text = "x " & Speed.ToString("0.0")
            Timer.Enabled = False
            btnPlayPause.Image = ImagePlay
            ' Stop runs while the state is still Playing, so it raises OnStoped and destroys the
            ' graph. The lines after it then overwrite the state with MediaFinished and raise
            ' OnFinished, so a listener gets both events, stopped first.
            Me.Stop() 'Reset video display
            statusBar.Text = "Media Finished"
            m_objVideoPlayer.PlaybackGetState = clsVideoPlayer.MediaPlayerState.MediaFinished 'MediaState "Finished"
            lbCurrentTime.Text = m_objVideoPlayer.CurrentPositionAsString
            OnFinished(Me, New EventArgs)
        End If

    End Sub

    Private Sub moveScrollbarPosition()
        'Moves the scoll bar
        If m_objVideoPlayer.Duration > 0 Then

            ' Maps the position to 0–100; the Duration check above prevents division by zero.
            ' Example: duration 200 s and position 50 s give 100 − round(100 / 200 × 150) = 100 −
            ' 75 = 25.
            scrlbarPosition.Value = (100 - Math.Round(100 / m_objVideoPlayer.Duration * (m_objVideoPlayer.Duration - m_objVideoPlayer.CurrentPosition), 0))
        End If
    End Sub

    Private Sub btnOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click
        If OpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

            MediaUrl = OpenFileDialog.FileName
        End If
    End Sub
    Private Sub btnGrabPicture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabPicture.Click

        OnbtnGrabPricture(sender, e) 'User defined callback

    End Sub

    'in case there is a change of size call this method
    Private Sub UsrMediaPlayer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        m_objVideoPlayer.ReSizeMovieArea()

    End Sub
    Private Sub scrlbarPosition_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles scrlbarPosition.Scroll
        ' Also blocks seeking between a new MediaUrl and the first PlayPause, because the setter
        ' marks the state as finished.
        If m_objVideoPlayer.PlaybackGetState = clsVideoPlayer.MediaPlayerState.MediaFinished Then Exit Sub
        ' Ticks are held while the thumb is dragged so that moveScrollbarPosition does not pull it
        ' away from the user; EndScroll restarts them.
        If (e.Type = ScrollEventType.ThumbTrack) Then
            Timer.Stop()
        ElseIf (e.Type = ScrollEventType.EndScroll) Then
            Timer.Start()
        ElseIf (e.Type = ScrollEventType.SmallIncrement) Or (e.Type = ScrollEventType.SmallDecrement) Then

            Timer.Stop()
        End If
        Dim dDur As Double
        'Calculates the current position via the position of the scrollbar
        dDur = m_objVideoPlayer.Duration * 100
        ' This is the inverse of moveScrollbarPosition: value × (duration × 100 / 10000) equals
        ' value × duration / 100. For example, value 25 with a 200 s duration gives 50 s.
        m_objVideoPlayer.CurrentPosition = scrlbarPosition.Value * (dDur / 10000)
        lbCurrentTime.Text = m_objVideoPlayer.CurrentPositionAsString
    End Sub
    'control play
    Private Sub btnPlayPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlayPause.Click
        PlayPause()
    End Sub
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        [Stop]()
    End Sub
    'control speed 
    Private Sub btnReduceSpeed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSpeedDecrease.Click


        OnbtnDecSpeedClick(sender, e) 'User defined callback
        ' The user callback above fires in every state, but the speed changes only while the clip
        ' is Playing.
        If m_objVideoPlayer.PlaybackGetState() = clsVideoPlayer.MediaPlayerState.Playing Then
            If Speed <= m_SpeedMin Then
                Exit Sub

            End If
            Speed -= 1
            ' CInt rounds to the nearest integer, so any value that rounds to 1 (for example 1.4)
            ' snaps to exactly 1, and Timer_Tick then stops jumping.
            If CInt(Speed) = 1 Then Speed = 1
            lbSpeed.Text = "x " & Speed.ToString("0.0")
        End If
    End Sub

    Private Sub btnIncreaseSpeed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSpeedIncrease.Click


        OnIncSpeedClick(sender, e) 'User defined callback
        If m_objVideoPlayer.PlaybackGetState() = clsVideoPlayer.MediaPlayerState.Playing Then

            ' The limit is checked before the step: Speed 9 with a maximum of 10 becomes 10, and
            ' the next click is refused.
            If Speed >= m_SpeedMax Then
                Exit Sub

            End If
            Speed += 1
            If CInt(Speed) = 1 Then Speed = 1
            lbSpeed.Text = "x " & Speed.ToString("0.0")
        End If
    End Sub

    'I handled the mouse wheel in the WndProc cause mousewheel keep firing if you set the event handler "on mousewheel"
    Private Sub UsrMediaPlayer_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        ' The wheel itself is handled in WndProc; this handler only moves focus to the scrollbar.
        scrlbarPosition.Focus()

    End Sub

    Private Sub scrlbarPosition_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles scrlbarPosition.MouseWheel
        'Stops the timer, if the mouse wheel is turned
        Timer.Stop()
        ' The timer has already been stopped at this point, so when the media is finished this
        ' early return leaves it stopped.
        If m_objVideoPlayer.PlaybackGetState = clsVideoPlayer.MediaPlayerState.MediaFinished Then Exit Sub
        Dim dDur As Double

        ' Reached both from WndProc and from the scrollbar's own wheel event, and the same
        ' direction rule applies to either source.
        If m_bMouseWheelDownMoveForward Then
            If e.Delta < 0 Then
                ' The + 9 keeps the value at least 9 below Maximum. Example: with Maximum 100 and
                ' a step of 1, a value of 91 gives 101, so the thumb stays at 91.
                If scrlbarPosition.Value + m_iMouseWheelStep + 9 <= scrlbarPosition.Maximum Then
                    scrlbarPosition.Value += m_iMouseWheelStep
                End If
            Else
                ' A step that would go below 0 is refused rather than clamped. For example, value
                ' 2 with a step of 5 stays at 2.
                If scrlbarPosition.Value - m_iMouseWheelStep >= 0 Then
                    scrlbarPosition.Value -= m_iMouseWheelStep
                End If

            End If
        Else
            If e.Delta > 0 Then
                If scrlbarPosition.Value + m_iMouseWheelStep + 9 <= scrlbarPosition.Maximum Then
                    scrlbarPosition.Value += m_iMouseWheelStep
                End If
            Else
                If scrlbarPosition.Value - m_iMouseWheelStep >= 0 Then
                    scrlbarPosition.Value -= m_iMouseWheelStep
                End If
            End If
        End If

        dDur = m_objVideoPlayer.Duration * 100
        ' Uses the same scrollbar-to-seconds mapping as scrlbarPosition_Scroll.
        m_objVideoPlayer.CurrentPosition = scrlbarPosition.Value * (dDur / 10000)
        lbCurrentTime.Text = m_objVideoPlayer.CurrentPositionAsString

        'Restarts the timer
        Timer.Start()

    End Sub

    Private Sub bntSpeaker_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntSpeaker.Click
        AudioEnable()

    End Sub

    Public Overrides Function IsPaused() As Boolean
        ' These three predicates read only the state that this control writes. MediaFinished makes
        ' all three return False.
        Return m_objVideoPlayer.PlaybackGetState = clsVideoPlayer.MediaPlayerState.Paused
    End Function

    Public Overrides Function IsPlaying() As Boolean
        Return m_objVideoPlayer.PlaybackGetState = clsVideoPlayer.MediaPlayerState.Playing
    End Function

    Public Overrides Function IsStoped() As Boolean
        Return m_objVideoPlayer.PlaybackGetState = clsVideoPlayer.MediaPlayerState.Stopped
    End Function
    Private Sub btnFullSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFullSize.Click
        OnbtnFullSizeClick(Me, e)

    End Sub

    Public Function GetFilterGraph() As String
        Try
            Return m_objVideoPlayer.GetFilterGraphPins
        Catch ex As Exception
            ' Any failure returns this fixed text instead of throwing, unlike
            ' GetCurrentFilterGraph.
            Return "Cannot be retrived"
        End Try
    End Function
    Private Sub btnFilterGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilterGraph.Click
        ' The form is shown modally, so this handler blocks until the user closes it. The pin
        ' listing is read again each time the form opens.
        If FrmShowFilterGraph Is Nothing Then
            FrmShowFilterGraph = New FrmShowFilterGraph
        End If
        FrmShowFilterGraph.TextofRichTextBox = (m_objVideoPlayer.GetFilterGraphPins)
        FrmShowFilterGraph.ShowDialog()
    End Sub

    ''' <summary>
    ''' Overloads hides Control.Hide only when the call is made through this type. A call through a
    ''' base-class reference skips this method and leaves the filter-graph form visible.
    ''' </summary>
    Public Overloads Sub Hide()
        MyBase.Hide()
        FrmShowFilterGraph.Hide()
    End Sub

End Class
