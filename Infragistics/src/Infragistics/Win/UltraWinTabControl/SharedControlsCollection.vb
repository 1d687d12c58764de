Imports System.ComponentModel
Imports Infragistics.Shared
Imports System.Security.Permissions
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinTabControl

    '/ <summary>
    '/ The collection of shared controls for the tab contorl.
    '/ </summary>
    '/ <remarks>
    '/ <p class="body">
    '/ A shared control in a control that can be viewed regardless of which tab is selected.  
    '/ This is in contrast to tabpage specific controls which can only be viewed if the tab 
    '/ if which the control on a tabpage is actually selected.  The PositionControlsWithinTabs
    '/ property dictates wether the controls are positioned within the tab area.
    '/ </p>
    '/ </remarks>
    '/ <seealso cref="PositionControlsWithinTabs"/>
    <ListBindable(False)> _
    Public Class SharedControlsCollection
        Inherits DisposableObjectCollectionBase

#Region "Private Vars - Not Serialized"

        ''' <summary>
        ''' Set when the collection belongs to the tab control itself; when Nothing, the owner is
        ''' reached through tab.TabControl instead.
        ''' </summary>
        Private tabControl As UltraTabControlBase

        ''' <summary>
        ''' Set when the collection is tied to a single tab; removal then follows that tab rather
        ''' than moving controls to the tab control's parent.
        ''' </summary>
        Private tab As UltraTab

#End Region ' Private Vars - Not Serialized

#Region "Constructor"

        Friend Sub New(tabControl As UltraTabControlBase, tab As UltraTab)
            ' Save references
            Me.tabControl = tabControl
            Me.tab = tab
        End Sub

#End Region ' Constructor

#Region "Base Method Overrides"

#Region "InitialCapacity"

        Protected Overrides ReadOnly Property InitialCapacity As Integer
            Get
                Return 10
            End Get
        End Property

#End Region ' InitialCapacity

#Region "IsReadOnly"

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

#End Region ' IsReadOnly

#Region "OnDispose"

        Protected Overrides Sub OnDispose()
            ' Clearing unhooks every control's events and runs the removal move for each, so no
            ' handler outlives the collection.
            Me.Clear()
        End Sub

#End Region ' OnDispose

#End Region ' Base Method Overrides

#Region "Properties"

#Region "Public Properties"

#Region "Item"

        '/ <summary>
        '/ Returns the control at the specified index.
        '/ </summary>
        Public Default ReadOnly Property Item(index As Integer) As Control
            Get
                Return DirectCast(MyBase.GetItem(index), Control)
            End Get
        End Property

#End Region ' Item

#End Region ' Public Properties

#Region "Private Properties"

#Region "ControlDisposedHandler"

        Private controlDisposedHandlerValue As EventHandler = Nothing
        ''' <summary>
        ''' Built once and reused, so every AddHandler and RemoveHandler in this class passes the
        ''' same delegate.
        ''' </summary>
        Private ReadOnly Property ControlDisposedHandler As EventHandler
            Get
                If Me.controlDisposedHandlerValue Is Nothing Then
                    Me.controlDisposedHandlerValue = New EventHandler(AddressOf Me.OnControlDisposed)
                End If
                Return Me.controlDisposedHandlerValue
            End Get
        End Property

#End Region

#Region "ControlParentChangedHandler"

        Private controlParentChangedHandlerValue As EventHandler = Nothing
        Private ReadOnly Property ControlParentChangedHandler As EventHandler
            Get
                If Me.controlParentChangedHandlerValue Is Nothing Then
                    Me.controlParentChangedHandlerValue = New EventHandler(AddressOf Me.OnControlParentChanged)
                End If
                Return Me.controlParentChangedHandlerValue
            End Get
        End Property

#End Region

#End Region ' Private Properties

#End Region ' Properties

#Region "Methods"

#Region "Public Methods"

