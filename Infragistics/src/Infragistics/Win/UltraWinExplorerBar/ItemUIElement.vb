' Lays out, draws and handles mouse input for one explorer bar item. During PositionChildElements
' it resolves appearance and chooses an images-only layout or an image-plus-text layout. In the
' image-plus-text layout it places an ItemImageAreaUIElement, an ItemTextAreaUIElement and, when
' an image is shown, a BetweenTextAndImageUIElement. Child elements from the previous pass are
' reused through ExtractExistingElement. Hot tracking, pressed state and focus are worked out on
' demand from the item's resolved settings and the live cursor and button state. The image and
' text area children call back into RefreshItemAreaDisplay, GetImage and ShouldDrawPressed.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinExplorerBar

Public Class ItemUIElement
    Inherits ItemUIElementBase

    ''' <summary>
    ''' Holds the button of the most recent press on this element.
    ''' </summary>
    Private lastButtonDown As System.Windows.Forms.MouseButtons = 0

#Region "Constructors"

    Public Sub New(ByVal parent As ItemAreaInnerUIElement, ByVal item As UltraExplorerBarItem)
        MyBase.New(parent, item)
    End Sub
#End Region 'Constructors

#Region "Drawing"

    ''' <summary>
    ''' In Office2003 view style a label-style item draws only a one-pixel line across its top edge
    ''' in the resolved BackColor2 and skips the base foreground. BorderSides below then supplies
    ''' the bottom edge.
    ''' </summary>
    Protected Overrides Sub DrawForeground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
        If Me.ExplorerBar.IsViewStyleOffice2003 AndAlso Me.Item.IsLabelStyle() = True Then
            ' Draw a line above the label to mimic the way OL2003 does it
            Dim data As New AppearanceData
            Dim requestedProps As AppearancePropFlags = AppearancePropFlags.BackColor2
            Me.InitAppearance(data, requestedProps)

            Dim pen As System.Drawing.Pen = Infragistics.Win.Utilities.CreatePen(data.BackColor2)
            Dim itemRect As System.Drawing.Rectangle = Me.Rect
            Dim pt1 As New System.Drawing.Point(itemRect.Left, itemRect.Top)
            Dim pt2 As New System.Drawing.Point(itemRect.Right - 1, itemRect.Top)
            drawParams.Graphics.DrawLine(pen, pt1, pt2)

            ' The pen is created per paint, so it is disposed here before returning.
            pen.Dispose()

            Return
        End If

        MyBase.DrawForeground(drawParams)
    End Sub

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return Me.Item.BorderStyleItemArea
        End Get
    End Property

    ''' <summary>
    ''' Office2003 label items keep only a bottom border, which pairs with the top line drawn in
    ''' DrawForeground.
    ''' </summary>
    Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
        Get
            If Me.ExplorerBar.IsViewStyleOffice2003 AndAlso Me.Item.IsLabelStyle = True Then
                Return System.Windows.Forms.Border3DSide.Bottom
            End If
            Return MyBase.BorderSides
        End Get
    End Property

    ''' <summary>
    ''' Draws a rectangle to indicate that the Explorerbar has the focus.
    ''' </summary>
    ''' <param name="drawParams">Contains parameters that can be used 
    ''' when drawing the element.</param>
    Protected Overrides Sub DrawFocus(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
        ' Inflating by -2 shrinks the rect 2 pixels on every side: a 100x20 inner rect becomes
        ' 96x16, offset by (2,2).
        Dim focusRect As System.Drawing.Rectangle = Me.RectInsideBorders
        focusRect.Inflate(-2, -2)
        drawParams.DrawFocusRectangle(focusRect)
    End Sub

    ''' <summary>
    ''' No focus rect is drawn without a hosting explorer bar, or for state button items in the
    ''' VisualStudio2005 toolbox style. Otherwise it is drawn only while the control has focus and
    ''' this element's item is the active item.
    ''' </summary>
    Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
        Get
            Dim explorerBarControl As UltraExplorerBar = Me.ExplorerBar

            If Nothing Is explorerBarControl Then
                Return False
            End If

            If explorerBarControl.IsVisualStudio2005ToolboxStyle AndAlso Me.Item IsNot Nothing AndAlso Me.Item.SettingsResolved.Style = ItemStyle.StateButton Then
                Return False
            End If

            Return explorerBarControl.Focused AndAlso explorerBarControl.ActiveItem Is Me.Item
        End Get
    End Property

