' Arranges the day view's main area into child elements, and supplies two small elements for
' minute text and "more activity" space. MainUIElement.PositionChildElements first lays out a
' top-left corner block. It then lays out either a heading row over a single day area, or one
' group element per run of columns that share a group. Next comes an optional column-group scroll
' bar beneath them, and finally the time slot descriptor column on the left. On each pass the
' previous children are set aside, and an existing element of the matching type is reused before a
' new one is created. All sizes are read from the owning UltraDayView, reached through a DayView
' property that casts the hosting control.
#Region "Using directives"

Imports Infragistics.Win.UltraWinScrollBar

#End Region ' Using directives

Namespace Infragistics.Win.UltraWinSchedule.DayView

    ''' <summary>
    ''' Root layout element of the day view; DrawBorders and DrawForeground are overridden with
    ''' empty bodies, so those base drawing steps do nothing for this element.
    ''' </summary>
    Public Class MainUIElement
        Inherits UIElement

#Region "Constructor"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="parent">Parent UIElement</param>
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

#End Region ' Constructor

#Region "DrawBorders"

        ''' <summary>
        ''' Overriden. Does nothing.
        ''' </summary>
        ''' <param name="drawParams"></param>
        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
        End Sub

#End Region ' DrawBorders

#Region "DrawForeground"

        ''' <summary>
        ''' Overriden. Does nothing.
        ''' </summary>
        ''' <param name="drawParams"></param>
        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
        End Sub

#End Region ' DrawForeground

