' Defines the layout and appearance side of a player control. It covers designer-visible colors, a
' background image, mouse-wheel stepping, toolbar button visibility, two layout methods, and click
' events for the full-size, speed and grab-picture buttons. Attributes from System.ComponentModel
' give each property a Properties window category and description, and usually a default value.
Imports System.ComponentModel

Public Delegate Sub DelegatebtnFullSize(ByVal sender As System.Object, ByVal EventArgs As System.EventArgs)
Public Delegate Sub DelegatebtnIncSpeedClick(ByVal sender As System.Object, ByVal EventArgs As System.EventArgs)
Public Delegate Sub DelegatebtnDecSpeedClick(ByVal sender As System.Object, ByVal EventArgs As System.EventArgs)
Public Delegate Sub DelegatebtnGrabPricture(ByVal sender As System.Object, ByVal EventArgs As System.EventArgs)

Public Interface ILayoutVideoPlayerControl

    ''' <summary>
    ''' DefaultValue with a type and a string has that type's converter turn the string into the
    ''' value. The designer uses this value to decide whether to serialize the property and what
    ''' Reset restores.
    ''' </summary>
    <Category("Appearance"), Description("Get or Set the background color of the video area"), DefaultValue(GetType(System.Drawing.Color), "Color.Black")> _
Property BackColorVideo() As Color
    ''' <summary>
    ''' DefaultValue only affects designer serialization and reset. An implementation must still
    ''' initialize the value to 1 itself for runtime behavior to match.
    ''' </summary>
    <Category("Layout"), Description("The step is used to in/decrement the position when the scrollbar position has the focus."), DefaultValue(1)> _
    Property MouseWheelStep() As Integer
    <Category("Layout"), Description("Move forward or backward when the mouse wheel is activeted."), DefaultValue(False)> _
    Property MouseWheelDownMoveForward() As Boolean

    <Category("Appearance"), Description("Make the control bar visible or not at the bottom"), DefaultValue(True)> _
    Property CtlBarVisible() As Boolean

    <Category("Appearance"), Description("Make the button grab picture visible or not"), DefaultValue(True)> _
    Property BtnGrabPictureVisible() As Boolean

    <Category("Appearance"), Description("Image that will be display in the background when the video is stopped"), DefaultValue(GetType(System.Drawing.Image), Nothing)> _
    Property ImageBackGround() As System.Drawing.Image

    ''' <summary>
    ''' With no DefaultValue attribute, the designer serializes this color unless the implementation
    ''' supplies ShouldSerialize or Reset methods.
    ''' </summary>
    <Category("Appearance"), Description("Color of the backgroud video panel")> _
    Property BackColorVideoArea() As Color


    <Category("Appearance"), Description("Make the button Speaker visible or not"), DefaultValue(False)> _
    Property bntSpeakerVisible() As Boolean

    <Category("Appearance"), Description("Make the button browse file visible or not"), DefaultValue(False)> _
    Property BtnOpenFileVisible() As Boolean

    <Category("Appearance"), Description("Make the button full size visible or not"), DefaultValue(False)> _
    Property btnFullSizeVisible() As Boolean
    
    Sub InvalidateBackGroundVideo()

    Sub FocusScroll()

    ''' <summary>
    ''' These button events share the sender-plus-EventArgs shape of the delegates declared above.
    ''' </summary>
    Event btnbtnFullSizeClick As DelegatebtnFullSize
    Event btnIncSpeedClick As DelegatebtnIncSpeedClick
    Event btnDecSpeedClick As DelegatebtnDecSpeedClick
    Event btnGrabPricture As DelegatebtnGrabPricture

End Interface
