Imports System.Security.Permissions
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinScrollBar

Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>
    ''' The top level element for an <see cref="UltraExplorerBar"/> control.
    ''' </summary>
    Public Class UltraExplorerBarUIElement
        Inherits Infragistics.Win.ControlUIElementBase

#Region "Constructor"

        ''' <summary>
        ''' Creates an instance of the <see cref="UltraExplorerBarUIElement"/> class.
        ''' </summary>
        ''' <param name="ultraExplorerBar">The ultraExplorerBar associated with the UIElement.</param>
        Friend Sub New(ByVal ultraExplorerBar As UltraExplorerBar)
            MyBase.New(ultraExplorerBar, ultraExplorerBar)
        End Sub

#End Region

#Region "BorderStyle"

        ''' <summary>
        ''' Returns the BorderStyle for the ExplorerBarUIElement.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.ExplorerBar.BorderStyleResolved
            End Get
        End Property

#End Region

#Region "BorderSides"

        ''' <summary>
        ''' Returns the BorderSides for the ExplorerBarUIElement.
        ''' </summary>
        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                Return Border3DSide.All
            End Get
        End Property

#End Region

#Region "CurrentState"

        ''' <summary>
        ''' Returns the current state of the element.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState() As Long
            Get
                Return CLng(Me.ExplorerBar.CurrentState)
            End Get
        End Property

#End Region

#Region "DrawChildElements"

        ''' <summary>
        ''' Overridden. Draws the child elements.
        ''' </summary>
        ''' <param name="drawParams">Draw parameters.</param>
        Protected Overrides Sub DrawChildElements(ByRef drawParams As UIElementDrawParams)
            ' During an animation, the before-stage image replaces normal child drawing. The
            ' after-stage image, when present, is drawn over whatever was drawn first.
            If Me.ExplorerBar.AnimationStageBefore Is Nothing Then
                MyBase.DrawChildElements(drawParams)
            Else
                Me.ExplorerBar.AnimationStageBefore.Draw(drawParams.Graphics)
            End If

            If Me.ExplorerBar.AnimationStageAfter IsNot Nothing Then
                Me.ExplorerBar.AnimationStageAfter.Draw(drawParams.Graphics)
            End If
        End Sub

#End Region

#Region "InitAppearance"

        ''' <summary>
        ''' Resolves the appearance of the UI element.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            If Me.ExplorerBar Is Nothing Then
                Return
            End If

            Me.ExplorerBar.ResolveAppearance(appearance, requestedProps)
        End Sub

#End Region

#Region "KeyActionMappings"

        ''' <summary>
        ''' Gets the KeyActionMappings of the associated UltraExplorerBar.
        ''' </summary>
        Protected Overrides ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
            Get
                Return Me.ExplorerBar.KeyActionMappings
            End Get
        End Property

#End Region

#Region "OnPreMouseDown"

        ''' <summary>
        ''' Called before the mouse down is processed.
        ''' </summary>
        ''' <param name="msgInfo">The MSG info.</param>
        Protected Overrides Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean
            ' Focus is taken on mouse down only at runtime, and only when the bar can focus, does
            ' not already contain focus, and accepts focus.
            If Not Me.ExplorerBar.IsDesignMode Then
                If Not Me.ExplorerBar.IsDesignMode AndAlso Me.ExplorerBar.CanFocus AndAlso Not Me.ExplorerBar.ContainsFocus AndAlso Me.ExplorerBar.AcceptsFocusResolved Then
                    Try
                        ' If this type shares the public key, assert the UI permission so that
                        ' setting focus does not cause a SecurityException.
                        If DisposableObject.HasSamePublicKey(Me.GetType()) Then
                            Dim perm As New UIPermission(UIPermissionWindow.AllWindows)
                            perm.Assert()
                        End If

                        Me.ExplorerBar.Focus()
                    Catch ex As System.Security.SecurityException
                    End Try

                    ' Returns True only when the bar should have taken focus but did not,
                    ' including after a swallowed SecurityException. Every other path returns
                    ' False.
                    If Not Me.ExplorerBar.ContainsFocus Then
                        Return True
                    End If
                End If
            End If

            Return False
        End Function

#End Region

