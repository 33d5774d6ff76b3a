' A video player user control that drives a clsVideoPlayback component, sending open, play, pause,
' stop, seek, speed, volume and frame-grab requests through ExecuteFunction, GetValue and SetValue
' with enmVPFuncID codes. Setting MediaUrl opens a clip, reads its duration, aspect ratios and
' native size, and starts the Timer. Each Tick refreshes the time and speed labels, moves the
' position bar and detects the end of the clip. The bar, the mouse wheel and the wheel messages
' caught in WndProc all seek by turning the bar value into seconds and writing CurrentPosition.
' The speed is kept in m_Speed and mirrored in dlgVideoPlayBackProperties, which shares the
' component. DisposeVideoPlayer has to be the last call, since it deinitializes the component and
' sets its field to Nothing.
Imports System.Drawing
Imports System.Drawing.Bitmap
Imports System.Drawing.Image

Imports TORLATIX.Tech.Multimedia
Imports TORLATIX.Tech

Public Class UsrMediaPlayerGarleza
    Inherits AbstractVideoUserControl

    ''' <summary>
    ''' Created with the control, and every playback request goes through this one instance until
    ''' DisposeVideoPlayer releases it.
    ''' </summary>
    Private oGarlezaComponent As New clsVideoPlayback
    Private isLicensed As Boolean
    Private m_oHWndOwner As IntPtr
    Private m_oHWndOwnerPic As IntPtr
    Private m_strVideoURL As String = "" 'objects
    Private m_Speed As Double = 1.0
    Private m_SpeedMax As Double = 10.0
    Private m_SpeedMin As Double = 1.0
    Private m_bMouseWheelDownMoveForward As Boolean
    Private m_iMouseWheelStep As Integer = 1
    ''' <summary>
    ''' Holds the designer's button image so PlayPause can put it back after ImageList1.Images(0)
    ''' has replaced it.
    ''' </summary>
    Private ImagePlay As Image
    Private m_sPathToGarleza As String
    Friend WithEvents dlgVideoPlayBackProperties As dlgVideoPlayBackProperties
    ''' <summary>
    ''' Aspect ratios from clsAspectRatio for the current clip: m_ClipRatio feeds SetVideoSize and
    ''' m_PicRatio sizes grabbed frames.
    ''' </summary>
    Private m_ClipRatio As Single
    Private m_PicRatio As Single
    ''' <summary>
    ''' Native horizontal and vertical sizes reported by the component, read in MediaUrl before
    ''' SetVideoSize uses them.
    ''' </summary>
    Private m_hSize As Long
    Private m_vSize As Long
    ''' <summary>
    ''' One named mutex guards the speed field and the other guards the component's position.
    ''' </summary>
    Private mutex As New System.Threading.Mutex(False, "Mutex Speed")
    Private mutex1 As New System.Threading.Mutex(False, "Mutex position")
    ''' <summary>
    ''' Set once the end of the clip has been handled, so Timer_Tick raises OnFinished for a stopped
    ''' graph only once; cleared when a new clip is opened.
    ''' </summary>
    Private bFinished As Boolean

    Public Sub New()

        InitializeComponent()
        ' Captured before any state change swaps the button image.
        ImagePlay = btnPlayPause.Image

        ' Points the component at a folder under the application startup path.
        oGarlezaComponent.PresetGarlezaPath(Application.StartupPath & "\Garleza")
        ' The argument is the video area's window handle and the same folder, joined by a
        ' semicolon, so the component draws into PicBackgroungVideoArea.
        oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidSetWindowAndMessage, PicBackgroungVideoArea.Handle.ToString & ";" & Application.StartupPath & "\Garleza")

        ' The dialog gets the component and the current speed limits; btnProperties_Click
        ' recreates it the same way if it has been disposed.
        dlgVideoPlayBackProperties = New dlgVideoPlayBackProperties(oGarlezaComponent, MaxIncreaseSpeed, MaxDecreaseSpeed)
        statusBar.Text = " Initialized"

    End Sub

    Public ReadOnly Property MediaPlayerState() As clsVideoPlayback.enmVPGraphState
        Get
            ' The component's numeric state code is returned as enmVPGraphState, and IsPlaying,
            ' IsPaused and IsStoped are built on it.
            Return oGarlezaComponent.GetValue(clsVideoPlayback.enmVPFuncID.vpfidGetCurrentGraphState)
        End Get
    End Property

#Region "atributes or properites"
    Public Overrides Property MouseWheelStep() As Integer
        Get
            Return m_iMouseWheelStep
        End Get
        Set(ByVal Value As Integer)
            m_iMouseWheelStep = Value
        End Set
    End Property

    Public Overrides Property MouseWheelDownMoveForward() As Boolean
        Get
            Return m_bMouseWheelDownMoveForward
        End Get
        Set(ByVal Value As Boolean)
            m_bMouseWheelDownMoveForward = Value
        End Set
    End Property

    Public Overrides Property BackColorVideo() As Color
        Get
        End Get
        Set(ByVal Value As Color)
        End Set
    End Property

    Public Overrides Property CtlBarVisible() As Boolean   'contains the commands panel, and the status bar
        Get
            Return pnlCommands.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' Showing the bar shrinks the video area to make room, and hiding it lets the video
            ' area fill the control.
            If Value = True Then
                ShowCtl()
            Else
                HideCtlBar()
            End If
        End Set
    End Property

    Public Overrides Property BtnGrabPictureVisible() As Boolean
        Get
            Return btnGrabPicture.Visible
        End Get
        Set(ByVal Value As Boolean)
            btnGrabPicture.Visible = Value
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

    Public Overrides Property BtnOpenFileVisible() As Boolean
        Get
            Return btnOpenFile.Visible
        End Get
        Set(ByVal Value As Boolean)
            btnOpenFile.Visible = Value
        End Set
    End Property

    Public Overrides Property bntSpeakerVisible() As Boolean
        Get
            Return bntSpeaker.Visible
        End Get
        Set(ByVal Value As Boolean)
            bntSpeaker.Visible = Value
        End Set
    End Property

    Public Overrides Property ImageBackGround() As Image
        Get
            Return PicBackgroungVideoArea.Image
        End Get
        Set(ByVal Value As Image)
            PicBackgroungVideoArea.Image = Value
        End Set
    End Property

    Public Overrides Property BackColorVideoArea() As Color
        Get
            Return PicBackgroungVideoArea.BackColor
        End Get
        Set(ByVal Value As Color)
            PicBackgroungVideoArea.BackColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Upper bound checked by SpeedIncrease; a rise past it is refused.
    ''' </summary>
    Public Overrides Property MaxIncreaseSpeed() As Double
        Get
            Return m_SpeedMax
        End Get
        Set(ByVal Value As Double)
            m_SpeedMax = Value
        End Set
    End Property

    ''' <summary>
    ''' Lower bound checked by SpeedDecrease; a drop below it is refused.
    ''' </summary>
    Public Overrides Property MaxDecreaseSpeed() As Double
        Get
            Return m_SpeedMin
        End Get
        Set(ByVal Value As Double)
            m_SpeedMin = Value
        End Set
    End Property

    Private Property Speed() As Double
        Get
            Dim mySpeed As Double
            ' WaitOne blocks until the mutex is free, and Finally releases it even when the body
            ' throws.
            mutex.WaitOne()
            Try
                mySpeed = m_Speed
            Catch ex As Exception
                Throw ex
            Finally
                mutex.ReleaseMutex()
            End Try
            Return mySpeed

        End Get
        Set(ByVal Value As Double)
            mutex.WaitOne()
            Try
                m_Speed = Value
            Catch ex As Exception
                Throw ex
            Finally
                mutex.ReleaseMutex()
            End Try

        End Set
    End Property

    Public Overrides Property CurrentPosition() As Double
        Get
            ' Reads and writes of the position both take mutex1 and release it in Finally.
            mutex1.WaitOne()

            Dim a As Double

            Try
                a = oGarlezaComponent.GetValue(clsVideoPlayback.enmVPFuncID.vpfidGetCurrentPosition)
            Catch ex As Exception
                Throw ex
            Finally
                mutex1.ReleaseMutex()
            End Try

            Return a
        End Get

        Set(ByVal Value As Double)
            mutex1.WaitOne()
            Try
                oGarlezaComponent.SetValue(clsVideoPlayback.enmVPFuncID.vpfidSetCurrentPosition, Value)
            Catch ex As Exception
                Throw ex
            Finally
                mutex1.ReleaseMutex()
            End Try

        End Set
    End Property

    Public Overrides Property CurrentPositionFormated() As String
        Get
            ' Adds the seconds to midnight and formats the time of day, so 3725 seconds shows as
            ' 01:02:05.
            Return Format(DateAdd("s", CurrentPosition, "00:00:00"), "HH:mm:ss")
        End Get
        Set(ByVal Value As String)
            ' The text is turned into seconds by ToSeconds and applied as a seek.
            CurrentPosition = ToSeconds(Value)
        End Set
    End Property

    Public Overrides ReadOnly Property Duration() As Double
        Get
            Return oGarlezaComponent.GetValue(clsVideoPlayback.enmVPFuncID.vpfidGetDuration)
        End Get
    End Property

    Public Overrides ReadOnly Property FormatedDuration() As String
        Get
            Return Format(DateAdd("s", Duration, "00:00:00"), "HH:mm:ss")
        End Get
    End Property
#End Region

#Region "Methods"

    Public Overrides Function GrabPicture() As Image
        'Media (video) Frame Grab
        Dim strTMPFileName As String
        Dim strTMPFileNameJPG As String
        ' GetTempFileName creates an empty file, which is deleted first so the component writes
        ' the grab to a free path; the JPG name is the same path with a new extension.
        strTMPFileName = IO.Path.GetTempFileName
        strTMPFileNameJPG = IO.Path.ChangeExtension(strTMPFileName, "jpg")
        Try
            If IO.File.Exists(strTMPFileName) Then
                IO.File.SetAttributes(strTMPFileName, IO.FileAttributes.Normal)
                IO.File.Delete(strTMPFileName)
            End If
            ' Only a retcWork result goes on to the resize; any other code returns Nothing.
            If oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidGrabPicture, strTMPFileName) = clsTech.enmRetCodes.retcWork Then

                ' ResizeFile writes a JPG from the raw grab using the picture aspect ratio, and a
                ' False result returns Nothing.
                If clsAspectRatio.ResizeFile(strTMPFileName, strTMPFileNameJPG, m_PicRatio) Then
                    Dim oImg As Image = Image.FromFile(strTMPFileNameJPG)
                    ' The frame is copied into a new Bitmap and the loaded image is disposed,
                    ' because Image.FromFile keeps its file locked until disposal, which would
                    ' block the deletes below.
                    Dim oImgAux As New Bitmap(oImg)
                    oImg.Dispose()

                    'Elimine los archivos auxiliares
                    If IO.File.Exists(strTMPFileName) Then
                        IO.File.SetAttributes(strTMPFileName, IO.FileAttributes.Normal)
                        IO.File.Delete(strTMPFileName)
                    End If
                    If IO.File.Exists(strTMPFileNameJPG) Then
                        IO.File.SetAttributes(strTMPFileNameJPG, IO.FileAttributes.Normal)
                        IO.File.Delete(strTMPFileNameJPG)
                    End If

                    Return oImgAux
                Else
                    Return Nothing
                End If

            End If
            Return Nothing
        Catch
            ' Any exception in the grab, the resize or the file handling gives Nothing instead of
            ' propagating.
            Return Nothing
        End Try
    End Function

    Public Overrides Sub GrabPicture(ByVal sFileName As String, ByVal ImgFormat As System.Drawing.Imaging.ImageFormat)
        ' Grabs a frame through the function overload and saves it in the given format.
        GrabPicture.Save(sFileName, ImgFormat)
    End Sub

    ''' <summary>
    ''' Raises Speed by one and applies it only if it does not pass m_SpeedMax. With the default
    ''' maximum of 10, Speed 1 becomes 2. From Speed 10 the candidate 11 is over the limit, so
    ''' nothing changes and the function returns its default, False.
    ''' </summary>
    Public Overrides Function SpeedIncrease(Optional ByVal dValue As Double = 1.0) As Boolean
        Dim dNuevaVelocidad As Double = Speed + 1
        ' A candidate of zero, reached from -1, is moved to 1 so the rate never becomes 0.
        If dNuevaVelocidad = 0.0 Then
            dNuevaVelocidad = dNuevaVelocidad + 1
        End If
        If m_SpeedMax < dNuevaVelocidad Then
        Else
            Speed = dNuevaVelocidad
            Me.dlgVideoPlayBackProperties.SetVideoPlayBackRate(Speed)
            Me.UpadteLabelSpeedValue()
            Return True
        End If
    End Function

    ''' <summary>
    ''' Adds dValue (default -1) to Speed, skipping zero, and applies the result only if it is not
    ''' below m_SpeedMin, else returns False. With the default minimum of 1, Speed 2 becomes 1. From
    ''' Speed 1 the candidate 0 turns into -1, which is below the minimum and is refused.
    ''' </summary>
    Public Overrides Function SpeedDecrease(Optional ByVal dValue As Double = -1.0) As Boolean
        Dim dNuevaVelocidad As Double = Speed + dValue
        If dNuevaVelocidad = 0.0 Then
            dNuevaVelocidad = dNuevaVelocidad - 1
        End If
        If m_SpeedMin > dNuevaVelocidad Then

        Else
            Speed = dNuevaVelocidad
            Me.dlgVideoPlayBackProperties.SetVideoPlayBackRate(Speed)
            Me.UpadteLabelSpeedValue()
            Return True
        End If
    End Function

    Public Overrides Property MediaUrl() As String
        Get
            Return m_strVideoURL

        End Get

        Set(ByVal Value As String)

            ' Nothing or an empty string unloads the clip: the timer stops, the dialog hides, and
            ' the component is stopped and closed unless it is already idle.
            If IsNothing(Value) OrElse Value.Equals("") Then
                m_strVideoURL = ""
                Timer.Stop()

                Me.dlgVideoPlayBackProperties.Hide()
                If Me.MediaPlayerState = clsVideoPlayback.enmVPGraphState.vpstIdle Then
                Else
                    oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidStop)
                    oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidClipClose)

                End If

            Else

                ' The clip is licensed before it is opened whenever HasLicense is set.
                If Me.HasLicense Then
                    oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidLicenseClip)
                End If
                m_strVideoURL = Value


                ' Cleared, with the timer started, before the open so the ticks follow the new
                ' clip.
                Me.bFinished = False
                Me.Timer.Start()

                ' Duration, aspect ratios and sizes are read only after the open, since they
                ' describe the clip just loaded.
                oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidClipOpen, Value)

                lbDurationTime.Text = Me.FormatedDuration
                statusBar.Text = " Media Loaded"

                m_ClipRatio = clsAspectRatio.GetClipAspectRatio(Value)
                m_PicRatio = clsAspectRatio.GetPictureAspectRatio(Value)

                m_hSize = oGarlezaComponent.GetValue(clsVideoPlayback.enmVPFuncID.vpfidGetHorzSize)
                m_vSize = oGarlezaComponent.GetValue(clsVideoPlayback.enmVPFuncID.vpfidGetVertSize)

                ' Uses m_ClipRatio, m_hSize and m_vSize, which must be set just above.
                SetVideoSize()

            End If
        End Set
    End Property

    Public Overrides Sub PlayPause()

        ' Playing or resuming counts as running, so the button pauses; any other state, including
        ' idle after an open, starts playback.
        If MediaPlayerState = clsVideoPlayback.enmVPGraphState.vpstPlaying Or MediaPlayerState = clsVideoPlayback.enmVPGraphState.vpstResuming Then

            oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidPause)
            ' The button shows ImageList1.Images(0) while paused and ImagePlay while playing.
            btnPlayPause.Image = ImageList1.Images(0)
            statusBar.Text = " Paused"
            Timer.Stop()
            OnPaused(Me, New EventArgs)

        Else
            btnPlayPause.Image = ImagePlay
            Timer.Start()
            Me.FocusScroll()
            statusBar.Text = " Playing"
            oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidPlay)
            ' The stored speed is reapplied right after Play so playback runs at the chosen rate.
            oGarlezaComponent.SetValue(clsVideoPlayback.enmVPFuncID.vpfidSetPlaybackRate, Speed)
            OnRun(Me, New EventArgs)
        End If

    End Sub

    Public Overrides Sub [Stop]()
        ' Has no effect when idle or opening.
        If Me.IsPlaying Or Me.IsPaused Then
            oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidStop) ' primero hay que parar el grafo o lanzara una excepcion
            OnStoped(Me, New System.EventArgs())

            ' Resets the bar, the timer and the labels to the start position.
            scrlbarPosition.Value = 0
            btnPlayPause.Image = ImageList1.Images(0)
            statusBar.Text = MediaPlayerState.ToString
            Timer.Stop()
            lbCurrentTime.Text = "00:00:00"
            lbSpeed.Text = "x 1.0"
            statusBar.Text = " Stopped"
        End If

    End Sub

    ''' <summary>
    ''' MediaUrl licenses each clip it opens while this is True.
    ''' </summary>
    Public Overrides Property HasLicense() As Boolean
        Get
            Return isLicensed
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then 'Conditions... (i.e.inicialization of the license 
                isLicensed = True
            Else
                isLicensed = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Tears the player down: it disposes the dialog; stops, closes and deinitializes the
    ''' component; stops the timer; closes both mutexes; and drops the component reference. Nothing
    ''' in the control may be used after this.
    ''' </summary>
    Public Overrides Sub DisposeVideoPlayer()
        If Not dlgVideoPlayBackProperties Is Nothing Then
            If Not dlgVideoPlayBackProperties.IsDisposed Then
                dlgVideoPlayBackProperties.Dispose()
            End If
        End If
        oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidStop)
        oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidClipClose)
        oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidDeinitClass)

        Timer.Stop()
        Timer.Dispose()
        mutex.Close()
        mutex1.Close()
        oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidDeinitClass)
        oGarlezaComponent = Nothing
        GC.Collect()

    End Sub

    ''' <summary>
    ''' Toggles mute and returns the new state: True when sound was turned on and False when it was
    ''' muted. The speaker button turns red when muted and green when on.
    ''' </summary>
    Public Overrides Function AudioEnable() As Boolean

        'if the audio is mute then the value=-10000
        'so if the value is different of -10000 the audio is on  
        '-----------------------------------------------------------
        If oGarlezaComponent.GetValue(clsVideoPlayback.enmVPFuncID.vpfidGetVolume) <> -10000 Then
            ' do audio off
            oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidSetVolume, -10000)
            bntSpeaker.BackColor = Color.Red
            Return False
        Else
            'if the audio is off then the value=0

            'so set to audio on
            '--------------------
            oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidSetVolume, 0)
            bntSpeaker.BackColor = Color.Green
            Return True
        End If

    End Function

#End Region

#Region "commands"

    Private Sub btnPlayPause_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPlayPause.Click
        PlayPause()
    End Sub

    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStop.Click
        Me.Stop()
    End Sub

    Private Sub btnGrabPicture_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGrabPicture.Click
        ' Only raises OnbtnGrabPricture; no frame is grabbed here.
        OnbtnGrabPricture(sender, e)

    End Sub

    Private Sub bntSpeaker_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bntSpeaker.Click
        AudioEnable()
    End Sub

    Private Sub btnProperties_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnProperties.Click
        ' Recreated when missing or disposed, for example after DisposeVideoPlayer, with the same
        ' arguments the constructor uses.
        If dlgVideoPlayBackProperties Is Nothing Or dlgVideoPlayBackProperties.IsDisposed Then
            dlgVideoPlayBackProperties = New dlgVideoPlayBackProperties(oGarlezaComponent, MaxIncreaseSpeed, MaxDecreaseSpeed)
        End If

        dlgVideoPlayBackProperties.TopMost = True
        dlgVideoPlayBackProperties.Show()
    End Sub

    Private Sub btnSpeedDecrease_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSpeedDecrease.Click
        ' The event is raised before the speed changes.
        OnbtnDecSpeedClick(sender, e)
        SpeedDecrease()
    End Sub

    Private Sub btnSpeedIncrease_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSpeedIncrease.Click
        OnIncSpeedClick(sender, e)
        SpeedIncrease()
    End Sub

    Private Sub btnOpenFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpenFile.Click
        If OpenFileDialog.ShowDialog() = DialogResult.OK Then
            ' Assigning MediaUrl runs every loading step for the chosen file.
            Me.MediaUrl = OpenFileDialog.FileName
        End If
    End Sub

#End Region

#Region "Timers"

#Region "Asincronus Timers"
    ''' <summary>
    ''' PlayPause, Stop, MediaUrl, the scroll handlers and the end check below start and stop this
    ''' timer.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer.Tick
        If IsPlaying() Then 'If is playing
            ' The speed is the engine's playback rate, set with it; no position jumps here.

        ElseIf IsPaused() Then

        ElseIf Not bFinished Then
            ' Neither playing nor paused means the graph stopped on its own, so the speed is reset
            ' and OnFinished is raised once, guarded by bFinished.
            Speed = 1
            'actualizar los datos del deslizador porque han llegado al final
            bFinished = True
            Me.OnFinished(Me, New System.EventArgs())
        End If

        ' The labels and the bar are refreshed on every tick, whatever the state.
        UpadteLabelSpeedValue()
        lbCurrentTime.Text = CurrentPositionFormated
        moveScrollbarPosition() 'Here is the correct placement to corret movement The Bar move asincronicaly the current time no update after the bar movement

        ' Looks one tick ahead. With Interval 500, position 119.6 and duration 120, Round(120.1,
        ' 1) >= 120.0, so the clip counts as finished half a second early and the timer is
        ' disabled.
        If Math.Round(CurrentPosition + Timer.Interval / 1000, 1) >= Math.Round(Duration, 1) Then
            bFinished = True
            Me.OnFinished(Me, New System.EventArgs())
            Speed = 1
            UpadteLabelSpeedValue()
            Timer.Enabled = False
            btnPlayPause.Image = ImageList1.Images(0)
            lbCurrentTime.Text = CurrentPositionFormated
            statusBar.Text = " Media Finished"


        End If

    End Sub
