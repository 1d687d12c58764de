Imports Infragistics.Win
Imports System.Drawing

Imports System.Windows.Forms



Namespace Infragistics.Win.UltraWinSchedule.DayView

    ''' <summary>
    ''' Represents the ui element for area containing the days in the scheduleview.
    ''' </summary>
    Public Class DayAreaUIElement
        Inherits UIElement

        ''' <summary>
        ''' Create a new day area ui element
        ''' </summary>
        ''' <param name="parent">The parent ui element</param>
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' Children are clipped to this area, so a day whose accumulated column width runs past the
        ''' right edge is cut off at the area's bounds.
        ''' </summary>
        Protected Overrides ReadOnly Property ClipChildren() As System.Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' BR29361
            'We don't want to draw a background color on the day areas.
            'We do this because it will cover the back color set on owner
            'elements positioned behind the days in owner view.  The border
            'color is enough to separate the days if no background color
            'is set, so no need to draw a background here.
        End Sub

        Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' BR29361
            'Same reasoning as the DrawBackColor method
        End Sub

        Protected Overrides Sub DrawBorders(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' BR29361
            'We don't need to draw the appearance for the
            'area elements.
        End Sub

        ''' <summary>
        ''' The area's appearance comes only from the view's own Appearance. BackColor falls back to
        ''' SystemColors.Control instead of the control's back color.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Dim view As UltraDayView = Me.DayView
            If view.HasAppearance Then
                view.Appearance.MergeData(appearance, requestedProps)
            End If

            ' Special handling for BackColor
            ' If not set on the Call, the default action is to return the color set
            ' on the UIElement's control, but we want to default to the
            ' Control color.
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = SystemColors.Control
                ' Clearing the flag marks BackColor as resolved, so later resolution steps keep
                ' the Control default.
                requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
            End If

        End Sub

        ''' <summary>
        ''' Maps the pan distance to whole rows and keeps its sign. A magnitude above 15 scrolls 4
        ''' rows, above 10 scrolls 3, above 5 scrolls 2, and anything else scrolls 1. For example, a
        ''' delta of -12 scrolls by -3 and a delta of 6 scrolls by 2. A delta of 0 counts as
        ''' positive and scrolls by 1.
        ''' </summary>
        Protected Overrides Sub OnMousePanVertical(ByVal delta As Integer)
            Dim bNeg As Boolean = delta < 0
            Dim view As UltraDayView = Me.DayView

            If Math.Abs(delta) > 15 Then
                If bNeg Then
                    view.ScrollBy(-4)
                Else
                    view.ScrollBy(4)
                End If
            ElseIf Math.Abs(delta) > 10 Then
                If bNeg Then
                    view.ScrollBy(-3)
                Else
                    view.ScrollBy(3)
                End If
            ElseIf Math.Abs(delta) > 5 Then
                If bNeg Then
                    view.ScrollBy(-2)
                Else
                    view.ScrollBy(2)
                End If
            Else
                If bNeg Then
                    view.ScrollBy(-1)
                Else
                    view.ScrollBy(1)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Vertical panning is offered only while the time slot scroll bar is needed. Without that
        ''' scroll bar the area does not pan.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportsVerticalMousePanning() As Boolean
            Get
                ' Infragistics bug #BR00185
                Return Me.DayView.NeedTimeSlotScrollBar
            End Get
        End Property

        ''' <summary>
        ''' Lays out one DayUIElement per in-view column, from left to right. Inside a group, layout
        ''' starts at the group's first column and stops at the first column outside the group. With
        ''' no group ancestor, every in-view column is laid out.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim view As UltraDayView = Me.DayView
            Dim parentRect As Rectangle = Me.RectInsideBorders
            Dim currentRect As Rectangle

            Dim childCollection As UIElementsCollection = Me.ChildElements

            ' The previous children stay in childCollection so their DayUIElements can be reused
            ' below. Only elements added again appear in the new ChildElements.
            Me.childElementsCollection = Nothing

            ' Running offset from the left inside-border edge. Each column's width is added after
            ' that column is placed.
            Dim x As Integer = 0

            Dim icoll As InViewColumnsCollection = view.InViewColumns
            Dim ainviewColumnParent As InViewColumn = Nothing
            Dim column As InViewColumn = Nothing
            Dim count As Integer = icoll.Count
            Dim firstTrackColumnIndex As Integer = 0

            ' BR02960 Support nav for groupby by owner
            Dim firstGroup_Date As New DateTime
            Dim firstGroup_Owner As Owner = Nothing

            Dim groupElement As GroupUIElement = TryCast(Me.GetAncestor(GetType(GroupUIElement)), GroupUIElement)

            ' BR02960 Support nav for groupby by owner
            ' If we are grouping by owner, use the group owner to find the index of
            ' the first day in the group
            If groupElement IsNot Nothing Then
                firstGroup_Date = groupElement.FirstColumnDate
                firstGroup_Owner = groupElement.FirstColumnOwner
                ainviewColumnParent = groupElement.FirstColumn

                ' A group without a first column cannot be laid out, so layout stops before any
                ' day element is added.
                If ainviewColumnParent Is Nothing Then
                    Debug.Assert(False)
                    Return
                End If

                firstTrackColumnIndex = ainviewColumnParent.Index
            End If

            For i As Integer = firstTrackColumnIndex To count - 1
                column = icoll(i)

                ' Columns of one group are taken as contiguous, so the first column from another
                ' group ends the layout.
                If (ainviewColumnParent IsNot Nothing) AndAlso (column IsNot ainviewColumnParent) AndAlso Not column.IsInSameGroup(firstGroup_Date, firstGroup_Owner) Then
                    Return
                End If

                ' Takes a leftover DayUIElement from the old children when one remains, instead of
                ' creating a new element on every layout pass.
                Dim dayElement As DayUIElement = DirectCast(UIElement.ExtractExistingElement(childCollection, GetType(DayUIElement), True), DayUIElement)

                If dayElement Is Nothing Then
                    ' IsFirstVisibleDay refers to the first in-view column overall (index 0), not
                    ' to the first column of this group.
                    dayElement = New DayUIElement(Me, i = 0, column.Date, column.Owner)
                Else
                    ' Set the IsFirstVisibleDay property
                    dayElement.IsFirstVisibleDay = (i = 0)
                    ' A reused element may have shown another column before, so it must be given
                    ' this column's date and owner.
                    dayElement.Initialize(column.Date, column.Owner)
                End If

                currentRect = parentRect
                ' Example: with column widths 100 and 120, the second day starts at parentRect.X +
                ' 100 and is 120 wide.
                currentRect.X += x
                currentRect.Width = view.GetColumnWidth(i)
                x += currentRect.Width

                dayElement.Rect = currentRect
                Me.ChildElements.Add(dayElement)

                ' now verify child elements owned by this day
                dayElement.VerifyChildElements()
            Next
        End Sub

        Friend ReadOnly Property DayView() As UltraDayView
            Get
                Return DirectCast(Me.Control, UltraDayView)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Represents the ui element for area containing the days in the scheduleview.
    ''' </summary>
    Public Class DayHeaderAreaUIElement
        Inherits UIElement

