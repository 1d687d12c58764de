' Builds the navigation pane's element tree. An area element stacks the group header area above
' the overflow button strip, using heights from NavigationPaneMetrics. The header area places a
' GroupUIElement for each visible group. The strip places an overflow button for each group after
' the headed ones, plus a quick customize button at its right edge. Every PositionChildElements
' detaches the old children and pulls matching ones back out with ExtractExistingElement, so
' elements are reused across layouts. The overflow button element handles mouse input, tooltips
' and accessibility, and lays out its centered image.
Imports System.Windows.Forms
Imports System.Drawing
Imports Infragistics.Win.UltraWinExplorerBar


Namespace Infragistics.Win.UltraWinExplorerBar

#Region "NavigationAreaUIElement"

    Public Class NavigationAreaUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.ChildElements

            ' Setting the backing collection to Nothing makes ChildElements start empty; the
            ' earlier children stay reachable only through oldElements, the pool used for reuse.
            Me.childElementsCollection = Nothing

            Dim rectToPosition As Rectangle = Me.RectInsideBorders
            Dim childRect As Rectangle = Rectangle.Empty


            ' Navigation group header area.
            '
            Dim navGroupHeaderAreaElement As NavigationGroupHeaderAreaUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(NavigationGroupHeaderAreaUIElement), True), NavigationGroupHeaderAreaUIElement)
            If navGroupHeaderAreaElement Is Nothing Then
                navGroupHeaderAreaElement = New NavigationGroupHeaderAreaUIElement(Me)
            End If

            ' The header area starts at the top and is exactly NavigationGroupHeaderAreaHeight
            ' tall.
            childRect = rectToPosition
            childRect.Height = ExplorerBar.Metrics.NavigationPane.NavigationGroupHeaderAreaHeight
            navGroupHeaderAreaElement.Rect = childRect
            Me.ChildElements.Add(navGroupHeaderAreaElement)


            ' Navigation overflow button area.
            '
            Dim overflowButtonAreaElement As NavigationOverflowButtonAreaUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(NavigationOverflowButtonAreaUIElement), True), NavigationOverflowButtonAreaUIElement)
            If overflowButtonAreaElement Is Nothing Then
                overflowButtonAreaElement = New NavigationOverflowButtonAreaUIElement(Me)
            End If

            childRect = rectToPosition
            ' The strip starts directly below the headers, using the same metric, so the two
            ' rectangles never overlap.
            childRect.Y += ExplorerBar.Metrics.NavigationPane.NavigationGroupHeaderAreaHeight
            childRect.Height = ExplorerBar.Metrics.NavigationPane.NavigationOverflowButtonAreaHeight
            overflowButtonAreaElement.Rect = childRect
            Me.ChildElements.Add(overflowButtonAreaElement)
        End Sub
        ''' <summary>
        ''' Nothing when the hosting control is not an UltraExplorerBar, since TryCast is used.
        ''' </summary>
        Public ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                Return TryCast(Me.Control, UltraExplorerBar)
            End Get
        End Property


    End Class

#End Region ' NavigationAreaUIElement

#Region "NavigationGroupHeaderAreaUIElement"

    Public Class NavigationGroupHeaderAreaUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.ChildElements

            Me.childElementsCollection = Nothing

            Dim viewportRect As Rectangle = Me.RectInsideBorders
            Dim childRect As Rectangle = Rectangle.Empty
            Dim currentGroup As UltraExplorerBarGroup = Nothing

            ' Walks every visible group but adds elements only for groups whose header rectangle
            ' is not empty.
            For i As Integer = 0 To Me.ExplorerBar.VisibleGroups.Count - 1
                currentGroup = TryCast(Me.ExplorerBar.VisibleGroupsManager.VisibleGroups(i), UltraExplorerBarGroup)

                ' Instead of calling routines that are responsible for calculating rect
                ' of various parts of an item, get the rect by querying the group. The
                ' routines that are responsible for calculating rects get called there.
                '
                If currentGroup.VirtualRectNavigationGroupHeaderArea = Rectangle.Empty Then
                    Continue For
                End If

                ' Takes any pooled GroupUIElement, whichever group it showed before, and
                ' re-targets it with InitializeElement.
                Dim groupElem As GroupUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(GroupUIElement), True), GroupUIElement)

                If groupElem Is Nothing Then
                    groupElem = New GroupUIElement(Me, currentGroup)
                Else
                    groupElem.InitializeElement(currentGroup)
                End If

                ' Group rectangles are relative to the area, so they are shifted by its inner
                ' top-left corner; for example, virtual (0, 30) with an inner origin of (1, 1)
                ' becomes (1, 31).
                childRect = currentGroup.VirtualRectNavigationGroupHeaderArea
                childRect.Offset(viewportRect.Left, viewportRect.Top)

                groupElem.Rect = childRect

                Me.ChildElements.Add(groupElem)
            Next i
        End Sub

        Public ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                Return TryCast(Me.Control, UltraExplorerBar)
            End Get
        End Property
    End Class

#End Region ' NavigationGroupHeaderAreaUIElement

#Region "NavigationOverflowButtonAreaUIElement"

    Public Class NavigationOverflowButtonAreaUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' Includes all sides and Middle, so the RaisedSoft border used for IsViewStyleOffice2000
        ''' surrounds the whole strip.
        ''' </summary>
        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                Return Border3DSide.Bottom Or Border3DSide.Left Or Border3DSide.Right Or Border3DSide.Top Or Border3DSide.Middle
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                If Me.ExplorerBar.IsViewStyleOffice2000 Then
                    Return UIElementBorderStyle.RaisedSoft
                End If

                Return UIElementBorderStyle.None
            End Get
        End Property

        ''' <summary>
        ''' The strip's appearance is resolved entirely by the bar.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.ExplorerBar.ResolveNavigationOverflowButtonAreaAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.ChildElements

            Me.childElementsCollection = Nothing

            Dim viewportRect As Rectangle = Me.RectInsideBorders
            Dim childRect As Rectangle = Rectangle.Empty
            Dim currentGroup As UltraExplorerBarGroup = Nothing

            ' Starts at NavigationGroupHeaderCount, the same index at which VerifyMetrics began
            ' counting overflow buttons.
            For i As Integer = Me.ExplorerBar.Metrics.NavigationPane.NavigationGroupHeaderCount To Me.ExplorerBar.VisibleGroups.Count - 1
                currentGroup = TryCast(Me.ExplorerBar.VisibleGroupsManager.VisibleGroups(i), UltraExplorerBarGroup)

                ' If this groups overflow button is positioned outside the visible rect,
                ' do not add it.
                '
                If currentGroup.VirtualRectNavigationOverflowButtonArea = Rectangle.Empty Then
                    Continue For
                End If

                Dim buttonElement As NavigationOverflowButtonUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(NavigationOverflowButtonUIElement), True), NavigationOverflowButtonUIElement)
                If buttonElement Is Nothing Then
                    buttonElement = New NavigationOverflowButtonUIElement(Me, currentGroup)
                Else
                    buttonElement.Initialize(currentGroup)
                End If

                childRect = currentGroup.VirtualRectNavigationOverflowButtonArea
                childRect.Offset(viewportRect.Left, viewportRect.Top)
                ' Each button spans the full strip height, whatever the height of the group's
                ' virtual rectangle.
                childRect.Height = viewportRect.Height
                buttonElement.Rect = childRect
                Me.ChildElements.Add(buttonElement)
            Next i

            ' If the group collection contains at least one group, show a Quick Customize button.
            '
            If Me.ExplorerBar.Groups.Count > 0 Then
                ' The condition above tests Groups.Count rather than VisibleGroups, so this button
                ' is added even when no group is visible.
                Dim quickCustomizeButtonElement As NavigationOverflowQuickCustomizeButtonUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(NavigationOverflowQuickCustomizeButtonUIElement), True), NavigationOverflowQuickCustomizeButtonUIElement)
                If quickCustomizeButtonElement Is Nothing Then
                    quickCustomizeButtonElement = New NavigationOverflowQuickCustomizeButtonUIElement(Me)
                End If

                childRect = viewportRect
                ' Right-aligned: X is the strip's inner right edge minus the quick customize
                ' width, the same width VerifyMetrics reserved.
                childRect.X = viewportRect.Right - Me.ExplorerBar.Metrics.NavigationPane.NavigationQuickCustomizeButtonWidth
                childRect.Width = Me.ExplorerBar.Metrics.NavigationPane.NavigationQuickCustomizeButtonWidth
                quickCustomizeButtonElement.Rect = childRect
                Me.ChildElements.Add(quickCustomizeButtonElement)
            End If
        End Sub 'PositionChildElements
        Public ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                Return TryCast(Me.Control, UltraExplorerBar)
            End Get
        End Property
    End Class

#End Region ' NavigationOverflowButtonAreaUIElement

#Region "NavigationOverflowButtonUIElement"

    Public Class NavigationOverflowButtonUIElement
        Inherits UIElement
        Implements IToolTipItem


#Region "Constructor"

        Public Sub New(ByVal parent As UIElement, ByVal group As UltraExplorerBarGroup)
            MyBase.New(parent)
            Me.Initialize(group)
        End Sub


#End Region ' Constructor


#Region "Properties"

        Protected Overrides ReadOnly Property ClipSelf() As Boolean

            Get
                Return True
            End Get

        End Property

        Public Overrides ReadOnly Property Cursor() As Cursor
            Get
                ' A disabled bar at run time shows the base cursor; otherwise, including design
                ' mode, the hand cursor is shown.
                If Not Me.ExplorerBar.Enabled AndAlso Not Me.ExplorerBar.IsDesignMode Then
                    Return MyBase.Cursor
                End If

                Return System.Windows.Forms.Cursors.Hand
            End Get
        End Property


#End Region ' Properties


#Region "Methods"

        Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
            drawParams.DrawFocusRectangle(Me.RectInsideBorders)
        End Sub

        ''' <summary>
        ''' A focus rectangle is drawn only on the active group's button, and only while the bar has
        ''' focus.
        ''' </summary>
        Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
            Get
                If Me.ExplorerBar Is Nothing Then
                    Return False
                End If

                ' Don't draw a focus rect for a group if it is not the active group.
                '
                If Me.ExplorerBar.Focused AndAlso Me.ExplorerBar.ActiveGroup Is Me.Group Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property


        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Not Me.Group Is Nothing Then
                Me.Group.ResolveNavigationOverflowButtonAppearance(appearance, requestedProps)
            End If
        End Sub 'InitAppearance


        Protected Overrides Sub OnClick()
            If Not Me.Group Is Nothing Then
                Me.Group.DoHeaderClick()
            End If
        End Sub

        ''' <summary>
        ''' A left press on an enabled group's button makes that group active; the quick customize
        ''' subclass is excluded from this. A left press also captures the mouse for this element
        ''' and dirties the parent's children so they are positioned again. Other buttons are
        ''' recorded on the group and then passed to the base handler.
        ''' </summary>
        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If Not Me.Group Is Nothing Then

                ' Changes in active group cause the group to be bold and items in
                ' the group to be colorized by the group.
                '
                If Not TypeOf Me Is NavigationOverflowQuickCustomizeButtonUIElement AndAlso (CInt(e.Button) And CInt(MouseButtons.Left)) = CInt(MouseButtons.Left) AndAlso Me.Group.EnabledResolved Then
                    Me.ExplorerBar.ActiveGroup = Me.Group
                End If

                ' Recorded for every press, whichever button was used.
                Me.Group.lastMouseButtonDownOnHeader = e.Button

                ' Masking with Left detects the left button even when other buttons are held at
                ' the same time.
                If (CInt(e.Button) And CInt(MouseButtons.Left)) = CInt(MouseButtons.Left) Then
                    ' set the calling object to this as the capture element
                    captureMouseForElement = Me
                    Me.Parent.DirtyChildElements(True)

                    Return True
                End If

                Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            Else
                Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            End If
        End Function 'OnMouseDown


        ''' <summary>
        ''' Changes in hover state dirty all of the parent's children, so the strip is positioned
        ''' again with the new state.
        ''' </summary>
        Protected Overrides Sub OnMouseEnter()
            Me.isMouseOverValue = True
            MyBase.OnMouseEnter()
            Me.Parent.DirtyChildElements(True)
        End Sub


        Protected Overrides Sub OnMouseLeave()
            Me.isMouseOverValue = False
            MyBase.OnMouseLeave()
            Me.Parent.DirtyChildElements(True)
        End Sub


        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            ' During a left drag, the mouse-over flag follows whether the pointer is still inside
            ' Rect; dragging off the button turns it False.
            If (CInt(e.Button) And CInt(MouseButtons.Left)) = CInt(MouseButtons.Left) Then
                Dim currentPoint As New Point(e.X, e.Y)
                Me.isMouseOverValue = Me.Rect.Contains(currentPoint)

                Me.Parent.DirtyChildElements(True)
            End If

            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean

            ' A right release outside design mode opens the bar's navigation context menu for this
            ' group and returns without calling the base handler.
            If (CInt(e.Button) And CInt(MouseButtons.Right)) = CInt(MouseButtons.Right) AndAlso Not Me.ExplorerBar.IsDesignMode Then

                Me.ExplorerBar.ShowNavigationContextMenu(Me.Group)
                Return True

            ElseIf (CInt(e.Button) And CInt(MouseButtons.Left)) = CInt(MouseButtons.Left) Then
                Me.Parent.DirtyChildElements(True)
            End If

            Return MyBase.OnMouseUp(e)
        End Function

        ''' <summary>
        ''' Stores the group as the PrimaryContext that Group reads back. AndAlso binds tighter than
        ''' OrElse, so the element acts as its own tooltip source when the group has ShowToolTips
        ''' on, or when there is no group and this is the quick customize subclass.
        ''' </summary>
        Friend Sub Initialize(ByVal group As UltraExplorerBarGroup)
            Me.PrimaryContext = group

            If Not group Is Nothing AndAlso group.SettingsResolved.ShowToolTips OrElse group Is Nothing AndAlso TypeOf Me Is NavigationOverflowQuickCustomizeButtonUIElement Then
                Me.ToolTipItem = Me
            Else
                Me.ToolTipItem = Nothing
            End If
        End Sub

        ''' <summary>
        ''' An exact size match never scales. A small target scales only images larger than the
        ''' small size in both dimensions. A large target scales only images no bigger than the
        ''' small size in both. Any other target is left unscaled. Example with small 16x16 and
        ''' large 32x32: a 24x24 image is scaled for 16x16 but left alone for 32x32.
        ''' </summary>
        Friend Function ShouldScaleImage(ByVal imageSize As Size, ByVal requiredSize As Size) As Boolean
            If imageSize = requiredSize Then
                Return False
            End If

            If requiredSize = Me.ExplorerBar.ImageSizeSmall Then
                If imageSize.Width > Me.ExplorerBar.ImageSizeSmall.Width AndAlso imageSize.Height > Me.ExplorerBar.ImageSizeSmall.Height Then
                    Return True
                End If
            End If

            If requiredSize = Me.ExplorerBar.ImageSizeLarge Then
                If imageSize.Width <= Me.ExplorerBar.ImageSizeSmall.Width AndAlso imageSize.Height <= Me.ExplorerBar.ImageSizeSmall.Height Then
                    Return True
                End If
            End If

            Return False
        End Function 'ShouldScaleImage

        ''' <summary>
        ''' Lays out one image element. The quick customize subclass uses the bar's quick customize
        ''' image. Other buttons use their group's resolved overflow image from its image list,
        ''' falling back to the bar's default image.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.ChildElements

            Me.childElementsCollection = Nothing

            Dim rectToPosition As Rectangle = Me.RectInsideBorders
            Dim childRect As Rectangle = Rectangle.Empty

            Dim appearance As New AppearanceData
            Dim requestedProps As AppearancePropFlags = AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image
            Dim imageToDraw As Image = Nothing

            ' These TypeOf checks let the quick customize subclass share this layout while using
            ' its own image and paddings.
            If TypeOf Me Is NavigationOverflowQuickCustomizeButtonUIElement Then
                imageToDraw = Me.ExplorerBar.NavigationOverflowQuickCustomizeImage
            Else
                Me.Group.ResolveNavigationOverflowButtonAppearance(appearance, requestedProps)

                If Not appearance.Image Is Nothing Then
                    imageToDraw = appearance.GetImage(Me.Group.NavigationOverflowButtonImageList)
                End If

                ' Get the default button image if the image is still null.
                '
                If imageToDraw Is Nothing Then
                    imageToDraw = Me.ExplorerBar.DefaultNavigationOverflowButtonImage
                End If
            End If

            ' With no image, the child collection stays empty and nothing is drawn inside the
            ' button.
            If imageToDraw Is Nothing Then
                Return
            End If

            Dim imageElement As NavigationOverflowButtonImageUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(NavigationOverflowButtonImageUIElement), True), NavigationOverflowButtonImageUIElement)
            If imageElement Is Nothing Then
                imageElement = New NavigationOverflowButtonImageUIElement(Me, imageToDraw)
            Else
                imageElement.Image = imageToDraw
            End If

            ' Scaling is judged against NavigationOverflowButtonImageSize for both kinds of
            ' button.
            imageElement.Scaled = Me.ShouldScaleImage(imageToDraw.Size, Me.ExplorerBar.NavigationOverflowButtonImageSize)
            imageElement.CenterImage = True
            UltraExplorerBarUtility.ApplyTransparentColor(imageElement, Me.ExplorerBar.ImageTransparentColor)

            childRect = rectToPosition

            If TypeOf Me Is NavigationOverflowQuickCustomizeButtonUIElement Then
                ' Each dimension takes the smaller of two values: the room left after the button
                ' padding, or the image plus its image padding. Example: a button 24 wide with
                ' padding 4 and a 16-pixel image with image padding 4 gives Min(20, 20) = 20.
                childRect.Width = Math.Min(rectToPosition.Width - Me.ExplorerBar.Metrics.NavigationPane.NavigationOverflowQuickCustomizeButtonPaddingHorzTotal, imageToDraw.Width + Me.ExplorerBar.Metrics.NavigationPane.NavigationOverflowButtonImagePaddingHorzTotal)
                childRect.Height = Math.Min(rectToPosition.Height - Me.ExplorerBar.Metrics.NavigationPane.NavigationOverflowQuickCustomizeButtonPaddingVertTotal, imageToDraw.Height + Me.ExplorerBar.Metrics.NavigationPane.NavigationOverflowButtonImagePaddingVertTotal)
            Else
                childRect.Width = Math.Min(rectToPosition.Width - Me.ExplorerBar.Metrics.NavigationPane.NavigationOverflowButtonPaddingHorzTotal, imageToDraw.Width + Me.ExplorerBar.Metrics.NavigationPane.NavigationOverflowButtonImagePaddingHorzTotal)
                childRect.Height = Math.Min(rectToPosition.Height - Me.ExplorerBar.Metrics.NavigationPane.NavigationOverflowButtonPaddingVertTotal, imageToDraw.Height + Me.ExplorerBar.Metrics.NavigationPane.NavigationOverflowButtonImagePaddingVertTotal)
            End If

            ' Centers the box: a width of 30 and a box of 20 move X by (30 - 20) \ 2 = 5; integer
            ' division drops an odd pixel.
            childRect.X += (rectToPosition.Width - childRect.Width) \ 2
            childRect.Y += (rectToPosition.Height - childRect.Height) \ 2
            imageElement.Rect = childRect

            Me.ChildElements.Add(imageElement)
        End Sub 'PositionChildElements


