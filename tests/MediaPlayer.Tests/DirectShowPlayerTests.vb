Imports System.Drawing.Imaging
Imports System.IO
Imports TORLATIX.Graphics.Video.MediaPlayer

''' <summary>Lets a test send the control a window message, as Windows would.</summary>
Public Class WheelPlayer
    Inherits UsrMediaPlayerDirectShow
    ''' <summary>
    ''' WndProc is protected, so this hands a built message straight to the control's own handler,
    ''' aimed at its Handle, with lParam left zero. A test can then drive message handling with no
    ''' real mouse or keyboard.
    ''' </summary>
    Public Sub Send(ByVal iMsg As Integer, ByVal iWParam As Integer)
        WndProc(Message.Create(Handle, iMsg, New IntPtr(iWParam), IntPtr.Zero))
    End Sub
End Class

''' <summary>
''' The DirectShow player control in a host form, one test a job.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class DirectShowPlayerTests
    Inherits PlayerTests(Of WheelPlayer)

    <Test>
    Public Sub PlaysPausesAndResumesWherePaused()
        ' The clip lasts 20 seconds, since Clips makes it with duration=20, so the duration reads
        ' 00:00:20.
        Assert.That(m_oPlayer.FormatedDuration, [Is].EqualTo("00:00:20"))
        m_oPlayer.PlayPause()
        Clips.Pump(1)
        Assert.That(m_oPlayer.IsPlaying(), [Is].True)
        m_oPlayer.PlayPause()
        Dim dPaused As Double = m_oPlayer.CurrentPosition
        ' One second of pumping before the pause, with a range of 0.7 to 1.5, leaves room for the
        ' time playback takes to start.
        Assert.That(dPaused, [Is].InRange(0.7, 1.5))
        Clips.Pump(0.5)
        Assert.That(m_oPlayer.IsPaused(), [Is].True)
        ' Half a second after the pause, the position must not have moved by more than 0.01.
        Assert.That(m_oPlayer.CurrentPosition, [Is].EqualTo(dPaused).Within(0.01))
        m_oPlayer.PlayPause()
        Clips.Pump(0.5)
        ' Paused at 1.0, for example, the position after half a second of playing must lie between
        ' 1.3 and 2.0.
        Assert.That(m_oPlayer.CurrentPosition, [Is].InRange(dPaused + 0.3, dPaused + 1))
        Assert.That(Clips.Child(m_oPlayer, "lbCurrentTime").Text, [Is].Not.EqualTo("00:00:00"))
        ' This is an exact match, with "Run" twice before "Paused". A change in when the control
        ' reports running breaks it.
        Assert.That(m_oEvents, [Is].EqualTo({"Run", "Run", "Paused", "Run"}))
    End Sub

    <Test>
    Public Sub StopRewindsReleasesAndReportsStopped()
        m_oPlayer.PlayPause()
        Clips.Pump(0.5)
        m_oPlayer.Stop()
        Assert.That(m_oPlayer.IsStoped(), [Is].True)
        ' After Stop the duration reads 0 and the last event is "Stoped", spelled as reported. The
        ' next PlayPause must start under 0.3, so Stop also rewinds.
        Assert.That(m_oPlayer.Duration, [Is].EqualTo(0))
        Assert.That(m_oEvents(m_oEvents.Count - 1), [Is].EqualTo("Stoped"))
        m_oPlayer.PlayPause()
        Assert.That(m_oPlayer.CurrentPosition, [Is].LessThan(0.3))
    End Sub

    <Test>
    Public Sub SeeksByPositionTextAndWheel()
        m_oPlayer.CurrentPosition = 8
        Assert.That(m_oPlayer.CurrentPosition, [Is].EqualTo(8).Within(0.01))
        m_oPlayer.CurrentPositionFormated = "00:00:12"
        Assert.That(m_oPlayer.CurrentPositionFormated, [Is].EqualTo("00:00:12"))
        ' WM_MOUSEWHEEL, one notch up: the bar moves one step and the position follows it.
        m_oPlayer.Send(&H20A, 120 << 16)
        ' WM_MOUSEWHEEL carries the wheel delta in the high word of wParam, so 120 << 16 is one
        ' notch.
        Assert.That(m_oEvents, Has.Member("Wheel 120"))
        Assert.That(CType(Clips.Child(m_oPlayer, "scrlbarPosition"), ScrollBar).Value, [Is].EqualTo(1))
        ' The position follows the bar, not the earlier 12 seconds: bar value 1 gives 0.2 seconds
        ' here.
        Assert.That(m_oPlayer.CurrentPosition, [Is].EqualTo(0.2).Within(0.01))
    End Sub

    <Test>
    Public Sub GrabsTheFrameAtThePosition()
        m_oPlayer.CurrentPosition = 5
        Dim oImage As Bitmap = CType(m_oPlayer.GrabPicture(), Bitmap)
        Assert.That(oImage.Size, [Is].EqualTo(New Size(160, 120)))
        ' This covers the left 41 columns of the top and bottom rows. The summed channel error
        ' must stay under 30; with Colour (48,96,192), a pixel of (50,94,190) scores 6.
        For x As Integer = 0 To 40
            For Each y As Integer In {0, 119}
                Dim c As Color = oImage.GetPixel(x, y)
                Assert.That(Math.Abs(CInt(c.R) - Clips.Colour.R) + Math.Abs(CInt(c.G) - Clips.Colour.G) + Math.Abs(CInt(c.B) - Clips.Colour.B), [Is].LessThan(30), "pixel " & x & "," & y)
            Next
        Next
        Dim sFile As String = Path.Combine(Clips.Folder, "grab.png")
        ' This overload writes the file; reading it back checks that the saved image keeps the
        ' clip's 160 x 120 size.
        m_oPlayer.GrabPicture(sFile, ImageFormat.Png)
        Using oSaved As Image = Image.FromFile(sFile)
            Assert.That(oSaved.Size, [Is].EqualTo(New Size(160, 120)))
        End Using
    End Sub

    <Test>
    Public Sub ShowsTheFilterGraph()
        Dim sGraph As String = m_oPlayer.GetFilterGraph()
        ' The text opens with the source filter, named after the clip file, then a pin line,
        ' separated by CRLF.
        StringAssert.StartsWith("Filter Name ->plain.avi" & vbCrLf & "Pin Name -> ", sGraph)
        Assert.That(m_oPlayer.GetCurrentFilterGraph(), [Is].EqualTo(sGraph))
    End Sub

    <Test>
    Public Sub HidesTheControlBar()
        m_oPlayer.CtlBarVisible = False
        ' With the bar hidden, the video area takes the whole size of the control.
        Assert.That(Clips.Child(m_oPlayer, "PicBackgroungVideoArea").Size, [Is].EqualTo(m_oPlayer.Size))
        m_oPlayer.CtlBarVisible = True
        Assert.That(Clips.Child(m_oPlayer, "pnlCommands").Visible, [Is].True)
    End Sub
End Class
