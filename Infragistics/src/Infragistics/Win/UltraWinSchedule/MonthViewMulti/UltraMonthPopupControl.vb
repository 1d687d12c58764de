#Region "Imports"
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Win
Imports Infragistics.Shared

#End Region ' Imports

#Region "Disabled Member Warnings"

#End Region ' Disabled Member Warnings

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

#Region "UltraMonthPopupControl Class"

    ''' <summary>
    ''' A class used to display the months in a scrollable list when clicking the month button.
    ''' </summary>
    <ToolboxItem(False)> _
    Public Class UltraMonthPopupControl

        Inherits UltraControlBase

        Implements IUIElementTextProvider
        Implements IUIElementProvider

#Region "Private Constants"

        ''' <summary>
        ''' Number of month rows the popup shows. GetRequiredSize multiplies the item height by it,
        ''' and the scroll limit checks the month at offset ItemCount - 1 from the top row.
        ''' </summary>
        Private Const _itemCount As Integer = 7
        Private Const middleItem As Integer = 3
        ''' <summary>
        ''' Used on both sides of the caption in GetItemSize, adding 10 to the item width, and as
        ''' the horizontal text padding in GetTextPadding.
        ''' </summary>
        Private Const monthCaptionPadding As Integer = 5

#End Region ' Private Constants

#Region "Private Member Variables"

        ' SubObjects
        Private _minDate As DateTime
        Private _maxDate As DateTime

        ' UI Element
        Private _controlUIElement As MonthPopupControlUIElement = Nothing

        ' Owing control
        Private _monthViewMulti As UltraMonthViewMultiBase = Nothing
        Private _originalVisibleMonthIndex As Integer = 0
        ''' <summary>
        ''' Only the year and month of these two bounds are compared. With the defaults, every month
        ''' the popup can reach is allowed.
        ''' </summary>
        Private _firstAllowedMonth As DateTime = DateTime.MinValue
        Private _lastAllowedMonth As DateTime = DateTime.MaxValue
        ''' <summary>
        ''' Month shown in the top row. Every item's text, enabled state and selected month is
        ''' derived from it plus the item index.
        ''' </summary>
        Private firstVisibleMonth As DateTime = DateTime.Today

        ' Control state
        Private timer As System.Windows.Forms.Timer = Nothing
        ''' <summary>
        ''' True when the pointer is above the popup, which makes each tick scroll to earlier
        ''' months.
        ''' </summary>
        Private aboveControl As Boolean = True
        ''' <summary>
        ''' Lets StartTimer tell a running timer from a stopped one with the same interval.
        ''' </summary>
        Private timerStarted As Boolean = False
        ''' <summary>
        ''' Stays at its last value when a release is not over an item. It becomes Nothing when the
        ''' item under the pointer is outside the allowed months.
        ''' </summary>
        Private _selectedMonth As Month = Nothing

