#Region "Imports"

Imports System.Drawing
Imports Infragistics.Shared
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinEditors

#End Region ' Imports

Namespace Infragistics.Win.UltraWinTree
	''' <summary>
	''' Cell element class.
	''' </summary>
	Public Class UltraTreeNodeCellUIElement
		Inherits AdjustableUIElement

#Region "Member Variables"

		Private m_node As UltraTreeNode = Nothing
		Private m_column As UltraTreeNodeColumn = Nothing
		Private treeControl As UltraTree = Nothing
		''' <summary>
		''' Held as Object so that Nothing can mean "not computed yet". An enum value could not tell
		''' that apart from a real result.
		''' </summary>
		Private calculatedBorderSides As Object = Nothing

#End Region ' Member Variables

#Region "Constructor"

		Public Sub New(ByVal parent As NodeSelectableAreaUIElement, ByVal column As UltraTreeNodeColumn)
			MyBase.New(parent, True, True)
			Me.Initialize(parent.Node, column)
		End Sub

#End Region ' Constructor

#Region "Initialize"

		Public Sub Initialize(ByVal node As UltraTreeNode, ByVal column As UltraTreeNodeColumn)
			Me.m_node = node
			Me.m_column = column
			' The cached border sides depend on the node and column, so they are cleared whenever
			' the element is re-targeted.
			Me.calculatedBorderSides = Nothing

			' The primary context is set up front only when the node already holds a cell for the
			' data column. Otherwise the Cell property sets it on first read.
			If Me.m_node.Cells.HasCell(Me.DataColumn) Then
				Me.PrimaryContext = Me.Cell
			End If
		End Sub

#End Region ' Initialize

#Region "Base Class Overrides"

#Region "Adjustable"

        ''' <summary>
        ''' Returns true because elements of this type are adjustable.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">Adjustable elements can be resized with the mouse.</para>
        ''' </remarks>
        Public Overrides ReadOnly Property Adjustable() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region ' Adjustable

#Region "ClipSelf"

        ''' <summary>
		''' Returns true.
		''' </summary>
        ''' <remarks>
        ''' <para class="body">Element content should be clipped to this elements rect.</para>
        ''' <para clas="body">After an element is positioned, the UIElement.ClipSelf method is called
        ''' to determine if the element clipping region should be overridden by the elements.
        ''' The default value (false) results in each element's clipping region being downsized only 
        ''' by the border area of the element.</para>
        ''' </remarks>
		Protected Overrides ReadOnly Property ClipSelf() As Boolean
			Get
				' The editor and the expansion glyph are clipped to this cell's rect.
				Return True
			End Get
		End Property

#End Region ' ClipSelf

