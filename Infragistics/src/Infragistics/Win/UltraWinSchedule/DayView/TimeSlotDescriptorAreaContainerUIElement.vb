#Region "Imports statements"
Imports System.Drawing
#End Region

Namespace Infragistics.Win.UltraWinSchedule.DayView

    ''' <summary>
    ''' Hosts the descriptor columns. The additional time zone column, when visible, comes first;
    ''' the main column follows. Each is TimeSlotDescriptorAreaMetrics.Width wide.
    ''' </summary>
    Public Class TimeSlotDescriptorAreaContainerUIElement
        Inherits UIElement

#Region "Constructors"

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

#End Region

#Region "Overridden Methods"

#Region "InitAppearance"
        ''' <summary>
        ''' Resolves the appearance.
        ''' </summary>
        ''' <param name="appearance">Appearance of the element to modify.</param>
        ''' <param name="requestedProps">The structure to be updated to indicate the color requirements.</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            ' The descriptor appearance is resolved here for the whole area; the area elements
            ' paint no back color.
            Me.DayView.ResolveTimeSlotDescriptorAppearance(appearance, requestedProps)
        End Sub
#End Region 'InitAppearance

#Region "PositionChildElements"
        Protected Overrides Sub PositionChildElements()

            Dim children As UIElementsCollection = Me.ChildElements
            ' We will manually build the list of children.
            Me.childElementsCollection = Nothing

            Dim view As UltraDayView = Me.DayView

            Dim descriptorAreaWidth As Integer = view.TimeSlotDescriptorAreaMetrics.Width

            Dim rect As Rectangle = Me.RectInsideBorders
            Dim descriptorRect As Rectangle = rect

            ' NAS 5.2 Column Grouping
            ' We now show a scroll bar for scrolling through the groups if more than one
            ' group is shown. Just skip the scroll bar's height at the bottom to prevent overlapping the
            ' scroll bar.
            '
            descriptorRect.Height -= view.ColumnGroupScrollBarHeight


            Dim curDescriptorLastPosition As Integer = 0

            If view.AdditionalTimeZoneVisible Then

                ' Both columns share one type and are extracted in turn. Initialize resets the
                ' flag because a reused element may have been the other column.
                Dim descriptorAreaAdditionalTimeZoneElement As TimeSlotDescriptorAreaUIElement = CType(UIElement.ExtractExistingElement(children, GetType(TimeSlotDescriptorAreaUIElement), True), TimeSlotDescriptorAreaUIElement)
                ' BR23296
                ' Added AdditionalTimeZone id to the time slot descriptor area element.
                '
                If descriptorAreaAdditionalTimeZoneElement Is Nothing Then
                    descriptorAreaAdditionalTimeZoneElement = New TimeSlotDescriptorAreaUIElement(Me, False)
                Else
                    descriptorAreaAdditionalTimeZoneElement.Initialize(False)
                End If

                descriptorRect.Width = descriptorAreaWidth
                descriptorAreaAdditionalTimeZoneElement.Rect = descriptorRect

                ' Add it's children
                Me.ChildElements.Add(descriptorAreaAdditionalTimeZoneElement)

                ' The main column starts right after the additional one, or at 0 when there is
                ' none.
                curDescriptorLastPosition = descriptorAreaWidth

            End If

            Dim descriptorAreaElement As TimeSlotDescriptorAreaUIElement = CType(UIElement.ExtractExistingElement(children, GetType(TimeSlotDescriptorAreaUIElement), True), TimeSlotDescriptorAreaUIElement)

            ' BR23296
            ' Added AdditionalTimeZone id to the time slot descriptor area element.
            '
            If descriptorAreaElement Is Nothing Then
                descriptorAreaElement = New TimeSlotDescriptorAreaUIElement(Me, True)
            Else
                descriptorAreaElement.Initialize(True)
            End If
            descriptorRect.X = rect.X + curDescriptorLastPosition
            descriptorRect.Width = descriptorAreaWidth
            descriptorAreaElement.Rect = descriptorRect

            ' Add it's children
            Me.ChildElements.Add(descriptorAreaElement)

        End Sub


#End Region 'PositionChildElements

#End Region 'Overridden Methods

#Region "Properties"

#Region "DayView"
        Friend ReadOnly Property DayView() As UltraDayView
            Get
                Return CType(Me.Control, UltraDayView)
            End Get
        End Property

#End Region 'DayView

#End Region 'Properties

    End Class

End Namespace