#Region "InitAppearance"

        ''' <summary>
        ''' Overriden. Resolves appearance.
        ''' </summary>
        ''' <param name="appearance"></param>
        ''' <param name="requestedProps"></param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim view As UltraDayView = Me.DayView

            ' Only the control's own Appearance is merged, and only when one exists; otherwise
            ' appearance and requestedProps are returned untouched.
            If view.HasAppearance Then
                view.Appearance.MergeData(appearance, requestedProps)
            End If
        End Sub

#End Region ' InitAppearance

#Region "PositionChildElements"

        ''' <summary>
        ''' Overriden. Positions the child elements.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim view As UltraDayView = Me.DayView

            ' Every rectangle below is carved from RectInsideBorders: a left strip of
            ' TimeSlotDescriptorAreaMetrics.ContainerWidth holds the corner and time slot column,
            ' and the rest holds headings, days and the scroll bar. For example, ungrouped, with
            ' container width 50, heading height 20, DayAreaHeight 300 and scroll bar height 17,
            ' the heading sits at X+50 with height 20, the day area at Y+20 with height 283, and
            ' the scroll bar at Y+303 with height 17.
            Dim elementRect As Rectangle
            Dim remainingRect As Rectangle = Me.RectInsideBorders
            ' The previous children are kept in oldElements before the field is cleared, so each
            ' area below can take its old element from that list for reuse while the Adds build
            ' the new list.
            Dim oldElements As UIElementsCollection = Me.ChildElements

            ' Position the TopLeftAreaUIElement
            '
            Me.childElementsCollection = Nothing
            ' Reuses a corner element from oldElements when one is found, otherwise creates it;
            ' the same reuse-or-create pattern repeats for every child type below.
            Dim topLeftElem As TopLeftAreaUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(TopLeftAreaUIElement), True), TopLeftAreaUIElement)

            If topLeftElem Is Nothing Then
                topLeftElem = New TopLeftAreaUIElement(Me)
            End If
            elementRect = remainingRect
            elementRect.Width = view.TimeSlotDescriptorAreaMetrics.ContainerWidth
            elementRect.Height = view.HeadingAreaHeight

            topLeftElem.Rect = elementRect
            Me.ChildElements.Add(topLeftElem)

            ' Both indicators are cleared at the start of every layout pass; nothing in this
            ' method sets them back to True.
            view.ShowMoreItemsDownIndicator = False
            view.ShowMoreItemsUpIndicator = False

            Dim columnAreaWidth As Integer = view.DayAreaWidth
            Dim dayAreaHeight As Integer = view.DayAreaHeight
            Dim headingHeight As Integer = view.HeadingAreaHeight
            Dim itemGroupsScrollBarHeight As Integer = view.ColumnGroupScrollBarHeight

            elementRect = remainingRect

            elementRect.X += view.TimeSlotDescriptorAreaMetrics.ContainerWidth
            elementRect.Width = columnAreaWidth
            elementRect.Height = headingHeight

            ' Set only when a column-group scroll bar must be placed under the columns; when
            ' columnAreaWidth is zero or less it stays False and no heading, day area, group or
            ' scroll bar is added at all.
            Dim hasDifferentHeightScrollBar As Boolean = False

            ' Check if we can draw the heading area
            '
            If columnAreaWidth > 0 Then
                ' Ungrouped: one heading row spans the whole column width and one day area fills
                ' the space under it, less the scroll bar height.
                If DayViewGroupingStyle.None = view.GroupingStyle Then
                    ' Position the heading area
                    '
                    Dim headingAreaElem As HeadingAreaUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(HeadingAreaUIElement), True), HeadingAreaUIElement)

                    If headingAreaElem Is Nothing Then
                        headingAreaElem = New HeadingAreaUIElement(Me)
                    End If

                    headingAreaElem.Rect = elementRect
                    Me.ChildElements.Add(headingAreaElem)

                    ' Position the view area
                    '
                    Dim viewArea As DayAreaUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(DayAreaUIElement), True), DayAreaUIElement)

                    If viewArea Is Nothing Then
                        viewArea = New DayAreaUIElement(Me)
                    End If

                    elementRect = remainingRect
                    elementRect.X += view.TimeSlotDescriptorAreaMetrics.ContainerWidth
                    elementRect.Y += headingHeight
                    elementRect.Width = columnAreaWidth
                    ' The scroll bar's height is taken off the day area, so day area and scroll
                    ' bar together still fill DayAreaHeight.
                    dayAreaHeight = dayAreaHeight - itemGroupsScrollBarHeight
                    elementRect.Height = dayAreaHeight

                    viewArea.Rect = elementRect
                    Me.ChildElements.Add(viewArea)

                    If itemGroupsScrollBarHeight > 0 Then
                        hasDifferentHeightScrollBar = True
                    End If

                    viewArea.VerifyChildElements()
                Else
                    Dim prevItemsCol As InViewColumn = Nothing
                    Dim inViewColumns As InViewColumnsCollection = view.InViewColumns
                    Dim numColumns As Integer = inViewColumns.Count

                    ' groupStartX is the offset of the current group from elementRect.X, which
                    ' already includes the time slot column width.
                    Dim groupStartX As Integer = 0
                    Dim firstColIndexInGroup As Integer = 0

                    ' Grouped: each group element covers its heading and its day area together, so
                    ' its height is heading height plus DayAreaHeight, less the scroll bar only
                    ' when columns scroll across groups.
                    elementRect.Height += dayAreaHeight

                    If itemGroupsScrollBarHeight > 0 AndAlso view.ColumnScrollingResolved = DayViewColumnScrolling.ColumnsAcrossGroups Then
                        elementRect.Height -= itemGroupsScrollBarHeight
                    End If

                    ' Initial rect for the group
                    '
                    Dim groupRect As Rectangle = elementRect
                    groupRect.Width = 0

                    ' Loop over all the in view
                    '
                    For i As Integer = 0 To numColumns - 1
                        ' Consecutive columns in the same group are merged into one rectangle by
                        ' summing their widths, and the previous run's group element is emitted
                        ' when the group changes. Example: widths 100, 100 and 80 with the first
                        ' two sharing a group give one group at offset 0 with width 200 and
                        ' another at offset 200 with width 80.
                        Dim column As InViewColumn = inViewColumns(i)

                        ' If the item is not in the same groups as the one before it then add
                        ' the group for the previous items.
                        '
                        If prevItemsCol Is Nothing OrElse Not prevItemsCol.IsInSameGroup(column) Then
                            If prevItemsCol IsNot Nothing Then
                                groupStartX += groupRect.Width
                                AddGroupElement(oldElements, firstColIndexInGroup, groupRect)
                            End If

                            ' Remembers the first column of the new run; AddGroupElement reads
                            ' that column's Date and Owner to initialize the group.
                            firstColIndexInGroup = i

                            groupRect = elementRect
                            groupRect.Width = 0
                            groupRect.X += groupStartX
                        End If

                        groupRect.Width += view.GetColumnWidth(i)

                        prevItemsCol = column
                    Next

                    ' Add the group element for the last set of items.
                    '
                    If prevItemsCol IsNot Nothing Then
                        ' The loop emits a group only when the next column differs, so the final
                        ' run is added here; with no in-view columns prevItemsCol stays Nothing
                        ' and no group is added.
                        AddGroupElement(oldElements, firstColIndexInGroup, groupRect)
                    End If

                    ' Without column scrolling across groups, the groups keep their full height
                    ' and no shared scroll bar is placed here.
                    If itemGroupsScrollBarHeight > 0 AndAlso view.ColumnScrollingResolved = DayViewColumnScrolling.ColumnsAcrossGroups Then
                        hasDifferentHeightScrollBar = True
                    End If
                End If

                ' Now add the item groups scroll bar if col scrolling resolved to non-separately and the item
                ' groups scroll bar height is positive.
                '
                If hasDifferentHeightScrollBar Then
                    ' A newly created scroll bar is built from view.ColumnGroupScrollBar; a reused
                    ' one has ConfigureColumnGroupScrollBar called on the view instead.
                    Dim scrollBar As ScrollBarUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(ScrollBarUIElement), True), ScrollBarUIElement)

                    ' Re-configure the scroll bar
                    '
                    If scrollBar Is Nothing Then
                        scrollBar = New ScrollBarUIElement(Me, view.ColumnGroupScrollBar)
                    Else
                        view.ConfigureColumnGroupScrollBar()
                    End If

                    ' elementRect still holds the day area rectangle (ungrouped) or the
                    ' group-height rectangle (grouped), so the scroll bar starts right at its
                    ' bottom edge.
                    elementRect.Y = elementRect.Bottom
                    elementRect.Height = itemGroupsScrollBarHeight

                    scrollBar.Rect = elementRect
                    Me.ChildElements.Add(scrollBar)

                End If
            End If

            ' The time slot column is positioned on every pass, even when the column area has no
            ' width.
            Dim timeSlotArea As TimeSlotDescriptorAreaContainerUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(TimeSlotDescriptorAreaContainerUIElement), True), TimeSlotDescriptorAreaContainerUIElement)

            If timeSlotArea Is Nothing Then
                timeSlotArea = New TimeSlotDescriptorAreaContainerUIElement(Me)
            End If

            elementRect = remainingRect
            elementRect.Y += view.HeadingAreaHeight
            elementRect.Width = view.TimeSlotDescriptorAreaMetrics.ContainerWidth
            elementRect.Height = view.TimeSlotDescriptorAreaMetrics.Height
            ' Moving up one pixel and growing by one keeps the bottom edge in place while
            ' overlapping the corner block's last row; with heading height 20 and metrics height
            ' 400 the area spans Y+19 to Y+420.
            elementRect.Y -= 1
            elementRect.Height += 1

            timeSlotArea.Rect = elementRect
            Me.ChildElements.Add(timeSlotArea)
        End Sub

        ''' <summary>
        ''' Adds one group element covering groupRect, keyed to the Date and Owner of the in-view
        ''' column at firstColumnIndex; a reused element is re-initialized with those values instead
        ''' of being rebuilt.
        ''' </summary>
        Private Sub AddGroupElement(ByVal oldElements As UIElementsCollection, ByVal firstColumnIndex As Integer, ByVal groupRect As Rectangle)
            Dim view As UltraDayView = Me.DayView

            Dim col As InViewColumn = view.InViewColumns(firstColumnIndex)

            Dim groupAreaElem As Infragistics.Win.UltraWinSchedule.DayView.GroupUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(Infragistics.Win.UltraWinSchedule.DayView.GroupUIElement), True), Infragistics.Win.UltraWinSchedule.DayView.GroupUIElement)

            If groupAreaElem Is Nothing Then
                groupAreaElem = New Infragistics.Win.UltraWinSchedule.DayView.GroupUIElement(Me, view, col.Date, col.Owner)
            Else
                groupAreaElem.Initialize(col.Date, col.Owner)
            End If

            groupAreaElem.Rect = groupRect
            Me.ChildElements.Add(groupAreaElem)
            groupAreaElem.VerifyChildElements()
        End Sub

