Imports System

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Diagnostics
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinSchedule.DayView
	''' <summary>
	''' Lays out one day element per in-view column of its group, then one event element for each
	''' run of consecutive columns an all-day event covers.
	''' </summary>
	Public Class AllDayEventAreaUIElement
		Inherits UIElement

		' SSP 5/25/05 - Optimizations - Scheduling
		' Made AllDayEventAreaUIElement's child day uielements (AllDayEventAreaDayUIElement instances)
		' reusable as they are the most common type of uielements.
		' Also made all day event uielements reusable as well.
		'
		#Region "Constructor"

		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

		#End Region ' Constructor

		#Region "Properties"

		#Region "Base class overrides"

        '''<exclude/>
        Protected Overrides Sub DrawBorders(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
		End Sub

        '''<exclude/>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me.DayView.ResolveAllDayEventAreaAppearance(appearance, requestedProps)

			' MD 5/23/08 - Background Appearances
			' This override does nothing, don't call it
		End Sub

        '''<exclude/>
        Protected Overrides Sub DrawForeground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
		End Sub

		#End Region ' Base class overrides

		#Region "Internal Properties"

        '''<exclude/>
        Friend ReadOnly Property DayView() As UltraDayView
			Get
				Return CType(MyBase.Control, UltraDayView)
			End Get
		End Property

		#End Region ' Internal Properties

		#End Region ' Properties

		#Region "Methods"

        '''<exclude/>
        Protected Overrides Sub PositionChildElements()
			Dim view As UltraDayView = Me.DayView

			Dim oldElements As UIElementsCollection = Me.ChildElements
			' Detaching the old collection lets ChildElements start empty while reusable elements
			' are pulled from oldElements. Old elements not extracted are dropped.
			Me.childElementsCollection = Nothing

			Dim elementRect As Rectangle = Me.Rect
			Dim rectView As Rectangle = Me.RectInsideBorders

			' Handle design mode: display an informational message if in design mode and
			' the value of the GroupingStyle property is None.
			'
			If view.IsDesignMode AndAlso view.GroupingStyle = DayViewGroupingStyle.None Then

				Dim text As String = SR.GetString("DayView_DesignTime_Grouping_Prompt")

				Dim designTimeGroupingPromptTextElement As TextUIElement = New TextUIElement(Me, text)

				Dim rectPrompt As Rectangle = rectView
				rectPrompt.Inflate(-1, 0)

				designTimeGroupingPromptTextElement.Rect = rectPrompt

				designTimeGroupingPromptTextElement.TextVAlign = VAlign.Middle
				designTimeGroupingPromptTextElement.TextHAlign = HAlign.Center

				Me.ChildElements.Add(designTimeGroupingPromptTextElement)
			Else

				Dim left As Integer = 0

				Dim columns As InViewColumnsCollection = view.InViewColumns
				Dim inViewColumnsCount As Integer = columns.Count

				Dim firstColumn As InViewColumn = Nothing

				' Subsequent columns after the first column (which could also be the first column in view)
				' must be in the same group as the first in-view column.
				' We test this in the for loop below.
				'
				Dim firstColumnIndex As Integer = 0
				Dim firstColumnDate As DateTime = DateTime.MinValue
				Dim firstColumnOwner As Owner = Nothing

				' If this uis element is inside group, then pick the first column in view from the beginning
				' of the group.
				'
				Dim groupElement As GroupUIElement = TryCast(Me.GetAncestor(GetType(GroupUIElement)), GroupUIElement)

				' Inside a group, layout starts at the group's first column. Outside a group
				' firstColumn stays Nothing and every in-view column is laid out.
				If Not groupElement Is Nothing Then
					firstColumnDate = groupElement.FirstColumnDate
					firstColumnOwner = groupElement.FirstColumnOwner
					firstColumn = groupElement.FirstColumn
					If firstColumn Is Nothing Then
						' With no first column the area is left with no children at all.
						Return
					End If
					firstColumnIndex = firstColumn.Index
				End If

				' Loop through the remaining columns to be able to handle the multi-owner scenario
				' within a date.
				'
				Dim column As InViewColumn
				Dim i As Integer = firstColumnIndex

				Dim width As Integer
				Dim columnRect As Rectangle

				' SSP 5/25/05 - Optimizations - Scheduling
				' Instead of blowing away all the old child elements and creating new ones, reuse the existing
				' AllDayEventAreaDayUIElement elements.
				'
				Do While i < inViewColumnsCount
					column = columns(i)

					If Not firstColumn Is Nothing AndAlso Not column Is firstColumn Then

						' If this column is not a first column and it doesn't belong to the same group
						' as the first column then exit this loop because we've reached the limit.
						'
						If Not column.IsInSameGroup(firstColumnDate, firstColumnOwner) Then
							Exit Do
						End If

					End If

					' Extraction removes the element from oldElements, so each old element is
					' reused at most once.
					Dim element As AllDayEventAreaDayUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(AllDayEventAreaDayUIElement), True), AllDayEventAreaDayUIElement)

					If element Is Nothing Then
						' The first and last flags compare against the whole in-view list, not the
						' group. Only the strip's outer ends get the special borders.
						element = New AllDayEventAreaDayUIElement(Me, view.VisibleDays.IndexOf(column.Date), column.Owner, i = 0, i = inViewColumnsCount - 1)
					Else
						element.Initialize(view.VisibleDays.IndexOf(column.Date), column.Owner, i = 0, i = inViewColumnsCount - 1)
					End If

					columnRect = rectView
					' X accumulates column widths from the area's left. With widths 100 and 120,
					' the third column starts at Left + 220.
					columnRect.X = elementRect.Left + left
					width = view.GetColumnWidth(i)

					columnRect.Width = width
					left += columnRect.Width

					' One pixel is trimmed at top and bottom, and the intersect keeps the column
					' inside the borders.
					columnRect.Y = columnRect.Y + 1
					columnRect.Height = columnRect.Height - 2

					columnRect.Intersect(rectView)


					element.Rect = columnRect

					Me.ChildElements.Add(element)

					i += 1
				Loop

				Dim eventRect As Rectangle
				Dim rowOffset As Integer
				Dim eventWidth As Integer
				Dim eventHeight As Integer

				Dim displayAllDayEvent As Boolean
                For Each dayEvent As AllDayEvent In view.AllDayEventManager.Events
                    ' A negative Row means no row was assigned, and such events are not drawn.
                    If dayEvent.Row >= 0 Then
                        eventRect = Rectangle.Empty
                        ' The vertical offset is the summed height of all rows above this event's
                        ' row.
                        rowOffset = view.AllDayEventManager.GetHeightOfPreceedingRows(dayEvent.Row)
                        eventWidth = 0
                        eventHeight = dayEvent.Height

                        ' Each event rescans from the group's first column. eventWidth counts the
                        ' widths of the columns before the event starts.
                        i = firstColumnIndex

                        Do While i < inViewColumnsCount
                            column = columns(i)

                            ' Always initialize the first column regardless if it contains
                            ' the given all-day event. In the process of iteration the variable
                            ' will have the width of the all the previous columns in view.
                            '
                            If Not firstColumn Is Nothing AndAlso Not column Is firstColumn Then

                                ' If this column is not a first column and it doesn't belong to
                                ' the same group as the first column then exit this loop because
                                ' we've reached the limit.
                                '
                                If Not column.IsInSameGroup(firstColumnDate, firstColumnOwner) Then
                                    Exit Do
                                End If

                            End If

                            displayAllDayEvent = column.IsAllDayEventInColumn(dayEvent)

                            ' The first column without the event, after it has begun, closes the
                            ' run. Only the first contiguous run is drawn.
                            If Not eventRect.IsEmpty AndAlso Not displayAllDayEvent Then
                                Me.AddAllDayEventElement(oldElements, dayEvent, eventRect, groupElement)
                                eventRect = Rectangle.Empty
                                Exit Do
                            End If

                            width = view.GetColumnWidth(i)

                            If Not displayAllDayEvent Then
                                eventWidth += width
                            Else
                                If eventRect.IsEmpty Then
                                    columnRect = rectView
                                    ' X is relative to rectView. If the event starts in the third
                                    ' column after widths 100 and 120, X is rectView.X + 220.
                                    columnRect.X += eventWidth
                                    ' SSP 5/12/05 BR03860
                                    ' Don't deduct 1 from the width of the row.
                                    columnRect.Width = width
                                    ' JJD 11/06//01 - add rowOffset sine our rect includes the group
                                    columnRect.Y += rowOffset
                                    columnRect.Height = eventHeight
                                    eventRect = columnRect
                                Else
                                    eventRect.Width += width
                                End If
                                eventWidth += width
                            End If
                            i += 1
                        Loop

                        ' An event that reaches the last column of the group is added here, after
                        ' the loop.
                        If Not eventRect.IsEmpty Then
                            Me.AddAllDayEventElement(oldElements, dayEvent, eventRect, groupElement)
                        End If
                    End If
                Next dayEvent
			End If
		End Sub

		#Region "AddAllDayEventElement"

		Private Sub AddAllDayEventElement(ByVal oldElements As UIElementsCollection, ByVal dayEvent As AllDayEvent, ByVal bounds As Rectangle, ByVal groupElement As GroupUIElement)
			Dim view As UltraDayView = Me.DayView

			' SSP 5/25/05 - Optimizations - Scheduling
			' Try to reuse the existing element.
			'
			' ------------------------------------------------------------------------------------------
			Dim element As AllDayEventUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(AllDayEventUIElement), True), AllDayEventUIElement)

			If element Is Nothing Then
				element = New AllDayEventUIElement(Me, dayEvent.EventReference, dayEvent.StartDay, dayEvent.EndDay)
			Else
				element.Initialize(dayEvent.EventReference, dayEvent.StartDay, dayEvent.EndDay)
			End If
			' ------------------------------------------------------------------------------------------

			If TypeOf dayEvent.EventReference Is Appointment Then

				' In OwnerWithinDate each group is one date. Padding goes only on the side where
				' the appointment starts or ends on that date, so a multi-day appointment runs
				' into the neighbouring group.
				If Not Nothing Is groupElement AndAlso view.GroupingStyle = DayViewGroupingStyle.OwnerWithinDate Then
					Dim firstDate As DateTime = groupElement.FirstColumnDate
					If (CType(dayEvent.EventReference, Appointment).StartDateTime.Date = firstDate) Then
						' Padding 4 on a 100 pixel bounds gives X + 4 and width 96.
						bounds.X += AllDayEventAreaUIElement.ALLDAYEVENT_SIDE_PADDING
						bounds.Width -= AllDayEventAreaUIElement.ALLDAYEVENT_SIDE_PADDING
					End If

					If (CType(dayEvent.EventReference, Appointment).EndDateTime.Date = firstDate) Then
						bounds.Width -= AllDayEventAreaUIElement.ALLDAYEVENT_SIDE_PADDING
					End If

				Else
					bounds.X += AllDayEventAreaUIElement.ALLDAYEVENT_SIDE_PADDING
					' Both sides are padded. A 200 pixel run becomes 192 wide, starting 4 pixels
					' in.
					bounds.Width -= AllDayEventAreaUIElement.ALLDAYEVENT_SIDE_PADDING * 2

					' this kludge leaves a gap so the next event won't touch
					If (CType(dayEvent.EventReference, Appointment).StartDateTime.Date <> view.VisibleDays(dayEvent.StartDay).Date) Then
						bounds.X += 1
						bounds.Width -= 1
					End If

					' The same applies on the right when the end date differs from the last
					' visible day's date.
					If (CType(dayEvent.EventReference, Appointment).EndDateTime.Date <> view.VisibleDays(dayEvent.EndDay).Date) Then
						bounds.Width -= 1
					End If

				End If

			ElseIf TypeOf dayEvent.EventReference Is Holiday Then
				bounds.X += AllDayEventAreaUIElement.ALLDAYEVENT_SIDE_PADDING
				bounds.Width -= AllDayEventAreaUIElement.ALLDAYEVENT_SIDE_PADDING * 2

				' this kludge leaves a gap so the next event won't touch
				If (CType(dayEvent.EventReference, Holiday).StartDate.Date <> view.VisibleDays(dayEvent.StartDay).Date) Then
					bounds.X += 1
					bounds.Width -= 1
				End If

				If (CType(dayEvent.EventReference, Holiday).EndDate.Date <> view.VisibleDays(dayEvent.EndDay).Date) Then
					bounds.Width -= 1
				End If

			End If

			element.Rect = bounds
			Me.ChildElements.Add(element)
		End Sub

		#End Region ' AddAllDayEventElement

		#End Region ' Methods

		#Region "Member Variables"

		''' <summary>
		''' Padding is in pixels, applied on each side of an event's bounds.
		''' </summary>
		Friend Shared ReadOnly ALLDAYEVENT_SIDE_PADDING As Integer = 4
		Friend Shared ReadOnly ALLDAYEVENT_VERTICAL_PADDING As Integer = 2

		#End Region ' Member Variables

	End Class
End Namespace
