' A WPF templated control that shows one picture at a time from a list of ImageInfo items, with a
' caption, Previous/Next commands, optional timed auto-play and an entry animation for each new
' picture. Every way of moving (commands, GotoSlide, timer ticks and assigning a new list) ends
' the same way: CurrentImageIndex is written, SetImage loads the picture into PART_Image and
' starts its effect, CheckButtonsForEnabled updates the buttons, and ImageChanged is raised. The
' read-only CurrentImageIndex and one DispatcherTimer are the state these paths share. Template
' parts exist only after OnApplyTemplate, which also attaches the timer's Tick handler, so image
' and button work before then has no effect.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports System.ComponentModel
Imports System.Windows.Input

''' <summary>
''' The attributes name the visual states that GotoVisualState switches between and the template
''' parts the code looks up by name. Each lookup is done with TryCast or inside a Try block, so a
''' template that leaves out a part loses only that part's behaviour.
''' </summary>
<TemplateVisualState(Name:="Normal", GroupName:="CommonStates")> _
<TemplateVisualState(Name:="MouseOver", GroupName:="CommonStates")> _
<TemplateVisualState(Name:="Disabled", GroupName:="CommonStates")> _
<TemplateVisualState(Name:="Focused", GroupName:="FocusStates")> _
<TemplateVisualState(Name:="Unfocused", GroupName:="FocusStates")> _
<TemplatePart(Name:="PART_Previous_InSpace", Type:=GetType(Button))> _
<TemplatePart(Name:="PART_Next_InSpace", Type:=GetType(Button))> _
<TemplatePart(Name:="PART_Previous_Small", Type:=GetType(Button))> _
<TemplatePart(Name:="PART_Next_Small", Type:=GetType(Button))> _
<TemplatePart(Name:="PART_Caption", Type:=GetType(TextBlock))> _
<TemplatePart(Name:="PART_NavigationText", Type:=GetType(TextBlock))> _
<TemplatePart(Name:="PART_Image", Type:=GetType(Image))> _
Public Class SlideShow : Inherits Control

#Region " CTOR "

    ''' <summary>
    ''' Runs before any template is applied. When the list assignment below fires
    ''' ImageInfoList_Changed, there is no PART_Image and there are no buttons yet, so that first
    ''' callback changes nothing on screen.
    ''' </summary>
    Public Sub New()

        ' The timer starts disabled with a five-second interval, and that interval holds until
        ' SlideDuration is set, because SlideDuration_Changed overwrites it.
        Me.timer = New DispatcherTimer() With {.IsEnabled = False, .Interval = TimeSpan.FromSeconds(5.0)}
        ' Each control gets its own empty list, so images added to one never show in another.
        Me.SetCurrentValue(ImageInfoListProperty, New List(Of ImageInfo))

    End Sub

#End Region '/ CTOR

#Region " DEPENDENCY PROPERTIES "

