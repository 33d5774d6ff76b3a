' Defines the abstract base user control for a video player: it fulfils the IControlVideoPlayer
' and ILayoutVideoPlayerControl contracts and leaves all playback, state and layout behaviour to
' subclasses through MustOverride members. The base class itself owns only the events. A subclass
' that detects a click, a playback change or a toolbar action calls the matching protected On
' method. That method raises the event, so subscribers of either interface are notified without
' the subclass touching the events directly.
Imports TORLATIX.Tech.Windows


''' <summary>
''' Base user control to host a video and make some simple edition. You can use this class if you want to create your homemade video user control.
''' </summary>
Public MustInherit Class AbstractVideoUserControl
    Inherits Windows.Forms.UserControl
    Implements IControlVideoPlayer
    Implements ILayoutVideoPlayerControl

    Private _abstractProperty As String

    ''' <summary>
    ''' These events can be raised only inside this class, because Visual Basic does not let a
    ''' derived class use RaiseEvent on an inherited event. Each event therefore has a protected On
    ''' method below.
    ''' </summary>
    Public Event ControlMouseclick As DelegateControlMouseclick Implements IControlVideoPlayer.ControlMouseclick
    Public Event ControlMouseDoubleclick As DelegateControlControlMouseDoubleclick Implements IControlVideoPlayer.ControlMouseDoubleclick
    Public Event ControlMouseMove As DelegateControlMouseMove Implements IControlVideoPlayer.ControlMouseMove
    Public Event ControlMouseWheel As DelegateControlMouseWheel Implements IControlVideoPlayer.ControlMouseWheel
    Public Event Finished As DelegateFinished Implements IControlVideoPlayer.Finished
    Public Event Paused As DelegatePaused Implements IControlVideoPlayer.Paused
    Public Event Run As DelegateRun Implements IControlVideoPlayer.Run
    Public Event Stoped As DelegateStoped Implements IControlVideoPlayer.Stoped
    Public Event UrlChanged As DelegateUrlChanged Implements IControlVideoPlayer.UrlChanged
    Public Event btnDecSpeedClick As DelegatebtnDecSpeedClick Implements ILayoutVideoPlayerControl.btnDecSpeedClick
    Public Event btnGrabPricture As DelegatebtnGrabPricture Implements ILayoutVideoPlayerControl.btnGrabPricture
    Public Event btnIncSpeedClick As DelegatebtnIncSpeedClick Implements ILayoutVideoPlayerControl.btnIncSpeedClick
    Private Event btnFullSizeClick As DelegatebtnFullSize Implements ILayoutVideoPlayerControl.btnbtnFullSizeClick

    ''' <summary>
    ''' Each On method passes its arguments through unchanged, so a subclass may supply an inner
    ''' child control as sender rather than itself. When no handler is attached, RaiseEvent does
    ''' nothing.
    ''' </summary>
    Protected Sub OnControlMouseclick(ByVal sender As Object, ByVal EventArgs As MouseEventArgs)
        RaiseEvent ControlMouseclick(sender, EventArgs)
    End Sub
    Protected Sub OnControlMouseDoubleclick(ByVal sender As Object, ByVal EventArgs As MouseEventArgs)
        RaiseEvent ControlMouseDoubleclick(sender, EventArgs)
    End Sub
    Protected Sub OnControlMouseMove(ByVal sender As Object, ByVal EventArgs As MouseEventArgs)
        RaiseEvent ControlMouseMove(sender, EventArgs)
    End Sub
    Protected Sub OnFinished(ByVal sender As Object, ByVal EventArgs As EventArgs)
        RaiseEvent Finished(sender, EventArgs)
    End Sub
    Protected Sub OnControlMouseWheel(ByVal sender As Object, ByVal EventArgs As MouseEventArgs)
        RaiseEvent ControlMouseWheel(sender, EventArgs)
    End Sub

    Protected Sub OnPaused(ByVal sender As Object, ByVal EventArgs As EventArgs)
        RaiseEvent Paused(sender, EventArgs)
    End Sub
    Protected Sub OnRun(ByVal sender As Object, ByVal EventArgs As EventArgs)
        RaiseEvent Run(sender, EventArgs)
    End Sub
    Protected Sub OnStoped(ByVal sender As Object, ByVal EventArgs As EventArgs)
        RaiseEvent Stoped(sender, EventArgs)
    End Sub
    Protected Sub OnUrlChanged(ByVal sender As Object, ByVal EventArgs As EventArgs)
        RaiseEvent UrlChanged(sender, EventArgs)
    End Sub

    Protected Sub OnbtnDecSpeedClick(ByVal sender As Object, ByVal EventArgs As EventArgs)
        RaiseEvent btnDecSpeedClick(sender, EventArgs)
    End Sub
    ''' <summary>
    ''' Breaks the OnbtnX naming pattern used by the other toolbar raisers, but it raises
    ''' btnIncSpeedClick.
    ''' </summary>
    Protected Sub OnIncSpeedClick(ByVal sender As Object, ByVal EventArgs As EventArgs)
        RaiseEvent btnIncSpeedClick(sender, EventArgs)
    End Sub
    Protected Sub OnbtnGrabPricture(ByVal sender As Object, ByVal EventArgs As EventArgs)
        RaiseEvent btnGrabPricture(sender, EventArgs)
    End Sub
    ''' <summary>
    ''' btnFullSizeClick is declared Private, so code outside the class can attach to it only
    ''' through the interface member ILayoutVideoPlayerControl.btnbtnFullSizeClick. This method is
    ''' how subclasses raise it.
    ''' </summary>
    Protected Sub OnbtnFullSizeClick(ByVal sender As Object, ByVal EventArgs As EventArgs)
        RaiseEvent btnFullSizeClick(sender, EventArgs)
    End Sub

    ''' <summary>
    ''' Playback contract that every concrete subclass must supply. The two GrabPicture overloads
    ''' either return the captured frame as an Image or write it to sFileName in the given
    ''' ImageFormat.
    ''' </summary>
    Public MustOverride Function AudioEnable() As Boolean Implements IControlVideoPlayer.AudioEnable
    Public MustOverride Property CurrentPosition() As Double Implements IControlVideoPlayer.CurrentPosition
    Public MustOverride Property CurrentPositionFormated() As String Implements IControlVideoPlayer.CurrentPositionFormated
    Public MustOverride Sub DisposeVideoPlayer() Implements IControlVideoPlayer.DisposeVideoPlayer
    Public MustOverride ReadOnly Property Duration() As Double Implements IControlVideoPlayer.Duration
    Public MustOverride ReadOnly Property FormatedDuration() As String Implements IControlVideoPlayer.FormatedDuration
    Public MustOverride Function GrabPicture() As System.Drawing.Image Implements IControlVideoPlayer.GrabPicture
    Public MustOverride Sub GrabPicture(ByVal sFileName As String, ByVal ImgFormat As System.Drawing.Imaging.ImageFormat) Implements IControlVideoPlayer.GrabPicture
    Public MustOverride Property HasLicense() As Boolean Implements IControlVideoPlayer.HasLicense
    ''' <summary>
    ''' When the argument is omitted, dValue defaults to 1, a positive step. SpeedDecrease below
    ''' defaults to -1, so the sign of each default matches its direction.
    ''' </summary>
    Public MustOverride Function SpeedIncrease(Optional ByVal dValue As Double = 1) As Boolean Implements IControlVideoPlayer.SpeedIncrease
    ''' <summary>
    ''' MaxDecreaseSpeed and MaxIncreaseSpeed are declared beside the speed methods, but any limit
    ''' they impose comes from the subclass implementation.
    ''' </summary>
    Public MustOverride Property MaxDecreaseSpeed() As Double Implements IControlVideoPlayer.MaxDecreaseSpeed
    Public MustOverride Property MaxIncreaseSpeed() As Double Implements IControlVideoPlayer.MaxIncreaseSpeed
    Public MustOverride Property MediaUrl() As String Implements IControlVideoPlayer.MediaUrl
    Public MustOverride Sub PlayPause() Implements IControlVideoPlayer.PlayPause
    Public MustOverride Function SpeedDecrease(Optional ByVal dValue As Double = -1) As Boolean Implements IControlVideoPlayer.SpeedDecrease
    Public MustOverride Sub [Stop]() Implements IControlVideoPlayer.Stop


    ''' <summary>
    ''' Visibility switches for individual toolbar buttons and for the whole control bar, exposed
    ''' through the layout interface so a host can hide parts of the player.
    ''' </summary>
    Public MustOverride Property bntSpeakerVisible() As Boolean Implements ILayoutVideoPlayerControl.bntSpeakerVisible
    Public MustOverride Property BtnGrabPictureVisible() As Boolean Implements ILayoutVideoPlayerControl.BtnGrabPictureVisible
    Public MustOverride Property BtnOpenFileVisible() As Boolean Implements ILayoutVideoPlayerControl.BtnOpenFileVisible
    Public MustOverride Property CtlBarVisible() As Boolean Implements ILayoutVideoPlayerControl.CtlBarVisible
    Public MustOverride Property btnFullSizeVisible() As Boolean Implements ILayoutVideoPlayerControl.btnFullSizeVisible

    ''' <summary>
    ''' IsPaused, IsPlaying and IsStoped are separate queries. How many of them can be true at once
    ''' depends on the subclass.
    ''' </summary>
    Public MustOverride Sub FocusScroll() Implements ILayoutVideoPlayerControl.FocusScroll
    Public MustOverride Function IsPaused() As Boolean Implements IControlVideoPlayer.IsPaused
    Public MustOverride Function IsPlaying() As Boolean Implements IControlVideoPlayer.IsPlaying
    Public MustOverride Function IsStoped() As Boolean Implements IControlVideoPlayer.IsStoped

    ''' <summary>
    ''' Appearance of the video surface and the area around it; InvalidateBackGroundVideo lets a
    ''' host ask the subclass to repaint that background.
    ''' </summary>
    Public MustOverride Property BackColorVideo() As Color Implements ILayoutVideoPlayerControl.BackColorVideo
    Public MustOverride Property BackColorVideoArea() As Color Implements ILayoutVideoPlayerControl.BackColorVideoArea
    Public MustOverride Property ImageBackGround() As System.Drawing.Image Implements ILayoutVideoPlayerControl.ImageBackGround
    Public MustOverride Sub InvalidateBackGroundVideo() Implements ILayoutVideoPlayerControl.InvalidateBackGroundVideo
    ''' <summary>
    ''' Mouse-wheel seeking settings: MouseWheelDownMoveForward sets the direction a downward turn
    ''' moves, and MouseWheelStep gives the integer step per wheel notch as the subclass interprets
    ''' it.
    ''' </summary>
    Public MustOverride Property MouseWheelDownMoveForward() As Boolean Implements ILayoutVideoPlayerControl.MouseWheelDownMoveForward
    Public MustOverride Property MouseWheelStep() As Integer Implements ILayoutVideoPlayerControl.MouseWheelStep

End Class
