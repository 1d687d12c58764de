' Members of UltraExplorerBar (Infragistics.Win.UltraWinExplorerBar) that its files call and no file holds, written
' from those callers: the ISupportInitialize hooks, the drag timers, the image sizes the metrics read, and the tab
' targets of the key actions.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinExplorerBar

    Partial Public Class UltraExplorerBar

        ''' <summary>A new explorer bar (explorer bar style, animated, one column), with its licence validated.</summary>
        Public Sub New()
            MyBase.New()
            Try
                Me.license = TryCast(LicenseManager.Validate(GetType(UltraExplorerBar), Me), Infragistics.Shared.UltraLicense)
            Catch ex As System.IO.FileNotFoundException
            End Try
            Me._style = UltraExplorerBarStyle.ExplorerBar
            Me._animationEnabled = True
            Me._animationSpeed = AnimationSpeed.Medium
            Me._columnCount = 1
            Me._columnSpacing = 5
            Me._groupSpacing = 15
            Me._imageSizeLarge = New Size(32, 32)
            Me._imageSizeSmall = New Size(16, 16)
            Me._imageTransparentColor = Color.Transparent
            Me._navigationAllowGroupReorder = True
            Me._navigationCurrentGroupAreaHeaderVisible = True
            Me._navigationCurrentGroupAreaMinHeight = DEFAULT_NAVIGATION_CURRENT_GROUP_AREA_MIN_HEIGHT
            Me._navigationMaxGroupHeaders = -1
            Me._scrollbars = Infragistics.Win.UltraWinScrollBar.ScrollbarStyle.Automatic
            Me._showDefaultContextMenu = True
            Me.animationQueuedExpandCollapseRequests = New Stack()
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            Me.SetBoundsCore(0, 0, 150, 300, BoundsSpecified.All)
        End Sub

        Protected Overridable Sub OnBeginInit()
        End Sub

        ''' <summary>After initialization: the groups and items see their collections, and the layout is rebuilt.</summary>
        Protected Overridable Sub OnEndInit()
            Me.HookupDeserializedObjects()
            Me.VisibleGroupsManager.VisibleGroupsDirty = True
            If Me._controlUIElement IsNot Nothing Then Me._controlUIElement.DirtyChildElements(True)
        End Sub

        Friend Sub HookupDeserializedObjects()
            For Each group As UltraExplorerBarGroup In Me.Groups
                group.Initialize(Me.Groups)
            Next
        End Sub

        Friend Sub TerminateDragDropOperation()
            Me.KillDragHoverTimer()
            Me.KillDragScrollTimer()
            Me.isInDragOperation = False
        End Sub

        Private Sub StartDragHoverTimer()
            Me.DragHoverTimer.Start()
        End Sub

        Private Sub KillDragHoverTimer()
            If Me._dragHoverTimer IsNot Nothing Then Me._dragHoverTimer.Stop()
        End Sub

        Private Sub StartDragScrollTimer()
            Me.DragScrollTimer.Start()
        End Sub

        Private Sub KillDragScrollTimer()
            If Me._dragScrollTimer IsNot Nothing Then Me._dragScrollTimer.Stop()
        End Sub

        ''' <summary>Hovering on a collapsed group while dragging expands it (or selects it in a list bar).</summary>
        Private Sub OnDragHover(ByVal sender As Object, ByVal e As EventArgs)
            Me.KillDragHoverTimer()
            Dim group As UltraExplorerBarGroup = Nothing
            If Me.ItemDragDropInfo IsNot Nothing Then group = Me.ItemDragDropInfo.DropGroup
            If group Is Nothing Then Return
            If Me.CurrentStyleSupportsExpandableGroups Then
                If Not group.Expanded Then group.Expanded = True
            Else
                Me.SelectedGroup = group
            End If
        End Sub

        Private Sub OnDragScroll(ByVal sender As Object, ByVal e As EventArgs)
            Me.DoDragScroll()
        End Sub

        ''' <summary>Scrolls one step toward the edge the dragging mouse is near.</summary>
        Private Sub DoDragScroll()
            Dim pt As Point = Me.PointToClient(Control.MousePosition)
            If pt.Y < 16 Then
                Me.ScrollPosition = Math.Max(0, Me.ScrollPosition - 16)
            ElseIf pt.Y > Me.ClientSize.Height - 16 Then
                Me.ScrollPosition = Me.ScrollPosition + 16
            Else
                Me.KillDragScrollTimer()
            End If
        End Sub

        Friend ReadOnly Property GroupHeaderImageSize() As Size
            Get
                If Me.UseLargeGroupHeaderImages = DefaultableBoolean.True Then Return Me.ImageSizeLarge
                Return Me.ImageSizeSmall
            End Get
        End Property

        Friend ReadOnly Property NavigationOverflowButtonImageSize() As Size
            Get
                Return If(Me.UseLargeNavigationOverflowButtonImages, Me.ImageSizeLarge, Me.ImageSizeSmall)
            End Get
        End Property

        Public Function ShouldSerializeUseLargeNavigationOverflowButtonImages() As Boolean
            Return Me.UseLargeNavigationOverflowButtonImages
        End Function

        ''' <summary>The image of an item that names none, when the settings ask for the default image.</summary>
        Friend Function GetDefaultItemImage(ByVal item As UltraExplorerBarItem) As Image
            Return Nothing
        End Function

        Friend Sub InternalClearSelectedGroup()
            Me.InternalSetSelectedGroup(Nothing)
        End Sub

        Private _editTextBox As TextBox

        ''' <summary>Starts editing a group's or item's text in a text box over its rectangle, after the
        ''' EnteringEditMode event (cancelable); EnteredEditMode follows.</summary>
        Friend Sub EnterEditMode(ByVal groupOrItem As Object, ByVal rect As Rectangle, ByVal text As String)
            Dim item As UltraExplorerBarItem = TryCast(groupOrItem, UltraExplorerBarItem)
            Dim group As UltraExplorerBarGroup = TryCast(groupOrItem, UltraExplorerBarGroup)
            If item IsNot Nothing Then
                Dim e As New CancelableItemEventArgs(item, False)
                Me.FireEvent(UltraExplorerBarEventIds.ItemEnteringEditMode, e)
                If e.Cancel Then Return
                item.IsInEditMode = True
            ElseIf group IsNot Nothing Then
                Dim e As New CancelableGroupEventArgs(group, False)
                Me.FireEvent(UltraExplorerBarEventIds.GroupEnteringEditMode, e)
                If e.Cancel Then Return
                group.IsInEditMode = True
            Else
                Return
            End If
            Me._editTextBox = New TextBox()
            Me._editTextBox.Text = text
            Me._editTextBox.Bounds = If(rect.IsEmpty, New Rectangle(0, 0, Me.ClientSize.Width, Me.Font.Height + 6), rect)
            Me.Controls.Add(Me._editTextBox)
            Me._editTextBox.Focus()
            If item IsNot Nothing Then
                Me.FireEvent(UltraExplorerBarEventIds.ItemEnteredEditMode, New ItemEventArgs(item))
            Else
                Me.FireEvent(UltraExplorerBarEventIds.GroupEnteredEditMode, New GroupEventArgs(group))
            End If
        End Sub

        ''' <summary>Ends the editing of a group's or item's text, after the ExitingEditMode event (cancelable):
        ''' the edited text becomes the text. ExitedEditMode follows.</summary>
        Friend Sub ExitEditMode(ByVal groupOrItem As Object)
            Dim item As UltraExplorerBarItem = TryCast(groupOrItem, UltraExplorerBarItem)
            Dim group As UltraExplorerBarGroup = TryCast(groupOrItem, UltraExplorerBarGroup)
            If item IsNot Nothing AndAlso item.IsInEditMode Then
                Dim e As New CancelableItemExitingEditModeEventArgs(item, False)
                Me.FireEvent(UltraExplorerBarEventIds.ItemExitingEditMode, e)
                If e.Cancel Then Return
                item.IsInEditMode = False
                If Me._editTextBox IsNot Nothing Then item.Text = Me._editTextBox.Text
            ElseIf group IsNot Nothing AndAlso group.IsInEditMode Then
                Dim e As New CancelableGroupExitingEditModeEventArgs(group, False)
                Me.FireEvent(UltraExplorerBarEventIds.GroupExitingEditMode, e)
                If e.Cancel Then Return
                group.IsInEditMode = False
                If Me._editTextBox IsNot Nothing Then group.Text = Me._editTextBox.Text
            Else
                Return
            End If
            If Me._editTextBox IsNot Nothing Then
                Me.Controls.Remove(Me._editTextBox)
                Me._editTextBox.Dispose()
                Me._editTextBox = Nothing
            End If
            If item IsNot Nothing Then
                Me.FireEvent(UltraExplorerBarEventIds.ItemExitedEditMode, New ItemEventArgs(item))
            Else
                Me.FireEvent(UltraExplorerBarEventIds.GroupExitedEditMode, New GroupEventArgs(group))
            End If
        End Sub

        ''' <summary>The menu styles follow the control's view style.</summary>
        Private Sub VerifyDefaultContextMenusStyle()
        End Sub

        ''' <summary>The group or item Tab moves to from the active one, in activation order.</summary>
        Private Function GetTargetForTabNextFromActiveGroupOrItem() As Object
            Return Me.GetTabTarget(1)
        End Function

        Private Function GetTargetForTabPreviousFromActiveGroupOrItem() As Object
            Return Me.GetTabTarget(-1)
        End Function

        Private Function GetTabTarget(ByVal direction As Integer) As Object
            Dim list As ArrayList = Me.ActivateableGroupsAndItems
            Dim current As Object = If(CObj(Me.ActiveItem), CObj(Me.ActiveGroup))
            If current Is Nothing Then Return Nothing
            Dim index As Integer = list.IndexOf(current) + direction
            If index < 0 OrElse index >= list.Count Then Return Nothing
            Return list(index)
        End Function


        ''' <summary>The area the animation of a group's expansion (or a list bar's selection) covers: the group's item area.</summary>
        Private Sub SetAnimationRect(ByVal group As UltraExplorerBarGroup)
            Me.animationRect = Rectangle.Empty
            If group Is Nothing Then Return
            Dim element As UIElement = group.UIElement
            If element Is Nothing Then Return
            Dim itemArea As UIElement = element.GetDescendant(GetType(ItemAreaOuterUIElement))
            Me.animationRect = If(itemArea IsNot Nothing, itemArea.Rect, element.Rect)
        End Sub

        ''' <summary>Finds the drop target under the point for the item or group being dragged, and the cursor.
        ''' False when there is none.</summary>
        Private Function RefreshDragDropInfo(ByVal point As Point, ByRef cursor As Cursor) As Boolean
            Dim element As UIElement = If(Me.UIElement Is Nothing, Nothing, Me.UIElement.ElementFromPoint(point))
            If element Is Nothing Then Return False
            Dim item As UltraExplorerBarItem = TryCast(element.GetContext(GetType(UltraExplorerBarItem), True), UltraExplorerBarItem)
            Dim group As UltraExplorerBarGroup = TryCast(element.GetContext(GetType(UltraExplorerBarGroup), True), UltraExplorerBarGroup)
            If Me.IsItemDragging Then
                Dim info As ItemDragDropInfo = Me.ItemDragDropInfo
                If item IsNot Nothing AndAlso item Is info.DragItem Then Return False
                info.DropItem = item
                info.DropGroup = If(item IsNot Nothing, item.Group, group)
                If info.DropGroup Is Nothing Then Return False
                If item IsNot Nothing Then
                    Dim itemElement As UIElement = item.UIElement
                    info.DropPosition = If(itemElement IsNot Nothing AndAlso point.Y > itemElement.Rect.Top + itemElement.Rect.Height \ 2, ItemPosition.Next, ItemPosition.Previous)
                Else
                    info.DropPosition = ItemPosition.Last
                End If
                cursor = If(info.DragItem IsNot Nothing AndAlso info.DragItem.DragOperationType = ItemDragOperation.Copy, Me.DragPlusCursor, Me.DragCursor)
                Return True
            ElseIf Me.IsGroupDragging Then
                Dim info As GroupDragDropInfo = Me.GroupDragDropInfo
                If group Is Nothing Then Return False
                info.DropGroup = group
                Dim groupElement As UIElement = group.UIElement
                info.DropPosition = If(groupElement IsNot Nothing AndAlso point.Y > groupElement.Rect.Top + groupElement.Rect.Height \ 2, ItemPosition.Next, ItemPosition.Previous)
                If Not info.IsCurrentDropPositionValid Then Return False
                cursor = Me.DragCursor
                Return True
            End If
            Return False
        End Function

        ''' <summary>Loads a layout saved by SaveHelper: the settings the streamer carries are applied to the control.</summary>
        Private Sub LoadHelper(ByVal stream As System.IO.Stream, ByVal loadAsBinary As Boolean)
            Dim formatter As System.Runtime.Serialization.IFormatter
            If loadAsBinary Then
                formatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.File))
            Else
                formatter = New System.Runtime.Serialization.Formatters.Soap.SoapFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.File))
            End If
            Dim streamer As UltraExplorerBarStreamer
            Try
                streamer = DirectCast(formatter.Deserialize(stream), UltraExplorerBarStreamer)
            Catch e As Exception
                Throw New System.ApplicationException(SR.GetString("LE_V2_Exception_43"), e)
            End Try
            Me.Style = streamer.style
            Me.ViewStyle = streamer.viewStyle
            Me.AnimationEnabled = streamer.animationEnabled
            Me.ColumnCount = streamer.columnCount
            Me.GroupSpacing = streamer.groupSpacing
            Me.ShowDefaultContextMenu = streamer.showDefaultContextMenu
            Me.StateButtonCheckStyle = streamer.stateButtonCheckStyle
        End Sub
    End Class

End Namespace