#Region "GetContext"

        ''' <summary>
        ''' Returns an element object appropriate to the specified contextType.
        ''' Returns null if no matching context was found.
        ''' </summary>
        ''' <param name="type">The context type for which an instance is desired.</param>
        ''' <param name="checkParentElementContexts">Indicates whether to consider the contexts of parent elements when determining the context instance to return.</param>
        ''' <remarks>
        ''' <para class="body">The type parameter may be any type.</para>
        ''' </remarks>
        Public Overrides Function [GetContext](ByVal type As System.Type, ByVal checkParentElementContexts As Boolean) As Object
            If Not type Is Nothing Then
                ' Subclasses match as well. The cell check comes first, so reading it may also set
                ' the primary context.
                If type Is GetType(UltraTreeNodeCell) OrElse type.IsSubclassOf(GetType(UltraTreeNodeCell)) Then
                    Return Me.Cell
                End If
            End If

            If Not type Is Nothing Then
                If type Is GetType(UltraTreeNodeColumn) OrElse type.IsSubclassOf(GetType(UltraTreeNodeColumn)) Then
                    Return Me.Column
                End If
            End If

            Return MyBase.GetContext(type, checkParentElementContexts)
        End Function

#End Region ' GetContext

#Region "GetDescendant"

        ''' <summary>
        ''' Method used to obtain a child element from the current element. Returns null if no matching element was found.
        ''' </summary>
        ''' <param name="type">The type of element to return.</param>
        ''' <param name="contexts">An array of objects</param>
        ''' <returns>An element of the indicated type or Nothing if no matching descendant was found.</returns>
        Public Overrides Function [GetDescendant](ByVal type As System.Type, ByVal contexts() As Object) As UIElement

            If Not type Is Nothing AndAlso _
                     (type Is Me.GetType OrElse _
                     type.IsSubclassOf(Me.GetType)) Then
                ' Check if the contexts array contains 2 objects: a node object and a column object
                ' and see if those contexts match this element's.
                If Not contexts Is Nothing AndAlso contexts.Length = 2 Then
                    ' The node and the column may appear in either order in the array. Anything
                    ' else in it yields Nothing.
                    Dim node As UltraTreeNode = CType(IIf(TypeOf contexts(0) Is UltraTreeNode, contexts(0), IIf(TypeOf contexts(1) Is UltraTreeNode, contexts(1), Nothing)), UltraTreeNode)
                    Dim column As UltraTreeNodeColumn = CType(IIf(TypeOf contexts(0) Is UltraTreeNodeColumn, contexts(0), IIf(TypeOf contexts(1) Is UltraTreeNodeColumn, contexts(1), Nothing)), UltraTreeNodeColumn)

                    ' Matching is by reference. Both contexts must be this element's own node and
                    ' column; otherwise the search falls through to the base class.
                    If Not node Is Nothing AndAlso node Is Me.m_node AndAlso _
                        Not column Is Nothing AndAlso column Is Me.m_column Then
                        Return Me
                    End If
                End If
            End If

            Return MyBase.GetDescendant(type, contexts)
        End Function

#End Region ' GetDescendant

#Region "PositionChildElements"

		''' <summary>
		''' Positions any child elements.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			Dim node As UltraTreeNode = Me.Node
			Dim column As UltraTreeNodeColumn = Me.Column
			Dim tree As UltraTree = Me.UltraTree

			Dim rect As Rectangle = Me.RectInsideBorders
			' Get the editor component
			Dim editor As EmbeddableEditorBase = Nothing

			Dim cell As UltraTreeNodeCell = Nothing

			If node.Cells.HasCell(column) Then
				cell = node.Cells(column)
			End If

			' The cell is Nothing when the node holds no cell for this column, and the editor is
			' then resolved from the column settings alone.
			editor = column.SettingsResolved.GetEditor(cell)

			Dim childElements As UIElementsCollection = Me.ChildElements

			' The old children stay in the local childElements. Clearing the field makes
			' Me.ChildElements start empty, so only the elements re-added below survive this pass.
			' Anything not extracted and re-added is dropped.
			Me.childElementsCollection = Nothing

			Dim createAsNeeded As Boolean = False
			Dim verifyEditor As Boolean = False

			' The editor element of the editor's embeddable type is reused from the previous
			' children when present, so it isn't recreated on every layout pass.
			Dim editorElement As EmbeddableUIElementBase = CType(UIElement.ExtractExistingElement(childElements, editor.GetEmbeddableElementType(), True), EmbeddableUIElementBase)
			editorElement = editor.GetEmbeddableElement(Me, CType(column.EditorOwner, EmbeddableEditorOwnerBase), Me, createAsNeeded, createAsNeeded, verifyEditor, editorElement)

			Dim editorElementRect As Rectangle = rect

			' If the tree is in outlook express mode, make space for the expansion indicator.
			'
			If tree.IsViewStyleOutlookExpress AndAlso column.IsExpansionIndicatorColumn Then
				' For Indent = 16 this is 16 at level 0 and 48 at level 2. The extra level leaves
				' room for the expansion glyph of root nodes.
				Dim indent As Integer = (node.Level + 1) * tree.Indent
				If node.HasExpansionIndicator Then
					' Let the indicator's size be like the in the squished rows layout.
					Dim indicatorSize As Integer = 9
					Dim indicatorRect As Rectangle = editorElementRect

					' The glyph's right edge sits at the indent. With an indent of 48 it spans
					' rect.X + 39 to rect.X + 48.
					indicatorRect.X += indent - indicatorSize
					' The glyph is centred vertically with integer division. For a 20-pixel-high
					' cell: Top + 10 - 4 = Top + 6, so the 9-pixel glyph covers rows 6 to 14.
					indicatorRect.Y = rect.Top + rect.Height \ 2 - indicatorSize \ 2
					indicatorRect.Width = indicatorSize
					indicatorRect.Height = indicatorSize

					' The glyph is only added when it starts inside the cell, so it can still
					' stick out on the right. ClipSelf cuts it off at the cell's edge.
					If indicatorRect.Left < rect.Right Then
						Dim expansionIndicatorUIElement As ExpansionIndicatorUIElement = TryCast(UIElement.ExtractExistingElement(childElements, GetType(ExpansionIndicatorUIElement), True), ExpansionIndicatorUIElement)

						If expansionIndicatorUIElement Is Nothing Then
							expansionIndicatorUIElement = New ExpansionIndicatorUIElement(Me)
						End If

						expansionIndicatorUIElement.Rect = indicatorRect
						Me.ChildElements.Add(expansionIndicatorUIElement)
					End If

					' Adjust the editor element rect.
					'
					editorElementRect.X = indicatorRect.Right
					' The editor is shifted even when the glyph was not added. If the glyph starts
					' past the right edge, this width goes to zero or below, and the check further
					' down then leaves the editor out.
					editorElementRect.Width = rect.Right - indicatorRect.Right

				Else
					' With no glyph, the editor is still pushed by the full indent. Its left edge
					' then matches siblings whose editor starts at the glyph's right edge, which
					' is also rect.X + indent.
					editorElementRect.X += indent
					editorElementRect.Width -= indent
				End If
			End If

			' When the indent pushes the editor past the right edge, the editor is not re-added,
			' so nothing is drawn for it in this pass.
			If editorElementRect.Left < rect.Right Then
				editorElement.Rect = editorElementRect

				Me.ChildElements.Add(editorElement)
			End If

		End Sub

#End Region ' PositionChildElements

#End Region ' Base Class Overrides

#Region "Properties"

#Region "Not Overridden"

		''' <summary>
		''' Returns the associated node.
		''' </summary>
		Public ReadOnly Property Node() As UltraTreeNode
			Get
				Return Me.m_node
			End Get
		End Property

		''' <summary>
		''' Returns the associated cell.
		''' </summary>
		Public ReadOnly Property Cell() As UltraTreeNodeCell
			Get
				' The lookup uses the data column mapped from the display column, not m_column.
				' The first read also records the cell as the primary context if none was set.
				Dim nodeCell As UltraTreeNodeCell = Me.m_node.Cells(Me.DataColumn)
				If Me.PrimaryContext Is Nothing Then
					Me.PrimaryContext = nodeCell
				End If

				Return nodeCell
			End Get
		End Property

		''' <summary>
		''' Returns the associated column.
		''' </summary>
		Public ReadOnly Property Column() As UltraTreeNodeColumn
			Get
				Return Me.m_column
			End Get
		End Property

		''' <summary>
		''' Returns the data column that corresponds to the displayed column.
		''' </summary>
		Friend ReadOnly Property DataColumn() As UltraTreeNodeColumn
			Get
				Dim columnSet As UltraTreeColumnSet = Me.m_column.ColumnSet
				Return Me.m_node.GetDataColumnFromDisplayColumn(Me.m_column)
			End Get
		End Property

		''' <summary>
		''' Returns which borders should be drawn when this element is present.
		''' </summary>
		''' <remarks>
		''' <para class="body">When the element is positioned, the <see cref="Layout"/> will adjust the rectangles
		''' so that the borders to be drawn fit within the assigned rect. e.g. If the <see cref="BorderStyle"/> returns
		''' UIElementBorderStyle.DottedSelection then a portion of the rectangle assigned to the element will be reserved
		''' for the drawing of the dotted line around this element. The reserved space will vary depending on the BorderStyle
		''' being used. If BorderSides is <c>Nothing</c>, the border insets will be ignored. You can use the 
		''' <c>BorderSides</c> and the <see cref="BorderThickness"/> properties as well as the 
		''' <see cref="UIElement.BorderRect"/> method to determine the area reserved for borders.</para>
		''' </remarks>
		Public Overrides ReadOnly Property BorderSides() As Border3DSide
			Get
				' The result is computed on first read and kept until Initialize clears it.
				' Because it compares Me.Rect with the parent's rect, it reflects the rects as
				' they were at that first read.
				If Me.calculatedBorderSides Is Nothing Then
					Dim sides As Border3DSide = Border3DSide.All

					Dim displaysHeaderInfo As Boolean = Me.m_node.DisplaysHeaderArea
					' True when the column has no column set or the column set's label style is
					' Separate.
					Dim separateColumnIsEmpty As Boolean = Me.m_column.ColumnSet Is Nothing OrElse Me.m_column.ColumnSet.SettingsResolved.LabelStyle = Infragistics.Win.UltraWinTree.NodeLayoutLabelStyle.Separate
					Dim labelPos As Infragistics.Win.UltraWinTree.NodeLayoutLabelPosition = Me.m_column.SettingsResolved.LabelPosition
					' Labels count as horizontal for a Left, Right or None position, or whenever
					' separateColumnIsEmpty is true.
					Dim cellLabelPosIsHor As Boolean = separateColumnIsEmpty OrElse _
						labelPos = Infragistics.Win.UltraWinTree.NodeLayoutLabelPosition.Left OrElse labelPos = Infragistics.Win.UltraWinTree.NodeLayoutLabelPosition.Right OrElse labelPos = Infragistics.Win.UltraWinTree.NodeLayoutLabelPosition.None

					' Only eliminate the top border for a node if it's not the first node and the label is the same.
					Dim allHeadersLineUpVertically As Boolean = Me.HeadersLineUpVertically
					Dim cellInsetIsGtZero As Boolean = Me.m_column.LayoutInfo.CellInsets.Top > 0

					If cellLabelPosIsHor Then
						If displaysHeaderInfo Then
							' if there is no top line and we are displaying headers that way, then remove the top border
							If allHeadersLineUpVertically AndAlso Not cellInsetIsGtZero Then
								sides = sides And Not Border3DSide.Top
							End If
						End If

						' The bottom border goes only when there is no spacing after the node and
						' the cell reaches the bottom of its parent. The last viewable sibling in
						' the Outlook Express view style keeps its bottom border.
						If Me.m_node.NodeSpacingAfterResolvedRaw = 0 Then
							If Me.Rect.Bottom = Me.Parent.Rect.Bottom AndAlso Not (Me.UltraTree.IsViewStyleOutlookExpress AndAlso Me.m_node.IsLastViewableSibling) Then
								sides = sides And Not Border3DSide.Bottom
							End If
						End If

					ElseIf Not separateColumnIsEmpty AndAlso Infragistics.Win.UltraWinTree.NodeLayoutLabelPosition.Top = labelPos AndAlso _
						Not cellInsetIsGtZero Then
						sides = sides And Not Border3DSide.Top
					End If

					Me.calculatedBorderSides = sides
				End If

				Return CType(Me.calculatedBorderSides, Border3DSide)
			End Get
		End Property


		''' <summary>
		''' Returns how to draw the border of this element.
		''' </summary>
		''' <remarks>
		''' <seealso cref="BorderSides"/>
		''' <seealso cref="BorderThickness"/>
		''' </remarks>
		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				' Every cell of a column draws with the column's resolved cell border style.
				Return Me.m_column.SettingsResolved.BorderStyleCell
			End Get
		End Property


		''' <summary>
		''' Returns whether the element can be resized.
		''' </summary>
		Private ReadOnly Property AllowResize() As Boolean
			Get
				Return Me.m_column.SettingsResolved.AllowCellSizing <> LayoutSizing.None
			End Get
		End Property


		''' <summary>
		''' Returns whether the element can be used for spanning.
		''' </summary>
		Private ReadOnly Property AllowSpanResize() As Boolean
			Get
				Return Me.m_column.SettingsResolved.AllowCellSpanSizing <> GridBagLayoutAllowSpanSizing.None
			End Get
		End Property

		''' <summary>
		''' Returns an IAdjustableLayoutItem for this element.
		''' </summary>
		Private ReadOnly Property AdjustableLayoutItem() As IAdjustableLayoutItem
			Get
				' The column serves as the layout item, so every resize query and adjustment below
				' is handled by the column.
				Return Me.m_column
			End Get
		End Property

		''' <summary>
		''' Determines whether all visible columns share the same vertical origin and span.
		''' </summary>
		Private ReadOnly Property HeadersLineUpVertically() As Boolean
			Get
				Dim columnSet As UltraTreeColumnSet = Me.m_node.DisplayColumnSetResolved
				Dim visibleColumns As VisibleColumnsCollection = columnSet.VisibleColumns

				' -1 marks that no column has been seen yet. An empty visible column list
				' therefore returns True.
				Dim expectedY As Integer = -1
				Dim expectedSpan As Integer = -1

				For i As Integer = 0 To visibleColumns.Count - 1
					Dim current As UltraTreeNodeColumn = visibleColumns(i)

					Dim newY As Integer = current.LayoutInfo.OriginY
					' For columns at (OriginY 0, SpanY 1) and (0, 1) the result is True. Adding a
					' column at OriginY 1, or one with SpanY 2, makes it False.
					If expectedY <> -1 AndAlso newY <> expectedY Then
						Return False
					Else
						Dim newSpan As Integer = current.LayoutInfo.SpanY
						If expectedSpan <> -1 AndAlso newSpan <> expectedSpan Then
							Return False
						End If

						expectedY = newY
						expectedSpan = newSpan
					End If
				Next

				Return True
			End Get
		End Property


