#Region "Infragistics Namespace"

Imports Infragistics

#End Region

Namespace Infragistics.Win.UltraWinToolbars

	Public Class ControlContainerToolUIElement
		Inherits Infragistics.Win.UIElement
		Implements Infragistics.Win.UltraWinToolbars.IProvideToolElementResizeInfo


#Region "ControlContainerToolUIElement"

		Public Sub New(ByVal parent As Infragistics.Win.UIElement, ByVal tool As Infragistics.Win.UltraWinToolbars.ToolBase, ByVal containedControl As System.Windows.Forms.Control)
			MyBase.New(parent)
			Me.PrimaryContext = tool
			Me._containedControl = containedControl
		End Sub

#End Region ' ControlContainerToolUIElement

#Region "ChildElementArrayCapacity"

		Protected Overrides ReadOnly Property ChildElementArrayCapacity() As Integer
			Get
				' At most two children are added: the caption text and either the control
				' container element or the design-mode placeholder.
				Return 2
			End Get
		End Property

#End Region ' ChildElementArrayCapacity

#Region "InitAppearance"

		Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
			Me.Tool.ResolveAppearance(appearance, requestedProps, Me.Tool.DrawAsActive, False)
		End Sub

#End Region ' InitAppearance

#Region "OnAfterDraw"

		Protected Overrides Sub OnAfterDraw(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
			' The tool being resized gets no selection rectangle, so it is not drawn over while
			' its edge is dragged.
			If Me.ToolbarsManager.CustomizingTool(Me.Tool) AndAlso CObj(Me.ToolbarsManager.ToolBeingResized) IsNot Me.Tool Then
				Me.ToolbarsManager.DrawToolSelectionRect(Me, drawParams, Me.Tool)
			End If

			If Me.ToolbarsManager.ShouldDisplayInsertionPoint(Me.Tool, Me) Then
				UltraToolbarsManager.DrawToolDragInsertionPoint(Not Tool.IsVertical, Me.ToolbarsManager.DrawInsertionPointAtFarEnd, Me, drawParams)
			End If
		End Sub

#End Region ' OnAfterDraw

#Region "OnMouseDown"

		Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As Infragistics.Win.UIElement) As Boolean
			If Me.ToolbarsManager.Customizing Then
				Me.ToolbarsManager.ToolBeingCustomized = Me.Tool

				' close subitems
				Me.ToolbarsManager.CloseAllOpenToolbarSubmenus()

				If e.Button = System.Windows.Forms.MouseButtons.Right Then
					Dim ctrl As Control = Me.Control

					If ctrl IsNot Nothing AndAlso Not ctrl.IsDisposed AndAlso Not ctrl.Disposing Then

						Dim clientPos As New Point(e.X, e.Y)
						Dim screenPos As Point = ctrl.PointToScreen(clientPos)

						' the customize dialog takes care of showing the context
						' menu.
						'
						If Me.ToolbarsManager.CustomizeDialog IsNot Nothing Then
							Me.ToolbarsManager.CustomizeDialog.DisplayToolContextMenu(Me.Tool, screenPos)
						End If
					End If
				End If

				' While customizing, the click is consumed here and the tool never takes ownership
				' of the contained control.
				Return True
			End If

			If Me.Tool.IsControlContainer Then
				Me.Tool.SetToolWithContainedControl(True, TryCast(Me.Control, UltraToolbarsDockArea))
				' Claiming the shared control changes which tool owns it, so the children are
				' dirtied and PositionChildElements places the control again.
				Me.DirtyChildElements(True)
			End If

			Return True
		End Function

#End Region ' OnMouseDown

#Region "PointInAdjustableArea"

		Public Overrides Function PointInAdjustableArea(ByVal point As System.Drawing.Point) As Boolean
			If Me.Tool.IsVertical Then
				' Keep in step with CanResizeWidth. Only horizontal tools that allow a width
				' change expose the left and right edges as resize areas.
				Return False
			End If

			If Not Me.Tool.CanSetToolWidth Then
				Return False
			End If

			Return UltraToolbarsManager.PointInToolResizeArea(ToolResizeEdges.Left Or ToolResizeEdges.Right, Me.Rect, point)
		End Function