#End Region ' Private Member Variables

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="UltraMonthPopupControl" /> class.
        ''' </summary>
        ''' <param name="owningControl">Control that owns this instance.</param>
        ''' <exception cref="System.ArgumentNullException">If <paramref name="owningControl"/> is <c>null</c>.</exception>
        Friend Sub New(ByVal owningControl As UltraMonthViewMultiBase)

            ' The owner supplies fonts, appearances, captions and calendar info, so it is
            ' required.
            If owningControl Is Nothing Then
                Throw New ArgumentNullException()
            End If
            Me._monthViewMulti = owningControl
        End Sub

#End Region ' Constructor

#Region "Protected Methods"

        ''' <summary>
        ''' Called when the mouse button is clicked.
        ''' </summary>
        ''' <param name="e">A MouseEventArgs that contains the event data.</param>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)

            ' Close the popup before firing any events.
            Me.ClosePopup()

            ' The hit test uses client coordinates. With the mouse captured, a release outside the
            ' popup still arrives here but finds no item.
            Dim popupItemUIElement As MonthPopupItemUIElement = TryCast(Me.ControlUIElement.ElementFromPoint(New Point(e.X, e.Y)), MonthPopupItemUIElement)
            If popupItemUIElement IsNot Nothing Then
                ' A month outside the allowed range yields Nothing here, so clicking a disabled
                ' item clears the selection.
                Me._selectedMonth = Me.GetMonthFromIndex(popupItemUIElement.Index)
            End If

            ' Runs only after SelectedMonth has been updated for this release.
            Me.MonthViewMulti.CloseMonthPopup()

        End Sub

        ''' <summary>
        ''' Called when the mouse is moved.
        ''' </summary>
        ''' <param name="e">A MouseEventArgs that contains the event data.</param>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)

            MyBase.OnMouseMove(e)

            ' If the mouse is over this control then we shouldn't do anything
            If Me.IsMouseOverControl Then
                Me.EndTimer()
                Return
            End If

            ' Get the distance of the mouse from the top/bottom of the control.
            '
            Dim distanceY As Int32 = Me.GetDistanceYFromControl

            ' If the mouse is directly above or below the control then make sure
            ' the timer isn't running, the mouse should also be over this control.
            '
            If 0 = distanceY Then
                Me.EndTimer()
                Return
            End If

            ' Determine the orientation in which the control will scroll.
            '
            Me.aboveControl = 0 < distanceY
            distanceY = Math.Abs(distanceY)

            ' Get the intervals at which the timer will execute based on the distance
            ' of the mouse from the the control.
            '
            Dim timerInt As Int32 = 500
            ' The farther the pointer is from the popup, the shorter the interval and the faster
            ' the scroll. For example, 40 px gives a 50 ms tick and 3 px gives 500 ms.
            If 35 < distanceY Then
                timerInt = 50
            ElseIf 25 < distanceY Then
                timerInt = 75
            ElseIf 15 < distanceY Then
                timerInt = 125
            ElseIf 5 < distanceY Then
                timerInt = 250
            Else
                timerInt = 500
            End If


            ' Start the timer.
            Me.StartTimer(timerInt)

        End Sub

#End Region ' Protected Methods

#Region "Private Methods"

#Region "Methods used for timer events"

        ' Gets the smallest distance of the mouse from the top
        ' or the bottom of the popup.
        Private Function GetDistanceYFromControl() As Int32

            'Convert the control's coordinates to screen.
            Dim controlRect As Rectangle = Me.ClientRectangle
            ' MousePosition is in screen coordinates, so the client rectangle is converted before
            ' comparing.
            controlRect = Me.RectangleToScreen(controlRect)

            ' Get the current location of the mouse in Screen coordinates
            ' Simply use Control.MousePosition to get it in screen coordinates.
            '		
            Dim ptMousePos As Point = MousePosition

            ' Return immediately if the control contains the current mouse
            ' position or if the mouse is directly above or below the control.
            '
            If controlRect.Contains(ptMousePos) OrElse _
            (controlRect.Y <= ptMousePos.Y AndAlso controlRect.Bottom >= ptMousePos.Y) Then
                ' Any pointer inside the popup's vertical band returns 0, even when it is left or
                ' right of the popup, so horizontal movement alone never scrolls.
                Return 0
            End If
            If controlRect.Y > ptMousePos.Y Then
                ' Above the popup the result is positive, e.g. top 200 and pointer at 180 gives
                ' 20.
                Return (controlRect.Y - ptMousePos.Y)
            End If

            ' Below the popup the result is negative, e.g. bottom 300 and pointer at 320 gives
            ' -20.
            Return (controlRect.Bottom - ptMousePos.Y)

        End Function

        Private Function IsMouseOverControl() As Boolean

            'Convert the control's coordinates to screen.
            Dim controlRect As Rectangle = Me.ClientRectangle
            controlRect = Me.RectangleToScreen(controlRect)

            ' Get the current location of the mouse in Screen coordinates
            ' Simply use Control.MousePosition to get it in screen coordinates.
            '		
            Dim ptMousePos As Point = MousePosition

            Return controlRect.Contains(ptMousePos)

        End Function

        Private Sub StartTimer(ByVal interval As Int32)

            ' The timer is created on first use, and its Tick handler is attached only that once.
            If timer Is Nothing Then
                timer = Utilities.CreateTimer
                AddHandler timer.Tick, AddressOf Me.OnTimerElapsed
            ElseIf timer.Interval = interval AndAlso Me.timerStarted Then
                Return
            End If
            timer.Interval = interval
            timer.Start()
            Me.timerStarted = True

        End Sub

        Private Sub EndTimer()

            ' Nothing to stop if scrolling never started.
            If Me.timer Is Nothing Then
                Return
            End If

            Me.timer.Stop()
            timerStarted = False

        End Sub

        Private Sub OnTimerElapsed(ByVal sender As Object, ByVal e As EventArgs)

            Dim ptMousePos As Point = MousePosition

            ' Each tick scrolls by exactly one month.
            Dim newMonth As DateTime = Me.firstVisibleMonth.AddMonths(If(Me.aboveControl, -1, 1))
            ' Bottom row after the scroll. For example, if the new top row is April, this is
            ' October (April + 6).
            Dim lastMonth As DateTime = newMonth.AddMonths(Me.ItemCount - 1)

            ' Make sure the next month/year is allowed
            If Me.aboveControl AndAlso Me.IsBeforeFirst(newMonth) Then
                Return
            ElseIf Not Me.aboveControl AndAlso Me.IsAfterLast(lastMonth) Then
                Return
            End If

            ' Scroll the the requested direction.
            Me.firstVisibleMonth = newMonth

            ' Only a repaint is needed, because item text and enabled state are recomputed from
            ' firstVisibleMonth when drawn.
            Me.ControlUIElement.Invalidate()

        End Sub

        Private Function IsBeforeFirst(ByVal [date] As DateTime) As Boolean
            ' Year and month only; day and time are ignored, so any date inside the first allowed
            ' month counts as allowed.
            Return [date].Year < Me._firstAllowedMonth.Year OrElse _
                [date].Year = Me._firstAllowedMonth.Year AndAlso [date].Month < Me._firstAllowedMonth.Month
        End Function

        Private Function IsAfterLast(ByVal [date] As DateTime) As Boolean
            Return [date].Year > Me._lastAllowedMonth.Year OrElse _
                [date].Year = Me._lastAllowedMonth.Year AndAlso [date].Month > Me._lastAllowedMonth.Month
        End Function

#End Region ' Methods used for timer events

        ' Gets the Month object for the MonthPopupItemUIElement with the given index
        Private Function GetMonthFromIndex(ByVal index As Integer) As Month

            ' Index 0 is the top row. For example, index 2 with November at the top gives January
            ' of the following year.
            Dim monthDate As DateTime = Me.GetMonthDateFromIndex(index)

            ' Return if the month is before or after being allowed.
            If Me.IsBeforeFirst(monthDate) OrElse Me.IsAfterLast(monthDate) Then
                Return Nothing
            End If

            Dim addMonthDate As DateTime = Me._monthViewMulti.AddMonths(Me.firstVisibleMonth.Month, _
                    Me.firstVisibleMonth.Year, index)

            ' Return the month with the requested month and year.
            Return Me.MonthViewMulti.CalendarInfo.GetMonth(addMonthDate)

        End Function

        Private Function GetMonthDateFromIndex(ByVal index As Integer) As DateTime

            Return Me.firstVisibleMonth.AddMonths(index)

        End Function

        ''' <summary>
        ''' Order matters. Popup appearance is applied first, centered alignment only where still
        ''' unset, and the calendar's font last. Each resolved flag is cleared from requestedProps
        ''' so later steps do not override it.
        ''' </summary>
        Private Sub ResolveMonthPopupItemAppearance(ByRef appearance As AppearanceData, _
            ByRef requestedProps As AppearancePropFlags, ByVal selected As Boolean, ByVal enabled As Boolean)

            ' Get the properties from the monthviewmulti's popup.
            Me.MonthViewMulti.ResolveMonthPopupAppearance(appearance, requestedProps)

            ' Always use centered align if we're in the popup.
            '
            If (CLng(requestedProps) And CLng(AppearancePropFlags.TextHAlign)) > 0 AndAlso _
                    Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appearance.TextHAlign = HAlign.Center
                ' Clearing the flag marks alignment as resolved for the caller.
                requestedProps = CType(CLng(requestedProps) And Not CLng(AppearancePropFlags.TextHAlign), AppearancePropFlags)
            End If

            If (CLng(requestedProps) And CLng(AppearancePropFlags.TextVAlign)) > 0 AndAlso _
                    Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appearance.TextVAlign = VAlign.Middle
                requestedProps = CType(CLng(requestedProps) And Not CLng(AppearancePropFlags.TextVAlign), AppearancePropFlags)
            End If

            ' Get the font from the calendar info.
            Dim dateProps As AppearancePropFlags = AppearancePropFlags.FontData And requestedProps
            ' Only the font flags that were requested are passed to the calendar appearance, and
            ' they are removed from what remains requested.
            requestedProps = CType(CLng(requestedProps) And Not CLng(dateProps), AppearancePropFlags)
            Me.MonthViewMulti.ResolveCalendarAppearance(appearance, dateProps)

            ' Invert the foreground and background if we're selected.
            If (selected) Then
                ' Callers pass the hover state as selected. A hovered enabled item shows inverted
                ' colors, while a hovered disabled item keeps its normal colors.
                If (enabled) Then
                    ' Invert the foreground and background if we're selected.
                    Dim tempColor As Color = appearance.ForeColor
                    appearance.ForeColor = appearance.BackColor
                    appearance.BackColor = tempColor
                End If
            End If

        End Sub

        ' Gets the size of items in this control
        Friend Function GetItemSize() As Size

            Dim tempFont As Font = Nothing
            Dim font As Font = Me.MonthViewMulti.Font

            Dim structAppearance As AppearanceData = New AppearanceData()
            ' Resolves as an unselected, enabled item, so the measured size matches how items are
            ' drawn.
            Dim appPropFlags As AppearancePropFlags = AppearancePropFlags.AllRender

            Me.ResolveMonthPopupItemAppearance(structAppearance, appPropFlags, False, True)
            ' CreateFont may return Nothing when the appearance sets no font data; the owner's
            ' font is then used. A created font is disposed after measuring.
            tempFont = structAppearance.CreateFont(font)

            If tempFont IsNot Nothing Then
                font = tempFont
            End If

            ' Must be paired with ReleaseCachedGraphics below.
            Dim graphics As Graphics = Me.MonthViewMulti.GetCachedGraphics()

            Dim maxHeight As Integer = 0
            Dim maxWidth As Integer = 0

            Dim monthText As String
            Dim textSize As Size

            For Each month As MonthOfYear In Me._monthViewMulti.CalendarInfo.MonthsOfYear
                ' Every month name is measured with one fixed year, so the item width does not
                ' depend on which year is displayed.
                monthText = Me._monthViewMulti.GetMonthCaption(month, 8888)

                textSize = System.Drawing.Size.Ceiling(DrawUtility.MeasureString(graphics, monthText, font))
                maxHeight = Math.Max(textSize.Height, maxHeight)
                maxWidth = Math.Max(textSize.Width, maxWidth)
            Next month

            If tempFont IsNot Nothing Then
                tempFont.Dispose()
            End If

            Me.MonthViewMulti.ReleaseCachedGraphics(graphics)

            ' Padding applies to the width only. For example, a widest caption of 60 px gives an
            ' item 70 px wide at the text height.
            Return New Size(maxWidth + monthCaptionPadding * 2, maxHeight)

        End Function

