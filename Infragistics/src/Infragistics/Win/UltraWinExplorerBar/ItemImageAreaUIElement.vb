' Draws the image part of an explorer bar item and lays out the single image element inside it.
' The parent ItemUIElement creates and sizes this area. PositionChildElements then resolves the
' image appearance, gets the picture through the parent's GetImage, reuses or creates an
' ImageUIElement, and centers it in this area. Drawing and layout state is read from the item
' reached through the parent element. Mouse enter and leave hand off to the parent so the whole
' item area is laid out and repainted again.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinExplorerBar

Public Class ItemImageAreaUIElement
    Inherits UIElement

    Public Sub New(ByVal parent As ItemUIElement)
        MyBase.New(parent)
    End Sub

#Region "Public Methods"

    ''' <summary>
    ''' Resolved through the parent element, which the constructor requires to be an ItemUIElement.
    ''' </summary>
    Public ReadOnly Property Item() As UltraExplorerBarItem
        Get
            Dim parentItemElement As ItemUIElement = TryCast(Me.parentElement, ItemUIElement)
            Return parentItemElement.Item
        End Get
    End Property

#End Region 'Public Methods

#Region "Math"

#Region "Protected Methods"

    ''' <summary>
    ''' A checked item never gets a background from this element. Otherwise the background is
    ''' painted only while the item is hot tracked with the HighlightImage style, so the image area
    ''' lights up independently of the text area.
    ''' </summary>
    Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)

        If Me.Item.CheckedResolved Then
            Return
        End If

        ' If it should highlight, let the base class draw the background of 
        ' the rectangle. Otherwise, do nothing.
        If Item.IsHotTracking AndAlso _
            Me.Item.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightImage _
            Then
            MyBase.DrawBackColor(drawParams)
        End If

    End Sub

    ''' <summary>
    ''' Overriding with an empty body suppresses the background image the base drawing would
    ''' otherwise paint inside this area.
    ''' </summary>
    Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
        'Empty method to prevent AppearanceData.DrawImageBackground from
        'drawing what we don't need
    End Sub

    ''' <summary>
    ''' Rebuilds the children on every layout pass. An ImageUIElement from the previous pass is
    ''' pulled out of the saved collection and re-added, so it survives only while there is an
    ''' image. With no image the area ends up with no children.
    ''' </summary>
    Protected Overrides Sub PositionChildElements()

        Dim div As System.Drawing.Rectangle = Me.RectInsideBorders

        ' We need to mark the embeddables as not needed if we are reusing those elements. The same applies
        ' to the item area inner element's reset method as well.
        Dim elements As UIElementsCollection = Me.ChildElements
        ' Detaching the current collection lets the Add at the end start from an empty child list,
        ' while the old elements stay reachable through the saved reference for reuse.
        Me.childElementsCollection = Nothing

        Dim appData As New Infragistics.Win.AppearanceData
        Dim requestedProps As Infragistics.Win.AppearancePropFlags = Infragistics.Win.AppearancePropFlags.ImageHAlign _
            Or Infragistics.Win.AppearancePropFlags.ImageVAlign _
            Or Infragistics.Win.AppearancePropFlags.Image

        ' Only the image and its alignments are resolved, since layout here needs nothing else.
        Me.InitAppearance(appData, requestedProps)

        Dim imagePadding As Padding
        If Item.IsDisplayingLargeImages Then
            imagePadding = Item.ExplorerBar.Metrics.Item.ImagePaddingLarge
        Else
            imagePadding = Item.ImagePaddingSmall
        End If

        ' Either the appearance image from the item's large or small image list, or the item's
        ' default image, or Nothing.
        Dim itemImage As System.Drawing.Image = Me.ItemUIElement.GetImage(appData)

        Dim imageElement As ImageUIElement = _
            Me.GetImageUIElement(elements, itemImage)

        ' There is no image element when there is no image
        If imageElement Is Nothing Then
            Return
        End If

        Me.InitializeImageUIElement(imageElement, appData)

        Me.ChildElements.Add(imageElement)
    End Sub

    ''' <summary>
    ''' Passes False where the text area passes its edit mode, so the image area is always resolved
    ''' as not editing. The final flag is true only for the HighlightImage hot track style.
    ''' </summary>
    Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
        If (Nothing Is Me.Item) OrElse (Nothing Is Me.Item.ExplorerBar) Then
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

    Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
        Get
            Return Item.BorderStyleItemImageArea
        End Get
    End Property

#End Region 'Protected Methods

#Region "Private Properties"

    Friend ReadOnly Property ShouldResolveBackgroundAsHotTracking() As Boolean
        Get
            Return (Me.Item.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightImage)
        End Get
    End Property

#End Region 'Private Properties

#Region "Protected Methods"

    ''' <summary>
    ''' The hot tracked part of the item can change on entry, so the parent item area is dirtied and
    ''' invalidated rather than just this element.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter()
        MyBase.OnMouseEnter()
        ' Refresh the item area display when the item turns off
        ' hot tracking.
        ' 
        Me.ItemUIElement.RefreshItemAreaDisplay()
    End Sub

    Protected Overrides Sub OnMouseLeave()
        MyBase.OnMouseLeave()
        ' Refresh the item area display when the item turns off
        ' hot tracking.
        ' 
        Me.ItemUIElement.RefreshItemAreaDisplay()
    End Sub

#End Region 'Protected Methods