#Region "Add"

        '/ <summary>
        '/ Adds a control to the shared controls collection.
        '/ </summary>
        '/ <param name="control">The control to add.</param>
        '/ <returns>The index at which the control is is located.</returns>
        Public Function Add(control As Control) As Integer
            ' A control already present is not added twice; its existing index is returned.
            Dim index As Integer = Me.IndexOf(control)

            If index < 0 Then
                index = MyBase.List.Add(control)
                ' The control is moved to its page before ParentChanged is hooked, so that first
                ' move cannot remove it again.
                OnControlAdded(control)

                ' Hook up dispose event for control.
                AddHandler control.Disposed, ControlDisposedHandler

                ' Hook up ParentChanged event for control.
                AddHandler control.ParentChanged, ControlParentChangedHandler
            End If

            Return index
        End Function

#End Region ' Add

#Region "AddRange"

        '/ <summary>
        '/ Adds an array of controls to the collection.
        '/ </summary>
        '/ <param name="controls">The array of controls to add.</param>
        Public Sub AddRange(controls As Control())
            ' Unlike Add, no duplicate check is made here. Controls are moved and hooked one by
            ' one, then the whole array is appended in a single call.
            Dim added As New ArrayList(controls.Length)
            For i As Integer = 0 To controls.Length - 1
                Dim c As Control = controls(i)
                If c IsNot Nothing Then
                    added.Add(c)
                    OnControlAdded(c)

                    ' Hook up dispose event for control.
                    AddHandler c.Disposed, ControlDisposedHandler

                    ' Hook up ParentChanged event for control.
                    AddHandler c.ParentChanged, ControlParentChangedHandler
                End If
            Next

            MyBase.List.AddRange(added)
        End Sub

#End Region ' AddRange

#Region "Clear"

        '/ <summary>
        '/ Removes all controls from the collection.
        '/ </summary>
        Public Sub Clear()
            ' Clear all list elements
            For i As Integer = 0 To MyBase.List.Count - 1
                ' UnHook dispose event
                RemoveHandler Me(i).Disposed, ControlDisposedHandler

                ' UnHook parent changed event
                RemoveHandler Me(i).ParentChanged, ControlParentChangedHandler

                ' Call On Removed
                Me.OnControlRemoved(Me(i))
            Next

            ' The list is emptied only after the loop, so Me(i) stays valid while each control is
            ' unhooked and moved out.
            MyBase.List.Clear()
        End Sub

#End Region ' Clear

#Region "Contains"

        '/ <summary>
        '/ Returns bool indicating wether or not the specified control appears in this collection.
        '/ </summary>
        '/ <param name="control">The control to look for.</param>
        '/ <returns>True if the control is in this collection.</returns>
        Public Function Contains(control As Control) As Boolean
            Return Me.IndexOf(control) >= 0
        End Function

#End Region ' Contains

#Region "CopyTo"

        '/ <summary>
        '/ Copies the elements of the collection to an Array, starting at a particular Array index.
        '/ </summary>
        '/ <param name="array">
        '/ <p class="body">The one-dimensional Array that is the destination 
        '/ of the elements copied from this collection. The Array must have 
        '/ zero-based indexing.</p>
        '/ </param>
        '/ <param name="arrayIndex">
        '/ <p class="body">The zero-based index in <paramref name="array"/> at which copying begins.</p>
        '/ </param>
        '/ <exception cref="ArgumentOutOfRangeException">The <paramref name="arrayIndex"/> parameter is less than 0.</exception>
        '/ <exception cref="ArgumentException">
        '/ <p class="body">The <paramref name="array"/> parameter is multidimensional.</p>
        '/ <p class="body">- or -</p>
        '/ <p class="body">The number of elements in this SharedControlsCollection is greater 
        '/ than the available space between arrayIndex and the end of <paramref name="array"/>.</p>
        '/ </exception>
        Public Overloads Sub CopyTo(array As Control(), arrayIndex As Integer)
            MyBase.CopyTo(array, arrayIndex)
        End Sub

#End Region ' CopyTo

#Region "GetEnumerator"

        '/ <summary>
        '/ Returns an enumerator which can enumerate the members of the collection.
        '/ </summary>
        '/ <returns>A <see cref="SharedControlsEnumerator"/>.</returns>
        Public Function GetEnumerator() As SharedControlsEnumerator
            Return New SharedControlsEnumerator(Me)
        End Function