#Region "Property Accessors"

#Region "ControlUIElement"

        ' ControlUIElement
        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                ' Created on first access and then reused.
                If Me._controlUIElement Is Nothing Then
                    Me._controlUIElement = New MonthPopupControlUIElement(Me)
                End If
                Return Me._controlUIElement
            End Get
        End Property

#End Region ' ControlUIElement

#Region "SelectedMonth"

        ''' <summary>
        ''' Returns the Month selected from the popup.
        ''' </summary>
        Public ReadOnly Property SelectedMonth() As Month
            Get
                Return Me._selectedMonth
            End Get
        End Property

#End Region ' SelectedMonth

#Region "MinDate"

        ''' <summary>
        ''' Returns the minimum date 
        ''' </summary>
        Public ReadOnly Property MinDate() As DateTime
            Get
                Return Me._minDate
            End Get
        End Property

#End Region ' MinDate

#Region "MaxDate"

        ''' <summary>
        ''' Returns the maximum date
        ''' </summary>
        Public ReadOnly Property MaxDate() As DateTime
            Get
                Return Me._maxDate
            End Get
        End Property

#End Region ' MaxDate

#Region "FirstAllowedMonth"

        ''' <summary>
        ''' Returns the first month that may be selected in the control.
        ''' </summary>
        Public ReadOnly Property FirstAllowedMonth() As Month
            Get
                ' Returns Nothing when there is no owner or calendar info to build the month from.
                If Me._monthViewMulti Is Nothing OrElse Me._monthViewMulti.CalendarInfo Is Nothing Then
                    Return Nothing
                End If
                Return Me._monthViewMulti.CalendarInfo.GetMonth(Me._firstAllowedMonth.Month, Me._firstAllowedMonth.Year)
            End Get
        End Property

