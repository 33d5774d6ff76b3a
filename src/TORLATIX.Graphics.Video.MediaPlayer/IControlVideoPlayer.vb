' Declares the contract a video player implementation offers its host. Playback state changes
' (stop, pause, run, finish, URL change) and mouse input on the video surface are raised as
' events, each typed by its own delegate. Commands, frame capture, position and speed properties,
' and state queries let the host drive the player and read its state. Speed and position values
' are Double; the Formated members return String forms.
Imports System.Windows.Forms

''' <summary>
''' Each delegate has the standard sender-plus-arguments shape, so handlers look like ordinary
''' WinForms event handlers.
''' </summary>
Public Delegate Sub DelegateStoped(ByVal sender As Object, ByVal EventArgs As System.EventArgs)
Public Delegate Sub DelegatePaused(ByVal sender As Object, ByVal EventArgs As System.EventArgs)
Public Delegate Sub DelegateRun(ByVal sender As Object, ByVal EventArgs As System.EventArgs)
Public Delegate Sub DelegateFinished(ByVal sender As Object, ByVal EventArgs As System.EventArgs)
Public Delegate Sub DelegateUrlChanged(ByVal sender As Object, ByVal EventArgs As System.EventArgs)
''' <summary>
''' Mouse delegates take MouseEventArgs, so handlers receive the button, click count, pointer
''' position and wheel delta.
''' </summary>
Public Delegate Sub DelegateControlMouseWheel(ByVal sender As Object, ByVal EventArgs As System.Windows.Forms.MouseEventArgs)
Public Delegate Sub DelegateControlMouseclick(ByVal sender As Object, ByVal EventArgs As System.Windows.Forms.MouseEventArgs)
Public Delegate Sub DelegateControlControlMouseDoubleclick(ByVal sender As Object, ByVal EventArgs As System.Windows.Forms.MouseEventArgs)
Public Delegate Sub DelegateControlMouseMove(ByVal sender As Object, ByVal EventArgs As System.Windows.Forms.MouseEventArgs)


Public Interface IControlVideoPlayer

    'Event control ********************************************************
    Event Stoped As DelegateStoped
    Event Paused As DelegatePaused
    Event Run As DelegateRun
    Event Finished As DelegateFinished
    Event UrlChanged As DelegateUrlChanged
    Event ControlMouseWheel As DelegateControlMouseWheel
    Event ControlMouseclick As DelegateControlMouseclick
    Event ControlMouseDoubleclick As DelegateControlControlMouseDoubleclick
    Event ControlMouseMove As DelegateControlMouseMove


    'Player Action********************************************************
    Sub PlayPause()
    Sub [Stop]()
    ''' <summary>
    ''' GrabPicture is overloaded: this form writes the frame to a file in the given ImageFormat,
    ''' and the parameterless form returns it as an Image.
    ''' </summary>
    Sub GrabPicture(ByVal sFileName As String, ByVal ImgFormat As System.Drawing.Imaging.ImageFormat)
    Function GrabPicture() As System.Drawing.Image


    'Player Properties****************************************************
    Property CurrentPositionFormated() As String
    Property CurrentPosition() As Double
    Property MaxDecreaseSpeed() As Double
    Property MaxIncreaseSpeed() As Double
    
    ReadOnly Property Duration() As Double
    ReadOnly Property FormatedDuration() As String

    Property MediaUrl() As String
    Property HasLicense() As Boolean

    ''' <summary>
    ''' The optional step defaults to +1 here and -1 in SpeedDecrease, and the Boolean result is
    ''' returned to the caller.
    ''' </summary>
    Function SpeedIncrease(Optional ByVal dValue As Double = 1) As Boolean
    Function AudioEnable() As Boolean
    Function SpeedDecrease(Optional ByVal dValue As Double = -1) As Boolean

    ''' <summary>
    ''' The interface does not inherit IDisposable, so callers release the player through this
    ''' method.
    ''' </summary>
    Sub DisposeVideoPlayer()

    ''' <summary>
    ''' The player state is exposed as three separate Boolean queries, not as a single state value.
    ''' </summary>
    Function IsPlaying() As Boolean
    Function IsPaused() As Boolean
    Function IsStoped() As Boolean
End Interface
