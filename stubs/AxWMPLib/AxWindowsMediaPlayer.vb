' Stand-in for the Windows Media Player ActiveX control (the AxWMPLib interop), with only the members that
' part 007's forms call. There is no ActiveX here and no video renderer: the control is a panel that shows
' which file it plays and whether it plays; Debian's ffprobe reads the clip's duration, and a file that
' ffprobe cannot read raises MediaError. Linked into part 007's project.
Namespace Global.AxWMPLib

    Public Class _WMPOCXEvents_MediaErrorEvent
        Public pMediaObject As Object

        Public Sub New(ByVal pMediaObject As Object)
            Me.pMediaObject = pMediaObject
        End Sub
    End Class

    Public Delegate Sub _WMPOCXEvents_MediaErrorEventHandler(ByVal sender As Object, ByVal e As _WMPOCXEvents_MediaErrorEvent)

    Public Class AxWindowsMediaPlayer
        Inherits System.Windows.Forms.Panel
        Implements System.ComponentModel.ISupportInitialize

        Private ReadOnly lblState As New System.Windows.Forms.Label
        Private sUrl As String = ""
        Private oControls As WMPControls

        Public Event MediaError As _WMPOCXEvents_MediaErrorEventHandler

        Public Sub New()
            oControls = New WMPControls(Me)
            BackColor = System.Drawing.Color.Black
            lblState.Dock = System.Windows.Forms.DockStyle.Fill
            lblState.ForeColor = System.Drawing.Color.White
            lblState.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Controls.Add(lblState)
            ShowState("No media")
        End Sub

        Public Property OcxState As System.Windows.Forms.AxHost.State

        Public Property URL As String
            Get
                Return sUrl
            End Get
            Set(ByVal value As String)
                sUrl = If(value, "")
                ShowState("Ready")
            End Set
        End Property

        Public ReadOnly Property Ctlcontrols As WMPControls
            Get
                Return oControls
            End Get
        End Property

        Public Sub close()
            sUrl = ""
            ShowState("No media")
        End Sub

        Friend Sub Play()
            If sUrl = "" Then Return
            Dim sDuration As String = ProbeDuration(sUrl)
            If sDuration Is Nothing Then
                ShowState("Cannot play")
                RaiseEvent MediaError(Me, New _WMPOCXEvents_MediaErrorEvent(sUrl))
            Else
                ShowState("Playing (" & sDuration & " s)")
            End If
        End Sub

        Friend Sub StopPlaying()
            If sUrl <> "" Then ShowState("Stopped")
        End Sub

        Private Sub ShowState(ByVal sState As String)
            lblState.Text = "Windows Media Player stand-in" & vbCrLf & vbCrLf & sState & vbCrLf & System.IO.Path.GetFileName(sUrl)
        End Sub

        ' The clip's duration in seconds as ffprobe gives it, or Nothing when ffprobe cannot read the file.
        Private Shared Function ProbeDuration(ByVal sFile As String) As String
            Try
                Dim psi As New System.Diagnostics.ProcessStartInfo("ffprobe", "-v error -show_entries format=duration -of csv=p=0 """ & sFile & """")
                psi.UseShellExecute = False
                psi.RedirectStandardOutput = True
                psi.RedirectStandardError = True
                Using p As System.Diagnostics.Process = System.Diagnostics.Process.Start(psi)
                    Dim sOut As String = p.StandardOutput.ReadToEnd().Trim()
                    p.StandardError.ReadToEnd()
                    p.WaitForExit()
                    Dim d As Double
                    If p.ExitCode <> 0 OrElse Not Double.TryParse(sOut, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return Nothing
                    Return d.ToString("0.0", Globalization.CultureInfo.InvariantCulture)
                End Using
            Catch ex As System.ComponentModel.Win32Exception
                Return Nothing
            End Try
        End Function

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    ' The player's transport controls (Ctlcontrols).
    Public Class WMPControls
        Private ReadOnly oPlayer As AxWindowsMediaPlayer

        Friend Sub New(ByVal oPlayer As AxWindowsMediaPlayer)
            Me.oPlayer = oPlayer
        End Sub

        Public Sub play()
            oPlayer.Play()
        End Sub

        Public Sub [stop]()
            oPlayer.StopPlaying()
        End Sub
    End Class
End Namespace
