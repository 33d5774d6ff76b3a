Imports TORLATIX.Graphics.Video.MediaPlayer

''' <summary>
''' The Garleza player control in a host form, one test a job.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class GarlezaPlayerTests
    Inherits PlayerTests(Of UsrMediaPlayerGarleza)

    <Test>
    Public Sub PlaysPausesResumesAndStops()
        ' This follows the DirectShow test, but the pause is checked at once, with no pumping in
        ' between.
        Assert.That(m_oPlayer.FormatedDuration, [Is].EqualTo("00:00:20"))
        m_oPlayer.PlayPause()
        Clips.Pump(1)
        Assert.That(m_oPlayer.IsPlaying(), [Is].True)
        m_oPlayer.PlayPause()
        Dim dPaused As Double = m_oPlayer.CurrentPosition
        Assert.That(dPaused, [Is].InRange(0.7, 1.5))
        Assert.That(m_oPlayer.IsPaused(), [Is].True)
        m_oPlayer.PlayPause()
        Clips.Pump(0.5)
        Assert.That(m_oPlayer.CurrentPosition, [Is].InRange(dPaused + 0.3, dPaused + 1))
        m_oPlayer.Stop()
        Assert.That(m_oPlayer.IsStoped(), [Is].True)
        ' Here the list expects a single "Run" for each start, with "Stoped" last after the
        ' explicit Stop.
        Assert.That(m_oEvents, [Is].EqualTo({"Run", "Paused", "Run", "Stoped"}))
    End Sub

    <Test>
    Public Sub PlaysFromTheStartAfterStopAndAfterTheEnd()
        m_oPlayer.PlayPause()
        Clips.Pump(1)
        m_oPlayer.Stop()
        m_oPlayer.PlayPause()
        ' After Stop, PlayPause must start again under 0.3 seconds, which shows that Stop rewinds.
        Assert.That(m_oPlayer.CurrentPosition, [Is].LessThan(0.3))
        m_oPlayer.CurrentPosition = 19.5
        ' Seeking to 19.5 of 20 seconds and pumping 1.5 seconds carries playback past the end,
        ' which should record "Finished".
        Clips.Pump(1.5)
        Assert.That(m_oEvents, Has.Member("Finished"))
        m_oPlayer.PlayPause()
        Clips.Pump(0.5)
        Assert.That(m_oPlayer.IsPlaying(), [Is].True)
        ' A PlayPause after the end starts over from the beginning, so half a second in, the
        ' position lies between 0.2 and 1.
        Assert.That(m_oPlayer.CurrentPosition, [Is].InRange(0.2, 1))
    End Sub

    <Test>
    Public Sub WheelWhileStoppedDoesNotRaiseFinishedOnEveryTick()
        m_oPlayer.PlayPause()
        Clips.Pump(0.5)
        m_oPlayer.Stop()
        Dim oWndProc As Reflection.MethodInfo = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' This player has no Send helper like WheelPlayer's, so Control.WndProc is called by
        ' reflection. The message is WM_MOUSEWHEEL with one notch (120) in the high word of
        ' wParam.
        oWndProc.Invoke(m_oPlayer, {Message.Create(m_oPlayer.Handle, &H20A, New IntPtr(120 << 16), IntPtr.Zero)})
        Clips.Pump(1)
        ' For the second of pumping while stopped, the timer may record "Finished" at most once,
        ' not on each tick.
        Assert.That(m_oEvents.FindAll(Function(s) s = "Finished").Count, [Is].LessThanOrEqualTo(1))
    End Sub

    <Test>
    Public Sub Seeks()
        m_oPlayer.CurrentPosition = 8
        ' The tolerance here is 0.05, looser than the DirectShow test's 0.01.
        Assert.That(m_oPlayer.CurrentPosition, [Is].EqualTo(8).Within(0.05))
        m_oPlayer.CurrentPositionFormated = "00:00:12"
        Assert.That(m_oPlayer.CurrentPositionFormated, [Is].EqualTo("00:00:12"))
    End Sub

    <Test>
    Public Sub GrabsTheFrame()
        m_oPlayer.CurrentPosition = 5
        Dim oImage As Bitmap = CType(m_oPlayer.GrabPicture(), Bitmap)
        Assert.That(oImage.Size, [Is].EqualTo(New Size(160, 120)))
        ' Only the centre pixel of the 160 x 120 frame is checked, with the same summed error
        ' limit of 30 as elsewhere.
        Dim c As Color = oImage.GetPixel(80, 60)
        Assert.That(Math.Abs(CInt(c.R) - Clips.Colour.R) + Math.Abs(CInt(c.G) - Clips.Colour.G) + Math.Abs(CInt(c.B) - Clips.Colour.B), [Is].LessThan(30))
    End Sub

    <Test>
    Public Sub PropertiesDialogShowsTheClipAndSetsThePicture()
        ' A cinema stream's 2.35:1 lies beyond the aspect slider's 2.0.
        Dim oEngine As TORLATIX.Tech.Multimedia.clsVideoPlayback = CType(GetType(UsrMediaPlayerGarleza).GetField("oGarlezaComponent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(m_oPlayer), TORLATIX.Tech.Multimedia.clsVideoPlayback)
        ' The engine comes from the private field oGarlezaComponent. The aspect and a volume of
        ' -2000 are set before the dialog opens, so it has to show them.
        oEngine.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoAspectX, 2.35)
        oEngine.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoAspectY, 1.0)
        oEngine.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_Volume, -2000)
        CType(Clips.Child(m_oPlayer, "btnProperties"), Button).PerformClick()
        Clips.Pump(0.3)
        ' The dialog is looked up by name among the open forms after 0.3 seconds of pumping.
        Dim oDialog As Form = Application.OpenForms("dlgVideoPlayBackProperties")
        Assert.That(oDialog.Visible, [Is].True)
        ' Xvfb has no window manager to activate the new window, as a desktop does on Show.
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oDialog, {EventArgs.Empty})
        ' The frame size label shows the clip's 160 x 120, and the volume label shows the -2000
        ' set above.
        Assert.That(Clips.Child(oDialog, "lblFrameSize").Text, [Is].EqualTo("160 x 120"))
        Assert.That(Clips.Child(oDialog, "lblVolume").Text, [Is].EqualTo("-2000"))
        Dim oContrast As TrackBar = CType(Clips.Child(oDialog, "sliContrast"), TrackBar)
        oContrast.Value = 40
        ' Setting the slider's value updates its label at once, with no further pumping.
        Assert.That(Clips.Child(oDialog, "lblContrast").Text, [Is].EqualTo("40"))
        CType(Clips.Child(oDialog, "cmdSetDefaultValues"), Button).PerformClick()
        Assert.That(oContrast.Value, [Is].EqualTo(0))
        ' The defaults button resets both the slider and the engine's volume to 0.
        Assert.That(oEngine.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_Volume), [Is].EqualTo(0))
        CType(Clips.Child(oDialog, "OK_Button"), Button).PerformClick()
        ' Clicking OK hides the dialog.
        Assert.That(oDialog.Visible, [Is].False)
    End Sub
End Class
