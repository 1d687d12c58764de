' Implements a design-time button element that opens the designer's new-toolbar dialog when
' clicked. The click walks from the control element to the toolbars manager, then to its
' IDesignerHost service and the manager's designer. If any link in that chain is missing, nothing
' happens. Appearance is seeded by the owning dock area before the base resolution, and layout
' always marks the button as hovered.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports System.Windows.Forms
Imports System.Drawing
Imports Infragistics.Win.Printing
Imports Infragistics.Shared
Imports Infragistics.Win.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design



Namespace Infragistics.Win.UltraWinToolbars.Design
	Public Class NewToolbarButtonUIElement
		Inherits ImageAndTextButtonExUIElement

#Region "Constructor"

		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

#End Region 'Constructor

#Region "Method Overrides"

#Region "ButtonClick"

		Protected Overrides Function ButtonClick() As Boolean
			' Nothing is resolved when the element's control is not a toolbars manager.
			Dim toolbarsManager As UltraToolbarsManager = TryCast(Me.ControlElement.UltraControl, UltraToolbarsManager)

			If Not toolbarsManager Is Nothing Then
				Dim designerHost As IDesignerHost = _
				  TryCast(toolbarsManager.InternalGetService(GetType(IDesignerHost)), IDesignerHost)

				Dim designer As UltraToolbarsManagerDesigner = _
				  If(designerHost Is Nothing, Nothing, TryCast(designerHost.GetDesigner(toolbarsManager), UltraToolbarsManagerDesigner))

				If Not designer Is Nothing Then
					designer.ShowNewToolbarDialog()
				End If
			End If

			' Reports the click as handled whether or not the dialog opened.
			Return True
		End Function

#End Region 'ButtonClick

#Region "InitAppearance"

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim dockArea As UltraToolbarsDockArea = TryCast(Me.Control, UltraToolbarsDockArea)

			If Not dockArea Is Nothing Then
				' Runs before the base call, so the dock area fills the appearance first.
				dockArea.ResolveNewToolbarButtonAppearance(appearance, requestedProps)
			End If

			MyBase.InitAppearance(appearance, requestedProps)
		End Sub

#End Region 'InitAppearance

#Region "PositionChildElements"

		Protected Overrides Sub PositionChildElements()
			' MouseOver is added on every layout pass, so the button always draws in its hot
			' state.
			Me.ButtonState = Me.ButtonState Or UIElementButtonState.MouseOver

			MyBase.PositionChildElements()
		End Sub

#End Region 'PositionChildElements

#End Region 'Method Overrides

	End Class
End Namespace