#End Region ' Methods


#Region "Fields"

        Public ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                Return TryCast(Me.Control, UltraExplorerBar)
            End Get
        End Property


        ''' <summary>
        ''' Reads back the PrimaryContext stored by Initialize; returns Nothing when that context is
        ''' not a group.
        ''' </summary>
        Public ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                Return TryCast(Me.PrimaryContext, UltraExplorerBarGroup)
            End Get
        End Property

        Public ReadOnly Property IsMouseOver() As Boolean
            Get
                Return Me.isMouseOverValue
            End Get
        End Property

        ''' <summary>
        ''' Set by the enter, leave and drag handlers and exposed only through IsMouseOver.
        ''' </summary>
        Private isMouseOverValue As Boolean = False


        Friend ReadOnly Property ToolTipLocation() As Point
            Get
                ' Since the element's rect is not on screen, we need to
                ' calculate the screen-coords for where to pop up the tooltip.
                ' The tooltip pops up below the mouse-pointer.
                Dim location As Point = System.Windows.Forms.Cursor.Position
                location.Offset(0, 20)

                Return location
            End Get
        End Property 'ToolTipLocation

        ' IToolTipItem implementation for the hint tooltip mode.
        Private Function GetToolTipInfo(ByVal mousePosition As Point, ByVal element As UIElement, ByVal previousToolTipElement As UIElement, ByVal toolTipInfo As ToolTipInfo) As ToolTipInfo Implements IToolTipItem.GetToolTipInfo
            ' The quick customize subclass always gets its resource text. Group buttons return
            ' toolTipInfo with no text or location set when the group is missing, disabled or has
            ' tooltips turned off.
            If TypeOf Me Is NavigationOverflowQuickCustomizeButtonUIElement Then
                toolTipInfo.ToolTipText = SR.GetString("NavigationQuickCustomizeButton_Tooltip")
            Else
                If Me.Group Is Nothing OrElse Not Me.Group.EnabledResolved OrElse Not Me.Group.SettingsResolved.ShowToolTips Then
                    Return toolTipInfo
                End If

                toolTipInfo.ToolTipText = Me.Group.ToolTipTextResolved
            End If

            toolTipInfo.Location = Me.ToolTipLocation
            Return toolTipInfo
        End Function ' GetToolTipInfo


        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return True
            End Get
        End Property


        ''' <summary>
        ''' Accessibility is served by the group's overflow button accessible object rather than by
        ''' this element.
        ''' </summary>
        Public Overrides ReadOnly Property AccessibilityInstance() As AccessibleObject
            Get
                Return Me.Group.OverflowButtonAccesibleObject
            End Get
        End Property

#End Region ' Fields

    End Class

#End Region ' NavigationOverflowButtonUIElement

End Namespace 'Infragistics.Win.UltraWinExplorerBar
