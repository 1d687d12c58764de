Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' Represents the UIElement that draws the ClickCell Button within a row’s cell
    ''' </summary>
    Public Class CellButtonUIElement
        Inherits ButtonWithStyleUIElement

        ''' <summary>
        ''' Represents the UIElement that draws the ClickCell Button within a row’s cell
        ''' </summary>
        Friend Sub New(ByVal parent As CellUIElement)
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
            ' The collection is read into oldElements before the field is cleared. Existing image
            ' and text elements can then be pulled out and reused instead of recreated.
            Me.childElementsCollectionDirty = False

            Dim oldElements As UIElementsCollection = Me.ChildElements

            Me.childElementsCollection = Nothing

            Dim cellElement As CellUIElement = DirectCast(Parent, CellUIElement)

            Dim cellRow As UltraGridRow = cellElement.Row
            Dim cellColumn As UltraGridColumn = cellElement.Column

            ' get the value from the row's cell, not from the value provider so we
            ' don't call out to the user for a value we don't intend to use
            Dim currentCellValue As Object = cellRow.GetCellValue(cellColumn)

            ' A cell value that is an Image is shown as a picture in place of the button text.
            If TypeOf currentCellValue Is Image Then
                Dim imageElement As ImageUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(ImageUIElement), True), ImageUIElement)

                If imageElement Is Nothing Then
                    imageElement = New ImageUIElement(Me, DirectCast(currentCellValue, System.Drawing.Image))
                Else
                    imageElement.Image = DirectCast(currentCellValue, System.Drawing.Image)
                End If

                Dim imageAppearance As New AppearanceData
                Dim imageRequestedProps As AppearancePropFlags = AppearancePropFlags.AllRender

                cellRow.ResolveCellButtonAppearance(cellColumn, imageAppearance, imageRequestedProps)
                cellColumn.Layout.ResolvedCachedCellAppearance(cellRow, cellColumn, imageAppearance, imageRequestedProps)

                ' The picture is placed using the cell appearance's text alignment. It is not
                ' placed using image alignment.
                CellUIElementBase.PositionImageElement(DirectCast(currentCellValue, System.Drawing.Image), imageElement, Me.RectInsideBorders, imageAppearance.TextHAlign, imageAppearance.TextVAlign)

                ' if its visible then add it to the collection and we're done
                ' else just treat the image as a normal value and not an image
                If imageElement.Rect.Width > 0 AndAlso imageElement.Rect.Height > 0 Then
                    Me.ChildElements.Add(imageElement)
                    ' Any old elements not reused are discarded, so no stale children survive.
                    oldElements.Clear()
                    Return
                End If
            End If

            Dim appearance As New AppearanceData
            Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender

            Me.InitAppearance(appearance, requestedProps)

            Dim cellRect As Rectangle = Me.Rect
            Dim buttonRect As Rectangle = cellRect

            ' Cell borders are removed before the button image is placed. Padding is removed only
            ' afterwards, so padding shrinks the text area but not the image area.
            cellElement.Column.Header.AdjustForCellBorders(buttonRect)

            Dim buttonImage As Image = appearance.GetImage(Me.Column.Layout.Grid.ImageList)

            If Not buttonImage Is Nothing Then
                Dim imageRect As Rectangle = buttonRect

                Dim imageScaled As Boolean = cellElement.Column.Header.AdjustForCellPicture(buttonRect, imageRect, appearance)

                Dim imageElement As ImageUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(ImageUIElement), True), ImageUIElement)

                If imageElement Is Nothing Then
                    imageElement = New ImageUIElement(Me, buttonImage)
                Else
                    imageElement.Image = buttonImage
                End If

                imageElement.Rect = imageRect
                imageElement.Scaled = imageScaled

                ' While pressed, the image shifts 2 pixels right and down to follow the sunken
                ' button. For example, (10, 4) becomes (12, 6).
                If Me.IsPressed Then
                    Dim pressedRect As Rectangle = imageElement.Rect
                    pressedRect.Offset(2, 2)
                    imageElement.Rect = pressedRect
                End If

                Me.ChildElements.Add(imageElement)
            End If

            ' This applies the cell padding to the area left for the text.
            cellElement.Column.Header.AdjustForCellPadding(buttonRect)

            ' get or create a text ui element
            Dim textUIElement As DependentTextUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(DependentTextUIElement), True), DependentTextUIElement)

            If textUIElement Is Nothing Then
                ' An existing text element is re-pointed at this cell's row rather than rebuilt.
                textUIElement = New DependentTextUIElement(Me, cellElement.Row)
            Else
                textUIElement.InitProvider(cellElement.Row)
            End If

            textUIElement.Rect = buttonRect

            Me.ChildElements.Add(CType(textUIElement, UIElement))

            oldElements.Clear()
        End Sub

        ''' <summary>
        ''' Does not draw an image background for the button.
        ''' </summary>
        ''' <param name="drawParams">Drawing parameters.</param>
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
            Return
        End Sub

        ''' <summary>
        ''' Gets value indicating whether the focus rect should be drawn for this element
        ''' </summary>
        Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
            Get
                ' if we have no cell or we're not the active cell then return false
                Dim cellElement As CellUIElement = TryCast(Me.GetAncestor(GetType(CellUIElement)), CellUIElement)
                ' No focus rect is drawn unless the element sits in a cell that has been allocated
                ' and that cell is the active cell.
                If cellElement Is Nothing OrElse Not cellElement.HasCell OrElse Nothing Is cellElement.Cell OrElse Not cellElement.Cell.IsActiveCell Then
                    Return False
                End If
                ' if the column and row are equal to the active column and active
                ' row then return true
                Dim cell As UltraGridCell = cellElement.Cell
                Dim rowRegion As RowScrollRegion = TryCast(Me.GetContext(GetType(RowScrollRegion)), RowScrollRegion)
                Dim colRegion As ColScrollRegion = TryCast(Me.GetContext(GetType(ColScrollRegion)), ColScrollRegion)

                ' With split scroll regions the same cell can appear more than once. Only the copy
                ' in the active row and column regions draws the focus rect.
                Return rowRegion Is cell.Layout.Grid.ActiveRowScrollRegion AndAlso colRegion Is cell.Layout.Grid.ActiveColScrollRegion
            End Get
        End Property

        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            ' Marking the children dirty makes the next layout recompute the 2-pixel pressed
            ' offset after the button state changes.
            MyBase.OnMouseUp(e)

            ' mark children for reposition
            Me.DirtyChildElements()

            ' Returns False after the base handling.
            Return False
        End Function
    End Class

End Namespace