#End Region ' Not Overridden

		''' <summary>
		''' Returns the associated control (always a tree)
		''' </summary>
		Public ReadOnly Property UltraTree() As UltraTree
			Get
				' TryCast leaves Nothing when the control is not an UltraTree. The cache then
				' stays empty and the cast is retried on the next read.
				If Me.treeControl Is Nothing Then
					Me.treeControl = TryCast(Me.Control, UltraTree)
				End If

				Return Me.treeControl
			End Get
		End Property

        Friend ReadOnly Property DesignMode() As Boolean
            Get
                Return Me.m_column.DesignMode
            End Get
        End Property

#End Region ' Properties

#Region "Methods"

#Region "InitAppearance"

		''' <summary>
		''' Resolves the appropriate appearance data
		''' information for the element.
		''' </summary>
		''' <param name="appearance">AppearanceData object which will be have its members set according to the appearance settings for the element according to the requestedProperties parameter.</param>
		''' <param name="requestedProps">Flags indicating which properties to resolve into the appearanceData instance.</param>
		Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
			Me.m_column.SettingsResolved.ResolveCellAppearance(Me.m_node, appearance, requestedProps)
		End Sub

#End Region ' InitAppearance

#End Region ' Methods

#Region "Base Class Overridden Methods"

#Region "IAdjustableUIElement"

#Region "SupportsLeftRightAdjustmentsFromPoint"

        ''' <summary>
        ''' Determines whether the element supports left/right adjustments from the specified point.
        ''' </summary>
        ''' <param name="point">Point to test</param>
        ''' <returns>True if the indicated point is an adjustable area in the left/right direction.</returns>
        Public Overrides Function SupportsLeftRightAdjustmentsFromPoint(ByVal point As Point) As Boolean
            ' The column must accept the point first. The base test must also agree.
            If Not Me.AdjustableLayoutItem.SupportsLeftRightAdjustmentsFromPoint(point, False) Then
                Return False
            End If
            Return MyBase.SupportsLeftRightAdjustmentsFromPoint(point)
        End Function