#End Region ' PointInAdjustableArea

#Region "ContainedControl"

		Public ReadOnly Property ContainedControl() As System.Windows.Forms.Control
			Get
				Return Me._containedControl
			End Get
		End Property

#End Region ' ContainedControl

#Region "Tool"

		Public ReadOnly Property Tool() As Infragistics.Win.UltraWinToolbars.ToolBase
			Get
				Return TryCast(Me.PrimaryContext, Infragistics.Win.UltraWinToolbars.ToolBase)
			End Get
		End Property

#End Region ' Tool

#Region "ToolbarsManager"

		Public ReadOnly Property ToolbarsManager() As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
			Get
				Return Me.Tool.ToolbarsManager
			End Get
		End Property

#End Region ' ToolbarsManager

#Region "InitializeElement"

		Friend Sub InitializeElement(ByVal tool As ToolBase, ByVal containedControl As Control)
			Me.PrimaryContext = tool
			Me._containedControl = containedControl

		End Sub

#End Region ' InitializeElement

#Region "PositionChildElements"

		Protected Overrides Sub PositionChildElements()
			Dim workRect As Rectangle = Me.RectInsideBorders
			' A negative inflate shrinks each side by the buffer. For example, a buffer of 2 turns
			' a 100x22 rect into 96x18 at offset (2,2).
			workRect.Inflate(-ControlContainerTool.CONTROL_CONTAINER_WIDTH_BUFFER, -ControlContainerTool.CONTROL_CONTAINER_WIDTH_BUFFER)

			' The old children are captured before the collection is cleared, so an existing
			' TextUIElement can be reused instead of recreated.
			Dim elements As UIElementsCollection = Me.ChildElements

			' clear the child element collection
			Me.childElementsCollection = Nothing

			If Me.Tool.InstanceDisplaysText Then

				Dim text As String = Me.Tool.CaptionResolved

				If text IsNot Nothing AndAlso text.Length > 0 Then

					Dim textElement As TextUIElement = DirectCast(UIElement.ExtractExistingElement(elements, GetType(TextUIElement), True), TextUIElement)

					If textElement Is Nothing Then
						textElement = New TextUIElement(Me, text)
					Else
						textElement.Text = text
					End If

					' Shows the hotkey prefix, so an ampersand in the caption renders as an
					' underlined mnemonic.
					textElement.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show

					Dim textRect As Rectangle = workRect

					Dim appearance As AppearanceData
					Dim mergedProps As AppearancePropFlags = AppearancePropFlags.FontData
					Me.Tool.ResolveAppearance(False, appearance, mergedProps, Me.Tool.DrawAsActive, False)
					' The caption takes its measured width, and the control gets what remains
					' after the padding. For example, X 2, width 96, text 40 and padding 4 give
					' the control X 46 and width 52.
					textRect.Width = Me.ToolbarsManager.MeasureString(appearance, Nothing, text).Width
					workRect.X = textRect.Right + Me.ToolbarsManager.Metrics.EditorLabelPadding
					workRect.Width -= textRect.Width + Me.ToolbarsManager.Metrics.EditorLabelPadding

					textElement.Rect = textRect

					Me.ChildElements.Add(textElement)
				End If
			End If

			If Me.Tool.Control IsNot Nothing Then
				Dim cctrlSize As Size = Me.Tool.Control.Size

				If Me.controlContainerElement Is Nothing Then
					' The container element is kept across layout passes and re-initialized rather
					' than rebuilt.
					Me.controlContainerElement = New ControlContainerUIElement(Me, Me.Tool, Me._containedControl)
				Else
					Me.controlContainerElement.InitializeElement(Me.Tool, Me._containedControl)
				End If

				If Me.Tool.ToolWithContainedControl Is Nothing Then
					' When no tool owns the control yet, this tool claims it.
					Me.Tool.SetToolWithContainedControl(True, TryCast(Me.Control, UltraToolbarsDockArea))
				Else
					' relocate in case another tool is reusing this element and embedded
					' the control - SetToolWithContainedControl only sets the parent if the 
					' current Parent is null and the DesignMode property is false..
					'
					If CObj(Me.Tool.ToolWithContainedControl) Is Me.Tool AndAlso Not Me.ToolbarsManager.Customizing Then
						Me.ToolbarsManager.ReparentControl(Me.Tool.Control, Me.Control, Me.Tool.SharedProps.RootTool)
					End If
				End If

				' If this is the first time this instance of the control is
				' being displayed and no spring exists, the underlying
				' tool won't yet have the spring width resolved.  This will
				' result in the control being resized to 0 and not being
				' visible. As a result, we don't want to apply the 0 size
				' to the control and instead we want to use the size of the 
				' the element. To do that, we will resize the control to 
				' match the current element width.
				' 
				' Note that DockedWidth is not appropriate to use here
				' because in some cases we will have not yet docked the tool
				' to the element in this instance (like when the toolbar
				' is being displayed in a drop down).
				' 
				If Not Me.Tool.IsVertical AndAlso Not Me.Tool.IsToolbarBeingDragged AndAlso CObj(Me.Tool.ToolWithContainedControl) Is Me.Tool Then

					Dim underlyingControlContainerTool As ControlContainerTool = TryCast(Me.Tool.UnderlyingTool, ControlContainerTool)

					If underlyingControlContainerTool IsNot Nothing Then

						' The control's width follows the element when a resize is pending, or
						' once the spring width is resolved and the widths differ. The pending
						' flag is cleared so the forced resize happens once.
						If underlyingControlContainerTool.ResizePending OrElse _
							(Me.Tool.UnderlyingTool.SpringResolved AndAlso cctrlSize.Width <> workRect.Width) Then

							underlyingControlContainerTool.ResizePending = False

							cctrlSize.Width = workRect.Width
							Me.Tool.Control.Size = cctrlSize
						End If
					End If
				End If

				' center the control vertically
				'					
				If cctrlSize.Height < workRect.Height Then
					' Adding 1 before halving rounds the offset up. For example, a height of 18
					' with a control height of 15 moves Y down by 2.
					workRect.Y += (1 + workRect.Height - cctrlSize.Height) \ 2
				End If

				' Only the Y offset changes, not the height; the container element syncs just the
				' location to the control.
				Me.controlContainerElement.Rect = workRect

				Me.ChildElements.Add(Me.controlContainerElement)

			Else

				' At design time, an element with no control shows a placeholder caption instead
				' of staying blank.
				If Me.ToolbarsManager.IsDesignMode Then
					Dim te As New Infragistics.Win.TextUIElement(Me, SR.GetString("ControlNotSet"))
					te.Rect = workRect
					Me.ChildElements.Add(te)
				End If
			End If
		End Sub

#End Region ' PositionChildElements

#Region "IProvideToolElementResizeInfo"

#Region "CanResizeHeight"

		Private ReadOnly Property IProvideToolElementResizeInfo_CanResizeHeight() As Boolean Implements IProvideToolElementResizeInfo.CanResizeHeight
			Get
				' The height of a control container tool is never resizable.
				Return False
			End Get
		End Property

#End Region ' CanResizeHeight

#Region "CanResizeWidth"

		Private ReadOnly Property IProvideToolElementResizeInfo_CanResizeWidth() As Boolean Implements IProvideToolElementResizeInfo.CanResizeWidth
			Get

				If Me.Tool.IsVertical Then
					Return False
				End If

				If Not Me.Tool.CanSetToolWidth Then
					Return False
				End If

				Return True
			End Get
		End Property

#End Region ' CanResizeWidth

#End Region ' IProvideToolElementResizeInfo

#Region "Member Variables"

		Private _containedControl As Control = Nothing
		Private controlContainerElement As ControlContainerUIElement = Nothing

#End Region ' Member Variables

	End Class

End Namespace
