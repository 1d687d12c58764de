#Region "Imports statements"
Imports System.Drawing
#End Region

Namespace Infragistics.Win.UltraWinSchedule.DayView

    ''' <summary>
    ''' One column of time slot descriptors, for either the main or the additional time zone. Only
    ''' the main column also holds the more-items arrows and the current time indicator.
    ''' </summary>
    Public Class TimeSlotDescriptorAreaUIElement
        Inherits UIElement

#Region "Constructors"

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public Sub New(ByVal parent As UIElement, ByVal isMainTimeSlotDescriptorAreaElement As Boolean)
            MyBase.New(parent)

            Me.Initialize(isMainTimeSlotDescriptorAreaElement)
        End Sub

#End Region

#Region "Overridden Methods"

#Region "DrawBackColor"
        ''' <summary>
        ''' No back color is painted here; the container resolves the descriptor appearance.
        ''' </summary>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
        End Sub
#End Region

#Region "DrawImageBackground"
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
        End Sub
#End Region

#Region "BorderSides"
        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                ' A left border appears on the main column only while the additional time zone
                ' column is shown to its left.
                If Me.DayView.AdditionalTimeZoneVisible AndAlso Me.IsMainTimeSlotDescriptorAreaElement Then
                    Return System.Windows.Forms.Border3DSide.Left
                Else
                    Return CType(0, System.Windows.Forms.Border3DSide)
                End If
            End Get
        End Property
#End Region

#Region "BorderStyle"

        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                If Me.DayView.AdditionalTimeZoneVisible AndAlso Me.IsMainTimeSlotDescriptorAreaElement Then
                    Return Win.UIElementBorderStyle.Solid
                Else
                    Return Win.UIElementBorderStyle.None
                End If
            End Get
        End Property
#End Region

#Region "ClipChildren"

        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                Return True
            End Get
        End Property
#End Region

#Region "PositionChildElements"

        Protected Overrides Sub PositionChildElements()
            Dim view As UltraDayView = Me.DayView

            Dim rect As Rectangle = Me.RectInsideBorders

            Dim children As Infragistics.Win.UIElementsCollection = Me.ChildElements
            ' We will manually build the list of children.
            Me.childElementsCollection = Nothing

            Dim totalVisibleTimeSlotDescriptors As Integer = view.TotalVisibleTimeSlotDescriptors

            ' Nothing to lay out. Children are already cleared, so old descriptors, arrows and the
            ' indicator all disappear.
            If totalVisibleTimeSlotDescriptors < 1 Then
                Return
            End If

            Dim descriptorRect As Rectangle = rect

            Dim isMainDescriptorArea As Boolean = Me.IsMainTimeSlotDescriptorAreaElement

            ' BR02900 - The number of time slots in the first hour depends on
            ' whether this is the additional time zone's descriptor area.
            Dim timeSlotsPerFirstHour As Integer = view.GetTimeSlotsInFirstHour(Not isMainDescriptorArea)

            Dim timeSlotsPerDescriptor As Integer = view.TimeSlotsPerDescriptor

            ' The index of the top most time slot (descriptor area)
            Dim firstVisibleTimeSlotIndex As Integer = view.FirstVisibleTimeSlotIndex

            ' This is the index of the time slot the descriptor is located.
            Dim timeSlotIndex As Integer = firstVisibleTimeSlotIndex

            Dim descriptorHeight As Integer = view.TimeSlotDescriptorHeight
            Dim timeSlotHeight As Integer = view.TimeSlotHeight

            Dim timeSlots As TimeSlotsCollection = If(isMainDescriptorArea, view.TimeSlots, view.TimeSlotsAdditionalTimeZone)
            Dim timeSlot0 As TimeSlot = view.TimeSlots.Item(0)
            Dim isFirstCompletelyVisibleDescriptorAdded As Boolean = False

            ' TFS33145
            ' We are adding an extra descriptor to represent the additional timezone
            ' so increment the total for the additional time slot area.
            If Not isMainDescriptorArea AndAlso totalVisibleTimeSlotDescriptors < view.TotalTimeSlots Then
                totalVisibleTimeSlotDescriptors += 1
            End If
            Dim i As Integer
            For i = 0 To totalVisibleTimeSlotDescriptors - 1
                Dim firstDescriptor As Boolean = i = 0
                Dim lastDescriptor As Boolean = i = totalVisibleTimeSlotDescriptors - 1
                ' The first descriptor is partial when the first visible slot lies in the first
                ' hour. That hour may hold fewer slots than a full descriptor.
                Dim partiallyVisible As Boolean = firstDescriptor AndAlso firstVisibleTimeSlotIndex < timeSlotsPerFirstHour
                ' The first slot also starts off the hour.
                Dim startsWithinHour As Boolean = firstDescriptor AndAlso firstVisibleTimeSlotIndex < timeSlotsPerFirstHour AndAlso timeSlots(0).StartTime.Minute <> 0

                ' Wraps the index into 0..Count-1 with a single wrap. Example: with 48 slots, 50
                ' becomes 2 and -1 becomes 47.
                If timeSlotIndex < 0 Then
                    timeSlotIndex = timeSlots.Count + timeSlotIndex

                Else
                    If timeSlotIndex >= timeSlots.Count Then
                        timeSlotIndex -= timeSlots.Count
                    End If
                End If

                Dim timeSlotDescriptorPosition As Integer = view.GetTimeSlotPositionInDescriptor(timeSlotIndex, Not isMainDescriptorArea)
                ' Steps back to the descriptor's first slot. A negative result wraps around, and
                ' Math.Max keeps it at least 0.
                Dim firstTimeSlotIndex As Integer = If(timeSlotDescriptorPosition = 0, timeSlotIndex, timeSlotIndex - timeSlotDescriptorPosition)

                If firstTimeSlotIndex < 0 Then
                    firstTimeSlotIndex = Math.Max(0, timeSlots.Count + firstTimeSlotIndex)
                End If

                Dim firstVisibleTimeSlotIndexNew As Integer = timeSlotIndex


                ' Reuse extracted descriptor if possible.
                Dim descriptorElement As TimeSlotDescriptorUIElement = TryCast(UIElement.ExtractExistingElement(children, GetType(TimeSlotDescriptorUIElement), True), TimeSlotDescriptorUIElement)
                If descriptorElement Is Nothing Then
                    descriptorElement = New TimeSlotDescriptorUIElement(Me)
                End If

                descriptorElement.FirstTimeSlotIndex = firstTimeSlotIndex

                descriptorElement.FirstVisibleTimeSlotIndex = firstVisibleTimeSlotIndexNew


                descriptorElement.IsFirstDescriptor = firstDescriptor
                descriptorElement.IsLastDescriptor = lastDescriptor

                ' Reset on every pass because the element may be reused.
                descriptorElement.IsFirstCompletelyVisibleDescriptor = False
                ' Once a descriptor is completely visible then do not set it for the ones after it.
                If Not isFirstCompletelyVisibleDescriptorAdded Then
                    If firstDescriptor Then
                        If timeSlotDescriptorPosition > 0 OrElse startsWithinHour Then
                            descriptorElement.IsFirstCompletelyVisibleDescriptor = False
                        Else
                            descriptorElement.IsFirstCompletelyVisibleDescriptor = True
                        End If
                    Else
                        descriptorElement.IsFirstCompletelyVisibleDescriptor = True
                    End If

                    isFirstCompletelyVisibleDescriptorAdded = descriptorElement.IsFirstCompletelyVisibleDescriptor
                End If
                If partiallyVisible Then
                    ' This descriptor holds only the time slots of the first hour so adjust the height accordingly
                    descriptorRect.Height = timeSlotsPerFirstHour * timeSlotHeight
                Else
                    ' Partial example: 2 slots in the first hour × 20 px gives a 40 px height.
                    descriptorRect.Height = descriptorHeight
                End If

                If firstDescriptor AndAlso timeSlotDescriptorPosition > 0 Then
                    ' A descriptor cut off at the top is shifted up so its slots line up. The
                    ' hidden part lies above the rect and is clipped by ClipChildren.
                    descriptorRect.Y -= (timeSlotHeight * timeSlotDescriptorPosition)
                End If


                descriptorElement.TimeSlotCount = If(partiallyVisible, timeSlotsPerFirstHour, view.TimeSlotsPerDescriptor)

                descriptorElement.Rect = descriptorRect

                ' Add it's children
                Me.ChildElements.Add(descriptorElement)

                ' Update all the necessary indexes/rectangles and increase the counters.
                Dim increase As Integer = If(partiallyVisible, timeSlotsPerFirstHour, timeSlotsPerDescriptor)
                ' Advances to the next descriptor's first slot. Example: with 4 slots per
                ' descriptor at position 1, the index moves 3.
                increase -= timeSlotDescriptorPosition
                timeSlotIndex += increase
                ' Descriptors stack top to bottom with no gap.
                descriptorRect.Y = descriptorRect.Bottom
            Next i

            ' Now Position the More Items images, and the current descriptor indicator.

            If Me.IsMainTimeSlotDescriptorAreaElement Then

                If view.ShowMoreItemsUpIndicator Then

                    Dim descriptorImageElement As ImageUIElement = New ImageUIElement(Me, view.MoreItemsUpImage)
                    descriptorRect = rect

                    ' The up arrow sits at the top-right corner, sized to its image.
                    descriptorRect.X = descriptorRect.Right - descriptorImageElement.Image.Width
                    descriptorRect.Width = descriptorImageElement.Image.Width
                    descriptorRect.Height = descriptorImageElement.Image.Height

                    descriptorImageElement.Rect = descriptorRect
                    ' Add it's children
                    Me.ChildElements.Add(descriptorImageElement)

                End If

                If view.ShowMoreItemsDownIndicator Then

                    Dim descriptorImageElement As ImageUIElement = New ImageUIElement(Me, view.MoreItemsDownImage)
                    descriptorRect = rect

                    descriptorRect.X = descriptorRect.Right - descriptorImageElement.Image.Width
                    ' The down arrow sits at the bottom-right corner.
                    descriptorRect.Y = descriptorRect.Bottom - descriptorImageElement.Image.Height
                    descriptorRect.Width = descriptorImageElement.Image.Width
                    descriptorRect.Height = descriptorImageElement.Image.Height

                    descriptorImageElement.Rect = descriptorRect

                    ' Add it's children
                    Me.ChildElements.Add(descriptorImageElement)

                End If

                ' We have to draw the indicator, if it needs to be displayed.
                ' Do this after creating the descriptors above to be on the safe side and avoid
                ' infinite recursion, because the current time indicator element depends on
                ' the descriptor elements created above.
                '
                Dim e As Infragistics.Win.UIElement
                ' Only one indicator is added. Exit For runs right after the insert, so the loop
                ' stops before the collection it is enumerating changes any further. Index 0 makes
                ' it the first child.
                For Each e In Me.ChildElements
                    Dim descElem As TimeSlotDescriptorUIElement = TryCast(e, TimeSlotDescriptorUIElement)

                    If descElem IsNot Nothing AndAlso descElem.ShouldDrawCurrentTimeIndicator Then
                        Dim timeIndicatorElement As CurrentTimeIndicatorUIElement = TryCast(UIElement.ExtractExistingElement(children, GetType(CurrentTimeIndicatorUIElement), True), CurrentTimeIndicatorUIElement)
                        If timeIndicatorElement Is Nothing Then
                            timeIndicatorElement = New CurrentTimeIndicatorUIElement(Me)
                        End If

                        timeIndicatorElement.Rect = descElem.CurrentTimeIndicatorRect
                        Me.ChildElements.Insert(0, timeIndicatorElement)
                        Exit For
                    End If
                Next
            End If
        End Sub

#End Region 'PositionChildElements

#End Region 'Overridden Methods

#Region "Properties"

#Region "DayView"

        Friend ReadOnly Property DayView() As UltraDayView
            Get
                ' Throws InvalidCastException if the owning control is not an UltraDayView.
                Return CType(Me.Control, UltraDayView)
            End Get
        End Property

#End Region 'DayView

        ' BR23296
        ' In scenarios when we are importing highest possible priority entries (like duty or time off) in 24 hrs, we need
        ' to enhance the AdditionalTimeZone feature to show time slots for the additional time zone only.
        '
        Friend ReadOnly Property IsMainTimeSlotDescriptorAreaElement() As Boolean
            Get
                Return Me.m_isMainTimeSlotDescriptorAreaElement
            End Get
        End Property

#End Region 'Properties


#Region "Non Overridden Methods"

#Region "Initialize"

        ' BR23296
        ' In scenarios when we are importing highest possible priority entries (like duty or time off) in 24 hrs, we need
        ' to enhance the AdditionalTimeZone feature to show time slots for the additional time zone only.
        '
        Friend Sub Initialize(ByVal isMainTimeSlotDescriptorAreaElement As Boolean)
            Me.m_isMainTimeSlotDescriptorAreaElement = isMainTimeSlotDescriptorAreaElement
        End Sub

#End Region 'Initialize

#End Region 'Non Overridden Methods

#Region "Member Variables"

        ''' <summary>
        ''' True by default, so the one-argument constructor builds the main area.
        ''' </summary>
        Private m_isMainTimeSlotDescriptorAreaElement As Boolean = True

#End Region

    End Class

End Namespace