#Region "· ShowButtonsInSpace "

    <Description("Gets or sets the value indicating whether the in-space buttons Previous/Next are displayed"), _
    Category("UI")> _
    Public Property ShowButtonsInSpace() As Boolean
        Get
            Return CType(Me.GetValue(ShowButtonsInSpaceProperty), Boolean)
        End Get
        Set(value As Boolean)
            MyBase.SetValue(ShowButtonsInSpaceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' This flag, like the other Show flags without a change callback, is never read by code in
    ''' this class, so it acts only where something binds to it.
    ''' </summary>
    Public Shared ReadOnly ShowButtonsInSpaceProperty As DependencyProperty = _
        DependencyProperty.Register("ShowButtonsInSpace", GetType(Boolean), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(True))

#End Region '/ ShowButtonsInSpace

#Region " PreviousButtonInSpaceStyle "

    <Description("Gets or sets the style of the Previous in-space button."), _
    Category("UI")> _
    Public Property PreviousButtonInSpaceStyle() As Style
        Get
            Return CType(Me.GetValue(PreviousButtonInSpaceStyleProperty), Style)
        End Get
        Set(value As Style)
            MyBase.SetValue(PreviousButtonInSpaceStyleProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Like the other Style properties here, this one has no callback, and the control never
    ''' applies it to an element itself.
    ''' </summary>
    Public Shared ReadOnly PreviousButtonInSpaceStyleProperty As DependencyProperty = _
        DependencyProperty.Register("PreviousButtonInSpaceStyle", GetType(Style), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(Nothing))

#End Region '/ PreviousButtonInSpaceStyle

#Region " NextButtonInSpaceStyle "

    <Description("Gets or sets the style of the Next in-space button."), _
    Category("UI")> _
    Public Property NextButtonInSpaceStyle() As Style
        Get
            Return CType(Me.GetValue(NextButtonInSpaceStyleProperty), Style)
        End Get
        Set(value As Style)
            MyBase.SetValue(NextButtonInSpaceStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NextButtonInSpaceStyleProperty As DependencyProperty = _
        DependencyProperty.Register("NextButtonInSpaceStyle", GetType(Style), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(Nothing))

#End Region '/ NextButtonInSpaceStyle

#Region "· ShowButtonsSmall"

    <Description("Gets or sets the value indicating whether the small buttons Previous/Next, in the down-right navigation area, are displayed"), _
    Category("UI")> _
    Public Property ShowButtonsSmall() As Boolean
        Get
            Return CType(Me.GetValue(ShowButtonsSmallProperty), Boolean)
        End Get
        Set(value As Boolean)
            MyBase.SetValue(ShowButtonsSmallProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ShowButtonsSmallProperty As DependencyProperty = _
        DependencyProperty.Register("ShowButtonsSmall", GetType(Boolean), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(True))

#End Region '/ ShowButtonsSmall

#Region " PreviousButtonSmallStyle "

    <Description("Gets or sets the style of the small Previous button, in the down-right navigation area."), _
    Category("UI")> _
    Public Property PreviousButtonSmallStyle() As Style
        Get
            Return CType(Me.GetValue(PreviousButtonSmallStyleProperty), Style)
        End Get
        Set(value As Style)
            MyBase.SetValue(PreviousButtonSmallStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PreviousButtonSmallStyleProperty As DependencyProperty = _
        DependencyProperty.Register("PreviousButtonSmallStyle", GetType(Style), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(Nothing))

#End Region '/ PreviousButtonSmallStyle

#Region " NextButtonSmallStyle "

    <Description("Gets or sets the style of the small Next button, in the down-right navigation area."), _
    Category("UI")> _
    Public Property NextButtonSmallStyle() As Style
        Get
            Return CType(Me.GetValue(NextButtonSmallStyleProperty), Style)
        End Get
        Set(value As Style)
            MyBase.SetValue(NextButtonSmallStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NextButtonSmallStyleProperty As DependencyProperty = _
        DependencyProperty.Register("NextButtonSmallStyle", GetType(Style), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(Nothing))

#End Region '/ NextButtonSmallStyle

#Region "· ShowNavigationText"

    <Description("Gets or sets the value indicating whether the navigation text, in the down-right navigation area, is displayed"), _
    Category("UI")> _
    Public Property ShowNavigationText() As Boolean
        Get
            Return CType(Me.GetValue(ShowNavigationTextProperty), Boolean)
        End Get
        Set(value As Boolean)
            MyBase.SetValue(ShowNavigationTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ShowNavigationTextProperty As DependencyProperty = _
        DependencyProperty.Register("ShowNavigationText", GetType(Boolean), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(True))

#End Region '/ ShowNavigationText

#Region " NavigationText "

    <Description("Gets or sets the navigation text."), _
    Category("UI")> _
    Public Property NavigationText() As String
        Get
            Return CType(Me.GetValue(NavigationTextProperty), String)
        End Get
        Set(value As String)
            MyBase.SetValue(NavigationTextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Nothing in this class writes NavigationText, so it is not updated when the picture changes.
    ''' </summary>
    Public Shared ReadOnly NavigationTextProperty As DependencyProperty = _
        DependencyProperty.Register("NavigationText", GetType(String), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(String.Empty))

#End Region '/ NavigationText

#Region " NavigationAreaBorderStyle "

    <Description("Gets or sets the style of the navigation area border."), _
    Category("UI")> _
    Public Property NavigationAreaBorderStyle() As Style
        Get
            Return CType(Me.GetValue(NavigationAreaBorderStyleProperty), Style)
        End Get
        Set(value As Style)
            MyBase.SetValue(NavigationAreaBorderStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NavigationAreaBorderStyleProperty As DependencyProperty = _
        DependencyProperty.Register("NavigationAreaBorderStyle", GetType(Style), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(Nothing))

#End Region '/ NavigationAreaBorderStyle

#Region " NavigationTextStyle "

    <Description("Gets or sets the style of the navigation text."), _
    Category("UI")> _
    Public Property NavigationTextStyle() As Style
        Get
            Return CType(Me.GetValue(NavigationTextStyleProperty), Style)
        End Get
        Set(value As Style)
            MyBase.SetValue(NavigationTextStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NavigationTextStyleProperty As DependencyProperty = _
        DependencyProperty.Register("NavigationTextStyle", GetType(Style), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(Nothing))

#End Region '/ NavigationTextStyle

#Region "· ShowToolTipsForPreviousNextButtons"

    <Description("Gets or sets the value indicating whether the tooltips for Previous/Next buttons are displayed."), _
    Category("UI")> _
    Public Property ShowToolTipsForPreviousNextButtons() As Boolean
        Get
            Return CType(Me.GetValue(ShowToolTipsForPreviousNextButtonsProperty), Boolean)
        End Get
        Set(value As Boolean)
            MyBase.SetValue(ShowToolTipsForPreviousNextButtonsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Changing this flag runs ShowToolTipsForPreviousNextButtons_Changed, which sets or clears the
    ''' tooltips on all four buttons together.
    ''' </summary>
    Public Shared ReadOnly ShowToolTipsForPreviousNextButtonsProperty As DependencyProperty = _
        DependencyProperty.Register("ShowToolTipsForPreviousNextButtons", GetType(Boolean), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(True, AddressOf ShowToolTipsForPreviousNextButtons_Changed))

#End Region '/ ShowToolTipsForPreviousNextButtons

#Region "· ToolTipTextForPreviousButton"

    <Description("Gets or sets the tooltip text for the previous button."), _
   Category("UI")> _
    Public Property ToolTipTextForPreviousButton() As String
        Get
            Return CType(Me.GetValue(ToolTipTextForPreviousButtonProperty), String)
        End Get
        Set(value As String)
            MyBase.SetValue(ToolTipTextForPreviousButtonProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Each change is pushed straight onto both Previous buttons by
    ''' ToolTipTextForPreviousButton_Changed. OnApplyTemplate sets the first values once the buttons
    ''' exist.
    ''' </summary>
    Public Shared ReadOnly ToolTipTextForPreviousButtonProperty As DependencyProperty = _
        DependencyProperty.Register("ToolTipTextForPreviousButton", GetType(String), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(String.Empty, AddressOf ToolTipTextForPreviousButton_Changed))

#End Region '/ ToolTipTextForPreviousButton

#Region "· ToolTipTextForNextButton "

    <Description("Gets or sets the tooltip text for the next button."), _
   Category("UI")> _
    Public Property ToolTipTextForNextButton() As String
        Get
            Return CType(Me.GetValue(ToolTipTextForNextButtonProperty), String)
        End Get
        Set(value As String)
            MyBase.SetValue(ToolTipTextForNextButtonProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipTextForNextButtonProperty As DependencyProperty = _
        DependencyProperty.Register("ToolTipTextForNextButton", GetType(String), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(String.Empty, AddressOf ToolTipTextForNextButton_Changed))

#End Region '/ ToolTipTextForNextButton

#Region " ShowCaption "

    <Description("Gets or sets the value indicating whether the caption text is displayed"), _
   Category("UI")> _
    Public Property ShowCaption() As Boolean
        Get
            Return CType(Me.GetValue(ShowCaptionProperty), Boolean)
        End Get
        Set(value As Boolean)
            MyBase.SetValue(ShowCaptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ShowCaptionProperty As DependencyProperty = _
        DependencyProperty.Register("ShowCaption", GetType(Boolean), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(True))

#End Region '/ ShowCaption

#Region "· Caption"

    <Description("Gets or sets the image caption."), _
   Category("UI")> _
    Public Property Caption() As String
        Get
            Return CType(Me.GetValue(CaptionProperty), String)
        End Get
        Set(value As String)
            MyBase.SetValue(CaptionProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' SetImage overwrites this with the shown picture's caption on every successful move, so a
    ''' value set from outside lasts only until the next picture.
    ''' </summary>
    Public Shared ReadOnly CaptionProperty As DependencyProperty = _
        DependencyProperty.Register("Caption", GetType(String), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(String.Empty))

#End Region '/ Caption

#Region "· CaptionBorderStyle"

    <Description("Gets or sets the style of the Caption border."), _
   Category("UI")> _
    Public Property CaptionBorderStyle() As Style
        Get
            Return CType(Me.GetValue(CaptionBorderStyleProperty), Style)
        End Get
        Set(value As Style)
            MyBase.SetValue(CaptionBorderStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaptionBorderStyleProperty As DependencyProperty = _
        DependencyProperty.Register("CaptionBorderStyle", GetType(Style), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(Nothing))

#End Region '/ CaptionBorderStyle

#Region "· CaptionStyle"

    <Description("Gets or sets the style of the Caption."), _
   Category("UI")> _
    Public Property CaptionStyle() As Style
        Get
            Return CType(Me.GetValue(CaptionStyleProperty), Style)
        End Get
        Set(value As Style)
            MyBase.SetValue(CaptionStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaptionStyleProperty As DependencyProperty = _
        DependencyProperty.Register("CaptionStyle", GetType(Style), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(Nothing))

#End Region '/ CaptionStyle

#Region " ImageInfoList "

    <Description("Gets or sets the list of images with info."), _
    Category("UI")> _
    Public Property ImageInfoList() As List(Of ImageInfo)
        Get
            Return CType(Me.GetValue(ImageInfoListProperty), List(Of ImageInfo))
        End Get
        Set(value As List(Of ImageInfo))
            MyBase.SetValue(ImageInfoListProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The change callback fires only when a different list object is assigned. Adding items to the
    ''' list already held neither shows them nor resets the index; assign a new list to restart the
    ''' show on its contents.
    ''' </summary>
    Public Shared ReadOnly ImageInfoListProperty As DependencyProperty = _
        DependencyProperty.Register("ImageInfoList", GetType(List(Of ImageInfo)), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(New List(Of ImageInfo), AddressOf ImageInfoList_Changed))

#End Region '/ ImageInfoList

#Region " CurrentImageIndex "

    <Description("Gets the image index in the list."), _
    Category("UI"), _
    Browsable(False)> _
    Public ReadOnly Property CurrentImageIndex() As Integer
        Get
            Return CInt(Me.GetValue(CurrentImageIndexProperty))
        End Get
    End Property

    ''' <summary>
    ''' The index is zero-based, while GotoSlide takes a one-based slide number. Writes go through
    ''' this key with SetValue.
    ''' </summary>
    Public Shared ReadOnly CurrentImageIndexPropertyKey As DependencyPropertyKey = _
        DependencyProperty.RegisterReadOnly("CurrentImageIndex", GetType(Integer), GetType(SlideShow), _
                                            New FrameworkPropertyMetadata(0))

    ''' <summary>
    ''' The public read handle, for bindings and GetValue. Because the property is registered
    ''' read-only, it cannot be used to set the value.
    ''' </summary>
    Public Shared ReadOnly CurrentImageIndexProperty As DependencyProperty = CurrentImageIndexPropertyKey.DependencyProperty

#End Region '/ CurrentImageIndex

#Region "· SlideDuration"

    <Description("Gets or sets a value that indicates the duration of each image in the auto-play slideshow."), _
   Category("UI")> _
    Public Property SlideDuration() As Duration
        Get
            Return CType(Me.GetValue(SlideDurationProperty), Duration)
        End Get
        Set(value As Duration)
            MyBase.SetValue(SlideDurationProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Changes reach the timer through SlideDuration_Changed. Until the property is changed, the
    ''' constructor's five-second interval applies.
    ''' </summary>
    Public Shared ReadOnly SlideDurationProperty As DependencyProperty = _
        DependencyProperty.Register("SlideDuration", GetType(Duration), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(AddressOf SlideDuration_Changed))

#End Region '/ SlideDuration

#Region "· Looping"

    <Description("Gets or sets a value that indicates if the slideshow can loop."), _
    Category("UI")> _
    Public Property Looping() As Boolean
        Get
            Return CType(Me.GetValue(LoopingProperty), Boolean)
        End Get
        Set(value As Boolean)
            MyBase.SetValue(LoopingProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Looping decides whether Previous/Next wrap past the ends, whether the buttons at the ends
    ''' stay enabled, and whether the timer restarts from the first picture after the last.
    ''' </summary>
    Public Shared ReadOnly LoopingProperty As DependencyProperty = _
        DependencyProperty.Register("Looping", GetType(Boolean), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(True, AddressOf Looping_Changed))

#End Region '/ Looping

#Region "· UseSameSlidingEffectForAllImages"

    <Description("Gets or sets a value that indicates if the same effect will be used for all images."), _
    Category("Effect")> _
    Public Property UseSameSlidingEffectForAllImages() As Boolean
        Get
            Return CType(Me.GetValue(UseSameSlidingEffectForAllImagesProperty), Boolean)
        End Get
        Set(value As Boolean)
            MyBase.SetValue(UseSameSlidingEffectForAllImagesProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' When True, ShowEffect uses SlidingEffect for every picture and ignores each ImageInfo's own
    ''' SlidingEffect.
    ''' </summary>
    Public Shared ReadOnly UseSameSlidingEffectForAllImagesProperty As DependencyProperty = _
        DependencyProperty.Register("UseSameSlidingEffectForAllImages", GetType(Boolean), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(True))

#End Region '/ UseSameSlidingEffectForAllImages

#Region "· SlidingEffect"

    <Description("Gets or sets the sliding effect."), _
    Category("Effect")> _
    Public Property SlidingEffect() As SlidingEffectEnum
        Get
            Return CType(Me.GetValue(SlidingEffectProperty), SlidingEffectEnum)
        End Get
        Set(value As SlidingEffectEnum)
            MyBase.SetValue(SlidingEffectProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SlidingEffectProperty As DependencyProperty = _
        DependencyProperty.Register("SlidingEffect", GetType(SlidingEffectEnum), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(SlidingEffectEnum.FadeIn))

#End Region '/ SlidingEffect

#Region "· SlidingEffectDuration"

    <Description("Gets or sets duration of the sliding effect."), _
    Category("Effect")> _
    Public Property SlidingEffectDuration() As Duration
        Get
            Return CType(Me.GetValue(SlidingEffectDurationProperty), Duration)
        End Get
        Set(value As Duration)
            MyBase.SetValue(SlidingEffectDurationProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The fade, move and zoom animations all run for this one duration.
    ''' </summary>
    Public Shared ReadOnly SlidingEffectDurationProperty As DependencyProperty = _
        DependencyProperty.Register("SlidingEffectDuration", GetType(Duration), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(New Duration(TimeSpan.FromSeconds(0.8))))

#End Region '/ SlidingEffectDuration

#Region "· SlidingMoveInEffectOffset"

    <Description("Gets or sets the distance from the original position of the move-in sliding effect."), _
    Category("Effect")> _
    Public Property SlidingMoveInEffectOffset() As Double
        Get
            Return CDbl(Me.GetValue(SlidingMoveInEffectOffsetProperty))
        End Get
        Set(value As Double)
            MyBase.SetValue(SlidingMoveInEffectOffsetProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' How far, in device-independent units, the picture starts from its place for the move-in
    ''' effects. ShowEffect negates it for starts from the left or the top.
    ''' </summary>
    Public Shared ReadOnly SlidingMoveInEffectOffsetProperty As DependencyProperty = _
        DependencyProperty.Register("SlidingMoveInEffectOffset", GetType(Double), GetType(SlideShow), _
                                    New FrameworkPropertyMetadata(50.0))

#End Region '/ SlidingMoveInEffectOffset

#End Region '/ DEPENDENCY PROPERTIES

#Region " ROUTED EVENTS "

    ''' <summary>
    ''' Raised after CurrentImageIndex, the image and the buttons have all been updated, from
    ''' GotoSlide, ChangeImage and the ImageInfoList callback.
    ''' </summary>
    Public Shared ReadOnly ImageChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent( _
        "ImageChanged", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(SlideShow))

    ''' <summary>
    ''' The RaiseEvent block ignores its sender argument. The routed event system sets the event's
    ''' source to this control.
    ''' </summary>
    Public Custom Event ImageChanged As RoutedEventHandler
        AddHandler(ByVal handler As RoutedEventHandler)
            Me.AddHandler(ImageChangedEvent, handler)
        End AddHandler
        RemoveHandler(ByVal handler As RoutedEventHandler)
            Me.RemoveHandler(ImageChangedEvent, handler)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Raised by StartSlideShow after it has called GotoSlide(1), so when the list has pictures,
    ''' handlers already see index 0.
    ''' </summary>
    Public Shared ReadOnly SlideShowStartedEvent As RoutedEvent = EventManager.RegisterRoutedEvent( _
        "SlideShowStarted", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(SlideShow))

    Public Custom Event SlideShowStarted As RoutedEventHandler
        AddHandler(ByVal handler As RoutedEventHandler)
            Me.AddHandler(SlideShowStartedEvent, handler)
        End AddHandler
        RemoveHandler(ByVal handler As RoutedEventHandler)
            Me.RemoveHandler(SlideShowStartedEvent, handler)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Raised by StopSlideShow. The timer also raises it on the last picture, right before a
    ''' looping restart.
    ''' </summary>
    Public Shared ReadOnly SlideShowStoppedEvent As RoutedEvent = EventManager.RegisterRoutedEvent( _
        "SlideShowStopped", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(SlideShow))

    Public Custom Event SlideShowStopped As RoutedEventHandler
        AddHandler(ByVal handler As RoutedEventHandler)
            Me.AddHandler(SlideShowStoppedEvent, handler)
        End AddHandler
        RemoveHandler(ByVal handler As RoutedEventHandler)
            Me.RemoveHandler(SlideShowStoppedEvent, handler)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Pause differs from Stop only in which event it raises. Both simply disable the timer.
    ''' </summary>
    Public Shared ReadOnly SlideShowPausedEvent As RoutedEvent = EventManager.RegisterRoutedEvent( _
        "SlideShowPaused", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(SlideShow))

    Public Custom Event SlideShowPaused As RoutedEventHandler
        AddHandler(ByVal handler As RoutedEventHandler)
            Me.AddHandler(SlideShowPausedEvent, handler)
        End AddHandler
        RemoveHandler(ByVal handler As RoutedEventHandler)
            Me.RemoveHandler(SlideShowPausedEvent, handler)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    Public Shared ReadOnly SlideShowResumedEvent As RoutedEvent = EventManager.RegisterRoutedEvent( _
        "SlideShowResumed", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(SlideShow))

    Public Custom Event SlideShowResumed As RoutedEventHandler
        AddHandler(ByVal handler As RoutedEventHandler)
            Me.AddHandler(SlideShowResumedEvent, handler)
        End AddHandler
        RemoveHandler(ByVal handler As RoutedEventHandler)
            Me.RemoveHandler(SlideShowResumedEvent, handler)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

#End Region '/ ROUTED EVENTS

#Region " COMMANDS "

    ''' <summary>
    ''' The commands are exposed as shared properties so templates and outside code can attach them
    ''' to buttons or gestures. Their handlers are registered once for the whole class in the shared
    ''' constructor.
    ''' </summary>
    Public Shared ReadOnly Property cmdMovePrevious As RoutedCommand
        Get
            Return _cmdMovePrevious
        End Get
    End Property

    Public Shared ReadOnly Property cmdMoveNext As RoutedCommand
        Get
            Return _cmdMoveNext
        End Get
    End Property

    ''' <summary>
    ''' Runs once, before any instance exists. Overriding DefaultStyleKey makes WPF look for a
    ''' default style keyed by the SlideShow type. The class command bindings let every instance
    ''' handle the two commands when they are routed to it, for example from the template's buttons.
    ''' </summary>
    Shared Sub New()

        DefaultStyleKeyProperty.OverrideMetadata(GetType(SlideShow), New FrameworkPropertyMetadata(GetType(SlideShow)))

        ' Each command is created before its binding is registered, because the binding reads it
        ' through the shared property, which would otherwise still return Nothing.
        _cmdMovePrevious = New RoutedCommand("MovePrevious", GetType(SlideShow))

        CommandManager.RegisterClassCommandBinding(GetType(SlideShow), _
            New CommandBinding(cmdMovePrevious, AddressOf cmdMovePrevious_Executed, AddressOf cmdMovePrevious_CanExecute))

        _cmdMoveNext = New RoutedCommand("MoveNext", GetType(SlideShow))

        CommandManager.RegisterClassCommandBinding(GetType(SlideShow), _
            New CommandBinding(cmdMoveNext, AddressOf cmdMoveNext_Executed, AddressOf cmdMoveNext_CanExecute))

    End Sub

    ''' <summary>
    ''' Backing fields for the two commands, assigned once in the shared constructor.
    ''' </summary>
    Private Shared _cmdMovePrevious As RoutedCommand
    Private Shared _cmdMoveNext As RoutedCommand

#End Region '/ COMMANDS

#Region "* DEPENDENCY PROPERTIES CHANGED"

    ''' <summary>
    ''' Runs whenever a different list object is assigned, including the assignment in the
    ''' constructor. It starts over at index 0, shows the first picture when there is one, refreshes
    ''' the buttons and raises ImageChanged. Assigning Nothing leaves everything as it was. Any
    ''' exception is swallowed, so the steps after a failing one are skipped.
    ''' </summary>
    Private Shared Sub ImageInfoList_Changed(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            With slideShowControl

                Try
                    Dim newImageInfoList As List(Of ImageInfo) = CType(e.NewValue, List(Of ImageInfo))
                    If newImageInfoList IsNot Nothing Then
                        ' The index is reset before the image is set, so an old position never
                        ' points past the end of the new list. For example, if the old list was at
                        ' index 4 and the new list has two pictures, the show restarts at index 0.
                        .SetValue(CurrentImageIndexPropertyKey, 0)
                        If newImageInfoList.Count > 0 Then
                            .SetImage(.ImageInfoList(0))
                        Else
                            .SetImage(Nothing)
                        End If
                        .CheckButtonsForEnabled()
                        .RaiseEvent(New RoutedEventArgs(ImageChangedEvent))
                    End If
                Catch
                End Try

            End With
        End If

    End Sub

    ''' <summary>
    ''' Before the template is applied, GetTemplateChild finds no buttons and nothing changes.
    ''' OnApplyTemplate applies the same rule once the buttons exist.
    ''' </summary>
    Private Shared Sub ShowToolTipsForPreviousNextButtons_Changed(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            Try
                With slideShowControl

                    Dim btnPreviousInSpace As Button = TryCast(.GetTemplateChild("PART_Previous_InSpace"), Button)
                    If btnPreviousInSpace IsNot Nothing Then
                        ' e.NewValue is an Object, so the comparison with True is late-bound. True
                        ' takes the current tooltip text and False clears the tooltip with
                        ' Nothing.
                        btnPreviousInSpace.ToolTip = If(e.NewValue = True, .ToolTipTextForPreviousButton, Nothing)
                    End If

                    Dim btnNextInSpace As Button = TryCast(.GetTemplateChild("PART_Next_InSpace"), Button)
                    If btnNextInSpace IsNot Nothing Then
                        btnNextInSpace.ToolTip = If(e.NewValue = True, .ToolTipTextForNextButton, Nothing)
                    End If

                    Dim btnPreviousSmall As Button = TryCast(.GetTemplateChild("PART_Previous_Small"), Button)
                    If btnPreviousSmall IsNot Nothing Then
                        btnPreviousSmall.ToolTip = If(e.NewValue = True, .ToolTipTextForPreviousButton, Nothing)
                    End If

                    Dim btnNextSmall As Button = TryCast(.GetTemplateChild("PART_Next_Small"), Button)
                    If btnNextSmall IsNot Nothing Then
                        btnNextSmall.ToolTip = If(e.NewValue = True, .ToolTipTextForNextButton, Nothing)
                    End If

                End With
            Catch
            End Try
        End If

    End Sub

    ''' <summary>
    ''' If the new value is Nothing, ToString throws and the Catch leaves both Previous tooltips as
    ''' they were.
    ''' </summary>
    Private Shared Sub ToolTipTextForPreviousButton_Changed(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            Try
                With slideShowControl

                    Dim btnPreviousInSpace As Button = TryCast(.GetTemplateChild("PART_Previous_InSpace"), Button)
                    If btnPreviousInSpace IsNot Nothing Then
                        btnPreviousInSpace.ToolTip = e.NewValue.ToString()
                    End If

                    Dim btnPreviousSmall As Button = TryCast(.GetTemplateChild("PART_Previous_Small"), Button)
                    If btnPreviousSmall IsNot Nothing Then
                        btnPreviousSmall.ToolTip = e.NewValue.ToString()
                    End If

                End With
            Catch
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The counterpart of the Previous handler, writing to the two Next buttons.
    ''' </summary>
    Private Shared Sub ToolTipTextForNextButton_Changed(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            Try
                With slideShowControl

                    Dim btnNextInSpace As Button = TryCast(.GetTemplateChild("PART_Next_InSpace"), Button)
                    If btnNextInSpace IsNot Nothing Then
                        btnNextInSpace.ToolTip = e.NewValue.ToString()
                    End If

                    Dim btnNextSmall As Button = TryCast(.GetTemplateChild("PART_Next_Small"), Button)
                    If btnNextSmall IsNot Nothing Then
                        btnNextSmall.ToolTip = e.NewValue.ToString()
                    End If

                End With
            Catch
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Duration.TimeSpan throws for Automatic or Forever, and the Catch then keeps the old
    ''' interval. For example, a SlideDuration of three seconds keeps each auto-play picture up for
    ''' three seconds.
    ''' </summary>
    Private Shared Sub SlideDuration_Changed(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            With slideShowControl

                Try
                    .timer.Interval = CType(e.NewValue, Duration).TimeSpan
                Catch
                End Try

            End With
        End If

    End Sub

    ''' <summary>
    ''' Looping changes which ends disable the buttons, so the buttons are refreshed at once.
    ''' CheckButtonsForEnabled throws when ImageInfoList is Nothing, and the Catch absorbs that.
    ''' </summary>
    Private Shared Sub Looping_Changed(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            With slideShowControl

                Try
                    .CheckButtonsForEnabled()
                Catch
                End Try

            End With
        End If

    End Sub

#End Region '/ DEPENDENCY PROPERTIES CHANGED

#Region "* COMMANDS"

    ''' <summary>
    ''' With Looping on, Previous is allowed whenever the control is enabled and has at least one
    ''' picture. With Looping off, it also needs CurrentImageIndex above 0, so it is off on the
    ''' first picture. Any exception reports False.
    ''' </summary>
    Private Shared Sub cmdMovePrevious_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            With slideShowControl

                Try
                    If .Looping Then
                        e.CanExecute = .IsEnabled AndAlso .ImageInfoList IsNot Nothing AndAlso .ImageInfoList.Count > 0
                    Else
                        e.CanExecute = .IsEnabled AndAlso .ImageInfoList IsNot Nothing AndAlso .ImageInfoList.Count > 0 AndAlso .CurrentImageIndex > 0
                    End If
                Catch
                    e.CanExecute = False
                End Try

            End With
        End If

    End Sub

    ''' <summary>
    ''' The timer is stopped during the move and switched back on only if it was running. Restarting
    ''' a DispatcherTimer restarts its countdown, so a manual step gets a full interval before the
    ''' next automatic one.
    ''' </summary>
    Private Shared Sub cmdMovePrevious_Executed(sender As Object, e As ExecutedRoutedEventArgs)

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            With slideShowControl

                Try
                    Dim timerEnabled As Boolean = .timer.IsEnabled
                    If timerEnabled Then .timer.IsEnabled = False

                    If .Looping Then
                        ' Wrapping uses the one-based GotoSlide: with five pictures, GotoSlide(5)
                        ' sets index 4, the last picture.
                        If .CurrentImageIndex = 0 Then
                            .GotoSlide(.ImageInfoList.Count)
                        Else
                            .ChangeImage(-1)
                        End If
                    Else
                        ' Without looping, CanExecute has already stopped this from running on
                        ' index 0, so one step back stays inside the list.
                        .ChangeImage(-1)
                    End If

                    If timerEnabled Then .timer.IsEnabled = True
                Catch
                End Try

            End With
        End If

    End Sub

    ''' <summary>
    ''' The same rule as Previous, at the other end: without looping, Next needs an index below the
    ''' last. With four pictures, index 3 gives 3 &lt; 3, which is False. A list that is Nothing
    ''' counts as zero pictures.
    ''' </summary>
    Private Shared Sub cmdMoveNext_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            With slideShowControl

                Try
                    Dim imgInfoCount As Integer = If(.ImageInfoList IsNot Nothing, .ImageInfoList.Count, 0)
                    If .Looping Then
                        e.CanExecute = .IsEnabled AndAlso imgInfoCount > 0
                    Else
                        e.CanExecute = .IsEnabled AndAlso imgInfoCount > 0 AndAlso .CurrentImageIndex < (imgInfoCount - 1)
                    End If
                Catch
                    e.CanExecute = False
                End Try

            End With
        End If

    End Sub

    ''' <summary>
    ''' The timer is handled the same way as in cmdMovePrevious_Executed, so a manual Next also
    ''' restarts the countdown.
    ''' </summary>
    Private Shared Sub cmdMoveNext_Executed(sender As Object, e As ExecutedRoutedEventArgs)

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            With slideShowControl

                Try
                    Dim timerEnabled As Boolean = .timer.IsEnabled
                    If timerEnabled Then .timer.IsEnabled = False

                    If .Looping Then
                        ' On the last index, GotoSlide(1) wraps to index 0.
                        If .CurrentImageIndex = .ImageInfoList.Count - 1 Then
                            .GotoSlide(1)
                        Else
                            .ChangeImage(1)
                        End If
                    Else
                        .ChangeImage(1)
                    End If

                    If timerEnabled Then .timer.IsEnabled = True
                Catch
                End Try

            End With
        End If

    End Sub

#End Region '/ COMMANDS

#Region " HANDLES "

#Region " Timer "

    ''' <summary>
    ''' Ticks arrive on the UI dispatcher, so timer_Tick can touch template parts directly. The Tick
    ''' handler is attached only in OnApplyTemplate, so ticks before a template is applied do
    ''' nothing.
    ''' </summary>
    Private timer As DispatcherTimer

    ''' <summary>
    ''' Advances one picture per tick until the last. With three pictures the ticks go from 0 to 1
    ''' to 2, and the next tick at index 2 stops the show. With Looping on, it then restarts at
    ''' index 0. With Looping off, the timer stays off on the last picture. With an empty or Nothing
    ''' list the timer keeps running but the ticks do nothing.
    ''' </summary>
    Private Sub timer_Tick(sender As Object, e As EventArgs)

        If Me.ImageInfoList IsNot Nothing Then
            Dim imgInfoCount As Integer = Me.ImageInfoList.Count

            If imgInfoCount > 0 Then
                If Me.CurrentImageIndex < imgInfoCount - 1 Then
                    Me.ChangeImage(1)

                    ' This runs only on the tick that moves the show onto the second picture
                    ' (index 1). A tick is no input, so the commands' CanExecute is asked again
                    ' here, and the Previous buttons turn on without looping.
                    If Me.CurrentImageIndex = 1 Then
                        CommandManager.InvalidateRequerySuggested()
                    End If
                Else
                    ' Stopping before starting means listeners receive SlideShowStopped and then
                    ' SlideShowStarted, and StartSlideShow jumps back to the first picture.
                    Me.StopSlideShow()
                    If Me.Looping Then
                        Me.StartSlideShow()
                    End If
                End If
            End If
        End If

    End Sub

#End Region '/ Timer

    ''' <summary>
    ''' Keyboard focus takes priority over mouse-over: the control enters Focused here, and
    ''' MouseEnter skips MouseOver while focus is inside the control.
    ''' </summary>
    Private Sub slideShow_GotKeyboardFocus(ByVal sender As Object, ByVal e As KeyboardFocusChangedEventArgs) Handles Me.GotKeyboardFocus

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            Try
                slideShowControl.GotoVisualState(VisualStatesEnum.FocusedState)
            Catch
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Losing focus recomputes the whole state from IsEnabled and focus, rather than only switching
    ''' to Unfocused.
    ''' </summary>
    Private Sub slideShow_LostKeyboardFocus(ByVal sender As Object, ByVal e As KeyboardFocusChangedEventArgs) Handles Me.LostKeyboardFocus

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            CheckVisualStates(slideShowControl)
        End If

    End Sub

    Private Sub slideShow_MouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseEnter

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            With slideShowControl

                ' MouseOver is shown only when the control is enabled and keyboard focus is not
                ' inside it, so hovering never replaces the focus look.
                If .IsEnabled And Not .IsKeyboardFocusWithin Then
                    .GotoVisualState(VisualStatesEnum.MouseOverState)
                End If

            End With
        End If

    End Sub

    ''' <summary>
    ''' The state is recomputed only while enabled, because a disabled control is already in
    ''' Disabled.
    ''' </summary>
    Private Sub slideShow_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseLeave

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            If slideShowControl.IsEnabled Then
                CheckVisualStates(slideShowControl)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turning disabled goes to Disabled. Turning enabled returns to Normal plus Focused or
    ''' Unfocused.
    ''' </summary>
    Private Sub slideShow_IsEnabledChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsEnabledChanged

        Dim slideShowControl As SlideShow = TryCast(sender, SlideShow)

        If slideShowControl IsNot Nothing Then
            CheckVisualStates(slideShowControl)
        End If

    End Sub

#End Region '/ HANDLES

#Region " OVERRIDES "

    ''' <summary>
    ''' Runs each time a template is applied. It connects the four buttons to the commands and sets
    ''' their tooltips, because the property callbacks could not reach the buttons before they
    ''' existed.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()

        MyBase.OnApplyTemplate()

        Dim btnPreviousInSpace As Button = TryCast(GetTemplateChild("PART_Previous_InSpace"), Button)
        If btnPreviousInSpace IsNot Nothing Then
            btnPreviousInSpace.ToolTip = If(Me.ShowToolTipsForPreviousNextButtons, Me.ToolTipTextForPreviousButton, Nothing)
            btnPreviousInSpace.Command = cmdMovePrevious
            ' With Looping off and the first picture shown, the in-space Previous button starts
            ' disabled. CheckButtonsForEnabled keeps the four buttons current after later moves.
            If Not Me.Looping Then
                If Me.CurrentImageIndex = 0 Then
                    btnPreviousInSpace.IsEnabled = False
                End If
            End If
        End If

        Dim btnNextInSpace As Button = TryCast(GetTemplateChild("PART_Next_InSpace"), Button)
        If btnNextInSpace IsNot Nothing Then
            btnNextInSpace.ToolTip = If(Me.ShowToolTipsForPreviousNextButtons, Me.ToolTipTextForNextButton, Nothing)
            btnNextInSpace.Command = cmdMoveNext
        End If

        Dim btnPreviousSmall As Button = TryCast(GetTemplateChild("PART_Previous_Small"), Button)
        If btnPreviousSmall IsNot Nothing Then
            btnPreviousSmall.ToolTip = If(Me.ShowToolTipsForPreviousNextButtons, Me.ToolTipTextForPreviousButton, Nothing)
            btnPreviousSmall.Command = cmdMovePrevious
        End If

        Dim btnNextSmall As Button = TryCast(GetTemplateChild("PART_Next_Small"), Button)
        If btnNextSmall IsNot Nothing Then
            btnNextSmall.ToolTip = If(Me.ShowToolTipsForPreviousNextButtons, Me.ToolTipTextForNextButton, Nothing)
            btnNextSmall.Command = cmdMoveNext
        End If

        ' Removing the handler before adding it keeps exactly one Tick handler when the template
        ' is applied more than once. Otherwise, each reapply would add another handler and every
        ' tick would move several pictures.
        RemoveHandler timer.Tick, AddressOf Me.timer_Tick
        AddHandler timer.Tick, AddressOf Me.timer_Tick

    End Sub

#End Region '/ OVERRIDES

#Region " PUBLIC "

    ''' <summary>
    ''' Takes a one-based slide number. With three pictures, GotoSlide(3) sets index 2, while 0,
    ''' negative numbers and 4 are ignored without an error, as is any call on an empty or Nothing
    ''' list.
    ''' </summary>
    Public Sub GotoSlide(nbrSlide As Integer)

        If Me.ImageInfoList IsNot Nothing Then
            Dim imgInfoCount As Integer = Me.ImageInfoList.Count
            If imgInfoCount > 0 Then
                If nbrSlide > 0 And nbrSlide <= imgInfoCount Then
                    ' The index is written first because SetImage is given the list entry at
                    ' CurrentImageIndex.
                    Me.SetValue(CurrentImageIndexPropertyKey, nbrSlide - 1)
                    Me.SetImage(Me.ImageInfoList(Me.CurrentImageIndex))
                    Me.CheckButtonsForEnabled()
                    Me.RaiseEvent(New RoutedEventArgs(ImageChangedEvent))
                End If
            End If
        End If

    End Sub

    Public Sub GotoSlide(slideCaption As String)

        ' A caption made only of blank space is ignored. slideCaption must not be Nothing, because
        ' Trim is called on it. The match ignores case because both sides are upper-cased. The
        ' first picture with that caption is shown, and pictures without a caption never match.
        If Me.ImageInfoList IsNot Nothing AndAlso slideCaption.Trim().Length <> 0 Then
            Dim imgInfoBySearch As ImageInfo = Me.ImageInfoList.Where( _
                    Function(p) p.Caption IsNot Nothing AndAlso p.Caption.ToUpper() = slideCaption.ToUpper()).FirstOrDefault()
            If imgInfoBySearch IsNot Nothing Then
                ' IndexOf gives the position of the matched object, and adding 1 turns it into the
                ' one-based number that GotoSlide(Integer) expects.
                Dim indexImgBySearch As Integer = Me.ImageInfoList.IndexOf(imgInfoBySearch)
                Me.GotoSlide(indexImgBySearch + 1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Always restarts from the first picture, even if the show is already running. On an empty
    ''' list GotoSlide(1) does nothing, yet the timer is still enabled and SlideShowStarted is still
    ''' raised.
    ''' </summary>
    Public Sub StartSlideShow()

        GotoSlide(1)
        Me.timer.IsEnabled = True
        Me.RaiseEvent(New RoutedEventArgs(SlideShowStartedEvent))

    End Sub

    ''' <summary>
    ''' Keeps the current picture on screen. A later ResumeSlideShow continues from it, while
    ''' StartSlideShow goes back to the first picture.
    ''' </summary>
    Public Sub StopSlideShow()

        Me.timer.IsEnabled = False
        Me.RaiseEvent(New RoutedEventArgs(SlideShowStoppedEvent))

    End Sub

    Public Sub PauseSlideShow()

        Me.timer.IsEnabled = False
        Me.RaiseEvent(New RoutedEventArgs(SlideShowPausedEvent))

    End Sub

    ''' <summary>
    ''' Continues from the current picture rather than the first one, and the first automatic
    ''' advance comes a full interval later.
    ''' </summary>
    Public Sub ResumeSlideShow()

        Me.timer.IsEnabled = True
        Me.RaiseEvent(New RoutedEventArgs(SlideShowResumedEvent))

    End Sub

#End Region '/ PUBLIC

#Region " PRIVATE "

    ''' <summary>
    ''' Moves by a relative step without checking bounds. The callers pass only +1 or -1, after
    ''' CanExecute or the tick handler has confirmed that the target index exists.
    ''' </summary>
    Private Sub ChangeImage(stepImageIndex As Integer)

        Me.SetValue(CurrentImageIndexPropertyKey, Me.CurrentImageIndex + stepImageIndex)
        Me.SetImage(Me.ImageInfoList(Me.CurrentImageIndex))
        Me.CheckButtonsForEnabled()
        Me.RaiseEvent(New RoutedEventArgs(ImageChangedEvent))

    End Sub

    ''' <summary>
    ''' Loads the picture from ImageInfo.Path, which must be an absolute URI such as a full file
    ''' path; a relative path makes the Uri constructor throw. Returns True once the image, effect
    ''' and caption are set. Returns False when PART_Image is missing or any step throws, and in
    ''' that case the caption is left unchanged.
    ''' </summary>
    Private Function SetImage(newImageInfo As ImageInfo) As Boolean

        Try
            ' DirectCast throws if PART_Image is some other type, and the Catch then returns
            ' False.
            Dim PART_Image As Image = DirectCast(GetTemplateChild("PART_Image"), Image)
            If PART_Image IsNot Nothing Then
                ' A new BitmapImage is made for each picture. BeginInit and EndInit bracket the
                ' UriSource assignment, so loading starts only once the source is set.
                Dim newImage As New BitmapImage()
                With newImage
                    .BeginInit()
                    .UriSource = New Uri(newImageInfo.Path, UriKind.Absolute)
                    .EndInit()
                End With
                PART_Image.Source = newImage

                ' The effect starts after Source is set, so the animation plays on the new
                ' picture.
                ShowEffect(PART_Image, newImageInfo.SlidingEffect)

                Me.Caption = newImageInfo.Caption

                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sets each button's IsEnabled from Looping and CurrentImageIndex. With Looping on, all four
    ''' buttons are on. Without it, three pictures at index 0 turn both Previous buttons off and
    ''' both Next buttons on, index 2 does the reverse, and index 1 turns all four on. ImageInfoList
    ''' must not be Nothing, because Count is read first.
    ''' </summary>
    Private Sub CheckButtonsForEnabled()

        Dim imgInfoCount As Integer = Me.ImageInfoList.Count

        Dim btnPreviousInSpace As Button = TryCast(GetTemplateChild("PART_Previous_InSpace"), Button)
        If btnPreviousInSpace IsNot Nothing Then
            btnPreviousInSpace.IsEnabled = If(Me.Looping, True, If(Me.CurrentImageIndex = 0, False, True))
        End If

        Dim btnNextInSpace As Button = TryCast(GetTemplateChild("PART_Next_InSpace"), Button)
        If btnNextInSpace IsNot Nothing Then
            btnNextInSpace.IsEnabled = If(Me.Looping, True, If(Me.CurrentImageIndex = imgInfoCount - 1, False, True))
        End If

        Dim btnPreviousSmall As Button = TryCast(GetTemplateChild("PART_Previous_Small"), Button)
        If btnPreviousSmall IsNot Nothing Then
            btnPreviousSmall.IsEnabled = If(Me.Looping, True, If(Me.CurrentImageIndex = 0, False, True))
        End If

        Dim btnNextSmall As Button = TryCast(GetTemplateChild("PART_Next_Small"), Button)
        If btnNextSmall IsNot Nothing Then
            btnNextSmall.IsEnabled = If(Me.Looping, True, If(Me.CurrentImageIndex = imgInfoCount - 1, False, True))
        End If

    End Sub

    Private Sub ShowEffect(img As Image, imgSlidingEffect As SlidingEffectEnum)

        Try
            ' Chooses between the control-wide effect and the picture's own effect. None has no
            ' Case below, so it starts no animation.
            Dim effectToShow As SlidingEffectEnum = If(Me.UseSameSlidingEffectForAllImages, Me.SlidingEffect, imgSlidingEffect)

            Select Case effectToShow

                Case SlidingEffectEnum.FadeIn
                    FadeIn(img, Me.SlidingEffectDuration)

                Case SlidingEffectEnum.MoveInFromLeft
                    ' A negative X starts the picture to the left of its place. With the default
                    ' offset of 50, it slides in from X = -50 to 0.
                    MoveIn(img, -Me.SlidingMoveInEffectOffset, 0.0, Me.SlidingEffectDuration)

                Case SlidingEffectEnum.MoveInFromTopLeft
                    MoveIn(img, -Me.SlidingMoveInEffectOffset, -Me.SlidingMoveInEffectOffset, Me.SlidingEffectDuration)

                Case SlidingEffectEnum.MoveInFromTop
                    MoveIn(img, 0.0, -Me.SlidingMoveInEffectOffset, Me.SlidingEffectDuration)

                Case SlidingEffectEnum.MoveInFromTopRight
                    MoveIn(img, Me.SlidingMoveInEffectOffset, -Me.SlidingMoveInEffectOffset, Me.SlidingEffectDuration)

                Case SlidingEffectEnum.MoveInFromRight
                    MoveIn(img, Me.SlidingMoveInEffectOffset, 0.0, Me.SlidingEffectDuration)

                Case SlidingEffectEnum.MoveInFromBottomRight
                    MoveIn(img, Me.SlidingMoveInEffectOffset, Me.SlidingMoveInEffectOffset, Me.SlidingEffectDuration)

                Case SlidingEffectEnum.MoveInFromBottom
                    MoveIn(img, 0, Me.SlidingMoveInEffectOffset, Me.SlidingEffectDuration)

                Case SlidingEffectEnum.MoveInFromBottomLeft
                    MoveIn(img, -Me.SlidingMoveInEffectOffset, Me.SlidingMoveInEffectOffset, Me.SlidingEffectDuration)

                Case SlidingEffectEnum.ZoomInFromMiddle
                    ' Origin (0.5, 0.5) is the centre, in coordinates relative to the image's
                    ' size. The other zoom cases move the origin to an edge or a corner; for
                    ' example, (1.0, 0.5) grows out of the middle of the right edge.
                    ZoomIn(img, 1, New Point(0.5, 0.5), Me.SlidingEffectDuration)

                Case SlidingEffectEnum.ZoomInFromLeft
                    ZoomIn(img, 1, New Point(0.0, 0.5), Me.SlidingEffectDuration)

                Case SlidingEffectEnum.ZoomInFromTopLeft
                    ZoomIn(img, 1, New Point(0.0, 0.0), Me.SlidingEffectDuration)

                Case SlidingEffectEnum.ZoomInFromTop
                    ZoomIn(img, 1, New Point(0.5, 0.0), Me.SlidingEffectDuration)

                Case SlidingEffectEnum.ZoomInFromTopRight
                    ZoomIn(img, 1, New Point(1.0, 0.0), Me.SlidingEffectDuration)

                Case SlidingEffectEnum.ZoomInFromRight
                    ZoomIn(img, 1, New Point(1.0, 0.5), Me.SlidingEffectDuration)

                Case SlidingEffectEnum.ZoomInFromBottomRight
                    ZoomIn(img, 1, New Point(1.0, 1.0), Me.SlidingEffectDuration)

                Case SlidingEffectEnum.ZoomInFromBottom
                    ZoomIn(img, 1, New Point(0.5, 1.0), Me.SlidingEffectDuration)

                Case SlidingEffectEnum.ZoomInFromBottomLeft
                    ZoomIn(img, 1, New Point(0.0, 1.0), Me.SlidingEffectDuration)

            End Select

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Animates Opacity from 0 to 1 over the given duration. BeginAnimation replaces any opacity
    ''' animation still running from the previous picture.
    ''' </summary>
    Private Sub FadeIn(element As FrameworkElement, animDuration As Duration)

        Try
            Dim opacityAnim As New DoubleAnimation() With { _
                .From = 0.0, _
                .[To] = 1.0, _
                .Duration = animDuration _
            }
            element.BeginAnimation(UIElement.OpacityProperty, opacityAnim)
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Builds a new TranslateTransform at the offset and animates X and Y back to 0 with one shared
    ''' DoubleAnimation. The animation has no From, so each axis starts from the value the transform
    ''' was built with. For example, offsets (50, -50) start right of and above the final place and
    ''' ease out to it. The new transform replaces any earlier RenderTransform, such as a zoom's
    ''' ScaleTransform.
    ''' </summary>
    Public Shared Sub MoveIn(element As FrameworkElement, offsetX As Double, offsetY As Double, _
                      duration As Duration)

        Try
            Dim translateTransf As New TranslateTransform(offsetX, offsetY)
            Dim translateAnim As New DoubleAnimation() With { _
                .[To] = 0.0, _
                .Duration = duration, _
                .EasingFunction = New PowerEase() With {.EasingMode = EasingMode.EaseOut} _
            }
            translateTransf.BeginAnimation(TranslateTransform.XProperty, translateAnim)
            translateTransf.BeginAnimation(TranslateTransform.YProperty, translateAnim)
            element.RenderTransform = translateTransf
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Grows the element from scale 0 to zoomFactor around pointOrigin, easing out. Every call in
    ''' ShowEffect passes 1, so the picture ends at its normal size. RenderTransformOrigin is
    ''' relative, so (0, 1) is the bottom-left corner.
    ''' </summary>
    Public Shared Sub ZoomIn(element As FrameworkElement, zoomFactor As Single, pointOrigin As Point, _
                      duration As Duration)

        Try
            Dim scaleTransf As New ScaleTransform(zoomFactor, zoomFactor)
            Dim scaleAnim As New DoubleAnimation() With { _
                .From = 0.0, _
                .[To] = zoomFactor, _
                .Duration = duration, _
                .EasingFunction = New PowerEase() With {.EasingMode = EasingMode.EaseOut} _
            }
            scaleTransf.BeginAnimation(ScaleTransform.ScaleXProperty, scaleAnim)
            scaleTransf.BeginAnimation(ScaleTransform.ScaleYProperty, scaleAnim)
            element.RenderTransformOrigin = pointOrigin
            element.RenderTransform = scaleTransf
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Disabled overrides every other state. Otherwise the control enters Normal in CommonStates
    ''' and then Focused or Unfocused in FocusStates; the two groups are independent, so both calls
    ''' take effect.
    ''' </summary>
    Private Sub CheckVisualStates(slideShowControl As SlideShow)

        With slideShowControl

            If Not .IsEnabled Then
                .GotoVisualState(VisualStatesEnum.DisabledState)
                Return
            End If

            .GotoVisualState(VisualStatesEnum.NormalState)

            If .IsKeyboardFocusWithin OrElse .IsKeyboardFocused Then
                .GotoVisualState(VisualStatesEnum.FocusedState)
            Else
                .GotoVisualState(VisualStatesEnum.UnfocusedState)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Maps the private enum to the state names declared in the class attributes, with transitions
    ''' on. If the template defines no such state, GoToState returns False and nothing changes.
    ''' </summary>
    Private Sub GotoVisualState(visState As VisualStatesEnum)

        Select Case visState
            Case VisualStatesEnum.NormalState
                VisualStateManager.GoToState(Me, "Normal", True)
            Case VisualStatesEnum.MouseOverState
                VisualStateManager.GoToState(Me, "MouseOver", True)
            Case VisualStatesEnum.DisabledState
                VisualStateManager.GoToState(Me, "Disabled", True)
            Case VisualStatesEnum.FocusedState
                VisualStateManager.GoToState(Me, "Focused", True)
            Case VisualStatesEnum.UnfocusedState
                VisualStateManager.GoToState(Me, "Unfocused", True)
        End Select

    End Sub

#End Region '/ PRIVATE

#Region " ENUMS "

    ''' <summary>
    ''' The values for SlidingEffect and for each ImageInfo's own effect. None is the only value
    ''' without a Case in ShowEffect.
    ''' </summary>
    Public Enum SlidingEffectEnum
        None
        FadeIn
        MoveInFromLeft
        MoveInFromTopLeft
        MoveInFromTop
        MoveInFromTopRight
        MoveInFromRight
        MoveInFromBottomRight
        MoveInFromBottom
        MoveInFromBottomLeft
        ZoomInFromMiddle
        ZoomInFromLeft
        ZoomInFromTopLeft
        ZoomInFromTop
        ZoomInFromTopRight
        ZoomInFromRight
        ZoomInFromBottomRight
        ZoomInFromBottom
        ZoomInFromBottomLeft
    End Enum

    ''' <summary>
    ''' Internal names for the five states. GotoVisualState maps each one to its state name string.
    ''' </summary>
    Private Enum VisualStatesEnum
        NormalState
        MouseOverState
        DisabledState
        FocusedState
        UnfocusedState
    End Enum

#End Region '/ ENUMS

End Class
