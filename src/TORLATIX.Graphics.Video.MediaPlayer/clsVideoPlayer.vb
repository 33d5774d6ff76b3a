' Wraps a DirectShow filter graph, reached through the Quartz COM interop, to play one video file
' inside a host control's window. Load tears down any previous graph, renders the file, attaches
' the video window to the given handle, fits the picture to the control and leaves the graph
' paused at the start. The playback, seek and rate calls then act on interfaces cast from that
' single graph object. DestroyAll drops all of these interface fields together, so most members
' check for Nothing and fall back to a neutral result such as -1, 0 or an empty string. The
' picture is refitted to the control only when ReSizeMovieArea runs, which Load does once.
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports TORLATIX.Tech.Multimedia

Partial Friend Class clsVideoPlayer
    Implements IDisposable
    Private m_objFilterGraph  As QuartzTypeLib.FilgraphManager
    Private m_oBasicVideo     As QuartzTypeLib.IBasicVideo2
    Private m_oBasicAudio     As QuartzTypeLib.IBasicAudio
    Private m_oMediaControl   As QuartzTypeLib.IMediaControl
    Private m_oMediaPosition  As QuartzTypeLib.IMediaPosition
    Private m_oVideoWindow    As QuartzTypeLib.IVideoWindow
    Private m_MediaEvent      As QuartzTypeLib.IMediaEvent
    Friend m_IMediaEventEx As QuartzTypeLib.IMediaEventEx
    ''' <summary>
    ''' True after SpeakersActivated has muted the audio; the next call turns the sound back up.
    ''' </summary>
    Private bSepakersActivated As Boolean
    ''' <summary>
    ''' Host control whose client rectangle gives both the video window size and the letterboxed
    ''' picture area.
    ''' </summary>
    Private pnl As Control
    Private m_sCurrentVideoFile As String
    Private m_bkColorVideo As Color = Color.Black

    ''' <summary>
    ''' Reported by PlaybackGetState only while no graph is loaded.
    ''' </summary>
    Private m_EMediaState As MediaPlayerState = MediaPlayerState.MediaFinished
    Private m_ClipRatio As Single
    Private m_PicRatio As Single


    ''' <summary>
    ''' Values 0 to 2 match the filter states that IMediaControl.GetState returns. MediaFinished
    ''' never comes from the graph and is only reachable through the PlaybackGetState setter.
    ''' </summary>
    Enum MediaPlayerState
        Playing = 2
        Paused = 1
        Stopped = 0
        MediaFinished = 3
    End Enum

    'Properties
    Friend Property CurrentPosition() As Double
        Get
            If m_oMediaPosition IsNot Nothing Then
                Return m_oMediaPosition.CurrentPosition
            Else
                Return -1
            End If
        End Get
        Set(ByVal Value As Double)
            ' Only the upper bound is checked here. Duration is 0 with nothing loaded, so the
            ' check still runs without a graph.
            If (m_oMediaPosition IsNot Nothing) And (Value <= Duration) Then
                m_oMediaPosition.CurrentPosition = Value
            End If
        End Set
    End Property

    Friend Sub Dispose() Implements IDisposable.Dispose
        DestroyAll()
    End Sub

    Friend Function Load(ByVal sVideoFilename As String, ByVal oHWndOwner As IntPtr, ByVal oHWndUsr As IntPtr, ByVal pnl As Control) As Boolean
        Dim ofi As FileInfo

        Try
            ' A missing file returns False before DestroyAll, so a video that is already loaded is
            ' left untouched.
            ofi = New FileInfo(sVideoFilename)
            If Not ofi.Exists Then Exit Function
            DestroyAll()

            Me.pnl = pnl
            ' The graph manager object is kept as IMediaControl, and every other interface below
            ' is a cast of this same object.
            m_oMediaControl = New QuartzTypeLib.FilgraphManagerClass
            If m_oMediaControl Is Nothing Then Exit Function
            m_oMediaControl.RenderFile(ofi.FullName)

            If HasVideo() Then
                If HasAudio() Then
                    Try
                        ' Balance 0 is centred and volume 0 is full level, since IBasicAudio
                        ' volumes run from -10000 up to 0 in hundredths of a decibel. Failures are
                        ' ignored so the file still loads.
                        m_oBasicAudio.Balance = 0
                        m_oBasicAudio.Volume = 0
                    Catch ex As Exception

                    End Try
                End If

                m_oVideoWindow = CType(m_oMediaControl, QuartzTypeLib.IVideoWindow)

                If m_oVideoWindow IsNot Nothing Then
                    ' The style is applied before the owner. The owner and the message drain both
                    ' use oHWndUsr, so the video window's input messages reach that control.
                    m_oVideoWindow.WindowStyle = &H4000000 Or &H2000000
                    m_oVideoWindow.Owner = oHWndUsr.ToInt32
                    m_MediaEvent = CType(m_oMediaControl, QuartzTypeLib.IMediaEvent)
                    m_oVideoWindow.MessageDrain = oHWndUsr.ToInt32
                    m_oMediaPosition = CType(m_oMediaControl, QuartzTypeLib.IMediaPosition)
                    m_ClipRatio = clsAspectRatio.GetClipAspectRatio(ofi.FullName)
                    ' A zero ratio would make the width passed to KeepRectangleRatio zero and
                    ' collapse the picture to an empty rectangle.
                    If m_ClipRatio = 0 Then m_ClipRatio = 1
                    m_PicRatio = clsAspectRatio.GetPictureAspectRatio(ofi.FullName)

                    ReSizeMovieArea()

                    If m_oMediaPosition IsNot Nothing Then
                        ' Seeking to 0 at normal rate and pausing cues the first frame. This is
                        ' the only path that returns True; every earlier exit leaves the default
                        ' False.
                        m_oMediaPosition.CurrentPosition = 0.0#
                        m_oMediaPosition.Rate = 1.0#
                        m_oMediaControl.Pause()
                        m_sCurrentVideoFile = sVideoFilename
                        InvalidateBackGroundVideo()
                        Return True
                    End If
                End If
            End If
        Catch ex As COMException
            Throw ex
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub Unload()
        DestroyAll()
    End Sub

    Friend Sub PlaybackStart()
        If m_oMediaControl IsNot Nothing Then
            m_oMediaControl.Run()
            InvalidateBackGroundVideo()
        End If
    End Sub

    Friend Sub PlaybackStop()
        ' Rewinding before Stop makes the next PlaybackStart begin at the start.
        If m_oMediaPosition IsNot Nothing Then m_oMediaPosition.CurrentPosition = 0
        If m_oMediaControl IsNot Nothing Then m_oMediaControl.Stop()
    End Sub

    Friend Sub PlaybackPause()
        If m_oMediaControl IsNot Nothing Then
            m_oMediaControl.Pause()
        End If
    End Sub

    Friend Function PlaybackRate(ByVal dblRate As Double) As Boolean
        Try
            If m_oMediaPosition IsNot Nothing Then
                m_oMediaPosition.Rate = dblRate
                Return True
            End If
        Catch ex As COMException
            ' Returns False both on failure and when nothing is loaded, because the default result
            ' is never replaced.
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Sub PlaybackPosition(ByVal dSeconds As Double)
        Try
            If m_oMediaPosition IsNot Nothing Then

                ' Out-of-range requests are clamped rather than rejected: -5 seeks to 0, and 200
                ' on a 120-second clip seeks to 120. Any COM error is swallowed.
                If (dSeconds >= 0) And (dSeconds < m_oMediaPosition.Duration) Then
                    m_oMediaPosition.CurrentPosition = dSeconds
                Else
                    If dSeconds < 0 Then m_oMediaPosition.CurrentPosition = 0
                    If dSeconds >= m_oMediaPosition.Duration Then m_oMediaPosition.CurrentPosition = m_oMediaPosition.Duration
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Friend Property PlaybackGetState() As MediaPlayerState
        Get
            Dim CurrState As Integer
            ' With no graph loaded the state last set is reported, MediaFinished at first.
            If m_oMediaControl Is Nothing Then Return m_EMediaState
            ' Waits up to 1000 ms for a pending state change. The integer maps directly onto
            ' Stopped, Paused or Playing.
            m_oMediaControl.GetState(1000, CurrState)
            Return CType(CurrState, MediaPlayerState)
        End Get
        Set(ByVal Value As MediaPlayerState)
            m_EMediaState = Value
        End Set
    End Property

    Friend Function GrabPicture(ByVal sFilename As String, ByVal ImgFormat As System.Drawing.Imaging.ImageFormat) As Boolean
        ' Exceptions from the grab or the save propagate, so the result is only ever True.
        GrabPicture().Save(sFilename, ImgFormat)
        Return True
    End Function

    Friend Function GrabPicture() As Image

        Try
            Dim BufferHeader(13) As Byte
            Dim tmpData() As Byte
            Dim i As Long
            Dim Buffer() As Integer
            Dim quad_sq_sz As Long
            Dim hgt As Long
            Dim wid As Long
            Dim buf_sz As Long
            Dim pix As Image, objImage as Image

            If m_oMediaControl IsNot Nothing Then
                hgt = m_oBasicVideo.VideoHeight
                wid = m_oBasicVideo.VideoWidth

                ' GetCurrentImage returns a 40-byte info header followed by 32-bit pixels, so 10
                ' extra Integers hold the header. For 640x480 that is 307210 Integers, or 1228840
                ' bytes.
                quad_sq_sz = hgt * wid + 10
                buf_sz = quad_sq_sz * 4
                ReDim Buffer(quad_sq_sz - 1)

                ' get a bitmap from basicVideo2
                m_oBasicVideo.GetCurrentImage(buf_sz, Buffer(0))

                ' Header bytes 21-22 (image size) to 0, bytes 24-25 and 28-29 (pixels per meter)
                ' to &HB12; the header's bytes 20-31 are the Integers 5 to 7.
                Buffer(5) = Buffer(5) And &HFF0000FF
                Buffer(6) = (Buffer(6) And &HFFFF0000) Or &HB12
                Buffer(7) = (Buffer(7) And &HFFFF0000) Or &HB12

                ' turn the returned Buffer into a bitmap file by adding a BitmapFileHeader
                BufferHeader(0) = &H42
                BufferHeader(1) = &H4D

                ' The pixel data offset is 54, which is the 14-byte file header plus the 40-byte
                ' info header.
                BufferHeader(10) = &H36

                ' Plays the system beep on every grab.
                Beep()
                ' turn the returned Buffer into a bitmap file by adding a BitmapFileHeader
                Dim ms As New MemoryStream
                ms.Write(BufferHeader, 0, BufferHeader.Length)

                ' Each Integer is written as four bytes in machine order, rebuilding the DIB byte
                ' stream after the file header.
                For i = 0 To Buffer.Length - 1
                    tmpData = BitConverter.GetBytes(Buffer(i))
                    ms.Write(tmpData, 0, tmpData.Length)
                Next

                ms.Position = 0
                pix = Image.FromStream(ms)
                ' The decoded frame is reshaped with the picture aspect ratio read at Load.
                objImage = clsAspectRatio.ResizeImage(CType(pix, Bitmap), m_PicRatio, New Size(-1, -1), False, Color.Black, New Drawing.Rectangle(0, 0, 0, 0))
                Return objImage
            End If
        Catch ex As Exception
            Throw ex
        End Try

        ' Reached only when no graph is loaded.
        Return Nothing
    End Function

    Friend Sub DestroyAll()
        ' The graph is stopped, and the window hidden and detached from its owner, before the
        ' references are dropped.
        If m_oMediaControl IsNot Nothing Then m_oMediaControl.Stop()
        If m_oVideoWindow IsNot Nothing Then
            m_oVideoWindow.Visible = 0
            m_oVideoWindow.Owner = 0
        End If

        ' Clearing the file name as well leaves the object in the same state as a fresh instance.
        m_objFilterGraph = Nothing
        m_oBasicVideo = Nothing

        m_oBasicAudio = Nothing
        m_oMediaControl = Nothing
        m_oMediaPosition = Nothing
        m_oVideoWindow = Nothing
        m_MediaEvent = Nothing
        m_IMediaEventEx = Nothing
        m_sCurrentVideoFile = ""
    End Sub

    Private Function HasAudio() As Boolean
        Try
            ' The cast throws when the graph exposes no audio interface, which becomes False. With
            ' no graph at all the cast yields Nothing and the function still returns True.
            m_oBasicAudio = CType(m_oMediaControl, QuartzTypeLib.IBasicAudio)
            Return True
        Catch ex As Exception
            m_oBasicAudio = Nothing
            Return False
        End Try
    End Function

    Property CurrentPositionAsString() As String
        Get
            Try
                ' Seconds are added to midnight and formatted, so 3725 gives 01:02:05 and hours
                ' wrap after a day. Any conversion failure yields 00:00:00.
                Return Format(DateAdd("s", CurrentPosition, "00:00:00"), "HH:mm:ss")
            Catch ex As Exception
                Return "00:00:00"
            End Try
        End Get
        Set(ByVal Value As String)
            ' Goes through the CurrentPosition setter, so the same Duration limit applies.
            CurrentPosition = ModGeneralsConvertion.ToSeconds(Value)
        End Set
    End Property

    Public ReadOnly Property DurationToString() As String
        Get
            Try
                ' With nothing loaded, the Nothing reference throws and is caught as 00:00:00.
                Return Format(DateAdd("s", m_oMediaPosition.Duration, "00:00:00"), "HH:mm:ss")
            Catch ex As Exception
                Return "00:00:00"
            End Try
        End Get
    End Property


    Public ReadOnly Property Duration() As Double
        Get
            If m_oMediaPosition IsNot Nothing Then
                Return m_oMediaPosition.Duration
            Else
                Return 0
            End If
        End Get
    End Property

    Sub New()
        MyBase.New()
    End Sub

    'SetWindowPosition method: Repositions the window on the screen.
    Public Sub ReSizeMovieArea()
        ' The picture cannot be sized until the video interface is set.
        If m_oBasicVideo Is Nothing Then Exit Sub

        Dim rc As Drawing.Rectangle = pnl.ClientRectangle

        ' A zero-sized client area, such as a minimised form, leaves the last layout in place.
        If (rc.Height = 0) Or (rc.Width = 0) Then
            Exit Sub
        End If
        ' The window fills the whole client area. The destination rectangle, in window
        ' coordinates, is the letterboxed picture inside it.
        m_oVideoWindow.SetWindowPosition(rc.Left, rc.Top, rc.Width, rc.Height)
        ' The source width is scaled by the clip aspect ratio, so non-square pixels are displayed
        ' at their intended shape.
        rc = KeepRectangleRatio(rc, New Size(CInt(m_oBasicVideo.SourceWidth * m_ClipRatio), CInt(m_oBasicVideo.VideoHeight)))
        m_oBasicVideo.SetDestinationPosition(rc.Left, rc.Top, rc.Width, rc.Height)
    End Sub

    Private Function KeepRectangleRatio(ByVal RectangleControl As Drawing.Rectangle, ByVal VideoSize As System.Drawing.Size) As Drawing.Rectangle
        Dim dblAspectRatio As Double
        Dim rc As New Drawing.Rectangle(0, 0, 0, 0)

        ' Returns an empty rectangle for a zero-sized video.
        If (VideoSize.Width = 0) Or (VideoSize.Height = 0) Then Return rc

        dblAspectRatio = VideoSize.Height / VideoSize.Width
        rc.Width = RectangleControl.Width
        ' Fits the width first and falls back to fitting the height. For an 800x600 control and a
        ' 1280x720 video the height is 450, centred at Y 75. An 800x300 control gives 533x300,
        ' centred at X 133.
        rc.Height = CInt(RectangleControl.Width * dblAspectRatio)
        If rc.Height > RectangleControl.Height Then
            dblAspectRatio = VideoSize.Width / VideoSize.Height
            rc.Height = RectangleControl.Height
            rc.Width = CInt(rc.Height * dblAspectRatio)
        End If
        rc.X = (RectangleControl.Width - rc.Width) \ 2
        rc.Y = (RectangleControl.Height - rc.Height) \ 2
        Return rc
    End Function

    'Return the pins from the graph
    Public Function GetFilterGraphPins() As String
        If m_oMediaControl Is Nothing Then Return ""
        Dim oFilters As Object = Nothing
        Dim oPins As Object = Nothing
        Dim oFilter As QuartzTypeLib.IFilterInfo
        Dim oPin As QuartzTypeLib.IPinInfo
        Dim sAux As String = ""

        Try
            ' Builds one line per filter, each followed by a line for each of its pins.
            oFilters = m_oMediaControl.FilterCollection
            For Each oFilter In CType(oFilters, IEnumerable)
                sAux = sAux & "Filter Name ->" & oFilter.Name & vbCrLf
                oPins = oFilter.Pins
                For Each oPin In CType(oPins, IEnumerable)
                    sAux = sAux & "Pin Name -> " & oPin.Name & vbCrLf
                Next
            Next
        Finally
            ' Explicitly releases the COM collections once the loops finish or fail.
            If oFilters IsNot Nothing AndAlso Marshal.IsComObject(oFilters) Then Runtime.InteropServices.Marshal.ReleaseComObject(oFilters)
            If oPins IsNot Nothing AndAlso Marshal.IsComObject(oPins) Then Runtime.InteropServices.Marshal.ReleaseComObject(oPins)
        End Try
        Return sAux
    End Function

    Public Function SpeakersActivated() As Boolean
        Try
            ' HasAudio is called each time because And evaluates both sides. The first call mutes
            ' the sound and returns False. The next sets volume to -50 dB, shifts the balance
            ' toward the left channel and returns True.
            If HasAudio() And bSepakersActivated Then
                m_oBasicAudio.Volume = -5000
                m_oBasicAudio.Balance = -5000
                bSepakersActivated = False
                Return True
            Else
                m_oBasicAudio.Volume = -10000
                bSepakersActivated = True
                Return False
            End If
        Catch ex As Exception
            ' Any failure, such as a missing audio interface, clears the flag and returns False.
            bSepakersActivated = False
            Return bSepakersActivated
        End Try
    End Function

    Public Sub InvalidateBackGroundVideo()
        If m_oVideoWindow Is Nothing Then Exit Sub
        ' The border colour fills the part of the window outside the letterboxed picture.
        m_oVideoWindow.BorderColor = ColorTranslator.ToWin32(m_bkColorVideo)
    End Sub

    Public Property BackColorVideo() As Color
        Get
            Return m_bkColorVideo
        End Get
        Set(ByVal Value As Color)
            m_bkColorVideo = Value
            ' Applied at once when a window exists; otherwise it is applied by the next Load or
            ' PlaybackStart.
            InvalidateBackGroundVideo()
        End Set
    End Property

End Class
