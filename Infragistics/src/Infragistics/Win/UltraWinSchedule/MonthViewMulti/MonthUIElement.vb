Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

    ''' <summary>
    '''  This class represents a particular <see cref="VisibleMonth"/>. It is a descendant of the <see cref="MonthAreaUIElement"/>.
    '''  To find the a particular MonthUIElement, use the <see cref="UIElement.GetDescendant"/> method,
    '''  passing in an instance of the particular <see cref="Month"/> for which you want the element.
    ''' </summary>
    ''' <remarks>
    ''' <seealso cref="MonthAreaUIElement"/>
    ''' </remarks>
    Public Class MonthUIElement
        Inherits UIElement

        ''' <summary>
        ''' Initializes a new <see cref="MonthUIElement"/>
        ''' </summary>
        ''' <param name="parent">The parent UIElement.</param>
        ''' <param name="visibleMonth">The <see cref="VisibleMonth"/> that will result in this MonthUIElement be created.</param>
        Public Sub New(ByVal parent As UIElement, ByVal visibleMonth As VisibleMonth)
            MyBase.New(parent)

            ' A VisibleMonth is required because every cached value below is read from it.
            If Nothing Is visibleMonth Then
                Throw New ArgumentNullException()
            End If

            Me.currentVisibleMonth = visibleMonth
            Me.PrimaryContext = visibleMonth
            ' Same rule as the scroll button: the owning control must be an
            ' UltraMonthViewMultiBase, or DirectCast throws.
            Me.monthViewMulti = DirectCast(ControlElement.UltraControl, UltraMonthViewMultiBase)

            ' Cache properties.
            Me.displaysLeadingDays = Me.currentVisibleMonth.ShowsLeadingDays
            Me.displaysTrailingDays = Me.currentVisibleMonth.ShowsTrailingDays
            Me.metricsVersion = Me.monthViewMulti.MetricsVersion
            Me.currentMonth = Me.currentVisibleMonth.Month
            ' AndAlso binds tighter than OrElse, so this is Index = 0 OrElse (Row = 0 AndAlso Col
            ' = last column). In a 3 x 2 grid that is index 0 and months(0, 2), provided headers
            ' and scroll buttons are both shown.
            Me.cachedHasScrollButton = Me.monthViewMulti.MonthHeadersVisible AndAlso Me.monthViewMulti.ScrollButtonsVisible AndAlso _
                (Me.currentVisibleMonth.Index = 0 OrElse Me.VisibleMonth.Row = 0 AndAlso Me.currentVisibleMonth.Col = Me.monthViewMulti.MonthDimensionsResolved.Width - 1)
            Me.displaysPlaceHolders = Me.monthViewMulti.PlaceHoldersVisible
            Me.hasDayOfWeekHeader = Me.currentVisibleMonth.HasDayOfWeekHeader
        End Sub

        ''' <summary>
        ''' Reset the UIElement with the new visible month when it is moved to a different row/column.
        ''' </summary>
        ''' <param name="newContext"></param>
        Friend Sub Reset(ByVal newContext As VisibleMonth)
            If Nothing Is currentVisibleMonth Then
                Throw New ArgumentNullException()
            End If

            ' Reuses this element for another VisibleMonth. monthViewMulti, dayAreaElement and
            ' cachedAccessibleObject are kept; only the cached values below are refreshed.
            Me.currentVisibleMonth = newContext
            Me.PrimaryContext = newContext

            ' Cache properties
            Me.displaysLeadingDays = Me.currentVisibleMonth.ShowsLeadingDays
            Me.displaysTrailingDays = Me.currentVisibleMonth.ShowsTrailingDays
            Me.metricsVersion = Me.monthViewMulti.MetricsVersion
            Me.currentMonth = Me.currentVisibleMonth.Month
            Me.cachedHasScrollButton = Me.monthViewMulti.MonthHeadersVisible AndAlso _
                                 Me.monthViewMulti.ScrollButtonsVisible AndAlso _
                                 (Me.currentVisibleMonth.Index = 0 OrElse Me.VisibleMonth.Row = 0 AndAlso Me.currentVisibleMonth.Col = Me.monthViewMulti.MonthDimensionsResolved.Width - 1)
            Me.displaysPlaceHolders = Me.monthViewMulti.PlaceHoldersVisible
            Me.hasDayOfWeekHeader = Me.currentVisibleMonth.HasDayOfWeekHeader
        End Sub

        Friend ReadOnly Property Month() As Month
            Get
                Return Me.currentMonth
            End Get
        End Property

        ''' <summary>
        ''' indicates whether the UiElement needs to be recreated for the visible month
        ''' </summary>
        ''' <param name="newVisibleMonth">Visible Month</param>
        ''' <returns></returns>
        Friend Function HasStateChanged(ByVal newVisibleMonth As VisibleMonth) As Boolean
            ' The month itself and cachedHasScrollButton are not compared. A different month with
            ' the same flags and metrics version returns False.
            Return Me.displaysLeadingDays <> newVisibleMonth.ShowsLeadingDays _
                OrElse Me.displaysTrailingDays <> newVisibleMonth.ShowsTrailingDays _
                OrElse Me.metricsVersion <> Me.monthViewMulti.MetricsVersion _
                OrElse Me.displaysPlaceHolders <> Me.monthViewMulti.PlaceHoldersVisible _
                OrElse Me.hasDayOfWeekHeader <> newVisibleMonth.HasDayOfWeekHeader
        End Function

        ''' <summary>
        ''' True if this is the first month (index == 0).
        ''' </summary>
        Friend ReadOnly Property HasScrollButton() As Boolean
            Get
                ' This is true for index 0 and also for the top-right month. It is only refreshed
                ' by the constructor or Reset, not when header or scroll-button visibility changes
                ' later.
                Return Me.cachedHasScrollButton
            End Get
        End Property

        ''' <summary>
        ''' Gets the instance of <see cref="Infragistics.Win.UltraWinSchedule.MonthViewMulti.VisibleMonth"/> that is associated with the MonthUIElement.
        ''' </summary>
        Public ReadOnly Property VisibleMonth() As VisibleMonth
            Get
                Return Me.currentVisibleMonth
            End Get
        End Property

        ''' <summary>
        ''' Overridden to add a <see cref="MonthHeaderAreaUIElement"/> if required
        ''' and a <see cref="MonthDayAreaUIElement"/>.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            ' The old children are detached into oldElements so an existing header can be pulled
            ' out and reused. Anything not added again below is dropped.
            Dim oldElements As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing
            Dim rect As Rectangle = Me.RectInsideBorders

            Dim monthSizeInfo As UltraMonthViewMultiBase.MetricInfo = Me.monthViewMulti.MonthSizeInfo

            ' Add the month header area if necessary.
            '
            If Me.monthViewMulti.MonthHeadersVisible Then
                Dim headerArea As MonthHeaderAreaUIElement = _
                    DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(MonthHeaderAreaUIElement), True), MonthHeaderAreaUIElement)

                If Nothing Is headerArea Then
                    headerArea = New MonthHeaderAreaUIElement(Me)
                End If

                ' The header takes MonthHeaderSize.Height from the top, and the day area gets the
                ' rest. For example, a 180 x 160 rect with a 20-pixel header gives a header at y 0
                ' with height 20, and a day area at y 20 with height 140.
                headerArea.Rect = New Rectangle(rect.Left, rect.Top, rect.Width, monthSizeInfo.MonthHeaderSize.Height)

                rect.Y += monthSizeInfo.MonthHeaderSize.Height
                rect.Height -= monthSizeInfo.MonthHeaderSize.Height

                Me.ChildElements.Add(headerArea)
            End If

            ' Render leading and trailing days
            If Nothing Is Me.dayAreaElement Then
                Me.dayAreaElement = New MonthDayAreaUIElement(Me)
            End If

            Me.dayAreaElement.Rect = rect
            Me.ChildElements.Add(Me.dayAreaElement)
        End Sub

        ''' <summary>
        ''' Determines whether to continue searching for an element that
        ''' matches the given parameters
        ''' </summary>
        ''' <param name="type">Type of UIElement to find</param>
        ''' <param name="contexts">Array of contexts to compare</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' <p class="body">If one of the objects in the context array is a DateTime struct that 
        ''' falls on the given month, then the search is stopped. This optimization
        ''' is in place for the DayUIElement, since the DayUIElement never becomes the
        ''' primary context of a UIElement, so it is quicker to exit this UIElement
        ''' and get the DayUIElement when looking for the one with a given DateTime 
        ''' context.</p>
        ''' </remarks>
        Protected Overrides Function ContinueDescendantSearch(ByVal type As System.Type, ByVal contexts As Object()) As Boolean
            ' With no contexts or no month there is nothing to compare, so the search continues.
            If contexts Is Nothing OrElse Me.currentMonth Is Nothing Then
                Return True
            End If

            Dim cachedVisibleMonth As VisibleMonth = Me.VisibleMonth

            ' The first context of a recognized type decides the result, and later contexts are
            ' never examined. Contexts of other types are skipped.
            For i As Integer = 0 To contexts.Length - 1
                If TypeOf contexts(i) Is System.DateTime Then
                    If cachedVisibleMonth IsNot Nothing Then
                        Return cachedVisibleMonth.Contains(DirectCast(contexts(i), DateTime))
                    Else
                        ' Without a VisibleMonth, only the year and month numbers are compared, so
                        ' days of neighbouring months never match.
                        If Me.currentMonth.Year.YearNumber = DirectCast(contexts(i), DateTime).Year Then
                            Return Me.currentMonth.MonthNumber = DirectCast(contexts(i), DateTime).Month
                        Else
                            Return False
                        End If
                    End If
                ElseIf TypeOf contexts(i) Is Day Then
                    If cachedVisibleMonth IsNot Nothing Then
                        Return cachedVisibleMonth.Contains(DirectCast(contexts(i), Day).Date)
                    Else
                        If Me.currentMonth.Year.YearNumber = DirectCast(contexts(i), Day).Date.Year Then
                            Return Me.currentMonth.MonthNumber = DirectCast(contexts(i), Day).Date.Month
                        Else
                            Return False
                        End If
                    End If
                ElseIf TypeOf contexts(i) Is Month Then
                    ' Month and VisibleMonth contexts match by reference, not by value.
                    Return Me.currentMonth Is DirectCast(contexts(i), Month)
                ElseIf TypeOf contexts(i) Is VisibleMonth Then
                    Return cachedVisibleMonth Is DirectCast(contexts(i), VisibleMonth)
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Returns a context of the specified type
        ''' </summary>
        ''' <param name="type">An object that indicates what kind of context to check for. Using typeof( MonthInCalendar) for the MonthInCalendarUIElement, et al.</param>
        ''' <param name="checkParentElements">If the object being checked returns null for a type, setting this flag to true will query the parent UIElement for its context of that type. This parameter can be ignored by derived classes that always return a context, or never use parent UIElements to derive context from.</param>
        ''' <returns>An instance of the object if successful, null otherwise.</returns>
        ''' <remarks>
        ''' <p><seealso cref="VisibleMonth"/></p>
        ''' <p><seealso cref="Month"/></p>
        ''' </remarks>
        Public Overrides Function GetContext(ByVal type As System.Type, ByVal checkParentElements As Boolean) As Object
            If type Is GetType(Month) Then
                Return Me.currentMonth
            ElseIf type Is GetType(VisibleMonth) Then
                Return Me.currentVisibleMonth
            End If

            ' Types other than Month and VisibleMonth are asked of the parent only when
            ' checkParentElements is True. Otherwise Nothing is returned.
            If checkParentElements Then
                If Nothing IsNot Me.Parent Then
                    Return Me.Parent.GetContext(type)
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Since the <see cref="MonthAreaUIElement"/> draws the background for
        ''' the entire section which includes the month headers, we need to override
        ''' this from the base class and not draw since all the drawing will take 
        ''' place in the <see cref="MonthAreaUIElement"/>.
        ''' </summary>
        ''' <param name="drawParams"><see cref="UIElementDrawParams"/> object that provides access to the color, font etc..</param>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            ' Don't do anything
            Return
        End Sub

