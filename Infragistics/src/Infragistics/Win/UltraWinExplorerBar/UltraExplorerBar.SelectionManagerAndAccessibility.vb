' Connects the explorer bar to designer initialization and serialization callbacks, image list
' lookup, accessibility, and a selection manager that carries mouse-up and drag-and-drop. A drag
' runs in order: OnDragStart records the dragged item or group, fires a cancelable dragging event
' and fills ItemDragDropInfo or GroupDragDropInfo. OnDragMove re-resolves the drop target, fires
' the drag-over event and sets the cursor. OnDragEnd applies the move or copy, fires the dropped
' event and calls TerminateDragDropOperation. These share isInDragOperation and
' objectBeingDragged, and OnDragMove clears lastGroupOrItemToReceiveMouseDown so the mouse-up that
' ends a drag is not taken as a click.
#Region "Imports"

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Drawing.Text
Imports System.Runtime.InteropServices


Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom

Imports Infragistics.Shared.Serialization
Imports Infragistics.Shared
Imports Infragistics.Win

Imports System.Security
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports ArrayList = Infragistics.Shared.FastArrayList


#End Region ' Imports

Namespace Infragistics.Win.UltraWinExplorerBar

    Partial Public Class UltraExplorerBar
        Inherits UltraControlBase
        Implements IImageListProvider, _
                   ISupportInitialize, _
                   ICodeDomSerializableEX, _
                   Infragistics.Shared.Serialization.ICodeDomSerializable, _
                   Infragistics.Shared.IUltraLicensedComponent, _
                   ISelectionManager

	    #Region "Private Variables"

        ''' <summary>
        ''' The drag hover and drag scroll interval values are shared read-only fields rather than
        ''' constants, and the hover value is well over six times the scroll value.
        ''' </summary>
        Private Shared ReadOnly DRAG_HOVER_TIMER_INTERVAL As Integer = 1000
        Private Shared ReadOnly DRAG_SCROLL_TIMER_INTERVAL As Integer = 150
        Private Shared ReadOnly SCROLLBAR_SMALL_CHANGE As Integer = 16

        Friend Shared ReadOnly DEFAULT_NAVIGATION_CURRENT_GROUP_AREA_MIN_HEIGHT As Int32 = 100

        Friend Shared ReadOnly REG_KEY As String = "Software\Infragistics\UltraWinExplorerBar"

        ''' <summary>
        ''' Bases for three menu item ID ranges. If IDs are formed by adding an offset to a base,
        ''' the gaps between bases (900 above the group base, 1000 above the bumped group base)
        ''' limit how many offsets fit before one range runs into the next.
        ''' </summary>
        Friend Shared ReadOnly MENUITEM_ID_BASE As Integer = 999900
        Friend Shared ReadOnly GROUP_MENUITEM_ID_BASE As Integer = 999000
        Friend Shared ReadOnly BUMPED_GROUP_MENUITEM_ID_BASE As Integer = 998000

#End Region ' Private Variables

		#Region "Constants"

		' Public
		'
		#Region "Public"

		Friend Shared ReadOnly DRAG_SCROLL_AREA_HEIGHT As Int32 = 16

		#End Region ' Public




		' Events
		'
		#Region "Events"

		#Region "General"

		''' <summary>
		''' Each event key is a new Object instance. The keys carry no data and are told apart only
		''' by reference, so no two events can share a key.
		''' </summary>
		Private Shared ReadOnly EVENT_ACTIVEGROUPCHANGING As Object = New Object()
        Private Shared ReadOnly EVENT_ACTIVEGROUPCHANGED As Object = New Object()
        Private Shared ReadOnly EVENT_ACTIVEITEMCHANGING As Object = New Object()
        Private Shared ReadOnly EVENT_ACTIVEITEMCHANGED As Object = New Object()
        Private Shared ReadOnly EVENT_CONTEXTMENUINITIALIZING As Object = New Object()

        #End Region ' General

		#Region "Group"

        Private Shared ReadOnly EVENT_GROUPADDING As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPADDED As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPCLICK As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPCOLLAPSING As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPCOLLAPSED As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPDRAGGING As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPDRAGOVER As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPDROPPED As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPENTERINGEDITMODE As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPENTEREDEDITMODE As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPEXITINGEDITMODE As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPEXITEDEDITMODE As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPEXPANDING As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPEXPANDED As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPREMOVING As Object = New Object()
        Private Shared ReadOnly EVENT_GROUPREMOVED As Object = New Object()

        #End Region ' Group

		#Region "Item"

        Private Shared ReadOnly EVENT_ITEMADDING As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMADDED As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMCHECKSTATECHANGING As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMCHECKSTATECHANGED As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMCLICK As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMDOUBLECLICK As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMDRAGGING As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMDRAGOVER As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMDROPPED As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMENTERINGEDITMODE As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMENTEREDEDITMODE As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMEXITINGEDITMODE As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMEXITEDEDITMODE As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMREMOVING As Object = New Object()
        Private Shared ReadOnly EVENT_ITEMREMOVED As Object = New Object()

        #End Region ' Item

		#Region "SelectedGroup"

        Private Shared ReadOnly EVENT_SELECTEDGROUPCHANGING As Object = New Object()
        Private Shared ReadOnly EVENT_SELECTEDGROUPCHANGED As Object = New Object()

        #End Region ' SelectedGroup

		#Region "Editor"

        ''' <summary>
        ''' The editor key events get their own instances, so they never collide with the control's
        ''' own event keys, even though all of them are plain Objects.
        ''' </summary>
        Private Shared ReadOnly EDITOR_EVENT_KEYDOWN As Object = New Object()
        Private Shared ReadOnly EDITOR_EVENT_KEYPRESS As Object = New Object()
        Private Shared ReadOnly EDITOR_EVENT_KEYUP As Object = New Object()

        #End Region ' Editor

        #Region "Navigation Pane"

        ''' <summary>
        ''' Keys for navigation pane events, created the same way as the general event keys.
        ''' </summary>
        Private Shared ReadOnly EVENT_NAVIGATIONCONTEXTMENUINITIALIZING As Object = New Object()
        Private Shared ReadOnly EVENT_NAVIGATIONOPTIONSDIALOGDISPLAYING As Object = New Object()
        Private Shared ReadOnly EVENT_OPENINNEWWINDOW As Object = New Object()

        #End Region ' Navigation Pane

        #End Region ' Events

		#End Region ' Constants

		#Region "Properties"

