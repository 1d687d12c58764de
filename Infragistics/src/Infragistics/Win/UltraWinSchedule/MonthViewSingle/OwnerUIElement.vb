' Lays out a single owner's column and exposes it to accessibility tools. PositionChildElements
' stacks an optional owner header and, for UltraMonthViewSingle only, a day-of-week header at the
' top. It adds a week-number pre-area at the left only in the column at visible position 0, then
' fills the remaining rectangle with the day area: a MonthAreaUIElement for UltraMonthViewSingle
' or a WeekAreaUIElement for UltraWeekView. Children from the previous layout are reused through
' ExtractExistingElement and rebound to the current owner. The nested OwnerAccessibleObject
' reports the optional header drop-down button and the month area as children, and routes keyboard
' navigation to the header scroll buttons or the activities object at the edges.
Option Strict On


Imports Infragistics.Win.UltraWinSchedule.WeekView
Imports Infragistics.Win.UltraWinSchedule.MonthViewSingle
Imports Infragistics.Win

Imports System.Windows.Forms
Imports System.Collections
Imports System.Drawing

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle
    ''' <summary>
    ''' User interface element used in drawing the owner info for an owner.
    ''' </summary>
    Public Class OwnerUIElement
        Inherits UIElement

#Region "Constructor"

        ''' <summary>
        ''' The constructor delegates to Initialize, so a newly created element and a recycled one
        ''' rebound by its parent end up in the same state.
        ''' </summary>
        Public Sub New(parent As UIElement, owner As Owner, visiblePosition As Integer)
            MyBase.New(parent)
            Me.Initialize(owner, visiblePosition)
        End Sub


#End Region

#Region "Initialize"

        ''' <summary>
        ''' Called by the constructor and again whenever a parent reuses this element for a possibly
        ''' different owner or column. It overwrites the owner and the visible position that
        ''' AddOwnerHeaderUIElement and AddPreWeekAreaUIElement read during layout.
        ''' </summary>
        Public Sub Initialize(owner As Owner, visiblePosition As Integer)
            Me._owner = owner
            Me._visiblePosition = visiblePosition
            ' in validation, the parent's primary 
            ' context will be inserted in the list.
            Me.PrimaryContext = owner
        End Sub

#End Region 'Initialize

#Region "Owner"

        ''' <summary>
        ''' Holds Nothing until Initialize runs; the accessible object and the header both read it
        ''' directly.
        ''' </summary>
        Private _owner As Owner = Nothing

        Public ReadOnly Property Owner() As Owner
            Get
                Return Me._owner
            End Get
        End Property

#End Region 'Owner

#Region "UltraMonthViewSingleBase"

        ''' <summary>
        ''' Resolved lazily from Control. It stays Nothing, and the cast is retried on each access,
        ''' while the control is not an UltraMonthViewSingleBase.
        ''' </summary>
        Private _ultraMonthViewSingleBase As UltraMonthViewSingleBase = Nothing

        ''' <summary>
        ''' Returns a reference to the UltraMonthViewSingleBase component.
        ''' </summary>
        Public ReadOnly Property UltraMonthViewSingleBase() As UltraMonthViewSingleBase
            Get
                ' Since this element can be used for UltraWeekView too, we should use the 
                ' generic UltraMonthViewSingleBase type and then check for the type of the 
                ' control.
                If Me._ultraMonthViewSingleBase Is Nothing Then
                    Me._ultraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)
                End If

                Return Me._ultraMonthViewSingleBase
            End Get
        End Property

#End Region 'UltraMonthViewSingleBase

#Region "VisiblePosition"

        ''' <summary>
        ''' Holds -1 until Initialize runs. The value 0 marks the leftmost visible column, the only
        ''' one that receives the week-number area.
        ''' </summary>
        Private _visiblePosition As Integer = -1

        Public ReadOnly Property VisiblePosition() As Integer
            Get
                Return Me._visiblePosition
            End Get
        End Property

        ''' <summary>
        ''' With no border, RectInsideBorders covers the whole element, so the headers and day area
        ''' span the full column.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

#End Region 'VisiblePosition

