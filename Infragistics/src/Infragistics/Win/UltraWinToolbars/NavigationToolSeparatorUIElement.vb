' Implements a divider element between navigation buttons, drawn as a two-line etched rule. The
' back color and image background are suppressed, so all painting happens in DrawBorders using the
' manager's MSColors. With no toolbars manager, or with no MSColors, the element draws nothing.
Namespace Infragistics.Win.UltraWinToolbars

	Public Class NavigationToolSeparatorUIElement
		Inherits UIElement

#Region "Constructor"
		Public Sub New(ByVal parent As NavigationButtonAreaUIElement)
			MyBase.New(parent)

		End Sub
#End Region 'Constructor

#Region "Properties"

#Region "Private"
		Private ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				' Nothing when the owning control is not a toolbars manager.
				Return TryCast(Me.ControlElement.UltraControl, UltraToolbarsManager)
			End Get
		End Property

#End Region 'Private

#End Region 'Properties

#Region "Method Overrides"

#Region "DrawBackColor"
		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
		End Sub
#End Region 'DrawBackColor

#Region "DrawBorders"
		Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
			Dim bounds As Rectangle = Me.Rect
			Dim manager As UltraToolbarsManager = Me.ToolbarsManager

			If manager Is Nothing OrElse manager.MSColors Is Nothing Then
				Return
			End If

			Dim darkPen As Pen = drawParams.GetPen(DrawCache.PenType.Solid, manager.MSColors.TaskPaneNavigationToolSeparatorDark)
			' Example: with X=10, Top=0 and Bottom=20, the dark line runs at x=10 from y=2 to 16,
			' and the light line at x=11 from y=3 to 17.
			drawParams.Graphics.DrawLine(darkPen, bounds.X, bounds.Top + 2, bounds.X, bounds.Bottom - 4)
			Dim lightPen As Pen = drawParams.GetPen(DrawCache.PenType.Solid, manager.MSColors.TaskPaneNavigationToolSeparatorLight)
			drawParams.Graphics.DrawLine(lightPen, bounds.X + 1, bounds.Top + 3, bounds.X + 1, bounds.Bottom - 3)

		End Sub
#End Region 'DrawBorders

#Region "DrawImageBackground"
		Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
		End Sub

#End Region 'DrawImageBackground

#End Region 'Method Overrides

	End Class

End Namespace
