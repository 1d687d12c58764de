' PagerUIElement lays out a pager region. It holds up to two scroll buttons at either end and a
' content area in the space between them, all driven by a PagerInfo that supplies orientation,
' button extent, button visibility and border style. PagerScrollButtonUIElement finds its owning
' PagerUIElement through the ancestor chain and reaches the same PagerInfo for style, appearance,
' clicks and auto-scroll. Initialize links the PagerInfo back to this element through
' ActiveElement. Child elements are created on first use and reused on every layout pass.
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win.Pager

Namespace Infragistics.Win.Pager

    ''' <summary>
    ''' Scroll button that hands style, appearance, clicks and hover auto-scroll to the owning
    ''' pager's PagerInfo, and uses the base behaviour whenever that PagerInfo is Nothing.
    ''' </summary>
    Public Class PagerScrollButtonUIElement
        Inherits ScrollButtonUIElement

        Public Sub New(ByVal pagerElement As PagerUIElement)
            ' Up is only a starting direction; PositionChildElements re-initializes each button
            ' with Up/Left or Down/Right on every layout.
            MyBase.New(pagerElement, ScrollButton.Up)
        End Sub

#Region "Private Members"

        Private ReadOnly Property Pager() As PagerInfo
            Get
                ' Returns the PagerInfo of the nearest PagerUIElement ancestor, which is Nothing
                ' if that element was initialized with Nothing.
                Return DirectCast(Me.GetAncestor(GetType(PagerUIElement)), PagerUIElement).PagerInfo
            End Get
        End Property

#End Region ' Private Members

#Region "Overridden Properties"

        Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
            Get
                Dim pager As PagerInfo = Me.Pager
                Return If(pager Is Nothing, MyBase.ButtonStyle, pager.ButtonStyleResolved)
            End Get
        End Property

#End Region

#Region "Overridden Methods"

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim pager As PagerInfo = Me.Pager
            If pager IsNot Nothing Then
                ' The pager resolves appearance for the current button state before the base call,
                ' so its values go into the shared ByRef data first.
                pager.ResolveScrollButtonAppearance(Me.ButtonState, appearance, requestedProps)
            End If
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

#End Region

#Region "Overrides"

        Protected Overrides Function ButtonClick() As Boolean
            Dim pager As PagerInfo = Me.Pager
            If pager Is Nothing Then
                Return MyBase.ButtonClick()
            End If

            ' The pager performs the scroll itself, passing this button so it can tell which end
            ' was clicked; False is returned instead of the base result.
            pager.ProcessScrollButtonClick(Me)
            Return False
        End Function

        Protected Overrides ReadOnly Property AutoScrollOnMouseEnter() As Boolean
            Get
                Dim ctrl As Control = Me.Control
                ' Hovering over a button at design time never scrolls, whatever the pager's
                ' AutoScroll setting.
                If ctrl IsNot Nothing AndAlso ctrl.Site IsNot Nothing AndAlso ctrl.Site.DesignMode Then
                    Return False
                End If

                Dim pager As PagerInfo = Me.Pager

                Return If(pager Is Nothing, MyBase.AutoScrollOnMouseEnter, pager.AutoScroll)
            End Get
        End Property

#End Region ' Overrides

    End Class

    Public Class PagerUIElement
        Inherits UIElement