#Region "PositionChildElements"

        ''' <summary>
        ''' Positions child elements.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()

            ' The steps run in a fixed order. Header heights must be known before the pre-area and
            ' day area can start below them, and the pre-area width must be known before the day
            ' area is shifted right.
            Dim oldElements As UIElementsCollection = Nothing
            Dim boundsRect As Rectangle
            Dim headerHeight As Integer = 0
            Dim preAreaWidth As Integer = 0

            ' Detaching the old children forces a full rebuild. The extract calls below pull
            ' reusable elements out of oldElements, and anything not extracted is dropped.
            oldElements = Me.childElementsCollection
            Me.childElementsCollection = Nothing
            boundsRect = Me.RectInsideBorders

            ' Returns 0 when the owner header is hidden, so everything below starts at the top of
            ' the column.
            headerHeight = Me.AddOwnerHeaderUIElement(oldElements, boundsRect)

            Dim areaRect As Rectangle = boundsRect
            ' Only the top edge is moved here. The day-of-week header takes its position and width
            ' from this rectangle but its height from the control.
            areaRect.Y += headerHeight

            Dim dayOfWeekHeaderHeight As Integer = Me.AddDayOfWeekHeaderAreaUIElement(oldElements, areaRect)

            ' The heights accumulate. For example, an owner header of 20 plus a day-of-week header
            ' of 18 gives 38, so the pre-area and day area start 38 pixels down and are 38 pixels
            ' shorter.
            headerHeight += dayOfWeekHeaderHeight

            Dim preAreaRect As Rectangle = boundsRect
            preAreaRect.Y += headerHeight
            preAreaRect.Height -= headerHeight

            ' Returns 0 unless this is a month view, the column is at visible position 0 and week
            ' numbers are shown.
            Dim preAreaWidthWeekNumbers As Integer = Me.AddPreWeekAreaUIElement(oldElements, preAreaRect)

            preAreaWidth += preAreaWidthWeekNumbers

            ' Holds whichever day-area element matches the control type chosen below.
            Dim ultraDayArea As UIElement = Nothing

            ' These should share variables though, since they can never be relevant at the same time.
            Dim monthAreaUIElement As MonthAreaUIElement
            Dim weekView As UltraWeekView
            Dim weekAreaUIElement As Infragistics.Win.UltraWinSchedule.WeekView.WeekAreaUIElement

            ' The runtime type of the control picks the day-area element, because this element
            ' serves both month and week views.
            If TypeOf Me.UltraMonthViewSingleBase Is UltraMonthViewSingle Then

                ' Reuses the previous month area when one exists, which keeps its cached state
                ' between layouts.
                monthAreaUIElement = TryCast(ExtractExistingElement(oldElements, GetType(MonthAreaUIElement), True), MonthAreaUIElement)
                If monthAreaUIElement Is Nothing Then
                    monthAreaUIElement = New MonthAreaUIElement(Me)
                End If

                ultraDayArea = monthAreaUIElement

            ElseIf TypeOf Me.UltraMonthViewSingleBase Is UltraWeekView Then

                weekView = TryCast(Me.UltraMonthViewSingleBase, UltraWeekView)

                weekAreaUIElement = TryCast(ExtractExistingElement(oldElements, GetType(Infragistics.Win.UltraWinSchedule.WeekView.WeekAreaUIElement), True), Infragistics.Win.UltraWinSchedule.WeekView.WeekAreaUIElement)

                If weekAreaUIElement Is Nothing Then
                    ' A new week area is created with the week the control currently shows.
                    weekAreaUIElement = New Infragistics.Win.UltraWinSchedule.WeekView.WeekAreaUIElement(Me, weekView.VisibleWeek)
                End If

                ultraDayArea = weekAreaUIElement
            End If

            ' Worked example: bounds (0,0,300,200), headerHeight 38 and preAreaWidth 25 give a day
            ' area of (25,38,275,162).
            Dim areaRect2 As Rectangle = boundsRect
            areaRect2.X += preAreaWidth
            areaRect2.Y += headerHeight
            areaRect2.Width -= preAreaWidth
            areaRect2.Height -= headerHeight

            ' The day area is added last, after the headers and pre-area, so it comes after them
            ' in ChildElements.
            ultraDayArea.Rect = areaRect2
            Me.ChildElements.Add(ultraDayArea)

        End Sub

