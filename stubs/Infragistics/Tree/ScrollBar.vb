' Stand-in for the control vendor's scroll bar pieces that are not in the code base (Infragistics.Win.UltraWinScrollBar):
' the scroll bar's elements (arrows, min/max buttons, track, page areas, thumb), the control element, the
' property and event ids, the event manager, the key mappings, the context menu, the focus caret, the look's
' type converter and the designer. Written from the callers in Infragistics (UltraScrollBar, ScrollBarInfo, ScrollBarLook);
' only the members they use. The elements paint plainly; the scrolling itself is ScrollBarInfo's.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinScrollBar

    Public Enum ScrollBarPropertyIds
        Appearance
        AppearanceHorizontal
        AppearanceVertical
        Appearances
        AutoDisable
        AutoRepeatDelay
        AutoSize
        ButtonAppearance
        ButtonAppearanceHorizontal
        ButtonAppearanceVertical
        ButtonStyle
        CancelScroll
        Enabled
        LargeChange
        Maximum
        MinMaxButtonsVisible
        Minimum
        NonAutoSize
        Orientation
        PriorityScrolling
        RightToLeft
        ScrollBarArrowStyle
        ScrollBarLook
        ShowsFocus
        SmallChange
        ThumbAppearance
        ThumbAppearanceHorizontal
        ThumbAppearanceVertical
        ThumbRect
        ThumbReposition
        TrackAppearance
        TrackAppearanceHorizontal
        TrackAppearanceVertical
        UseDefaultContextMenu
        Value
        Visible
    End Enum

    Public Enum UltraScrollBarEventIds
        Scroll
        ValueChanged
        MouseEnterElement
        MouseLeaveElement
    End Enum

    ''' <summary>Which of the scroll bar's events are enabled or being raised.</summary>
    Public Class UltraScrollBarEventManager
        Inherits EventManagerBase

        Private ReadOnly _scrollBar As UltraScrollBar

        Public Sub New(ByVal scrollBar As UltraScrollBar)
            MyBase.New([Enum].GetValues(GetType(UltraScrollBarEventIds)).Length)
            Me._scrollBar = scrollBar
        End Sub

        Public Overloads Function InProgress(ByVal eventId As UltraScrollBarEventIds) As Boolean
            Return MyBase.InProgress(CInt(eventId))
        End Function

        Public Overloads Function IsEnabled(ByVal eventId As UltraScrollBarEventIds) As Boolean
            Return MyBase.IsEnabled(CInt(eventId))
        End Function

        Public Overloads Sub SetEnabled(ByVal eventId As UltraScrollBarEventIds, ByVal enabled As Boolean)
            MyBase.SetEnabled(CInt(eventId), enabled)
        End Sub

        ''' <summary>An event may be raised when it is enabled and not already being raised.</summary>
        Public Function CanFireEvent(ByVal eventId As UltraScrollBarEventIds) As Boolean
            Return Me.IsEnabled(eventId) AndAlso Not Me.InProgress(eventId)
        End Function

        Public Overloads Sub IncrementInProgress(ByVal eventId As UltraScrollBarEventIds)
            MyBase.IncrementInProgress(CInt(eventId))
        End Sub

        Public Overloads Sub DecrementInProgress(ByVal eventId As UltraScrollBarEventIds)
            MyBase.DecrementInProgress(CInt(eventId))
        End Sub
    End Class

    Public Class ScrollBarKeyActionMapping
        Inherits KeyActionMappingBase

        Public Sub New(ByVal keyCode As Keys, ByVal actionCode As ScrollBarAction, ByVal stateDisallowed As ScrollBarState, ByVal stateRequired As ScrollBarState, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
            MyBase.New(keyCode, actionCode, stateDisallowed, stateRequired, specialKeysDisallowed, specialKeysRequired)
        End Sub
    End Class

    ''' <summary>The keys of a focused scroll bar: arrows step, page keys page, Home/End go to the ends.</summary>
    Public Class ScrollBarKeyActionMappings
        Inherits KeyActionMappingsBase

        Public Sub New()
            MyBase.New(12)
        End Sub

        Public Overrides Sub LoadDefaultMappings()
            Me.Add(New ScrollBarKeyActionMapping(Keys.Up, ScrollBarAction.SmallDecrement, ScrollBarState.ThumbDrag, ScrollBarState.Vertical, SpecialKeys.Alt, SpecialKeys.None))
            Me.Add(New ScrollBarKeyActionMapping(Keys.Down, ScrollBarAction.SmallIncrement, ScrollBarState.ThumbDrag, ScrollBarState.Vertical, SpecialKeys.Alt, SpecialKeys.None))
            Me.Add(New ScrollBarKeyActionMapping(Keys.Left, ScrollBarAction.SmallDecrement, ScrollBarState.ThumbDrag, ScrollBarState.Horizontal, SpecialKeys.Alt, SpecialKeys.None))
            Me.Add(New ScrollBarKeyActionMapping(Keys.Right, ScrollBarAction.SmallIncrement, ScrollBarState.ThumbDrag, ScrollBarState.Horizontal, SpecialKeys.Alt, SpecialKeys.None))
            Me.Add(New ScrollBarKeyActionMapping(Keys.PageUp, ScrollBarAction.LargeDecrement, ScrollBarState.ThumbDrag, 0, SpecialKeys.Alt, SpecialKeys.None))
            Me.Add(New ScrollBarKeyActionMapping(Keys.PageDown, ScrollBarAction.LargeIncrement, ScrollBarState.ThumbDrag, 0, SpecialKeys.Alt, SpecialKeys.None))
            Me.Add(New ScrollBarKeyActionMapping(Keys.Home, ScrollBarAction.First, ScrollBarState.ThumbDrag, 0, SpecialKeys.Alt, SpecialKeys.None))
            Me.Add(New ScrollBarKeyActionMapping(Keys.End, ScrollBarAction.Last, ScrollBarState.ThumbDrag, 0, SpecialKeys.Alt, SpecialKeys.None))
        End Sub

        Protected Overrides Function CreateActionStateMappingsCollection() As ActionStateMappingsCollection
            Return New ActionStateMappingsCollection(New ActionStateMapping() { _
                New ActionStateMapping(ScrollBarAction.SmallIncrement, CLng(ScrollBarState.ThumbDrag), 0), _
                New ActionStateMapping(ScrollBarAction.SmallDecrement, CLng(ScrollBarState.ThumbDrag), 0), _
                New ActionStateMapping(ScrollBarAction.LargeIncrement, CLng(ScrollBarState.ThumbDrag), 0), _
                New ActionStateMapping(ScrollBarAction.LargeDecrement, CLng(ScrollBarState.ThumbDrag), 0), _
                New ActionStateMapping(ScrollBarAction.First, CLng(ScrollBarState.ThumbDrag), 0), _
                New ActionStateMapping(ScrollBarAction.Last, CLng(ScrollBarState.ThumbDrag), 0)})
        End Function
    End Class

    ''' <summary>The scroll bar's right-click menu: scroll here, to the ends, by a page, by a step.</summary>
    Public Class ScrollContextMenu
        Inherits ContextMenu

        Private ReadOnly _scrollBar As UltraScrollBar
        Private _disposed As Boolean

        Public Sub New(ByVal scrollBar As UltraScrollBar)
            Me._scrollBar = scrollBar
            Me.MenuItems.Add(New MenuItem("Top", AddressOf Me.OnTop))
            Me.MenuItems.Add(New MenuItem("Bottom", AddressOf Me.OnBottom))
            Me.MenuItems.Add(New MenuItem("-"))
            Me.MenuItems.Add(New MenuItem("Page Up", AddressOf Me.OnPageUp))
            Me.MenuItems.Add(New MenuItem("Page Down", AddressOf Me.OnPageDown))
            Me.MenuItems.Add(New MenuItem("-"))
            Me.MenuItems.Add(New MenuItem("Scroll Up", AddressOf Me.OnScrollUp))
            Me.MenuItems.Add(New MenuItem("Scroll Down", AddressOf Me.OnScrollDown))
        End Sub

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return Me._disposed
            End Get
        End Property

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Me._disposed = True
            MyBase.Dispose(disposing)
        End Sub

        Private Sub OnTop(ByVal sender As Object, ByVal e As EventArgs)
            Me._scrollBar.PerformAction(ScrollBarAction.First, False, False)
        End Sub

        Private Sub OnBottom(ByVal sender As Object, ByVal e As EventArgs)
            Me._scrollBar.PerformAction(ScrollBarAction.Last, False, False)
        End Sub

        Private Sub OnPageUp(ByVal sender As Object, ByVal e As EventArgs)
            Me._scrollBar.PerformAction(ScrollBarAction.LargeDecrement, False, False)
        End Sub

        Private Sub OnPageDown(ByVal sender As Object, ByVal e As EventArgs)
            Me._scrollBar.PerformAction(ScrollBarAction.LargeIncrement, False, False)
        End Sub

        Private Sub OnScrollUp(ByVal sender As Object, ByVal e As EventArgs)
            Me._scrollBar.PerformAction(ScrollBarAction.SmallDecrement, False, False)
        End Sub

        Private Sub OnScrollDown(ByVal sender As Object, ByVal e As EventArgs)
            Me._scrollBar.PerformAction(ScrollBarAction.SmallIncrement, False, False)
        End Sub
    End Class

    ''' <summary>The focus caret on the thumb: here a dotted rectangle the control paints over the thumb.</summary>
    Friend Class CaretManager
        Implements IDisposable

        Private _control As Control
        Private _caretRect As Rectangle

        Public Sub Activate(ByVal control As Control)
            Me._control = control
        End Sub

        Public Sub Deactivate()
            If Me._control IsNot Nothing Then Me._control.Invalidate(Me._caretRect)
            Me._control = Nothing
        End Sub

        Public Property CaretRect() As Rectangle
            Get
                Return Me._caretRect
            End Get
            Set(ByVal value As Rectangle)
                If Me._control IsNot Nothing Then Me._control.Invalidate(Me._caretRect)
                Me._caretRect = value
                If Me._control IsNot Nothing Then Me._control.Invalidate(Me._caretRect)
            End Set
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Me._control = Nothing
        End Sub
    End Class

    Public Class ScrollBarLookTypeConverter
        Inherits ExpandableObjectConverter
    End Class

    Public Class UltraScrollBarDesigner
        Inherits Infragistics.Win.UltraControlDesigner
    End Class

    ''' <summary>The scroll bar control's own element, holding one scroll bar element over its client area.</summary>
    Public Class UltraScrollBarControlUIElement
        Inherits ControlUIElementBase

        Public Sub New(ByVal scrollBar As UltraScrollBar)
            MyBase.New(scrollBar, scrollBar)
        End Sub

        Public ReadOnly Property ScrollBar() As UltraScrollBar
            Get
                Return CType(Me.Control, UltraScrollBar)
            End Get
        End Property

        ''' <summary>A key mapped for the bar's state performs its action (the scroll ends when the key is released).</summary>
        Public Overrides Sub ProcessKeyDown(ByVal control As Control, ByVal e As KeyEventArgs)
            Dim bar As UltraScrollBar = Me.ScrollBar
            Dim modifiers As SpecialKeys = 0
            If e.Shift Then modifiers = modifiers Or SpecialKeys.Shift
            If e.Control Then modifiers = modifiers Or SpecialKeys.Ctrl
            If e.Alt Then modifiers = modifiers Or SpecialKeys.Alt
            Dim mappings As KeyActionMappingBase() = bar.KeyActionMappings.GetActionMappings(e.KeyCode, CInt(bar.CurrentState), modifiers)
            If mappings Is Nothing OrElse mappings.Length = 0 Then Return
            bar.InternalPerformKeyAction(CType(mappings(0).ActionCode, ScrollBarAction), e.Shift, e.Control, False)
            e.Handled = True
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim bar As ScrollBarUIElement = Nothing
            If Me.ChildElements.Count > 0 Then bar = TryCast(Me.ChildElements(0), ScrollBarUIElement)
            Me.ChildElements.Clear()
            If bar Is Nothing Then bar = New ScrollBarUIElement(Me, Me.ScrollBar.ScrollBarInfo)
            bar.Rect = Me.Rect
            Me.ChildElements.Add(bar)
        End Sub
    End Class

    ''' <summary>A scroll bar: arrows (and min/max buttons) at the ends as the look asks, the track between.</summary>
    Partial Public Class ScrollBarUIElement

        Private _scrollBarInfo As ScrollBarInfo

        Public Sub New(ByVal parent As UIElement, ByVal scrollBarInfo As ScrollBarInfo)
            MyBase.New(parent)
            Me._scrollBarInfo = scrollBarInfo
        End Sub

        Public Property ScrollBarInfo() As ScrollBarInfo
            Get
                Return Me._scrollBarInfo
            End Get
            Set(ByVal value As ScrollBarInfo)
                Me._scrollBarInfo = value
                Me.DirtyChildElements()
            End Set
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = SystemColors.ScrollBar
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim info As ScrollBarInfo = Me._scrollBarInfo
            Me.ChildElements.Clear()
            If info Is Nothing Then Return
            info.ScrollBarElement = Me

            Dim vertical As Boolean = info.Orientation = Orientation.Vertical
            Dim rect As Rectangle = Me.RectInsideBorders
            Dim buttonLength As Integer = If(vertical, Math.Min(SystemInformation.VerticalScrollBarArrowHeight, rect.Height \ 2), Math.Min(SystemInformation.HorizontalScrollBarArrowWidth, rect.Width \ 2))
            Dim look As ScrollBarLook = info.ScrollBarLook
            Dim arrowStyle As ScrollBarArrowStyle = look.ScrollBarArrowStyle
            Dim back As ScrollButton = If(vertical, ScrollButton.Up, ScrollButton.Left)
            Dim forward As ScrollButton = If(vertical, ScrollButton.Down, ScrollButton.Right)

            ' The buttons at the leading end, then those at the trailing end, in reading order.
            Dim leading As New List(Of UIElement)()
            Dim trailing As New List(Of UIElement)()
            If look.MinMaxButtonsVisible Then
                leading.Add(New MinMaxButtonUIElement(Me, back))
                trailing.Add(New MinMaxButtonUIElement(Me, forward))
            End If
            Select Case arrowStyle
                Case ScrollBarArrowStyle.OneAtEachEnd
                    leading.Add(New ScrollArrowUIElement(Me, back))
                    trailing.Insert(0, New ScrollArrowUIElement(Me, forward))
                Case ScrollBarArrowStyle.BothAtEachEnd
                    leading.Add(New ScrollArrowUIElement(Me, back))
                    leading.Add(New ScrollArrowUIElement(Me, forward))
                    trailing.Insert(0, New ScrollArrowUIElement(Me, forward))
                    trailing.Insert(0, New ScrollArrowUIElement(Me, back))
                Case ScrollBarArrowStyle.BothAtLeftTop
                    leading.Add(New ScrollArrowUIElement(Me, back))
                    leading.Add(New ScrollArrowUIElement(Me, forward))
                Case ScrollBarArrowStyle.BothAtRightBottom
                    trailing.Insert(0, New ScrollArrowUIElement(Me, forward))
                    trailing.Insert(0, New ScrollArrowUIElement(Me, back))
            End Select

            Dim start As Integer = If(vertical, rect.Top, rect.Left)
            Dim [end] As Integer = If(vertical, rect.Bottom, rect.Right)
            For Each element As UIElement In leading
                element.Rect = If(vertical, New Rectangle(rect.Left, start, rect.Width, buttonLength), New Rectangle(start, rect.Top, buttonLength, rect.Height))
                start += buttonLength
                Me.ChildElements.Add(element)
            Next
            Dim trailingStart As Integer = [end] - trailing.Count * buttonLength
            Dim track As New ScrollTrackUIElement(Me)
            track.Rect = If(vertical, New Rectangle(rect.Left, start, rect.Width, Math.Max(0, trailingStart - start)), New Rectangle(start, rect.Top, Math.Max(0, trailingStart - start), rect.Height))
            Me.ChildElements.Add(track)
            For Each element As UIElement In trailing
                element.Rect = If(vertical, New Rectangle(rect.Left, trailingStart, rect.Width, buttonLength), New Rectangle(trailingStart, rect.Top, buttonLength, rect.Height))
                trailingStart += buttonLength
                Me.ChildElements.Add(element)
            Next
            info.ScrollBarResized()
        End Sub
    End Class

    ''' <summary>An arrow button: steps the value by SmallChange, repeating while held.</summary>
    Public Class ScrollArrowUIElement
        Inherits ScrollButtonUIElement

        Private ReadOnly _direction As ScrollButton

        Public Sub New(ByVal parent As ScrollBarUIElement, ByVal direction As ScrollButton)
            MyBase.New(parent, direction)
            Me._direction = direction
        End Sub

        Public ReadOnly Property Direction() As ScrollButton
            Get
                Return Me._direction
            End Get
        End Property

        Friend ReadOnly Property ScrollBarInfo() As ScrollBarInfo
            Get
                Return CType(Me.Parent, ScrollBarUIElement).ScrollBarInfo
            End Get
        End Property

        Protected Overrides Sub OnClick()
            MyBase.OnClick()
            If Me.Enabled AndAlso Me.IsMouseDown Then Me.ScrollBarInfo.SmallIncrement(Me._direction)
        End Sub

        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            Dim result As Boolean = MyBase.OnMouseUp(e)
            Me.ScrollBarInfo.EndScroll()
            Return result
        End Function
    End Class

    ''' <summary>A button that goes straight to the minimum or the last page.</summary>
    Public Class MinMaxButtonUIElement
        Inherits ButtonUIElementBase

        Private ReadOnly _direction As ScrollButton

        Public Sub New(ByVal parent As ScrollBarUIElement, ByVal direction As ScrollButton)
            MyBase.New(parent)
            Me._direction = direction
        End Sub

        Public ReadOnly Property Direction() As ScrollButton
            Get
                Return Me._direction
            End Get
        End Property

        Protected Overrides Sub OnClick()
            MyBase.OnClick()
            Dim info As ScrollBarInfo = CType(Me.Parent, ScrollBarUIElement).ScrollBarInfo
            info.MinMaxButtonPressed(Me._direction)
            info.EndScroll()
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            drawParams.DrawArrowIndicator(Me._direction, Me.RectInsideBorders, New Size(7, 4), Size.Empty, True, True, False)
        End Sub
    End Class

    ''' <summary>The track: a page area before and after the thumb, and the thumb.</summary>
    Public Class ScrollTrackUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As ScrollBarUIElement)
            MyBase.New(parent)
        End Sub

        Friend ReadOnly Property ScrollBarInfo() As ScrollBarInfo
            Get
                Return CType(Me.Parent, ScrollBarUIElement).ScrollBarInfo
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()
            Dim info As ScrollBarInfo = Me.ScrollBarInfo
            Dim rect As Rectangle = Me.RectInsideBorders
            If rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            Dim vertical As Boolean = info.Orientation = Orientation.Vertical
            Dim thumbRect As Rectangle = info.GetScrollThumbRect(rect)

            Dim before As New ScrollTrackSubAreaUIElement(Me, If(vertical, ScrollButton.Up, ScrollButton.Left))
            Dim after As New ScrollTrackSubAreaUIElement(Me, If(vertical, ScrollButton.Down, ScrollButton.Right))
            If vertical Then
                before.Rect = Rectangle.FromLTRB(rect.Left, rect.Top, rect.Right, thumbRect.Top)
                after.Rect = Rectangle.FromLTRB(rect.Left, thumbRect.Bottom, rect.Right, rect.Bottom)
            ElseIf info.OwningControl IsNot Nothing AndAlso info.OwningControl.RightToLeft = RightToLeft.Yes Then
                before.Rect = Rectangle.FromLTRB(thumbRect.Right, rect.Top, rect.Right, rect.Bottom)
                after.Rect = Rectangle.FromLTRB(rect.Left, rect.Top, thumbRect.Left, rect.Bottom)
            Else
                before.Rect = Rectangle.FromLTRB(rect.Left, rect.Top, thumbRect.Left, rect.Bottom)
                after.Rect = Rectangle.FromLTRB(thumbRect.Right, rect.Top, rect.Right, rect.Bottom)
            End If
            Me.ChildElements.Add(before)
            Me.ChildElements.Add(after)

            Dim thumb As New ScrollThumbUIElement(Me)
            thumb.Rect = thumbRect
            Me.ChildElements.Add(thumb)
        End Sub
    End Class

    ''' <summary>The track between the thumb and one end: a click pages toward that end.</summary>
    Public Class ScrollTrackSubAreaUIElement
        Inherits UIElement

        Private ReadOnly _direction As ScrollButton

        Public Sub New(ByVal parent As ScrollTrackUIElement, ByVal direction As ScrollButton)
            MyBase.New(parent)
            Me._direction = direction
        End Sub

        Public ReadOnly Property Direction() As ScrollButton
            Get
                Return Me._direction
            End Get
        End Property

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If e.Button <> MouseButtons.Left Then Return False
            CType(Me.Parent, ScrollTrackUIElement).ScrollBarInfo.LargeIncrement(Me._direction)
            captureMouseForElement = Me
            Return True
        End Function

        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            CType(Me.Parent, ScrollTrackUIElement).ScrollBarInfo.EndScroll()
            Return True
        End Function
    End Class

    ''' <summary>The thumb: dragging it tracks the value; releasing it commits the value.</summary>
    Public Class ScrollThumbUIElement
        Inherits UIElement

        Private _dragging As Boolean

        Public Sub New(ByVal parent As ScrollTrackUIElement)
            MyBase.New(parent)
        End Sub

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Raised
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Private ReadOnly Property Track() As ScrollTrackUIElement
            Get
                Return CType(Me.Parent, ScrollTrackUIElement)
            End Get
        End Property

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If e.Button <> MouseButtons.Left Then Return False
            Me._dragging = True
            Me.Track.ScrollBarInfo.StartThumbDrag(e.X - Me.Rect.X, e.Y - Me.Rect.Y)
            captureMouseForElement = Me
            Return True
        End Function

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            If Me._dragging Then Me.Track.ScrollBarInfo.ThumbDragMove(Me.Track, e.X, e.Y)
        End Sub

        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            If Me._dragging Then
                Me._dragging = False
                Me.Track.ScrollBarInfo.EndThumbDrag()
            End If
            Return True
        End Function

        Protected Overrides Sub OnCaptureAborted()
            If Me._dragging Then
                Me._dragging = False
                Me.Track.ScrollBarInfo.EndThumbDrag()
            End If
        End Sub
    End Class

End Namespace
