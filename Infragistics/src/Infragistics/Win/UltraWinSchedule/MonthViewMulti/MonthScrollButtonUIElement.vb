' A month view scroll button that pages the owning control's months and exposes itself to
' accessibility clients. A click asks the control to scroll in this button's direction, and the
' button disables itself once the control reports it cannot scroll further that way. Appearance,
' button style and theme drawing are all resolved through the owning control. The accessible
' object is created once and cached, either by the control or by the nested class. That class maps
' the button type to names and actions, navigates to the sibling button or the visible month grid,
' and builds its state from the element and the control.
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

    ''' <summary>
    ''' UIElement that represents a scroll button in a MonthView control.
    ''' </summary>
    Public Class MonthScrollButtonUIElement
        Inherits ScrollButtonUIElement

        ''' <summary>
        ''' Shared defaults filled once by the shared constructor; they are Friend so other code in
        ''' the assembly can read them, and nothing in this class reads them.
        ''' </summary>
        Friend Shared defaultAppData As AppearanceData

        ''' <summary>
        ''' Runs once before the type is first used, so the shared defaults exist before any
        ''' instance is created: a transparent background, with control-text colors for the
        ''' foreground and border.
        ''' </summary>
        Shared Sub New()
            MonthScrollButtonUIElement.defaultAppData = New AppearanceData()

            MonthScrollButtonUIElement.defaultAppData.BackColor = Color.Transparent
            MonthScrollButtonUIElement.defaultAppData.ForeColor = SystemColors.ControlText
            MonthScrollButtonUIElement.defaultAppData.BorderColor = SystemColors.ControlText
        End Sub

        ''' <summary>
        ''' The corresponding UltraMonthViewMultiBase control
        ''' </summary>
        Private monthViewMulti As UltraMonthViewMultiBase = Nothing

        ''' <summary>
        ''' ScrollButtonType of the ScrollButton
        ''' </summary>
        Private scrollType As System.Windows.Forms.ScrollButton = System.Windows.Forms.ScrollButton.Left

        ''' <summary>
        ''' the AccessibleObject of the MonthScrollButtonUIElement
        ''' </summary>
        Private cachedAccessibleObject As System.Windows.Forms.AccessibleObject = Nothing

        ''' <summary>
        ''' Initializes a new <see cref="MonthScrollButtonUIElement"/>
        ''' </summary>
        ''' <param name="parent">The parent of the ScrollButtonUIElement.</param>
        ''' <param name="scrollButtonType">The ScrollButtonType of the ScrollButtonUIElement.</param>
        Public Sub New(ByVal parent As UIElement, ByVal scrollButtonType As System.Windows.Forms.ScrollButton)
            ' The two integer arguments are fixed values passed unchanged to the base button,
            ' together with the parent and the button type.
            MyBase.New(parent, scrollButtonType, 200, 500)

            ' The class keeps its own copy of the direction, which OnClick passes to ScrollMonths
            ' and CanScroll.
            Me.scrollType = scrollButtonType

            ' DirectCast requires the hosting control to derive from UltraMonthViewMultiBase, and
            ' any other control type throws here; ButtonStyle, InitAppearance, OnClick and
            ' DrawTheme all use this field without a null check.
            Me.monthViewMulti = DirectCast(ControlElement.UltraControl, UltraMonthViewMultiBase)
            ' Using the ScrollButton value as the primary context lets the left and right buttons
            ' be told apart when searching elements by context.
            Me.PrimaryContext = scrollButtonType
        End Sub

        Public Overrides ReadOnly Property ButtonStyle() As Infragistics.Win.UIElementButtonStyle
            Get
                ' The control's setting wins unless it is Default, which maps to Borderless; for
                ' example, a Default style gives Borderless, while any other style passes through
                ' unchanged.
                Dim style As UIElementButtonStyle = Me.monthViewMulti.ButtonStyle

                If style = UIElementButtonStyle.Default Then
                    Return UIElementButtonStyle.Borderless
                End If

                Return style
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedPropFlags As Infragistics.Win.AppearancePropFlags)
            ' The control resolves the requested properties first, then the base call sees the
            ' same flags by reference, so the control's settings take precedence over the base
            ' defaults.
            Me.monthViewMulti.ResolveScrollButtonAppearance(appearance, requestedPropFlags)
            MyBase.InitAppearance(appearance, requestedPropFlags)
        End Sub

        ''' <summary>
        ''' Scroll to the next/previous page if the button was clicked
        ''' </summary>
        Protected Overrides Sub OnClick()
            ' The base click handling runs first, and scrolling happens only if the button is
            ' still pressed with the pointer over it.
            MyBase.OnClick()

            If Me.ButtonState = UIElementButtonState.MouseDownAndOver Then
                Me.monthViewMulti.ScrollMonths(Me.scrollType)

                ' After scrolling, if the control cannot move further in this direction, the
                ' button is disabled and its capture flags are cleared, so the held press no
                ' longer acts on a disabled element.
                If Not (Me.monthViewMulti.CanScroll(Me.scrollType)) Then
                    Me.Enabled = False
                    Me.ResetCaptureFlags()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Called to draw the button using themes. Also draw a background color.
        ''' </summary>
        ''' <returns>The return value will be true if the Theme was drawn, false otherwise</returns>
        ''' <param name="drawParams">The UIElementDrawParams to use for drawing</param>
        ''' <remarks>
        ''' <p><seealso cref="DrawContent()"/></p>
        ''' </remarks>
        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            ' In the Office2003 and VisualStudio2005 view styles this returns False, which reports
            ' that no theme was drawn, so the non-themed drawing is used; every other style defers
            ' to the base.
            If Me.monthViewMulti.CalendarLook.ViewStyle = ViewStyle.Office2003 OrElse _
                Me.monthViewMulti.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005 Then
                Return False
            End If

            Return MyBase.DrawTheme(drawParams)
        End Function

        ''' <summary>
        ''' Returns false.  This overrides the behavior of <seealso cref="ScrollButtonUIElement.BaseArrowSizeOnSystemSize"/>.
        ''' </summary>
        Protected Overrides ReadOnly Property BaseArrowSizeOnSystemSize() As Boolean
            Get
                ' Returning False means the arrow size is not taken from the system scroll bar
                ' metrics.
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns true
        ''' </summary>
        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returns the AccessibleObject for this MonthScrollButtonUIElement. 
        ''' </summary>
        Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Get
                ' The object is created lazily on first request and reused afterward. The control
                ' builds it when one is present; otherwise the nested wrapper is used.
                If (Me.cachedAccessibleObject Is Nothing) Then
                    If Not Nothing Is Me.monthViewMulti Then
                        Me.cachedAccessibleObject = Me.monthViewMulti.CreateAccessibilityInstance(Me)
                    Else
                        Me.cachedAccessibleObject = (New MonthScrollButtonAccessibleObject(Me)).AccessibleObject
                    End If

                End If
                Return Me.cachedAccessibleObject
            End Get
        End Property

        ''' <summary>
        ''' AccessibleObject corresponding to this MonthScrollButtonUIElement
        ''' </summary>
        Public Class MonthScrollButtonAccessibleObject
            Inherits AccessibleObjectWrapper

            ''' <summary>
            ''' A null element throws ArgumentNullException, so every later use of
            ''' MonthScrollButtonUIElement in this class can assume a non-null element.
            ''' </summary>
            Public Sub New(ByVal monthScrollButtonUIElement As MonthScrollButtonUIElement)
                If (monthScrollButtonUIElement Is Nothing) Then
                    Throw New ArgumentNullException("scrollButton")
                End If

                Me.scrollButtonElement = monthScrollButtonUIElement

                ' The direction is read once here and stored, so later changes to the element's
                ' type are not seen by this object.
                Me.buttonType = monthScrollButtonUIElement.ScrollButtonType

            End Sub

            Public Overrides ReadOnly Property Bounds() As System.Drawing.Rectangle
                Get
                    ' The result is the element's clip rectangle in screen coordinates. It is
                    ' Rectangle.Empty when the element is missing, the control is missing, or the
                    ' control's handle is not yet created, and State reports that empty value as
                    ' Offscreen.
                    Dim element As UIElement = Me.MonthScrollButtonUIElement

                    If (element Is Nothing) Then
                        Return Rectangle.Empty
                    End If

                    Dim ctrl As Control = element.Control

                    If ctrl Is Nothing OrElse ctrl.IsHandleCreated = False Then
                        Return Rectangle.Empty
                    End If

                    Return ctrl.RectangleToScreen(element.ClipRect)
                End Get
            End Property

            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    ' Left is described as scrolling to the previous page and Right as scrolling
                    ' to the next; any other ScrollButton value has no default action text.
                    Select Case Me.ScrollButtonType
                        Case System.Windows.Forms.ScrollButton.Left
                            Return SR.GetString("Accessible_DefaultAction_ScrollPrevious")
                        Case System.Windows.Forms.ScrollButton.Right
                            Return SR.GetString("Accessible_DefaultAction_ScrollNext")
                        Case Else
                            Return String.Empty
                    End Select
                End Get
            End Property

            Public Overrides ReadOnly Property Description() As String
                Get
                    Return Nothing
                End Get
            End Property

            Public Overrides Sub DoDefaultAction()
                ' This reads the element's monthViewMulti, so an element whose control was not
                ' found does nothing here.
                Dim monthViewMulti As UltraMonthViewMultiBase = Me.MonthScrollButtonUIElement.monthViewMulti

                If (monthViewMulti Is Nothing) Then
                    Return
                End If

                ' The scroll runs only while the element is enabled and clickable. Unlike OnClick,
                ' it does not check CanScroll afterwards or disable the button.
                If Me.MonthScrollButtonUIElement.Enabled AndAlso Me.MonthScrollButtonUIElement.CanClickButton Then

                    monthViewMulti.ScrollMonths(Me.ScrollButtonType)
                End If
            End Sub

            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
                Return Nothing
            End Function

            Public Overrides Function GetChildCount() As Integer
                Return 0
            End Function

            Public Overrides Function GetFocused() As System.Windows.Forms.AccessibleObject
                Return Nothing
            End Function

            Protected Overrides Function GetMarshallingControl() As System.Windows.Forms.Control
                ' Calls are marshalled through the control that hosts the element.
                Return Me.MonthScrollButtonUIElement.Control
            End Function

            Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject
                Return Nothing
            End Function

            Public Overrides ReadOnly Property Help() As String
                Get
                    Return Nothing
                End Get
            End Property

            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.AccessibleObject
                Return MyBase.HitTest(x, y)
            End Function

            Public Overrides Property Name() As String
                Get
                    Dim baseName As String = MyBase.Name

                    ' An explicitly set name always wins; otherwise any type other than Left is
                    ' named as next, so an Up button is named next even though DefaultAction
                    ' returns an empty string for it.
                    If baseName Is Nothing Then
                        If (Me.MonthScrollButtonUIElement.ScrollButtonType <> System.Windows.Forms.ScrollButton.Left) Then
                            Return SR.GetString("Accessible_Name_ScrollNext")
                        Else
                            Return SR.GetString("Accessible_Name_ScrollPrevious")
                        End If
                    End If

                    Return baseName
                End Get
                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                Dim accObject As System.Windows.Forms.AccessibleObject = Nothing
                Dim monthViewMulti As UltraMonthViewMultiBase = Me.MonthScrollButtonUIElement.monthViewMulti
                If monthViewMulti Is Nothing Then
                    Return Nothing
                End If

                ' Only Left counts as the previous button, and every other direction is handled as
                ' the next button.
                Dim isPreviousButton As Boolean = (ScrollButtonType = System.Windows.Forms.ScrollButton.Left)
                Dim isNextButton As Boolean = Not isPreviousButton

                Select Case navdir
                    ' Right from the previous button reaches the control's right button, and Left
                    ' from the next button reaches the left one. The opposite moves return
                    ' Nothing.
                    Case AccessibleNavigation.Right
                        If isPreviousButton Then
                            accObject = monthViewMulti.GetMonthScrollButtonAccessibleObject(System.Windows.Forms.ScrollButton.Right)
                        End If

                    Case AccessibleNavigation.Left
                        If isNextButton Then
                            accObject = monthViewMulti.GetMonthScrollButtonAccessibleObject(System.Windows.Forms.ScrollButton.Left)
                        End If

                    ' Next from the previous button enters the month grid at the first visible
                    ' month, row 0 and column 0.
                    Case AccessibleNavigation.Next
                        If isPreviousButton Then
                            Dim months As VisibleMonths = monthViewMulti.VisibleMonths
                            Dim targetMonth As VisibleMonth = months(0, 0)
                            accObject = targetMonth.AccessibilityObject
                        End If

                    Case AccessibleNavigation.Previous
                        If isNextButton Then
                            ' Previous from the next button goes to whatever object the control
                            ' supplies for that position.
                            accObject = monthViewMulti.GetScrollButtonPreviousAccessibleObject()
                        End If

                    ' Down enters the top row of months. The previous button lands on column 0,
                    ' and the next button lands on the last column; for example, a grid 3 months
                    ' wide gives months(0, 2).
                    Case AccessibleNavigation.Down
                        'Treat as I-Beam
                        Dim months As VisibleMonths = monthViewMulti.VisibleMonths
                        Dim targetMonth As VisibleMonth

                        If isPreviousButton Then
                            targetMonth = months(0, 0)
                        Else
                            Dim monthDimensionsResolved As Size = monthViewMulti.MonthDimensionsResolved
                            targetMonth = months(0, monthDimensionsResolved.Width - 1)
                        End If
                        accObject = targetMonth.AccessibilityObject

                    ' Up, like every unmatched case, leaves accObject as Nothing and does not fall
                    ' back to the base navigation.
                    Case AccessibleNavigation.Up

                End Select

                Return accObject
            End Function

            Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
                Get
                    ' Without a control or a created handle there is no parent. Otherwise the
                    ' parent is the hosting control's accessible object.
                    Dim ctrl As Control = Me.MonthScrollButtonUIElement.Control
                    If ctrl Is Nothing OrElse ctrl.IsHandleCreated = False Then
                        Return Nothing
                    End If

                    Return Me.MonthScrollButtonUIElement.Control.AccessibilityObject
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    ' Reported as a push button regardless of its type or enabled state.
                    Return AccessibleRole.PushButton
                End Get
            End Property

            Public Overrides Sub [Select](ByVal flags As System.Windows.Forms.AccessibleSelection)

            End Sub

            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    Dim result As AccessibleStates = AccessibleStates.None
                    ' Unavailable and Invisible are exclusive here: a disabled button reports only
                    ' Unavailable, even when the control hides its scroll buttons.
                    If (Not Me.MonthScrollButtonUIElement.Enabled) Then
                        result = result Or AccessibleStates.Unavailable
                    ElseIf Me.MonthScrollButtonUIElement.monthViewMulti IsNot Nothing AndAlso Not Me.MonthScrollButtonUIElement.monthViewMulti.ScrollButtonsVisible Then
                        result = result Or AccessibleStates.Invisible
                    End If

                    ' Offscreen is added independently whenever Bounds is empty, for example
                    ' before the control's handle exists.
                    Dim buttonBounds As Rectangle = Me.Bounds
                    If buttonBounds.IsEmpty Then
                        result = result Or AccessibleStates.Offscreen
                    End If

                    Return result

                End Get
            End Property

            Public Overrides Property Value() As String
                Get
                    ' The button has no value; reads always return an empty string, and
                    ' assignments are ignored.
                    Return String.Empty
                End Get
                Set(ByVal value As String)

                End Set
            End Property

            Friend ReadOnly Property MonthScrollButtonUIElement() As MonthScrollButtonUIElement
                Get
                    Return Me.scrollButtonElement
                End Get
            End Property

            Friend ReadOnly Property ScrollButtonType() As System.Windows.Forms.ScrollButton
                Get
                    ' Returns the direction captured in the constructor, not the element's current
                    ' type.
                    Return Me.buttonType
                End Get
            End Property

            Private scrollButtonElement As MonthScrollButtonUIElement

            Private buttonType As System.Windows.Forms.ScrollButton

        End Class

    End Class

End Namespace