#Region "Constructor"
        ''' <summary>
        ''' Create a new day area ui element
        ''' </summary>
        ''' <param name="parent">The parent ui element</param>
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
#End Region 'Constructor

#Region "Base Class Overrides"

        ''' <summary>
        ''' Lays out the header row. Inside a group, one group header spans the full width at the
        ''' top. It is a day header when grouping owners within a date and an owner header
        ''' otherwise. The per-column headers of the other kind go below it.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim view As UltraDayView = Me.DayView
            Dim elementRect As Rectangle = Me.Rect
            Dim parentRect As Rectangle = Me.RectInsideBorders
            Dim currentRect As Rectangle

            Dim childCollection As UIElementsCollection = Me.ChildElements

            ' Same reuse pattern as the day area: the old children are kept in childCollection so
            ' they can be extracted and reused.
            Me.childElementsCollection = Nothing

            Dim x As Integer = 0

            Dim icoll As InViewColumnsCollection = view.InViewColumns
            Dim ainviewColumnParent As InViewColumn = Nothing
            Dim column As InViewColumn = Nothing
            Dim count As Integer = icoll.Count

            ' BR02960 Support nav for groupby by owner
            Dim firstGroup_Date As New System.DateTime
            Dim firstGroup_Owner As Owner = Nothing

            Dim groupElement As GroupUIElement = TryCast(Me.GetAncestor(GetType(GroupUIElement)), GroupUIElement)

            Dim firstTrackColumnIndex As Integer = 0
            Dim headerElementRect As Rectangle = parentRect

            ' BR02960 Support nav for groupby by owner
            'If we are grouping by date, hardcode this parent element
            ' to have the owner as context (the first column in the group)
            ' and set up that owner's header.  Then set x to the rest of the
            ' header's width so that they get placed next

            If groupElement IsNot Nothing Then

                ' BR02960 Support nav for groupby by owner
                firstGroup_Date = groupElement.FirstColumnDate
                firstGroup_Owner = groupElement.FirstColumnOwner

                ' Group repair
                ainviewColumnParent = groupElement.FirstColumn

                If ainviewColumnParent Is Nothing Then
                    Debug.Assert(False)
                    Return
                End If

                firstTrackColumnIndex = ainviewColumnParent.Index

                currentRect = parentRect

                Dim first As Boolean = (firstTrackColumnIndex = 0)
                ' True when the last in-view column belongs to this group, meaning the group
                ' reaches the right edge of the view.
                Dim last As Boolean = icoll(count - 1).IsInSameGroup(firstGroup_Date, firstGroup_Owner)

                ' BR02960 Support nav for groupby by owner
                If view.GroupingStyle = DayViewGroupingStyle.OwnerWithinDate Then
                    currentRect.Height = view.DayHeaderHeight

                    ' BR02960 Support nav for groupby by owner
                    Me.AddDayHeaderElement(childCollection, ainviewColumnParent.Date, currentRect, True, first, last, ainviewColumnParent.Owner)
                Else
                    currentRect.Height = view.OwnerHeaderHeight

                    ' BR02960 Support nav for groupby by owner
                    Me.AddOwnerHeaderElement(childCollection, ainviewColumnParent.Owner, currentRect, True, first, last, ainviewColumnParent.Date)
                End If

                ' Column headers start below the group header. For example, with a group header 20
                ' high they begin 20 pixels lower and have 20 less height.
                headerElementRect.Y += currentRect.Height
                headerElementRect.Height -= currentRect.Height
            End If

            Dim headerHeight As Integer

            ' Column headers show the kind the group header does not: owner headers for
            ' OwnerWithinDate, day headers otherwise.
            If view.GroupingStyle = DayViewGroupingStyle.OwnerWithinDate Then
                headerHeight = view.OwnerHeaderHeight
            Else
                headerHeight = view.DayHeaderHeight
            End If

            For i As Integer = firstTrackColumnIndex To count - 1
                column = icoll(i)

                If (ainviewColumnParent IsNot Nothing) AndAlso (column IsNot ainviewColumnParent) AndAlso Not column.IsInSameGroup(firstGroup_Date, firstGroup_Owner) Then
                    Return
                End If

                currentRect = headerElementRect

                ' X is measured from the outer Rect's left edge. The Intersect below clips the
                ' result to the inside-border rectangle.
                currentRect.X = elementRect.Left + x
                currentRect.Width = view.GetColumnWidth(i)
                x += currentRect.Width

                ' BR05554, BR05239 Keep the header inside the parent element
                currentRect.Height = headerHeight
                ' A header taller than the space left under the group header is cut to the
                ' remaining height. With no overlap at all it becomes an empty rectangle.
                currentRect.Intersect(parentRect)

                ' The first and last flags use the overall in-view index. Only the leftmost and
                ' rightmost columns of the whole view get them, not the edge columns of each
                ' group.
                If view.GroupingStyle = DayViewGroupingStyle.OwnerWithinDate Then
                    ' BR02960 Support nav for groupby by owner
                    Me.AddOwnerHeaderElement(childCollection, column.Owner, currentRect, False, i = 0, i = count - 1, column.Date)
                Else
                    ' BR02960 Support nav for groupby by owner
                    Me.AddDayHeaderElement(childCollection, column.Date, currentRect, False, i = 0, i = count - 1, column.Owner)
                End If
            Next

        End Sub

        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                ' Top is always included. Left is added only when the group starts at the first
                ' in-view column, and Right only when the group reaches the last one. Without a
                ' group, both sides are added.
                Dim sides As System.Windows.Forms.Border3DSide

                ' BR28725
                'We need to determine whether this header represents the first header
                'for a group in order to determine whether to include the Left header
                'border in our bordersides
                sides = Border3DSide.Top

                ' See if the first column date is equal to the first trackable column
                Dim groupElement As GroupUIElement = TryCast(Me.GetAncestor(GetType(GroupUIElement)), GroupUIElement)

                If groupElement IsNot Nothing Then
                    Dim view As UltraDayView = Me.DayView
                    Dim icoll As InViewColumnsCollection = view.InViewColumns
                    Dim firstColumn As Integer = icoll.IndexOf(groupElement.FirstColumnDate, groupElement.FirstColumnOwner)

                    If firstColumn = 0 Then
                        sides = sides Or Border3DSide.Left
                    End If
                    ' BR28725
                    'We want to provide the Right border if the last column is in the same
                    'group as any of the visible columns
                    If icoll(icoll.Count - 1).IsInSameGroup(groupElement.FirstColumnDate, groupElement.FirstColumnOwner) Then
                        sides = sides Or Border3DSide.Right
                    End If
                Else
                    sides = sides Or Border3DSide.Left Or Border3DSide.Right
                End If
                Return sides
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            ' DateTime.MinValue requests the day header appearance without tying it to any
            ' particular date.
            Me.DayView.ResolveDayHeaderAppearance(DateTime.MinValue, appearance, requestedProps)
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            'we don't want to show the appearance of this 
            ' element when its merely an empty element. Instead, allow
            ' other ui elements in the control to show.
        End Sub