#Region "Private Methods"

    ''' <summary>
    ''' Centers the image in this area using integer halves. For a 40x40 area and a 32x32 ImageSize
    ''' the margin is 20-16 = 4 on each axis. In XP view style 2 extra pixels are reserved for the
    ''' shadow, giving a 34x34 rect. In Office2000 style a pressed item shifts the image right and
    ''' down by 1 pixel.
    ''' </summary>
    Private Sub InitializeImageUIElement(ByVal imageElement As ImageUIElement, ByRef appData As AppearanceData)
        Dim div As System.Drawing.Rectangle = Me.RectInsideBorders

        Dim imagePadding As Padding
        If Item.IsDisplayingLargeImages Then
            imagePadding = Item.ExplorerBar.Metrics.Item.ImagePaddingLarge
        Else
            imagePadding = Item.ImagePaddingSmall
        End If

        ' Size the image element to the size of the image
        ' and position it accordingly
        Dim imageWidth As Integer = Item.ImageSize.Width
        Dim imageHeight As Integer = Item.ImageSize.Height

        ' Set the transparent color for the image element
        Dim imageTransparentColor As System.Drawing.Color = Item.ExplorerBar.ImageTransparentColor
        UltraExplorerBarUtility.ApplyTransparentColor(imageElement, imageTransparentColor)

        ' Scale the image if the size is different from the actual
        ' Rect
        If imageElement.ImageRect.Size = Item.ImageSize Then
            imageElement.Scaled = False
        Else
            imageElement.Scaled = True
        End If
        imageElement.Enabled = Item.SettingsResolved.Enabled


        ' Must be set before the position is set to work correctly.
        imageElement.Shadowed = ShouldShadowImage
        imageElement.ReserveShadowSpace = Item.ExplorerBar.IsViewStyleXP

        ' Offset the image by one pixel when it is drawn pressed
        Dim offset As Integer = 0
        If Item.ExplorerBar.IsViewStyleOffice2000 AndAlso Me.ItemUIElement.ShouldDrawPressed Then
            offset = 1
        End If

        ' Integer division, so an odd difference rounds toward zero: a 41-wide area with a 32-wide
        ' image gives 20-16 = 4.
        Dim rectMargin As New System.Drawing.Size((Me.Rect.Width \ 2) - (imageWidth \ 2), _
                                             (Me.Rect.Height \ 2) - (imageHeight \ 2))

        Dim shadowOffset As Integer = 0
        If imageElement.ReserveShadowSpace Then
            shadowOffset = 2
        End If

        imageElement.Rect = New System.Drawing.Rectangle( _
            Me.Rect.Left + rectMargin.Width + offset, _
            Me.Rect.Top + rectMargin.Height + offset, _
            imageWidth + shadowOffset, imageHeight + shadowOffset)
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no image, which is how the caller knows to leave the area
    ''' empty. A reused element has its image replaced, Enabled reset to True and its color maps
    ''' cleared before InitializeImageUIElement sets the final Enabled value.
    ''' </summary>
    Private Function GetImageUIElement(ByVal oldElements As UIElementsCollection, ByVal image As System.Drawing.Image) As ImageUIElement
        If image Is Nothing Then
            Return Nothing
        End If

        Dim returnValue As ImageUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(ImageUIElement), True), ImageUIElement)

        If returnValue Is Nothing Then
            returnValue = New ImageUIElement(Me, image)
        Else
            returnValue.Image = image
            returnValue.Enabled = True
            returnValue.ColorMaps = Nothing
        End If
        Return returnValue
    End Function

#End Region 'Private Methods

#End Region 'Math

#Region "Private Properties"

    Friend ReadOnly Property ItemUIElement() As ItemUIElement
        Get
            Return TryCast(Me.parentElement, ItemUIElement)
        End Get
    End Property

    ''' <summary>
    ''' A shadow is drawn only in XP view style, for an enabled area whose item is currently hot
    ''' tracked with a style other than NoHighlight and that is not drawn pressed.
    ''' </summary>
    Friend ReadOnly Property ShouldShadowImage() As Boolean
        Get
            Return Me.Enabled _
                AndAlso (Me.Item.ExplorerBar.IsViewStyleXP) _
                    AndAlso (Me.Item.SettingsResolved.HotTrackStyle <> ItemHotTrackStyle.NoHighlight) _
                    AndAlso Me.Item.IsHotTracking _
                    AndAlso Not Me.ItemUIElement.ShouldDrawPressed
        End Get
    End Property

    ''' <summary>
    ''' Always False during edit mode or a drag. Otherwise it needs hot tracking enabled, the
    ''' HighlightImage style, and the cursor over the parent item rather than over this area alone.
    ''' </summary>
    Friend ReadOnly Property ShouldHighlight() As Boolean
        Get
            If Me.Item.ExplorerBar.IsInEditMode Then
                Return False
            ElseIf Me.Item.ExplorerBar.isInDragOperation Then
                Return False
            Else
                Dim itemUI As ItemUIElement = TryCast(Me.parentElement, ItemUIElement)
                Return Me.Item.SettingsResolved.HotTracking AndAlso Me.Item.SettingsResolved.HotTrackStyle = ItemHotTrackStyle.HighlightImage AndAlso itemUI.IsMouseOver
            End If
        End Get
    End Property

    ''' <summary>
    ''' Samples the live cursor position in client coordinates rather than relying on mouse events,
    ''' so it is correct even between enter and leave notifications.
    ''' </summary>
    Friend ReadOnly Property IsMouseOver() As Boolean
        Get
            Dim pt As System.Drawing.Point = Me.Control.PointToClient(System.Windows.Forms.Cursor.Position)
            Return Me.Rect.Contains(pt)
        End Get
    End Property

    Friend ReadOnly Property IsMouseDown() As Boolean
        Get
            ' Reads the global button state, so it reports the left button held down even if the
            ' press began outside this element.
            Return (System.Windows.Forms.Control.MouseButtons And _
                 System.Windows.Forms.MouseButtons.Left) = System.Windows.Forms.MouseButtons.Left
        End Get
    End Property

#End Region 'Private Properties

End Class
End Namespace