#End Region

#Region "InitAppearance"

        ''' <summary>
        ''' The column uses the same owner-header appearance resolution as the header drop-down
        ''' button, keyed by this element's owner.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Me.UltraMonthViewSingleBase.ResolveOwnerHeaderAppearance(Me.Owner, appearance, requestedProps)
        End Sub

#End Region 'InitAppearance

#Region "AddOwnerHeaderUIElement"

        ''' <summary>
        ''' Function to add owner header, which contains the visible month info (text) for the
        ''' first visible week and the (expanded/collapsed) month buttons if the Owner style is 
        ''' set to ExpandButtons.
        ''' </summary>
        ''' <param name="oldElements">Old ui elements collection.
        ''' </param>
        ''' <param name="rect">Rectangle inside which the owner uielement is positioned.</param>
        ''' <returns>Height of the OwnerHeaderUIElement</returns>
        Private Function AddOwnerHeaderUIElement(oldElements As UIElementsCollection, rect As Rectangle) As Integer

            ' A hidden header contributes 0 height, which the caller adds straight into
            ' headerHeight.
            If Not (Me.UltraMonthViewSingleBase.ShowOwnerHeaderResolved) Then
                Return 0
            End If

            ' A reused header may have belonged to another owner or position in the previous
            ' layout, so it is rebound here as well.
            Dim ownerHeaderUIElement As OwnerHeaderUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(OwnerHeaderUIElement), True), OwnerHeaderUIElement)
            If ownerHeaderUIElement Is Nothing Then
                ownerHeaderUIElement = New OwnerHeaderUIElement(Me, Me._owner, Me._visiblePosition)
            Else
                ownerHeaderUIElement.Initialize(Me._owner, Me._visiblePosition)
            End If

            ' The height comes from the control, not from rect. The header spans the full column
            ' width at the top.
            Dim height As Integer = Me.UltraMonthViewSingleBase.OwnerHeaderHeight

            Dim ownerHeaderRect As Rectangle = rect
            ownerHeaderRect.Height = height

            ownerHeaderUIElement.Rect = ownerHeaderRect
            Me.ChildElements.Add(ownerHeaderUIElement)

            Return height

        End Function

#End Region

#Region "AddDayOfWeekHeaderAreaUIElement"

        Private Function AddDayOfWeekHeaderAreaUIElement(oldElements As UIElementsCollection, rect As Rectangle) As Integer
            ' Only UltraMonthViewSingle has day-of-week headers here; for a week view the caller
            ' gets 0 height.
            If Not (TypeOf Me.UltraMonthViewSingleBase Is UltraMonthViewSingle) Then
                Return 0
            End If

            Dim monthView As UltraMonthViewSingle = TryCast(Me.UltraMonthViewSingleBase, UltraMonthViewSingle)

            If Not (monthView.DayOfWeekHeadersVisible) Then
                Return 0
            End If

            ' Only the height of the generic header rectangle is used. Left, top and width come
            ' from the rectangle passed in, which starts just below the owner header.
            Dim DOWheaderRect As Rectangle = monthView.GetGenericDayOfWeekHeaderRect()

            DOWheaderRect = New Rectangle(rect.Left, rect.Top, rect.Width, DOWheaderRect.Height)

            Dim daysOfWeek As DayOfWeekHeaderAreaUIElement = GetDayOfWeekHeaderAreaUIElement(oldElements)
            daysOfWeek.Rect = DOWheaderRect
            Me.ChildElements.Add(daysOfWeek)

            Return DOWheaderRect.Height

        End Function

#End Region

