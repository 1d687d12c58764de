' Lays out one appointment entry of the calendar details print style from a CalendarDetailItem.
' The entry element places the time range at the top left and the appointment info in a right-hand
' column of the same header row, then puts the description in that right-hand column below the
' header. The three text elements are created lazily once and reused, with text and rects reset on
' each layout. Each resolves its appearance through the print control's document: the time and
' info texts share the header appearance, and the description uses the description appearance.
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinSchedule

Namespace Infragistics.Win.UltraWinSchedule.Printing

    ''' <summary>
    ''' Description text; wraps over several lines inside the rect the parent assigns.
    ''' </summary>
    Public Class CalendarDetailsAppointmentDetailsUIElement
        Inherits TextUIElement

        Public Sub New(ByVal parent As CalendarDetailsAppointmentUIElement)
            MyBase.New(parent, String.Empty)

            Me.WrapText = True
            Me.MultiLine = True
        End Sub

        Private ReadOnly Property PrintControl() As UltraSchedulePrintControl
            Get
                Return TryCast(Me.Control, UltraSchedulePrintControl)
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.PrintControl.PrintDocument.ResolveCalDetailApptDescAppearance(appearance, requestedProps)
        End Sub
    End Class


    ''' <summary>
    ''' Appointment info text in the header row; wraps like the description but shares the header
    ''' appearance with the time text.
    ''' </summary>
    Public Class CalendarDetailsAppointmentInfoUIElement
        Inherits TextUIElement

        Public Sub New(ByVal parent As CalendarDetailsAppointmentUIElement)
            MyBase.New(parent, String.Empty)

            Me.WrapText = True
            Me.MultiLine = True
        End Sub

        Private ReadOnly Property PrintControl() As UltraSchedulePrintControl
            Get
                Return TryCast(Me.Control, UltraSchedulePrintControl)
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.PrintControl.PrintDocument.ResolveCalDetailApptHeaderAppearance(appearance, requestedProps)
        End Sub
    End Class


    ''' <summary>
    ''' Time range text; unlike the other two it does not set WrapText or MultiLine.
    ''' </summary>
    Public Class CalendarDetailsAppointmentTimeUIElement
        Inherits TextUIElement

        Public Sub New(ByVal parent As CalendarDetailsAppointmentUIElement)
            MyBase.New(parent, String.Empty)
        End Sub

        Private ReadOnly Property PrintControl() As UltraSchedulePrintControl
            Get
                Return TryCast(Me.Control, UltraSchedulePrintControl)
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.PrintControl.PrintDocument.ResolveCalDetailApptHeaderAppearance(appearance, requestedProps)
        End Sub
    End Class


    Public Class CalendarDetailsAppointmentUIElement
        Inherits UIElement

        Private _calendarDetail As CalendarDetailItem
        Private _timeElement As CalendarDetailsAppointmentTimeUIElement
        Private _infoElement As CalendarDetailsAppointmentInfoUIElement
        Private _detailsElement As CalendarDetailsAppointmentDetailsUIElement

        Friend Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub


        ''' <summary>
        ''' Nothing until CalendarDetail has been assigned.
        ''' </summary>
        Public ReadOnly Property Appointment() As Appointment
            Get
                Dim detail As CalendarDetailItem = Me._calendarDetail

                If detail IsNot Nothing Then
                    Return detail.Appointment
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Friend Property CalendarDetail() As CalendarDetailItem
            Get
                Return Me._calendarDetail
            End Get
            Set(ByVal value As CalendarDetailItem)
                Me._calendarDetail = value
            End Set
        End Property

        Private ReadOnly Property TimeElement() As CalendarDetailsAppointmentTimeUIElement
            Get
                If Me._timeElement Is Nothing Then
                    Me._timeElement = New CalendarDetailsAppointmentTimeUIElement(Me)
                End If

                Return Me._timeElement
            End Get
        End Property

        Private ReadOnly Property InfoElement() As CalendarDetailsAppointmentInfoUIElement
            Get
                If Me._infoElement Is Nothing Then
                    Me._infoElement = New CalendarDetailsAppointmentInfoUIElement(Me)
                End If

                Return Me._infoElement
            End Get
        End Property

        Private ReadOnly Property DetailsElement() As CalendarDetailsAppointmentDetailsUIElement
            Get
                If Me._detailsElement Is Nothing Then
                    Me._detailsElement = New CalendarDetailsAppointmentDetailsUIElement(Me)
                End If

                Return Me._detailsElement
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()

            Dim detail As CalendarDetailItem = Me.CalendarDetail
            ' Without a detail item the element is left with no children.
            If detail Is Nothing Then
                Exit Sub
            End If

            Dim clientRect As Rectangle = Me.RectInsideBorders
            ' Width left for the right column after the time range and a 2-pixel gap. For a client
            ' rect 200 wide at X=10 with a time width of 50 this is 148, so the time text spans 10
            ' to 60 and the info and details start at 62.
            Dim rightColumnWidth As Integer = clientRect.Width - detail.AppointmentTimeRangeWidth - 2

            ' The header row is shown only when both header texts exist and there is header
            ' height; otherwise the details start at the top of the client rect.
            If detail.TimeRange IsNot Nothing AndAlso detail.AppointmentInfo IsNot Nothing AndAlso detail.AppointmentHeaderHeight > 0 Then
                ' Setup the time element
                Dim timeUIElement As CalendarDetailsAppointmentTimeUIElement = Me.TimeElement
                timeUIElement.Text = detail.TimeRange
                timeUIElement.Rect = New Rectangle(clientRect.X, clientRect.Y, detail.AppointmentTimeRangeWidth, detail.AppointmentHeaderHeight)

                Me.ChildElements.Add(timeUIElement)

                ' Setup the info element
                Dim infoUIElement As CalendarDetailsAppointmentInfoUIElement = Me.InfoElement
                infoUIElement.Text = detail.AppointmentInfo
                ' X is the client's right edge minus the column width, which leaves the 2-pixel
                ' gap after the time text.
                infoUIElement.Rect = New Rectangle(clientRect.Right - rightColumnWidth, clientRect.Y, rightColumnWidth, detail.AppointmentHeaderHeight)

                Me.ChildElements.Add(infoUIElement)

                ' Adjust the client rect to account for the header area
                clientRect.Height -= detail.AppointmentHeaderHeight + 2
                ' With a header height of 20, a client rect at Y=0 of height 100 becomes Y=22 with
                ' height 78 for the details, leaving a 2-pixel gap under the header.
                clientRect.Y += detail.AppointmentHeaderHeight + 2
            End If

            ' Setup the details element
            If detail.AppointmentDetailsHeight > 0 Then
                ' Details are skipped when the item reports no details height; when shown they
                ' fill all remaining height in the right column.
                Dim detailsUIElement As CalendarDetailsAppointmentDetailsUIElement = Me.DetailsElement
                detailsUIElement.Text = detail.Description
                detailsUIElement.Rect = New Rectangle(clientRect.Right - rightColumnWidth, clientRect.Y, rightColumnWidth, clientRect.Height)

                Me.ChildElements.Add(detailsUIElement)
            End If
        End Sub
    End Class
End Namespace