#End Region ' SupportsLeftRightAdjustmentsFromPoint

#Region "SupportsUpDownAdjustmentsFromPoint"

        ''' <summary>
        ''' Determines whether the element supports up/down adjustments from the specified point.
        ''' </summary>
        ''' <param name="point">Point to test</param>
        ''' <returns>True if the indicated point is an adjustable area in the up/down direction.</returns>
        Public Overrides Function SupportsUpDownAdjustmentsFromPoint(ByVal point As Point) As Boolean
            If Not Me.AdjustableLayoutItem.SupportsUpDownAdjustmentsFromPoint(point, False) Then
                Return False
            End If
            Return MyBase.SupportsUpDownAdjustmentsFromPoint(point)
        End Function

#End Region ' SupportsUpDownAdjustmentsFromPoint

#Region "ApplyAdjustment"

        ''' <summary>
        ''' Applies the specified adjustment to the adjustable element.
        ''' </summary>
        ''' <param name="delta">The amount of the adjustment to apply.</param>
        Public Overrides Sub ApplyAdjustment(ByVal delta As Point)
            Me.AdjustableLayoutItem.ApplyAdjustment(delta, Me)
        End Sub

#End Region ' ApplyAdjustment

#Region "GetAdjustmentRange"

        ''' <summary>
        ''' Returns the range of the adjustment that can be made for the adjustable element.
        ''' </summary>
        ''' <param name="point">The position of the pointer.</param>
        ''' <param name="range">The range of the adjustment</param>
        Public Overrides Sub GetAdjustmentRange(ByVal point As Point, ByRef range As UIElementAdjustmentRangeParams)
            Dim supportsLeftRight As Boolean = Me.SupportsLeftRightAdjustmentsFromPoint(point)
            Dim supportsUpDown As Boolean = Me.SupportsUpDownAdjustmentsFromPoint(point)
            ' Both directions give Both and left/right alone gives LeftRight. Every other case,
            ' including neither, gives UpDown.
            Dim resizeDirection As LayoutItemResizeDirection = CType(IIf(supportsLeftRight AndAlso supportsUpDown, LayoutItemResizeDirection.Both, IIf(supportsLeftRight, LayoutItemResizeDirection.LeftRight, LayoutItemResizeDirection.UpDown)), LayoutItemResizeDirection)
            Me.AdjustableLayoutItem.GetAdjustmentRange(point, range, Me, resizeDirection)
        End Sub

