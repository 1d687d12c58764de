#Region "Imports statements"

Imports Infragistics.Win
Imports System.Drawing
Imports System.Windows.Forms

#End Region ' Imports statements

Namespace Infragistics.Win.UltraWinGrid

	''' <summary>
	''' The area covering the line between child rows and their parent row
	''' </summary>
	''' <remarks>
	''' <para class="body">For use by ultraWinGrid; not intended as a standalone class.</para>
	''' </remarks>
	Public Class SiblingRowConnectorUIElement
		Inherits UIElement

		''' <summary>
		''' Do not call this constructor. It is for internal use only. Use the method that includes the parent element parameter.
		''' </summary>
		''' <param name="parent"></param>
		Friend Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

		''' <summary>
		''' Constructor.
		''' </summary>
		''' <param name="parent">The parent UIElement.</param>
		''' <param name="parentBand">The band whose group-by rows are ultimately children of <paramref name="parentRow"/>.</param>
		''' <param name="parentRow">The parent row whose child rows are tied to this ui element.</param>
		''' <param name="firstChildConnector">True if this connector represents the rows between the parentRow and its first child.</param>
		Public Sub New(ByVal parent As UIElement, _
					   ByVal parentBand As UltraGridBand, _
					   ByVal parentRow As UltraGridRow, _
					   ByVal firstChildConnector As Boolean)
			Me.New(parent)

			Me.Initialize(parentBand, parentRow, firstChildConnector)
		End Sub

		''' <summary>
		''' Internal Method to allow easier reset to be called without having to allocate additional objects.
		''' </summary>
		''' <param name="parentBand">The band containing the parent row.</param>
		''' <param name="parentRow">The parent row.</param>
		''' <param name="firstChildConnector">True if this is the connector between the level of add info row and the first level of child rows. False if its the connector between two rows within the same level.</param>
		Friend Sub Initialize(ByVal parentBand As UltraGridBand, ByVal parentRow As UltraGridRow, ByVal firstChildConnector As Boolean)
			' Reset every field because this element can be reused for another parent row. A
			' cached row below or tooltip row from an earlier parent would otherwise still be
			' returned.
			Me.parentBand = parentBand
			Me.parentRow = parentRow
			Me.firstChildConnector = firstChildConnector
			Me.rowBelow = Nothing
			Me.currentTooltipRow = Nothing
			' Both tips stay disabled until the owner calls SetRowAboveTipEnabled or
			' SetRowBelowTipEnabled.
			Me.rowAboveTipEnabled = False
			Me.rowBelowTipEnabled = False
		End Sub

		Friend Sub SetRowAboveTipEnabled(ByVal newValue As Boolean)
			Me.rowAboveTipEnabled = newValue
		End Sub

		Friend Sub SetRowBelowTipEnabled(ByVal newValue As Boolean)
			Me.rowBelowTipEnabled = newValue
		End Sub

#Region "Private Variables"

		Private parentBand As UltraGridBand = Nothing
		Private parentRow As UltraGridRow = Nothing
		Private rowBelow As UltraGridRow = Nothing
		Private currentTooltipRow As UltraGridRow = Nothing

		Private firstChildConnector As Boolean = False
		Private rowAboveTipEnabled As Boolean = False
		Private rowBelowTipEnabled As Boolean = False

		' Caches the last cursor returned by the Cursor property.
		'
		Private lastLineCursor As Cursor = Nothing

#End Region ' Private Variables

#Region "InitAppearance"

		''' <summary>
		''' Overridden. Sets the appearance for the line.
		''' </summary>
		''' <param name="appearance">Passed by reference.</param>
		''' <param name="requestedProps">Passed by reference.</param>
		Protected Overrides Sub InitAppearance( _
			 ByRef appearance As AppearanceData, _
			 ByRef requestedProps As AppearancePropFlags)

			appearance.BorderColor = Me.parentBand.Layout.RowConnectorColor
			' The 3D base color matches the connector color, so the soft inset and raised styles
			' shade from the same color.
			appearance.BorderColor3DBase = appearance.BorderColor
		End Sub

#End Region ' InitAppearance

