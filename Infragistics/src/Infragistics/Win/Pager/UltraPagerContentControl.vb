Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Collections
Imports System.ComponentModel.Design.Serialization
Imports System.Runtime.InteropServices
Imports System.Drawing.Design
Imports Infragistics.Win.Pager

Namespace Infragistics.Win.Pager

    ''' <summary>
    ''' A control that hosts a single child control and scrolls it.
    ''' </summary>
    <ToolboxItem(False)> _
    <Designer(GetType(UltraPagerContentControl.UltraPagerContentControlDesigner), GetType(IDesigner))> _
    Public Class UltraPagerContentControl
        Inherits Control
        Implements ISupportInitialize

        ''' <summary>
        ''' These defaults match the field initializers below.
        ''' </summary>
        Private Const OrientationDefault As Orientation = Orientation.Vertical
        Private Const PositionDefault As Integer = 0

        Private _controlToScroll As Control

        Private _orientation As Orientation = Orientation.Vertical
        Private _position As Integer = 0
        Private _maxScrollPosition As Integer = 0


        Public Sub New()
            ' UserPaint with AllPaintingInWmPaint and DoubleBuffer routes all drawing through
            ' OnPaint into one buffer. SupportsTransparentBackColor allows a transparent
            ' BackColor, which PaintTransparentBackground relies on.
            Dim ctlStyle As ControlStyles = ControlStyles.ContainerControl Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer

            MyBase.SetStyle(ctlStyle, True)

            ' The container itself never takes focus; only the hosted child can.
            MyBase.SetStyle(ControlStyles.Selectable, False)
        End Sub

