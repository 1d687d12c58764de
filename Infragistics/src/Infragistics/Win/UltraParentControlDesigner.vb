Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports System.Drawing

Namespace Infragistics.Win
	''' <summary>
	''' This is a specialized ParentControlDesigner.
	''' </summary>
	''' <remarks>
	''' <p>This parent designer supports
	''' adding an 'About' verb to its collection of verbs, as well
	''' as handling the selection of the control when it is clicked on
	''' in the design mode.</p>
	''' </remarks>
	<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
	Public Class UltraParentControlDesigner
		Inherits System.Windows.Forms.Design.ParentControlDesigner

        ''' <summary>
        ''' Called when the designer is being loaded for a specific component.
        ''' </summary>
        ''' <param name="component">The component.</param>
        Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)

            ' Handlers are attached only to UltraControlBase controls. Any other component gets
            ' only the base designer behaviour.
            If TypeOf component Is UltraControlBase Then
                Dim ultraControl As UltraControlBase = CType(component, UltraControlBase)

                ' The delegates are kept in fields so that Dispose can remove the same instances
                ' that were added here.
                If Me.mouseUpEventHandler Is Nothing Then
                    Me.mouseUpEventHandler = AddressOf Me.Control_MouseUp
                End If

                AddHandler ultraControl.MouseUp, Me.mouseUpEventHandler

                If Me.mouseDownEventHandler Is Nothing Then
                    Me.mouseDownEventHandler = AddressOf Me.Control_MouseDown
                End If

                AddHandler ultraControl.MouseDown, Me.mouseDownEventHandler

                If Me.dblClickEventHandler Is Nothing Then
                    Me.dblClickEventHandler = AddressOf Me.Control_DoubleClick
                End If

                AddHandler ultraControl.DoubleClick, Me.dblClickEventHandler

            End If

            MyBase.Initialize(component)
        End Sub
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' This mirrors Initialize: each handler is removed only if it was created for an
            ' UltraControlBase control.
            If TypeOf Me.Control Is UltraControlBase Then
                Dim ultraControl As UltraControlBase = CType(Me.Control, UltraControlBase)

                If Not Me.mouseUpEventHandler Is Nothing Then
                    RemoveHandler ultraControl.MouseUp, Me.mouseUpEventHandler
                End If

                If Not Me.mouseDownEventHandler Is Nothing Then
                    RemoveHandler ultraControl.MouseDown, Me.mouseDownEventHandler
                End If

                If Not Me.dblClickEventHandler Is Nothing Then
                    RemoveHandler ultraControl.DoubleClick, Me.dblClickEventHandler
                End If
            End If
            MyBase.Dispose(disposing)

        End Sub

        Private mouseUpEventHandler As System.Windows.Forms.MouseEventHandler
        Private mouseDownEventHandler As System.Windows.Forms.MouseEventHandler
        Private dblClickEventHandler As EventHandler
		Private customVerbsAdded As Boolean = False
        Private inDrag As Boolean = False

        Private Sub Control_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            ' Right button up
            '
            If (e.Button And Windows.Forms.MouseButtons.Right) = Windows.Forms.MouseButtons.Right AndAlso Me.AllowContextMenu Then

                ' If the control is disposed, it can't really show/post its context menu.
                '
                If Me.Control.IsDisposed Then Return

                ' e.X and e.Y are client coordinates, but OnContextMenu takes screen coordinates.
                Dim screenPoint As Point = New Point(e.X, e.Y)
                screenPoint = Me.Control.PointToScreen(screenPoint)
                Me.OnContextMenu(screenPoint.X, screenPoint.Y)

            End If

        End Sub
        Private Sub Control_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            ' Ensure that the control is selected. Sometimes when you click on the scrollbar
            ' the parent component gets selected instead.
            ' 
            Me.EnsureControlIsSelected()

        End Sub
        Private Sub Control_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
			Me.OnControlDoubleClick(sender, e)
        End Sub

        ''' <summary>
        ''' Raised when the mouse is double-clicked over the control
        ''' </summary>
        ''' <param name="sender">The sender object</param>
        ''' <param name="e">The EventArgs</param>
        Protected Overridable Sub OnControlDoubleClick(ByVal sender As Object, ByVal e As EventArgs)

            ' If the hit element or any of its ancestors is a button or a scrollbar, the
            ' double-click belongs to that element and the designer's default action is skipped.
            Dim ultraControlElement As IUltraControlElement = TryCast(Me.Control, IUltraControlElement)
            If Nothing IsNot ultraControlElement Then

                Dim element As UIElement = ultraControlElement.MainUIElement
                If Nothing IsNot element Then
                    ' MousePosition is in screen coordinates, so it is converted to client space
                    ' before the element tree is hit-tested.
                    Dim p As Point = System.Windows.Forms.Control.MousePosition
                    p = Me.Control.PointToClient(p)
                    element = element.ElementFromPoint(p, UIElementInputType.MouseDoubleClick)
                    If Nothing IsNot element AndAlso element.Enabled Then

                        ' Walking up to the root means a double-click on any descendant of a
                        ' button or scrollbar is also suppressed.
                        While element IsNot Nothing

                            ' Don't fire the default action if a button or a scrollbar got 
                            ' double clicked.
                            '
                            If TypeOf element Is ButtonUIElementBase OrElse _
                                TypeOf element Is Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement Then

                                Return

                            End If

                            element = element.Parent
                        End While

                    End If

                End If
            End If

            ' This is reached when there is no element tree, nothing was hit, the hit element is
            ' disabled, or no button or scrollbar is in its ancestry.
            Me.DoDefaultAction()

        End Sub
        Private Sub EnsureControlIsSelected()

            ' Ensure that our control is selected
            Dim selSvc As ISelectionService = CType(Me.GetService(GetType(ISelectionService)), ISelectionService)
            ' Without a selection service there is nothing to select, so the click is ignored.
            If selSvc Is Nothing Then
                Return
            End If

            Dim components() As Object = New Object() {Me.Control}
            ' Replace clears any earlier selection, so this control becomes the only selected
            ' component.
            selSvc.SetSelectedComponents(components, SelectionTypes.Replace)
        End Sub