#Region "AddPreWeekAreaUIElement"

        ''' <summary>
        ''' Function to add the pre-week area, which contains the week numbers, to the
        ''' first visible owner when week numbers are visible.
        ''' </summary>
        ''' <param name="oldElements">Old ui elements collection.
        ''' </param>
        ''' <param name="rect">Rectangle inside which the pre-week area is positioned.</param>
        ''' <returns>Width of the PreWeekAreaUIElement</returns>
        Private Function AddPreWeekAreaUIElement(oldElements As UIElementsCollection, rect As Rectangle) As Integer

            ' Week numbers appear once, at the left of the first visible column. Every other
            ' column returns 0, so its day area starts at its own left edge.
            If Not (TypeOf Me.UltraMonthViewSingleBase Is UltraMonthViewSingle) OrElse Not (Me.VisiblePosition = 0) Then
                Return 0
            End If

            Dim monthView As UltraMonthViewSingle = TryCast(Me.UltraMonthViewSingleBase, UltraMonthViewSingle)

            If Not (monthView.WeekNumbersVisible) Then
                Return 0
            End If

            ' The width comes from the control, while the height is the one the caller has already
            ' reduced by the header heights.
            Dim width As Integer = monthView.GetPreWeekAreaWidth()

            rect.Width = width

            Dim preWeekArea As PreWeekAreaUIElement = Me.GetPreWeekAreaUIElement(oldElements)
            preWeekArea.Rect = rect
            Me.ChildElements.Add(preWeekArea)

            Return width

        End Function

#End Region

#Region "Related GetXXXXXElements methods"

        ''' <summary>
        ''' Reuses a day-of-week header area from the previous layout, or creates one with this
        ''' element as parent.
        ''' </summary>
        Private Function GetDayOfWeekHeaderAreaUIElement(oldElements As UIElementsCollection) As DayOfWeekHeaderAreaUIElement
            Dim daysOfWeek As DayOfWeekHeaderAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(DayOfWeekHeaderAreaUIElement), True), DayOfWeekHeaderAreaUIElement)
            If daysOfWeek Is Nothing Then
                daysOfWeek = New DayOfWeekHeaderAreaUIElement(Me)
            End If
            Return daysOfWeek
        End Function

        ''' <summary>
        ''' Reuses a week-number area from the previous layout, or creates one with this element as
        ''' parent.
        ''' </summary>
        Private Function GetPreWeekAreaUIElement(oldElements As UIElementsCollection) As PreWeekAreaUIElement
            Dim weekNumberArea As PreWeekAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(PreWeekAreaUIElement), True), PreWeekAreaUIElement)
            If weekNumberArea Is Nothing Then
                weekNumberArea = New PreWeekAreaUIElement(Me)
            End If
            Return weekNumberArea
        End Function
#End Region

#Region "AccessibilityInstance"

        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The cached accessible object, filled only on the UltraMonthViewSingle path below.
        ''' </summary>
        Private accessibleObject As AccessibleObject = Nothing

        ''' <summary>
        ''' Returns OwnerAccessibleObject for this UIElement.
        ''' </summary>
        Public Overrides ReadOnly Property AccessibilityInstance() As AccessibleObject
            Get
                ' For UltraMonthViewSingle, creation is handed to the control and the result is
                ' cached. For any other control, a new OwnerAccessibleObject is built on each call
                ' and not stored.
                If Me.accessibleObject Is Nothing Then
                    Dim ultraMonthViewSingle As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)
                    If Not ultraMonthViewSingle Is Nothing Then
                        Me.accessibleObject = ultraMonthViewSingle.CreateAccessibilityInstance(Me)
                    Else
                        Return New OwnerAccessibleObject(Me).AccessibleObject
                    End If
                End If

                Return Me.accessibleObject
            End Get
        End Property

#End Region