#End Region	' Drawing

    ''' <summary>
    ''' Does nothing when the item or its explorer bar is missing, leaving the appearance untouched.
    ''' The last flag lets a HighlightEntireItem style, or a checked and hot tracked item, resolve
    ''' its background as hot tracking.
    ''' </summary>
    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        If (Nothing Is Me.Item) OrElse (Nothing Is Me.ExplorerBar) Then
            Return
        End If

        Me.Item.ResolveAppearanceHelper(appearance, _
            requestedProps, _
            False, _
            Me.Item.IsHotTracking, _
            Me.Item.Active, _
            Me.Item.CheckedResolved, _
            Me.Item.IsDisplayingLargeImages, _
            Me.ShouldResolveBackgroundAsHotTracking)
    End Sub

    ''' <summary>
    ''' The base handler runs before the item's own DoMouseDown, and the base result is what gets
    ''' returned.
    ''' </summary>
    Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
        ' Save off the mouse button and handle the event
        Me.lastButtonDown = e.Button

        Dim result As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

        Me.Item.DoMouseDown(e)

        Return result
    End Function

    ''' <summary>
    ''' A right button release shows the item's context menu outside design mode and returns True
    ''' without running the base handler. A plain left release dirties the children so the pressed
    ''' offsets are undone on the next layout.
    ''' </summary>
    Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        ' Show the context menu.
        '
        If (e.Button And System.Windows.Forms.MouseButtons.Right) = System.Windows.Forms.MouseButtons.Right Then
            If Not (Nothing Is Me.ExplorerBar) AndAlso Not Me.ExplorerBar.IsDesignMode Then
                Me.ExplorerBar.ShowItemContextMenu(Me.Item)
                Return True
            End If
        End If

        ' Exact equality, so a release reporting Left together with another button does not dirty
        ' the children.
        If CType(e.Button, Integer) = CType(System.Windows.Forms.MouseButtons.Left, Integer) Then
            Me.DirtyChildElements(True)
        End If

        Return MyBase.OnMouseUp(e)
    End Function

    ''' <summary>
    ''' Hot tracking can affect neighbouring layout, so the whole item area is refreshed and not
    ''' just this element.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter()
        MyBase.OnMouseEnter()

        ' Refresh the item area display when the item turns off
        ' hot tracking.
        ' 
        Me.RefreshItemAreaDisplay()
    End Sub

    Protected Overrides Sub OnMouseLeave()
        MyBase.OnMouseLeave()

        ' Refresh the item area display when the item turns off
        ' hot tracking.
        ' 
        Me.RefreshItemAreaDisplay()
    End Sub

#Region "Public Properties"

    ''' <summary>
    ''' Returns the hosting control as an UltraExplorerBar, but only when the item and its own
    ''' ExplorerBar are both set. Otherwise it returns Nothing.
    ''' </summary>
    Public ReadOnly Property ExplorerBar() As UltraExplorerBar
        Get
            If (Nothing Is Me.Item) OrElse (Nothing Is Me.Item.ExplorerBar) Then
                Return Nothing
            End If

            Return TryCast(Me.Control, UltraExplorerBar)
        End Get
    End Property

    Public ReadOnly Property Group() As UltraExplorerBarGroup
        Get
            If Not (Me.Item Is Nothing) Then
                Return Me.Item.Group
            End If
            Return Nothing
        End Get
    End Property

#End Region 'Public Properties

#Region "Private Properties"

    ''' <summary>
    ''' Uses the live cursor position in client coordinates, independent of enter and leave
    ''' notifications.
    ''' </summary>
    Friend ReadOnly Property IsMouseOver() As Boolean
        Get
            Dim pt As System.Drawing.Point = Me.Control.PointToClient(System.Windows.Forms.Cursor.Position)
            Return Me.Rect.Contains(pt)
        End Get
    End Property

    Friend ReadOnly Property IsLeftMouseButtonDown() As Boolean
        Get
            Return (System.Windows.Forms.Control.MouseButtons And _
                 System.Windows.Forms.MouseButtons.Left) = System.Windows.Forms.MouseButtons.Left
        End Get
    End Property

    ''' <summary>
    ''' True only while the left button is physically down and the cursor is inside this item.
    ''' ShouldDrawPressed uses it for the pressed look.
    ''' </summary>
    Friend ReadOnly Property IsMouseDownAndOver() As Boolean
        Get
            Return Me.IsLeftMouseButtonDown AndAlso Me.IsMouseOver
        End Get
    End Property

    ''' <summary>
    ''' Always False in edit mode or during a drag. Otherwise it needs hot tracking enabled, the
    ''' HighlightEntireItem style, and the cursor over this item.
    ''' </summary>
    Friend ReadOnly Property ShouldHighlight() As Boolean
        Get
            If Me.Item.ExplorerBar.IsInEditMode Then
                Return False
            ElseIf Me.Item.ExplorerBar.isInDragOperation Then
                Return False
            Else
                Return Me.Item.SettingsResolved.HotTracking AndAlso _
                        Me.Item.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightEntireItem AndAlso Me.IsMouseOver
            End If

        End Get
    End Property

    Friend ReadOnly Property IsStateButton() As Boolean
        Get
            Return Me.Item.IsStateButtonStyle
        End Get
    End Property

    ''' <summary>
    ''' Also true for a checked item that is hot tracked, whatever its hot track style, so checked
    ''' items pick up the hot tracking background.
    ''' </summary>
    Friend ReadOnly Property ShouldResolveBackgroundAsHotTracking() As Boolean
        Get

            Return (Me.Item.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightEntireItem) _
                OrElse (Me.Item.CheckedResolved AndAlso Me.Item.IsHotTracking)
        End Get
    End Property

    ''' <summary>
    ''' Checks run from cheapest exclusion to final state. ExplorerBar view style and label items
    ''' are never pressed, and neither are items whose click area does not contain the point, or any
    ''' item while the bar is dragging. Past those checks, a checked item or a left press over the
    ''' item draws pressed.
    ''' </summary>
    Friend ReadOnly Property ShouldDrawPressed() As Boolean
        Get
            If Me.ExplorerBar.IsViewStyleExplorerBar OrElse Me.Item.IsLabelStyle Then
                Return False
            End If

            If Not Me.Item.IsPointInClickArea() Then
                Return False
            End If

            If Me.ExplorerBar.IsDragging Then
                Return False
            End If

            ' The item is drawn pressed if it is checked or the
            ' mouse is down over it
            Return Me.Item.CheckedResolved OrElse Me.IsMouseDownAndOver
        End Get
    End Property

    ''' <summary>
    ''' True when the item is editing, has a custom editor or shows an ink button. Otherwise it is
    ''' true only when the editor has left or right buttons. When INFRAGISTICS_EDITORS is not
    ''' defined that case is always False. When False, PositionTextAreaElement shrinks the text area
    ''' to the measured text.
    ''' </summary>
    Private ReadOnly Property ShouldTextAreaUseAllAvailableSpace() As Boolean
        Get
            Dim editor As EmbeddableEditorBase = Me.Item.SettingsResolved.Editor


#If INFRAGISTICS_EDITORS Then
            Dim editorButton As Infragistics.Win.UltraWinEditors.EmbeddableEditorButtonBase = TryCast(editor, Infragistics.Win.UltraWinEditors.EmbeddableEditorButtonBase)
            Dim hasButton As Boolean = editorButton IsNot Nothing AndAlso _
                                       (editorButton.HasButtonsLeft OrElse editorButton.HasButtonsRight)
#Else
            Dim hasButton As Boolean = False
#End If

            ' If the item is in edit mode, has a custom editor or displays
            ' an ink button, it uses the full item text area.
            If Me.Item.IsInEditMode = FALSE AndAlso _
                Me.Item.HasCustomEditor = FALSE AndAlso _
                Me.Item.IsDisplayingInkButton = FALSE _
                    Then

                Return hasButton
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Nearest ancestor of that type, or Nothing when the element is not inside one.
    ''' </summary>
    Friend ReadOnly Property ItemAreaUIElement() As ItemAreaInnerUIElement
        Get
            Return TryCast(Me.GetAncestor(GetType(ItemAreaInnerUIElement)), _
                ItemAreaInnerUIElement)
        End Get
    End Property