#End Region ' PositionChildElements

#Region "Properties"

        ''' <summary>
        ''' CType throws InvalidCastException if the hosting Control is of another type.
        ''' </summary>
        Friend ReadOnly Property DayView() As UltraDayView
            Get
                Return CType(Me.Control, UltraDayView)
            End Get
        End Property

#End Region ' Properties
    End Class

#Region "MinuteUIElement"

    ''' <summary>
    ''' Elements representing minutes
    ''' </summary>
    Public Class MinuteUIElement
        Inherits TextUIElement

#Region "Constructor"

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent, "99")
        End Sub

#End Region ' Constructor

#Region "InitAppearance"

        ''' <summary>
        '''  Overriden. Sets up the appearance for this element
        ''' </summary>
        ''' <param name="appearance">AppearanceData struct to resolve values into</param>
        ''' <param name="requestedProps">Bitwise flag enumeration detailing which AppearanceData members to resolve</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' The day view resolves the minute appearance first; the base TextUIElement
            ' implementation then runs with the same, possibly updated, appearance and
            ' requestedProps.
            Me.DayView.ResolveMinuteElementAppearance(appearance, requestedProps)

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

#End Region ' InitAppearance

#Region "Properties"

        ''' <summary>
        ''' Same cast as MainUIElement.DayView; valid only while the element is hosted by an
        ''' UltraDayView.
        ''' </summary>
        Friend ReadOnly Property DayView() As UltraDayView
            Get
                Return CType(Me.Control, UltraDayView)
            End Get
        End Property

#End Region ' Properties

    End Class ' MinuteUIElement

#End Region ' MinuteUIElement

#Region "MoreActivityUIElement"

    ''' <summary>
    ''' Element representing more activities. 
    ''' </summary>
    ''' <remarks>This element is a white space element that should not be drawn with text.</remarks>
    Public Class MoreActivityUIElement
        Inherits UIElement

#Region "Constructor"
        ''' <summary>
        ''' The class adds no members beyond this constructor, so all its behavior comes from
        ''' UIElement.
        ''' </summary>
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
#End Region ' Constructor
    End Class

#End Region ' MoreActivityUIElement
End Namespace
