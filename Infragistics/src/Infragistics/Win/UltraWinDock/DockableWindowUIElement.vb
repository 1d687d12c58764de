' The root UI element of a DockableWindow. Each positioning pass rebuilds its children as a single
' cached PaneUIElement that fills the inner rectangle and is bound to the window's current pane.
Namespace Infragistics.Win.UltraWinDock

	Public Class DockableWindowUIElement
		Inherits ControlUIElementBase

#Region "Member Variables"

		Private _paneElement As PaneUIElement = Nothing

#End Region ' Member Variables

#Region "Constructor"

		Public Sub New(ByVal control As DockableWindow, ByVal dockManager As UltraDockManager)
			MyBase.New(control, dockManager)
		End Sub

#End Region ' Constructor

#Region "Properties"

		Public ReadOnly Property Pane As DockablePaneBase
			Get
				' The pane is read from the window each time rather than taken from
				' PrimaryContext.
				Return CType(Control, DockableWindow).ControlPane
			End Get
		End Property

		Private ReadOnly Property PaneElement As PaneUIElement
			Get
				If Me._paneElement Is Nothing Then
					' One PaneUIElement is created and reused on every pass.
					Me._paneElement = New PaneUIElement(Me)
				End If

				Return Me._paneElement
			End Get
		End Property

#End Region ' Properties

#Region "Methods"

#Region "Initialize"

		Friend Sub Initialize(ByVal context As DockablePaneBase)
			Me.PrimaryContext = context
		End Sub

#End Region ' Initialize

#Region "PositionChildElements"

		Protected Overrides Sub PositionChildElements()
			' Children are cleared first, so every early return below leaves the element empty.
			Me.ChildElements.Clear()

			If Pane Is Nothing Then
				Return
			End If

			Dim rect As Rectangle = Me.RectInsideBorders
			' While the element has no rectangle but the control already has a size, positioning
			' waits for a later pass.
			If Me.Rect = Rectangle.Empty AndAlso Me.Control.Size <> Size.Empty Then
				Return
			End If

			' With no usable area, the pane's controls are hidden and no child element is added.
			If rect.Width <= 0 OrElse rect.Height <= 0 Then
				Pane.HideControls()

				Return
			End If

			Me.PaneElement.Rect = rect
			Me.PaneElement.Initialize(Me.Pane)
			Me.ChildElements.Add(PaneElement)
		End Sub

#End Region ' PositionChildElements

#End Region ' Methods

	End Class

End Namespace
