' Stand-in for internal classes of the control vendor's explorer bar (Infragistics.Win.UltraWinExplorerBar) that are
' not in the code base: the visible groups bookkeeping, the metrics holder, the designer context menu verbs, the
' event manager and the designer. Written from the callers in UltraWinExplorerBar.
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>A list of groups, in display order.</summary>
    Friend Class GroupArrayList
        Inherits ArrayList

        Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As UltraExplorerBarGroup
            Get
                Return DirectCast(MyBase.Item(index), UltraExplorerBarGroup)
            End Get
        End Property
    End Class

    ''' <summary>Keeps the control's visible and activateable groups, rebuilt when marked dirty.</summary>
    Friend Class VisibleGroupsManager

        Private ReadOnly _explorerBar As UltraExplorerBar
        Private ReadOnly _visibleGroups As New GroupArrayList()
        Private ReadOnly _activateableGroups As New GroupArrayList()
        Private _visibleGroupsDirty As Boolean = True
        Private _activateableGroupsDirty As Boolean = True
        Private _groupPositionsDirty As Boolean = True
        Private _suspendVisibleGroupVerification As Boolean
        Private _scrollHeight As Integer

        Friend Sub New(ByVal explorerBar As UltraExplorerBar)
            Me._explorerBar = explorerBar
        End Sub

        Friend Property VisibleGroupsDirty() As Boolean
            Get
                Return Me._visibleGroupsDirty
            End Get
            Set(ByVal value As Boolean)
                Me._visibleGroupsDirty = value
                If value Then
                    Me._activateableGroupsDirty = True
                    Me._groupPositionsDirty = True
                    ' Elements laid out for the old set (a navigation pane's current group) are laid out again.
                    LaidOutElements.DirtyAll(Me._explorerBar.UIElement)
                End If
            End Set
        End Property

        Friend Property ActivateableGroupsDirty() As Boolean
            Get
                Return Me._activateableGroupsDirty
            End Get
            Set(ByVal value As Boolean)
                Me._activateableGroupsDirty = value
            End Set
        End Property

        Friend Property GroupPositionsDirty() As Boolean
            Get
                Return Me._groupPositionsDirty
            End Get
            Set(ByVal value As Boolean)
                Me._groupPositionsDirty = value
            End Set
        End Property

        Friend Property SuspendVisibleGroupVerification() As Boolean
            Get
                Return Me._suspendVisibleGroupVerification
            End Get
            Set(ByVal value As Boolean)
                Me._suspendVisibleGroupVerification = value
            End Set
        End Property

        ''' <summary>The height of all visible groups laid out one under the other, with the spacing between them.</summary>
        Friend ReadOnly Property ScrollHeight() As Integer
            Get
                Me.Verify()
                Return Me._scrollHeight
            End Get
        End Property

        Friend ReadOnly Property VisibleGroups() As GroupArrayList
            Get
                Return Me.VisibleGroupsArray
            End Get
        End Property

        Friend ReadOnly Property VisibleGroupsArray() As GroupArrayList
            Get
                Me.Verify()
                Return Me._visibleGroups
            End Get
        End Property

        Friend ReadOnly Property ActivateableGroupsArray() As GroupArrayList
            Get
                Me.Verify()
                If Me._activateableGroupsDirty Then
                    Me._activateableGroups.Clear()
                    For Each group As UltraExplorerBarGroup In Me._visibleGroups
                        If group.EnabledResolved Then Me._activateableGroups.Add(group)
                    Next
                    Me._activateableGroupsDirty = False
                End If
                Return Me._activateableGroups
            End Get
        End Property

        ''' <summary>List bar and toolbox: the headers from the top down to the selected group, which takes the
        ''' height the others leave; the headers after it at the bottom.</summary>
        Private Sub PositionListbarGroups(ByVal width As Integer, ByVal height As Integer)
            Dim headers As Integer = 0
            For Each group As UltraExplorerBarGroup In Me._visibleGroups
                If Not group.Selected Then headers += group.HeaderHeight
            Next
            Dim top As Integer = 0
            For Each group As UltraExplorerBarGroup In Me._visibleGroups
                Dim h As Integer = If(group.Selected, Math.Max(group.HeaderHeight, height - headers), group.HeaderHeight)
                group.Top = top
                group.VirtualRect = New Rectangle(0, top, width, h)
                top += h
            Next
            Me._scrollHeight = 0
        End Sub

        ''' <summary>Navigation pane: the selected group fills the current group area; the first groups have
        ''' headers in the header area, the next ones buttons in the overflow area (right-aligned before the
        ''' quick customize button).</summary>
        Private Sub PositionNavigationPaneGroups(ByVal width As Integer)
            Dim metrics As NavigationPaneMetrics = Me._explorerBar.Metrics.NavigationPane
            Dim headerCount As Integer = metrics.NavigationGroupHeaderCount
            Dim overflowCount As Integer = metrics.NavigationOverflowButtonCount
            Dim buttonWidth As Integer = metrics.NavigationOverflowButtonWidth
            Dim buttonsLeft As Integer = width - metrics.NavigationQuickCustomizeButtonWidth - overflowCount * buttonWidth
            Dim y As Integer = 0
            For i As Integer = 0 To Me._visibleGroups.Count - 1
                Dim group As UltraExplorerBarGroup = Me._visibleGroups(i)
                group.Top = 0
                group.VirtualRect = If(group.Selected, New Rectangle(0, 0, width, metrics.CurrentGroupAreaHeight), Rectangle.Empty)
                group.VirtualRectNavigationGroupHeaderArea = Rectangle.Empty
                group.VirtualRectNavigationOverflowButtonArea = Rectangle.Empty
                If i < headerCount Then
                    Dim h As Integer = Me._explorerBar.Metrics.Header.GetHeight(group, width)
                    If Me._explorerBar.IsViewStyleExplorerBar Then h += 1
                    group.VirtualRectNavigationGroupHeaderArea = New Rectangle(0, y, width, h)
                    y += h
                ElseIf i < headerCount + overflowCount Then
                    group.VirtualRectNavigationOverflowButtonArea = New Rectangle(buttonsLeft + (i - headerCount) * buttonWidth, 0, buttonWidth, metrics.NavigationOverflowButtonAreaHeight)
                End If
            Next
            Me._scrollHeight = 0
        End Sub

        ''' <summary>Rebuilds the visible groups when they are dirty, and the groups' positions when those are.</summary>
        Friend Sub VerifyVisibleGroups()
            Me.Verify()
            ' Out of a layout pass (the control calls this before painting and after changes), elements laid
            ' out with positions since recomputed are laid out again.
            If Me._layoutStale Then
                Me._layoutStale = False
                LaidOutElements.DirtyAll(Me._explorerBar.UIElement)
            End If
        End Sub

        Private _layoutStale As Boolean

        ''' <summary>Brings the visible groups and their positions up to date without laying elements out again
        ''' (for reads made during a layout).</summary>
        Friend Sub VerifyPositions()
            Me.Verify()
        End Sub

        Private Sub Verify()
            If Me._suspendVisibleGroupVerification Then Return
            If Me._visibleGroupsDirty Then
                Me._visibleGroups.Clear()
                For Each group As UltraExplorerBarGroup In Me._explorerBar.Groups
                    If group.Visible Then Me._visibleGroups.Add(group)
                Next
                Me._visibleGroupsDirty = False
                Me._activateableGroupsDirty = True
                Me._explorerBar.ActivateableGroupsAndItemsDirty = True
                Me._groupPositionsDirty = True
            End If
            If Me._groupPositionsDirty Then
                Me._groupPositionsDirty = False
                Dim bar As UltraExplorerBar = Me._explorerBar
                Dim margins As Margins = bar.MarginsResolved
                Dim inside As Rectangle = If(bar.UIElement Is Nothing, New Rectangle(Point.Empty, bar.ClientSize), bar.UIElement.RectInsideBorders)
                Dim width As Integer = Math.Max(0, inside.Width - bar.ScrollBarWidth - margins.Left - margins.Right)
                Dim height As Integer = Math.Max(0, inside.Height - margins.Top - margins.Bottom)
                If bar.IsOutlookNavigationPaneStyle Then
                    Me.PositionNavigationPaneGroups(width)
                ElseIf Not bar.CurrentStyleSupportsExpandableGroups Then
                    Me.PositionListbarGroups(width, height)
                Else
                    ' Explorer bar: the groups one under the other, with the spacing between them.
                    Dim top As Integer = 0
                    For Each group As UltraExplorerBarGroup In Me._visibleGroups
                        group.Top = top
                        group.VirtualRect = New Rectangle(inside.Left + margins.Left, top, width, group.Height)
                        top += group.Height + bar.GroupSpacing
                    Next
                    Me._scrollHeight = Math.Max(0, top - bar.GroupSpacing)
                End If
                Me._layoutStale = True
            End If
        End Sub
    End Class

    ''' <summary>The designer verbs of the control's context menu at design time.</summary>
    Friend Class ContextMenuManager

        Private ReadOnly _explorerBar As UltraExplorerBar
        Private ReadOnly _verbs As New ArrayList()

        Friend Sub New(ByVal explorerBar As UltraExplorerBar)
            Me._explorerBar = explorerBar
        End Sub

        Friend Sub AddVerbsToVerbsCollection(ByVal verbs As DesignerVerbCollection)
            For Each verb As DesignerVerb In Me._verbs
                If Not verbs.Contains(verb) Then verbs.Add(verb)
            Next
        End Sub

        Friend Sub SetVerbsEnabledStatus()
            For Each verb As DesignerVerb In Me._verbs
                verb.Enabled = Me._explorerBar.Enabled
            Next
        End Sub
    End Class

    ''' <summary>Lets events be held back while others are in progress.</summary>
    Public Class UltraExplorerBarEventManager

        Private ReadOnly _explorerBar As UltraExplorerBar
        Private ReadOnly _inProgress As New Dictionary(Of UltraExplorerBarEventIds, Integer)()
        Private ReadOnly _disabled As New Dictionary(Of UltraExplorerBarEventIds, Boolean)()

        Public Sub New(ByVal explorerBar As UltraExplorerBar)
            Me._explorerBar = explorerBar
        End Sub

        Public Function CanFireEvent(ByVal id As UltraExplorerBarEventIds) As Boolean
            Return Not Me.IsEnabled(id) = False AndAlso Not Me.InProgress(id)
        End Function

        Public Function InProgress(ByVal id As UltraExplorerBarEventIds) As Boolean
            Dim count As Integer
            Return Me._inProgress.TryGetValue(id, count) AndAlso count > 0
        End Function

        Public Function IsEnabled(ByVal id As UltraExplorerBarEventIds) As Boolean
            Dim disabled As Boolean
            Return Not (Me._disabled.TryGetValue(id, disabled) AndAlso disabled)
        End Function

        Public Sub SetEnabled(ByVal id As UltraExplorerBarEventIds, ByVal enabled As Boolean)
            Me._disabled(id) = Not enabled
        End Sub

        Friend Sub IncrementInProgress(ByVal id As UltraExplorerBarEventIds)
            Dim count As Integer
            Me._inProgress.TryGetValue(id, count)
            Me._inProgress(id) = count + 1
        End Sub

        Friend Sub DecrementInProgress(ByVal id As UltraExplorerBarEventIds)
            Dim count As Integer
            Me._inProgress.TryGetValue(id, count)
            Me._inProgress(id) = Math.Max(0, count - 1)
        End Sub
    End Class

    ''' <summary>Finds the elements of groups and items in the elements laid out so far (without laying out
    ''' again, which a lookup made while the layout is measured must not do).</summary>
    Friend NotInheritable Class LaidOutElements
        Private Sub New()
        End Sub

        ''' <summary>Marks every element laid out so far to be laid out again (group positions or the set of
        ''' visible groups changed, which moves elements below the root).</summary>
        Friend Shared Sub DirtyAll(ByVal root As UIElement)
            If root Is Nothing Then Return
            root.DirtyChildElements(False)
            If Not root.HasChildElements Then Return
            For Each child As UIElement In root.ChildElements
                DirtyAll(child)
            Next
        End Sub

        Friend Shared Function Find(ByVal root As UIElement, ByVal type As Type, ByVal context As Object) As UIElement
            If root Is Nothing Then Return Nothing
            If type.IsInstanceOfType(root) AndAlso root.GetContext(context.GetType(), True) Is context Then Return root
            If Not root.HasChildElements Then Return Nothing
            For Each child As UIElement In root.ChildElements
                Dim found As UIElement = Find(child, type, context)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>The designer the control's Designer attribute names: a plain control designer.</summary>
    Public Class UltraExplorerBarDesigner
        Inherits System.Windows.Forms.Design.ControlDesigner
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>The type whose namespace anchors the explorer bar's embedded resources (images, cursors).</summary>
    Friend NotInheritable Class AssemblyRef
        Private Sub New()
        End Sub

        Public Shared ReadOnly ResourcesType As Type = GetType(AssemblyRef)
    End Class

End Namespace