#Region "Private Methods"

        ''' <summary>
        ''' Paints the parent's background and then the parent's foreground into this control's
        ''' Graphics, so transparent areas show what lies behind. The clip rectangle is moved into
        ''' parent coordinates: with the control at (10, 20), a clip of (0, 0, 50, 50) becomes (10,
        ''' 20, 50, 50).
        ''' </summary>
        Private Sub PaintTransparentBackground(ByVal g As Drawing.Graphics, ByVal clipRectangle As Drawing.Rectangle)

            ' The original transform is restored after each parent paint and disposed at the end.
            Dim saveTransform As System.Drawing.Drawing2D.Matrix = g.Transform
            Dim newClipRectangle As Rectangle = clipRectangle
            newClipRectangle.X += MyBase.Left
            newClipRectangle.Y += MyBase.Top

            Dim pe As New PaintEventArgs(g, newClipRectangle)

            'Adjust the location of the control 
            g.TranslateTransform(-MyBase.Left, -MyBase.Top, System.Drawing.Drawing2D.MatrixOrder.Append)

            'Draw the parent control's background first
            MyBase.InvokePaintBackground(MyBase.Parent, pe)

            ' Restore before translating again; otherwise the second Append would stack on the
            ' first and shift the parent by twice the offset.
            g.Transform = saveTransform

            'Adjust the location of the control 
            g.TranslateTransform(-MyBase.Left, -MyBase.Top, System.Drawing.Drawing2D.MatrixOrder.Append)

            'Draw the background image of the control
            MyBase.InvokePaint(MyBase.Parent, pe)

            g.Transform = saveTransform

            saveTransform.Dispose()
        End Sub

#End Region

#Region "Public Properties"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Friend Property Position() As Integer
            Get
                Return Me._position
            End Get
            Set(ByVal value As Integer)
                ' An unchanged value causes no layout and no event.
                If value = Me._position Then
                    Return
                End If

                Me._position = value

                ' Layout runs before the event is raised. OnLayout can write a clamped value back
                ' through this setter, so the stored position may differ from value by the time
                ' PositionChanged fires.
                MyBase.PerformLayout()

                Me.OnPositionChanged(EventArgs.Empty)
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Friend Property Orientation() As Orientation
            Get
                Return Me._orientation
            End Get
            Set(ByVal value As Orientation)
                If value = Me._orientation Then
                    Return
                End If

                Me._orientation = value

                MyBase.PerformLayout()

                Me.OnOrientationChanged(EventArgs.Empty)
            End Set
        End Property

        ''' <summary>
        ''' Reports 0 whenever there is no child, even though the stored maximum is not reset when
        ''' the child is removed.
        ''' </summary>
        Public ReadOnly Property MaxScrollPosition() As Integer
            Get
                If Not MyBase.HasChildren Then
                    Return 0
                End If

                Return Me._maxScrollPosition
            End Get
        End Property

        Friend ReadOnly Property ControlToScroll() As Control
            Get
                Return Me._controlToScroll
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Computes the scroll range for any control without changing the stored maximum. Example:
        ''' child height 500 in a client height of 200 gives 300, and a child shorter than the
        ''' client gives 0.
        ''' </summary>
        Friend Function GetMaxScrollPosition(ByVal control As Control) As Integer
            If control Is Nothing Then
                Return 0
            End If

            Dim vert As Boolean = Me.Orientation = Orientation.Vertical
            Dim childExtent As Integer = If(vert, control.Height, control.Width)

            If vert Then
                Return Math.Max(0, childExtent - MyBase.ClientSize.Height)
            End If

            Return Math.Max(0, childExtent - MyBase.ClientSize.Width)

        End Function

        Private Sub SetControlToScroll(ByVal ctrl As Control)
            If Me._controlToScroll Is ctrl Then
                Return
            End If

            Me._controlToScroll = ctrl

            Me.OnControlToScrollChanged(EventArgs.Empty)

        End Sub

        Private Sub SetMaxScrollPosition(ByVal maxScrollPosition As Integer)
            ' A child smaller than the client would give a negative range; it is clamped to 0.
            maxScrollPosition = Math.Max(0, maxScrollPosition)

            ' MaxScrollPositionChanged is raised only on a real change.
            If maxScrollPosition = Me._maxScrollPosition Then
                Return
            End If

            Me._maxScrollPosition = maxScrollPosition

            Me.OnMaxScrollPositionChanged(EventArgs.Empty)

        End Sub

#Region "Public Events"

        ''' <summary>
        ''' Occurs when value of Position property changed
        ''' </summary>
        ''' <remarks>
        ''' For internal use only
        ''' </remarks>
        Friend Event PositionChanged As EventHandler
        Friend Event OrientationChanged As EventHandler
        Friend Event ControlToScrollChanged As EventHandler
        Friend Event MaxScrollPositionChanged As EventHandler

#End Region

        Friend Sub OnPositionChanged(ByVal e As EventArgs)
            RaiseEvent PositionChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub OnOrientationChanged(ByVal e As EventArgs)
            RaiseEvent OrientationChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub OnControlToScrollChanged(ByVal e As EventArgs)
            RaiseEvent ControlToScrollChanged(Me, EventArgs.Empty)
        End Sub


        Friend Sub OnMaxScrollPositionChanged(ByVal e As EventArgs)
            RaiseEvent MaxScrollPositionChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Function CreateControlsInstance() As System.Windows.Forms.Control.ControlCollection
            ' This collection allows only one child, so ControlToScroll and Controls(0) refer to
            ' the same control.
            Return New UltraPagerContentControlCollection(Me)
        End Function


        ''' <summary>
        ''' Handles processing when a new control is added to the UltraPagerContentControl.
        ''' </summary>
        ''' <param name="e">A <see cref="ControlEventArgs"/> that contains the event data.</param>
        ''' <remarks>
        ''' This is what determines the Control instance we will attempt to scroll.
        ''' </remarks>
        Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)
            ' The added control becomes the scroll target. The single-child collection ensures no
            ' earlier child is displaced.
            Me.SetControlToScroll(e.Control)

            MyBase.OnControlAdded(e)
        End Sub

        Protected Overrides Sub OnControlRemoved(ByVal e As System.Windows.Forms.ControlEventArgs)

            ' With the child gone, the scroll target is cleared and the position returns to the
            ' start, so the next child begins at top or left.
            Me.SetControlToScroll(Nothing)

            Me.Position = 0

            MyBase.OnControlRemoved(e)
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As System.Windows.Forms.LayoutEventArgs)
            ' Layout is skipped until the handle exists. EndInit and the Position and Orientation
            ' setters call PerformLayout, so layout runs again once conditions are met.
            If Me.HasChildren AndAlso Me.IsHandleCreated Then
                Dim child As Control = Me.ControlToScroll

                If child Is Nothing AndAlso Not MyBase.HasChildren Then
                    Return
                End If

                ' The single child is always taken from Controls, whether or not ControlToScroll
                ' has been set yet.
                child = MyBase.Controls(0)

                Dim vert As Boolean = Me.Orientation = Orientation.Vertical

                Dim clientSize As Size = MyBase.ClientSize
                Dim childSize As Size = child.Size
                Dim childExtent As Integer = If(vert, childSize.Height, childSize.Width)

                Dim childBounds As Rectangle = New Rectangle(Point.Empty, childSize)

                If vert Then
                    Me.SetMaxScrollPosition(childExtent - clientSize.Height)
                    ' The offset is clamped to 0 through (child extent - client extent). Example:
                    ' child 500, client 200, position 400 gives an offset of 300, so Y = -300.
                    childBounds.Y = -Math.Max(0, Math.Min(Me._position, childExtent - clientSize.Height))
                Else
                    Me.SetMaxScrollPosition(childExtent - clientSize.Width)
                    childBounds.X = -Math.Max(0, Math.Min(Me._position, childExtent - clientSize.Width))
                End If

                ' Aligns the child across the non-scrolling axis of the display rectangle:
                ' centered horizontally when scrolling vertically, middle when scrolling
                ' horizontally.
                If vert Then
                    DrawUtility.AdjustHAlign(HAlign.Center, childBounds, MyBase.DisplayRectangle)
                Else
                    DrawUtility.AdjustVAlign(VAlign.Middle, childBounds, MyBase.DisplayRectangle)
                End If

                ' Writes the clamped offset back, so an out-of-range position (400 above) becomes
                ' 300. This goes through the setter, which can raise PositionChanged and request
                ' layout again.
                If vert Then
                    Me.Position = Math.Max(0, -childBounds.Y)
                Else
                    Me.Position = Math.Max(0, -childBounds.X)
                End If

                child.Location = childBounds.Location

                ' Covers a child that is present without having been recorded as the scroll
                ' target.
                If Me.ControlToScroll Is Nothing Then
                    Me.SetControlToScroll(child)
                End If
            End If

            ' Base layout runs whether or not the child was positioned.
            MyBase.OnLayout(e)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            ' The parent's image is drawn first, so anything painted by base OnPaint or Paint
            ' handlers lands on top of it.
            Me.PaintTransparentBackground(e.Graphics, e.ClipRectangle)

            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