#Region "PerformKeyAction"

        ''' <summary>
        ''' PerformKeyAction
        ''' </summary>
        ''' <param name="actionCode">The action code to be performed</param>
        ''' <param name="shift">Indicates if the shift key is pressed </param>
        ''' <param name="control">Indicates if the control key is pressed</param>
        Protected Overrides Function PerformKeyAction(ByVal actionCode As System.Enum, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            ' The action code comes from the bar's KeyActionMappings and is cast to
            ' UltraExplorerBarAction.
            Return Me.ExplorerBar.PerformKeyAction(CType(actionCode, UltraExplorerBarAction), shift, control)
        End Function

#End Region

#Region "PositionChildElements"

        ''' <summary>
        ''' Overridden. Positions child elements.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim borderRect As Rectangle = Me.RectInsideBorders
            Dim clientRect As Rectangle = New Rectangle(0, 0, 0, 0)

            ' The old children are set aside and the collection is dropped, so the next
            ' ChildElements access starts empty. ExtractExistingElement then reuses the old
            ' elements instead of creating new ones.
            Dim oldChildElements As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing

            ' The scroll position is verified before ScrollBarWidth is read.
            Me.ExplorerBar.VerifyScrollPosition()
            Dim scrollWidth As Integer = Me.ExplorerBar.ScrollBarWidth

            Dim groupsArea As GroupAreaUIElement =
                CType(UIElement.ExtractExistingElement(oldChildElements, GetType(GroupAreaUIElement), True), GroupAreaUIElement)

            If groupsArea Is Nothing Then
                groupsArea = New GroupAreaUIElement(Me)
            End If

            clientRect = borderRect

            ' The groups area and the scroll bar split the inner rect without overlap. With a 200
            ' pixel wide inner rect and a scroll width of 17, the groups area is 183 wide and the
            ' scroll bar starts at Right minus 17. With a width of 0, the groups area takes the
            ' full width and no scroll bar element is added.
            clientRect.Width -= scrollWidth

            groupsArea.Rect = clientRect

            Me.ChildElements.Add(groupsArea)

            ' Position the scroll bar element if necessary, either horizontal
            ' or vertical. It will span the right side of the rect
            If scrollWidth > 0 Then
                Dim scrollBarElement As ScrollBarUIElement =
                    CType(UIElement.ExtractExistingElement(oldChildElements, GetType(ScrollBarUIElement), True), ScrollBarUIElement)

                If scrollBarElement Is Nothing Then
                    scrollBarElement = New ScrollBarUIElement(Me, Me.ExplorerBar.ScrollBar)
                End If

                clientRect = borderRect

                clientRect.X = clientRect.Right - scrollWidth
                clientRect.Width = scrollWidth

                scrollBarElement.Rect = clientRect

                Me.ChildElements.Add(scrollBarElement)
            End If
        End Sub

#End Region

#Region "Implementation"

        ''' <summary>
        ''' Returns the ultraExplorerBar associated with the UIElement.
        ''' </summary>
        Public ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                Return TryCast(Me.Control, UltraExplorerBar)
            End Get
        End Property

#End Region

#Region "SupportsVerticalMousePanning"

        ''' <summary>
        ''' Vertically scroll the items.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportsVerticalMousePanning() As Boolean
            Get
                ' No panning in design mode or when there are no groups.
                If Me.ExplorerBar.IsDesignMode OrElse
                    Me.ExplorerBar.Groups.Count = 0 Then
                    Return False
                End If

                ' Styles with scrollable groups pan whenever group scrolling is required, wherever
                ' the cursor is.
                If Me.ExplorerBar.CurrentStyleSupportsScrollableGroups Then
                    Return Me.ExplorerBar.IsGroupScrollingRequired
                Else
                    ' Other styles pan only over the selected group's visible item area. They also
                    ' pan only when there is something to scroll: the last item is cut off or the
                    ' items are already scrolled down.
                    If Me.ExplorerBar.SelectedGroup IsNot Nothing Then
                        Dim itemAreaInnerElement As ItemAreaInnerUIElement =
                            TryCast(Me.GetDescendant(GetType(ItemAreaInnerUIElement),
                            Me.ExplorerBar.SelectedGroup), ItemAreaInnerUIElement)

                        'If itemAreaInnerElement returns null then SelectedGroup is not visible
                        'and we can't scroll
                        If itemAreaInnerElement Is Nothing Then
                            Return False
                        End If

                        If itemAreaInnerElement IsNot Nothing Then
                            Dim cursorPos As Point = Me.Control.PointToClient(System.Windows.Forms.Cursor.Position)
                            If Not itemAreaInnerElement.Rect.Contains(cursorPos) Then
                                Return False
                            End If
                        End If

                        'Check to see if scrolling is needed
                        If Not Me.ExplorerBar.SelectedGroup.IsLastItemFullyVisible OrElse
                            Me.ExplorerBar.SelectedGroup.ItemScrollPosition > 0 Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            End Get
        End Property

#End Region

#Region "SupportsHorizontalMousePanning"

        ''' <summary>
        ''' Horizontal scrolling isn't currently supported for UltraExplorerBar
        ''' </summary>
        Protected Overrides ReadOnly Property SupportsHorizontalMousePanning() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

#Region "OnMousePanVertical"

        ''' <summary>
        ''' Performs vertical scrolling
        ''' </summary>
        ''' <param name="delta">Delta value</param>
        Protected Overrides Sub OnMousePanVertical(ByVal delta As Integer)
            ' Each call scrolls one step whatever the size of delta, and a delta of zero scrolls
            ' backward. Explorer bar style moves the bar's scroll position by 16; other styles
            ' scroll the selected group's items by a small increment.
            If Not Me.ExplorerBar.IsExplorerBarStyle Then
                If delta > 0 Then
                    Me.ExplorerBar.SelectedGroup.DoVerticalScroll_Listbar(ScrollEventType.SmallIncrement)
                Else
                    Me.ExplorerBar.SelectedGroup.DoVerticalScroll_Listbar(ScrollEventType.SmallDecrement)
                End If
            Else
                If delta > 0 Then
                    Me.ExplorerBar.ScrollPosition += 16
                Else
                    Me.ExplorerBar.ScrollPosition -= 16
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