#End Region

    Private Sub HideCtlBar()
        pnlCommands.Hide()
        statusBar.Hide()
        ' The video area fills the whole control, since no room is needed for the bar.
        PicBackgroungVideoArea.Size = Me.Size
        oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidResetVideoSize) 'Redraw() With out redraw the bacground not get repaint 
    End Sub

    Private Sub ShowCtl()
        ' Subtracts the panel and status bar heights so the video area sits above them.
        PicBackgroungVideoArea.Size = New Size(Width, Height - (pnlCommands.Height + statusBar.Height))
        pnlCommands.Show()
        statusBar.Show()
        oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidResetVideoSize) 'Redraw() With out redraw the bacground not get repaint even the drawing position in the screen change.
    End Sub

    Private Sub moveScrollbarPosition()

        ' The guard avoids dividing by zero while no clip with a duration is loaded.
        If Duration > 0 Then
            ' Maps the position to a percentage. A 200 s duration at position 50 s gives 100 -
            ' Round(100/200*150) = 100 - 75 = 25.
            scrlbarPosition.Value = 100 - Math.Round(100 / Duration * (Duration - CurrentPosition), 0)

        End If
    End Sub

    Public Overrides Sub InvalidateBackGroundVideo()
        oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidResetVideoSize)
    End Sub

    Public Overrides Sub FocusScroll()
        scrlbarPosition.Focus()
    End Sub

    Private Sub scrlbarPosition_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles scrlbarPosition.Scroll
        ' Seeking is ignored while idle or opening.
        If IsStoped() Or MediaPlayerState = clsVideoPlayback.enmVPGraphState.vpstOpening Then Return

        ' Dragging the thumb or taking single steps stops the timer so the ticks do not move the
        ' bar under the user; EndScroll starts it again.
        If e.Type = ScrollEventType.ThumbTrack Then '0
            Timer.Stop()

        ElseIf e.Type = ScrollEventType.EndScroll Then '8
            Timer.Start()

        ElseIf e.Type = ScrollEventType.SmallIncrement Or e.Type = ScrollEventType.SmallDecrement Then
            Timer.Stop()
        End If


        'si un maximo de 10000 es lo que sube la barra, quiere decir que tantos funiten en
        'segundos habria que mover el CurrentPosition
        Dim auxMaximum As Double = Duration * 100
        ' The inverse of moveScrollbarPosition. Duration*100/10000 equals Duration/100, so for a
        ' 200 s clip a bar value of 25 seeks to 50 s.
        CurrentPosition = scrlbarPosition.Value * (auxMaximum / 10000)

        lbCurrentTime.Text = CurrentPositionFormated

    End Sub

    Private Sub scrlbarPosition_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles scrlbarPosition.MouseWheel
        ' The timer is stopped during the adjustment and started again at the end.
        Timer.Stop()
        If MediaPlayerState = clsVideoPlayback.enmVPGraphState.vpstOpening Then
            Return
        End If
        ' MouseWheelDownMoveForward picks the direction. When it is set, rolling toward the user
        ' (a negative delta) moves forward; otherwise a positive delta does.
        If m_bMouseWheelDownMoveForward Then
            If e.Delta < 0 Then
                ' The +9 keeps the value at least nine below Maximum. A step that would pass that,
                ' or go below zero, is skipped, and the seek below uses the unchanged value.
                If scrlbarPosition.Value + m_iMouseWheelStep + 9 <= scrlbarPosition.Maximum Then
                    scrlbarPosition.Value += m_iMouseWheelStep
                End If
            Else
                If scrlbarPosition.Value - m_iMouseWheelStep >= 0 Then
                    scrlbarPosition.Value -= m_iMouseWheelStep
                End If
            End If
        Else
            If e.Delta > 0 Then
                If Me.scrlbarPosition.Value + m_iMouseWheelStep + 9 <= scrlbarPosition.Maximum Then
                    Me.scrlbarPosition.Value += m_iMouseWheelStep
                End If
            Else
                If scrlbarPosition.Value - m_iMouseWheelStep >= 0 Then
                    scrlbarPosition.Value -= m_iMouseWheelStep
                End If
            End If
        End If
        ' Same value-to-seconds mapping as in the scroll handler.
        Dim auxMaximum As Double = Duration * 100
        CurrentPosition = scrlbarPosition.Value * (auxMaximum / 10000)
        lbCurrentTime.Text = CurrentPositionFormated
        Timer.Start()

    End Sub

    Private Sub UsrMediaPlayerGarleza_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Asks the component to refit the picture after every resize.
        InvalidateBackGroundVideo()
    End Sub
    Private Sub dlgVideoPlayBackProperties_VideoPlayBackRateChanged(ByVal sender As Object, ByVal iNewRate As Integer) Handles dlgVideoPlayBackProperties.VideoPlayBackRateChanged
        ' Keeps the control's speed in step with a rate chosen in the dialog.
        Speed = iNewRate
        UpadteLabelSpeedValue()

    End Sub

    Public Overrides Function IsPaused() As Boolean
        ' Pausing counts as paused and resuming as playing, so each of these passing states falls
        ' into exactly one of the two checks.
        Return MediaPlayerState = clsVideoPlayback.enmVPGraphState.vpstPaused Or MediaPlayerState = clsVideoPlayback.enmVPGraphState.vpstPausing
    End Function

    Public Overrides Function IsPlaying() As Boolean
        Return MediaPlayerState = clsVideoPlayback.enmVPGraphState.vpstPlaying Or MediaPlayerState = clsVideoPlayback.enmVPGraphState.vpstResuming
    End Function


    ''' <summary>
    ''' Only the idle state counts as stopped.
    ''' </summary>
    Public Overrides Function IsStoped() As Boolean
        Return MediaPlayerState = clsVideoPlayback.enmVPGraphState.vpstIdle
    End Function

    Private Sub UpadteLabelSpeedValue()
        ' One decimal place, so speed 2 shows as "x 2.0".
        lbSpeed.Text = "x " + Speed.ToString("0.0")
    End Sub
    ''' <summary>
    ''' Overloads hides the base Hide for calls made through this type, so the properties dialog is
    ''' hidden along with the control.
    ''' </summary>
    Public Overloads Sub Hide()
        MyBase.Hide()
        If Not dlgVideoPlayBackProperties Is Nothing Then
            dlgVideoPlayBackProperties.Hide()
        End If


    End Sub

    Protected Overloads Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Const WM_LBUTTONDBLCLK As Int32 = &H203 'Double click left mouse  Button
        Const WM_RBUTTONDOWN As Int32 = &H204 'click right mouse button
        Const WM_RBUTTONDBLCLK As Int32 = &H206  'Double click right mouse  Button
        Const WM_LBUTTONUP As Int32 = &H202  'release left mouse button
        Const WM_MOUSEWHEEL As Int32 = &H20A
        Dim ticksSinceStartup As Int32
        ' Mouse messages are turned into the base class's click and wheel events. For button
        ' messages, x comes from the low word of LParam and y from its high word.
        If m.Msg = WM_LBUTTONDBLCLK Then
            Dim lp As Int32 = m.LParam.ToInt32
            Dim xPos As Int32 = lp And &HFFFF
            Dim yPos As Int32 = lp \ 65536
            OnControlMouseDoubleclick(Me, New MouseEventArgs(MouseButtons.Left, 2, xPos, yPos, 0))
        End If
        If m.Msg = WM_RBUTTONDBLCLK Then
            Dim lp As Int32 = m.LParam.ToInt32
            Dim xPos As Int32 = lp And &HFFFF
            Dim yPos As Int32 = lp \ 65536
            ' Right double-clicks are reported with zero clicks and zero coordinates.
            OnControlMouseDoubleclick(Me, New MouseEventArgs(MouseButtons.Right, 0, 0, 0, 0))
        End If
        If m.Msg = WM_MOUSEWHEEL Then
            ' The high word of the low 32 bits of WParam holds the signed wheel delta, in multiples
            ' of 120; a 64-bit process may hand them on without the sign. The arithmetic shift back
            ' from the top of the Int64 keeps the sign, so rolling toward the user gives a negative value.
            ticksSinceStartup = CInt(m.WParam.ToInt64 << 32 >> 48)

            ' The wheel seeks through the bar's handler before the wheel event is raised.
            scrlbarPosition_MouseWheel(Me, New MouseEventArgs(MouseButtons.None, 0, 0, 0, ticksSinceStartup))

            OnControlMouseWheel(Me, New MouseEventArgs(MouseButtons.None, 0, 0, 0, ticksSinceStartup))
        End If

        If m.Msg = WM_LBUTTONUP Then

            Dim lp As Int32 = m.LParam.ToInt32
            Dim xPos As Int32 = lp And &HFFFF
            Dim yPos As Int32 = lp \ 65536
            OnControlMouseclick(Me, New MouseEventArgs(MouseButtons.Left, 1, xPos, yPos, 0))
        End If
        If m.Msg = WM_RBUTTONDOWN Then
            Dim lp As Int32 = m.LParam.ToInt32
            Dim xPos As Int32 = lp And &HFFFF
            Dim yPos As Int32 = lp \ 65536
            OnControlMouseclick(Me, New MouseEventArgs(MouseButtons.Right, 1, xPos, yPos, 0))
        End If

        ' Default processing still runs for every message, whether it was handled above or not.
        MyBase.WndProc(m)

    End Sub

    Private Sub btnFullSize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFullSize.Click
        OnbtnFullSizeClick(Me, e)
    End Sub

    ''' <summary>
    ''' Under best aspect fit, scales the view size by the clip's native width-to-height ratio and
    ''' by m_ClipRatio, then resets the video size. For 640x480, m_ClipRatio 0.75 and view size 100:
    ''' (640/480)*0.75*100 = 100. Without best fit it exits at L1 with no reset, and with a zero
    ''' ratio it goes straight to the reset.
    ''' </summary>
    Private Sub SetVideoSize()
        Dim nViewSize As Double
        Dim nHComponent As Double
        ' An error jumps to L2, where Erl names the labelled line that failed. A failure while
        ' reading the view size resumes at L0 so the reset still happens; a failure anywhere else
        ' ends the method quietly.
        On Error GoTo L2
        If oGarlezaComponent.GetValue(clsVideoPlayback.enmVPFuncID.vpfidIsBestAspectFit) Then
            If m_ClipRatio <> 0 Then
10:             nHComponent = oGarlezaComponent.GetValue(clsVideoPlayback.enmVPFuncID.vpfidGetViewSize)
                nViewSize = (m_hSize / m_vSize) * m_ClipRatio * nHComponent
11:             oGarlezaComponent.SetValue(clsVideoPlayback.enmVPFuncID.vpfidSetViewSize, nViewSize)
            End If
        Else
            GoTo L1
        End If
L0:
        oGarlezaComponent.ExecuteFunction(clsVideoPlayback.enmVPFuncID.vpfidResetVideoSize)
L1:
        Exit Sub
L2:
        If Erl() = 10 Then
            Resume L0
        End If

    End Sub

#End Region
End Class