#Region "HitTest Unsucessful"

        ''' <summary>
        ''' Determines if the point provided is within the hit test region of a control.
        ''' </summary>
        ''' <param name="point">
        '''    <para>
        '''       The point to check for in the hit test region.
        '''    </para>
        ''' </param>
        ''' <returns>
        '''    <para>
        '''       <see langword="true "/>
        '''       if the point
        '''       is within the control's hit test region; otherwise, <see langword="false "/>
        '''       .
        '''    </para>
        ''' </returns>
        ''' <remarks>
        '''    <para>
        '''       The hit test region is the area where the control can be grabbed when
        '''       in design mode. By default, it is the bounding box of the control.
        '''    </para>
        ''' </remarks>
        Protected Overrides Function GetHitTest(ByVal point As Point) As Boolean
            ' Disposed controls and controls that are not UltraControlBase use the default
            ' bounding-box hit test.
            Dim c As UltraControlBase = TryCast(Me.Control, UltraControlBase)
            If c Is Nothing OrElse c.IsDisposed Then
                Return MyBase.GetHitTest(point)
            End If

            Dim pt As Point = Me.Control.PointToClient(point)
            ' A point the control treats as active at design time goes to the control, not the
            ' designer. inDrag records this so that the following drag moves are forwarded.
            If c.InternalIsPointDesignTimeActive(pt) Then
                Me.inDrag = True
                Return True
            End If

            Return MyBase.GetHitTest(point)
        End Function

        ''' <summary>
        ''' Called when a drag is being performed.
        ''' </summary>
        ''' <param name="x">X coordinate of the mouse position.</param>
        ''' <param name="y">Y coordinate of the mouse position.</param>
        Protected Overrides Sub OnMouseDragBegin(ByVal x As Integer, ByVal y As Integer)
            ' A drag started by the designer begins with inDrag cleared, so moves are forwarded
            ' only if a later hit test sets it again.
            Me.inDrag = False
            MyBase.OnMouseDragBegin(x, y)
        End Sub

        ''' <summary>
        ''' Called when a drag ends.
        ''' </summary>
        ''' <param name="cancel">Whether the drag was cancelled.</param>
        Protected Overrides Sub OnMouseDragEnd(ByVal cancel As Boolean)
            ' Reset here so the next drag does not inherit forwarding from this one.
            Me.inDrag = False
            MyBase.OnMouseDragEnd(cancel)
        End Sub

        Protected Overrides Sub OnMouseDragMove(ByVal x As Integer, ByVal y As Integer)
            If Me.inDrag Then
                Dim c As UltraControlBase = TryCast(Me.Control, UltraControlBase)
                If c IsNot Nothing AndAlso Not c.IsDisposed Then
                    Dim pt As Point = Me.Control.PointToClient(New Point(x, y))
                    ' x and y are screen coordinates. The control receives client coordinates, the
                    ' buttons currently pressed and a click count of 1.
                    Dim msg As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.Control.MouseButtons, 1, pt.X, pt.Y, 0)
                    c.ForwardMouseMove(msg)
                End If
            End If

            ' The base handler always runs, so forwarding adds to the designer's drag handling
            ' rather than replacing it.
            MyBase.OnMouseDragMove(x, y)
        End Sub

#End Region   'HitTest Unsucessful

		''' <summary>
		''' Overridable so a derived designer can point the About and property-page verbs at a
		''' control other than the one being designed.
		''' </summary>
		Public Overridable ReadOnly Property TargetControl() As System.Windows.Forms.Control
			Get
				Return Me.Control
			End Get
		End Property

		Public Overrides ReadOnly Property Verbs() As System.ComponentModel.Design.DesignerVerbCollection
			Get
				Dim verbCollection As DesignerVerbCollection = MyBase.Verbs

				' make sure we only add our "public custom verbs" once
				' also, make sure we don't get an AV 
				If Not Me.customVerbsAdded AndAlso (Not verbCollection Is Nothing) Then

					' The About verb is added only for IUltraLicensedComponent controls. The
					' property-page verb is always added.
					If TypeOf Me.TargetControl Is Infragistics.Shared.IUltraLicensedComponent Then

						verbCollection.Add(New System.ComponentModel.Design.DesignerVerb(SR.GetString("UltraControlDesignerVerbAbout"), AddressOf Me.ShowAboutBox))

					End If

					verbCollection.Add(New DesignerVerb(SR.GetString("UltraControlDesignerVerbCustomPropertyPage"), AddressOf Me.ShowCustomPropertiesDialog))


					' The flag stops repeated reads of Verbs from adding the two verbs again.
					Me.customVerbsAdded = True
				End If

				Return verbCollection
			End Get
		End Property

		''' <summary>
		''' Indicates whether the context menu should be displayed in the designer.
		''' </summary>
		Public Overridable ReadOnly Property AllowContextMenu() As Boolean
			Get
				Return True
			End Get
		End Property


		Private Sub ShowAboutBox(ByVal sender As Object, ByVal e As EventArgs)
			'show the about dialog
			Dim component As Infragistics.Shared.IUltraLicensedComponent = TryCast(Me.TargetControl, Infragistics.Shared.IUltraLicensedComponent)
			' This is checked again because TargetControl can be overridden to return a control
			' that is not licensed.
			If component Is Nothing Then
				Return
			End If

			Dim dlg As New Infragistics.Shared.AboutDialog(component)
			dlg.ShowDialog()
			dlg.Dispose()
		End Sub
		Private Sub ShowCustomPropertiesDialog(ByVal sender As Object, ByVal e As EventArgs)
			If Me.Control Is Nothing Then
				Return
			End If

			Dim dlg As New Infragistics.Shared.UltraPropertyPageDialog(Me.TargetControl)

			Dim uiService As System.Windows.Forms.Design.IUIService = TryCast(Me.GetService(GetType(System.Windows.Forms.Design.IUIService)), System.Windows.Forms.Design.IUIService)

			' IUIService shows the dialog parented to the design environment. Without that
			' service, the dialog is shown on its own.
			If Not uiService Is Nothing Then
				uiService.ShowDialog(dlg)
			Else
				dlg.ShowDialog()
			End If
			dlg.Dispose()
		End Sub
	End Class

End Namespace
