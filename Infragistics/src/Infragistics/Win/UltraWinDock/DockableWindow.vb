' A non-selectable control that hosts one DockableControlPane and draws it through a
' DockableWindowUIElement created lazily. Assigning ControlPane moves the SubObjectPropChanged
' subscription to the new pane, records the pane's id string, and points the element at it.
' Property changes on the pane then dirty the element's children. DisplayRectangle is the base
' rectangle shrunk by the pane's contents margins.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Win.UltraWinDock.Design
#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock

	<ToolboxItem(False)>
	<Designer(GetType(DockableWindowDesigner), GetType(IDesigner))>
	Public Class DockableWindow
		Inherits DockControlBase

#Region "Member Variables"

		Private controlElement As DockableWindowUIElement = Nothing
		Private _pane As DockableControlPane = Nothing
		Private _paneId As String = Nothing

#End Region ' Member Variables

#Region "Constructor"

		Public Sub New()
			' Clearing Selectable means the window itself does not take focus when selected.
			' UpdateStyles applies the change to the handle.
			Me.SetStyle(ControlStyles.Selectable, False)
			Me.UpdateStyles()
		End Sub

#End Region ' Constructor

#Region "Properties"

#Region "PaneId"

		Friend Property PaneId As String
			Get
				Return Me._paneId
			End Get
			Set(value As String)
				Me._paneId = value
			End Set
		End Property

#End Region ' PaneId

#Region "Pane"

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, EditorBrowsable(EditorBrowsableState.Advanced) _
		, LocalizedDescription("LD_DockableWindow_P_Pane")>
		Public ReadOnly Property Pane As DockableControlPane
			Get
				Return Me.ControlPane
			End Get
		End Property

		Friend Property ControlPane As DockableControlPane
			Get
				Return Me._pane
			End Get
			Set(value As DockableControlPane)
				' Reassigning the same pane returns early, so the handler is not added twice.
				If Me._pane Is value Then
					Return
				End If

				If Not (Me._pane Is Nothing) Then
					RemoveHandler Me._pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me._pane = value
				If value Is Nothing Then
					Me._paneId = Nothing
				Else
					' PaneId always mirrors the current pane's id string and is Nothing when the
					' pane is cleared.
					Me._paneId = Me._pane.InternalIdString
				End If

				If Me.ControlPane IsNot Nothing Then
					AddHandler Me._pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				' If the element has not been built yet, it picks up the pane when
				' ControlUIElement first creates it.
				If Not Me.controlElement Is Nothing Then
					Me.controlElement.Initialize(Me._pane)
				End If
			End Set
		End Property

#End Region ' Pane

#Region "ControlUIElement"

		Protected Overrides ReadOnly Property ControlUIElement As ControlUIElementBase
			Get
				' The element is created only once an Owner exists. Until then this returns
				' Nothing, and OnSubObjectPropChanged skips the redraw.
				If Me.controlElement Is Nothing AndAlso (Not Me.Owner Is Nothing) Then
					Me.controlElement = New DockableWindowUIElement(Me, TryCast(Me.Owner, UltraDockManager))
					Me.controlElement.Initialize(Me.ControlPane)
				End If

				Return Me.controlElement
			End Get
		End Property

#End Region ' ControlUIElement

#Region "DisplayRectangle"

		Public Overrides ReadOnly Property DisplayRectangle As Rectangle
			Get
				Dim rect As Rectangle = MyBase.DisplayRectangle
				If Not (Me.Pane Is Nothing) Then
					' For example, a base rectangle of (0,0,200,100) with margins of Left 4, Right
					' 4, Top 20 and Bottom 2 becomes (4,20,192,78).
					Dim margin As Margins = Me.Pane.ContentsMargins
					rect.X += margin.Left
					rect.Width -= (margin.Left + margin.Right)
					rect.Y += margin.Top
					rect.Height -= (margin.Top + margin.Bottom)
				End If

				Return rect
			End Get
		End Property

#End Region ' DisplayRectangle

#End Region ' Properties

#Region "Methods"

#Region "OnSubObjectPropChanged"

		Protected Overrides Sub OnSubObjectPropChanged(propChange As Infragistics.Shared.PropChangeInfo)
			If Not Me.ControlUIElement Is Nothing Then
				Me.ControlUIElement.DirtyChildElements(True)
			End If
		End Sub

#End Region ' OnSubObjectPropChanged

#Region "OnLayout"

		''' <summary>
		''' The base OnLayout is not called, so no Layout event is raised from here.
		''' </summary>
		Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
		End Sub

#End Region ' OnLayout

#End Region ' Methods

	End Class

End Namespace