#End Region ' FirstAllowedMonth

#Region "LastAllowedMonth"

        ''' <summary>
        ''' Returns the last month that may be selected in the control.
        ''' </summary>
        Public ReadOnly Property LastAllowedMonth() As Month
            Get
                If Me._monthViewMulti Is Nothing OrElse Me._monthViewMulti.CalendarInfo Is Nothing Then
                    Return Nothing
                End If
                Return Me._monthViewMulti.CalendarInfo.GetMonth(Me._lastAllowedMonth.Month, Me._lastAllowedMonth.Year)
            End Get
        End Property

#End Region ' LastAllowedMonth

#Region "ItemCount"

        ''' <summary>
        ''' Returns the # of items that are shown in the month list. Defaults to <c>7</c>.
        ''' </summary>
        Public ReadOnly Property ItemCount() As Integer
            Get
                Return _itemCount
            End Get
        End Property

#End Region ' ItemCount

#Region "OriginalVisibleMonthIndex"

        ''' <summary>
        ''' Returns the original index of the visible month when the popupcontrol was shown.
        ''' </summary>
        Public ReadOnly Property OriginalVisibleMonthIndex() As Integer
            Get
                Return Me._originalVisibleMonthIndex
            End Get
        End Property

#End Region ' OriginalVisibleMonthIndex

#Region "MonthViewMulti"

        ''' <summary>
        ''' Returns the monthpopupcontrol's owning control.
        ''' </summary>
        Public ReadOnly Property MonthViewMulti() As UltraMonthViewMultiBase
            Get
                Return Me._monthViewMulti
            End Get
        End Property

