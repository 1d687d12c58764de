' Stand-in for UI elements of the control vendor's explorer bar (Infragistics.Win.UltraWinExplorerBar) that are not
' in the code base. Written from the callers in UltraWinExplorerBar; the drawing engine is a renderer, so they paint
' plainly: a group's header (its text; a click on it expands or selects the group through the control), the list
' bar's scroll buttons, the navigation pane's splitter bar and quick customize button, and the gap between an
' item's image and text.
Namespace Infragistics.Win.UltraWinExplorerBar

    Public Enum GroupDropPosition
        Before
        After
    End Enum

    Public Class UltraExplorerBarGroupHeaderUIElement
        Inherits UIElement

        Private _buttonState As UIElementButtonState = UIElementButtonState.Normal

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                Return TryCast(Me.GetContext(GetType(UltraExplorerBarGroup), True), UltraExplorerBarGroup)
            End Get
        End Property

        Public Property ButtonState() As UIElementButtonState
            Get
                Return Me._buttonState
            End Get
            Set(ByVal value As UIElementButtonState)
                Me._buttonState = value
            End Set
        End Property

        Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
            Get
                Return Me.Group
            End Get
        End Property

        ''' <summary>A left button press on a navigation pane's header (outside the group area, where the control's
        ''' GroupFromPoint does not look) is kept by the header itself, until the release.</summary>
        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Dim groupElement As GroupUIElement = TryCast(Me.Parent, GroupUIElement)
            If e.Button <> MouseButtons.Left OrElse groupElement Is Nothing OrElse Not groupElement.IsInNavigationGroupHeaderArea Then Return False
            Me._buttonState = UIElementButtonState.MouseDown
            captureMouseForElement = Me
            Return True
        End Function

        ''' <summary>A left button release goes to the control's selection manager, which clicks the header
        ''' the button was pressed on (expanding or selecting its group); a navigation pane's header pressed
        ''' and released clicks its group (selects it) itself.</summary>
        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            If Me._buttonState = UIElementButtonState.MouseDown Then
                Me._buttonState = Me.HeaderState
                If Me.Rect.Contains(e.X, e.Y) AndAlso Me.Group IsNot Nothing Then Me.Group.DoHeaderClick()
                Return True
            End If
            Return ItemUIElementBase.ReleaseToSelectionManager(Me, e)
        End Function

        ''' <summary>The state the header shows when the mouse is not pressed on it.</summary>
        Private _hotTracking As Boolean

        Public Property HotTracking() As Boolean
            Get
                Return Me._hotTracking
            End Get
            Set(ByVal value As Boolean)
                Me._hotTracking = value
            End Set
        End Property

        Public ReadOnly Property HeaderState() As UIElementButtonState
            Get
                Return UIElementButtonState.Normal
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing
            Dim group As UltraExplorerBarGroup = Me.Group
            If group Is Nothing Then Return
            Dim textElement As TextUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(TextUIElement), True), TextUIElement)
            If textElement Is Nothing Then textElement = New TextUIElement(Me, group.Text)
            textElement.Text = group.Text
            Dim rect As Rectangle = Me.RectInsideBorders
            rect.Inflate(-4, 0)
            textElement.Rect = rect
            Me.ChildElements.Add(textElement)
        End Sub
    End Class

    Public Class ListbarScrollButtonUIElement
        Inherits ScrollButtonUIElement

        Public Sub New(ByVal parent As UIElement, ByVal scrollButtonType As ScrollButton)
            MyBase.New(parent, scrollButtonType)
        End Sub

        Private ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                Return TryCast(Me.GetContext(GetType(UltraExplorerBarGroup), True), UltraExplorerBarGroup)
            End Get
        End Property

        ''' <summary>Enabled while the group's items can scroll that way.</summary>
        Public Sub VerifyEnabledState()
            Dim g As UltraExplorerBarGroup = Me.Group
            If g Is Nothing Then Return
            If Me.ScrollButtonType = ScrollButton.Up Then
                Me.Enabled = g.ItemScrollPosition > 0
            Else
                Me.Enabled = Not g.IsLastItemFullyVisible
            End If
        End Sub

        ''' <summary>A click scrolls the group's items a row.</summary>
        Protected Overrides Sub OnClick()
            Dim g As UltraExplorerBarGroup = Me.Group
            If g IsNot Nothing Then g.DoVerticalScroll_Listbar(If(Me.ScrollButtonType = ScrollButton.Up, ScrollEventType.SmallDecrement, ScrollEventType.SmallIncrement))
            MyBase.OnClick()
        End Sub
    End Class

    Public Class NavigationSplitterBarUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class NavigationOverflowQuickCustomizeButtonUIElement
        Inherits NavigationOverflowButtonUIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent, Nothing)
        End Sub
    End Class

    Public Class BetweenTextAndImageUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As ItemUIElement)
            MyBase.New(parent)
        End Sub

        ''' <summary>Takes the space between the parent's image area and text area.</summary>
        Public Sub SetRect()
            Dim image As UIElement = Nothing
            Dim text As UIElement = Nothing
            For Each sibling As UIElement In Me.Parent.ChildElements
                If TypeOf sibling Is ItemImageAreaUIElement Then image = sibling
                If TypeOf sibling Is ItemTextAreaUIElement Then text = sibling
            Next
            If image Is Nothing OrElse text Is Nothing Then
                Me.Rect = Rectangle.Empty
                Return
            End If
            Dim left As Integer = Math.Min(image.Rect.Right, text.Rect.Right)
            Dim right As Integer = Math.Max(image.Rect.Left, text.Rect.Left)
            Me.Rect = New Rectangle(left, Me.Parent.Rect.Top, Math.Max(0, right - left), Me.Parent.Rect.Height)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinExplorerBar

    Partial Public Class ItemUIElementBase

        ''' <summary>The item the element shows is what the mouse selects.</summary>
        Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
            Get
                Return Me.Item
            End Get
        End Property

        ''' <summary>A left button release goes to the control's selection manager, which clicks the item
        ''' the button was pressed on.</summary>
        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            Return ReleaseToSelectionManager(Me, e)
        End Function

        Friend Shared Function ReleaseToSelectionManager(ByVal element As UIElement, ByVal e As MouseEventArgs) As Boolean
            Dim manager As ISelectionManager = TryCast(element.Control, ISelectionManager)
            If manager Is Nothing OrElse e.Button <> MouseButtons.Left Then Return False
            Dim info As New MouseMessageInfo(e)
            manager.OnMouseUp(info)
            Return True
        End Function
    End Class

End Namespace