#Region "UltraPagerContentControlCollection"

        ''' <summary>
        ''' Control collection for the UltraPagerContentControl.
        ''' </summary>
        <ComVisible(False)>
        Private Class UltraPagerContentControlCollection
            Inherits Control.ControlCollection

            Public Sub New(ByVal owner As UltraPagerContentControl)
                MyBase.New(owner)
            End Sub

            ''' <summary>
            ''' Inserts the control to the UltraPagerContentControl class control collection.
            ''' </summary>
            ''' <param name="value">The control to be added.</param>
            ''' <remarks>
            ''' The method will throw a <see cref="ArgumentException"/> in case a control is already present 
            ''' </remarks>
            Public Overrides Sub Add(ByVal value As System.Windows.Forms.Control)

                ' A second child is rejected with ArgumentException. The designer's CanParent and
                ' OnDragOver apply the same rule, so design-time drops are refused rather than
                ' throwing.
                If (MyBase.Count > 0) Then
                    Throw New ArgumentException("Only 1 control can be contained.")
                End If

                MyBase.Add(value)
            End Sub

            ''' <summary>
            ''' Removes the specified control from the UltraPagerContentControl.
            ''' </summary>
            ''' <param name="value">A <see cref="Control"/> to remove from the<b>UltraPagerContentControl</b>.</param>
            Public Overrides Sub Remove(ByVal value As System.Windows.Forms.Control)
                MyBase.Remove(value)
            End Sub
        End Class

#End Region