#End Region ' GetAdjustmentRange

#Region "IAdjustableUIElement Hooks"

#Region "OnMouseDown"

		''' <summary>
		''' Hook called when the user presses a mouse button down on the element.
		''' </summary>
		''' <param name="e">A MouseEventArgs that identifies which mouse button was pressed</param>
		''' <param name="adjustableArea">Specifies whether the left-mouse was depressed in the adjustable area.</param>
		''' <param name="captureMouseForElement">Specifies the element to which mouse commands should continue to be routed even if the pointer is no longer within the bounds of the element. Note that this parameter only affects mouse-up events. If the user release the mouse while positioned over a different element, the default processing will still be used.</param>
		''' <returns>True if the control handles the mouse-down. If not, the default processing will occur -- the default processing could result in a click of the adjust area (e.g. in the case of the column heading elements the default handling results in the column being sorted); or the default handling could result in treating the area as scrollable area.</returns>
		''' <remarks>
		''' <para class="body">Hook called at the beginning of the processing for the OnMouseDown method. Returning true will cause the processing to return immediately and will not result in the default processing occurring.</para>
		''' <para class="note"><b>Note</b> This method will only be invoked if the UserElement is adjustable.</para>
		''' </remarks>
		Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
			' Check the DragManager to see if we're going into Span resize
			' mode on a MouseDown event
			If adjustableArea AndAlso Me.AllowSpanResize AndAlso Me.UltraTree.GridBagLayoutDragManager.IsInSpanResizeMode Then
				' In span resize mode, capturing the mouse routes the mouse-up back to this cell
				' even when the pointer has left it. The base handling still runs afterwards.
				captureMouseForElement = Me
			End If

			Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
		End Function

#End Region ' OnMouseDown

#Region "OnDoubleClick"

		''' <summary>
		''' Hook called after the mouse button has been double-clicked in the element.
		''' </summary>
		''' <param name="adjustableArea">Specifies whether the left-mouse was depressed in the adjustable area.</param>
		''' <remarks>
		''' <para class="body">Hook called at the beginning of the processing for the OnDoubleClick method. 
		''' The default processing will only be used if the hook call returns false.</para>
		''' <para class="note"><b>Note</b> This method will only be invoked if the UserElement is adjustable.</para>
		''' </remarks>
		Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
			' A double-click on the adjustable area auto-sizes the column when horizontal cell
			' resizing is allowed. In that case the base double-click handling is skipped.
			If adjustableArea AndAlso Me.m_column.SettingsResolved.CanResizeCellHorizontal Then
				Me.m_column.PerformAutoResize()
			Else
				MyBase.OnDoubleClick(adjustableArea)
			End If
		End Sub