#Region "Private Members"

        ''' <summary>
        ''' Passed to both buttons' Initialize: repeat every 50 ms while held, after an initial 250
        ''' ms delay.
        ''' </summary>
        Private Const AutoFireInterval As Integer = 50 ' ms
        Private Const InitialAutoRepeatDelay As Integer = 250 ' ms

        ''' <summary>
        ''' Also read by the scroll buttons through the Friend PagerInfo property.
        ''' </summary>
        Private _pagerInfo As PagerInfo

        Private _contentElement As PagerContentAreaUIElement
        Private _leftTopScrollElement As PagerScrollButtonUIElement
        Private _rightBottomScrollElement As PagerScrollButtonUIElement

#End Region ' Private Members

#Region "Constructor"

        Public Sub New(ByVal parent As UIElement, ByVal pagerInfo As PagerInfo)
            MyBase.New(parent)
            Me.Initialize(pagerInfo)
        End Sub

#End Region ' Constructor

#Region "Properties"

        Private ReadOnly Property ContentElement() As PagerContentAreaUIElement
            Get
                If _contentElement Is Nothing Then
                    _contentElement = New PagerContentAreaUIElement(Me)
                End If

                Return _contentElement
            End Get
        End Property

        Private ReadOnly Property LeftTopScrollElement() As PagerScrollButtonUIElement
            Get
                If _leftTopScrollElement Is Nothing Then
                    _leftTopScrollElement = New PagerScrollButtonUIElement(Me)
                End If

                Return _leftTopScrollElement
            End Get
        End Property

        Private ReadOnly Property RightBottomScrollElement() As PagerScrollButtonUIElement
            Get
                If _rightBottomScrollElement Is Nothing Then
                    _rightBottomScrollElement = New PagerScrollButtonUIElement(Me)
                End If

                Return _rightBottomScrollElement
            End Get
        End Property

        Friend ReadOnly Property PagerInfo() As PagerInfo
            Get
                Return _pagerInfo
            End Get
        End Property

#End Region ' Properties

#Region "Methods"

        ''' <summary>
        ''' Clears ActiveElement on the previous PagerInfo before attaching the new one, so a
        ''' replaced PagerInfo no longer points here. Passing Nothing only detaches.
        ''' </summary>
        Public Sub Initialize(ByVal pagerInfo As PagerInfo)
            If Me._pagerInfo IsNot Nothing Then
                Me._pagerInfo.ActiveElement = Nothing
            End If
            Me._pagerInfo = pagerInfo

            If Me._pagerInfo IsNot Nothing Then
                Me._pagerInfo.ActiveElement = Me
            End If
        End Sub

#End Region ' Methods

#Region "Base Class Overrides"

#Region "BorderStyle"

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Dim pagerInfo As PagerInfo = Me.PagerInfo
                Return If(pagerInfo Is Nothing, UIElementBorderStyle.None, pagerInfo.BorderStyleResolved)
            End Get
        End Property

#End Region ' BorderStyle

#Region "PositionChildElements"

        Protected Overrides Sub PositionChildElements()

            ' Children are rebuilt on each pass, but the cached button and content instances are
            ' re-added rather than recreated.
            Me.ChildElements.Clear()

            Dim r As Rectangle = Me.RectInsideBorders

            Dim pagerInfo As PagerInfo = Me._pagerInfo

            If pagerInfo Is Nothing Then
                Exit Sub
            End If

            Dim control As ControlUIElementBase = Me.ControlElement

            If control Is Nothing Then
                Exit Sub
            End If

            Dim vertical As Boolean = pagerInfo.Orientation = Orientation.Vertical
            Dim buttonExtent As Integer = pagerInfo.ButtonExtentResolved
            Dim isFlatButton As Boolean = control.UltraControl.IsFlatMode

            ' Runs only after both early exits and before any visibility query.
            Me.PagerInfo.BeforePositionPagerElements(Me)

            ' The first button takes buttonExtent from the start of r. Example: vertical,
            ' r=(0,0,100,200), extent 16 gives button (0,0,100,16) and r=(0,16,100,184).
            If pagerInfo.IsScrollButtonVisible(True, r.Size, isFlatButton) Then

                If vertical Then
                    Me.LeftTopScrollElement.Rect = New Rectangle(r.X, r.Y, r.Width, buttonExtent)
                    Me.LeftTopScrollElement.Initialize(ScrollButton.Up, AutoFireInterval, InitialAutoRepeatDelay)
                    r.Height = r.Height - buttonExtent
                    r.Y += buttonExtent
                Else
                    Me.LeftTopScrollElement.Rect = New Rectangle(r.X, r.Y, buttonExtent, r.Height)
                    Me.LeftTopScrollElement.Initialize(ScrollButton.Left, AutoFireInterval, InitialAutoRepeatDelay)
                    r.Width = r.Width - buttonExtent
                    r.X += buttonExtent
                End If

                Me.ChildElements.Add(Me.LeftTopScrollElement)
            ElseIf control.ElementWithMouseCapture Is Me.LeftTopScrollElement Then
                ' Terminate capture now that the element disappeared.
                control.TerminateCapture()
            End If

            ' Visibility here is tested against the size already reduced by the first button.
            ' Continuing the example: button (0,184,100,16), r=(0,16,100,168).
            If pagerInfo.IsScrollButtonVisible(False, r.Size, isFlatButton) Then
                If vertical Then
                    Me.RightBottomScrollElement.Rect = New Rectangle(r.X, r.Bottom - buttonExtent, r.Width, buttonExtent)
                    Me.RightBottomScrollElement.Initialize(ScrollButton.Down, AutoFireInterval, InitialAutoRepeatDelay)
                    r.Height = r.Height - buttonExtent
                Else
                    Me.RightBottomScrollElement.Rect = New Rectangle(r.Right - buttonExtent, r.Y, buttonExtent, r.Height)
                    Me.RightBottomScrollElement.Initialize(ScrollButton.Right, AutoFireInterval, InitialAutoRepeatDelay)
                    r.Width = r.Width - buttonExtent
                End If

                Me.ChildElements.Add(Me.RightBottomScrollElement)
            ElseIf control.ElementWithMouseCapture Is Me.RightBottomScrollElement Then
                ' Terminate capture now that the element disappeared.
                control.TerminateCapture()
            End If

            ' The content area always gets whatever space is left, even when both buttons are
            ' hidden and it fills the whole inner rectangle.
            Me.ContentElement.Rect = r
            Me.ChildElements.Add(Me.ContentElement)
        End Sub

#End Region ' PositionChildElements

#End Region ' Base Class Overrides

    End Class

End Namespace