#Region "ScrollPosition"

	''' <summary>
	''' The handler delegate is created on first access and cached in _scrollValueChangedHandler, so
	''' every later access returns that same delegate instance.
	''' </summary>
	Protected ReadOnly Property ScrollValueChangedHandler() As EventHandler
		Get
			If Me._scrollValueChangedHandler Is Nothing Then
				Me._scrollValueChangedHandler = New EventHandler(AddressOf OnScrollValueChanged)
			End If
			Return Me._scrollValueChangedHandler
		End Get
	End Property

	Protected Sub OnScrollValueChanged(ByVal sender As Object, ByVal args As EventArgs)
	End Sub

	''' <summary>
	''' The scroll event's new value goes straight into ScrollPosition. Any clamping or relayout is
	''' left to that property's setter.
	''' </summary>
	Protected Sub OnScroll(ByVal sender As Object, ByVal args As ScrollEventArgs)
		Me.ScrollPosition = args.NewValue
	End Sub

#End Region ' ScrollPosition

		#End Region ' Properties

		#Region "Methods"

#Region "ISupportInitialize Methods"

        #Region "BeginInit"

        ''' <summary>
        ''' The initializing flag is set before OnBeginInit runs, so overrides and other members
        ''' called during initialization already see the control as initializing.
        ''' </summary>
        Private Sub System_ComponentModel_ISupportInitialize_BeginInit() Implements ISupportInitialize.BeginInit
            Me._isInitializing = True
            Me.OnBeginInit()
        End Sub ' BeginInit

        #End Region ' BeginInit

        #Region "EndInit"

        Private Sub System_ComponentModel_ISupportInitialize_EndInit() Implements ISupportInitialize.EndInit

			' The flag is cleared first, so the group and designer work below, and OnEndInit, run
			' with the control no longer treated as initializing.
			Me._isInitializing = False
            ' Each group's container control is set up only once batch initialization ends, when
            ' the full Groups collection has been loaded.
            For Each group As UltraExplorerBarGroup In Me.Groups
                group.InitializeContainerControl()
            Next group
            ' Designer verbs are enabled or disabled only at design time, because the context menu
            ' manager's verbs matter only to the designer.
            If Me.DesignMode = True Then
                Me.ContextMenuManager.SetVerbsEnabledStatus()
            End If

            Me.VerifySelectableControlStyleSetting()

            ' When the control is inherited as read-only in the designer, Margins is forced to
            ' serialize. For any other inheritance level, or no inheritance attribute at all,
            ' ForceSerialization is set to False.
            If Me.DesignMode Then
                Dim ip As InheritanceAttribute = Utilities.GetInheritanceAttribute(Me)
                Me.Margins.ForceSerialization = ip IsNot Nothing AndAlso ip.InheritanceLevel = InheritanceLevel.InheritedReadOnly
            End If

            ' OnEndInit is called last so that handlers see groups, verbs and margins already
            ' finalized.
            Me.OnEndInit()
        End Sub ' EndInit

        #End Region ' EndInit

#Region "AfterDeserialize"

        Private Sub System_ComponentModel_Design_ISupportCodeDomSerialization_AfterDeserialize(ByVal manager As System.ComponentModel.Design.Serialization.IDesignerSerializationManager) Implements Infragistics.Shared.Serialization.ICodeDomSerializable.AfterDeserialize
        End Sub

        ' Hook up the deserialized items.
        Private Sub System_ComponentModel_Design_ICodeDomSerializationEX_AfterDeserializationCompleted(ByVal manager As System.ComponentModel.Design.Serialization.IDesignerSerializationManager) Implements Infragistics.Shared.Serialization.ICodeDomSerializableEX.AfterDeserializationCompleted
            ' The runtime type of the serialization manager is compared by full name. Deserialized
            ' objects are hooked up only when that manager is the designer's undo manager, and
            ' other deserializations leave them as they are.
            If (Type.GetTypeFromHandle(Type.GetTypeHandle(manager)).FullName = "Microsoft.VisualStudio.Designer.Serialization.UndoManager") Then
                Me.HookupDeserializedObjects()
            End If
        End Sub

#End Region ' AfterDeserialize

#Region "BeforeSerialize"

        Private Sub System_ComponentModel_Design_ISupportCodeDomSerialization_BeforeSerialize(ByVal serializationInfo As Infragistics.Shared.Serialization.CodeDomSerializationInfo) Implements Infragistics.Shared.Serialization.ICodeDomSerializable.BeforeSerialize
        End Sub

#End Region ' BeforeSerialize

#Region "AfterSerialize"

        Private Sub System_ComponentModel_Design_ISupportCodeDomSerialization_AfterSerialize(ByVal serializationInfo As Infragistics.Shared.Serialization.CodeDomSerializationInfo) Implements Infragistics.Shared.Serialization.ICodeDomSerializable.AfterSerialize
        End Sub

        Private Sub System_ComponentModel_Design_ICodeDomSerializationEX_AfterSerializationCompleted(ByVal manager As System.ComponentModel.Design.Serialization.IDesignerSerializationManager) Implements Infragistics.Shared.Serialization.ICodeDomSerializableEX.AfterSerializationCompleted
        End Sub

#End Region ' AfterSerialize

#End Region ' ISupportInitialize Methods

#Region "Infragistics.Shared.IUltraLicensedComponent.License"

        Private ReadOnly Property System_Windows_Forms_ISupportLicense_License() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
            Get
                ' The licensed-component interface exposes the control's license field as is,
                ' without validating it here.
                Return Me.license
            End Get
        End Property

#End Region ' Infragistics.Shared.IUltraLicensedComponent.License

#Region "IImageListProvider Methods and Properties"

        Private ReadOnly Property System_Drawing_ImageList() As System.Windows.Forms.ImageList Implements IImageListProvider.ImageList
            Get
                ' The small image list wins only when it exists and holds at least one image. An
                ' empty or missing small list falls through to the large list, which may itself be
                ' Nothing. For example, a small list with 0 images and a large list with 5 images
                ' yields the large list.
                If Not Me.imageListSmall Is Nothing AndAlso Me.imageListSmall.Images.Count > 0 Then
                    Return Me.imageListSmall
                End If

                Return Me.imageListLarge
            End Get
        End Property

#End Region ' IImageListProvider Methods and Properties