#End Region 'MonthViewMulti

#End Region ' Property Accessors

#End Region ' Private Methods

#Region "Public Methods"

        ''' <summary>
        ''' Closes the popup control.
        ''' </summary>
        Public Sub ClosePopup()

            ' ----------------------------------------------------------------
            ' Releasing the capture may fail when the child element cannot be
            ' verified while the popup is closed and the parent element is not
            ' yet verified. The try-catch block simply ignores that failure.
            '
            Try

                Me.Capture = False
            Catch

                ' Do Nothing.
            End Try

            ' Kill the timer.
            Me.EndTimer()

        End Sub

        ''' <summary>
        ''' Causes the popup control to begin processing its input.
        ''' </summary>
        Public Sub ShowPopup()

            ' If the mouse is over this control then we shouldn't do anything
            If Me.IsMouseOverControl OrElse Me.GetDistanceYFromControl = 0 Then
                ' If the pointer is already over the popup or level with it, no auto-scroll runs
                ' at open.
                Me.EndTimer()
            End If

            Try
                ' The permission is asserted before capturing the mouse. Any failure of the assert
                ' or the capture is swallowed, and the popup then stays open without capture.
                Dim permission As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                permission.Assert()

                ' Capture all mouse down messages so that we can detect
                ' mouse down messages outside this control.
                Me.Capture = True

            Catch

            End Try

        End Sub

        Public Function GetRequiredSize() As Size

            Dim itemSize As Size = Me.GetItemSize()
            ' For example, items of 70 x 20 give an inner size of 70 x 140, to which the popup
            ' border is added.
            Dim innerSize As Size = New Size(itemSize.Width, itemSize.Height * Me.ItemCount)

            ' Uses the same resolved popup border style that MonthPopupControlUIElement draws.
            Dim borderWidth As Size = Me._monthViewMulti.MonthSizeInfo.BorderWidth(Me.MonthViewMulti.BorderStyleMonthPopupResolved, False)
            Return New Size(innerSize.Width + borderWidth.Width, innerSize.Height + borderWidth.Height)

        End Function