#End Region ' GetEnumerator

#Region "Remove"

        '/ <summary>
        '/ Removes a control from the collection.
        '/ </summary>
        '/ <param name="control">The control to remove.</param>
        Public Sub Remove(control As Control)
            Dim index As Integer = Me.IndexOf(control)

            ' A control not in the collection is ignored.
            If index >= 0 Then
                Me.RemoveAt(index)
            End If
        End Sub

#End Region ' Remove

#Region "RemoveAt"

        '/ <summary>
        '/ Removes a control from the collection.
        '/ </summary>
        '/ <param name="index">The index of the control to remove.</param>
        Public Sub RemoveAt(index As Integer)
            ' Handlers come off before the control is moved, so the move in OnControlRemoved does
            ' not re-enter Remove through ParentChanged.
            If index >= 0 AndAlso index < MyBase.List.Count Then
                Dim control As Control = Me(index)

                ' Unhook dispose event.
                RemoveHandler control.Disposed, ControlDisposedHandler

                ' UnHook parent changed event
                RemoveHandler control.ParentChanged, ControlParentChangedHandler

                Me.OnControlRemoved(control)

            End If

            MyBase.List.RemoveAt(index)
        End Sub

#End Region ' RemoveAt

#End Region ' Public Methods

#Region "Friend/Internal Methods"

#Region "CloneList"

        '/ <summary>
        '/ Clones and returns the list of shared controls.
        '/ </summary>
        '/ <returns>Returns a list of controls that are in this collection.</returns>
        Friend Function CloneList() As ArrayList
            ' Shallow copy: the controls are shared, but adding to or removing from the copy
            ' leaves this collection unchanged.
            Return TryCast(MyBase.List.Clone(), ArrayList)
        End Function

#End Region ' CloneList

#Region "InitTabControl"

        '/ <summary>
        '/ Sets the underlying tabcontrol.
        '/ </summary>
        '/ <param name="tabControl">Reference to the tab control.</param>
        Friend Sub InitTabControl(tabControl As UltraTabControlBase)
            ' Save tab control.
            Me.tabControl = tabControl
        End Sub

#End Region ' InitTabControl

#Region "RefreshZorder"

        '/ <summary>
        '/ Refreshes the zorder of the controls in the collection based on their parents' children 
        '/ collections.
        '/ </summary>
        Friend Sub RefreshZorder()
            ' Fewer than two controls are already in order.
            If Me.Count < 2 Then
                Return
            End If

            Try
                ' Reading each parent's Controls collection needs the AllWindows permission. If
                ' the assert or the sort fails, the exception is swallowed and the order is left
                ' as the sort left it.
                Dim uiPermission As New UIPermission(UIPermissionWindow.AllWindows)
                uiPermission.Assert()

                ' Orders controls by their index in their parent's Controls, which is their
                ' z-order; ZorderSortComparer settles ties.
                Me.List.Sort(New ZorderSortComparer(Me))
            Catch
            End Try
        End Sub

#End Region ' RefreshZorder

#End Region ' #Region Friend/Internal Methods

#Region "Private Methods"

#Region "OnControlAdded"

        Private Sub OnControlAdded(control As Control)
            Dim tabControl As UltraTabControlBase = Me.tabControl

            If tabControl Is Nothing AndAlso Me.tab IsNot Nothing Then
                tabControl = tab.TabControl
            End If

            ' No move happens while loading, in design mode or during disposal; the control stays
            ' where it is.
            If tabControl Is Nothing OrElse tabControl.Initializing OrElse tabControl.IsDesignMode OrElse tabControl.Disposing OrElse tabControl.IsDisposed Then
                Return
            End If

            Dim selectedTab As UltraTab = tabControl.SelectedTab
            Dim tabPage As UltraTabPageControl = Nothing

            If selectedTab IsNot Nothing Then
                ' The selected tab's page is used unless that tab excludes this control; in that
                ' case, or when no tab is selected, the shared page holds it.
                If Not selectedTab.HasExcludedSharedControls OrElse Not selectedTab.ExcludedSharedControls.Contains(control) Then
                    tabPage = selectedTab.TabPage
                End If
            End If

            If tabPage Is Nothing Then
                tabPage = tabControl.SharedControlsPage
            End If

            ' Reparent control
            Me.ReparentControl(control, tabPage)
        End Sub

