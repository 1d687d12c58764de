Namespace Infragistics.Win.UltraWinGrid

	''' <summary>
	''' Represents the UIElement that draws the ClickCell Button associated with the Cell that is in edit mode
	''' </summary>
	Public Class EditButtonUIElement
        Inherits ButtonWithStyleUIElement

        ''' <summary>
		''' Represents the UIElement that draws the ClickCell Button associated with the Cell that is in edit mode
		''' </summary>
		Public Sub New(ByVal parent As CellUIElement)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' Initializes the appearance to be used for drawing this embeddable element.
        ''' </summary>
        ''' <param name="appearance">Reference to the appearance to initialize.</param>
        ''' <param name="requestedProps">Param indicates the properties that need to be resolved.</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.Row.ResolveCellButtonAppearance(Me.Column, appearance, requestedProps)

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' Positions the child elements of the containing element.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Me.childElementsCollectionDirty = False

            Dim oldElements As UIElementsCollection = Me.ChildElements

            ' The old image element is extracted before the collection field is cleared, so it can
            ' be reused below.
            Dim imgUIElem As ImageUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(ImageUIElement), True), ImageUIElement)

            Me.childElementsCollection = Nothing

            Dim appData As New AppearanceData
            Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender

            Me.InitAppearance(appData, requestedProps)

            Dim buttonImage As Image = appData.GetImage(Me.Column.Layout.Grid.ImageList)

            If Not buttonImage Is Nothing Then
                Dim bounds As Rectangle = Me.RectInsideBorders
                Dim imageRect As Rectangle = bounds
                Dim imageSize As Size = buttonImage.Size
                Dim scaled As Boolean = False

                ' scale the image down to fit the bounds if it is too big
                If imageSize.Width > imageRect.Width OrElse imageSize.Height > imageRect.Height Then
                    ' The smaller ratio keeps the aspect ratio. For example, bounds 16x16 and
                    ' image 32x24 give ratios 0.5 and 0.667, so 0.5 is used and the image becomes
                    ' 16x12.
                    Dim widthRatio As Double = CDbl(bounds.Width) / CDbl(imageSize.Width)
                    Dim heightRatio As Double = CDbl(bounds.Height) / CDbl(imageSize.Height)
                    Dim ratio As Double = Math.Min(widthRatio, heightRatio)

                    If ratio < 1.0 Then
                        ' Math.Max keeps each side at least 1 pixel, even when the bounds are zero
                        ' wide or high.
                        imageRect.Width = Math.Max(1, CInt(Fix(ratio * imageSize.Width)))
                        imageRect.Height = Math.Max(1, CInt(Fix(ratio * imageSize.Height)))
                        scaled = True
                    End If
                End If

                ' Unset image alignments default to centred horizontally and vertically within the
                ' area inside the borders.
                Dim horizontalAlign As HAlign = If(appData.ImageHAlign <> HAlign.Default, appData.ImageHAlign, HAlign.Center)
                Dim verticalAlign As VAlign = If(appData.ImageVAlign <> VAlign.Default, appData.ImageVAlign, VAlign.Middle)

                DrawUtility.AdjustHAlign(horizontalAlign, imageRect, bounds)
                DrawUtility.AdjustVAlign(verticalAlign, imageRect, bounds)

                If imgUIElem Is Nothing Then
                    imgUIElem = New ImageUIElement(Me, buttonImage)
                Else
                    imgUIElem.Image = buttonImage
                End If

                imgUIElem.Rect = imageRect
                imgUIElem.Scaled = scaled

                Me.ChildElements.Add(CType(imgUIElem, UIElement))
            End If

            ' Any old elements that were not reused are dropped. When there is no image, the
            ' button ends up with no children.
            oldElements.Clear()
        End Sub

        ''' <summary>
        ''' Intentionally empty, so the edit button never draws a focus rect.
        ''' </summary>
        Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
        End Sub
    End Class


End Namespace