#End Region ' Public Methods

#Region "IUIElementProvider"

#Region "GetBorderStyle"

        Private Function GetBorderStyle(ByVal element As UIElement) As UIElementBorderStyle Implements IUIElementProvider.GetBorderStyle

            Return UIElementBorderStyle.None

        End Function

#End Region ' GetBorderStyle

#Region "GetBorderSides"

        Private Function GetBorderSides(ByVal element As UIElement) As Border3DSide Implements IUIElementProvider.GetBorderSides

            Return CType(0, Border3DSide)

        End Function

#End Region ' GetBorderSides

#Region "GetCursor"

        Private Function GetCursor(ByVal element As UIElement) As Cursor Implements IUIElementProvider.GetCursor

            Return Cursors.Default

        End Function

#End Region ' GetCursor

#Region "InitElementAppearance"

        Private Sub InitElementAppearance(ByVal element As UIElement, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements IUIElementProvider.InitElementAppearance

            Dim popupItemUIElement As MonthPopupItemUIElement = TryCast(element, MonthPopupItemUIElement)
            Dim date1 As DateTime = Me.GetMonthDateFromIndex(popupItemUIElement.Index)
            ' Enabled is recomputed on each appearance pass, so items that scroll into or out of
            ' the allowed range update without a new layout.
            element.Enabled = Not Me.IsBeforeFirst(date1) AndAlso Not Me.IsAfterLast(date1)

            ' Hover is passed as the selected state, which drives the color inversion.
            Me.ResolveMonthPopupItemAppearance(appearance, requestedProps, popupItemUIElement.IsMouseOver, element.Enabled)

        End Sub

#End Region ' InitElementAppearance

#End Region ' IUIElementProvider

#Region "IUIElementTextProvider"


#Region "GetText"

        Private Function GetText(ByVal element As DependentTextUIElement) As String Implements IUIElementTextProvider.GetText

            Dim popupItemElement As MonthPopupItemUIElement = TryCast(element, MonthPopupItemUIElement)
            ' Elements other than month items get no text.
            If popupItemElement Is Nothing Then
                Return String.Empty
            End If

            Dim date1 As DateTime = Me.GetMonthDateFromIndex(popupItemElement.Index)

            Return Me._monthViewMulti.GetMonthCaption(Me.MonthViewMulti.CalendarInfo.MonthsOfYear(date1.Month), date1.Year)

        End Function

#End Region ' GetText

#Region "IsMultiLine"

        Private Function IsMultiLine(ByVal element As DependentTextUIElement) As Boolean Implements IUIElementTextProvider.IsMultiLine

            Return False

        End Function

#End Region ' IsMultiLine

#Region "WrapText"

        Private Function WrapText(ByVal element As DependentTextUIElement) As Boolean Implements IUIElementTextProvider.WrapText

            ' Follows IsMultiLine, so captions never wrap.
            Return CType(Me, IUIElementTextProvider).IsMultiLine(element)

        End Function

#End Region ' WrapText

#Region "GetTextPadding"

        Private Sub GetTextPadding(ByVal element As DependentTextUIElement, ByRef padding As System.Drawing.Size) Implements IUIElementTextProvider.GetTextPadding

            ' Only horizontal padding, matching the doubled padding added to the width in
            ' GetItemSize.
            padding.Width = UltraMonthPopupControl.monthCaptionPadding

        End Sub

#End Region ' GetTextPadding

#Region "AdjustTextDisplayRect"

        Private Sub AdjustTextDisplayRect(ByVal element As DependentTextUIElement, ByRef displayRect As System.Drawing.Rectangle) Implements IUIElementTextProvider.AdjustTextDisplayRect

        End Sub

#End Region ' AdjustTextDisplayRect

#Region "IsVertical"

        Private Function IsVertical(ByVal element As DependentTextUIElement) As Boolean Implements IUIElementTextProvider.IsVertical

            Return False

        End Function

#End Region ' IsVertical

#Region "HotkeyPrefix"

        Private Function HotkeyPrefix(ByVal element As DependentTextUIElement) As System.Drawing.Text.HotkeyPrefix Implements IUIElementTextProvider.HotkeyPrefix

            Return System.Drawing.Text.HotkeyPrefix.None

        End Function

#End Region ' HotkeyPrefix

#End Region ' IUIElementTextProvider

    End Class

#End Region ' UltraMonthPopupControl Class

#Region "MonthPopupControlUIElement Class"

    Public Class MonthPopupControlUIElement

        Inherits ControlUIElementBase

#Region "Constructor"

        Public Sub New(ByVal owningControl As UltraMonthPopupControl)

            MyBase.New(owningControl, owningControl)

        End Sub

#End Region ' Constructor

#Region "MonthPopupControl"

        Public ReadOnly Property MonthPopupControl() As UltraMonthPopupControl
            Get
                Return CType(Me.UltraControl, UltraMonthPopupControl)
            End Get
        End Property

#End Region ' MonthPopupControl

#Region "BorderStyle"

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.MonthPopupControl.MonthViewMulti.BorderStyleMonthPopupResolved
            End Get
        End Property

#End Region ' BorderStyle

#Region "InitAppearance"

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            Me.MonthPopupControl.MonthViewMulti.ResolveMonthPopupAppearance(appearance, requestedProps)

        End Sub

#End Region ' InitAppearance

#Region "PositionChildElements"

        Protected Overrides Sub PositionChildElements()

            ' The old children are detached so matching item elements can be pulled out and
            ' reused. Elements that are not reused are dropped with the old collection.
            Dim oldElements As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing

            Dim rect As Rectangle = Me.RectInsideBorders
            Dim itemCount As Integer = Me.MonthPopupControl.ItemCount
            Dim itemSize As Size = Me.MonthPopupControl.GetItemSize()

            ' Iterate through each item and create an element for it.
            For index As Integer = 0 To itemCount - 1

                ' See if we have an old element to base off of.
                Dim monthElement As MonthPopupItemUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(MonthPopupItemUIElement), True), MonthPopupItemUIElement)

                ' Disposed elements cannot be reused, so a new one is created instead.
                If monthElement Is Nothing OrElse monthElement.Disposed Then
                    monthElement = New MonthPopupItemUIElement(Me, Me.MonthPopupControl, index)
                Else
                    ' Rebinds a reused element to its new row index.
                    monthElement.Reset(index)
                End If

                ' Items are stacked from the top of the inner rect at a uniform size, so ItemCount
                ' rows fill the height computed by GetRequiredSize.
                monthElement.Rect = New Rectangle(rect.Location, itemSize)
                rect.Y += itemSize.Height

                Me.ChildElements.Add(monthElement)
            Next index

        End Sub

#End Region 'PositionChildElements

    End Class

#End Region ' MonthPopupControlUIElement Class

End Namespace
