#Region "Infragistics Namespace"

Imports Infragistics

#End Region

Namespace Infragistics.Win.UltraWinToolbars

	''' <summary>
	''' Holds the hosted control's area. It moves the live control onto its rect or paints an image
	''' of the control.
	''' </summary>
	Public Class ControlContainerUIElement
		Inherits Infragistics.Win.UIElement
		Implements Infragistics.Win.UltraWinToolbars.IProvideToolElementResizeInfo


#Region "Member Variables"

		Private _containedControl As Control = Nothing

#End Region ' Member Variables

#Region "ControlContainerUIElement"

		Public Sub New(ByVal parent As Infragistics.Win.UIElement, ByVal tool As Infragistics.Win.UltraWinToolbars.ToolBase, ByVal containedControl As System.Windows.Forms.Control)
			MyBase.New(parent)
			Me.PrimaryContext = tool
			Me._containedControl = containedControl
		End Sub

#End Region ' ControlContainerUIElement

#Region "ChildElementArrayCapacity"

		Protected Overrides ReadOnly Property ChildElementArrayCapacity() As Integer
			Get
				' Reserves room for a single child element.
				Return 1
			End Get
		End Property

#End Region ' ChildElementArrayCapacity

#Region "DrawBackColor"

		''' <summary>
		''' Left empty so no back color is painted over the control's area.
		''' </summary>
		Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
		End Sub

#End Region  ' DrawBackColor

#Region "DrawImageBackground"

		''' <summary>
		''' Left empty so no background image is painted over the control's area.
		''' </summary>
		Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
		End Sub

#End Region ' DrawImageBackground

#Region "DrawForeground"

		Protected Overrides Sub DrawForeground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
			Dim toolbarDockArea As UltraToolbarsDockArea = TryCast(drawParams.ControlElement.Control, UltraToolbarsDockArea)

			If toolbarDockArea IsNot Nothing Then
				' Outside customizing, a live control that this tool owns and that is parented
				' here shows itself, so no image is drawn. While customizing, an image is always
				' drawn if there is a control.
				If Not Me.ToolbarsManager.Customizing OrElse Me._containedControl Is Nothing Then

					' if the tool does not have an underlying control
					' container tool then its control will have been
					' drawn by the unerlying tool element, so  there 
					' is no need to draw it
					'
					' This will work in all cases EXCEPT when we have a control
					' placed in both a docked toolbar and a menu in the same toolbar
					' since in that case the underlying tool will not be associated
					' with the menu tool. The consequence of this is that the 
					' control in the menu will not render properly.
					'
					If Me.ToolHasControl Then
						Return
					End If
				End If

				' always draw the controls on a faded background
				'
				toolbarDockArea.DrawContainedControl(Me._containedControl, drawParams.Graphics, Me.Rect, drawParams.InvalidRect, 0.6F)
			End If
		End Sub

#End Region ' DrawForeground

#Region "OnMouseDown"

		''' <summary>
		''' Same as the parent element's handler, except the children are not dirtied after the
		''' control is claimed.
		''' </summary>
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

				Return True
			End If

			If Me.Tool.IsControlContainer Then
				Me.Tool.SetToolWithContainedControl(True, TryCast(Me.Control, UltraToolbarsDockArea))
			End If

			Return True
		End Function

#End Region ' OnMouseDown

#Region "PointInAdjustableArea"

		Public Overrides Function PointInAdjustableArea(ByVal point As System.Drawing.Point) As Boolean

			' the tool's control container element cannot move or resize so just
			' leave the adjustable area to the parent
			'
			Return Me.Parent.PointInAdjustableArea(point)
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
				Return TryCast(Me.PrimaryContext, ToolBase)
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

#Region "ToolHasControl"

		Friend ReadOnly Property ToolHasControl() As Boolean
			Get
				' True only when the tool is a container, owns the shared control, and that
				' control is parented to this element's control.
				If Not Me.Tool.IsControlContainer Then
					Return False
				End If

				If CObj(Me.Tool.ToolWithContainedControl) IsNot Me.Tool Then
					Return False
				End If

				Try

					' extremely unlackely exception - 'invalid cast' is thrown
					' if the parent is not a form. However, this may fail later
					' if the parent is popup, because in its constructor
					' it calls any of PopulateTools, OnAdded or OnPrepareForPopup
					' which eventually could be using this property in override
					' of ControlContainerTool. so the parent may be temporarily 
					' invalid cast.
					'
					' If we throw the exception here, the user will see the exception
					' from the popup constructor. Since the popup constructor could
					' be running thread safe that exception is not easy to handle. 
					' send back false relying on the fact that this property will be
					' called later once the constructor completes execution.
					'
					If CObj(Me.Tool.Control.Parent) IsNot Me.Control Then
						Return False
					End If
				Catch
					Return False
				End Try

				Return True
			End Get
		End Property

#End Region ' ToolHasControl

#Region "InitializeElement"

		Friend Sub InitializeElement(ByVal tool As ToolBase, ByVal containedControl As Control)
			Me.PrimaryContext = tool
			Me._containedControl = containedControl

		End Sub

#End Region ' InitializeElement

#Region "PositionChildElements"

		Protected Overrides Sub PositionChildElements()
			' if the tool's control is no longer valid then
			' do nothing
			'
			If Me.ToolbarsManager.Customizing OrElse Not Me.ToolHasControl OrElse Me._containedControl.Dock = System.Windows.Forms.DockStyle.Fill Then
				Return
			End If

			' Only the location is synced here; the parent element sets the control's width.
			If Me._containedControl.Location <> Me.Rect.Location Then
				Me._containedControl.Location = Me.Rect.Location
			End If

		End Sub

#End Region ' PositionChildElements

#Region "IProvideToolElementResizeInfo"

#Region "CanResizeHeight"

		Private ReadOnly Property IProvideToolElementResizeInfo_CanResizeHeight() As Boolean Implements IProvideToolElementResizeInfo.CanResizeHeight
			Get
				' Resize ability defers to the parent element, and is false if the parent does not
				' provide resize info.
				Dim information As IProvideToolElementResizeInfo = TryCast(Me.Parent, IProvideToolElementResizeInfo)
				Return information IsNot Nothing AndAlso information.CanResizeHeight
			End Get
		End Property

#End Region ' CanResizeHeight

#Region "CanResizeWidth"

		Private ReadOnly Property IProvideToolElementResizeInfo_CanResizeWidth() As Boolean Implements IProvideToolElementResizeInfo.CanResizeWidth
			Get
				Dim information As IProvideToolElementResizeInfo = TryCast(Me.Parent, IProvideToolElementResizeInfo)
				Return information IsNot Nothing AndAlso information.CanResizeWidth
			End Get
		End Property

#End Region ' CanResizeWidth

#End Region ' IProvideToolElementResizeInfo

	End Class

End Namespace