#Region "DrawBackColor"

		''' <summary>
		''' Do nothing. Disabled parent call.
		''' </summary>
		''' <param name="drawParams">Used to pass draw parameters to <b>ui element</b> methods.</param>
		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			' do nothing.
		End Sub

#End Region ' DrawBackColor

#Region "DrawImageBackground"

		''' <summary>
		''' Do nothing. Disabled parent call.
		''' </summary>
		''' <param name="drawParams">Used to pass draw parameters to <b>ui element</b> methods.</param>
		Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
			' do nothing.
		End Sub

#End Region ' DrawImageBackground

#Region "DrawForeground"

		''' <summary>
		''' Overridden. Draws the line and handles line style enumerations.
		''' </summary>
		''' <param name="drawParams">Used to pass draw parameters to <b>ui element</b> methods.</param>
		Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
			' Nothing to paint when the invalidated area misses this element.
			If Not drawParams.InvalidRect.IntersectsWith(Me.rectValue) Then
				Return
			End If

			' Draw the line.
			Dim lineRect As Rectangle = Me.rectValue
			' The line is one pixel wide at the horizontal center. Integer division rounds down:
			' Left 10 and Right 21 give X 15.
			lineRect.X = (Me.Rect.Left + Me.Rect.Right) \ 2
			lineRect.Width = 1
			' The line runs one pixel past the element's bottom edge.
			lineRect.Height += 1

			' The left side is always skipped, so the one-pixel rectangle draws a single vertical
			' line.
			Dim sidesToSkip As System.Windows.Forms.Border3DSide = System.Windows.Forms.Border3DSide.Left

			Dim style As UIElementBorderStyle = Me.parentBand.Layout.RowConnectorBorderStyle

			Select Case style
				Case UIElementBorderStyle.Dotted, UIElementBorderStyle.Dashed

					' Dotted and dashed lines start later by the absolute PenOrigin of the
					' enclosing RowScrollRegion, and get shorter by the same amount. The Parent's
					' context must supply a RowScrollRegion here.
					Dim offset As Integer = System.Math.Abs(DirectCast(Me.Parent.GetContext(GetType(RowScrollRegion)), RowScrollRegion).PenOrigin)
					lineRect.Y += offset
					lineRect.Height -= offset

				Case UIElementBorderStyle.InsetSoft
					' The soft styles need two pixels, and the right side is skipped as well. With
					' center X 15, InsetSoft covers 15-16.
					lineRect.Width += 1
					sidesToSkip = sidesToSkip Or System.Windows.Forms.Border3DSide.Right
				Case UIElementBorderStyle.RaisedSoft
					' RaisedSoft moves one pixel left first, so with center X 15 it covers 14-15.
					lineRect.X -= 1
					lineRect.Width += 1
					sidesToSkip = sidesToSkip Or System.Windows.Forms.Border3DSide.Right
			End Select

			drawParams.DrawBorders(style, sidesToSkip, _
				drawParams.AppearanceData.BorderColor, lineRect, drawParams.InvalidRect)
		End Sub

#End Region ' DrawForeground

#Region "WantsMouseHoverNotification"

		''' <summary>
		''' Overridden. Returns True.
		''' </summary>
		Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region ' WantsMouseHoverNotification

#Region "OnMouseHover"

		''' <summary>
		''' Overridden. Used to initialize the tip window.
		''' </summary>
		Protected Overrides Sub OnMouseHover()

			' The parent's context must supply an UltraGridLayout.
			Dim layout As UltraGridLayout = DirectCast(Me.Parent.GetContext(GetType(UltraGridLayout), True), UltraGridLayout)

			' Try to cast to the grid itself.
			Dim grid As UltraGrid = TryCast(layout.Grid, UltraGrid)
			' Only an UltraGrid has the TooltipTool used here, so other grid types show no tip.
			If grid Is Nothing Then
				Return
			End If

			Dim mousePos As Point = grid.PointToClient(System.Windows.Forms.Control.MousePosition)

			' Get the tooltip row.
			Dim row As UltraGridRow = Me.GetTooltipRow()

			' No tip without a row or before the grid's handle exists.
			If row IsNot Nothing AndAlso layout.Grid.IsHandleCreated Then

				' Get the tooltip.
				Dim toolTip As ToolTip = grid.TooltipTool

				If Not toolTip Is Nothing Then

					' Determine the tooltip showing position.
					Dim position As Point = mousePos
					position = layout.Grid.PointToScreen(position)
					' The tip appears 20 pixels below the mouse pointer.
					position.Y += 20

					Dim totalHeight As Integer = 0

					Dim scrollTip As String = row.GetScrollTip(totalHeight)

					toolTip.SetMargin(3, 3, 0, 0)
					toolTip.ToolTipText = scrollTip

					' Calculate the bounds of the element and pass those onto the tooltip so
					' the tooltip doesn't cover the element and flicker.
					
					Dim elemBounds As Rectangle = Me.Rect
					' Widen the excluded area by 6 pixels on each side. A 1-pixel element becomes
					' 13 pixels wide.
					elemBounds.Inflate(6, 0)

					' Translate the element bounds so that they are in screen 
					' coordinate. ToolTip expects the excludeRect to be in screen
					' coordinates.
					' 
					elemBounds = layout.Grid.RectangleToScreen( elemBounds )

					toolTip.Show(position, 0, True, True, True, elemBounds, True, False)

					' Remember the row whose tip is showing. Initialize clears it.
					Me.currentTooltipRow = row
				End If
			End If
		End Sub