#Region "OwnerAccessibleObject"

        ''' <summary>
        ''' Accessibility object for the OwnerUIElement
        ''' </summary>
        Public Class OwnerAccessibleObject
            Inherits UIElementAccessibleObject

            ''' <summary>
            ''' The element this accessible object describes; every query reads the control and
            ''' owner through it.
            ''' </summary>
            Private ownerUIElement As OwnerUIElement

            Public Sub New(ownerUIElement As OwnerUIElement)
                ' The column is reported as a Grouping and named after its owner's Name.
                MyBase.New(ownerUIElement, System.Windows.Forms.AccessibleRole.Grouping, ownerUIElement._owner.Name)

                If ownerUIElement Is Nothing Then
                    Throw New ArgumentNullException("ownerUIElement")
                End If

                Me.ownerUIElement = ownerUIElement
            End Sub

            ''' <summary>
            ''' Retrieves the accessibility object for the specified child.
            ''' </summary>
            ''' <param name="index">Child to retrieve the accessibility object for.</param>
            ''' <returns>An AccessibleObject that represents the</returns>
            Public Overrides Function GetChild(index As Integer) As AccessibleObject
                ' Example of the index mapping: with Separate display and a drop-down navigation
                ' style, index 0 is the drop-down button and 1 is the month area. Otherwise index
                ' 0 is the month area, and every other index returns Nothing.
                Dim monthViewSingle As UltraMonthViewSingle = TryCast(ownerUIElement.Control, UltraMonthViewSingle)
                If monthViewSingle Is Nothing Then
                    Return Nothing
                End If

                ' If the OwnerDisplayStyle is separate and the OwnerNavigationStyle includes
                ' DropDown then the first child is the OwnerHeaderDropDownButtonUIElement
                If monthViewSingle.OwnerDisplayStyle = OwnerDisplayStyle.[Separate] AndAlso
                   (monthViewSingle.OwnerNavigationStyle = OwnerNavigationStyle.DropDown OrElse
                   monthViewSingle.OwnerNavigationStyle = OwnerNavigationStyle.DropDownAndScrollbar) Then

                    If index = 0 Then
                        Return Me.GetOwnerHeaderDropDownButtonAccessibleObject()
                    End If

                    ' Shifts the index so that the month area is always reached through index 0
                    ' below.
                    index -= 1
                End If

                If index = 0 Then
                    Dim monthAreaUIElement As UIElement = ownerUIElement.GetDescendant(GetType(MonthAreaUIElement))
                    Dim monthAreaAccesibleObject As AccessibleObject = monthAreaUIElement.AccessibilityInstance

                    Return monthAreaAccesibleObject
                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' Retrieves the number of children belonging to an accessible object.
            ''' </summary>
            ''' <returns>The number of children belonging to an ineraccessible object.</returns>
            Public Overrides Function GetChildCount() As Integer
                Dim monthViewSingle As UltraMonthViewSingle = TryCast(ownerUIElement.Control, UltraMonthViewSingle)
                If monthViewSingle Is Nothing Then
                    Return 0
                End If

                ' If the OwnerDisplayStyle is seperate and the OwnerNavigationStyle includes
                ' DropDown then there is a OwnerHeaderDropDownButtonUIElement that will be apart
                ' of the count
                Dim numChildren As Integer = 0
                ' Must use the same condition as GetChild, so that the count and the index mapping
                ' agree.
                If monthViewSingle.OwnerDisplayStyle = OwnerDisplayStyle.[Separate] AndAlso
                    (monthViewSingle.OwnerNavigationStyle = OwnerNavigationStyle.DropDown OrElse
                   monthViewSingle.OwnerNavigationStyle = OwnerNavigationStyle.DropDownAndScrollbar) Then
                    numChildren = 1
                End If

                ' Add one for the MonthAreaUIElement
                Dim monthAreaUIElement As UIElement = ownerUIElement.GetDescendant(GetType(MonthAreaUIElement))
                ' The month area counts as one child only when the element already has one.
                Dim numDayElements As Integer = If((monthAreaUIElement Is Nothing), 0, 1)

                Return numChildren + numDayElements
            End Function

            ''' <summary>
            ''' Retrieves the object that currently has the keyboard focus.
            ''' </summary>
            Public Overrides Function GetFocused() As AccessibleObject
                Dim monthViewSingle As UltraMonthViewSingle = TryCast(ownerUIElement.Control, UltraMonthViewSingle)
                If monthViewSingle Is Nothing Then
                    Return Nothing
                End If

                Dim activeDay As Day = monthViewSingle.CalendarInfo.ActiveDay

                Dim monthAreaUIElement As MonthAreaUIElement = TryCast(ownerUIElement.GetDescendant(GetType(MonthAreaUIElement)), MonthAreaUIElement)

                If Not monthAreaUIElement Is Nothing AndAlso
                    Not monthAreaUIElement.AccessibilityInstance Is Nothing Then

                    ' Focus is taken from the month area's accessible object, which is responsible
                    ' for the individual days.
                    Return monthAreaUIElement.AccessibilityInstance.GetFocused()
                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' Retrieves the selected child of the object
            ''' </summary>
            Public Overrides Function GetSelected() As AccessibleObject
                Dim monthViewSingle As UltraMonthViewSingle = TryCast(ownerUIElement.Control, UltraMonthViewSingle)
                If monthViewSingle Is Nothing Then
                    Return Nothing
                End If

                Dim activeDay As Day = monthViewSingle.CalendarInfo.ActiveDay

                ' Searches the descendants for the day element whose context is the calendar's
                ' active day.
                Dim dayUIElement As DayUIElement = TryCast(ownerUIElement.GetDescendant(GetType(DayUIElement), activeDay), DayUIElement)

                If Not dayUIElement Is Nothing Then
                    Return dayUIElement.AccessibilityInstance.GetSelected()
                End If

                Return Nothing
            End Function

            Public Overrides Function Navigate(navdir As AccessibleNavigation) As AccessibleObject
                Select Case navdir
                    ' When this column is both the first and the last visible owner, the first
                    ' check wins and Up goes to the scroll button obtained with True. Middle
                    ' columns fall through to the base navigation.
                    Case AccessibleNavigation.Up
                        ' The first and the last visible owner navigate up to the
                        ' owner header scroll buttons
                        If Me.IsFirstVisibleOwner() Then
                            Return Me.GetOwnerHeaderScrollButtonAccessibleObject(True)
                        End If

                        If Me.IsLastVisibleOwner() Then
                            Return Me.GetOwnerHeaderScrollButtonAccessibleObject(False)
                        End If

                        Exit Select

                    ' The last visible owner leaves the owner row for the activities object. Other
                    ' columns turn Next into Right, so the base class moves to the neighbouring
                    ' element.
                    Case AccessibleNavigation.[Next]
                        ' If this owner ui element is the last visible owner ui element then navigate to
                        ' the activities accessibility object otherwise navigate to the right
                        If Me.IsLastVisibleOwner() Then
                            Return Me.GetActivitiesAccessibleObject()
                        End If

                        navdir = AccessibleNavigation.Right

                        Exit Select

                    ' The first visible owner goes to the scroll button obtained with False. Other
                    ' columns turn Previous into Left for the base class.
                    Case AccessibleNavigation.Previous
                        ' If this owner ui element is the first visible owner ui element then navigate to
                        ' the scroll button otherwise navigate to the left
                        If Me.IsFirstVisibleOwner() Then
                            Return Me.GetOwnerHeaderScrollButtonAccessibleObject(False)
                        End If

                        navdir = AccessibleNavigation.Left

                        Exit Select
                End Select

                Return MyBase.Navigate(navdir)

            End Function

            ''' <summary>
            ''' Gets the parent of an accessible object.
            ''' </summary>
            ''' <value>An AccessibleObject that represents the parent of an accessible object.</value>
            Public Overrides ReadOnly Property Parent() As AccessibleObject
                Get
                    ' The parent is the control's own accessibility object rather than the owner
                    ' area element.
                    If ownerUIElement.Control Is Nothing Then
                        Return Nothing
                    End If

                    Return ownerUIElement.Control.AccessibilityObject
                End Get
            End Property

            ''' <summary>
            ''' Modifies the selection or moves the keyboard focus of the accessible object.
            ''' 
            ''' If the TakeFocus flag is specified, the owner becomes the active owner.
            ''' </summary>
            ''' <param name="flags">One of the AccessibleSelection values.</param>
            Public Overrides Sub [Select](flags As AccessibleSelection)
                If ownerUIElement.Control Is Nothing Then
                    Return
                End If

                ' Only the TakeFocus flag has an effect; it makes this column's owner the
                ' control's active owner. All other selection flags are ignored.
                If (flags And AccessibleSelection.TakeFocus) = AccessibleSelection.TakeFocus Then
                    CType(ownerUIElement.Control, UltraMonthViewSingleBase).ActiveOwner = ownerUIElement._owner
                End If
            End Sub

            ''' <summary>
            ''' Returns the state of this accessible object.
            ''' </summary>
            ''' <value>One of the AccessibleStates values.</value>
            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    ' States build up as follows: a disabled control gives only Unavailable. An
                    ' enabled, visible control gives Focusable, plus Selected when this owner is
                    ' the active owner. An enabled, hidden control gives Invisible. Empty bounds
                    ' add Offscreen in every case.
                    Dim states As AccessibleStates = CType(0, AccessibleStates)

                    Dim ultraMonthViewSingleBase As UltraMonthViewSingleBase = TryCast(ownerUIElement.Control, UltraMonthViewSingleBase)

                    If ultraMonthViewSingleBase Is Nothing Then
                        Return states
                    End If

                    If Not ultraMonthViewSingleBase.Enabled Then
                        states = states Or AccessibleStates.Unavailable
                    ElseIf ultraMonthViewSingleBase.Visible Then
                        states = states Or AccessibleStates.Focusable

                        If ultraMonthViewSingleBase.ActiveOwner Is ownerUIElement._owner Then
                            states = states Or AccessibleStates.Selected
                        End If
                    Else
                        states = states Or AccessibleStates.Invisible
                    End If

                    If Me.Bounds.IsEmpty Then
                        states = states Or AccessibleStates.Offscreen
                    End If

                    Return states
                End Get
            End Property

