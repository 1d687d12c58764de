' Lays out and draws the cells of a grid's filter row. FilterRowCellAreaUIElement supplies a
' FilterCellUIElement for each cell. That cell splits its inner rectangle into up to three parts:
' an operator area holding a FilterOperatorUIElement, an optional FilterClearButtonUIElement, and
' the cell's editor element. The cell and the operator element apply the same test to the cell's
' editor element (none, or IncludeEditElements set) to decide whether separate buttons are shown,
' so the two stay in agreement. Clicking the clear button passes its column, or Nothing, to the
' filter row's OnFilterClearButtonClicked.
Option Explicit On


Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Imaging

Imports Infragistics.Win
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid

	' Interleave Band Headers Feature
	' Added FilterCellUIElement which derives from CellUIElementBase instead of UIElement. Renamed
	' the existing FilterCellUIElement to FilterRowCellAreaUIElement.
	'
	' ------------------------------------------------------------------------------------------------------------
	Public Class FilterRowCellAreaUIElement

		Inherits RowCellAreaUIElementBase
		

		' ---------------------------------------------------------------------
        Friend Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub


		' Interleave Band Headers Feature
		' Override the CreateCellUIElement method to make it return instance of FilterCellUIElement.
		'
		Protected Overrides Function CreateCellUIElement( ByVal oldElems As UIElementsCollection ) As CellUIElementBase
			' Takes a FilterCellUIElement out of the old child collection when one exists, so
			' repeated layout passes reuse the element instead of allocating a new one each time.
			Dim e As FilterCellUIElement = CType( UIElement.ExtractExistingElement( oldElems, GetType( FilterCellUIElement ), True ), FilterCellUIElement )

			Return If( Not e Is Nothing, e, New FilterCellUIElement( Me ) )
		End Function

	End Class

	Public Class FilterCellUIElement
		Inherits CellUIElementBase

		Friend Sub New( ByVal parent As UIElement )
			MyBase.New( parent )
		End Sub

		Public Sub New(ByVal parent As UIElement, ByVal column As UltraGridColumn)
			MyBase.New(parent, column)
		End Sub


		Friend Overrides Sub PositionChildElementsHelper(ByVal column As UltraGridColumn, ByVal rowParam As UltraGridRow, ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion)
			' Only filter rows get child elements here; for any other row type the cell is emptied
			' and layout stops.
			Dim row As UltraGridFilterRow = TryCast(rowParam, UltraGridFilterRow)

			If row Is Nothing Then
				ChildElements.Clear()
				Exit Sub
			End If

			' BR01610
			'
			Dim cellEmbeddableElement As EmbeddableUIElementBase = Me.FindEmbeddableUIElement( True )

			' Existing operator, clear-button and prompt elements must be extracted before the
			' ChildElements.Clear below; after the clear there would be nothing left to reuse.
			Dim childOperatorElement As FilterOperatorUIElement = Me.ExtractExistingElement( Me.childElementsCollection, GetType( FilterOperatorUIElement ), True )
			Dim childFilterClearButtonElement As FilterClearButtonUIElement = Me.ExtractExistingElement( Me.childElementsCollection, GetType( FilterClearButtonUIElement ), True )
			' Optimizations
			' Re-use the event prompt element if any.
			Dim childPromptElement As RowPromptUIElement = Me.ExtractExistingElement( Me.childElementsCollection, GetType( RowPromptUIElement ), True )

			Me.ChildElements.Clear()

            ' ------------------------------------------------------------------------------
			Dim band As UltraGridBand		= row.BandInternal
			Dim operatorLocation As FilterOperatorLocation = column.FilterOperatorLocationResolved
			Dim rectRemainingArea As Rectangle = Me.RectInsideBorders

			Dim cell As UltraGridCell = row.GetCellIfAllocated( column )

            ' BR01610
            '
            cellEmbeddableElement = Me.GetEmbeddableEditorElementHelper( column, row, rsr, csr, cell, cellEmbeddableElement )

            ' True when there is no editor element or the editor element has IncludeEditElements
            ' set; the clear button is only laid out when this is true.
            Dim hasSeparateButton As Boolean = cellEmbeddableElement Is Nothing OrElse cellEmbeddableElement.IncludeEditElements

			Dim operatorCellRect As Rectangle = Rectangle.Empty
			Dim operatorWidth As Integer
			Dim operatorHeight As Integer

			' AboveOperand puts the operator in a full-width strip at the top and moves the
			' operand area down. For example, an inner height of 40 with an ideal operator height
			' of 18 gives an operator strip 18 high and an operand area 22 high starting 18 lower.
			If FilterOperatorLocation.AboveOperand = operatorLocation Then
				operatorHeight = row.GetIdealOpearatorCellHeight( column )

				operatorCellRect = rectRemainingArea
				operatorCellRect.Height = operatorHeight

				rectRemainingArea.Y = rectRemainingArea.Y + operatorHeight
				rectRemainingArea.Height = rectRemainingArea.Height - operatorHeight
			ElseIf FilterOperatorLocation.WithOperand = operatorLocation Then
				' WithOperand puts the operator at the left, with width min(available, ideal). For
				' example, a width of 100 with an ideal of 18 gives an 18-wide operator and an
				' 82-wide operand area starting at the operator's right edge. Any other location
				' leaves operatorCellRect empty, so no operator element is added.
				operatorWidth = row.GetIdealOperatorButtonSize().Width

				operatorCellRect = rectRemainingArea
				operatorCellRect.Width = Math.Min( rectRemainingArea.Width, operatorWidth )

				' now adjust what's left of the cell to display the remainder of the filter content
				'
				rectRemainingArea.Width = rectRemainingArea.Width - operatorCellRect.Width
				rectRemainingArea.X = operatorCellRect.Right
			End If

			' A cell too narrow or too short to give the operator a positive area gets no operator
			' element at all.
			If operatorCellRect.Width > 0 AndAlso operatorCellRect.Height > 0 Then
				If Nothing Is childOperatorElement Then
					childOperatorElement = New FilterOperatorUIElement( Me )
				End If

				childOperatorElement.Rect = operatorCellRect

				Me.ChildElements.Add( childOperatorElement )
			End If

			' if the cell is displaying and editor as well as the clear button, we need to
			' position the clear button in the header.
			Dim filterClearLocation As FilterClearButtonLocation

			' BR10801
			' Don't show the clear button when it's in the cell 
			' if the editor includes it's element because the editor
			' will display it's own button.
			'
			If hasSeparateButton Then
				filterClearLocation = band.FilterClearButtonLocationResolved

				If FilterClearButtonLocation.Cell = filterClearLocation OrElse FilterClearButtonLocation.RowAndCell = filterClearLocation Then
					' The clear button takes min(remaining width, ideal button width) from the
					' remaining area; what is left goes to the editor.
					Dim rectClearButton As Rectangle = rectRemainingArea
					rectClearButton.Width = Math.Min( rectRemainingArea.Width, row.GetIdealClearButtonSize().Width )

					' now adjust what's left of the cell to display the remainder of the filter content
					'
					rectRemainingArea.Width = rectRemainingArea.Width - rectClearButton.Width

					' With AboveOperand the button sits at the left and the editor moves right of
					' it; otherwise the button goes to the right edge. For example, with a
					' remaining area at X=18, width 82, and a button width of 18, the editor keeps
					' 18..82 and the button gets 82..100.
					If FilterOperatorLocation.AboveOperand = operatorLocation Then
						rectRemainingArea.X = rectClearButton.Right
					Else
						rectClearButton.X = rectRemainingArea.Right
					End If

					If rectClearButton.Width > 0 AndAlso rectClearButton.Height > 0 Then
						If Nothing Is childFilterClearButtonElement Then
							childFilterClearButtonElement = New FilterClearButtonUIElement( Me )
						End If

						childFilterClearButtonElement.Rect = rectClearButton

						Me.ChildElements.Add( childFilterClearButtonElement )
					End If
				End If
			End If

			' The editor element receives whatever rectangle remains after the operator and clear
			' button have taken their parts.
			If Not ( cellEmbeddableElement Is Nothing ) Then
				cellEmbeddableElement.Rect = rectRemainingArea
				Me.ChildElements.Add( cellEmbeddableElement )
			End If

			' Optimizations
			' Pass the childPromptElement for it to reuse it.
			'
			RowPromptUIElement.AddRowPromptElementHelper( row, Me, Nothing, childPromptElement )
		End Sub

	End Class

	
	Public Class FilterOperatorUIElement
		Inherits UIElement

		Friend Const DEFAULT_FILTER_OPERATOR_BUTTON_SIZE As Integer = 18

		''' <summary>
		''' Written by PositionChildElements and read by BorderSides, so the borders follow the most
		''' recent layout pass.
		''' </summary>
		Private displayingButton As Boolean = False

		Public Sub New( ByVal parent As UIElement )
			MyBase.New( parent )
		End Sub

		' ---------------------------------------------------------------------
		Protected Overrides Sub InitAppearance(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
			' Appearance comes from the column found in this element's context rather than from
			' the band.
			Me.Column.ResolveFilterOperatorAppearance(appData, flags)
		End Sub


		' ---------------------------------------------------------------------
		Public ReadOnly Property FilterRow() As UltraGridFilterRow
			Get
				Dim row As UltraGridFilterRow = CType(Me.GetContext(GetType(UltraGridFilterRow), True), UltraGridFilterRow)

				Return row
			End Get
		End Property

		Public ReadOnly Property Column() As UltraGridColumn
			Get
				Return CType(Me.GetContext(GetType(UltraGridColumn), True), UltraGridColumn)
			End Get
		End Property

		
		Public Overrides ReadOnly Property BorderSides() As Border3DSide
            Get
                ' When the operator is not beside the operand, a bottom border divides it from the
                ' operand below. Beside the operand, it gets no border when displayingButton is
                ' set and a right border otherwise.
                If FilterOperatorLocation.WithOperand <> Me.Column.FilterOperatorLocationResolved Then
                    Return Border3DSide.Bottom
                End If

                If Me.displayingButton Then Return CType(0, Border3DSide)

                Return Border3DSide.Right
            End Get

        End Property

		
		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle

            Get
                ' Border style is resolved from the band of the context column.
                Return Me.Column.Band.BorderStyleFilterOperatorResolved
            End Get

        End Property

     
		Protected Overrides Sub PositionChildElements()
			Dim row As UltraGridFilterRow = Me.FilterRow
			Dim band As UltraGridBand = row.BandInternal
			Dim column As UltraGridColumn = Me.Column

			Dim operatorLocation As FilterOperatorLocation = column.FilterOperatorLocationResolved

			' App Styling
			' Use the AppStyling enabled filter operator editor
			' 
			Dim editor As EmbeddableEditorBase = column.FilterOperatorEditor

			' BR01610
			Dim embeddableElement As EmbeddableUIElementBase = CellUIElementBase.FindEmbeddableUIElement( Me.childElementsCollection, True )

			Dim hasSeparateButton As Boolean

			' The previous embeddable element is found before clearing so it can be handed to
			' GetEmbeddableElement below for reuse.
			Me.ChildElements.Clear()

			' BR01610
			' The FilterCellUIElement.PositionChildElementsHelper handles creating the filter
			' clear button element.
			'

			' ------------------------------------------------------------------------------


			Dim cellElem As FilterCellUIElement = CType( Me.Parent.GetAncestor( GetType( FilterCellUIElement ) ), FilterCellUIElement )
			' Looks up the enclosing filter cell's editor element and applies the same test as
			' FilterCellUIElement, so both elements agree on whether separate buttons are
			' displayed.
			Dim parentEmbeddable As EmbeddableUIElementBase = If( Not cellElem Is Nothing, cellElem.FindEmbeddableUIElement( False ), Nothing )

			hasSeparateButton = parentEmbeddable Is Nothing OrElse parentEmbeddable.IncludeEditElements
			' Saved for BorderSides, which drops the border when a separate button is shown.
			Me.displayingButton = hasSeparateButton

			' Pass in false for useFormattedValue since we don't want to get a formatted
			' value for the operator for LimitToList value lists ... instead we want to
			' provide the value list item's DisplayText
			'
			' If the embeddable ui element is provided, reuse it out of our list of items.
			'
			embeddableElement = editor.GetEmbeddableElement( Me, column.FilterOperatorEditorOwnerInfo, Me, hasSeparateButton, hasSeparateButton, False, False, embeddableElement )
			' The operator editor fills everything inside this element's borders.
			embeddableElement.Rect = Me.RectInsideBorders
			Me.ChildElements.Add( embeddableElement )
		End Sub


	End Class

	Public Class FilterClearButtonUIElement
		Inherits ImageAndTextButtonUIElement

		Friend Const DEFAULT_FILTER_CLEAR_BUTTON_SIZE As Integer = 18

		Public Sub New( ByVal parent As UIElement )
			MyBase.New( parent )
		End Sub
		
		' ---------------------------------------------------------------------
		Protected Overrides Sub InitAppearance(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
			' Appearance is resolved from the band of the filter row in context.
			Me.FilterRow.Band.ResolveFilterClearButtonAppearance(appData, flags)
		End Sub


		' ---------------------------------------------------------------------
		Friend ReadOnly Property FilterRow() As UltraGridFilterRow
			Get
				Return CType(Me.GetContext(GetType(UltraGridFilterRow), True), UltraGridFilterRow)
			End Get
		End Property

		Friend ReadOnly Property Column() As UltraGridColumn
			Get
				' Column may resolve to Nothing; the tooltip and click handling below both allow
				' for that case.
				Return CType(Me.GetContext(GetType(UltraGridColumn), True), UltraGridColumn)
			End Get
		End Property


		Protected Overrides Sub PositionChildElements()
			Dim band As UltraGridBand = Me.FilterRow.Band

			' Style and image are set before the base layout runs so that
			' MyBase.PositionChildElements positions them.
			Me.UseTextPlacement = False
			Me.Style = band.ButtonStyleResolved
			Me.Image = band.Layout.FilterClearButtonImageFromResource

			Me.ScaleImage = Infragistics.Win.ScaleImage.OnlyWhenNeeded

			MyBase.PositionChildElements()

			' set and create a string for tooltip display
			'
			Dim tooltipString As String

			' Without a column context the row-selector tooltip is used; otherwise the tooltip
			' text is built with the column header's caption.
			If Nothing Is Me.Column Then
				tooltipString = SR.GetString("FilterClearButtonToolTip_RowSelector")
			Else
				tooltipString = SR.GetString("FilterClearButtonToolTip_FilterCell", Me.Column.Header.Caption)
			End If

			' The existing ToolTipItem is passed to CreateToolTipItem along with the new text.
			Me.ToolTipItem = GridUtils.CreateToolTipItem(tooltipString, Me.ToolTipItem)
		End Sub


		Private Sub ButtonClicked( ByVal sender As Object, ByVal e As UIElementEventArgs ) Handles MyBase.ElementClick
			' Clicks are ignored when there is no filter row in context; otherwise the column is
			' forwarded even if it is Nothing.
			If Not Me.FilterRow Is Nothing Then
				Me.FilterRow.OnFilterClearButtonClicked( Me.Column )
			End If
		End Sub


        Protected Overrides Sub OnDispose()
            ' On dispose, removes the ElementClick handler that ButtonClicked was hooked to.
            RemoveHandler Me.ElementClick, New UIElementEventHandler(AddressOf ButtonClicked)
        End Sub

    End Class
End Namespace
