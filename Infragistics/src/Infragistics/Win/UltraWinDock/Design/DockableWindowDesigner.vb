' Design-time behaviour for a DockableWindow. It decides which points in the window take mouse
' input at design time and limits which designers the window may be parented to. When the hosted
' control is taken out of the window in the designer, it also removes the matching pane from the
' dock manager. Initialize subscribes to the window's ControlRemoved event and Dispose
' unsubscribes. The handler reads the pane through the Pane property and reads the designer host
' through GetService.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock.Design

	Public Class DockableWindowDesigner
		Inherits DockableControlDesignerBase

#Region "Base Class Overrides"

#Region "IsPointActive"

		''' <summary>
		''' Returns True for splitter elements and for any element inside a sliding group or a pane
		''' caption, so those parts can be dragged or clicked at design time. Every other point
		''' returns False.
		''' </summary>
		Protected Overrides Function IsPointActive(ByVal element As UIElement, ByVal pt As Point) As Boolean
			If TypeOf element Is PaneSplitterUIElement OrElse Not element.GetAncestor(GetType(PaneSlidingGroupUIElement)) Is Nothing OrElse Not element.GetAncestor(GetType(PaneCaptionUIElement)) Is Nothing Then
				Return True
			End If

			Return False
		End Function

#End Region ' IsPointActive

#Region "CanBeParentedTo"

		Public Overrides Function CanBeParentedTo(ByVal parentDesigner As IDesigner) As Boolean
			' When a parent designer is given, only a WindowDockingArea or an AutoHideControl is
			' accepted. A component that is not a Control casts to Nothing and fails both TypeOf
			' tests. The base rule is consulted only when parentDesigner is Nothing.
			If Not parentDesigner Is Nothing Then
				Dim parentControl As Control = TryCast(parentDesigner.Component, Control)
				Return TypeOf parentControl Is WindowDockingArea OrElse TypeOf parentControl Is AutoHideControl
			End If

			Return MyBase.CanBeParentedTo(parentDesigner)
		End Function

#End Region ' CanBeParentedTo

#Region "Initialize"

		Public Overrides Sub Initialize(ByVal component As IComponent)
			MyBase.Initialize(component)

			' This subscription has to be undone in Dispose with the same handler address.
			AddHandler Me.Control.ControlRemoved, AddressOf Me.OnControlRemoved
		End Sub

#End Region ' Initialize

#Region "Dispose"

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				RemoveHandler Me.Control.ControlRemoved, AddressOf Me.OnControlRemoved
			End If

			MyBase.Dispose(disposing)
		End Sub

#End Region ' Dispose

#End Region ' Base Class Overrides

#Region "Methods"

#Region "OnControlRemoved"

		Private Sub OnControlRemoved(ByVal sender As Object, ByVal e As ControlEventArgs)
			Dim controlPane As DockableControlPane = Me.Pane

			' The handler acts only when a user removes this pane's own control in design mode. It
			' does nothing while the pane is being repositioned, while the manager is disposing,
			' unhooking or running InitializeComponent, or while the removed control is itself
			' disposing.
			If Not controlPane Is Nothing AndAlso Not controlPane.IsBeingRepositioned _
				AndAlso Not controlPane.Manager Is Nothing AndAlso controlPane.Manager.IsDesignMode _
				AndAlso Not controlPane.Manager.IsDisposing AndAlso Not controlPane.Manager.IsUnhooking _
				AndAlso Not controlPane.Manager.InitializingComponent _
				AndAlso controlPane.Container Is Me.Control _
				AndAlso controlPane.Control Is e.Control _
				AndAlso Not e.Control.Disposing Then

				Dim host As IDesignerHost = Me.DesignerHost
				Dim managerDesigner As UltraDockManagerDesigner = Nothing
				Dim manager As UltraDockManager = Me.DockManager

				If Not host Is Nothing Then
					managerDesigner = TryCast(host.GetDesigner(manager), UltraDockManagerDesigner)

					' If the host has an open transaction with an empty description, the handler
					' returns without touching the pane.
					If host.InTransaction AndAlso String.Equals(host.TransactionDescription, String.Empty) Then
						Return
					End If
				End If

				If Not managerDesigner Is Nothing Then
					' The order matters here: the manager designer is told first, then the pane is
					' dropped from ControlPanes, then dock areas left without panes are pruned,
					' and finally the designer verbs are refreshed.
					managerDesigner.RemovingDockableControlPane(controlPane)
				End If

				manager.ControlPanes.Remove(controlPane)
				manager.RemoveUnreferencedDockAreas()

				If Not managerDesigner Is Nothing Then
					managerDesigner.UpdateGlobalVerbState()
				End If
			End If
		End Sub

#End Region ' OnControlRemoved

#End Region ' Methods

#Region "Properties"

#Region "DesignerHost"

		Private ReadOnly Property DesignerHost As IDesignerHost
			Get
				Return TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
			End Get
		End Property

#End Region ' DesignerHost

#Region "Pane"

		Private ReadOnly Property Pane As DockableControlPane
			Get
				' Returns Nothing when the designed control is not a DockableWindow, which makes
				' OnControlRemoved do nothing.
				Dim window As DockableWindow = TryCast(Me.Control, DockableWindow)

				If Not window Is Nothing Then
					Return window.Pane
				End If

				Return Nothing
			End Get
		End Property

#End Region ' Pane

#End Region ' Properties

	End Class

End Namespace