#Region "UltraPagerContentControlDesigner Class"

        ''' <summary>
        ''' Provides designer functionality for the UltraPagerContentControl class.
        ''' </summary>
        ''' <remarks>
        ''' Basically just a ParentControlDesigner that doesn't show as selected when the child
        ''' control is selected.
        ''' </remarks>
        Public Class UltraPagerContentControlDesigner
            Inherits ParentControlDesigner

#Region "Member Variables"

            Private Const WM_NCHITTEST As Integer = 132
            Private Const HTTRANSPARENT As Integer = -1

#End Region

#Region "Private Methods"

            ''' <summary>
            ''' Handles the selection changing event from the ISelectionService
            ''' </summary>
            ''' <param name="sender">The source of the event</param>
            ''' <param name="e">A EventArgs that contains the event data</param>
            ''' <remarks>
            ''' If our control is being selected, re-select our parent instead.
            ''' </remarks>
            Private Sub OnDesignerSelectionChanging(ByVal sender As Object, ByVal e As EventArgs)
                ' When the content control itself is about to be selected, it is removed from the
                ' selection. If nothing else remains, its parent is selected instead, so the
                ' container is never selected on its own.
                Dim control As Control = Me.Control
                Dim currentSelection As ICollection
                Dim selectionService As ISelectionService

                If control Is Nothing Then
                    Return
                End If

                selectionService = TryCast(GetService(GetType(ISelectionService)), ISelectionService)
                currentSelection = selectionService?.GetSelectedComponents()

                If currentSelection Is Nothing Then
                    Return
                End If

                Dim found As Boolean = False

                ' Nothing needs to be done unless this control is part of the selection.
                For Each o As Object In currentSelection
                    If o Is control Then
                        found = True
                        Exit For
                    End If
                Next o

                If Not found Then
                    Return
                End If

                ' The selection is copied so it can be edited and passed back as the replacement.
                Dim componentsToSelect As New ArrayList(currentSelection)
                Dim i As Integer

                ' Iterates backwards so RemoveAt does not shift entries that have not been visited
                ' yet.
                For i = componentsToSelect.Count - 1 To 0 Step -1
                    If componentsToSelect(i) Is control Then
                        componentsToSelect.RemoveAt(i)
                    End If
                Next i

                ' The parent is added only when nothing else was selected; other selected
                ' components are kept as they are.
                If componentsToSelect.Count = 0 AndAlso control.Parent IsNot Nothing Then
                    componentsToSelect.Add(control.Parent)
                End If

                ' Replace makes the content control drop out of the selection. This raises
                ' SelectionChanging again, but the control is no longer selected then, so the
                ' nested call returns at the found check.
                selectionService.SetSelectedComponents(componentsToSelect, SelectionTypes.Replace Or SelectionTypes.Normal)

            End Sub

            ''' <summary>
            ''' Attaches the sinker for listening to the selection changed event.
            ''' </summary>
            Private Sub HookSelectionService()
                ' Hooked in Initialize and unhooked in Dispose, using the same service lookup both
                ' times.
                Dim selectionService As ISelectionService = TryCast(GetService(GetType(ISelectionService)), ISelectionService)

                If selectionService IsNot Nothing Then
                    AddHandler selectionService.SelectionChanging, AddressOf OnDesignerSelectionChanging
                End If
            End Sub

            Private Sub UnhookSelectionService()
                Dim selectionService As ISelectionService = TryCast(GetService(GetType(ISelectionService)), ISelectionService)

                If selectionService IsNot Nothing Then
                    RemoveHandler selectionService.SelectionChanging, AddressOf OnDesignerSelectionChanging
                End If

            End Sub

#End Region

