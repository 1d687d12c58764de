' A UI element that marks where a pane's container control sits and draws nothing itself. On each
' positioning pass it moves that control over its inner rectangle, shows it, and dirties the
' control's main element so the control redraws to fit.
Namespace Infragistics.Win.UltraWinDock

	Public Class DockableWindowPlaceholderUIElement
		Inherits UIElement

#Region "Member Variables"

		Private pane As DockableControlPane = Nothing

#End Region ' Member Variables

#Region "Constructor"

		Public Sub New(ByVal pane As DockableControlPane, ByVal parent As UIElement)
			MyBase.New(parent)

			Me.Initialize(pane)
		End Sub

		Friend Sub Initialize(ByVal pane As DockableControlPane)
			' The pane also becomes the element's PrimaryContext.
			Me.PrimaryContext = pane
			Me.pane = pane
		End Sub

#End Region ' Constructor

#Region "Base Class Overrides"

		''' <summary>
		''' No background is painted, so the positioned control beneath shows through.
		''' </summary>
		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			' nop
		End Sub

		Protected Overrides Sub PositionChildElements()
			' The control is moved only when the pane's container is a child of this element's
			' control.
			If (Not Me.pane Is Nothing) AndAlso (Not Me.pane.Container Is Nothing) AndAlso (Me.Control.Contains(CType(pane.Container, Control))) Then
				CType(pane.Container, Control).Bounds = Me.RectInsideBorders
				CType(pane.Container, Control).Visible = True

				Dim element As ControlUIElementBase = CType(pane.Container, IUltraControlElement).MainUIElement

				' Dirtying is skipped while that element is in the middle of drawing.
				If Not element Is Nothing AndAlso Not element.IsDrawing Then
					element.DirtyChildElements()
				End If
			End If

			MyBase.PositionChildElements()
		End Sub

		Public Overrides ReadOnly Property IsElementDrawn As Boolean
			Get
				Return False
			End Get
		End Property

#End Region ' Base Class Overrides

	End Class

End Namespace
