' Presents a properties dialog for a video playback object. Each time the form is activated it
' reads the file, decoders, duration, frame size and the current picture and audio settings from
' the player, then maps them onto track bars using fixed ranges and scale factors. Every slider
' movement is written straight back to the player. Picture changes request a redraw when the
' player is paused or stopped, and playback-rate changes are also announced to listeners through
' VideoPlayBackRateChanged. All handlers share the player passed to the constructor, and
' DisplaySettings must run before the defaults button can restore the aspect ratio, because it
' fills the stored aspect components.
Imports TORLATIX.Core
Imports TORLATIX.Core.clsCore.enmClassTypes

Public Class dlgVideoPlayBackProperties

    ''' <summary>
    ''' The rate is passed as Integer, so the Double values handed to OnVideoPlayBackRateChanged are
    ''' implicitly converted to whole numbers.
    ''' </summary>
    Public Delegate Sub PlayBackRateChanged(ByVal sender As System.Object, ByVal iNewRate As Integer)

    Public Event VideoPlayBackRateChanged As PlayBackRateChanged

    ''' <summary>
    ''' Public wrapper so both this dialog and outside code can raise VideoPlayBackRateChanged; with
    ''' no subscribers RaiseEvent does nothing.
    ''' </summary>
    Public Sub OnVideoPlayBackRateChanged(ByVal sender As System.Object, ByVal iNewRate As Integer)
        RaiseEvent VideoPlayBackRateChanged(sender, iNewRate)
    End Sub

    ' Dialog Benutzeroberflächen
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Hide instead of Close keeps the instance and its stored fields alive, so the same dialog
        ' can be shown again and will re-read the player on activation.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Cancel only sets the result and hides; settings already sent to the player by the
        ' sliders stay in effect.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub


    ''' <summary>
    ''' Player shared by every handler; all reads use GetValue with eVPFur_ IDs and all writes use
    ''' SetValue or ExecuteFunction with eVPFun_ IDs.
    ''' </summary>
    Private oGarlezaPlayer As TORLATIX.Tech.Multimedia.clsVideoPlayback
    ' Gespeicherte Werte
    Private m_iPosX As Integer, m_iPosY As Integer
    ''' <summary>
    ''' Snapshot of the player's settings taken by DisplaySettings; the aspect components are reused
    ''' later by the defaults button.
    ''' </summary>
    Private m_iBrightness As Integer
    Private m_iContrast As Integer
    Private m_iSaturation As Integer
    Private m_iHue As Integer
    Private m_fGamma As Double
    Private m_fPlaybackRate As Double
    Private m_fVideoAspectX As Double
    Private m_fVideoAspectY As Double
    Private m_fAspectRatio As Double
    Private m_iVolume As Integer
    Private m_dMaxPlayBackRate, m_dMinPlayBackRate As Double

    ' Wertebereich d. FW
    Private Const coBrightnessMin As Integer = -100
    ''' <summary>
    ''' Track bars hold integers, so fractional settings are scaled by the matching Fak constant
    ''' before they reach a slider.
    ''' </summary>
    Private Const coBrightnessMax As Integer = 100
    Private Const coBrightnessDef As Integer = 0
    Private Const coContrastMin As Integer = -100
    Private Const coContrastMax As Integer = 100
    Private Const coContrastDef As Integer = 0
    Private Const coSaturationMin As Integer = -100
    Private Const coSaturationMax As Integer = 100
    Private Const coSaturationDef As Integer = 0
    Private Const coHueMin As Integer = -180
    Private Const coHueMax As Integer = 180
    Private Const coHueDef As Integer = 0
    ''' <summary>
    ''' Gamma 0.005 to 10.0 times 1000 gives a slider range of 5 to 10000.
    ''' </summary>
    Private Const coGammaMin As Double = 0.005
    Private Const coGammaMax As Double = 10.0#
    Private Const coGammaDef As Double = 1.0#
    Private Const coGammaFak As Double = 1000.0#
    Private Const coPlaybackMin As Double = 0.0#
    Private Const coPlaybackMax As Double = 10.0#
    Private Const coPlaybackDef As Double = 1.0#
    Private Const coPlaybackFak As Double = 10.0#
    ''' <summary>
    ''' Aspect 0.5 to 2.0 times 100 gives a slider range of 50 to 200, so the slider value divided
    ''' by 100 is never zero.
    ''' </summary>
    Private Const coVideoAspectMin As Double = 0.5
    Private Const coVideoAspectMax As Double = 2.0#
    Private Const coVideoAspectFak As Double = 100.0#
    ''' <summary>
    ''' Volume slider runs from -10000 to 0, and the default equals the maximum.
    ''' </summary>
    Private Const coVolumeMin As Integer = -10000
    Private Const coVolumeMax As Integer = 0
    Private Const coVolumeDef As Integer = 0


    ''' <summary>
    ''' The rate bounds arrive as integers and become the rate slider's limits directly, so one
    ''' slider step equals one rate unit; the range must include 1 or setting Value below raises an
    ''' exception.
    ''' </summary>
    Public Sub New(ByVal oGarlezaPlayer As TORLATIX.Tech.Multimedia.clsVideoPlayback, ByVal dMaxPlayBackRate As Integer, ByVal dMinPlayBackRate As Integer)
        MyBase.New()
        'Diese Eigenerle ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        Me.oGarlezaPlayer = oGarlezaPlayer
        Me.sliPlaybackRate.Maximum = dMaxPlayBackRate
        Me.sliPlaybackRate.Minimum = dMinPlayBackRate
        ' Starts the slider at normal speed, matching coPlaybackDef.
        Me.sliPlaybackRate.Value = 1
    End Sub

    ''' <summary>
    ''' Re-reads everything from the player and overwrites the sliders; any exception, such as a
    ''' player value outside a slider's range, stops the remaining steps and is only logged.
    ''' </summary>
    Friend Sub DisplaySettings()
        Dim dDuration As Double

        Try
            ' Signalinfos eintragen
            Me.lblVideoFile.Text = Convert.ToString(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_OpenFile))
            Me.lblVideoDecoder.Text = Convert.ToString(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_VideoDecoder))
            Me.lblAudioDecoder.Text = Convert.ToString(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_AudioDecoder))
            ' Duration is read in seconds; for example 90.5 times TicksPerSecond builds a TimeSpan
            ' shown as 00:01:30.5000000.
            dDuration = Convert.ToDouble(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_Duration))
            Me.lblDuration.Text = String.Format("{0}", New TimeSpan(dDuration * TimeSpan.TicksPerSecond))
            Me.lblFrameSize.Text = String.Format("{0} x {1}", Convert.ToInt32(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_FrameWidth)), Convert.ToInt32(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_FrameHeight)))

            ' Einstellwerte merken
            m_iBrightness = Convert.ToInt32(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_VideoBrightness))
            m_iContrast = Convert.ToInt32(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_VideoContrast))
            m_iSaturation = Convert.ToInt32(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_VideoSaturation))
            m_iHue = Convert.ToInt32(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_VideoHue))
            m_fGamma = Convert.ToDouble(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_VideoGamma))
            m_fPlaybackRate = Convert.ToDouble(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_Rate))
            m_fVideoAspectX = Convert.ToDouble(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_VideoAspectX))
            m_fVideoAspectY = Convert.ToDouble(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_VideoAspectY))
            ' Guards the division; with a zero Y component the ratio is stored as 0, which the
            ' clamp below raises to the slider minimum.
            If (m_fVideoAspectY <> 0.0#) Then
                m_fAspectRatio = m_fVideoAspectX / m_fVideoAspectY
            Else
                m_fAspectRatio = 0.0#
            End If
            m_iVolume = Convert.ToInt32(oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_Volume))

            ' Anzeigebereich d. Controls und Werte anpassen
            Me.sliBrightness.Minimum = coBrightnessMin
            ' Ranges are set before the values below because a track bar rejects a Value outside
            ' Minimum..Maximum.
            Me.sliBrightness.Maximum = coBrightnessMax
            Me.sliContrast.Minimum = coContrastMin
            Me.sliContrast.Maximum = coContrastMax
            Me.sliSaturation.Minimum = coSaturationMin
            Me.sliSaturation.Maximum = coSaturationMax
            Me.sliHue.Minimum = coHueMin
            Me.sliHue.Maximum = coHueMax
            ' Gamma limits scaled to integers, 5 and 10000.
            Me.sliGamma.Minimum = coGammaMin * coGammaFak
            Me.sliGamma.Maximum = coGammaMax * coGammaFak
            Me.sliAspectRatio.Minimum = coVideoAspectMin * coVideoAspectFak
            Me.sliAspectRatio.Maximum = coVideoAspectMax * coVideoAspectFak
            Me.sliVolume.Minimum = coVolumeMin
            Me.sliVolume.Maximum = coVolumeMax

            ' Letzten Einstellwerte anzeigen
            Me.sliBrightness.Value = m_iBrightness
            Me.lblBrightness.Text = m_iBrightness.ToString()
            ' Contrast is bound to ValueChanged, so this assignment also runs its handler, which
            ' writes the value back to the player and may request a redraw.
            Me.sliContrast.Value = m_iContrast
            Me.lblContrast.Text = m_iContrast.ToString()
            Me.sliSaturation.Value = m_iSaturation
            Me.lblSaturation.Text = m_iSaturation.ToString()
            Me.sliHue.Value = m_iHue
            Me.lblHue.Text = m_iHue.ToString()
            ' Gamma 1.0 becomes slider position 1000; the label keeps the unscaled value with
            ' three decimals.
            Me.sliGamma.Value = m_fGamma * coGammaFak
            Me.lblGamma.Text = m_fGamma.ToString("0.000")
            ' Only the label shows the player's rate; the rate slider keeps its last position.
            Me.lblPlaybackRate.Text = m_fPlaybackRate.ToString("0.0")
            ' Clamped to 50..200; for example X=4, Y=3 gives 1.333 times 100 = 133.3, which
            ' becomes position 133, while a ratio of 0 becomes 50.
            Me.sliAspectRatio.Value = Math.Max(Me.sliAspectRatio.Minimum, Math.Min(Me.sliAspectRatio.Maximum, m_fAspectRatio * coVideoAspectFak))
            Me.lblAspectRatio.Text = m_fAspectRatio.ToString("0.00")
            Me.sliVolume.Value = m_iVolume
            Me.lblVolume.Text = m_iVolume.ToString()

            ' Dialog Position wiederherstellen?
            If ((m_iPosX <> 0) AndAlso (m_iPosY <> 0)) Then
                ' Restores the position only when both stored coordinates are nonzero.
                Me.Left = m_iPosX
                Me.Top = m_iPosY
            End If
        Catch ex As Exception
            ' The logged method name differs from this method's name, which matters when searching
            ' the log.
            clsLogging.WriteException(eClass_Tech, Me.Name, "dlgVideoPlaybackProperties_Load()", "Exception." & vbCrLf, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every activation, including returning focus from another window, so slider positions
    ''' always reflect the player's current values.
    ''' </summary>
    Private Sub dlgVideoPlayBackProperties_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Eigenschaftsseite zeigen, evt. gespeicherter Wert haben Vorrang
        DisplaySettings()
    End Sub

    Private Sub cmdShowFilterGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Asks the player to open its graph view, passing an empty argument string.
        oGarlezaPlayer.ExecuteFunction(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_OpenShowGraphBuilder, "")
    End Sub

    Private Sub sliBrightness_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sliBrightness.Scroll
        ' Einstellen d. Schiebers
        oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoBrightness, Me.sliBrightness.Value)
        ' Wert eintragen
        Me.lblBrightness.Text = Me.sliBrightness.Value.ToString()
        ' Brightness changes need a manual redraw while playback is not running.
        RefreshIfPaused()
    End Sub

    ''' <summary>
    ''' When the graph is paused or stopped no new frames arrive, so an update at the current media
    ''' time is requested to show the changed picture settings.
    ''' </summary>
    Private Sub RefreshIfPaused()
        Dim eGraphState As TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPGraphState

        ' Bild aktualisieren wenn Play angehalten
        eGraphState = oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_GraphState)
        If ((eGraphState = TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPGraphState.eGraphState_Paused) OrElse (eGraphState = TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPGraphState.eGraphState_Stopped)) Then
            ' The current media time read from the player is passed back unchanged as the update
            ' position.
            oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoUpdate, oGarlezaPlayer.GetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFur_CurrentMediaTime))
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other sliders this one reacts to ValueChanged, so it also fires for programmatic
    ''' changes made in DisplaySettings and cmdSetDefaultValues_Click.
    ''' </summary>
    Private Sub sliContrast_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sliContrast.ValueChanged
        ' Einstellen d. Schiebers
        oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoContrast, Me.sliContrast.Value)
        ' Wert eintragen
        Me.lblContrast.Text = Me.sliContrast.Value.ToString()
        RefreshIfPaused()
    End Sub

    Private Sub sliSaturation_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sliSaturation.Scroll
        ' Einstellen d. Schiebers
        oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoSaturation, Me.sliSaturation.Value)
        ' Wert eintragen
        Me.lblSaturation.Text = Me.sliSaturation.Value.ToString()
        RefreshIfPaused()
    End Sub

    Private Sub sliHue_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sliHue.Scroll
        ' Einstellen d. Schiebers
        oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoHue, Me.sliHue.Value)
        ' Wert eintragen
        Me.lblHue.Text = Me.sliHue.Value.ToString()
        RefreshIfPaused()
    End Sub

    Private Sub sliGamma_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sliGamma.Scroll
        Dim iValue As Double

        ' Einstellen d. Schiebers
        iValue = Me.sliGamma.Value / coGammaFak
        ' Slider position 2500 is sent as gamma 2.5.
        oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoGamma, iValue)
        ' Wert eintragen
        Me.lblGamma.Text = iValue.ToString("0.000")
        RefreshIfPaused()
    End Sub

    Private Sub sliPlaybackRate_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sliPlaybackRate.Scroll
        Dim dVideoPlayBackRate As Double

        ' Einstellen d. Schiebers
        dVideoPlayBackRate = CDbl(Me.sliPlaybackRate.Value)
        ' The slider's integer value is sent unscaled as the new rate.
        oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_Rate, dVideoPlayBackRate)
        ' Wert eintragen
        Me.lblPlaybackRate.Text = dVideoPlayBackRate.ToString("0.0")
        ' Listeners are told after the player has already been changed.
        OnVideoPlayBackRateChanged(Me, dVideoPlayBackRate)
    End Sub

    ''' <summary>
    ''' Keeps the stored X component and derives a Y that yields the selected ratio, instead of
    ''' storing the ratio itself.
    ''' </summary>
    Private Sub sliAspectRatio_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sliAspectRatio.Scroll
        Dim fValue_A, fValue_X, fValue_B As Double
        ' Einstellen d. Schiebers
        fValue_A = Me.sliAspectRatio.Value / coVideoAspectFak
        fValue_X = Me.m_fVideoAspectX
        ' For slider 150 and X=4, A=1.5 and B=4/1.5=2.667, so X/B equals 1.5; with X read as 0
        ' both sent components are 0.
        fValue_B = Me.m_fVideoAspectX / fValue_A
        oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoAspectX, fValue_X)
        oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoAspectY, fValue_B)
        ' Wert eintragen
        Me.lblAspectRatio.Text = fValue_A.ToString("0.00")
        ' A full refresh follows instead of RefreshIfPaused, so the new aspect is applied in every
        ' graph state.
        oGarlezaPlayer.ExecuteFunction(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_Refresh, "")
    End Sub

    ''' <summary>
    ''' Volume changes need no picture redraw, so RefreshIfPaused is not called.
    ''' </summary>
    Private Sub sliVolume_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sliVolume.Scroll
        Dim iValue As Integer
        ' Einstellen d. Schiebers
        iValue = Me.sliVolume.Value
        oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_Volume, iValue)
        ' Wert eintragen
        Me.lblVolume.Text = iValue.ToString()
    End Sub

    ''' <summary>
    ''' Each setting follows the same order: slider, label, then player; the aspect ratio returns to
    ''' the components last read by DisplaySettings rather than to a fixed constant.
    ''' </summary>
    Private Sub cmdSetDefaultValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetDefaultValues.Click
        Try
            ' Einstellen d. Schieber
            ' BRIGHTNESS
            Me.sliBrightness.Value = coBrightnessDef
            Me.lblBrightness.Text = Me.sliBrightness.Value.ToString()
            oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoBrightness, Me.sliBrightness.Value)
            ' CONTRAST
            Me.sliContrast.Value = coContrastDef
            Me.lblContrast.Text = Me.sliContrast.Value.ToString()
            oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoContrast, Me.sliContrast.Value)
            ' SATURATION
            Me.sliSaturation.Value = coSaturationDef
            Me.lblSaturation.Text = Me.sliSaturation.Value.ToString()
            oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoSaturation, Me.sliSaturation.Value)
            ' HUE
            Me.sliHue.Value = coHueDef
            Me.lblHue.Text = Me.sliHue.Value.ToString()
            oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoHue, Me.sliHue.Value)
            ' GAMMA
            Me.sliGamma.Value = coGammaDef * coGammaFak
            Me.lblGamma.Text = coGammaDef.ToString("0.000")
            oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoGamma, coGammaDef)
            ' PLAYBACKRATE
            Me.sliPlaybackRate.Value = coPlaybackDef
            ' The label is written as a literal matching coPlaybackDef formatted with one decimal.
            Me.lblPlaybackRate.Text = "1.0"
            ' Listeners are notified before the player receives the default rate.
            OnVideoPlayBackRateChanged(Me, coPlaybackDef)
            oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_Rate, coPlaybackDef)
            ' ASPECTRATIO
            If (m_fVideoAspectY <> 0.0#) Then
                ' Recomputed from the stored components in case the aspect slider had changed
                ' m_fAspectRatio's meaning on screen; a zero Y again yields 0 and the slider
                ' minimum.
                m_fAspectRatio = m_fVideoAspectX / m_fVideoAspectY
            Else
                m_fAspectRatio = 0.0#
            End If
            Me.sliAspectRatio.Value = Math.Max(Me.sliAspectRatio.Minimum, Math.Min(Me.sliAspectRatio.Maximum, m_fAspectRatio * coVideoAspectFak))
            Me.lblAspectRatio.Text = m_fAspectRatio.ToString("0.00")
            ' The stored original X and Y are sent back, undoing any Y derived by the aspect
            ' slider.
            oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoAspectX, m_fVideoAspectX)
            oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_VideoAspectY, m_fVideoAspectY)
            ' Volume
            Me.sliVolume.Value = coVolumeDef
            Me.lblVolume.Text = Me.sliVolume.Value.ToString()
            oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_Volume, coVolumeDef)

            ' Redraws when paused or stopped, then forces a general refresh so the restored aspect
            ' takes effect.
            RefreshIfPaused()
            oGarlezaPlayer.ExecuteFunction(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_Refresh, "")
        Catch ex As Exception
            clsLogging.WriteException(eClass_Tech, Me.Name, "cmdSetDefaultValues_Click()", "Exception." & vbCrLf, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lets outside code move the rate slider and player together; values outside the slider's
    ''' range are silently ignored.
    ''' </summary>
    Friend Sub SetVideoPlayBackRate(ByVal iNewRate As Integer)
        Dim dVideoPlayBackRate As Double
        ' Setting Value in code does not fire the Scroll handler, so VideoPlayBackRateChanged is
        ' not raised and a caller reacting to that event is not called back.
        If iNewRate <= Me.sliPlaybackRate.Maximum And iNewRate >= Me.sliPlaybackRate.Minimum Then

            Me.sliPlaybackRate.Value = iNewRate

            ' Einstellen d. Schiebers
            dVideoPlayBackRate = CDbl(Me.sliPlaybackRate.Value)
            oGarlezaPlayer.SetValue(TORLATIX.Tech.Multimedia.clsVideoPlayback.enmVPFuncID.eVPFun_Rate, dVideoPlayBackRate)
            ' Wert eintragen
            Me.lblPlaybackRate.Text = dVideoPlayBackRate.ToString("0.0")
        End If
    End Sub

End Class