#End Region ' Base Class Overrides

#Region "Private Methods"

        Private Sub AddDayHeaderElement(ByVal oldElements As UIElementsCollection, ByVal [date] As DateTime, ByVal elementRect As Rectangle, ByVal isGroupHeader As Boolean, ByVal isFirstHeader As Boolean, ByVal isLastHeader As Boolean, ByVal owner As Owner)

            Dim e As DayHeaderUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(DayHeaderUIElement), True), DayHeaderUIElement)

            If e Is Nothing Then
                e = New DayHeaderUIElement(Me, [date], isGroupHeader, isFirstHeader, isLastHeader, owner)
            Else
                e.Initialize([date], isGroupHeader, isFirstHeader, isLastHeader, owner)
            End If

            e.Rect = elementRect
            Me.ChildElements.Add(e)
        End Sub

        ' BR02960 Support nav for groupby by owner
        Private Sub AddOwnerHeaderElement(ByVal oldElements As UIElementsCollection, ByVal owner As Owner, ByVal elementRect As Rectangle, ByVal isGroupHeader As Boolean, ByVal isFirstHeader As Boolean, ByVal isLastHeader As Boolean, ByVal [date] As DateTime)

            Dim e As OwnerHeaderUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(OwnerHeaderUIElement), True), OwnerHeaderUIElement)

            If e Is Nothing Then
                e = New OwnerHeaderUIElement(Me, owner, isGroupHeader, isFirstHeader, isLastHeader, [date])
            Else
                e.Initialize(owner, isGroupHeader, isFirstHeader, isLastHeader, [date])
            End If

            e.Rect = elementRect
            Me.ChildElements.Add(e)
        End Sub

#End Region 'Private Methods

#Region "Properties"

        Friend ReadOnly Property DayView() As UltraDayView
            Get
                Return DirectCast(Me.Control, UltraDayView)
            End Get
        End Property

#End Region 'Properties

    End Class
End Namespace
