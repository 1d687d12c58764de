Imports Infragistics.Win


Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    ''' An element that draws a label tool
    ''' </summary>
    Public Class LabelToolUIElement
        Inherits UIElement
        Implements IProvideToolElementResizeInfo


        ''' <summary>
        ''' Controls whether or not we respond to clicks.
        ''' </summary>
        Private leftButtonDown As Boolean = False

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        ''' <param name="parent">Parent element</param>
        ''' <param name="labelTool">The associated label tool</param>
        Friend Sub New(ByVal parent As UIElement, ByVal labelTool As ToolBase)
            MyBase.New(parent)

            ' We have to confine this functionality to the scope of toolbars only.
            If Not labelTool.OwnerIsToolbarInternal Then
                Return
            End If

            ' PrimaryContext is set only for tools owned by a toolbar; for any other owner Tool
            ' stays Nothing until InitializeElement assigns it, and ToolbarsManager and most
            ' overrides dereference Tool without checking it.
            Me.PrimaryContext = labelTool
        End Sub

        ''' <summary>
        ''' Initializes the appearance object with the properties that determine the look of this element. 
        ''' </summary>
        ''' <param name="appearance">The appearance data for the element.</param>
        ''' <param name="requestedProps">A value inicating which properties need to be resolved.</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            ' Resolve the appearance of the associated tool.
            '
            Me.Tool.ResolveAppearance(appearance, requestedProps, False, False)

            ' When the tool is vertical and both text alignments have been set,
            ' translate the alignments for the vertical orientation.
            '
            ' ------------------------------------------------------------------------------------------
            If Me.Tool.IsVertical AndAlso appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) _
                AndAlso appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                ' Both alignments must be set before translating, because the vertical translation
                ' maps each alignment from the pair; with only one set the other would be an
                ' unresolved default.
                Dim horizAlign As HAlign = appearance.TextHAlign
                Dim vertAlign As VAlign = appearance.TextVAlign

                ' The alignments are copied to locals, translated in place, and written back to
                ' the appearance.
                DrawUtility.VerticalTranslateAlignment(horizAlign, vertAlign, False)

                appearance.TextHAlign = horizAlign
                appearance.TextVAlign = vertAlign
            End If
            ' ------------------------------------------------------------------------------------------
        End Sub

        ''' <summary>
        ''' Called immediately after the element has been drawn
        ''' </summary>
        ''' <param name="drawParams">The parameters that were used at draw time</param>
        Protected Overrides Sub OnAfterDraw(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' Draw a rectangle around the selected tool.
            '
            If Me.ToolbarsManager.CustomizingTool(Me.Tool) Then
                ToolbarsManager.DrawToolSelectionRect(Me, drawParams, Me.Tool)
            End If

            ' If we are suposed to show the tool drag insertion point and the element
            ' at that location is us, draw it.
            '
            If Me.ToolbarsManager.ShouldDisplayInsertionPoint(Me.Tool, Me) Then
                ' The first argument tells the insertion-point drawing whether the tool runs
                ' horizontally.
                UltraToolbarsManager.DrawToolDragInsertionPoint(Not Me.Tool.IsVertical, Me.ToolbarsManager.DrawInsertionPointAtFarEnd, Me, drawParams)
            End If
        End Sub

        ''' <summary>
        ''' If the mouse button usually invokes an action on the control (such as clicking a button) it should 
        ''' be processed here. The mouse is over the area corresponding to the current element when this is 
        ''' called. This method is generally not called directly, but instead the associated UI Element is 
        ''' found by calling the ElementFromPoint method of the ControlUIElement and the action method is called 
        ''' directly on that element.
        ''' </summary>
        Protected Overrides Sub OnClick()
            ' Only respond if the mouse down was a left click.
            '
            If Not Me.leftButtonDown Then
                ' leftButtonDown comes from the last OnMouseDown, so a click that began with only
                ' the right or middle button raises no event.
                Return
            End If

            ' Not going to support clicking if we are in customization mode.
            '
            If Me.ToolbarsManager.Customizing Then
                Return
            End If

            ' The tool must be enabled
            '
            If Not Me.Tool.EnabledResolved Then
                ' A disabled tool neither counts the click nor raises ToolClick; the count is
                ' incremented before the event is raised.
                Return
            End If

            ' Increment the click count if recorded.
            '
            Me.Tool.IncrementClickCount()

            ' Invoke the tool click event.
            '
            Me.Tool.OnToolClick()
        End Sub

        ''' <summary>
        ''' Invoked if the mouse button is double clicked
        ''' </summary>
        ''' <param name="adjustableArea">True if the cursor is over the elements adjustable area, 
        ''' false otherwise. This parameter is set according to the value returned by the PointInNonClientArea 
        ''' method when this element was tested for the current mouse location. Generally, this parameter will 
        ''' be false unless the derived element class specifically overrides the PointInNonClientArea method 
        ''' and provides special functionality.</param>
        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
            ' Fire the tool double click event for label tools on a toolbar.
            '
            If Not TypeOf Me.Tool Is TaskPaneToolbarLabelTool AndAlso Me.Tool IsNot Nothing AndAlso Me.Tool.OwnerIsToolbarInternal Then
                ' Return skips the base handler. Unlike OnClick, this raises ToolDoubleClick even
                ' while customizing and for a disabled tool. TypeOf on Nothing is False, so a
                ' missing tool passes the first test and is then stopped by the IsNot Nothing
                ' check.
                ToolbarsManager.FireEvent(ToolbarEventIds.ToolDoubleClick, New ToolEventArgs(Me.Tool))
                Return
            End If

            ' Reached by TaskPaneToolbarLabelTool, by a missing tool and by tools not owned by a
            ' toolbar.
            MyBase.OnDoubleClick(adjustableArea)
        End Sub

        ''' <summary>
        ''' Invoked when the left or right mouse button is pressed
        ''' </summary>
        ''' <param name="e">The MouseEventArgs containing the event parameters</param>
        ''' <param name="adjustableArea">True if the cursor is over the elements adjustable area, 
        ''' false otherwise. This parameter is set according to the value returned by the PointInNonClientArea 
        ''' method when this element was tested for the current mouse location. Generally, this parameter will 
        ''' be false unless the derived element class specifically overrides the PointInNonClientArea method 
        ''' and provides special functionality.</param>
        ''' <param name="captureMouseForElement">If true, all subsequent mouse events will be directed to this 
        ''' element until either the mouse button is released or the CaptureMouse property is set to false. This 
        ''' parameter is ignored for the mouse down event.</param>
        ''' <returns>Returns true if further default processing by the control should be prevented, otherwise 
        ''' returns false.</returns>
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            ' Remember whether the left button was pressed.
            '
            Me.leftButtonDown = ((e.Button And MouseButtons.Left) = MouseButtons.Left)

            ' Not going to support clicking if we are in customization mode.
            '
            If Me.ToolbarsManager.Customizing Then
                ' The left-button flag has already been recorded above; returning True while
                ' customizing suppresses the control's default mouse processing, and OnClick
                ' repeats the customizing test because the flag alone does not reflect it.
                Return True
            End If

            ' PointInAdjustableArea implementation for label tools resides in the base class.
            ' We will take advantage of that.
            '
            ' ----------------------------------------------------------------------------
            If TypeOf Me.Tool Is TaskPaneToolbarLabelTool AndAlso MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement) Then
                ' AndAlso short-circuits, so the base handler, which holds the adjustable-area
                ' logic, runs only for TaskPaneToolbarLabelTool; every other label tool returns
                ' False and lets default processing continue.
                Return True
            End If
            ' ----------------------------------------------------------------------------

            Return False
        End Function

        ''' <summary>
        ''' Invoked when the mouse enters this element and no other elements are captured. An element 
        ''' which wants to be notified of this event needs to return true in the OnCtrlTabbingPush method.
        ''' </summary>
        Protected Overrides Sub OnMouseEnter()
            ' ------------------------------------------------------------------------------------
            If Me.ToolbarsManager Is Nothing Then
                Return
            ElseIf Me.ToolbarsManager.Customizing Then
                ' The base OnMouseEnter is also skipped on these early returns.
                Return
            End If

            Me.Tool.DisplayToolTip()
            ' ------------------------------------------------------------------------------------

            MyBase.OnMouseEnter()
        End Sub

        ''' <summary>
        ''' Invoked when the mouse is hovering (no appreciable movement) over this element and no other 
        ''' element is captured. An element which wants to be notified of this event needs to return true in 
        ''' the OnCtrlTabbingPush method.
        ''' </summary>
        Protected Overrides Sub OnMouseHover()
            Debug.Assert(Me.Tool.ToolbarsManager IsNot Nothing, "No ToolbarsManager")
            If Me.ToolbarsManager Is Nothing Then
                Return
            End If

            ' Set the ImmediateToolTipDisplayMode
            '
            Me.ToolbarsManager.ImmediateToolTipDisplayMode = True

            ' Only display the tooltip if no tool is active.
            '
            If Me.ToolbarsManager.ActiveTool Is Nothing Then
                ' A tooltip is suppressed while any tool is active.
                Me.Tool.DisplayToolTip()
            End If
        End Sub

        ''' <summary>
        ''' Invoked when the mouse leaves this element or another element is captured. An element which wants 
        ''' to be notified of this event needs to return true in the OnCtrlTabbingPush method.
        ''' </summary>
        Protected Overrides Sub OnMouseLeave()
            ' ------------------------------------------------------------------------------------
            If Me.ToolbarsManager Is Nothing Then
                Return
            ElseIf Me.ToolbarsManager.Customizing Then
                Return
            End If

            ' Hidden before the display mode is cleared; neither happens while customizing.
            Me.Tool.HideToolTip()

            ' Set the ImmediateToolTipDisplayMode
            '
            Me.ToolbarsManager.ImmediateToolTipDisplayMode = False
            ' ------------------------------------------------------------------------------------

            MyBase.OnMouseLeave()
        End Sub

        ''' <summary>
        ''' Invoked when the mouse is moved over this element and no other element is captured. An element 
        ''' which wants to be notified of this event needs to return true in the OnCtrlTabbingPush method.
        ''' </summary>
        ''' <param name="e">The MouseEventArgs containing the event parameters</param>
        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' ------------------------------------------------------------------------------------
            If Me.ToolbarsManager Is Nothing Then
                Return
            ElseIf Me.ToolbarsManager.Customizing Then
                Return
            End If
            ' Called on every move, not only on entry.
            Me.Tool.DisplayToolTip()
            ' ------------------------------------------------------------------------------------

            MyBase.OnMouseMove(e)
        End Sub

        ''' <summary>
        ''' Determines if the point specified by the 'point' argument is in this element's active area. The 
        ''' point is expected to be in client coordinates.
        ''' </summary>
        ''' <param name="point">A point representing the mouse location in client coordinates.</param>
        ''' <returns>True if the point is in the 'cut-out' area of this element. False otherwise</returns>
        Public Overrides Function PointInAdjustableArea(ByVal point As Point) As Boolean
            If Me.Tool.IsVertical Then
                ' The resize edges follow orientation: vertical tools resize at top and bottom,
                ' horizontal ones at left and right, matching CanResizeHeight and CanResizeWidth.
                Return UltraToolbarsManager.PointInToolResizeArea(ToolResizeEdges.Top Or ToolResizeEdges.Bottom, Me.Rect, point)
            Else
                Return UltraToolbarsManager.PointInToolResizeArea(ToolResizeEdges.Left Or ToolResizeEdges.Right, Me.Rect, point)
            End If
        End Function

        ''' <summary>
        ''' Returns true if this element wants mouse hover notifications
        ''' </summary>
        Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
            Get
                ' ----------------------------------------------------------------------------------------
                If Me.ToolbarsManager Is Nothing Then
                    Return False
                ElseIf Me.ToolbarsManager.Customizing Then
                    Return False
                End If
                ' Hover notifications are wanted only when there is non-empty resolved tooltip
                ' text; ToolTipTextResolved must not be Nothing here. Returning False while
                ' customizing is why OnMouseHover does not test Customizing itself.
                Return Me.Tool IsNot Nothing AndAlso Me.Tool.ToolTipTextResolved.Length > 0
                ' ----------------------------------------------------------------------------------------
            End Get
        End Property

        ''' <summary>
        ''' Called when position child element should be called ( VisibilityChanged notification )
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Debug.Assert(Me.Tool IsNot Nothing, "No Associated Tool!")

            ' An active tool lays out over its full rect including borders; otherwise the borders
            ' are excluded.
            Dim workingRect As Rectangle = If(Me.Tool.DrawAsActive, Me.Rect, Me.RectInsideBorders)

            ' Reset the text and image rects.
            '
            Dim textRect As Rectangle = System.Drawing.Rectangle.Empty
            Dim imageRect As Rectangle = System.Drawing.Rectangle.Empty

            Dim owningToolbar As UltraToolbar = Me.Tool.OwningToolbarInternal
            ' Holds the current children so ExtractExistingElement can reuse an existing text or
            ' image element instead of creating a new one each layout.
            Dim elements As Infragistics.Win.UIElementsCollection = Me.ChildElements

            ' Make sure to clear the cached children collection.
            '
            Me.childElementsCollection = Nothing

            ' Initialize child element and their rectangles.
            '
            Dim textElement As TextUIElement = Nothing
            Dim imageElement As ImageUIElement = Nothing

            ' If the tool has text then make sure we have a text ui element attached
            ' 
            If Me.Tool.InstanceDisplaysText Then
                ' Check the cache first
                '
                textElement = CType(UIElement.ExtractExistingElement(elements, GetType(TextUIElement), True), TextUIElement)

                If textElement Is Nothing Then
                    textElement = New TextUIElement(Me, Tool.CaptionResolved)
                Else
                    ' update the text on our existing element
                    '
                    textElement.Text = Tool.CaptionResolved
                End If

                ' Always show the hotkey prefix.
                '
                textElement.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show

                ' Set the vertical flag based on the orientation of the tool.
                '
                textElement.Vertical = Me.Tool.IsVertical

            End If

            ' If the tool has an image then check to see if we need to add an image element.
            '
            If Me.Tool.InstanceDisplaysImage Then

                ' Resolve the image related appearance properties.
                '
                Dim backColorAppearance As New AppearanceData()
                ' Only the image and its alignments are requested; the vertical alignment
                ' translation in InitAppearance touches text alignment only, so it has no effect
                ' on these.
                Dim requestedProps As AppearancePropFlags = AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image
                Dim image As Image = Nothing

                Me.InitAppearance(backColorAppearance, requestedProps)

                If backColorAppearance.Image IsNot Nothing Then
                    ' GetImage resolves the appearance image against the tool's ImageList.
                    image = backColorAppearance.GetImage(Me.Tool.ImageList)
                End If

                ' If there is no image in the appearance then get the default image
                ' from the tool itself, unless the tool displays text.
                '
                If image Is Nothing AndAlso Me.Tool.InstanceDisplaysText = False Then
                    ' The tool's default image is used only when no text is shown, so a captioned
                    ' label with no appearance image draws text alone.
                    image = Me.Tool.DefaultImage
                End If

                ' With no image no image element is created, and the text layout below then takes
                ' the no-image branches.
                If image IsNot Nothing Then

                    ' If the tool has an image then make sure we have a UIElement
                    '
                    ' Check the cache first
                    '
                    imageElement = CType(UIElement.ExtractExistingElement(elements, GetType(ImageUIElement), True), ImageUIElement)

                    If imageElement Is Nothing Then
                        imageElement = New ImageUIElement(Me, image)
                    Else
                        imageElement.Image = image
                    End If

                    ' Set the image color maps
                    '
                    imageElement.ColorMaps = Me.Tool.GetColorRemapTable(backColorAppearance.Image, True)
                End If

            End If

            ' The image rect is sized from the toolbar's resolved image size, not from the image's
            ' own dimensions.
            Dim workingSize As Size = Me.Tool.ImageSizeToolbarResolved

            If imageElement IsNot Nothing Then
                ' Starts as the whole working rect; a caption placement other than the four
                ' handled below leaves the image filling the working area.
                imageRect = workingRect
                If Me.Tool.IsVertical Then
                    ' A vertical tool turns the layout a quarter: Left/Right placement stacks
                    ' image and text along Y. Example: working width 24 and image width 16 give X
                    ' offset (24 - 16) \ 2 = 4.
                    If owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.LeftOfImage OrElse owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.RightOfImage Then

                        imageRect.X += (workingRect.Width - workingSize.Width) \ 2
                        imageRect.Width = workingSize.Width
                        imageRect.Height = workingSize.Height

                        If (textElement Is Nothing) Then
                            imageRect.Y += (workingRect.Height - imageRect.Height) \ 2
                        ElseIf owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.RightOfImage Then
                            ' RightOfImage on a vertical tool puts the image at the top, padded,
                            ' and the text below it.
                            imageRect.Y += ToolBase.DEFAULT_IMAGE_PADDING
                        Else
                            ' LeftOfImage puts the image against the bottom edge, padded.
                            imageRect.Y = workingRect.Bottom - imageRect.Height - ToolBase.DEFAULT_IMAGE_PADDING
                        End If

                    ElseIf owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.AboveImage OrElse owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.BelowImage Then

                        ' Above/Below on a vertical tool places image and text side by side along
                        ' X.
                        imageRect.Y += (workingRect.Height - workingSize.Height) \ 2
                        imageRect.Height = workingSize.Height
                        imageRect.Width = workingSize.Width

                        If (textElement Is Nothing) Then
                            imageRect.X += (workingRect.Width - workingSize.Width) \ 2
                        ElseIf owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.AboveImage Then
                            ' AboveImage on a vertical tool puts the image at the left, with the
                            ' text to its right.
                            imageRect.X += ToolBase.DEFAULT_IMAGE_PADDING
                        Else
                            imageRect.X = workingRect.Right - imageRect.Width - ToolBase.DEFAULT_IMAGE_PADDING
                        End If
                    End If
                Else
                    If owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.LeftOfImage OrElse owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.RightOfImage Then
                        ' Horizontal Left/Right placement centers the image vertically and sets
                        ' the side by placement.
                        imageRect.Y += (workingRect.Height - workingSize.Height) \ 2
                        imageRect.Height = workingSize.Height
                        imageRect.Width = workingSize.Width

                        If (textElement Is Nothing) Then
                            imageRect.X += (workingRect.Width - imageRect.Width) \ 2
                        ElseIf owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.RightOfImage Then
                            ' RightOfImage puts the image at the left, padded, with the text to
                            ' its right.
                            imageRect.X += ToolBase.DEFAULT_IMAGE_PADDING
                        Else
                            ' LeftOfImage puts the image against the right edge, padded.
                            imageRect.X = workingRect.Right - imageRect.Width - ToolBase.DEFAULT_IMAGE_PADDING
                        End If
                    ElseIf owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.AboveImage OrElse owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.BelowImage Then
                        imageRect.X += (workingRect.Width - workingSize.Width) \ 2
                        imageRect.Width = workingSize.Width
                        imageRect.Height = workingSize.Height

                        If (textElement Is Nothing) Then
                            imageRect.Y += (workingRect.Height - workingSize.Height) \ 2
                        ElseIf owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.AboveImage Then
                            ' AboveImage puts the image against the bottom edge, text on top.
                            imageRect.Y = workingRect.Bottom - imageRect.Height - ToolBase.DEFAULT_IMAGE_PADDING
                        Else
                            ' BelowImage puts the image at the top.
                            imageRect.Y += ToolBase.DEFAULT_IMAGE_PADDING
                        End If
                    End If
                End If
            End If

            If textElement IsNot Nothing Then

                ' Like the image rect, a placement other than the four handled leaves the text
                ' filling the working area.
                textRect = workingRect

                If Me.Tool.IsVertical Then
                    If owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.LeftOfImage OrElse owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.RightOfImage Then

                        ' Vertical text is drawn rotated, so the measured height becomes the width
                        ' and the width the height. Adding 1 before halving rounds the centering
                        ' offset up: width 24 and text height 13 give (1 + 24 - 13) \ 2 = 6.
                        textRect.X += (1 + workingRect.Width - Me.Tool.GetTextSize().Height) \ 2
                        textRect.Width = Me.Tool.GetTextSize().Height
                        textRect.Height = Me.Tool.GetTextSize().Width

                        If (imageElement Is Nothing) Then
                            ' Without an image the text starts one padding down and ends at the
                            ' bottom of the working rect.
                            textRect.Height = workingRect.Height - ToolBase.DEFAULT_TEXT_PADDING
                            textRect.Y += ToolBase.DEFAULT_TEXT_PADDING
                        Else
                            ' With an image the text height loses the image height and one
                            ' padding.
                            textRect.Height = workingRect.Height - imageRect.Height - ToolBase.DEFAULT_TEXT_PADDING

                            If owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.RightOfImage Then
                                ' RightOfImage on a vertical tool puts the text at the bottom,
                                ' below the image.
                                textRect.Y = workingRect.Bottom - textRect.Height - ToolBase.DEFAULT_TEXT_PADDING
                            Else
                                textRect.Y += ToolBase.DEFAULT_TEXT_PADDING
                            End If
                        End If


                    ElseIf owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.AboveImage OrElse owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.BelowImage Then
                        ' The text spans from one padding below the top to the bottom; only the X
                        ' position depends on the image.
                        textRect.Y += ToolBase.DEFAULT_TEXT_PADDING
                        textRect.Height = workingRect.Height - ToolBase.DEFAULT_TEXT_PADDING
                        textRect.Width = Me.Tool.GetTextSize().Height

                        If (imageElement Is Nothing) Then
                            textRect.X += (1 + workingRect.Width - Me.Tool.GetTextSize().Height) \ 2
                        Else

                            If owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.AboveImage Then
                                ' AboveImage on a vertical tool puts the text against the right
                                ' edge, padded.
                                textRect.X = workingRect.Right - Me.Tool.GetTextSize().Height - ToolBase.DEFAULT_TEXT_PADDING
                            Else
                                textRect.X += ToolBase.DEFAULT_TEXT_PADDING
                            End If

                        End If
                    End If
                Else
                    If owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.LeftOfImage OrElse owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.RightOfImage Then
                        ' Horizontal Left/Right placement centers the text vertically, rounding
                        ' the offset up as for vertical text.
                        textRect.Y += (1 + workingRect.Height - Me.Tool.GetTextSize().Height) \ 2
                        textRect.Height = Me.Tool.GetTextSize().Height

                        If (imageElement Is Nothing) Then
                            textRect.Width = workingRect.Width - ToolBase.DEFAULT_TEXT_PADDING
                            textRect.X += ToolBase.DEFAULT_TEXT_PADDING
                        Else
                            ' The text width shrinks by the image width and one padding.
                            textRect.Width = workingRect.Width - imageRect.Width - ToolBase.DEFAULT_TEXT_PADDING
                            If owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.RightOfImage Then
                                ' RightOfImage puts the text against the right edge, padded.
                                textRect.X = workingRect.Right - textRect.Width - ToolBase.DEFAULT_TEXT_PADDING
                            Else
                                textRect.X += ToolBase.DEFAULT_TEXT_PADDING
                            End If
                        End If
                    ElseIf owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.AboveImage OrElse owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.BelowImage Then
                        ' Above/Below text spans from one padding in to the right edge; only Y
                        ' depends on the image.
                        textRect.X += ToolBase.DEFAULT_TEXT_PADDING
                        textRect.Width = workingRect.Width - ToolBase.DEFAULT_TEXT_PADDING
                        textRect.Height = Me.Tool.GetTextSize().Height

                        If (imageElement Is Nothing) Then
                            textRect.Y += (1 + workingRect.Height - Me.Tool.GetTextSize().Height) \ 2
                        Else
                            If owningToolbar.SettingsResolved.CaptionPlacementResolved = TextPlacement.AboveImage Then
                                ' AboveImage puts the text at the top, padded, above the image.
                                textRect.Y += ToolBase.DEFAULT_TEXT_PADDING
                            Else
                                ' BelowImage puts the text against the bottom edge, padded.
                                textRect.Y = workingRect.Bottom - textRect.Height - ToolBase.DEFAULT_TEXT_PADDING
                            End If
                        End If
                    End If
                End If
            End If

            ' Set the element rects before adding them to the child element collection.
            If textElement IsNot Nothing Then
                textElement.Rect = textRect
            End If
            If imageElement IsNot Nothing Then
                imageElement.Rect = imageRect
            End If

            If textElement IsNot Nothing Then
                ' Text is added before the image.
                Me.ChildElements.Add(textElement)
            End If

            If imageElement IsNot Nothing Then
                Me.ChildElements.Add(imageElement)
            End If
        End Sub

        ''' <summary>
        ''' The associated tool instance
        ''' </summary>
        Public ReadOnly Property Tool() As ToolBase
            Get
                ' TryCast yields Nothing when no context was assigned or the context is not a
                ' ToolBase; callers other than OnDoubleClick and WantsMouseHoverNotification do
                ' not test for that.
                Return TryCast(Me.PrimaryContext, ToolBase)
            End Get
        End Property

        ''' <summary>
        ''' Helper property that gets a reference to the associated toolbars manager.
        ''' </summary>
        Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                ' Requires Tool to be non-Nothing; the "ToolbarsManager Is Nothing" checks in the
                ' mouse handlers only cover a tool that has no manager.
                Return Me.Tool.ToolbarsManager
            End Get
        End Property

        ''' <summary>
        ''' Unlike the constructor, this assigns the context without testing OwnerIsToolbarInternal,
        ''' so it is the only way a tool owned by something other than a toolbar becomes attached.
        ''' </summary>
        Friend Sub InitializeElement(ByVal labelTool As ToolBase)
            Me.PrimaryContext = labelTool
        End Sub

#Region "Interface 'IProvideToolElementResizeInfo' implementation"

        Private ReadOnly Property CanResizeHeight() As Boolean Implements IProvideToolElementResizeInfo.CanResizeHeight
            Get
                Return Me.Tool.IsVertical
            End Get
        End Property

        Private ReadOnly Property CanResizeWidth() As Boolean Implements IProvideToolElementResizeInfo.CanResizeWidth
            Get
                Return Not Me.Tool.IsVertical
            End Get
        End Property

#End Region

    End Class

End Namespace
