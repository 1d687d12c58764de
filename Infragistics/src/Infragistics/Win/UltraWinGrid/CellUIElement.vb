' Lays out a grid cell's child elements inside its border rectangle and paints the cell text
' itself when no full editor covers the cell. Positioning reuses existing children: it pulls known
' element types out of the child collection, clears it, and re-adds only what is still needed.
' Each added element (error icon, cell button, edit button, image renderer or editor element)
' carves its space out of a shrinking rectangle. When a button or image fills the cell,
' positioning sets the shared cellDisplayStyle field to FullEditorDisplay, and the draw overrides
' read it to skip text, back color and most image painting. A cached reference to a containing
' merged cell element makes the element report itself as not drawn and limits up/down adjustments
' to the last row of the merged range.
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports Infragistics.Shared


Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' The main element holding element representing a cell.
    ''' </summary>
    Public Class CellUIElement

        Inherits CellUIElementBase

        Friend Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public Sub New(ByVal parent As UIElement, ByVal column As UltraGridColumn)
            MyBase.New(parent, column)
        End Sub

#Region "Private Methods"

        ' Returns the text of the cell. Also checks the DisplayStyle of the element.
        '
        Friend Function GetCellTextHelper() As String
            Dim cellRow As UltraGridRow = Me.Row
            Dim cellColumn As UltraGridColumn = Me.Column
            Dim dataValue As Object

            ' In PlainText mode the raw row value is converted with ToString, bypassing the row's
            ' formatted text, and both Nothing and DBNull fall back to the column's resolved null
            ' text.
            If Infragistics.Win.UltraWinGrid.CellDisplayStyle.PlainText = Me.cellDisplayStyle Then
                dataValue = cellRow.GetCellValue(cellColumn)

                If Nothing Is dataValue OrElse System.DBNull.Value Is dataValue Then
                    Return cellColumn.NullTextResolved
                End If

                Return dataValue.ToString()
            Else
                ' Other display styles use the row's display text, and only a Nothing result is
                ' replaced by the null text.
                Dim displayText As String = cellRow.GetCellText(cellColumn)

                If Nothing Is displayText Then
                    Return cellColumn.NullTextResolved
                Else
                    Return displayText
                End If
            End If
        End Function

#End Region ' Private Methods

#Region "Base Class Overrides"

        ' Overrode DrawForeground to draw the cell value in column level
        ' editors.
        '
        Protected Overrides Sub DrawForeground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' With a full editor display, the embedded element paints the content, so drawing text
            ' here would overlay it.
            If Me.cellDisplayStyle = CellDisplayStyle.FullEditorDisplay Then
                Return
            End If

            Dim editorOwnerInfo As EmbeddableEditorOwnerInfo = Me.Column.EditorOwnerInfo
            Dim text As String = Me.GetCellTextHelper()
            ' The text area is the inner rectangle shrunk by the editor padding on each side; for
            ' example, padding (2,1) on a 100x20 rectangle leaves 96x18, offset by (2,1).
            Dim textRect As Rectangle = Me.RectInsideBorders
            Dim padding As New Size(0, 0)
            editorOwnerInfo.GetPadding(Me, padding)
            textRect.Inflate(-padding.Width, -padding.Height)

            ' Multi-line and wrapping follow the column's editor owner info for this element, so
            ' the text matches what the editor would show.
            drawParams.DrawString(textRect, text, editorOwnerInfo.IsMultiLine(Me), editorOwnerInfo.WrapText(Me))
        End Sub

        ' When the full editor is displayed, we don't want to draw the image
        ' unless the cell shows a non-themed button.
        '
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            If Me.cellDisplayStyle <> CellDisplayStyle.FullEditorDisplay Then
                MyBase.DrawImageBackground(drawParams)
            Else
                ' In full editor display, the image background is drawn only for button-style
                ' cells that are painted without themes; every other case returns without drawing
                ' it.
                If Not Me.Column.IsColumnStyleButton(Me.Row) Then
                    Return
                End If

                If drawParams.UsesThemes Then
                    Return
                End If

                MyBase.DrawImageBackground(drawParams)
            End If
        End Sub

        Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' Back color is left to the embedded editor when it fills the cell.
            If Me.cellDisplayStyle <> CellDisplayStyle.FullEditorDisplay Then
                MyBase.DrawBackColor(drawParams)
            End If
        End Sub

#End Region ' Base Class Overrides

#Region "Base Class Overrides"

        ' Overrode PositionChildElementsHelper.
        '
        Friend Overrides Sub PositionChildElementsHelper(ByVal column As UltraGridColumn, ByVal row As Infragistics.Win.UltraWinGrid.UltraGridRow, ByVal rsr As Infragistics.Win.UltraWinGrid.RowScrollRegion, ByVal csr As Infragistics.Win.UltraWinGrid.ColScrollRegion)
            Dim rowPromptElement As RowPromptUIElement
            ' The helper hands back any row prompt element it extracted from the old children, so
            ' AddRowPromptElementHelper can reuse it instead of creating a new one.
            Me.PositionChildElementsHelperHelper(column, row, rsr, csr, rowPromptElement)

            RowPromptUIElement.AddRowPromptElementHelper( _
                row, _
                Me, _
                Nothing, _
                rowPromptElement)
        End Sub


        Private Sub PositionChildElementsHelperHelper(ByVal column As UltraGridColumn, ByVal row As Infragistics.Win.UltraWinGrid.UltraGridRow, ByVal rsr As Infragistics.Win.UltraWinGrid.RowScrollRegion, ByVal csr As Infragistics.Win.UltraWinGrid.ColScrollRegion, ByRef extractedRowPromptElement As RowPromptUIElement)
            ' Cleared at the start of every layout pass so a stale editor from an earlier pass is
            ' not reported; the image branch below sets it again.
            Me.embeddableEditorLastUsed = Nothing

            ' Only an already allocated cell is read, so laying out does not create cell objects;
            ' Nothing means no cell-level style or editor overrides.
            Dim allocatedCell As UltraGridCell = row.GetCellIfAllocated(column)

            ' See if we already have a child element
            Dim cellElem As EmbeddableUIElementBase = Nothing

            ' Existing button, error icon and prompt elements
            Dim cellBtnElem As CellButtonUIElement = Nothing
            Dim editBtnElem As EditButtonUIElement = Nothing
            Dim dataErrorIconElem As DataErrorIconUIElement = Nothing
            extractedRowPromptElement = Nothing

            If Not Me.childElementsCollection Is Nothing Then
                ' The current embeddable element is found before the collection is cleared so it
                ' can be handed back to an editor for reuse.
                cellElem = Me.FindEmbeddableUIElement(True)

                If Me.childElementsCollection.Count > 0 Then
                    ' Each known child type is extracted into a local here; anything not extracted
                    ' is discarded by the Clear below and is never re-added.
                    cellBtnElem = CType(Infragistics.Win.UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(Infragistics.Win.UltraWinGrid.CellButtonUIElement), True), Infragistics.Win.UltraWinGrid.CellButtonUIElement)
                    editBtnElem = CType(Infragistics.Win.UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(Infragistics.Win.UltraWinGrid.EditButtonUIElement), True), Infragistics.Win.UltraWinGrid.EditButtonUIElement)
                    dataErrorIconElem = CType(Infragistics.Win.UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(Infragistics.Win.UltraWinGrid.DataErrorIconUIElement), True), Infragistics.Win.UltraWinGrid.DataErrorIconUIElement)
                    extractedRowPromptElement = CType(Infragistics.Win.UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(Infragistics.Win.UltraWinGrid.RowPromptUIElement), True), Infragistics.Win.UltraWinGrid.RowPromptUIElement)

                    ' we removed them above but we need to keep them since
                    ' we could add them back later 
                    '
                    Me.childElementsCollection.Clear()
                End If
            End If

            Dim layout As UltraGridLayout = row.Layout
            Dim grid As UltraGridBase = layout.Grid

            Dim isUltraGrid As Boolean = TypeOf grid Is UltraGrid

            Dim cellRect As Rectangle = Me.RectInsideBorders

            ' A data error reserves an icon strip at one end of the cell before any button or
            ' editor is placed.
            Dim invalid As Boolean = row.HasDataError(column)

            If invalid Then
                Dim errorAppearance As AppearanceData
                Dim iconImage As Image = row.GetDataErrorImage(column, errorAppearance)
                ' Display large images as close to 16 x 16 as possible,
                ' considering the aspect ratio.
                '
                Dim desiredDEWidth As Integer = 16

                If (Not iconImage Is Nothing) Then
                    ' The image is scaled to the cell height minus 4 (never enlarged), plus 4
                    ' pixels of margin; for example, a 32x32 image in a 20-high cell scales by
                    ' 16/32 to 16, giving 20.
                    desiredDEWidth = 4 + CInt(Fix(iconImage.Width * Math.Min(1.0F, CSng(cellRect.Height - 4) / CSng(iconImage.Height))))
                    ' The width is then capped at a third of the cell width, but the cap is never
                    ' below 16; for a 90-wide cell the cap is 30, so 20 stays, and the next line
                    ' stops the icon from exceeding the whole cell.
                    desiredDEWidth = Math.Min(desiredDEWidth, Math.Max(cellRect.Width \ 3, 16))

                    desiredDEWidth = Math.Min(desiredDEWidth, cellRect.Width)
                End If

                Dim dataErrorIconRect As Rectangle = cellRect
                dataErrorIconRect.Width = desiredDEWidth

                ' Right alignment puts the icon at the right end of the cell; any other alignment
                ' puts it at the left. Either way the remaining area loses the icon width.
                If Infragistics.Win.HAlign.Right = errorAppearance.ImageHAlign Then
                    cellRect.Width -= desiredDEWidth
                    dataErrorIconRect.X = cellRect.Right
                Else
                    cellRect.X += desiredDEWidth
                    cellRect.Width -= desiredDEWidth
                End If

                If Nothing Is dataErrorIconElem Then
                    dataErrorIconElem = New DataErrorIconUIElement(Me)
                End If

                dataErrorIconElem.InitImageAppData(errorAppearance)
                dataErrorIconElem.Rect = dataErrorIconRect

                Me.ChildElements.Add(dataErrorIconElem)
            End If


            ' A cell-level Style overrides the column style unless it is Default.
            Dim style As ColumnStyle = If(Not allocatedCell Is Nothing AndAlso allocatedCell.Style <> ColumnStyle.Default, allocatedCell.Style, column.Style)

            Dim showCellButton As Boolean = (ColumnStyle.Button = style)
            Dim showEditButton As Boolean = (ColumnStyle.EditButton = style)

            If showCellButton OrElse showEditButton Then
                ' When the style came from the column but the cell has its own Editor or
                ' EditorControl, the cell's editor wins and no button is shown.
                If Not allocatedCell Is Nothing AndAlso allocatedCell.Style = ColumnStyle.Default Then
                    If Not allocatedCell.Editor Is Nothing OrElse Not allocatedCell.EditorControl Is Nothing Then
                        showCellButton = False
                        showEditButton = False
                    End If
                End If
            End If


            ' Add the cell button if necessary.
            '
            If isUltraGrid Then
                ' A cell button takes the whole remaining rectangle and the method returns early,
                ' so no editor or image element is added for this cell.
                If showCellButton AndAlso column.ShouldBtnElementBeCreated(row, rsr, csr) Then

                    If (Nothing Is cellBtnElem) Then
                        cellBtnElem = New CellButtonUIElement(Me)
                    End If

                    cellBtnElem.Rect = cellRect
                    Me.ChildElements.Add(cellBtnElem)

                    ' Don't draw the text since we are showing an embedded editor
                    ' on top of the element
                    '
                    Me.cellDisplayStyle = Infragistics.Win.UltraWinGrid.CellDisplayStyle.FullEditorDisplay

                    Return

                End If
            End If

            If isUltraGrid Then
                ' The edit button is only considered in the display layout.
                If showEditButton AndAlso column.Layout.IsDisplayLayout Then

                    ' Check if we need to reserve the space for the button.
                    '
                    Dim appData As AppearanceData = New AppearanceData
                    Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender
                    Me.InitAppearance(appData, flags)
                    If column.ShouldBtnElementSpaceBeReserved(row, appData, rsr, csr) Then

                        ' Shrink the rect and reserve the space for the button. We will
                        ' add the button to the reserved space below.
                        ' 
                        Dim btnRect As Rectangle = cellRect
                        ' The button is as wide as a vertical scrollbar, but never starts left of
                        ' the cell; for a cell spanning 10 to 110 with a 17-pixel scrollbar, x is
                        ' 93, the button is 93 to 110, and the text area becomes 83 wide.
                        Dim x As Integer = Math.Max(cellRect.Left, btnRect.Right - SystemInformation.VerticalScrollBarWidth)

                        btnRect.Width -= x - btnRect.X
                        btnRect.X = x

                        cellRect.Width = btnRect.Left - cellRect.Left

                        ' Now if we need to show the button, we will use the space
                        ' that we have reserved.
                        '
                        If column.ShouldBtnElementBeCreated(row, rsr, csr) Then
                            If Nothing Is editBtnElem Then
                                editBtnElem = New EditButtonUIElement(Me)
                            End If

                            editBtnElem.Rect = btnRect
                            Me.ChildElements.Add(editBtnElem)

                        End If

                    End If

                End If
            End If

            ' The value is fetched only when the column asks for image checking; otherwise Nothing
            ' sends layout to the normal editor branch.
            Dim rowValue As Object = _
                 If(column.ShouldCheckForImageCellValue, row.GetCellValue(column), Nothing)

            If TypeOf rowValue Is Image Then

                Me.cellDisplayStyle = CellDisplayStyle.FullEditorDisplay

                Dim imageEditor As EmbeddableEditorBase = Me.Column.Layout.ImageRenderer

                embeddableEditorLastUsed = imageEditor

                ' The previous element is passed for reuse only when it already belongs to the
                ' image renderer; any other editor's element is replaced.
                cellElem = imageEditor.GetEmbeddableElement( _
                    Me, _
                    column.EditorOwnerInfo, _
                    Me, _
                    False, False, False, If(cellElem Is Nothing OrElse cellElem.Editor Is imageEditor, cellElem, Nothing))

                cellElem.Rect = cellRect
                Me.ChildElements.Add(cellElem)
            Else
                ' The helper may return Nothing, in which case the cell gets no editor child and
                ' the text is painted by DrawForeground.
                cellElem = GetEmbeddableEditorElementHelper(column, row, rsr, csr, allocatedCell, cellElem)


                If Not cellElem Is Nothing Then
                    cellElem.Rect = cellRect
                    Me.ChildElements.Add(cellElem)
                End If

            End If

        End Sub

        ' Cells in a merged range only support up/down adjustments
        ' on the last row of the range.
        ' 
        Public Overrides Function SupportsUpDownAdjustmentsFromPoint(ByVal point As Point) As Boolean
            If Not MyBase.SupportsUpDownAdjustmentsFromPoint(point) Then
                Return False
            End If

            Dim mergedCellElement As MergedCellUIElement = Me.MergedCellElement
            Dim mergedCell As MergedCell = If(mergedCellElement Is Nothing, Nothing, mergedCellElement.MergedCell)
            ' The row is compared by reference with the merged range's end row, so every other row
            ' in the range is refused.
            If (mergedCell IsNot Nothing) AndAlso _
                Me.Row IsNot mergedCell.EndRow Then
                Return False
            End If

            Return True

        End Function


#End Region ' Base Class Overrides

#Region "Private Members"

        ' Cache the reference of the containing merged cell element since the cell elem reference
        ' can change and therefore we may not know when or whether the containing normal cell 
        ' element was positioned inside the MergedCellUIElement. 
        ' 
        Private mergedCellElem As MergedCellUIElement = Nothing

#End Region

#Region "Internal"
        Friend Sub SetMergedCellElement(ByVal mergedCellElem As MergedCellUIElement)
            Me.mergedCellElem = mergedCellElem
        End Sub

        Friend ReadOnly Property MergedCellElement() As MergedCellUIElement
            Get
                ' A disposed container is dropped from the cache, so callers see Nothing instead
                ' of a disposed element.
                If Not Me.mergedCellElem Is Nothing AndAlso Me.mergedCellElem.Disposed Then
                    Me.mergedCellElem = Nothing
                End If

                Return Me.mergedCellElem
            End Get
        End Property


#End Region ' Internal

        ' If the cell falls inside a merged cell element, make the IsElementDrawn return false
        ' because the normal cell ui elements are positioned off the screen for merged cells.
        ' 
        Public Overrides ReadOnly Property IsElementDrawn() As Boolean
            Get
                Return Nothing Is Me.MergedCellElement AndAlso MyBase.IsElementDrawn
            End Get
        End Property

    End Class


End Namespace