#End Region ' OnDoubleClick

#Region "CanStartAdjustment"

        ''' <summary>
        ''' Determines whether resizing can start.
        ''' </summary>
        ''' <param name="e">MouseEventArgs</param>
        Protected Overrides Function CanStartAdjustment(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
            ' Horizontal wins when left/right adjustment is possible at the point, even if up/down
            ' is possible too.
            Dim adjustmentOrientation As System.Windows.Forms.Orientation = CType(IIf(Me.SupportsLeftRightAdjustmentsFromPoint(New Point(e.X, e.Y)), System.Windows.Forms.Orientation.Horizontal, System.Windows.Forms.Orientation.Vertical), System.Windows.Forms.Orientation)
            Return Me.AdjustableLayoutItem.CanStartAdjustment(e, Me.AllowSpanResize, adjustmentOrientation, Me)
        End Function

#End Region ' CanStartAdjustment

#Region "OnNewDeltaX"

		''' <summary>
		''' This method is invoked after the deltaX value as changed in response to
		''' an Adjust operation.
		''' </summary>
		''' <param name="newDeltaX">The adjustment value in the x direction</param>
		''' <remarks>
		''' <para class="body">Called after the deltaX value as changed in response to
		''' a mouse adjust (span resize operation). Invokes the <b>OnNewDeltaX</b>
		''' method of the the layout item that created the item.</para>
		''' </remarks>
		Protected Overrides Sub OnNewDeltaX(ByVal newDeltaX As Integer)
			' The column is told about the new delta before the base class processes it.
			Me.AdjustableLayoutItem.OnNewDeltaX(newDeltaX, Me)
			MyBase.OnNewDeltaX(newDeltaX)
		End Sub

#End Region ' OnNewDeltaX

#Region "OnNewDeltaY"

		''' <summary>
		''' This method is invoked after the deltaY value as changed in response to
		''' an Adjust operation.
		''' </summary>
		''' <param name="newDeltaY">The adjustment value in the y direction</param>
		''' <remarks>
		''' <para class="body">Called after the deltaY value as changed in response to
		''' a mouse adjust (span resize operation). Invokes the <b>OnNewDeltaY</b>
		''' method of the the layout item that created the item.</para>
		''' </remarks>
		Protected Overrides Sub OnNewDeltaY(ByVal newDeltaY As Integer)
			' The column is told about the new delta before the base class processes it.
			Me.AdjustableLayoutItem.OnNewDeltaY(newDeltaY, Me)
			MyBase.OnNewDeltaY(newDeltaY)
		End Sub

#End Region ' OnNewDeltaY

#Region "GetAdjustableCursor"

        ''' <summary>
        ''' Returns the cursor to be displayed when the mouse is over the adjustable area.
        ''' </summary>
        ''' <param name="point">The position of the mouse.</param>
        ''' <remarks>
        ''' <para class="body">This hook method can be used to modify the cursor that is displayed when the
        ''' mouse is positioned over a location that is an adjustable area of the element without actually
        ''' being in an adjustment operation. If this method returns null the current cursor displayed will not
        ''' be modified.</para>
        ''' </remarks>
        Public Overrides Function GetAdjustableCursor(ByVal point As Point) As Windows.Forms.Cursor
            Dim supportsLeftRight As Boolean = Me.SupportsLeftRightAdjustmentsFromPoint(point)
            Dim supportsUpDown As Boolean = Me.SupportsUpDownAdjustmentsFromPoint(point)
            Dim resizeDirection As LayoutItemResizeDirection = CType(IIf(supportsLeftRight AndAlso supportsUpDown, LayoutItemResizeDirection.Both, IIf(supportsLeftRight, LayoutItemResizeDirection.LeftRight, LayoutItemResizeDirection.UpDown)), LayoutItemResizeDirection)

            ' The column's cursor takes precedence. The base cursor is used only when the column
            ' returns Nothing.
            Dim cursor As Windows.Forms.Cursor = Me.AdjustableLayoutItem.GetAdjustableCursor(point, Me.AllowSpanResize, resizeDirection)

            If Not cursor Is Nothing Then
                Return cursor
			Else
				Return MyBase.GetAdjustableCursor(point)
			End If
        End Function

#End Region ' GetAdjustableCursor

#Region "OnElementAdjustmentAborted"

		''' <summary>
		''' Invoked when the adjustment operation has been aborted before it has completed.
		''' </summary>
		''' <remarks>
		''' <para class="body">In response to the OnElementAdjustmentAborted invoke the OnElementAdjustmentAborted method of the column.</para>
		''' </remarks>
		Public Overrides Sub OnElementAdjustmentAborted()
			' Only the column is notified; the base implementation is not called.
			Me.AdjustableLayoutItem.OnElementAdjustmentAborted()
		End Sub

#End Region ' OnElementAdjustmentAborted

#End Region ' IAdjustableUIElement Hooks

#End Region ' IAdjustableUIElement

#End Region ' Base Class Overridden Methods

    End Class

End Namespace