#Region "ISelectionManager Methods and Properties"

        ''' <summary>
        ''' Horizontal drag scrolling is never requested. The ByRef timer interval is left
        ''' untouched, and the horizontal scroll call below does nothing.
        ''' </summary>
        Private Function System_DoesDragNeedScrollHorizontal(ByVal mouseLocation As System.Drawing.Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollHorizontal
            Return False
        End Function ' DoesDragNeedScrollHorizontal

        Private Sub System_DoDragScrollHorizontal(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollHorizontal
        End Sub ' DoDragScrollHorizontal

        Private Sub System_OnMouseUp(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnMouseUp
            ' The mouse message coordinates are hit-tested against both groups and items. An item
            ' hit takes priority over the group that contains it.
            Dim pt As Point = New Point(msginfo.X, msginfo.Y)

            Dim group As UltraExplorerBarGroup = Me.GroupFromPoint(pt)
            Dim item As UltraExplorerBarItem = Me.ItemFromPoint(pt)

            ' If we started a drag operation, return
            '
            If Not Me.lastGroupOrItemToReceiveMouseDown Is Nothing Then
                If Not item Is Nothing Then
                    ' If they release over a different item, just set the state back to normal
                    '
                    Dim itemWithMouseDown As UltraExplorerBarItem = TryCast(Me.lastGroupOrItemToReceiveMouseDown, UltraExplorerBarItem)

                    ' The TryCast yields Nothing when the press was on a group, so releasing over
                    ' an item after pressing a group header never clicks the item.
                    If item Is itemWithMouseDown Then
                        ' Within the same item, the point must also fall inside the item's click
                        ' area. A release elsewhere on the item only drops the pressed state.
                        If item.IsPointInClickArea(pt) Then
                            item.DoClick()

                            Dim itemElement As ItemUIElementBase = item.UIElement
                            If Not itemElement Is Nothing Then
                                ' Marking child elements dirty redraws the item, so its pressed
                                ' look is cleared whether or not DoClick changed anything.
                                itemElement.DirtyChildElements(True)
                            End If
                        End If
                    End If
                Else

                    ' With no item under the pointer, the release is checked against the group
                    ' header. The group's UI element is needed to find the header element among
                    ' its descendants.
                    Dim groupElement As UIElement = UltraExplorerBarUtility.GetGroupUIElement(group)

                    ' If they release over a different group, just set the state back to normal
                    '
                    If Not group Is Nothing AndAlso Not groupElement Is Nothing Then
                        Dim groupWithMouseDown As UltraExplorerBarGroup = TryCast(Me.lastGroupOrItemToReceiveMouseDown, UltraExplorerBarGroup)

                        If group Is groupWithMouseDown Then
                            Dim header As UltraExplorerBarGroupHeaderUIElement = TryCast(groupElement.GetDescendant(GetType(UltraExplorerBarGroupHeaderUIElement)), UltraExplorerBarGroupHeaderUIElement)

                            If Not header Is Nothing Then
                                ' Only a release inside the header rectangle restores the header's
                                ' button state from its header state and triggers a header click.
                                If header.Rect.Contains(pt) Then
                                    header.ButtonState = header.HeaderState
                                    header.DirtyChildElements(True)

                                    ' With animation enabled, the control repaints at once, so the
                                    ' restored header appears before the header click starts any
                                    ' expand or collapse animation.
                                    If Me.AnimationEnabledResolved Then
                                        Update()
                                    End If

                                    ' Don't toggle the expansion of the group if the mouse is over the
                                    ' expansion indicator, so that the group is not toggled twice.
                                    Dim callDoHeaderClick As Boolean = True

                                    ' In the toolbox style, a left-button release on the expansion
                                    ' indicator is skipped here so the group is not toggled a
                                    ' second time. Other buttons and other styles always reach
                                    ' DoHeaderClick.
                                    If Me.IsVisualStudio2005ToolboxStyle AndAlso (msginfo.Buttons And System.Windows.Forms.MouseButtons.Left) = System.Windows.Forms.MouseButtons.Left AndAlso Not Me.UIElement Is Nothing Then
                                        Dim element As Infragistics.Win.UIElement = Me.UIElement.ElementFromPoint(pt)
                                        If TypeOf element Is GroupExpansionIndicatorUIElement Then
                                            callDoHeaderClick = False
                                        End If
                                    End If

                                    If callDoHeaderClick Then
                                        group.DoHeaderClick()
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' The mouse-down target is cleared on every path through this branch, so the next
                ' mouse-up starts with no recorded press.
                Me.lastGroupOrItemToReceiveMouseDown = Nothing
                Return
            End If

            ' When no press was recorded, for example after OnDragMove cleared it, a release over
            ' a group header only restores the header's visual state and fires no click.
            If Not group Is Nothing Then
                Dim header As UltraExplorerBarGroupHeaderUIElement = group.UltraExplorerBarGroupHeaderUIElement

                If Not header Is Nothing Then
                    If header.Rect.Contains(pt) Then
                        header.ButtonState = header.HeaderState
                    End If
                End If
            End If
        End Sub

        Private Function System_ISelectionManager_GetControl() As Control Implements ISelectionManager.GetControl
            ' The selection framework gets the explorer bar itself as the control it works
            ' against.
            Return Me
        End Function ' GetControl

        ''' <summary>
        ''' Unselect, select and the range variants all report success without recording anything,
        ''' so this interface keeps no selected set for the explorer bar.
        ''' </summary>
        Private Function System_ISelectionManager_UnselectItem(ByVal item As ISelectableItem, ByVal forceToggle As Boolean) As Boolean Implements ISelectionManager.UnselectItem
            Return True
        End Function ' UnselectItem

        ''' <summary>
        ''' No nearest item is offered for any point or item.
        ''' </summary>
        Private Function System_ISelectionManager_ItemNearestPoint(ByVal point As Point, ByVal item As ISelectableItem) As ISelectableItem Implements ISelectionManager.ItemNearestPoint
            Return Nothing
        End Function ' ItemNearestPoint

        ''' <summary>
        ''' Any item counts as selectable with the current selection, and a maximum selection count
        ''' is never reported as exceeded.
        ''' </summary>
        Private Function System_ISelectionManager_IsItemSelectableWithCurrentSelection(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.IsItemSelectableWithCurrentSelection
            Return True
        End Function ' IsItemSelectableWithCurrentSelection

        Private Function System_ISelectionManager_SelectItem(ByVal item As ISelectableItem, ByVal forceToggle As Boolean) As Boolean Implements ISelectionManager.SelectItem
            Return True
        End Function ' SelectItem

        Private Sub System_ISelectionManager_ClearInitialSelection() Implements ISelectionManager.ClearInitialSelection
        End Sub

        Private Sub System_ISelectionManager_TranslateItem(ByRef item As ISelectableItem) Implements ISelectionManager.TranslateItem
        End Sub ' TranslateItem


        ''' <summary>
        ''' No pivot item is returned, and setting a pivot or initial selection does nothing.
        ''' </summary>
        Private Function System_ISelectionManager_GetPivotItem(ByVal item As ISelectableItem) As ISelectableItem Implements ISelectionManager.GetPivotItem
            Return Nothing
        End Function ' GetPivotItem

        Private Sub System_ISelectionManager_EnterSnakingMode(ByVal item As ISelectableItem) Implements ISelectionManager.EnterSnakingMode
        End Sub ' EnterSnakingMode

        Private Function System_ISelectionManager_SelectRange(ByVal item As ISelectableItem, ByVal forceToggle As Boolean) As Boolean Implements ISelectionManager.SelectRange
            Return True
        End Function ' SelectRange

        ''' <summary>
        ''' Unlike the selection calls, activation through this interface reports failure for every
        ''' item.
        ''' </summary>
        Private Function System_ISelectionManager_ActivateItem(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.ActivateItem
            Return False
        End Function

        ''' <summary>
        ''' Every item gets the single-selection strategy, whatever its type.
        ''' </summary>
        Private Function System_ISelectionManager_GetSelectionStrategy(ByVal item As ISelectableItem) As ISelectionStrategy Implements ISelectionManager.GetSelectionStrategy
            Return Me.SelectionStrategySingle
        End Function ' GetSelectionStrategy


        Private Function System_ISelectionManager_UnselectRange(ByVal item As ISelectableItem, ByVal forceToggle As Boolean) As Boolean Implements ISelectionManager.UnselectRange
            Return True
        End Function ' UnselectRange

        Private Sub System_ISelectionManager_SetInitialSelection(ByVal item As ISelectableItem) Implements ISelectionManager.SetInitialSelection
        End Sub ' SetInitialSelection

        Private Sub System_ISelectionManager_SetPivotItem(ByVal item As ISelectableItem, ByVal isRangeSelect As Boolean) Implements ISelectionManager.SetPivotItem
        End Sub ' SetPivotItem

        Private Sub System_DoDragScrollVertical(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollVertical
        End Sub ' DoDragScrollVertical

        Private Function System_OnDragStart(ByVal dragObject As ISelectableItem, ByVal mousePosition As Point) As Boolean Implements ISelectionManager.OnDragStart
            ' The drag flag and dragged object are set before the cancelable events fire. A cancel
            ' then relies on TerminateDragDropOperation to undo them.
            Me.isInDragOperation = True
            objectBeingDragged = dragObject

            ' Only one of these casts can succeed. A dragged object that is neither an item nor a
            ' group fires no event and sets up no drag info.
            Dim item As UltraExplorerBarItem = TryCast(objectBeingDragged, UltraExplorerBarItem)
            Dim group As UltraExplorerBarGroup = TryCast(objectBeingDragged, UltraExplorerBarGroup)

            If Not item Is Nothing Then
                Dim e As New CancelableItemEventArgs(item, False)

                Me.FireEvent(UltraExplorerBarEventIds.ItemDragging, e)
                ' A handler that sets Cancel ends the drag right away. The method still returns
                ' True, as it does on every path.
                If e.Cancel = True Then
                    Me.TerminateDragDropOperation()
                    Return True
                End If
            Else
                If Not group Is Nothing Then
                    Dim e As New CancelableGroupEventArgs(group, False)

                    Me.FireEvent(UltraExplorerBarEventIds.GroupDragging, e)
                    If e.Cancel = True Then
                        Me.TerminateDragDropOperation()
                        Return True
                    End If
                End If
            End If

            ' If IsDragging is not set by this point, the drag info, cursor and scroll timer are
            ' left unset and the method returns early.
            If Me.IsDragging = False Then
                Return True
            End If

            If Not item Is Nothing Then
                ' Item drags clear any leftover group drag info, and group drags clear any
                ' leftover item drag info, so OnDragMove and OnDragEnd see only one active kind.
                Me.GroupDragDropInfo.Reset()

                Dim operationType As ItemDragOperation = item.DragOperationType
                ' The cursor changes only for Copy or Move. For any other operation type the
                ' cursor stays as it was, yet DragAction below still becomes Copy, because only
                ' Move maps to Move.
                If operationType = ItemDragOperation.Copy Then
                    Cursor.Current = Me.DragPlusCursor
                ElseIf operationType = ItemDragOperation.Move Then
                    Cursor.Current = Me.DragCursor
                End If

                Me.ItemDragDropInfo.DragItem = item
                Me.ItemDragDropInfo.DragAction = If(operationType = ItemDragOperation.Move, ItemDragAction.Move, ItemDragAction.Copy)
            Else
                If Not group Is Nothing Then
                    Me.ItemDragDropInfo.Reset()
                    Cursor.Current = Me.DragCursor
                    Me.GroupDragDropInfo.DragGroup = group
                End If
            End If

            ' The scroll timer is killed before being started, so repeated drag starts never leave
            ' two scroll timers running.
            KillDragScrollTimer()
            StartDragScrollTimer()

            Return True
        End Function ' OnDragStart

        Private Sub System_OnDragMove(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnDragMove
            ' Moves that arrive without a drag begun in OnDragStart are ignored.
            If Not Me.isInDragOperation Then
                Return
            End If

            ' Restarting the hover timer on every move means it can run its full interval only
            ' once the pointer stops producing moves.
            KillDragHoverTimer()
            StartDragHoverTimer()

            ' Clearing the mouse-down target here keeps the mouse-up that ends the drag from being
            ' treated as a click in OnMouseUp.
            Me.lastGroupOrItemToReceiveMouseDown = Nothing
            Dim mousePosition As Point = New Point(msginfo.X, msginfo.Y)

            ' The cursor starts as No and is upgraded only when a valid drop target and the
            ' drag-over handler allow it.
            Dim newCursor As Cursor = Cursors.No
            Dim item As UltraExplorerBarItem = TryCast(objectBeingDragged, UltraExplorerBarItem)
            Dim group As UltraExplorerBarGroup = TryCast(objectBeingDragged, UltraExplorerBarGroup)

            ' Scrolling happens before the drop target is resolved, so the target is computed
            ' against the scrolled layout.
            Me.DoDragScroll()

            ' When RefreshDragDropInfo reports failure, the cursor is applied and the drag-over
            ' event is skipped for this move.
            If Me.RefreshDragDropInfo(mousePosition, newCursor) = False Then
                Cursor.Current = newCursor
                Return
            End If

            If Not item Is Nothing Then
                ' The drag-over event fires only when there is a target: either an item to drop
                ' beside or a group to drop into. With neither, the cursor stays No.
                If Not Me.ItemDragDropInfo.DropItem Is Nothing OrElse Not Me.ItemDragDropInfo.DropGroup Is Nothing Then
                    ' The group passed to the event is the drop item's group when there is a drop
                    ' item, otherwise the drop group itself.
                    Dim dropGroupForDragEvent As UltraExplorerBarGroup = If(Not Me.ItemDragDropInfo.DropItem Is Nothing, Me.ItemDragDropInfo.DropItem.Group, Me.ItemDragDropInfo.DropGroup)

                    ' The style match compares the dragged item's resolved style with the target
                    ' group's default item style. Any explicit non-Default style on the item
                    ' forces True, so an item with its own style always reports a match.
                    Dim styleSameAsGroup As Boolean = (Me.ItemDragDropInfo.DragItem.SettingsResolved.Style = dropGroupForDragEvent.DefaultItemStyle)

                    If Me.ItemDragDropInfo.DragItem.Settings.Style <> ItemStyle.Default Then
                        styleSameAsGroup = True
                    End If

                    Dim dragAction As ItemDragAction = If(item.DragOperationType = ItemDragOperation.Move, ItemDragAction.Move, ItemDragAction.Copy)

                    ' No starting cursor is passed to the handler, so a non-Nothing DragCursor
                    ' afterwards always means the handler chose one.
                    Dim initialDragCursor As Cursor = Nothing
                    Dim screenPosition As Point = Me.PointToScreen(mousePosition)

                    ' Fire ItemDragOver
                    Dim e As New ItemDragOverEventArgs(item, styleSameAsGroup, dragAction, initialDragCursor, screenPosition, dropGroupForDragEvent)

                    Me.FireEvent(UltraExplorerBarEventIds.ItemDragOver, e)
                    If Not e.DragCursor Is Nothing Then
                        newCursor = e.DragCursor
                    End If

                    ' When the drop is refused, both drop targets are cleared, so OnDragEnd will
                    ' neither move nor copy the item. A cursor from the handler still takes
                    ' precedence over No.
                    If Not e.AllowDrop Then
                        ' If the client told us not to allow the drop, set dropItem and dropGroup to null
                        '
                        Me.ItemDragDropInfo.DropItem = Nothing
                        Me.ItemDragDropInfo.DropGroup = Nothing

                        ' If the client didn't specify a cursor, set newCursor to Cursor.No
                        '	
                        If e.DragCursor Is Nothing Then
                            newCursor = Cursors.No
                        End If
                    End If

                    ' The handler may switch between Move and Copy. OnDragEnd acts on the action
                    ' stored here, not on the item's DragOperationType.
                    Me.ItemDragDropInfo.DragAction = e.DragAction

                    ' Without a handler cursor, the cursor follows the outcome. For example, an
                    ' allowed Copy shows the plus cursor, an allowed Move shows the drag cursor,
                    ' and a cleared target shows No.
                    If e.DragCursor Is Nothing Then
                        If Me.ItemDragDropInfo.DropItem Is Nothing AndAlso Me.ItemDragDropInfo.DropGroup Is Nothing Then
                            newCursor = Cursors.No
                        ElseIf e.DragAction = ItemDragAction.Copy Then
                            newCursor = Me.DragPlusCursor
                        ElseIf e.DragAction = ItemDragAction.Move Then
                            newCursor = Me.DragCursor
                        End If
                    End If
                End If
                Cursor.Current = newCursor
                ' The whole element tree is marked dirty on each move, so drop indicators are
                ' redrawn at the new target.
                Me.UIElement.DirtyChildElements(True)
            Else

                If Not group Is Nothing Then
                    ' For group drags, the default cursor becomes the drag cursor only when a drop
                    ' group exists. Otherwise it stays No and no event fires.
                    If Not Me.GroupDragDropInfo.DropGroup Is Nothing Then
                        newCursor = Me.DragCursor
                        Dim allowDrop As Boolean = True
                        Dim initialDragCursor As Cursor = Nothing
                        Dim screenPosition As Point = Me.PointToScreen(mousePosition)

                        ' Fire GroupDragOver
                        Dim dropPosition As GroupDropPosition

                        ' Next and Last map to After, and every other position, including First
                        ' and Previous, maps to Before.
                        If Me.GroupDragDropInfo.DropPosition = ItemPosition.Next OrElse Me.GroupDragDropInfo.DropPosition = ItemPosition.Last Then
                            dropPosition = GroupDropPosition.After
                        Else
                            dropPosition = GroupDropPosition.Before
                        End If

                        Dim e As New GroupDragOverEventArgs(group, allowDrop, initialDragCursor, Me.GroupDragDropInfo.DropGroup, dropPosition, screenPosition)

                        Me.FireEvent(UltraExplorerBarEventIds.GroupDragOver, e)
                        If e.DragCursor Is Nothing = False Then
                            newCursor = e.DragCursor
                        End If

                        ' A refused group drop clears DropGroup, so OnDragEnd skips the
                        ' reposition. A handler cursor still replaces the No cursor.
                        If e.AllowDrop = False Then
                            Me.GroupDragDropInfo.DropGroup = Nothing

                            ' If the client didn't specify a cursor, set newCursor to Cursor.No
                            '	
                            If e.DragCursor Is Nothing Then
                                newCursor = Cursors.No
                            End If
                        End If
                    End If
                    Cursor.Current = newCursor
                    Me.UIElement.DirtyChildElements(True)
                End If
            End If
        End Sub ' OnDragMove

        Private Sub System_OnDragEnd(ByVal cancelled As Boolean) Implements ISelectionManager.OnDragEnd
            ' OnDragEnd does nothing unless OnDragStart began a drag. Both timers are stopped
            ' before any drop work so no scroll or hover tick fires mid-drop.
            If Me.isInDragOperation = False Then
                Return
            End If

            KillDragHoverTimer()
            KillDragScrollTimer()

            ' A cancelled drag applies no changes and goes straight to TerminateDragDropOperation.
            If cancelled = False Then
                Try
                    ' IsBeingRepositioned is set on the item when an item drag is active,
                    ' otherwise on the group, and the Finally block clears the same object again
                    ' even if a drop step throws.
                    If Not Me.ItemDragDropInfo Is Nothing AndAlso Not Me.ItemDragDropInfo.DragItem Is Nothing Then
                        Me.ItemDragDropInfo.DragItem.IsBeingRepositioned = True
                    ElseIf Not Me.GroupDragDropInfo Is Nothing AndAlso Not Me.GroupDragDropInfo.DragGroup Is Nothing Then
                        Me.GroupDragDropInfo.DragGroup.IsBeingRepositioned = True
                    End If

                    If TypeOf objectBeingDragged Is UltraExplorerBarItem Then
                        ' An item drop needs a drop item or a drop group. Both are Nothing when
                        ' OnDragMove refused the drop, and then nothing changes and ItemDropped
                        ' does not fire.
                        If Not Me.ItemDragDropInfo.DropItem Is Nothing OrElse Not Me.ItemDragDropInfo.DropGroup Is Nothing Then
                            ' The source group is captured before any change, because a move can
                            ' take the item out of it, and ItemDropped reports this original
                            ' group.
                            Dim dragGroup As UltraExplorerBarGroup = Me.ItemDragDropInfo.DragItem.Group

                            If Not Me.ItemDragDropInfo.DropItem Is Nothing Then
                                ' Reposition the item
                                '
                                If Me.ItemDragDropInfo.DragAction = ItemDragAction.Move Then
                                    ' A move onto an item repositions the existing instance beside
                                    ' the drop item, then scrolls the drop item into view.
                                    Me.ItemDragDropInfo.DragItem.Reposition(Me.ItemDragDropInfo.DropItem, Me.ItemDragDropInfo.DropPosition)

                                    Me.ItemDragDropInfo.DropItem.EnsureItemInView(False)

                                ElseIf Me.ItemDragDropInfo.DragAction = ItemDragAction.Copy Then
                                    ' Make sure the DropGroup is valid
                                    '
                                    If Me.ItemDragDropInfo.DropItem.Group Is Nothing Then Return

                                    ' A copy onto an item inserts a clone, so the original stays
                                    ' where it was.
                                    Dim dragItemClone As UltraExplorerBarItem = Me.ItemDragDropInfo.DragItem.Clone()
                                    Select Case Me.ItemDragDropInfo.DropPosition
                                        Case ItemPosition.First

                                            Me.ItemDragDropInfo.DropItem.Group.Items.Insert(0, dragItemClone)

                                        Case ItemPosition.Last

                                            Me.ItemDragDropInfo.DropItem.Group.Items.Add(dragItemClone)

                                        Case ItemPosition.Next
                                            ' Next after the last item appends. Otherwise the
                                            ' clone goes one past the drop item. For example, with
                                            ' the drop item at index 2 of 5 the clone is inserted
                                            ' at 3, and with it at index 4 of 5 the clone is
                                            ' appended.
                                            If Me.ItemDragDropInfo.DropItem.Index = Me.ItemDragDropInfo.DropItem.Group.Items.Count - 1 OrElse Me.ItemDragDropInfo.DropItem.Group.Items.Count = 0 Then
                                                Me.ItemDragDropInfo.DropItem.Group.Items.Add(dragItemClone)
                                            Else
                                                Me.ItemDragDropInfo.DropItem.Group.Items.Insert(Me.ItemDragDropInfo.DropItem.Index + 1, dragItemClone)
                                            End If

                                        Case ItemPosition.Previous

                                            ' Inserting at the drop item's own index places the
                                            ' clone before it and pushes the drop item down one
                                            ' place.
                                            Me.ItemDragDropInfo.DropItem.Group.Items.Insert(Me.ItemDragDropInfo.DropItem.Index, dragItemClone)
                                    End Select

                                    dragItemClone.EnsureItemInView(False)
                                End If

                            ElseIf Not Me.ItemDragDropInfo.DropGroup Is Nothing Then
                                ' If the drag action is to move, remove the item from its group
                                If Me.ItemDragDropInfo.DragAction = ItemDragAction.Move Then
                                    dragGroup.Items.Remove(Me.ItemDragDropInfo.DragItem)
                                End If

                                ' Add the item to its new group
                                '
                                Dim dragItemCopy As UltraExplorerBarItem

                                If Me.ItemDragDropInfo.DragAction = ItemDragAction.Move Then
                                    dragItemCopy = Me.ItemDragDropInfo.DragItem
                                Else
                                    ' A copy onto a group appends a clone, and the source group
                                    ' keeps the original.
                                    dragItemCopy = Me.ItemDragDropInfo.DragItem.Clone()
                                End If

                                Me.ItemDragDropInfo.DropGroup.Items.Add(dragItemCopy)
                            End If

                            ' Fire ItemDropped
                            '
                            Dim dragActionForEventArgs As ItemDragAction = Me.ItemDragDropInfo.DragAction
                            ' ItemDropped always carries the original dragged item, even for a
                            ' copy, together with the stored drag action and the source group.
                            Dim e As New ItemDroppedEventArgs(Me.ItemDragDropInfo.DragItem, dragActionForEventArgs, dragGroup)
                            Me.FireEvent(UltraExplorerBarEventIds.ItemDropped, e)

                            ' Mark the group positions dirty so the proper layout is computed.
                            '
                            Me.VisibleGroupsManager.GroupPositionsDirty = True
                            Me.VisibleGroupsManager.VerifyVisibleGroups()
                            Me.UIElement.DirtyChildElements(True)
                        End If
                    ElseIf TypeOf objectBeingDragged Is UltraExplorerBarGroup Then
                        If Not Me.GroupDragDropInfo.DropGroup Is Nothing Then
                            ' Reposition the group
                            '
                            Dim oldPosition As Int32 = Me.GroupDragDropInfo.DragGroup.Index

                            ' The drop position is resolved against the list without the dragged
                            ' group. For example, with A,B,C,D, dragging A to Next of C gives
                            ' B,C,D after removal, C is at index 1, so A is inserted at 2 to give
                            ' B,C,A,D.
                            Me.Groups.Remove(Me.GroupDragDropInfo.DragGroup)

                            Select Case Me.GroupDragDropInfo.DropPosition
                                Case ItemPosition.First
                                    Me.Groups.Insert(0, Me.GroupDragDropInfo.DragGroup)

                                Case ItemPosition.Last
                                    Me.Groups.Add(Me.GroupDragDropInfo.DragGroup)

                                Case ItemPosition.Next
                                    Dim dropGroupIndex As Int32 = Me.GroupDragDropInfo.DropGroup.Index

                                    ' When the drop group is now the last group, Next appends
                                    ' instead of inserting past the end.
                                    If dropGroupIndex = Me.Groups.Count - 1 Then
                                        Me.Groups.Add(Me.GroupDragDropInfo.DragGroup)
                                    Else
                                        Me.Groups.Insert(dropGroupIndex + 1, Me.GroupDragDropInfo.DragGroup)
                                    End If

                                Case ItemPosition.Previous
                                    ' Previous inserts at the drop group's current index, which
                                    ' places the dragged group directly before it.
                                    Me.Groups.Insert(Me.GroupDragDropInfo.DropGroup.Index, Me.GroupDragDropInfo.DragGroup)

                            End Select

                            ' Fire GroupDropped
                            '
                            Me.GroupDragDropInfo.DragGroup.EnsureGroupInView()
                            Dim e As New GroupDroppedEventArgs(Me.GroupDragDropInfo.DragGroup, oldPosition)
                            Me.FireEvent(UltraExplorerBarEventIds.GroupDropped, e)

                        End If
                    End If
                Finally
                    If Not Me.ItemDragDropInfo Is Nothing AndAlso Not Me.ItemDragDropInfo.DragItem Is Nothing Then
                        Me.ItemDragDropInfo.DragItem.IsBeingRepositioned = False
                    ElseIf Not Me.GroupDragDropInfo Is Nothing AndAlso Not Me.GroupDragDropInfo.DragGroup Is Nothing Then
                        Me.GroupDragDropInfo.DragGroup.IsBeingRepositioned = False
                    End If
                End Try
            End If

            ' The drag state is torn down on both cancelled and completed drops.
            Me.TerminateDragDropOperation()
        End Sub ' OnDragEnd

        Private Function System_ISelectionManager_IsMaxSelectedItemsExceeded(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.IsMaxSelectedItemsExceeded
            ' The maximum selected item count is never reported as exceeded.
            Return False
        End Function ' IsMaxSelectedItemsExceeded

        Private Function System_DoesDragNeedScrollVertical(ByVal mouseLocation As Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollVertical
            ' Vertical drag scrolling is never requested through this query. OnDragMove calls
            ' DoDragScroll itself instead.
            Return False
        End Function ' DoesDragNeedScrollVertical

#End Region '   ISelectionManager Methods and Properties

#Region "Infragistics Internal"

        Friend Function GetLastNavigationGroupWithHeader() As UltraExplorerBarGroup

            ' Outside the navigation pane style there is no split between header groups and
            ' overflow, so Nothing is returned.
            If Me.Style <> UltraExplorerBarStyle.OutlookNavigationPane Then
                Return Nothing
            End If

            ' Make sure there is at least 1 group with a header
            '	in the current group layout area
            '
            If Me.Metrics.NavigationPane.NavigationGroupHeaderCount = 0 Then
                Return Nothing
            End If

            ' The search starts at the visible group at index NavigationGroupHeaderCount - 1 and
            ' walks backwards past groups whose header is hidden. For example, with a count of 3
            ' it checks visible index 2, then 1, then 0, and returns Nothing if all three hide
            ' their headers.
            Dim itemIndex As Integer = Me.Metrics.NavigationPane.NavigationGroupHeaderCount - 1
            Dim lastGroupWithHeader As UltraExplorerBarGroup = Me.VisibleGroups(itemIndex)

            ' Get the last group that has a header visible
            '
            While Not lastGroupWithHeader Is Nothing AndAlso lastGroupWithHeader.SettingsResolved.HeaderVisible = False
                If lastGroupWithHeader.VisibleIndex > 0 Then
                    lastGroupWithHeader = Me.VisibleGroups(lastGroupWithHeader.VisibleIndex - 1)
                Else
                    lastGroupWithHeader = Nothing
                End If
            End While

            Return lastGroupWithHeader
        End Function

        ''' <summary>
        ''' Returns the last group that shows a header, or the splitter bar when there is none.
        ''' Outside the navigation pane style both come back as Nothing.
        ''' </summary>
        Friend Function GetAccessibleObjectAboveOverflowArea() As AccessibleObject

            Dim group As UltraExplorerBarGroup = Me.GetLastNavigationGroupWithHeader
            If Not group Is Nothing Then
                Return group.AccessibilityObject
            End If

            Return Me.SplitterBarAccessibleObject
        End Function

        Friend Function GetFirstOverflowGroup() As UltraExplorerBarGroup

            ' With no visible groups, or outside the navigation pane style, there is no overflow
            ' group.
            If Me.Style <> UltraExplorerBarStyle.OutlookNavigationPane _
                OrElse Me.VisibleGroups.Count = 0 Then
                Return Nothing
            End If
            Dim tempOverflowGroup As UltraExplorerBarGroup = Nothing

            Dim group As UltraExplorerBarGroup = Me.GetLastNavigationGroupWithHeader
            ' With no header group, the overflow starts at the first visible group. Otherwise it
            ' starts right after the last header group. For example, with 5 visible groups and a
            ' last header at index 2 it returns index 3, and a last header at index 4 leaves no
            ' overflow group.
            If group Is Nothing Then
                tempOverflowGroup = Me.VisibleGroups(0)
            Else
                If group.VisibleIndex <> (Me.VisibleGroups.Count - 1) Then
                    tempOverflowGroup = Me.VisibleGroups(group.VisibleIndex + 1)
                End If
            End If

            Return tempOverflowGroup
        End Function
        '
        ' Navigates to the next or previous visible group, regardless of whether it is in the group layout area
        ' or the overflow area.
        '
        Friend Function GetNextVisibleGroup(ByVal group As UltraExplorerBarGroup) As UltraExplorerBarGroup
            ' Expects a group that is visible. Its VisibleIndex is used directly as a position in
            ' VisibleGroups.
            If Me.IsLastVisibleGroup(group) Then
                Return Nothing
            End If

            Return Me.VisibleGroups(group.VisibleIndex + 1)
        End Function

        Friend Function GetPreviousVisibleGroup(ByVal group As UltraExplorerBarGroup) As UltraExplorerBarGroup
            If Me.IsFirstVisibleGroup(group) Then
                Return Nothing
            End If

            Return Me.VisibleGroups(group.VisibleIndex - 1)
        End Function

        Friend Function IsLastVisibleGroup(ByVal group As UltraExplorerBarGroup) As Boolean
            ' A group counts as last when its visible index equals the count minus one. With no
            ' visible groups the count minus one is -1, so only a group whose VisibleIndex is -1
            ' would match.
            Return (group.VisibleIndex = Me.VisibleGroups.Count - 1)
        End Function

        Friend Function IsFirstVisibleGroup(ByVal group As UltraExplorerBarGroup) As Boolean
            Return (group.VisibleIndex = 0)
        End Function

        Private Function GetAccessibleIndex(ByVal group As UltraExplorerBarGroup) As Integer
            ' A linear scan over the control's accessible children. A group matches either through
            ' its own accessible object or through its overflow button's accessible object, and -1
            ' means neither was found.
            For i As Integer = 0 To (Me.AccessibilityObject.GetChildCount() - 1)
                If Me.AccessibilityObject.GetChild(i) Is group.AccessibilityObject Then
                    Return i
                End If
                If Me.AccessibilityObject.GetChild(i) Is group.OverflowButtonAccesibleObject Then
                    Return i
                End If
            Next i

            Return -1
        End Function

        Private Function GetAccessibleIndex(ByVal item As UltraExplorerBarItem) As Integer
            ' Matches only the item's own accessible object, compared by reference, and returns -1
            ' when the item is not a direct child.
            For i As Integer = 0 To (Me.AccessibilityObject.GetChildCount() - 1)
                If Me.AccessibilityObject.GetChild(i) Is item.AccessibilityObject Then
                    Return i
                End If
            Next i

            Return -1
        End Function

        Private Function GetQuickCustomizeAccessibleIndex() As Integer
            ' Outside the navigation pane style the button's accessible object is Nothing, so this
            ' scan returns -1 unless a child is itself Nothing.
            For i As Integer = 0 To (Me.AccessibilityObject.GetChildCount() - 1)
                If Me.AccessibilityObject.GetChild(i) Is Me.QuickCustomizeButtonAccessibleObject Then
                    Return i
                End If
            Next i

            Return -1
        End Function

        Friend Sub AccessibilityNotifyClientsInternal(ByVal accEvent As AccessibleEvents, ByVal childID As Int32)
            ' Notifications are dropped while the control is disposed or disposing, or has no
            ' window handle yet.
            If Me.IsDisposed OrElse _
                Me.Disposing OrElse _
                Me.IsHandleCreated = False Then
                Return
            End If

            ' Focus events are sent only when the control actually has focus. Every other event
            ' type passes through.
            If accEvent = AccessibleEvents.Focus AndAlso Not Me.Focused Then
                Return
            End If

            Me.AccessibilityNotifyClients(accEvent, childID)
        End Sub

#End Region ' Infragistics Internal

#Region "Accessibility"

#Region "Infragistics Internal"

#Region "Explorer Bar"

        Partial Protected Class ExplorerBarAccessibleObject
            Inherits UltraControlBase.UltraControlAccessibleObject

            ''' <summary>
            ''' The base accessible object and this subclass both keep the explorer bar, this one in
            ''' m_explorerBar.
            ''' </summary>
            Public Sub New(ByVal explorerBar As UltraExplorerBar)
                MyBase.New(explorerBar)
                Me.m_explorerBar = explorerBar
            End Sub


        End Class ' ExplorerBarAccessibleObject

#End Region ' Explorer Bar

#End Region ' Infragistics Internal

#Region "Protected"

        ''' <summary>
        ''' Supplies the explorer bar's own accessible object subclass to the Windows Forms
        ''' accessibility machinery.
        ''' </summary>
        Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject
            Return New UltraExplorerBar.ExplorerBarAccessibleObject(Me)
        End Function

#Region "ExplorerBar Item"

        ''' <summary>
        ''' Overridable, so a derived control can supply its own accessible object per item. The
        ''' default returns the wrapper's AccessibleObject rather than the wrapper itself.
        ''' </summary>
        Protected Friend Overridable Function CreateExplorerBarItemAccessibilityInstance(ByVal item As UltraExplorerBarItem) As AccessibleObject
            Return New UltraExplorerBarItem.ExplorerBarItemAccessibleObject(item).AccessibleObject
        End Function

#End Region ' ExplorerBar Item

#End Region ' Protected

#Region "Public"

#Region "QuickCustomize"

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property QuickCustomizeButtonAccessibleObject() As AccessibleObject
            Get
                ' The quick customize button exists only in the navigation pane style, so other
                ' styles get Nothing.
                If Me.Style <> UltraExplorerBarStyle.OutlookNavigationPane Then
                    Return Nothing
                End If

                ' The accessible object is created once and cached. When creation returns Nothing,
                ' nothing is cached and the next access tries again.
                If Me._quickCustomizeButtonAccessibleObject Is Nothing Then
                    Me._quickCustomizeButtonAccessibleObject = Me.CreateQuickCustomizeButtonAccessibilityInstance()
                End If

                Return Me._quickCustomizeButtonAccessibleObject
            End Get
        End Property


#Region "ExplorerBar QuickCustomize Button"

        Protected Friend Overridable Function CreateQuickCustomizeButtonAccessibilityInstance() As AccessibleObject
            ' The button is found by searching the element tree, so this returns Nothing until the
            ' navigation pane has built that element.
            Dim buttonElement As NavigationOverflowQuickCustomizeButtonUIElement = CType(Me.UIElement.GetDescendant(GetType(NavigationOverflowQuickCustomizeButtonUIElement)), NavigationOverflowQuickCustomizeButtonUIElement)
            If buttonElement Is Nothing Then
                Return Nothing
            End If
            Return New UltraExplorerBar.NavigationQuickCustomizeButtonAccessibleObject(buttonElement).AccessibleObject
        End Function

#End Region 'ExplorerBar QuickCustomize Button

#End Region ' QuickCustomize

#Region "Splitter Bar"

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property SplitterBarAccessibleObject() As AccessibleObject
            Get
                ' The splitter bar has an accessible object only in the navigation pane style.
                If Me.Style <> UltraExplorerBarStyle.OutlookNavigationPane Then
                    Return Nothing
                End If

                ' Cached like the quick customize object. A Nothing result is retried on the next
                ' access.
                If Me._splitterBarAccessibleObject Is Nothing Then
                    Me._splitterBarAccessibleObject = Me.CreateSplitterBarAccessibilityInstance()
                End If

                Return Me._splitterBarAccessibleObject
            End Get
        End Property

        Protected Friend Overridable Function CreateSplitterBarAccessibilityInstance() As AccessibleObject
            ' Returns Nothing while the element tree has no splitter bar element.
            Dim splitterElement As NavigationSplitterBarUIElement = CType(Me.UIElement.GetDescendant(GetType(NavigationSplitterBarUIElement)), NavigationSplitterBarUIElement)
            If splitterElement Is Nothing Then
                Return Nothing
            End If

            Return New UltraExplorerBar.NavigationSplitterBarAccessibleObject(splitterElement).AccessibleObject
        End Function

#End Region ' Splitter Bar

        Protected Friend Overridable Function CreateScrollBarAccessibilityInstance() As AccessibleObject
            ' The backing field is tested, not the ScrollBar property, and Nothing comes back when
            ' the field is unset.
            If Me._scrollBar Is Nothing Then
                Return Nothing
            Else
                Return Me.ScrollBar.CreateAccessibilityInstance()
            End If
        End Function

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ScrollBarAccessibleObject() As AccessibleObject
            Get
                ' Only the Default style exposes a scroll bar accessible object. Every other style
                ' gets Nothing.
                If Me.Style <> UltraExplorerBarStyle.Default Then
                    Return Nothing
                End If

                ' Cached after the first non-Nothing result. A Nothing result is created again on
                ' the next access.
                If Me._scrollBarAccessibleObject Is Nothing Then
                    Me._scrollBarAccessibleObject = Me.CreateScrollBarAccessibilityInstance()
                End If

                Return Me._scrollBarAccessibleObject
            End Get
        End Property

#End Region ' Public

#End Region ' Accessibility

#Region "AboutLC-50"
        ''' <summary>
        ''' Version Information
        ''' </summary>
        <Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <LocalizedCategory("LC_Design")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <ParenthesizePropertyName(True)> _
        <DesignOnly(True)> _
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <LocalizedDescription("LD_UltraExplorerBar_P_About")> _
        Public ReadOnly Property About() As Object
            Get
                ' Holds no value. The attributes keep it design-only, out of code serialization
                ' and editor browsing, and attach the about-dialog editor.
                Return Nothing
            End Get
        End Property
#End Region ' AboutLC-50

#End Region ' Methods

    End Class

End Namespace