#End Region 'Private Properties

#Region "Math"

#Region "Private Methods"

    ''' <summary>
    ''' Dirties the children of the enclosing item area and invalidates it. Every item in the area
    ''' is therefore repositioned and repainted, not only this one. Used by this element and its
    ''' image and text area children on mouse enter and leave.
    ''' </summary>
    Friend Sub RefreshItemAreaDisplay()
        Dim itemAreaElement As ItemAreaInnerUIElement = Me.ItemAreaUIElement
        If Not (itemAreaElement Is Nothing) Then
            itemAreaElement.DirtyChildElements(False)
            itemAreaElement.Invalidate(True)
        End If
    End Sub

    ''' <summary>
    ''' The old children are saved and the collection detached, so each layout pass starts empty and
    ''' reuses matching elements from the saved list. The appearance request covers font data and
    ''' alignments because text measuring and image placement both read them.
    ''' </summary>
    Protected Overrides Sub PositionChildElements()

        ' We need to mark the embeddables as not needed if we are reusing those elements. The same applies
        ' to the item area inner element's reset method as well.
        Dim elements As UIElementsCollection = Me.ChildElements
        Me.childElementsCollection = Nothing

        Dim appData As New Infragistics.Win.AppearanceData
        Dim requestedProps As Infragistics.Win.AppearancePropFlags = Infragistics.Win.AppearancePropFlags.FontName Or _
            Infragistics.Win.AppearancePropFlags.TextHAlign Or _
            Infragistics.Win.AppearancePropFlags.TextVAlign Or _
            Infragistics.Win.AppearancePropFlags.ImageHAlign Or _
            Infragistics.Win.AppearancePropFlags.ImageVAlign Or _
            Infragistics.Win.AppearancePropFlags.Image Or _
            Infragistics.Win.AppearancePropFlags.FontBold Or _
            Infragistics.Win.AppearancePropFlags.FontItalic Or _
            Infragistics.Win.AppearancePropFlags.FontUnderline Or _
            Infragistics.Win.AppearancePropFlags.FontStrikeout Or _
            Infragistics.Win.AppearancePropFlags.FontSize
        Me.InitAppearance(appData, requestedProps)

        ' Groups in LargeImages or SmallImages style show only the image, except for label items,
        ' which still take the text layout.
        Dim areImagesOnly As Boolean = _
            (Me.Item.Group.SettingsResolved.Style = GroupStyle.LargeImages OrElse Me.Item.Group.SettingsResolved.Style = GroupStyle.SmallImages) _
            AndAlso (Me.Item.SettingsResolved.Style <> ItemStyle.Label)

        If areImagesOnly Then
            Me.PositionChildElements_ImagesOnly(elements, appData)
        Else
            Me.PositionChildElements_ImagesWithText(elements, appData)
            ' Position the element between the text and the image
            If Me.Item.IsDisplayingImage Then
                ' Added only when an image is displayed. It sets its own rect after the image and
                ' text areas exist.
                Dim imageSpoon As BetweenTextAndImageUIElement = Me.GetBetweenTextAndImageUIElement(elements)
                imageSpoon.SetRect()
                Me.ChildElements.Add(imageSpoon)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The image area is anchored at the item's top-left corner and sized to ImageSize plus
    ''' padding. For example, a 32x32 image with 4 pixels of padding on every side gives a 40x40
    ''' area.
    ''' </summary>
    Private Sub PositionChildElements_ImagesOnly(ByVal oldElements As UIElementsCollection, ByRef appData As Infragistics.Win.AppearanceData)

        Dim div As System.Drawing.Rectangle = Me.RectInsideBorders
        Dim imagePadding As Padding = Nothing

        ' Get the image padding based on the style of the item
        If Me.Item.IsDisplayingLargeImages Then
            imagePadding = Me.ExplorerBar.Metrics.Item.ImagePaddingLarge
        Else
            imagePadding = Me.Item.ImagePaddingSmall
        End If

        ' Get the Image Element from the collection of old elements
        ' If it's Nothing then create another
        Dim imageAreaElement As ItemImageAreaUIElement = _
            Me.GetItemImageAreaUIElement(oldElements)
        If imageAreaElement Is Nothing Then
            Return
        End If

        Dim imageArea As System.Drawing.Size = Me.Item.ImageSize
        imageArea.Width += imagePadding.Left + imagePadding.Right
        imageArea.Height += imagePadding.Top + imagePadding.Bottom
        imageAreaElement.Rect = New System.Drawing.Rectangle(Me.Rect.Left, Me.Rect.Top, imageArea.Width, imageArea.Height)
        Me.ChildElements.Add(imageAreaElement)
    End Sub

    ''' <summary>
    ''' Creates the image area only when there is something to show or space to reserve. The text
    ''' area is always created, and is then laid out against the image area, which is Nothing when
    ''' absent.
    ''' </summary>
    Private Sub PositionChildElements_ImagesWithText(ByVal oldElements As UIElementsCollection, ByRef appData As Infragistics.Win.AppearanceData)

        Dim div As System.Drawing.Rectangle = Me.RectInsideBorders
        Dim imagePadding As Padding = Nothing

        ' Get the image padding based on the style of the item
        If Me.Item.IsDisplayingLargeImages Then
            imagePadding = Me.ExplorerBar.Metrics.Item.ImagePaddingLarge
        Else
            imagePadding = Me.Item.ImagePaddingSmall
        End If

        ' The image counts as available if GetImage finds one or the settings reserve image space.
        Dim imageAvailable As Boolean = GetImage(appData) IsNot Nothing OrElse Me.Item.SettingsResolved.ReserveImageSpace
        ' Image-oriented group styles always reserve the image area, even for items without an
        ' image.
        If Me.Item.Group.SettingsResolved.Style = GroupStyle.LargeImages OrElse Me.Item.Group.SettingsResolved.Style = GroupStyle.SmallImages _
            OrElse Me.Item.Group.SettingsResolved.Style = GroupStyle.LargeImagesWithTextBelow Then
            imageAvailable = True
        End If

        ' Only display the image if it is available
        Dim imageAreaElement As ItemImageAreaUIElement = Nothing
        If imageAvailable Then
            ' Get the Image Element from the collection of old elements
            ' If it's Nothing then create another
            imageAreaElement = Me.GetItemImageAreaUIElement(oldElements)
            If imageAreaElement Is Nothing Then
                Return
            End If

            Dim imageArea As System.Drawing.Size = Me.Item.ImageSize
            imageArea.Width += imagePadding.Left + imagePadding.Right
            imageArea.Height += imagePadding.Top + imagePadding.Bottom

            ' Width and height are recomputed inside SizeAndPositionImageAreaElement from the same
            ' padding.
            Me.SizeAndPositionImageAreaElement(imageAreaElement, appData, imagePadding)
            Me.ChildElements.Add(imageAreaElement)
        End If

        ' Always display the text
        Dim textAreaElement As UIElement = Me.GetItemTextAreaUIElement(oldElements)
        ' LargeImagesWithTextBelow stacks the text under the image instead of beside it.
        Dim textIsBelowImage As Boolean = Me.Item.Group.SettingsResolved.Style = GroupStyle.LargeImagesWithTextBelow
        Me.PositionTextAreaElement(textAreaElement, appData, imageAreaElement, textIsBelowImage)
        ChildElements.Add(textAreaElement)

    End Sub

    ''' <summary>
    ''' Aligns a padded image box within the full item rect. For example, with a left of 0, a width
    ''' of 200 and a 16-pixel image with 2 pixels of padding each side, the box is 20 wide. Center
    ''' then gives 0 + 100 - 10 = 90, and Right gives 200 - 20 = 180. The vertical alignments follow
    ''' the same arithmetic with Top, Middle and Bottom.
    ''' </summary>
    Private Sub SizeAndPositionImageAreaElement(ByVal imageAreaElement As ItemImageAreaUIElement, ByRef appData As Infragistics.Win.AppearanceData, ByVal imagePadding As Padding)
        ' If no image element, there's nothing to do
        If imageAreaElement Is Nothing Then
            Return
        End If

        Dim div As System.Drawing.Rectangle = Me.RectInsideBorders

        Dim imageArea As System.Drawing.Size = Me.Item.ImageSize
        imageArea.Width += imagePadding.Left + imagePadding.Right
        imageArea.Height += imagePadding.Top + imagePadding.Bottom

        Dim ArectImageArea As System.Drawing.Rectangle = Me.Rect
        Dim imageLeft As Integer = ArectImageArea.Left
        If appData.ImageHAlign = Infragistics.Win.HAlign.Center Then
            imageLeft = ArectImageArea.Left + (ArectImageArea.Width \ 2) - (imageArea.Width \ 2)
        ElseIf appData.ImageHAlign = Infragistics.Win.HAlign.Right Then
            imageLeft = ArectImageArea.Right - imageArea.Width
        End If

        Dim imageTop As Integer = ArectImageArea.Top
        If appData.ImageVAlign = Infragistics.Win.VAlign.Middle Then
            imageTop = ArectImageArea.Top + (ArectImageArea.Height \ 2) - (imageArea.Height \ 2)
        ElseIf appData.ImageVAlign = Infragistics.Win.VAlign.Bottom Then
            imageTop = ArectImageArea.Bottom - imageArea.Height
        End If

        imageAreaElement.Rect = New System.Drawing.Rectangle(imageLeft, imageTop, imageArea.Width, imageArea.Height)
    End Sub

    ''' <summary>
    ''' Reuses an image area from the previous pass when there is one. Enabled is refreshed from the
    ''' settings on every pass, whether the element is reused or new.
    ''' </summary>
    Private Function GetItemImageAreaUIElement(ByVal oldElements As UIElementsCollection) As ItemImageAreaUIElement
        Dim returnValue As ItemImageAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(ItemImageAreaUIElement), True), ItemImageAreaUIElement)

        If returnValue Is Nothing Then
            returnValue = New ItemImageAreaUIElement(Me)
        End If
        returnValue.Enabled = Me.Item.SettingsResolved.Enabled
        Return returnValue
    End Function

    Private Function GetItemTextAreaUIElement(ByVal oldElements As UIElementsCollection) As ItemTextAreaUIElement
        Dim returnValue As ItemTextAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(ItemTextAreaUIElement), True), ItemTextAreaUIElement)

        If returnValue Is Nothing Then
            returnValue = New ItemTextAreaUIElement(Me)
        End If
        returnValue.Enabled = Me.Item.SettingsResolved.Enabled
        Return returnValue
    End Function

    ''' <summary>
    ''' Reused when present. Unlike the image and text areas, its Enabled state is not touched here.
    ''' </summary>
    Private Function GetBetweenTextAndImageUIElement(ByVal oldElements As UIElementsCollection) As BetweenTextAndImageUIElement
        Dim returnValue As BetweenTextAndImageUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(BetweenTextAndImageUIElement), True), BetweenTextAndImageUIElement)

        If returnValue Is Nothing Then
            returnValue = New BetweenTextAndImageUIElement(Me)
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Starts from the item rect minus text padding, then moves the text clear of the image and
    ''' optionally shrinks it to the measured text. Alignment or MaxLines adjustments and the
    ''' Office2000 pressed offset come last.
    ''' </summary>
    Private Sub PositionTextAreaElement(ByVal textAreaElement As Infragistics.Win.UIElement, ByRef appData As Infragistics.Win.AppearanceData, ByRef imageAreaElement As ItemImageAreaUIElement, ByVal textIsBelowImage As Boolean)
        ' Set the rect of the new text area, shrinking it for the padding
        Dim rectTextArea As System.Drawing.Rectangle = UltraExplorerBarUtility.RectMinusPadding(Me.Rect, Me.ExplorerBar.Metrics.Item.TextPadding)

        ' Position the Item Text element with respect to the image element.
        Dim hasImageArea As Boolean = Not (imageAreaElement Is Nothing)
        Dim imageAreaWidth As Integer = If(hasImageArea, _
                                            imageAreaElement.Rect.Width, 0)
        Dim textAreaWidth As Integer = Me.Item.Group.ItemAreaWidth
        Dim maxAvailableTextWidth As Integer = UltraExplorerBarUtility.GetWidthAvailableForItemText(Me.Item, appData)
        Dim paddingBetweenTextAndImage As Integer = 0

        ' if NOT center alignment...
        '
        If hasImageArea AndAlso appData.ImageHAlign <> Infragistics.Win.HAlign.Center Then
            ' Get the amount of space between the text and image
            If appData.ImageHAlign = Infragistics.Win.HAlign.Left Then
                ' A left-aligned image takes the left side of the text-and-image padding. Any
                ' other non-centered alignment uses the right side.
                paddingBetweenTextAndImage = Me.ExplorerBar.Metrics.Item.PaddingBetweenTextAndImage.Left
            Else
                paddingBetweenTextAndImage = Me.ExplorerBar.Metrics.Item.PaddingBetweenTextAndImage.Right
            End If
        End If

        ' Beside the image, the horizontal space consumed is the image area width plus the gap.
        ' For example, a 40-wide area with a 4-pixel gap gives 44. It is 0 when the text sits
        ' below the image.
        Dim allCalculatedSpace As Integer = If(textIsBelowImage, 0, _
                                               imageAreaWidth + paddingBetweenTextAndImage)

        ' Only a left-aligned image pushes the text start right and narrows it by that amount. For
        ' other alignments the text rect is not narrowed here.
        If appData.ImageHAlign = Infragistics.Win.HAlign.Left Then
            rectTextArea = New System.Drawing.Rectangle(rectTextArea.Left + allCalculatedSpace, _
                rectTextArea.Top, _
                rectTextArea.Width - allCalculatedSpace, _
                rectTextArea.Height)
        End If

        ' With text below the image, the text rect moves down by the image area height plus the
        ' top gap, and shrinks in height by the same amount.
        If textIsBelowImage Then
            Dim verticalSpace As Integer = If(Not (imageAreaElement Is Nothing), imageAreaElement.Rect.Height, 0)

            allCalculatedSpace = verticalSpace + Me.ExplorerBar.Metrics.Item.PaddingBetweenTextAndImage.Top

            rectTextArea = New System.Drawing.Rectangle(rectTextArea.Left, _
                rectTextArea.Top + allCalculatedSpace, _
                rectTextArea.Width, _
                rectTextArea.Height - allCalculatedSpace)
        End If

        textAreaElement.Rect = New System.Drawing.Rectangle( _
                    rectTextArea.Left, _
                    rectTextArea.Top, _
                    rectTextArea.Width, _
                    rectTextArea.Height)

        ' Unless the text area should use all the available space,
        ' size it to the text
        If Me.ShouldTextAreaUseAllAvailableSpace = False Then

            ' Measured as a single line. This width decides below whether the text fits or must
            ' fall back to the MaxLines handling.
            Dim textSize As System.Drawing.Size = UltraExplorerBarUtility.GetSingleLineItemTextSize(Me.Item, appData)

            ' not sure just what magic number to add to the size
            textSize.Width += 2

            Dim heightDiff As Integer = 0

            ' Expand if HotTracking Text in Group_TextBelowImages
            '
            ' The group can be null if the item is being cloned. Added a check.
            ' 
            If Me.Group IsNot Nothing Then
                ' The group can be Nothing while the item is being cloned, hence the guard above.
                ' A text-highlighted item under the mouse in a text-below group gets 2 extra
                ' pixels of height and is moved up 2 pixels to make room for the frame.
                If Me.Group.SettingsResolved.Style = GroupStyle.LargeImagesWithTextBelow AndAlso _
                     Not Me.Item Is Nothing AndAlso Me.Item.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightText AndAlso _
                     Me.IsMouseOver = True Then

                    ' extra space for the frame
                    textSize.Height += 2
                    heightDiff = -2
                End If
            End If

            ' Text narrower than the available width is shrunk to its measured size and then
            ' aligned within the full text rect. Wider text keeps the full rect and may be
            ' height-limited by MaxLines.
            If textSize.Width < maxAvailableTextWidth Then
                allCalculatedSpace = maxAvailableTextWidth - textSize.Width

                textAreaElement.Rect = New System.Drawing.Rectangle( _
                    rectTextArea.Left, _
                    rectTextArea.Top + heightDiff, _
                    textSize.Width, _
                    textSize.Height)

                Me.AdjustPositionForTextAlignment(rectTextArea, textAreaElement, appData, textIsBelowImage)
            Else
                Me.AdjustForMaxLines(textAreaElement, textIsBelowImage)
            End If

            ' In Office2000 view style, a pressed item with HighlightEntireItem or HighlightText
            ' hot tracking nudges its text 1 pixel right and down, matching the image offset in
            ' the image area.
            If Me.ExplorerBar.IsViewStyleOffice2000 AndAlso Me.ShouldDrawPressed Then
                If Me.Item.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightEntireItem OrElse _
                    Me.Item.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightText Then
                    textAreaElement.Rect = New System.Drawing.Rectangle(textAreaElement.Rect.Left + 1, _
                        textAreaElement.Rect.Top + 1, _
                        textAreaElement.Rect.Width, _
                        textAreaElement.Rect.Height)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Left and Top alignment already match where the element was placed, so nothing moves.
    ''' </summary>
    Private Sub AdjustPositionForTextAlignment(ByVal textArea As System.Drawing.Rectangle, ByRef textAreaElement As Infragistics.Win.UIElement, ByRef appData As Infragistics.Win.AppearanceData, ByVal textIsBelowImage As Boolean)
        ' No need to mess with the position for Left/Top alignmnet
        If (appData.TextHAlign = Infragistics.Win.HAlign.Left) AndAlso _
            (appData.TextVAlign = Infragistics.Win.VAlign.Top) Then

            Return
        End If

        ' Find out how much empty space is available both horizontally &
        ' vertically in the text area
        Dim hzSpace As Integer = textArea.Width - textAreaElement.Rect.Width
        Dim vertSpace As Integer = textArea.Height - textAreaElement.Rect.Height

        ' The leftover space is split by alignment. For example, a 100-wide area holding 60-wide
        ' text leaves 40, which moves Right text by 40 and Center text by 20.
        Dim tOx As Integer = textAreaElement.Rect.Left
        Dim tOy As Integer = textAreaElement.Rect.Top
        If appData.TextHAlign = HAlign.Right Then
            tOx += hzSpace
        ElseIf appData.TextHAlign = HAlign.Center Then
            tOx += hzSpace \ 2
        End If
        ' Bottom alignment is ignored when the text is below the image, keeping it directly under
        ' the image. Middle still centers in that case.
        If appData.TextVAlign = VAlign.Bottom AndAlso Not textIsBelowImage Then
            tOy += vertSpace
        ElseIf appData.TextVAlign = VAlign.Middle Then
            tOy += vertSpace \ 2
        End If

        ' Adjust the text's bounds to adjust for textAlignment
        textAreaElement.Rect = New System.Drawing.Rectangle( _
            tOx, tOy, _
            textAreaElement.Rect.Width, textAreaElement.Rect.Height)
    End Sub

    ''' <summary>
    ''' Limits the text area to MaxLines rows of text when the text is too wide for one line. A
    ''' MaxLines of 1 leaves the rect unchanged.
    ''' </summary>
    Private Sub AdjustForMaxLines(ByRef textAreaElement As Infragistics.Win.UIElement, ByVal textIsBelowImage As Boolean)
        Dim maxLines As Integer = Me.Item.SettingsResolved.MaxLines
        If maxLines = 1 Then
            Return
        End If

        Dim appData As New AppearanceData
        Dim requestedProperties As AppearancePropFlags = _
            AppearancePropFlags.FontName _
            Or AppearancePropFlags.TextVAlign _
            Or AppearancePropFlags.FontBold _
            Or AppearancePropFlags.FontItalic _
            Or AppearancePropFlags.FontUnderline _
            Or AppearancePropFlags.FontStrikeout _
            Or AppearancePropFlags.FontSize

        Me.InitAppearance(appData, requestedProperties)

        ' Falls back to the control font when the appearance carries no font data or CreateFont
        ' returns Nothing.
        Dim textFont As System.Drawing.Font = Me.ExplorerBar.Font
        Dim newFont As System.Drawing.Font = Nothing
        If appData.HasFontData Then
            newFont = appData.CreateFont(textFont)
            If Not Nothing Is newFont Then
                textFont = newFont
            End If
        End If

        ' The cached graphics is released right after measuring. The font created here is disposed
        ' afterwards because this method owns it.
        Dim g As System.Drawing.Graphics = DrawUtility.GetCachedGraphics(Me.ExplorerBar)
        Dim actualItemTextSize As System.Drawing.Size = DrawUtility.MeasureString(g, Me.Item.Text, textFont).ToSize
        DrawUtility.ReleaseCachedGraphics(g)

        If Nothing IsNot newFont Then
            newFont.Dispose()
        End If

        ' Only change the rect if the actual width is greater than the available width.
        If actualItemTextSize.Width < textAreaElement.Rect.Width Then
            ' Text narrower than the area fits on one line, so no height limit is applied.
            Return
        End If

        Dim actualItemHeight As Integer = actualItemTextSize.Height
        ' Line height times the line limit. For example, 15-pixel lines with MaxLines 2 allow 30
        ' pixels.
        Dim maxItemHeight As Integer = actualItemHeight * maxLines

        ' An area already no taller than the limit is left as is.
        If textAreaElement.Rect.Height <= maxItemHeight Then
            Return
        End If

        'Adjust the height and vertical position based on the alignment
        'The text always wraps normally and starts at the top.  If additional lines of
        'text are anchored against the bottom or center of the available vertical space
        'then it appears that they go past the upper bound of the available space.  We
        'deal with that here in the case of Center and Bottom by reducing the height and
        'adjusting the Y coordinate downwards.
        Dim yOffset As Integer = 0
        ' For a 60-pixel area limited to 30, Middle shifts the text down 15 and Bottom shifts it
        ' down 30. Bottom is skipped when the text is below the image.
        If appData.TextVAlign = VAlign.Middle Then
            yOffset = (textAreaElement.Rect.Height - maxItemHeight) \ 2
        ElseIf appData.TextVAlign = VAlign.Bottom AndAlso Not textIsBelowImage Then
            yOffset = textAreaElement.Rect.Height - maxItemHeight
        End If
        textAreaElement.Rect = New System.Drawing.Rectangle(textAreaElement.Rect.Left, _
            textAreaElement.Rect.Top + yOffset, _
            textAreaElement.Rect.Width, maxItemHeight)

    End Sub

#End Region 'Private Method

#Region "Friend Methods"

    ''' <summary>
    ''' Shared by the text layout here and by the image area child. An appearance image is resolved
    ''' against the large or small image list, then the item's default image is used when
    ''' UseDefaultImage is set, else Nothing.
    ''' </summary>
    Friend Function GetImage(ByRef appData As Infragistics.Win.AppearanceData) As System.Drawing.Image
        If Not appData.Image Is Nothing Then
            Return appData.GetImage(Me.ImageList)
        End If

        ' If there's no appData image, see if we should show default item image.
        If Me.Item.SettingsResolved.UseDefaultImage Then
            Return Me.Item.ExplorerBar.GetDefaultItemImage(Me.Item)
        End If

        Return Nothing
    End Function

#End Region 'Friend Methods

    ''' <summary>
    ''' Selected by whether the item currently displays large images, so the same appearance image
    ''' can resolve from either list.
    ''' </summary>
    Friend ReadOnly Property ImageList() As System.Windows.Forms.ImageList
        Get
            Return If(Me.Item.IsDisplayingLargeImages, Me.Item.ExplorerBar.ImageListLarge, Me.Item.ExplorerBar.ImageListSmall)
        End Get
    End Property

#End Region 'Math

End Class

End Namespace