#Region "Base Class Overrides"

            ''' <summary>
            ''' Initializes the designer with the specified component.
            ''' </summary>
            ''' <param name="component">The IComponent to associate the designer with.</param>
            Public Overrides Sub Initialize(ByVal component As IComponent)
                MyBase.Initialize(component)

                Me.HookSelectionService()

                ' The DrawGrid getter always returns False; this assignment only updates the base
                ' value.
                Me.DrawGrid = False
            End Sub

            ''' <summary>
            ''' Returns whether or not the client component can parent to the given 
            ''' ControlDesigner's associated control. We only let a UltraPagerContentControl parent 
            ''' one thing.
            ''' </summary>
            ''' <param name="controlDesigner">The designer to potentially be parented to the designer's control.</param>
            ''' <returns>true if the controlDesigner can be parented to the designer's control; false otherwise.</returns>
            Public Overloads Overrides Function CanParent(ByVal controlDesigner As System.Windows.Forms.Design.ControlDesigner) As Boolean
                ' Once a child exists, no designer may parent here, matching the collection's
                ' one-child rule.
                If Me.Control.HasChildren Then
                    Return False
                End If

                Return MyBase.CanParent(controlDesigner)
            End Function

            ''' <summary>
            ''' Returns whether or not the client component can parent to the given 
            ''' Control. We will not let a UltraPagerContentControl parent more than one thing.
            ''' </summary>
            ''' <param name="control">The control to potentially be parented to the designer's control.</param>
            ''' <returns>true if the control can be parented to the designer's control; false otherwise.</returns>
            Public Overloads Overrides Function CanParent(ByVal control As Control) As Boolean
                ' The same one-child rule applies to plain controls.
                If Me.Control.HasChildren Then
                    Return False
                End If

                Return MyBase.CanParent(control)
            End Function

            ''' <summary>
            ''' Called by the parent designer if it receives a drag/move and the CanParent() method indicates 
            ''' that our control may be parented. This exists as a helper function to OnDragOver in that it 
            ''' provides a convenience method for the OnDragEnter behavior such that the designer is not 
            ''' responsible for performing certain pre-OnDragOver checks.
            ''' </summary>
            ''' <param name="de">The DragEventArgs associated with the parent drag/move.</param>
            ''' <seealso cref="M:System.Windows.Forms.Design.ParentControlDesigner.CanParent(System.Windows.Forms.Control)">
            ''' </seealso>
            ''' <seealso cref="M:System.Windows.Forms.Design.ParentControlDesigner.CanParent(System.Windows.Forms.Design.ControlDesigner)">
            ''' </seealso>
            ''' <seealso cref="M:System.Windows.Forms.Design.ParentControlDesigner.OnDragOver(System.Windows.Forms.DragEventArgs)">
            ''' </seealso>
            ''' <remarks>
            ''' This method will disallow a drag if the control already has a child. We assume that if
            ''' we've reached this point, the CanParent method has already been consulted for permission.
            ''' </remarks>
            Protected Overrides Sub OnDragOver(ByVal de As DragEventArgs)
                ' The base call runs first so the None effect set below cannot be overridden by
                ' it.
                MyBase.OnDragOver(de)

                If Me.Control.HasChildren Then
                    de.Effect = DragDropEffects.None
                End If
            End Sub

            ''' <summary>
            ''' Specifies whether the DesignerHost should draw the grid layout.
            ''' </summary>
            Protected Overrides Property DrawGrid() As Boolean
                Get
                    ' The grid is never drawn, whatever value has been assigned.
                    Return False
                End Get
                Set(ByVal value As Boolean)
                    MyBase.DrawGrid = value
                End Set
            End Property

            ''' <summary>
            ''' Gets whether to show the 'drag rectangle' as the user drags a component with the mouse.
            ''' </summary>
            Protected Overrides ReadOnly Property EnableDragRect() As Boolean
                Get
                    ' No drag rectangle is shown when dragging inside the container.
                    Return False
                End Get
            End Property

            ''' <summary>
            ''' Allow for the proper removal of our selection service sinkers.
            ''' </summary>
            ''' <param name="disposing">True if disposing (call from Dispose), false if being called from the finalizer</param>
            ''' <seealso cref="M:System.Windows.Forms.Design.ControlDesigner.Dispose(System.Boolean)">
            ''' </seealso>
            Protected Overrides Sub Dispose(ByVal disposing As Boolean)
                ' The handler is removed only on an explicit dispose, not from the finalizer.
                If disposing Then
                    Me.UnhookSelectionService()
                End If

                MyBase.Dispose(disposing)
            End Sub

            ''' <summary>
            ''' Performs the default action for this designer.
            ''' </summary>
            ''' <remarks>
            ''' If we have a parent, defer the default action to it.
            ''' </remarks>
            Public Overrides Sub DoDefaultAction()
                ' The default action of the parent's designer is used, so the container behaves as
                ' part of its parent. The base action runs only when there is no parent or no
                ' designer is found for it.
                Dim parent As Control = Me.Control.Parent

                If parent IsNot Nothing Then
                    Dim parentHost As IDesignerHost = TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
                    Dim parentDesigner As ControlDesigner = TryCast(parentHost?.GetDesigner(parent), System.Windows.Forms.Design.ControlDesigner)

                    If parentDesigner IsNot Nothing Then
                        parentDesigner.DoDefaultAction()
                        Return
                    End If
                End If

                MyBase.DoDefaultAction()
            End Sub

            Public Sub New()
            End Sub

#End Region

        End Class

#End Region

#Region "ISupportInitialize"

        ''' <summary>
        ''' No work is deferred during initialization.
        ''' </summary>
        Private Sub BeginInit() Implements ISupportInitialize.BeginInit

        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
            ' Layout is performed once initialization is complete.
            MyBase.PerformLayout()

        End Sub


#End Region

    End Class

End Namespace
