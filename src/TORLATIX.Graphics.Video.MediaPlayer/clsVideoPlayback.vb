Imports TORLATIX.Multimedia.Video

Namespace Global.TORLATIX.Tech.Multimedia

    ''' <summary>
    ''' The Garleza player of part 005 (VideoPlayback) under the names this part calls it by. The
    ''' function ids and graph states carry VideoPlayback's own numbers, so each call is handed on
    ''' as it is; ids that VideoPlayback has no function for get numbers it does not know.
    ''' </summary>
    Public Class clsVideoPlayback
        Inherits VideoPlayback

        ''' <summary>
        ''' Members that share a number are aliases: the cast in the methods below turns each into
        ''' VideoPlayback's id unchanged, so eVPFun_Rate and vpfidSetPlaybackRate call the same
        ''' function.
        ''' </summary>
        Public Enum enmVPFuncID
            vpfidSetWindowAndMessage = eVPFuncID.Init
            vpfidDeinitClass = eVPFuncID.UnInit
            vpfidLicenseClip = eVPFuncID.Unlock
            vpfidClipOpen = eVPFuncID.OpenMediaFile
            vpfidClipClose = eVPFuncID.CloseMediaFile
            vpfidPlay = eVPFuncID.Run
            vpfidPause = eVPFuncID.Pause
            vpfidStop = eVPFuncID.Stop
            vpfidResetVideoSize = eVPFuncID.UpdateVideoSize
            ''' <summary>
            ''' Same id as vpfidResetVideoSize; the dialog sends it after aspect or default changes
            ''' to redraw at the new geometry.
            ''' </summary>
            eVPFun_Refresh = eVPFuncID.UpdateVideoSize
            eVPFun_OpenShowGraphBuilder = eVPFuncID.ShowGraph
            vpfidGrabPicture = eVPFuncID.GrabPicture
            ''' <summary>
            ''' Only this negative id is caught in ExecuteFunction and turned into a volume set;
            ''' through GetValue or SetValue, and for -2 to -4 anywhere, the negative number is
            ''' handed on as it is.
            ''' </summary>
            vpfidSetVolume = -1

            eVPFun_VideoBrightness = eVPFuncID.SetLBrightness
            eVPFun_VideoSaturation = eVPFuncID.SetLSaturation
            eVPFun_VideoHue = eVPFuncID.SetLHue
            eVPFun_VideoGamma = eVPFuncID.SetDGamma
            eVPFun_VideoContrast = eVPFuncID.SetLContrast
            eVPFun_Volume = eVPFuncID.SetLVolume
            vpfidSetPlaybackRate = eVPFuncID.SetDPlaybackRate
            eVPFun_Rate = eVPFuncID.SetDPlaybackRate
            eVPFun_VideoAspectX = eVPFuncID.SetDAspectX
            eVPFun_VideoAspectY = eVPFuncID.SetDAspectY
            vpfidSetCurrentPosition = eVPFuncID.SetDStreamPos
            ''' <summary>
            ''' Writing the stream position is how the dialog's RefreshIfPaused redraws a paused or
            ''' stopped frame, so this id is an alias of SetDStreamPos.
            ''' </summary>
            eVPFun_VideoUpdate = eVPFuncID.SetDStreamPos
            vpfidSetViewSize = -2

            ''' <summary>
            ''' The getters mirror the setters above by suffix: eVPFur_VideoHue reads what
            ''' eVPFun_VideoHue writes.
            ''' </summary>
            eVPFur_VideoBrightness = eVPFuncID.GetLBrightness
            eVPFur_VideoSaturation = eVPFuncID.GetLSaturation
            eVPFur_VideoHue = eVPFuncID.GetLHue
            eVPFur_VideoGamma = eVPFuncID.GetDGamma
            eVPFur_VideoContrast = eVPFuncID.GetLContrast
            vpfidGetVolume = eVPFuncID.GetLVolume
            eVPFur_Volume = eVPFuncID.GetLVolume
            eVPFur_Rate = eVPFuncID.GetDPlaybackRate
            eVPFur_VideoAspectX = eVPFuncID.GetDAspectX
            eVPFur_VideoAspectY = eVPFuncID.GetDAspectY
            vpfidGetCurrentPosition = eVPFuncID.GetDStreamPos
            eVPFur_CurrentMediaTime = eVPFuncID.GetDStreamPos
            vpfidGetHorzSize = eVPFuncID.GetLVideoWidth
            eVPFur_FrameWidth = eVPFuncID.GetLVideoWidth
            vpfidGetVertSize = eVPFuncID.GetLVideoHeight
            eVPFur_FrameHeight = eVPFuncID.GetLVideoHeight
            vpfidGetDuration = eVPFuncID.GetDStreamDuration
            eVPFur_Duration = eVPFuncID.GetDStreamDuration
            eVPFur_AudioDecoder = eVPFuncID.GetAAudioDecoderName
            eVPFur_VideoDecoder = eVPFuncID.GetAVideoDecodername
            eVPFur_OpenFile = eVPFuncID.GetAFilename
            vpfidGetCurrentGraphState = eVPFuncID.GetLGraphState
            eVPFur_GraphState = eVPFuncID.GetLGraphState
            vpfidIsBestAspectFit = -3
            vpfidGetViewSize = -4
        End Enum

        ''' <summary>
        ''' Graph states keep VideoPlayback's numbers, so a value read with GetValue compares equal
        ''' to these members; vpstIdle and eGraphState_Stopped are both STOPPED, and the paused pair
        ''' are both PAUSED.
        ''' </summary>
        Public Enum enmVPGraphState
            vpstIdle = eVPGraphState.STOPPED
            eGraphState_Stopped = eVPGraphState.STOPPED
            vpstPaused = eVPGraphState.PAUSED
            eGraphState_Paused = eVPGraphState.PAUSED
            vpstPlaying = eVPGraphState.RUNNING
            vpstOpening = eVPGraphState.INTERMEDIATE
            vpstPausing = eVPGraphState.PAUSEDNOTPUSHING
            vpstResuming = -1
        End Enum

        ''' <summary>
        ''' Parameters are a text, or the volume for vpfidSetVolume: the volume is a value of the
        ''' player, not a function, so it is set.
        ''' </summary>
        Public Overloads Function ExecuteFunction(ByVal FuncID As enmVPFuncID, Optional ByVal Parameters As Object = "") As Integer
            ' This check runs before the generic path. Here Parameters must convert with CInt, for
            ' example 5000 or "5000"; the default empty text makes CInt throw.
            If FuncID = enmVPFuncID.vpfidSetVolume Then
                SetValue(eVPFuncID.SetLVolume, CInt(Parameters))
                ' Success is reported without a check, since SetValue gives back no result.
                Return clsTech.enmRetCodes.retcWork
            End If
            ' Any other id keeps its number through the cast, and CStr turns Parameters into text.
            Return ExecuteFunction(CType(FuncID, eVPFuncID), CStr(Parameters))
        End Function

        Public Overloads Function GetValue(ByVal FuncID As enmVPFuncID) As Object
            ' The cast to eVPFuncID selects the base overload; without it the call would resolve
            ' to this method and recurse.
            Return GetValue(CType(FuncID, eVPFuncID))
        End Function

        Public Overloads Sub SetValue(ByVal FuncID As enmVPFuncID, ByVal Value As Object)
            ' As in GetValue, the cast sends the call to the base SetValue rather than back here.
            SetValue(CType(FuncID, eVPFuncID), Value)
        End Sub

    End Class

End Namespace