#End Region ' OnControlAdded

#Region "OnControlDisposed"

        '/ <summary>
        '/ Event handler for control's disposed event.
        '/ </summary>
        '/ <param name="sender">The sender object.</param>
        '/ <param name="e">The event arguments.</param>
        Private Sub OnControlDisposed(sender As Object, e As EventArgs)
            Dim ctrl As Control = TryCast(sender, Control)

            If ctrl Is Nothing Then
                Return
            End If

            ' If we are disposing, don't remove from collection, as setting
            ' the collection to null will dispose all the controls referenced
            ' in this collection.
            If Not Me.tabControl Is Nothing Then
                If Me.tabControl.IsDisposed OrElse Me.tabControl.Disposing Then
                    ' Unhook dispose event.
                    RemoveHandler ctrl.Disposed, ControlDisposedHandler

                    ' UnHook parent changed event
                    RemoveHandler ctrl.ParentChanged, ControlParentChangedHandler
                    Return
                End If
            End If

            ' Outside disposal of the tab control, a disposed control is dropped, which also
            ' unhooks it and runs the removal move.
            Me.Remove(ctrl)

            Return
        End Sub

#End Region ' OnControlDisposed

#Region "OnControlParentChanged"

        Private Sub OnControlParentChanged(sender As Object, e As EventArgs)
            Dim ctrl As Control = TryCast(sender, Control)
            If ctrl Is Nothing Then
                Return
            End If

            ' SharedControlBeingReparented marks a move made by ReparentControl. Any other parent
            ' change outside loading and disposal means the control was taken away, so it leaves
            ' the collection.
            If Me.tabControl Is Nothing OrElse Me.tabControl.IsDisposed OrElse _
                Me.tabControl.Disposing OrElse Me.tabControl.Initializing OrElse _
                ctrl Is Me.tabControl.SharedControlBeingReparented Then
                Return
            End If

            Me.Remove(ctrl)
        End Sub

#End Region ' OnControlParentChanged

#Region "OnControlRemoved"

        Private Sub OnControlRemoved(control As Control)
            Dim permission As UIPermission = Nothing

            Dim tabControl As UltraTabControlBase = Me.tabControl

            If tabControl Is Nothing AndAlso Me.tab IsNot Nothing Then
                tabControl = tab.TabControl
            End If

            ' Besides the loading, design and disposal cases, nothing moves before the tab
            ' control's handle exists.
            If tabControl Is Nothing OrElse tabControl.Initializing OrElse tabControl.IsDesignMode OrElse tabControl.Disposing OrElse tabControl.IsDisposed OrElse Not tabControl.IsHandleCreated Then
                Return
            End If

            If Me.tab IsNot Nothing Then
                ' For a tab's collection, the control returns to that tab's page only while the
                ' tab is selected and the control is still in the tab control's SharedControls.
                ' Either way, the tab control's parent is never used.
                If Me.tab Is tabControl.SelectedTab AndAlso tabControl.SharedControls.Contains(control) Then
                    Me.ReparentControl(control, Me.tab.TabPage)
                End If
                Return
            End If

            ' In WebBrowser scenarios, the Controls collection for the 
            ' parent is not accessible.  (The demand for AllWindows fails.)
            ' In some cases (including the ASP.NET WebBrowser control demo) 
            ' the entire browser is transitioned to an unmanaged context and back,
            ' and in that case it doesn't like to reset the security context.
            Try
                permission = New UIPermission(UIPermissionWindow.AllWindows)
                ' The assert precedes the Parent read; a SecurityException, or a tab control with
                ' no parent, leaves the control where it is.
                permission.Assert()

                If tabControl.Parent Is Nothing Then
                    Return
                End If
            Catch ex As System.Security.SecurityException
                Return
            End Try

            ' A control removed from the tab control's own collection moves out to the tab
            ' control's parent.
            Me.ReparentControl(control, tabControl.Parent)
        End Sub

