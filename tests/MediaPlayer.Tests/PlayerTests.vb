Imports TORLATIX.Graphics.Video.MediaPlayer

''' <summary>
''' A player control of one engine in a host form, with the plain clip loaded; the jobs both engines share.
''' </summary>
Public MustInherit Class PlayerTests(Of TPlayer As {AbstractVideoUserControl, New})
    Protected m_oForm As Form
    Protected m_oPlayer As TPlayer
    ''' <summary>
    ''' Holds the names of the events raised by the player, in the order they came, for example
    ''' "Wheel 120" for a wheel delta of 120.
    ''' </summary>
    Protected m_oEvents As List(Of String)

    <SetUp>
    Public Sub Open()
        m_oEvents = New List(Of String)
        m_oForm = New Form With {.ClientSize = New Size(400, 340)}
        ' The player fills the 400x340 client area, so coordinates given to the video area fall
        ' inside it.
        m_oPlayer = New TPlayer With {.Dock = DockStyle.Fill}
        m_oForm.Controls.Add(m_oPlayer)
        m_oForm.Show()
        ' The handlers are attached before the media is loaded, so events raised while loading are
        ' recorded as well.
        AddHandler m_oPlayer.Run, Sub(s, e) m_oEvents.Add("Run")
        AddHandler m_oPlayer.Paused, Sub(s, e) m_oEvents.Add("Paused")
        AddHandler m_oPlayer.Stoped, Sub(s, e) m_oEvents.Add("Stoped")
        AddHandler m_oPlayer.Finished, Sub(s, e) m_oEvents.Add("Finished")
        AddHandler m_oPlayer.ControlMouseWheel, Sub(s, e) m_oEvents.Add("Wheel " & e.Delta)
        m_oPlayer.MediaUrl = Clips.Plain
    End Sub

    <TearDown>
    Public Sub Close()
        ' The video player is released before the form that holds the control is disposed.
        m_oPlayer.DisposeVideoPlayer()
        m_oForm.Dispose()
    End Sub

    <Test>
    Public Sub SpeedIncreasePlaysThatManyTimesFaster()
        m_oPlayer.PlayPause()
        ' Two increases from speed 1 give speed 3, which the label confirms below.
        Assert.That(m_oPlayer.SpeedIncrease(), [Is].True)
        Assert.That(m_oPlayer.SpeedIncrease(), [Is].True)
        Dim dStart As Double = m_oPlayer.CurrentPosition
        Clips.Pump(2)
        Assert.That(Clips.Child(m_oPlayer, "lbSpeed").Text, [Is].EqualTo("x 3.0"))
        ' At x 3, the 2 pumped seconds should advance the clip by about 6 seconds, and the range 4
        ' to 8 allows for timing.
        Assert.That(m_oPlayer.CurrentPosition - dStart, [Is].InRange(4.0, 8.0))
    End Sub

    <Test>
    Public Sub TurnsAudioOffAndOn()
        ' The first call turns audio off and returns False, and the second turns it back on and
        ' returns True.
        Assert.That(m_oPlayer.AudioEnable(), [Is].False)
        Assert.That(m_oPlayer.AudioEnable(), [Is].True)
    End Sub

    <Test>
    Public Sub RaisesFinishedAtTheEnd()
        ' Starting half a second before 20 s, so that the end is reached within the pumped second.
        m_oPlayer.CurrentPosition = 19.5
        m_oPlayer.PlayPause()
        Clips.Pump(1)
        Assert.That(m_oEvents, Has.Member("Finished"))
        ' Once the clip has finished, the player no longer reports playing.
        Assert.That(m_oPlayer.IsPlaying(), [Is].False)
    End Sub

    <Test>
    Public Sub ClicksOnTheVideoReachTheHost()
        ' The clicks must reach the host with button and point, in this order. A double click
        ' shows up as Click, Double, Click at the same point.
        Assert.That(Clips.ClickVideo(m_oPlayer), [Is].EqualTo({"Click Left 100,80", "Click Right 200,120", "Click Left 150,60", "Double Left 150,60", "Click Left 150,60"}))
    End Sub
End Class