#End Region ' OnMouseHover

#Region "LineCursor"

		Private ReadOnly Property LineCursor() As Cursor
			Get
				' A disposed element gets no line cursor, so Cursor falls back to the base cursor.
				If Not Me.Disposed Then
					Dim row As UltraGridRow = Me.GetTooltipRow()
					If Not row Is Nothing Then
						' The parent row is the row above, so it gets the up cursor. Any other
						' tooltip row is below and gets the down cursor.
						If row Is Me.parentRow Then
							Return row.Layout.LineUpCursor
						Else
							Return row.Layout.LineDownCursor
						End If
					End If
				End If

				Return Nothing
			End Get
		End Property

#End Region ' LineCursor

#Region "Cursor"

		Public Overrides ReadOnly Property Cursor() As Cursor
			Get
				' Cached so OnKeyToggled can tell whether a modifier key changed the cursor.
				Me.lastLineCursor = Me.LineCursor

				If Me.lastLineCursor <> Nothing Then
					Return Me.lastLineCursor
				Else
					Return MyBase.Cursor
				End If
			End Get
		End Property

#End Region ' Cursor

#Region "OnKeyToggled"

		' When a modifier key changes the cursor, show the tooltip again with the new info.
		'
		Friend Sub OnKeyToggled()
			' Nothing to refresh if this element has not supplied a line cursor.
			If Me.lastLineCursor = Nothing Then
				Return
			End If

			Dim newCursor As Cursor = Me.LineCursor

			' Only act when the cursor really changes, for example from down to up when Control is
			' pressed.
			If newCursor = Nothing OrElse Me.lastLineCursor = newCursor Then
				Return
			End If

			' Setting Cursor.Position needs UIPermission. A failed assert or move is ignored, and
			' the tip is still shown again below.
			Dim ignore As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
			Try
				ignore.Assert()
			Catch
			End Try
			
			Try
				' Moving the cursor to where it already is makes Windows report a mouse move, so
				' the new cursor is picked up.
				System.Windows.Forms.Cursor.Position = System.Windows.Forms.Cursor.Position
			Catch
			End Try

			' Show the tip again for the row chosen by the current modifier keys.
			Me.OnMouseHover()
		End Sub

#End Region ' OnKeyToggled

#Region "GetParentRow"

		''' <summary>
		''' Returns the parentRow that is associated with this ui element.
		''' </summary>
		''' <returns>The parentRow that is associated with this ui element.</returns>
		Public Function GetParentRow() As UltraGridRow
			Return Me.parentRow
		End Function

#End Region ' GetParentRow

