Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design

Imports System.Windows.Forms


Imports System.Windows.Forms.Design
Imports Infragistics.Win.Design

Imports Infragistics.Shared

Namespace Infragistics.Win
	''' <summary>
	''' Provides design time support for the components and controls in the UltraWin library.
	''' </summary>
	''' <remarks>
	''' <p>Control designers are a subset of component designers. For more information about designers,
	''' see the <see cref="IDesigner"></see> interface.</p>
	''' </remarks>
	Public Class UltraControlDesigner
		Inherits System.Windows.Forms.Design.ControlDesigner


		''' <summary>
		''' Returns a collection of design-time verbs supported by the designer.
		''' </summary>
		''' <remarks>
		''' <p class="body">The designer verb menu appears when you right-click a control in the designer.
		''' The menu items located at the bottom of the context menu are verbs that are specific to the control.</p>
		''' </remarks>
		Public Overrides ReadOnly Property Verbs() As DesignerVerbCollection
			Get
				Dim designerVerbs As DesignerVerbCollection = MyBase.Verbs

				' Only add the verbs once so they don't get added when Verbs property is called every time.
				' The Verbs property gets called every time mouse gets moved over the control or
				' clicked.
				'
				If Not Me.customVerbsAdded AndAlso designerVerbs IsNot Nothing Then
					' About is offered only for licensed controls. The custom property page verb
					' is added for every control.
					If TypeOf Me.Control Is IUltraLicensedComponent Then
						' Add the About verb.
						'
						designerVerbs.Add(New DesignerVerb(SR.GetString("UltraControlDesignerVerbAbout"), New EventHandler(AddressOf Me.ShowAboutBox)))
					End If

					Dim s As String = SR.GetString("UltraControlDesignerVerbCustomPropertyPage")
					designerVerbs.Add(New DesignerVerb(s, New EventHandler(AddressOf Me.ShowCustomPropertiesDialog)))

					' Set only when the collection was available, so a later call can still add
					' the verbs.
					Me.customVerbsAdded = True
				End If

				Return designerVerbs
			End Get
		End Property


		''' <summary>
		''' Returns true by default. Return false if you don't want to show the context menu when the right mouse button is clicked on the control at design time.
		''' </summary>
		Public Overridable ReadOnly Property AllowContextMenu() As Boolean
			Get
				Return True
			End Get
		End Property


		Private Sub ShowAboutBox(ByVal sender As Object, ByVal e As EventArgs)
			Dim licensedComponent As IUltraLicensedComponent = TryCast(Me.Control, IUltraLicensedComponent)
			If Not licensedComponent Is Nothing Then
				Dim ultraAboutDialog As AboutDialog = New AboutDialog(licensedComponent)
				ultraAboutDialog.ShowDialog()
				ultraAboutDialog.Dispose()
			End If
		End Sub

		Private Sub ShowCustomPropertiesDialog(ByVal sender As Object, ByVal e As EventArgs)
			If Me.Control Is Nothing Then Return

			'Instantiate and show the test property custom dialog that was defined with the UltraControl.
			Dim customDlg As UltraPropertyPageDialog = New UltraPropertyPageDialog(Me.Control)
			Dim ultraControl As UltraControlBase = TryCast(Me.Control, UltraControlBase)
			' The previous value is restored in Finally rather than forced to False, so
			' suppression set by an outer caller survives.
			Dim notificationsDisabled As Boolean = False

			If Not ultraControl Is Nothing Then
				' When the custom dialog sets a property on the control, it can trigger a SetDirty
				' on the control which in turn results in NotifyPropChange being called on the designer
				' which causes the control to be serialized. Serializing the control can result in 
				' exceptions in some scenarios. To avoid that, suppress the change notifications when
				' the control is set via the custom property dialog.
				'
				notificationsDisabled = ultraControl.DesignerChangeNotificationsDisabled
				ultraControl.DesignerChangeNotificationsDisabled = True
			End If

			Try

				' Try to show the modal dialog under the host. If not available, show it on the display.
				Dim uiService As System.Windows.Forms.Design.IUIService = TryCast(Me.GetService(GetType(System.Windows.Forms.Design.IUIService)), System.Windows.Forms.Design.IUIService)
				If Not uiService Is Nothing Then
					' Through IUIService the dialog is parented to the host window.
					uiService.ShowDialog(customDlg)
				Else
					customDlg.ShowDialog()
				End If
			Finally
				If Not ultraControl Is Nothing Then
					ultraControl.DesignerChangeNotificationsDisabled = notificationsDisabled
				End If
			End Try

			If customDlg IsNot Nothing Then
				customDlg.Dispose()
			End If

			customDlg = Nothing
		End Sub

		''' <summary>
		''' Determines if the point specified is within the control's client area.
		''' </summary>
		''' <param name="point">Point in screen coordinates</param>
		''' <returns>True if the control is hit.</returns>
		Protected Overrides Function GetHitTest(ByVal point As System.Drawing.Point) As Boolean
			' Returning True sends the mouse to the control instead of the designer, for points
			' the control marks as active at design time.
			Dim ultraControl As UltraControlBase = TryCast(Me.Control, UltraControlBase)
			If ultraControl Is Nothing OrElse ultraControl.IsDisposed Then
				Return MyBase.GetHitTest(point)
			End If

			Dim clientPoint As Point = Me.Control.PointToClient(point)

			If ultraControl.InternalIsPointDesignTimeActive(clientPoint) Then
				' OnMouseDragMove forwards moves only while this is set. Drag begin and drag end
				' clear it.
				Me.inDrag = True
				Return True
			End If

			Return MyBase.GetHitTest(point)
		End Function


		Protected Overrides Sub OnMouseDragBegin(ByVal x As Integer, ByVal y As Integer)
			Me.inDrag = False
			MyBase.OnMouseDragBegin(x, y)
		End Sub


		Protected Overrides Sub OnMouseDragEnd(ByVal cancel As Boolean)
			Me.inDrag = False
			MyBase.OnMouseDragEnd(cancel)
		End Sub


		Protected Overrides Sub OnMouseDragMove(ByVal x As Integer, ByVal y As Integer)
			If Me.inDrag Then
				Dim ultraControl As UltraControlBase = TryCast(Me.Control, UltraControlBase)
				If Not ultraControl Is Nothing AndAlso Not ultraControl.IsDisposed Then
					Dim pt As Point = Me.Control.PointToClient(New Point(x, y))
					' Reports the current buttons with a click count of 1 and a wheel delta of 0.
					Dim mea As MouseEventArgs = New MouseEventArgs(System.Windows.Forms.Control.MouseButtons, 1, pt.X, pt.Y, 0)
					ultraControl.ForwardMouseMove(mea)
				End If
			End If

			MyBase.OnMouseDragMove(x, y)
		End Sub


		' Added ability to disable the right clicking of the controls at design time.
		'
		Private Sub Control_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
			' Cause the context menu to pop up when the user right clicks on the control if
			' allowed by that choice to be made.
			'
			If (e.Button And MouseButtons.Right) = MouseButtons.Right AndAlso Me.AllowContextMenu Then
				' Only fire OnContextMenu if the AllowContextMenu evaluates to true.
				'
				If Not Me.Control.IsDisposed Then
					Dim clientPoint As New Point(e.X, e.Y)
					' e holds client coordinates, but OnContextMenu takes screen coordinates.
					Dim screenPoint As Point = Me.Control.PointToScreen(clientPoint)
					Me.OnContextMenu(screenPoint.X, screenPoint.Y)
				End If
			End If
		End Sub

		Private Sub Control_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
			' Force the control to be selected when the user clicks the mouse down on the control.
			'
			Me.EnsureControlIsSelected()
		End Sub


		Private Sub Control_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
			Me.OnControlDoubleClick(sender, e)
		End Sub

		''' <summary>
		''' The default action is skipped when the clicked element or any of its ancestors is a
		''' button or scroll bar element. With no element under the mouse, or a disabled one, the
		''' default action runs.
		''' </summary>
		Protected Overridable Sub OnControlDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
			Dim elementControl As Infragistics.Win.IUltraControlElement = TryCast(Me.Control, Infragistics.Win.IUltraControlElement)
			If elementControl IsNot Nothing Then
				Dim mainElement As Infragistics.Win.UIElement = elementControl.MainUIElement
				If mainElement IsNot Nothing Then
					Dim point As Point = System.Windows.Forms.Control.MousePosition
					point = Me.Control.PointToClient(point)

					Dim element As Infragistics.Win.UIElement = mainElement.ElementFromPoint(point, _
						Infragistics.Win.UIElementInputType.MouseDoubleClick)

					If element IsNot Nothing AndAlso element.Enabled Then
						While element IsNot Nothing
							' We don't want to do anything with the double click
							' if a button is being clicked, regardless of what events it may or may
							' not support.

							If TypeOf element Is Infragistics.Win.ButtonUIElementBase OrElse TypeOf element Is Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement Then
								return
							End If

							' Walks up to the root element, whose Parent is Nothing.
							element = element.Parent
						End While
					End If
				End If
			End If

			Me.DoDefaultAction()
		End Sub

		Private mouseUpEventHandler As MouseEventHandler = Nothing
		Private mouseDownEventHandler As MouseEventHandler = Nothing
		Private dblClickEventHandler As EventHandler = Nothing
		Private customVerbsAdded As Boolean = False
		Private inDrag As Boolean = False

		''' <summary>
		''' Performs designer initialization.
		''' </summary>
		''' <param name="component">The control to be initialized.</param>
		Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)
			' Only UltraControlBase controls are hooked. Others get base behaviour only.
			If TypeOf component Is UltraControlBase Then
				Dim control As UltraControlBase = CType(component, UltraControlBase)

				' Added ability to disable the right clicking of the controls at design time.
				'
				If Me.mouseUpEventHandler Is Nothing Then
					Me.mouseUpEventHandler = New MouseEventHandler(AddressOf Me.Control_MouseUp)
				End If
				AddHandler control.MouseUp, Me.mouseUpEventHandler

				' Also handle the mouse down messages so that the control gets selected.
				'
				If Me.mouseDownEventHandler Is Nothing Then
					Me.mouseDownEventHandler = New MouseEventHandler(AddressOf Me.Control_MouseDown)
				End If
				AddHandler control.MouseDown, Me.mouseDownEventHandler

				If Me.dblClickEventHandler Is Nothing Then
					Me.dblClickEventHandler = New EventHandler(AddressOf Me.Control_DoubleClick)
				End If
				AddHandler control.DoubleClick, Me.dblClickEventHandler
			End If

			MyBase.Initialize(component)
		End Sub


		''' <summary>
		''' The Dispose method removes the events that were added in Initialize. 
		''' </summary>
		''' <param name="disposing">The disposing parameter is set to true if the control is being disposed but has not yet been garbage collected. </param>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)

			' Unhooks only while Control is still an UltraControlBase, which matches the check in
			' Initialize.
			If Not (Me.Control) Is Nothing AndAlso TypeOf Me.Control Is UltraControlBase Then
				Dim control As UltraControlBase = CType(Me.Control, UltraControlBase)

				If Not Me.mouseUpEventHandler Is Nothing Then
					RemoveHandler control.MouseUp, Me.mouseUpEventHandler
				End If
				If Not Me.mouseDownEventHandler Is Nothing Then
					RemoveHandler control.MouseDown, Me.mouseDownEventHandler
				End If

				If Not Me.dblClickEventHandler Is Nothing Then
					RemoveHandler control.DoubleClick, Me.dblClickEventHandler
				End If
			End If

			MyBase.Dispose(disposing)
		End Sub

		Private Sub EnsureControlIsSelected()
			' This forces the control to be selected.
			'
			Dim ss As ISelectionService = CType(Me.GetService(GetType(ISelectionService)), ISelectionService)
			If ss Is Nothing Then Exit Sub

			Dim components As Object() = New Object() {Me.Control}

			' Replace leaves this control as the only selected component.
			ss.SetSelectedComponents(components, SelectionTypes.Replace)
		End Sub

		''' <summary>
		''' When this property is set to true the control is prevented from raising the NotifyChangeComponent. When this property is set to false the control can raise the NotifyChangeComponent.
		''' </summary>
		Public Property DesignerChangeNotificationsDisabled() As Boolean
			Get
				Dim ultraControl As UltraControlBase = TryCast(Me.Control, UltraControlBase)
				' Reports True when the control is not an UltraControlBase. The setter then does
				' nothing.
				Return Nothing Is ultraControl OrElse ultraControl.DesignerChangeNotificationsDisabled
			End Get
			Set(ByVal value As Boolean)
				Dim ultraControl As UltraControlBase = TryCast(Me.Control, UltraControlBase)
				If Not (ultraControl Is Nothing) Then
					ultraControl.DesignerChangeNotificationsDisabled = value
				End If
			End Set
		End Property
	End Class
End Namespace
