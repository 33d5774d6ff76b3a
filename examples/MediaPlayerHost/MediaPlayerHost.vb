Imports System.Drawing.Imaging
Imports TORLATIX.Graphics.Video.MediaPlayer

''' <summary>
''' Example host of part 004: a form with one player control docked, the clip given on the
''' command line: MediaPlayerHost.exe directshow|garleza FILE
''' </summary>
Module MediaPlayerHost

    Sub Main(ByVal args() As String)
        Dim sFile As String = args(args.Length - 1)
        Dim oForm As New Form
        oForm.Text = "Media player host - " & sFile
        oForm.ClientSize = New Size(480, 400)
        Dim oPlayer As AbstractVideoUserControl
        If args(0).ToLower() = "garleza" Then
            oPlayer = New UsrMediaPlayerGarleza
        Else
            oPlayer = New UsrMediaPlayerDirectShow
        End If
        oPlayer.Dock = DockStyle.Fill
        oPlayer.BtnOpenFileVisible = True
        oPlayer.bntSpeakerVisible = True
        oForm.Controls.Add(oPlayer)

        ' The grab button only tells the host, which takes the picture and saves it beside the clip.
        AddHandler oPlayer.btnGrabPricture, Sub(sender, e)
                                                oPlayer.GrabPicture(sFile & ".grab.png", ImageFormat.Png)
                                                Console.WriteLine("Picture saved: " & sFile & ".grab.png")
                                            End Sub
        AddHandler CType(oPlayer, ILayoutVideoPlayerControl).btnbtnFullSizeClick,
            Sub(sender, e) oForm.WindowState = If(oForm.WindowState = FormWindowState.Maximized, FormWindowState.Normal, FormWindowState.Maximized)
        AddHandler oPlayer.Finished, Sub(sender, e) Console.WriteLine("Finished")
        AddHandler oPlayer.ControlMouseclick, Sub(sender, e) Console.WriteLine("Click " & e.Button.ToString() & " at " & e.X & "," & e.Y)
        AddHandler oPlayer.ControlMouseDoubleclick, Sub(sender, e) Console.WriteLine("Double click " & e.Button.ToString() & " at " & e.X & "," & e.Y)
        AddHandler oForm.Shown, Sub(sender, e) oPlayer.MediaUrl = sFile
        AddHandler oForm.FormClosing, Sub(sender, e) oPlayer.DisposeVideoPlayer()
        Application.Run(oForm)
    End Sub

End Module