#Region "GetTooltipRow"

		Friend Function GetTooltipRow() As UltraGridRow
			Dim currentParentRow As UltraGridRow = Me.parentRow

			' If the parent row was removed, so isn't visible, return null immediately
			If currentParentRow Is Nothing Then
				Return Nothing
			End If

			' See if the user is currently pressing the Control key and the tip for the
			' row above is enabled.
			If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> 0 AndAlso rowAboveTipEnabled AndAlso TipStyle.Hide <> currentParentRow.Band.TipStyleRowConnectorResolved Then
				Return currentParentRow

			ElseIf Not rowBelowTipEnabled Then

				If rowAboveTipEnabled AndAlso TipStyle.Hide <> currentParentRow.Band.TipStyleRowConnectorResolved Then
					Return currentParentRow
				End If

				Return Nothing
			End If

			' See if our nextRow variable has been cached already.
			'
			If rowBelow IsNot Nothing Then

				' The band's tip style is checked on every call, even when the row is cached.
				If TipStyle.Hide = Me.rowBelow.Band.TipStyleRowConnectorResolved Then
					Return Nothing
				End If

				Return Me.rowBelow
			End If

			Dim row As UltraGridRow = Nothing

			If Me.firstChildConnector Then
				' If this is true, we are trying to show a tooltip for the line that separates
				' the group by row from the first child row. The scroll tip used to offset the
				' row to be the beginning of the next level's portion of the band's scroll area
				' so that's the first child row if there is one.
				'
				row = currentParentRow.GetChild(ChildRow.First, Nothing)

				If row Is Nothing Then
					Return Nothing
				ElseIf row.HiddenResolved Then
					' Get the next visible row if the child row is hidden.
					'
					row = row.GetNextVisibleRelative(True, True, False)
				End If
			Else
				' Normally we would want to traverse hidden rows when looking for the next row
				' that is visible but in this case if a group-by row is hidden inside a hidden
				' parent row, we still need to show the scroll tip which is the same as a hidden
				' row's text.
				'
				row = currentParentRow.GetNextVisibleRelative(True, True, False)
			End If

			' See if we have a row to cache; only cache on success.
			If Not row Is Nothing Then
				' Only a found row is cached, so a failed lookup is retried on the next call.
				Me.rowBelow = row
			End If

			If Not Me.rowBelow Is Nothing Then
				If TipStyle.Hide = Me.rowBelow.Band.TipStyleRowConnectorResolved Then
					Return Nothing
				End If

				Return Me.rowBelow
			Else

				' We don't have a row below, but this is from a row that is expanded (we know
				' this since we are showing a ui element for this connector). Therefore, the
				' connector is for the row, and not for any child row. Since we don't have any
				' child rows, return null.
				'
				Return Nothing
			End If
		End Function

#End Region ' GetTooltipRow

#Region "OnMouseLeave"

		''' <summary>
		''' Overridden. Handles hiding the tip window.
		''' </summary>
		Protected Overrides Sub OnMouseLeave()
			Dim layout As UltraGridLayout = DirectCast(Me.Parent.GetContext(GetType(UltraGridLayout), True), UltraGridLayout)

			' Try to cast to the grid itself.
			Dim grid As UltraGrid = TryCast(layout.Grid, UltraGrid)

			' Hide only when the grid already has a tooltip tool.
			If Not grid Is Nothing AndAlso grid.HasTooltipTool Then
				grid.TooltipTool.Hide()
			End If

			MyBase.OnMouseLeave()
		End Sub

#End Region ' OnMouseLeave

#Region "OnDoubleClick"

		''' <summary>
		''' Overridden. Makes sure the next row is scrolled into view to handle the scrolling involved in changing the size of the area.
		''' </summary>
		Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
			Dim layout As UltraGridLayout = DirectCast(Me.Parent.GetContext(GetType(UltraGridLayout), True), UltraGridLayout)

			' Try to cast to the grid itself.
			Dim grid As UltraGrid = TryCast(layout.Grid, UltraGrid)

			If Not grid Is Nothing AndAlso grid.HasTooltipTool Then
				grid.TooltipTool.Hide()
			End If

			If Not layout Is Nothing AndAlso Not layout.Grid Is Nothing Then
				Dim row As UltraGridRow = Me.GetTooltipRow()

				If Not row Is Nothing Then
					' An already active row is only scrolled into view. Any other row becomes the
					' active row.
					If row Is layout.ActiveRow Then
						layout.ActiveRowScrollRegion.ScrollRowIntoView(row)
					Else
						layout.Grid.ActiveRow = row
					End If
				End If
			End If
		End Sub

#End Region ' OnDoubleClick

	End Class 'SiblingRowConnectorUIElement

End Namespace