#End Region ' OnControlRemoved

#Region "ReparentControl"

        Private Sub ReparentControl(control As Control, newParent As Control)
            ' Already a child of the target, so nothing moves and no ParentChanged is raised.
            If newParent.Controls.Contains(control) Then
                Return
            End If

            Dim owningTabControl As UltraTabControlBase = Me.tabControl

            If owningTabControl Is Nothing AndAlso Me.tab IsNot Nothing Then
                owningTabControl = tab.TabControl
            End If

            ' Without an owning tab control the control is not moved at all.
            If owningTabControl IsNot Nothing Then
                Try
                    ' The flag tells OnControlParentChanged this move is ours; Finally clears it
                    ' even if Add throws.
                    owningTabControl.SharedControlBeingReparented = control
                    newParent.Controls.Add(control)
                Finally
                    owningTabControl.SharedControlBeingReparented = Nothing
                End Try
            End If
        End Sub

#End Region ' ReparentControl

#End Region ' Private Methods

#End Region ' Methods

#Region "Sub Class SharedControlsEnumerator"

        '/ <summary>
        '/ Strongly typed enumerator of SharedControlsCollection items.
        '/ SharedControlsEnumerator is returned by the GetEnumerator method of the
        '/ SharedControlsCollection.  
        '/ </summary>
        Public Class SharedControlsEnumerator
            Inherits DisposableObjectEnumeratorBase

            Public Sub New(sharedControls As SharedControlsCollection)
                MyBase.New(sharedControls)
            End Sub

            '/ <summary>
            '/ Gets the current item in the collection.
            '/ </summary>
            Public Shadows ReadOnly Property Current As Control
                Get
                    ' Casts the base enumerator's item, so a non-Control item throws
                    ' InvalidCastException.
                    Return DirectCast(DirectCast(Me, IEnumerator).Current, Control)
                End Get
            End Property

        End Class

#End Region ' Sub Class SharedControlsEnumerator

#Region "ZorderSortComparer helper"

        ''' <summary>
        ''' Sorts by z-order within a shared parent and falls back to the current collection order
        ''' otherwise.
        ''' </summary>
        Private Class ZorderSortComparer
            Implements IComparer

            Friend Sub New(sharedControls As SharedControlsCollection)
                Me.sharedControls = sharedControls
            End Sub

            Private sharedControls As SharedControlsCollection

#Region "IComparer Implementation"

            Public Function Compare(x As [Object], y As [Object]) As Integer Implements IComparer.Compare
                Dim xControl As Control = TryCast(x, Control)
                Dim yControl As Control = TryCast(y, Control)

                ' The same control must compare equal to itself for the sort.
                If xControl Is yControl Then
                    Return 0
                End If

                Dim xParent As Control = xControl.Parent
                Dim yParent As Control = yControl.Parent

                ' Within one parent, a lower Controls index sorts first; e.g. indexes 1 and 4 give
                ' -1.
                If xParent IsNot Nothing AndAlso xParent Is yParent Then
                    Dim xIndex As Integer = xParent.Controls.IndexOf(xControl)
                    Dim yIndex As Integer = yParent.Controls.IndexOf(yControl)

                    If xIndex < yIndex Then
                        Return -1
                    ElseIf xIndex > yIndex Then
                        Return 1
                    End If
                End If

                ' Different parents, or equal indexes, fall back to position in this collection.
                Dim xSharedCollectionIndex As Integer = Me.sharedControls.IndexOf(xControl)
                Dim ySharedCollectionIndex As Integer = Me.sharedControls.IndexOf(yControl)

                If xSharedCollectionIndex < ySharedCollectionIndex Then
                    Return -1
                ElseIf xSharedCollectionIndex > ySharedCollectionIndex Then
                    Return 1
                Else
                    Return 0
                End If
            End Function

#End Region ' IComparer Implementation

        End Class

#End Region ' ZorderSortComparer helper

    End Class

End Namespace