#Region "Private Members"

        Private monthViewMulti As UltraMonthViewMultiBase = Nothing
        Private currentVisibleMonth As VisibleMonth = Nothing
        Private currentMonth As Month = Nothing
        Private dayAreaElement As MonthDayAreaUIElement = Nothing

        ' Cached properties
        '
        Private displaysLeadingDays As Boolean = False
        Private displaysTrailingDays As Boolean = False
        Private metricsVersion As Integer = 0
        Private cachedHasScrollButton As Boolean = False
        Private hasDayOfWeekHeader As Boolean = True
        Private displaysPlaceHolders As Boolean = False
        ' The accessible object is built from the UIElement itself.
        Private cachedAccessibleObject As System.Windows.Forms.AccessibleObject = Nothing

#End Region 'Private Members

#Region "Accessibility"
        ''' <summary>
        ''' Accessible object that the MonthUIElement creates itself when no month view control is available to create one.
        ''' </summary>
        Public Class MonthAccessibleObject
            Inherits AccessibleObjectWrapper

            Public Sub New(ByVal monthUIElement As MonthUIElement)
                If monthUIElement Is Nothing Then
                    Throw New ArgumentNullException("monthElement")
                End If

                Me.ownerElement = monthUIElement
            End Sub

            Public Overrides ReadOnly Property Bounds() As System.Drawing.Rectangle
                Get
                    Dim element As UIElement = Me.MonthUIElement

                    If element Is Nothing Then
                        Return Rectangle.Empty
                    End If

                    Dim ctrl As System.Windows.Forms.Control = element.Control

                    If ctrl Is Nothing OrElse Not ctrl.IsHandleCreated Then
                        Return Rectangle.Empty
                    End If

                    Return ctrl.RectangleToScreen(element.ClipRect)
                End Get
            End Property

            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    Return String.Empty
                End Get
            End Property

            Public Overrides ReadOnly Property Description() As String
                Get
                    Return Nothing
                End Get
            End Property

            Public Overrides Sub DoDefaultAction()
                'Default action select the month

                Dim flags As AccessibleSelection = AccessibleSelection.TakeSelection
                Me.[Select](flags)
            End Sub

            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
                If index < 0 OrElse index > Me.GetChildCount() Then
                    Return Nothing
                End If

                Dim child As System.Windows.Forms.AccessibleObject = Nothing

                Dim owningMonth As VisibleMonth = Me.MonthUIElement.VisibleMonth
                Dim weeks As Week() = owningMonth.Weeks

                ' return the child within the range
                If index < 0 OrElse index >= weeks.Length Then
                    Return Nothing
                End If

                ' 1) Get the week
                Dim matchingWeek As Week = weeks(index)
                ' 2) Get the UIElement that represents this week
                If Nothing Is matchingWeek Then
                    Return Nothing
                End If

                Dim weekElement As WeekUIElement = Nothing
                ' The week element is found by searching descendants with the Week as context. If
                ' no element exists for that week, Nothing is returned.
                weekElement = TryCast(Me.MonthUIElement.GetDescendant(GetType(WeekUIElement), matchingWeek), WeekUIElement)

                ' 3) If we find it, Get the corresponding AccessibleObject, and return that
                If weekElement IsNot Nothing Then
                    child = weekElement.AccessibilityInstance
                End If

                Return child
            End Function

            Public Overrides Function GetChildCount() As Integer
                ' The child count is the number of weeks in the visible month, not the number of
                ' UI elements.
                Dim count As Integer = Me.MonthUIElement.VisibleMonth.Weeks.Length

                'Return child count
                Return count
            End Function

            Public Overrides Function GetFocused() As System.Windows.Forms.AccessibleObject
                Dim focusedObject As System.Windows.Forms.AccessibleObject = Nothing

                Dim calendarInfo As UltraCalendarInfo = Me.MonthUIElement.monthViewMulti.CalendarInfo

                If calendarInfo Is Nothing Then
                    Return Nothing
                End If

                If calendarInfo.ActiveDay Is Nothing Then
                    Return Nothing
                End If

                'The active day can be found through an activeDay object in CalendarInfo
                Dim activeDay As Day = calendarInfo.ActiveDay

                ' The active day counts as focused only if its element lies within this month and
                ' is fully visible. A partly clipped day yields Nothing.
                Dim dayElement As DayUIElement = TryCast(Me.MonthUIElement.GetDescendant(GetType(DayUIElement), activeDay), DayUIElement)

                If Nothing IsNot dayElement AndAlso dayElement.IsFullyVisible Then
                    focusedObject = dayElement.AccessibilityInstance
                End If

                Return focusedObject
            End Function

            Protected Overrides Function GetMarshallingControl() As System.Windows.Forms.Control
                Return Me.MonthUIElement.Control
            End Function

            Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject
                Dim selectedObject As System.Windows.Forms.AccessibleObject = Nothing

                ' A selected month reports itself. Otherwise the focused day, if any, is returned.
                If (Me.State And AccessibleStates.Selected) = AccessibleStates.Selected Then
                    selectedObject = Me.AccessibleObject
                Else
                    selectedObject = Me.GetFocused()
                End If

                Return selectedObject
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

                    If baseName Is Nothing Then
                        'Return month name plus year
                        Return System.Globalization.DateTimeFormatInfo.CurrentInfo.MonthNames(Me.MonthUIElement.Month.MonthNumber - 1).ToString() & " " & _
                            Me.MonthUIElement.VisibleMonth.Month.Year.YearNumber
                    End If

                    Return baseName
                End Get
                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

            Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                Dim accObject As System.Windows.Forms.AccessibleObject = Nothing

                Dim monthViewMulti As UltraMonthViewMultiBase = Me.MonthUIElement.monthViewMulti

                If monthViewMulti Is Nothing Then
                    Return Nothing
                End If


                Dim months As VisibleMonths = monthViewMulti.VisibleMonths
                Dim thisMonth As VisibleMonth = Me.MonthUIElement.VisibleMonth

                Dim monthDimensionsResolved As Size = monthViewMulti.MonthDimensionsResolved
                Dim nDisplayedMonthCols As Integer = monthDimensionsResolved.Width
                Dim nDisplayedMonthRows As Integer = monthDimensionsResolved.Height

                Dim row As Integer = thisMonth.Row
                Dim col As Integer = thisMonth.Col
                Dim hIndex As Integer = thisMonth.Index

                Dim isMonthScrollButtonVisible As Boolean = monthViewMulti.ScrollButtonsVisible
                ' isLastMonth is the top-right month, not the last month in the grid. In a 3 x 2
                ' grid it is months(0, 2), not months(1, 2).
                Dim isFirstMonth As Boolean = (row = 0) AndAlso (col = 0)
                Dim isLastMonth As Boolean = (row = 0) AndAlso (col = nDisplayedMonthCols - 1)

                Select Case navdir
                    Case AccessibleNavigation.Right

                        'Right Arrow key will move to the next month in the row
                        If col < nDisplayedMonthCols - 1 Then
                            accObject = months(row, col + 1).AccessibilityObject
                        End If

                    Case AccessibleNavigation.Left

                        'Left arrow key will move to the previous month in the row
                        If col > 0 Then
                            accObject = months(row, col - 1).AccessibilityObject
                        End If

                    Case AccessibleNavigation.Next

                        'Tab key will move to the month after the active month.
                        'After the last month the focus moves on from the months.
                        If hIndex = months.Count - 1 Then
                            accObject = monthViewMulti.GetMonthNextAccessibleObject()
                        ElseIf hIndex + 1 < months.Count Then
                            hIndex = hIndex + 1
                            accObject = months(hIndex).AccessibilityObject
                        End If

                    Case AccessibleNavigation.Previous

                        'Shift + Tab key will move to the month before the active month.
                        'Will take the user to the scroll button, if the active month is the first one
                        'and the scroll button is visible.
                        If isFirstMonth AndAlso isMonthScrollButtonVisible = True Then
                            accObject = monthViewMulti.LeftMonthScrollButtonAccessibleObject
                        ElseIf hIndex - 1 >= 0 Then
                            hIndex = hIndex - 1
                            accObject = months(hIndex).AccessibilityObject
                        End If

                    Case AccessibleNavigation.Up

                        'UP arrow key will move to the month in the row above, or to the
                        'scroll button above the first or last month of the top row.
                        If row > 0 Then
                            accObject = months(row - 1, col).AccessibilityObject
                        ElseIf isFirstMonth AndAlso isMonthScrollButtonVisible = True Then
                            accObject = monthViewMulti.LeftMonthScrollButtonAccessibleObject
                        ElseIf isLastMonth Then
                            If isMonthScrollButtonVisible = True Then
                                accObject = monthViewMulti.RightMonthScrollButtonAccessibleObject
                            End If
                        End If

                    Case AccessibleNavigation.Down
                        'DOWN arrow key will move to the corresponding month in the
                        'next row. From the last row the focus moves on from the months.
                        If row < nDisplayedMonthRows - 1 Then
                            accObject = months(row + 1, col).AccessibilityObject
                        ElseIf row = nDisplayedMonthRows - 1 Then
                            accObject = monthViewMulti.GetMonthDownAccessibleObject()
                        End If

                End Select

                ' Any direction left without a target falls back to the base Navigate.
                If Nothing Is accObject Then
                    accObject = MyBase.Navigate(navdir)
                End If

                Return accObject
            End Function

            Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
                Get
                    Dim ctrl As System.Windows.Forms.Control = Me.MonthUIElement.Control

                    If ctrl Is Nothing OrElse Not ctrl.IsHandleCreated Then
                        Return Nothing
                    End If

                    Return Me.MonthUIElement.Control.AccessibilityObject
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    Return AccessibleRole.Table
                End Get
            End Property

            Public Overrides Sub [Select](ByVal flags As AccessibleSelection)
                ' Don't change the selection if the element is disabled or not selectable.
                If Me.MonthUIElement.Enabled = False Then
                    Return
                End If

                Dim monthViewMulti As UltraMonthViewMultiBase = Me.MonthUIElement.monthViewMulti
                Dim selectableItem As Infragistics.Shared.ISelectableItem = Me.MonthUIElement.Month
                If Not selectableItem.IsSelectable Then
                    Return
                End If

                ' The flags are handled in order: remove, then take, then extend or add. Combined
                ' flags therefore make several SelectItem calls in sequence.
                Dim deselect As Boolean = (CInt(AccessibleSelection.RemoveSelection) = (CInt(AccessibleSelection.RemoveSelection) And CInt(flags)))
                If deselect Then
                    monthViewMulti.SelectItem(selectableItem, False, True)
                End If

                Dim takeSelection As Boolean = (CInt(AccessibleSelection.TakeSelection) = (CInt(AccessibleSelection.TakeSelection) And CInt(flags)))
                If takeSelection Then
                    monthViewMulti.SelectItem(selectableItem, False, False)
                End If

                Dim extend As Boolean = (CInt(AccessibleSelection.ExtendSelection) = (CInt(AccessibleSelection.ExtendSelection) And CInt(flags)))
                Dim add As Boolean = (CInt(AccessibleSelection.AddSelection) = (CInt(AccessibleSelection.AddSelection) And CInt(flags)))
                ' When extend and add are both set, one call passes both as True.
                If extend OrElse add Then
                    monthViewMulti.SelectItem(selectableItem, extend, add)
                End If
            End Sub

            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Dim result As AccessibleStates = AccessibleStates.None

                    If Me.MonthUIElement.Enabled = False Then
                        result = result Or AccessibleStates.Unavailable
                    End If

                    'If this month is selected return selected state
                    Dim selectableItem As Infragistics.Shared.ISelectableItem = Me.MonthUIElement.Month
                    Dim selectable As Boolean = selectableItem.IsSelectable
                    Dim selected As Boolean = selectableItem.IsSelected

                    If selectable Then
                        result = result Or AccessibleStates.Selectable
                    End If

                    If selected Then
                        result = result Or AccessibleStates.Selected
                    End If

                    ' Empty bounds, including when the handle is not created, are reported as
                    ' Offscreen.
                    If Me.Bounds.IsEmpty Then
                        result = result Or AccessibleStates.Offscreen
                    End If

                    Return result
                End Get
            End Property

            Public Overrides Property Value() As String
                Get
                    Return String.Empty
                End Get

                Set(ByVal value As String)
                End Set
            End Property

            Friend ReadOnly Property MonthUIElement() As MonthUIElement
                Get
                    Return Me.ownerElement
                End Get
            End Property

            Private ownerElement As MonthUIElement = Nothing
        End Class

        ''' <summary>
        ''' Indicates is the MonthUIElement is available for acessibility
        ''' </summary>
        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                'The MonthUIElements are always accessible ... 
                Return True
            End Get
        End Property


        ''' <summary>
        ''' Returns the MonthAccessibleObject for this MonthUIElement.
        ''' </summary>
        Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Get
                ' Created once and kept across Reset. The object wraps this element rather than a
                ' particular month, so Name and State read whichever month the element holds at
                ' the time.
                If Nothing Is Me.cachedAccessibleObject Then
                    If Me.monthViewMulti IsNot Nothing Then
                        Me.cachedAccessibleObject = Me.monthViewMulti.CreateAccessibilityInstance(Me)
                    Else
                        Me.cachedAccessibleObject = (New MonthAccessibleObject(Me)).AccessibleObject
                    End If
                End If

                Return Me.cachedAccessibleObject
            End Get
        End Property
#End Region 'Accessibility
    End Class

End Namespace
