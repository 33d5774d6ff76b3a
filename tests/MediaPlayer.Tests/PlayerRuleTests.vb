Imports TORLATIX.Graphics.Video.MediaPlayer
Imports TORLATIX.Tech.Multimedia

''' <summary>
''' The rules the jobs rest on: time texts, the speed limits and the aspect of clips and grabs.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class PlayerRuleTests

    <Test>
    Public Sub TimeTextsAndSeconds()
        ' ToSeconds reads hours, minutes and seconds: 1*3600 + 2*60 + 5 = 3725.
        Assert.That(ToSeconds("01:02:05"), [Is].EqualTo(3725))
        ' A fractional seconds field is kept, so 12.5 comes back rather than 12.
        Assert.That(ToSeconds("00:00:12.5"), [Is].EqualTo(12.5))
        ' With only two fields the text counts as minutes and seconds: 2*60 + 30 = 150.
        Assert.That(ToSeconds("02:30"), [Is].EqualTo(150))
        ' Text that is not colon-separated numbers raises FormatException instead of giving 0.
        Assert.Throws(Of FormatException)(Sub() ToSeconds("1h"))
        Using oForm As New Form, oPlayer As New UsrMediaPlayerDirectShow
            oForm.Controls.Add(oPlayer)
            oForm.Show()
            ' With no media loaded the formatted position reads zero in the same hh:mm:ss form
            ' that the setter accepts.
            Assert.That(oPlayer.CurrentPositionFormated, [Is].EqualTo("00:00:00"))
            oPlayer.MediaUrl = Clips.Plain
            ' Setting the formatted text seeks, so "00:00:07" reads back as position 7 seconds.
            oPlayer.CurrentPositionFormated = "00:00:07"
            Assert.That(oPlayer.CurrentPosition, [Is].EqualTo(7))
            ' Past the end is ignored.
            oPlayer.CurrentPositionFormated = "00:01:00"
            Assert.That(oPlayer.CurrentPositionFormated, [Is].EqualTo("00:00:07"))
            oPlayer.DisposeVideoPlayer()
        End Using
    End Sub

    <Test>
    Public Sub SpeedStaysWithinItsLimits()
        Using oForm As New Form, oPlayer As New UsrMediaPlayerDirectShow
            oForm.Controls.Add(oPlayer)
            oForm.Show()
            oPlayer.MediaUrl = Clips.Plain
            ' The speed limits are checked while the clip is playing.
            oPlayer.PlayPause()
            ' Below the minimum of 1 nothing changes, not even by half a step.
            Assert.That(oPlayer.SpeedDecrease(), [Is].False)
            Clips.Pump(0.3)
            ' The lbSpeed label shows the speed as "x " with one decimal, so the refused decrease
            ' leaves "x 1.0".
            Assert.That(Clips.Child(oPlayer, "lbSpeed").Text, [Is].EqualTo("x 1.0"))
            ' Nine increases from 1 each succeed, taking the speed through 2 to 10.
            For i As Integer = 2 To 10
                Assert.That(oPlayer.SpeedIncrease(), [Is].True)
            Next
            ' At 10 a further increase returns False, so 10 is the top of the range.
            Assert.That(oPlayer.SpeedIncrease(), [Is].False)
            ' One step down from 10 is accepted, and the label then reads "x 9.0", so the steps
            ' are whole units at this end of the range.
            Assert.That(oPlayer.SpeedDecrease(), [Is].True)
            Clips.Pump(0.3)
            Assert.That(Clips.Child(oPlayer, "lbSpeed").Text, [Is].EqualTo("x 9.0"))
            oPlayer.DisposeVideoPlayer()
        End Using
    End Sub

    <Test>
    Public Sub DesignerCreatesTheAbstractControlAsItsConcreteClass()
        ' TypeDescriptor.CreateInstance is given the MustInherit base type itself. The test only
        ' needs an instance of that type back, which can only come from a subclass that the type's
        ' description supplies.
        Assert.That(ComponentModel.TypeDescriptor.CreateInstance(Nothing, GetType(AbstractDesignerUserControl), Nothing, Nothing), [Is].InstanceOf(Of AbstractDesignerUserControl))
    End Sub

    <Test>
    Public Sub AspectOfClipsAndGrabs()
        ' The wide clip's ratio must come out as 16/15, within a thousandth.
        Assert.That(clsAspectRatio.GetClipAspectRatio(Clips.Wide), [Is].EqualTo(16 / 15).Within(0.001))
        Assert.That(clsAspectRatio.GetClipAspectRatio(Clips.Plain), [Is].EqualTo(1))
        ' For a missing file the clip method gives 0 while the picture method gives 1, so the two
        ' fall back differently.
        Assert.That(clsAspectRatio.GetClipAspectRatio(Clips.Folder & "/none.avi"), [Is].EqualTo(0))
        Assert.That(clsAspectRatio.GetPictureAspectRatio(Clips.Folder & "/none.avi"), [Is].EqualTo(1))
        ' Fitted into a square, the picture is centred on the background colour.
        Using oSource As New Bitmap(100, 50)
            Using g As Graphics = Graphics.FromImage(oSource)
                g.Clear(Color.White)
            End Using
            ' A 100x50 picture that keeps its ratio inside 100x100 is drawn 100x50 in the middle,
            ' which leaves 25-pixel bands above and below in the given Black.
            Dim oFit As Bitmap = CType(clsAspectRatio.ResizeImage(oSource, 1, New Size(100, 100), True, Color.Black, Rectangle.Empty), Bitmap)
            ' Row 10 lies in the top band (rows 0 to 24), so it shows the background.
            Assert.That(oFit.GetPixel(50, 10).ToArgb(), [Is].EqualTo(Color.Black.ToArgb()))
            ' The centre lies inside the fitted white picture.
            Assert.That(oFit.GetPixel(50, 50).ToArgb(), [Is].EqualTo(Color.White.ToArgb()))
        End Using
    End Sub

    <Test>
    Public Sub GrabsOfWidePixelsAreTheWholeFrameWidened()
        ' ffmpeg's widening of the frame is the reference; both controls' grabs must show the same picture.
        Dim sRef As String = IO.Path.Combine(Clips.Folder, "wide.png")
        ' ffmpeg multiplies the width by the sample aspect ratio (iw*sar), keeps the height and
        ' writes one frame. WaitForExit makes sure wide.png is complete before it is loaded.
        Process.Start(New ProcessStartInfo("ffmpeg", "-v error -y -i " & Clips.Wide & " -vf scale=iw*sar:ih -frames:v 1 " & sRef) With {.UseShellExecute = False}).WaitForExit()
        Using oRef As New Bitmap(sRef)
            ' The same comparison runs for both controls, each on its own new form.
            For Each oPlayer As AbstractVideoUserControl In {New UsrMediaPlayerDirectShow, New UsrMediaPlayerGarleza}
                Using oForm As New Form
                    oForm.Controls.Add(oPlayer)
                    oForm.Show()
                    oPlayer.MediaUrl = Clips.Wide
                    Dim oGrab As Bitmap = CType(oPlayer.GrabPicture(), Bitmap)
                    oPlayer.DisposeVideoPlayer()
                    ' Both grabs must have the same widened size, and the control's type name is
                    ' the failure message.
                    Assert.That(oGrab.Size, [Is].EqualTo(New Size(171, 120)), oPlayer.GetType().Name)
                    Dim dDiff As Double = 0
                    For x As Integer = 0 To oGrab.Width - 1
                        For y As Integer = 0 To oGrab.Height - 1 Step 10
                            ' The reference may have another width, so x is mapped by integer
                            ' division to the matching reference column. y is used unchanged, so
                            ' the heights must agree.
                            Dim a As Color = oGrab.GetPixel(x, y), b As Color = oRef.GetPixel(x * oRef.Width \ oGrab.Width, y)
                            ' Each sampled pixel adds the mean absolute difference of its R, G and
                            ' B channels, a value from 0 to 255.
                            dDiff += (Math.Abs(CInt(a.R) - b.R) + Math.Abs(CInt(a.G) - b.G) + Math.Abs(CInt(a.B) - b.B)) / 3
                        Next
                    Next
                    ' With a step of 10 over 120 rows, 12 rows are sampled (0 to 110). Dividing by
                    ' width*12 gives the mean difference per sampled pixel, which must stay below
                    ' 6.
                    Assert.That(dDiff / (oGrab.Width * 12), [Is].LessThan(6), oPlayer.GetType().Name)
                End Using
            Next
        End Using
    End Sub
End Class