#Region "Private Methods"

            ''' <summary>
            ''' Returns Nothing when no drop-down button descendant exists, for example when the
            ''' owner header is not shown.
            ''' </summary>
            Private Function GetOwnerHeaderDropDownButtonAccessibleObject() As AccessibleObject
                Dim ownerHeaderDropDownButtonUIElement As UIElement = ownerUIElement.GetDescendant(GetType(OwnerHeaderDropDownButtonUIElement))

                If ownerHeaderDropDownButtonUIElement Is Nothing Then
                    Return Nothing
                End If

                Return ownerHeaderDropDownButtonUIElement.AccessibilityInstance
            End Function

            ''' <summary>
            ''' Compares, by reference, the owner stored as PrimaryContext in Initialize with the
            ''' control's first visible owner. Returns False for any control other than
            ''' UltraMonthViewSingle and when the control has no UIElement.
            ''' </summary>
            Private Function IsFirstVisibleOwner() As Boolean
                Dim control As UltraMonthViewSingle = TryCast(ownerUIElement.Control, UltraMonthViewSingle)

                If Not control Is Nothing AndAlso Not control.UIElement Is Nothing Then
                    Dim owner As Owner = TryCast(ownerUIElement.PrimaryContext, Owner)
                    Dim firstvisibleOwner As Owner = control.GetFirstVisibleOwner()
                    Return owner Is firstvisibleOwner
                End If
                Return False
            End Function

            ''' <summary>
            ''' The same comparison against the control's last visible owner, with the same False
            ''' cases.
            ''' </summary>
            Private Function IsLastVisibleOwner() As Boolean
                Dim control As UltraMonthViewSingle = TryCast(ownerUIElement.Control, UltraMonthViewSingle)
                If Not control Is Nothing AndAlso Not control.UIElement Is Nothing Then
                    Dim owner As Owner = TryCast(ownerUIElement.PrimaryContext, Owner)
                    Dim lastVisibleOwner As Owner = control.GetLastVisibleOwner()
                    Return owner Is lastVisibleOwner
                End If

                Return False

            End Function

            ''' <summary>
            ''' The control resolves which header scroll button the previous flag selects; this
            ''' method returns Nothing when the control is not an UltraMonthViewSingle.
            ''' </summary>
            Private Function GetOwnerHeaderScrollButtonAccessibleObject(previous As Boolean) As AccessibleObject
                Dim monthViewSingle As UltraMonthViewSingle = TryCast(ownerUIElement.Control, UltraMonthViewSingle)
                If monthViewSingle Is Nothing Then
                    Return Nothing
                End If

                Return monthViewSingle.GetOwnerHeaderScrollButtonAccessibleObject(previous)
            End Function

            ''' <summary>
            ''' Returns the control's activities object, which is the Next target after the last
            ''' visible owner; Nothing when the control is not an UltraMonthViewSingle.
            ''' </summary>
            Private Function GetActivitiesAccessibleObject() As AccessibleObject
                Dim monthViewSingle As UltraMonthViewSingle = TryCast(ownerUIElement.Control, UltraMonthViewSingle)
                If monthViewSingle Is Nothing Then
                    Return Nothing
                End If

                Return monthViewSingle.ActivitiesAccessibleObject
            End Function

#End Region
        End Class


#End Region
    End Class


End Namespace
