#Region "Imports"
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Diagnostics
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win.UltraWinToolTip
Imports Infragistics.Win.UltraWinExplorerBar.Design
Imports System.Diagnostics.CodeAnalysis
#End Region ' Imports

Namespace Infragistics.Win.UltraWinExplorerBar

	''' <summary>
	''' UltraExplorerBar
	''' </summary>
	<DefaultProperty("Groups"), _
	 DesignerSerializer(GetType(UltraCodeDomSerializer), GetType(CodeDomSerializer)), _
	 ToolboxBitmap(GetType(UltraExplorerBar)), _
	 Designer(GetType(UltraExplorerBarDesigner)), _
	 DefaultEvent("ItemClick")> _
	Partial Public Class UltraExplorerBar
		Inherits UltraControlBase
		Implements IImageListProvider, ISupportInitialize, ISelectionManager, ICodeDomSerializableEX, ICodeDomSerializable, IUltraLicensedComponent

		' license
		Private license As Infragistics.Shared.UltraLicense

		' control ui element
		Private _controlUIElement As UltraExplorerBarUIElement

		' initializing
		Private _isDeserializing As Boolean
		Private _isInitializing As Boolean

		Private appearanceHolder As AppearanceHolder
		Private _groups As UltraExplorerBarGroupsCollection
		Private _groupSpacing As Int32
		Private _imageListSmall As ImageList
		Private _imageListLarge As ImageList
		Private _imageSizeLarge As Size
		Private _imageSizeSmall As Size
		Private _imageTransparentColor As Color
		Private _marginsResolved As Margins
		Private marginsResolvedDirty As Boolean
		Private _scrollbars As ScrollbarStyle
		Private _selectedGroup As UltraExplorerBarGroup
		Private _showDefaultContextMenu As Boolean
		Private _stateButtonCheckStyle As StateButtonCheckStyle
		Private _style As UltraExplorerBarStyle
		Private _useLargeGroupHeaderImages As DefaultableBoolean
		Private _viewStyle As UltraExplorerBarViewStyle

		' events
		Private _eventManager As UltraExplorerBarEventManager

		' version number that is incremented each time
		' item height needs to be recalculated
		Private _itemHeightVersion As UInt32

		' default editors
		Private defaultEmbeddableEditor As EmbeddableEditorBase

		' scrollbars
		''' <summary>
		''' Holding a handler delegate in a field lets the same instance be passed to RemoveHandler
		''' later. A new delegate built from the same method would also match, but a stored one
		''' keeps adding and removing symmetric.
		''' </summary>
		Private _resetScrollBarMetrics As Boolean
		Private _scrollHandler As ScrollEventHandler

		' ScrollValueChanged event is new. Don't hook into this event
		' for backwards compatibility
		Private _scrollValueChangedHandler As EventHandler

		''' <summary>
		''' Stores the current vertical scroll position when using scrollbars
		''' </summary>

		' visible groups manager

		' navigation 
		Private _itemPositionsVersion As Int32 ' incremented when a new positions needs to be set.

		Private _activateableItemsVersion As Int32 ' included for tracking activeable items and implemented with similar meaning to visibleItemsVersion

		' cached group header imafe size
		Private cachedGroupHeaderImageSize As Size
		Private cachedGroupHeaderImageSizeDirty As Boolean

		' metrics instance
		Private _metrics As Metrics

		Private _expansionButtonImage As Image
		Private _expansionButtonImageRotated As Image

		' designer related stuff
		' default item images
		Private defaultItemImageSmall As Image
		Private defaultItemImageLarge As Image
		Private defaultItemImageStreamSmall As System.IO.Stream
		Private defaultItemImageStreamLarge As System.IO.Stream

		' displaying designer dialog
		Private _isDisplayingDesignerDialog As Boolean

		''' <summary>
		''' Class internally maintained by components to shortcut finding
		''' out if certain key conditions occur in ProcessCmdKey
		''' </summary>
		Private _contextMenuManager As ContextMenuManager

		' all container controls need to be refreshed when this set to true
		Private _allContainerControlsNeedRefresh As Boolean
		Private _ignoreContainerControlRemoval As Boolean
		Private _groupHeaderContextMenu As Infragistics.Win.IGControls.IGContextMenu
		Private _groupItemAreaContextMenu As Infragistics.Win.IGControls.IGContextMenu
		Private _itemContextMenu As Infragistics.Win.IGControls.IGContextMenu
		Private _otherContextMenu As Infragistics.Win.IGControls.IGContextMenu
		Private _lastContextMenuGroup As UltraExplorerBarGroup
		Private _lastContextMenuItem As UltraExplorerBarItem

		' groups and items that can be activated
		Private _activateableGroupsAndItems As ActivateableGroupsAndItemsArrayList
		Private _activateableGroupsAndItemsDirty As Boolean

		' animation
		Private animationImageBefore As Bitmap
		Private animationImageAfter As Bitmap
		Private animationImage As Bitmap ' used for scrolling
		Private _animationType As AnimationTypes
		Private _animationTimer As Timer
		Private animationIntervalInitial As Int32
		Private animationIntervalFinal As Int32
		Private animationStepsInitial As Int32
		Private animationStepsTotal As Int32
		Private animationStepCurrent As Int32
		Private animationRect As Rectangle
		Private animationSlideUpOffset As Int32
		Private animationPending As Boolean
		Private animationScrollbarsValueChanged As Boolean
		Private animationScrollbarsValueOriginal As ScrollbarStyle
		Private _animationGroup As UltraExplorerBarGroup
		Private animationLastGroupHeight As Int32
		Private animationIgnoreNextPaint As Boolean

		''' <summary>
		''' A Stack hands requests back last in, first out, so queued requests come off in the
		''' reverse of the order they were pushed.
		''' </summary>
		Private animationQueuedExpandCollapseRequests As Stack

		''' <summary>
		''' Incremented when ItemSortStyle-related properties change
		''' </summary>
		Private _itemSortVersion As Int32

		Private lastEditorKeyDownKeyData As Keys
		' Workitem 4880
		' Flag set to True while setting 
		' this ActiveItem or ActiveGroup value
		'
		Friend dontProcessOnLeaveEditor As Boolean

		Friend objectInEditMode As Object ' this refers to the object (UltraExplorerBarItem or UltraExplorerBarGroup) being edited, if any.  Don't set this directly - set it through the ObjectInEditMode property for backwards compatibility.

#Region "Drag and Drop Objects/Fields"

		' cached cursors

		' whether we are currently in a drag operation
		Friend isInDragOperation As Boolean

		' single select strategy object
		Friend objectBeingDragged As Object

		' Item and group drag drop operation info

		' store object to receive mouse up. Used to
		' detect if an item was being clicked or being dragged
		Private lastGroupOrItemToReceiveMouseDown As Object

		' drag hovering logic - scrolling and expanding
		' timers used for hover

		Private dummyContextMenuIsSet As Boolean


#End Region ' Drag and Drop Objects/Fields

		' navigation
		Private _navigationMaxGroupHeaders As Int32
		Private _navigationCurrentGroupAreaMinHeight As Int32
		Private navigationSplitterAppearanceHolder As AppearanceHolder
		Private navigationOverflowButtonAreaAppearanceHolder As AppearanceHolder
		Private _draggingSplitterBar As Boolean
		Private _useLargeNavigationOverflowButtonImages As Boolean
		Private cachedNavigationOverflowButtonImageSize As Size
		Private cachedNavigationOverflowButtonImageSizeDirty As Boolean
		Private _defaultNavigationOverflowButtonImage As Image
		Private _navigationOverflowQuickCustomizeImage As Image
		Private _navigationOverflowAreaQuickCustomizeMenu As Infragistics.Win.IGControls.IGContextMenu
		Private _navigationContextMenu As Infragistics.Win.IGControls.IGContextMenu
		Private showFewerButtonsImage As Image
		Private showMoreButtonsImage As Image
		Private _navigationAllowGroupReorder As Boolean

		' indicates whether the quick custumize button is active
		Private _isQuickCustomizeButtonActive As Boolean


		Private lastNavigationContextMenuGroup As UltraExplorerBarGroup


		Private isAnimationTickPaint As Boolean

		Private _navigationCurrentGroupAreaHeaderVisible As Boolean ' used for determining if the header of the current group should be painted (when currentGroup and selectedGroup aren't equal)


		Private _quickCustomizeButtonAccessibleObject As AccessibleObject
		Private _splitterBarAccessibleObject As AccessibleObject
		Private _scrollBarAccessibleObject As AccessibleObject

		Private hadScrollbarBeforeAnimation As DefaultableBoolean

		' this is to make sure that when an UltraExplorerBar is docked, the AutoScroll property,
		' which by default is set to true, will not be enabled.

		''' <summary>
		''' Defines the various stages involved in animating. Refer to the
		''' UltraExplorerBarMessageFilter classes State property setter for details.
		''' </summary>
		Private _animationStageAfter As AnimationStage
		Private _animationStageBefore As AnimationStage


		Private _expansionIndicatorCollapsedImage As Image

		' expanded group indicator image
		' Note: in docs, collapsed indicator and expanded indicator are subproperties
		' of group header properties - SettingsGroupHeaders.XXX
		Private _expansionIndicatorExpandedImage As Image

		''' <summary>
		''' Handle the SubObjectPropertyChanged event
		''' </summary>


#Region "Events"

		''' <summary>
		''' ActiveGroupChanging event
		''' </summary>
		''' <remarks>
		''' <p class="body">The <b>ActiveGroupChanging</b> event is invoked before a new group is about to be made active thereby becoming the ActiveGroup and being highlighted.This 
		''' event is cancelable via the CancelableGroupEventArgs.Cancel member.</p>
		''' </remarks>
		<LocalizedDescription("LD_UltraExplorerBar_E_ActiveGroupChanging")> _
		Public Custom Event ActiveGroupChanging As ActiveGroupChangingEventHandler
			AddHandler(ByVal value As ActiveGroupChangingEventHandler)
				' Handlers are kept in the control's Events list under EVENT_ACTIVEGROUPCHANGING,
				' and OnActiveGroupChanging reads that same key, so the two must stay identical.
				' The RaiseEvent block is empty, so subscribers are reached only through
				' OnActiveGroupChanging, never through a RaiseEvent statement.
				Events.AddHandler(EVENT_ACTIVEGROUPCHANGING, value)
			End AddHandler
			RemoveHandler(ByVal value As ActiveGroupChangingEventHandler)
				' Only a delegate equal to one added earlier is dropped; removing a handler that
				' was never added leaves the list unchanged.
				Events.RemoveHandler(EVENT_ACTIVEGROUPCHANGING, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As CancelableGroupEventArgs)
			End RaiseEvent
		End Event

		''' <summary>
		''' Invokes the ActiveGroupChanging event.
		''' </summary>
		''' <param name="e">An CancelableGroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The <b>ActiveGroupChanging</b> event is invoked before a new group is about to be made active thereby becoming the ActiveGroup and being highlighted.This 
		''' event is cancelable via the <see cref="Infragistics.Win.UltraWinExplorerBar.CancelableGroupEventArgs.Cancel"/> member.</p>
		''' <p>When overriding the OnActiveGroupChanging method, be sure to call the base class implementation. This will 
		''' ensure that other subscribers to the ActiveGroupChanging event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnActiveGroupChanging(ByVal e As CancelableGroupEventArgs)
			' A Nothing argument is refused up front with ArgumentException. FireEvent passes the
			' result of TryCast, so args of the wrong type also arrive here as Nothing and end in
			' this exception.
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			' Events returns Nothing when no handler was ever added under this key. The cast must
			' name the same delegate type that AddHandler stored under the key.
			Dim _delegate As ActiveGroupChangingEventHandler = CType(Events(EVENT_ACTIVEGROUPCHANGING), ActiveGroupChangingEventHandler)
			If _delegate IsNot Nothing Then
				' A combined delegate calls every subscriber in the order they were added,
				' synchronously, all with the same e. A handler that sets Cancel is seen by later
				' handlers and by the caller. An exception from one handler stops the handlers
				' after it.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' ActiveGroupChanged event
		''' </summary>
		''' <remarks>
		''' <p class="body">The ActiveGroupChanged event is invoked after the ActiveGroup property has been changed causing a new group to become active.</p>
		''' </remarks>
		<LocalizedDescription("LD_UltraExplorerBar_E_ActiveGroupChanged")> _
		Public Custom Event ActiveGroupChanged As ActiveGroupChangedEventHandler
			AddHandler(ByVal value As ActiveGroupChangedEventHandler)
				' Stored under EVENT_ACTIVEGROUPCHANGED. OnActiveGroupChanged must read the same
				' key, and the empty RaiseEvent block means that method is the only way
				' subscribers get called.
				Events.AddHandler(EVENT_ACTIVEGROUPCHANGED, value)
			End AddHandler
			RemoveHandler(ByVal value As ActiveGroupChangedEventHandler)
				' Removing a handler that was never added changes nothing.
				Events.RemoveHandler(EVENT_ACTIVEGROUPCHANGED, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As GroupEventArgs)
			End RaiseEvent
		End Event

		''' <summary>
		''' Invokes the ActiveGroupChanged event.
		''' </summary>
		''' <param name="e">A GroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The ActiveGroupChanged event is invoked after the ActiveGroup property has been changed causing a new group to become active.</p>
		''' <p class="body">When overriding the OnActiveGroupChanged method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ActiveGroupChanged event are notified. Your overriding method should 
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnActiveGroupChanged(ByVal e As GroupEventArgs)
			' Args of the wrong type from FireEvent arrive as Nothing and are rejected here.
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ActiveGroupChangedEventHandler = CType(Events(EVENT_ACTIVEGROUPCHANGED), ActiveGroupChangedEventHandler)
			If _delegate IsNot Nothing Then
				' Returns only after every subscriber has run. Nothing here reads the args
				' afterwards.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ActiveItemChanging event.
		''' </summary>
		''' <param name="e">A CancelableItemEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The ActiveItemChanging event is invoked before a new item is about to be made active thereby becoming the ActiveItem and being highlighted.This
		''' event is cancelable via the CancelableItemEventArgs.Cancel member.</p>
		''' <p class="body">When overriding the OnActiveItemChanging method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ActiveItemChanging event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnActiveItemChanging(ByVal e As CancelableItemEventArgs)
			' Same null rule as the other On methods; wrong-typed args from FireEvent fail here as
			' well.
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ActiveItemChangingEventHandler = CType(Events(EVENT_ACTIVEITEMCHANGING), ActiveItemChangingEventHandler)
			If _delegate IsNot Nothing Then
				' Nothing in this method reads Cancel. The caller decides from the value the last
				' writing handler left on e.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ActiveItemChanged event.
		''' </summary>
		''' <param name="e">An ItemEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The ActiveItemChanged event is invoked after the ActiveItem property has been changed causing a new Item to become active.</p>
		''' <p class="body">When overriding the OnActiveItemChanged method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ActiveItemChanged event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnActiveItemChanged(ByVal e As ItemEventArgs)
			' Wrong-typed args from FireEvent arrive as Nothing and throw here.
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			' The key and the delegate type must match what AddHandler stored for
			' ActiveItemChanged.
			Dim _delegate As ActiveItemChangedEventHandler = CType(Events(EVENT_ACTIVEITEMCHANGED), ActiveItemChangedEventHandler)
			If _delegate IsNot Nothing Then
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ContextMenuInitializing event.
		''' </summary>
		''' <param name="e">A CancelableContextMenuInitializingEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The <b>ContextMenuInitializing</b> event occurs before a context menu is shown. The event is invoked when a user 
		''' selects a group item and right-clicks at the same time creating a context menu. The context menu corresponds to the item when an item is clicked. The context menu corresponds to the group
		''' when a group is clicked. This event is cancelable via the CancelableContextMenuInitializingEventArgs.Cancel member.</p>
		''' <p class="body">When overriding the OnContextMenuInitializing method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ContextMenuInitializing event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnContextMenuInitializing(ByVal e As CancelableContextMenuInitializingEventArgs)
			' Rejects Nothing, including a mismatched args type that TryCast turned into Nothing.
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ContextMenuInitializingEventHandler = _
				CType(Events(EVENT_CONTEXTMENUINITIALIZING), ContextMenuInitializingEventHandler)
			If _delegate IsNot Nothing Then
				' Handlers may change the args before the menu is shown or set Cancel; the caller
				' reads e after this returns.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupAdding event.
		''' </summary>
		''' <param name="e">A CancelableGroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The GroupAdding event occurs before an UltraExplorerBarGroup is added to the Bar. This event is cancelable via the 
		''' CancelableGroupEventArgs.Cancel member.</p>
		''' <p class="body">When overriding the OnGroupAdding method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupAdding event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupAdding(ByVal e As CancelableGroupEventArgs)
			' Rejects Nothing before any subscriber is reached.
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As GroupAddingEventHandler = CType(Events(EVENT_GROUPADDING), GroupAddingEventHandler)
			If _delegate IsNot Nothing Then
				' Cancel is not read here. The caller must check it on this same e before adding
				' the group.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupAdded event.
		''' </summary>
		''' <param name="e">A GroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The GroupAdded event is invoked after an UltraExplorerBarGroup has been successfully added to the Bar.</p>
		''' <p class="body">When overriding the OnGroupAdded method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupAdded event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupAdded(ByVal e As GroupEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As GroupAddedEventHandler = CType(Events(EVENT_GROUPADDED), GroupAddedEventHandler)
			If _delegate IsNot Nothing Then
				' Subscribers run synchronously, in the order they were added.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupClick event.
		''' </summary>
		''' <param name="e">A GroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The GroupClick event occurs when a group is clicked. Clicking a group refers to selecting (highlighting) the group.</p>
		''' <p class="body">When overriding the OnGroupClick method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupClick event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupClick(ByVal e As GroupEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			' With no subscriber under EVENT_GROUPCLICK, this method does nothing beyond the null
			' check.
			Dim _delegate As GroupClickEventHandler = CType(Events(EVENT_GROUPCLICK), GroupClickEventHandler)
			If _delegate IsNot Nothing Then
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupCollapsing event.
		''' </summary>
		''' <param name="e">A CancelableGroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The GroupCollapsing event is invoked before an expanded group begins collapsing. Collapsing means the group will begin to shrink and <i>close</i>.
		''' This event is cancelable via the CancelableGroupEventArgs.Cancel member.</p>
		''' <p class="body">When overriding the OnGroupCollapsing method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupCollapsing event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupCollapsing(ByVal e As CancelableGroupEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As GroupCollapsingEventHandler = CType(Events(EVENT_GROUPCOLLAPSING), GroupCollapsingEventHandler)
			' Cancel stays on e for the caller; this method never inspects it.
			If _delegate IsNot Nothing Then
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupCollapsed event.
		''' </summary>
		''' <param name="e">A GroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The GroupCollapsed event is invoked after an expanded group has completely collapsed.</p>
		''' <p class="body">When overriding the OnGroupCollapsed method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupCollapsed event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupCollapsed(ByVal e As GroupEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As GroupCollapsedEventHandler = CType(Events(EVENT_GROUPCOLLAPSED), GroupCollapsedEventHandler)
			If _delegate IsNot Nothing Then
				' Returns after all handlers have run; an exception from one handler skips the
				' rest.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupDragging event.
		''' </summary>
		''' <param name="e">A CancelableGroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The GroupDragging event occurs after the mouse begins to drag a group and the mouse moves while dragging. This event is cancelable via the 
		''' <see cref="Infragistics.Win.UltraWinExplorerBar.CancelableGroupEventArgs.Cancel"/> member.</p>
		''' <p class="body">When overriding the OnGroupDragging method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupDragging event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupDragging(ByVal e As CancelableGroupEventArgs)
			If e Is Nothing Then
				' Rejects Nothing, which is also what a mismatched args type becomes in FireEvent.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As GroupDraggingEventHandler = CType(Events(EVENT_GROUPDRAGGING), GroupDraggingEventHandler)
			If _delegate IsNot Nothing Then
				' The caller reads Cancel from e after the call.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupDragOver event.
		''' </summary>
		''' <param name="e">An GroupDragOverEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The GroupDragOver event occurs after the mouse moves over an UltraExplorerBarGroup while it is being dragged. This event is cancelable via the 
		''' <see cref="Infragistics.Win.UltraWinExplorerBar.GroupDragOverEventArgs.Cancel"/> member.</p>
		''' <p class="body">When overriding the OnGroupDragOver method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupDragOver event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupDragOver(ByVal e As GroupDragOverEventArgs)
			' FireEvent casts to GroupDragOverEventArgs, so only that type gets past this check.
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As GroupDragOverEventHandler = CType(Events(EVENT_GROUPDRAGOVER), GroupDragOverEventHandler)
			If _delegate IsNot Nothing Then
				' Any Cancel or other changes a handler makes to e are left for the caller to
				' read.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupDropped event.
		''' </summary>
		''' <param name="e">A GroupDroppedEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The GroupDropped event is invoked when an UltraExplorerBarGroup is dropped during a drag and drop operation. If the new group is dropped onto 
		''' the Bar it will become a child group.</p>
		''' <p class="body">When overriding the OnGroupDropped method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupDropped event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupDropped(ByVal e As GroupDroppedEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))

			End If

			' The lookup uses EVENT_GROUPDROPPED; a Nothing result means there are no subscribers,
			' and the call is skipped.
			Dim _delegate As GroupDroppedEventHandler = CType(Events(EVENT_GROUPDROPPED), GroupDroppedEventHandler)
			If _delegate IsNot Nothing Then
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupEnteringEditMode event.
		''' </summary>
		''' <param name="e">A CancelableGroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="note">This method is for design-time only. </p>
		''' <p class="body">When overriding the OnGroupEnteringEditMode method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupEnteringEditMode event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupEnteringEditMode(ByVal e As CancelableGroupEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			' The caller sees a Cancel set by any handler after this returns.
			Dim _delegate As GroupEnteringEditModeEventHandler = CType(Events(EVENT_GROUPENTERINGEDITMODE), GroupEnteringEditModeEventHandler)
			If _delegate IsNot Nothing Then
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupEnteredEditMode event.
		''' </summary>
		''' <param name="e">A GroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="note">This method is for design-time only. </p>
		''' <p class="body">When overriding the OnGroupEnteredEditMode method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupEnteredEditMode event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupEnteredEditMode(ByVal e As GroupEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			' Handlers run synchronously before this method returns.
			Dim _delegate As GroupEnteredEditModeEventHandler = CType(Events(EVENT_GROUPENTEREDEDITMODE), GroupEnteredEditModeEventHandler)
			If _delegate IsNot Nothing Then
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupExitingEditMode event.
		''' </summary>
		''' <param name="e">A CancelableGroupExitingEditModeEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="note">This method is for design-time only. </p>
		''' <p class="body">When overriding the OnGroupExitingEditMode method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupExitingEditMode event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupExitingEditMode(ByVal e As CancelableGroupExitingEditModeEventArgs)
			' Only CancelableGroupExitingEditModeEventArgs reach here from FireEvent; any other
			' type arrives as Nothing.
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As GroupExitingEditModeEventHandler = CType(Events(EVENT_GROUPEXITINGEDITMODE), GroupExitingEditModeEventHandler)
			If _delegate IsNot Nothing Then
				' Nothing here reads Cancel or the other args members; the caller acts on them.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupExitedEditMode event.
		''' </summary>
		''' <param name="e">A GroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="note">This method is for design-time only. </p>
		''' <p class="body">When overriding the OnGroupExitedEditMode method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupExitedEditMode event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupExitedEditMode(ByVal e As GroupEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As GroupExitedEditModeEventHandler = CType(Events(EVENT_GROUPEXITEDEDITMODE), GroupExitedEditModeEventHandler)
			' Subscribers are called in the order they were added.
			If _delegate IsNot Nothing Then
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupExpanding event.
		''' </summary>
		''' <param name="e">A CancelableGroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The GroupExpanding event is invoked before a collapsed group begins to expand. Expanding means the group will begin to grow and <i>open</i>. This event is cancelable via the 
		''' <see cref="Infragistics.Win.UltraWinExplorerBar.CancelableGroupEventArgs.Cancel"/> member.</p>
		''' <p class="body">When overriding the OnGroupExpanding method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupExpanding event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupExpanding(ByVal e As CancelableGroupEventArgs)
			If e Is Nothing Then
				' Rejects Nothing before any subscriber is reached.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As GroupExpandingEventHandler = CType(Events(EVENT_GROUPEXPANDING), GroupExpandingEventHandler)
			If _delegate IsNot Nothing Then
				' Cancel is left on e for the caller; nothing here reads it.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupExpanded event.
		''' </summary>
		''' <param name="e">A GroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The GroupExpanded event is invoked after a collapsed group has completely expanded.</p>
		''' <p class="body">When overriding the OnGroupExpanded method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupExpanded event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupExpanded(ByVal e As GroupEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As GroupExpandedEventHandler = CType(Events(EVENT_GROUPEXPANDED), GroupExpandedEventHandler)
			If _delegate IsNot Nothing Then
				' Returns only after every subscriber has run.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupRemoving event.
		''' </summary>
		''' <param name="e">A CancelableGroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The GroupRemoving event is invoked right before an existing Group is removed from the Bar. This event is cancelable via the 
		''' <see cref="Infragistics.Win.UltraWinExplorerBar.CancelableGroupEventArgs.Cancel"/> member.</p>
		''' <p class="body">When overriding the OnGroupRemoving method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupRemoving event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupRemoving(ByVal e As CancelableGroupEventArgs)
			If e Is Nothing Then
				' Rejects Nothing before any subscriber is reached.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As GroupRemovingEventHandler = CType(Events(EVENT_GROUPREMOVING), GroupRemovingEventHandler)
			If _delegate IsNot Nothing Then
				' The caller must read Cancel from e before removing the group; this method does
				' not act on it.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the GroupRemoved event.
		''' </summary>
		''' <param name="e">A GroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The GroupRemoved event is invoked after an existing UltraExplorerBarGroup has been removed from the Bar.</p>
		''' <p class="body">When overriding the OnGroupRemoved method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the GroupRemoved event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnGroupRemoved(ByVal e As GroupEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As GroupRemovedEventHandler = CType(Events(EVENT_GROUPREMOVED), GroupRemovedEventHandler)
			If _delegate IsNot Nothing Then
				' With no handler under EVENT_GROUPREMOVED, the call is skipped.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemAdding event.
		''' </summary>
		''' <param name="e">A CancelableItemEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The ItemAdding event is invoked before a new UltraExplorerBarItem is added to the Bar. This event is cancelable via the 
		''' <see cref="Infragistics.Win.UltraWinExplorerBar.CancelableItemEventArgs.Cancel"/> member.</p>
		''' <p class="body">When overriding the OnItemAdding method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemAdding event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemAdding(ByVal e As CancelableItemEventArgs)
			If e Is Nothing Then
				' Rejects Nothing before any subscriber is reached.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemAddingEventHandler = CType(Events(EVENT_ITEMADDING), ItemAddingEventHandler)
			If _delegate IsNot Nothing Then
				' Cancel is left for the caller to read from e.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemAdded event.
		''' </summary>
		''' <param name="e">An ItemEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The ItemAdded event is invoked after a new UltraExplorerBarItem is added to the Bar.</p>
		''' <p class="body">When overriding the OnItemAdded method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemAdded event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemAdded(ByVal e As ItemEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemAddedEventHandler = CType(Events(EVENT_ITEMADDED), ItemAddedEventHandler)
			If _delegate IsNot Nothing Then
				' Subscribers run synchronously, in the order they were added.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemCheckStateChanging event.
		''' </summary>
		''' <param name="e">A CancelableItemEventArgs that contains the event data.</param>
		''' <remarks><p class="body">The ItemCheckStateChanging event is invoked before the CheckState of an UltraExplorerBarItem is about to change. This event is cancelable
		''' via the <see cref="Infragistics.Win.UltraWinExplorerBar.CancelableItemEventArgs.Cancel"/> member.</p>
		''' <p class="body">When overriding the OnItemCheckStateChanging method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemCheckStateChanging event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemCheckStateChanging(ByVal e As CancelableItemEventArgs)
			If e Is Nothing Then
				' Rejects Nothing, including a mismatched args type.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemCheckStateChangingEventHandler = _
				CType(Events(EVENT_ITEMCHECKSTATECHANGING), ItemCheckStateChangingEventHandler)
			If _delegate IsNot Nothing Then
				' The caller reads Cancel from e after this returns.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemCheckStateChanged event.
		''' </summary>
		''' <remarks><p class="body">The ItemCheckStateChanged event is invoked after the CheckState of an UltraExplorerBarItem has been changed.</p>
		''' <p class="body">When overriding the OnItemCheckStateChanged method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemCheckStateChanged event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemCheckStateChanged(ByVal e As ItemEventArgs)

			If e Is Nothing Then
				' Rejects Nothing before any subscriber is reached.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemCheckStateChangedEventHandler = _
				CType(Events(EVENT_ITEMCHECKSTATECHANGED), ItemCheckStateChangedEventHandler)
			If _delegate IsNot Nothing Then
				' Returns only after every subscriber has run.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemClick event.
		''' </summary>
		''' <param name="e">An ItemEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The ItemClick event is invoked when an UltraExplorerBarItem is clicked. Clicking an UltraExplorerBarItem refers to
		''' the selection of the item.</p>
		''' <p class="body">When overriding the OnItemClick method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemClick event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemClick(ByVal e As ItemEventArgs)

			If e Is Nothing Then
				' Rejects Nothing before any subscriber is reached.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemClickEventHandler = CType(Events(EVENT_ITEMCLICK), ItemClickEventHandler)
			If _delegate IsNot Nothing Then
				' An exception from one handler stops the handlers after it and propagates through
				' FireEvent.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemDoubleClick event.
		''' </summary>
		''' <param name="e">An ItemEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The ItemDoubleClick event is invoked when an UltraExplorerBarItem is double clicked.</p>
		''' <p class="body">When overriding the OnItemDoubleClick method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemDoubleClick event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemDoubleClick(ByVal e As ItemEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemDoubleClickEventHandler = CType(Events(EVENT_ITEMDOUBLECLICK), ItemDoubleClickEventHandler)
			If _delegate IsNot Nothing Then
				' With no subscriber under EVENT_ITEMDOUBLECLICK, this method does nothing beyond
				' the null check.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemDragging event.
		''' </summary>
		''' <param name="e">A CancelableItemEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The ItemDragging event occurs after the mouse begins to drag an UltraExplorerBarItem and the mouse moves while dragging. This event is cancelable via the 
		''' <see cref="Infragistics.Win.UltraWinExplorerBar.CancelableItemEventArgs.Cancel"/> member.</p>
		''' <p class="body">When overriding the OnItemDragging method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemDragging event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemDragging(ByVal e As CancelableItemEventArgs)

			If e Is Nothing Then
				' Rejects Nothing before any subscriber is reached.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemDraggingEventHandler = CType(Events(EVENT_ITEMDRAGGING), ItemDraggingEventHandler)
			If _delegate IsNot Nothing Then
				' Cancel is read by the caller, not here.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemDragOver event.
		''' </summary>
		''' <param name="e">An ItemDragOverEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The ItemDragOver event occurs after the mouse moves over an UltraExplorerBarItem while it is being dragged. This event is cancelable via the 
		''' <see cref="Infragistics.Win.UltraWinExplorerBar.ItemDragOverEventArgs.Cancel"/> member.</p>
		''' <p class="body">When overriding the OnItemDragOver method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemDragOver event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemDragOver(ByVal e As ItemDragOverEventArgs)

			If e Is Nothing Then
				' FireEvent casts to ItemDragOverEventArgs, so only that type gets past this
				' check.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemDragOverEventHandler = CType(Events(EVENT_ITEMDRAGOVER), ItemDragOverEventHandler)
			If _delegate IsNot Nothing Then
				' Changes a handler makes to e are left for the caller to read.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemDropped event.
		''' </summary>
		''' <param name="e">An ItemDroppedEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The ItemDropped event is invoked when an UltraExplorerBarItem is dropped during a drag and drop operation.</p>
		''' <p class="body">When overriding the OnItemDropped method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemDropped event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemDropped(ByVal e As ItemDroppedEventArgs)
			If e Is Nothing Then
				' A mismatched args type from FireEvent arrives as Nothing and throws here.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemDroppedEventHandler = CType(Events(EVENT_ITEMDROPPED), ItemDroppedEventHandler)
			If _delegate IsNot Nothing Then
				' Subscribers run synchronously on the calling thread.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemEnteringEditMode event.
		''' </summary>
		''' <param name="e">A CancelableItemEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="note">This method is for design-time only. </p>
		''' <p class="body">When overriding the OnItemEnteringEditMode method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemEnteringEditMode event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemEnteringEditMode(ByVal e As CancelableItemEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemEnteringEditModeEventHandler = CType(Events(EVENT_ITEMENTERINGEDITMODE), ItemEnteringEditModeEventHandler)
			If _delegate IsNot Nothing Then
				' The caller reads Cancel from e after this returns.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemEnteredEditMode event.
		''' </summary>
		''' <param name="e">An ItemEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="note">This method is for design-time only. </p>
		''' <p class="body">When overriding the OnItemEnteredEditMode method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemEnteredEditMode event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemEnteredEditMode(ByVal e As ItemEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemEnteredEditModeEventHandler = CType(Events(EVENT_ITEMENTEREDEDITMODE), ItemEnteredEditModeEventHandler)
			If _delegate IsNot Nothing Then
				' Returns only after every subscriber has run.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemExitingEditMode event.
		''' </summary>
		''' <param name="e">A CancelableItemExitingEditModeEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="note">This method is for design-time only. </p>
		''' <p class="body">When overriding the OnItemExitingEditMode method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemExitingEditMode event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemExitingEditMode(ByVal e As CancelableItemExitingEditModeEventArgs)
			If e Is Nothing Then
				' Only CancelableItemExitingEditModeEventArgs reach here from FireEvent.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemExitingEditModeEventHandler = CType(Events(EVENT_ITEMEXITINGEDITMODE), ItemExitingEditModeEventHandler)
			If _delegate IsNot Nothing Then
				' Nothing here reads Cancel; the caller decides from e.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemExitedEditMode event.
		''' </summary>
		''' <param name="e">An ItemEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="note">This method is for design-time only. </p>
		''' <p class="body">When overriding the OnItemExitedEditMode method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemExitedEditMode event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemExitedEditMode(ByVal e As ItemEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemExitedEditModeEventHandler = CType(Events(EVENT_ITEMEXITEDEDITMODE), ItemExitedEditModeEventHandler)
			If _delegate IsNot Nothing Then
				' Subscribers are called in the order they were added.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemRemoving event.
		''' </summary>
		''' <param name="e">A CancelableItemEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The ItemRemoving event is invoked right before an existing UltraExplorerBarItem is removed from the Bar. This event is cancelable via the 
		''' <see cref="Infragistics.Win.UltraWinExplorerBar.CancelableItemEventArgs.Cancel"/> member.</p>
		''' <p class="body">When overriding the OnItemRemoving method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemRemoving event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemRemoving(ByVal e As CancelableItemEventArgs)
			If e Is Nothing Then
				' Rejects Nothing before any subscriber is reached.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemRemovingEventHandler = CType(Events(EVENT_ITEMREMOVING), ItemRemovingEventHandler)
			If _delegate IsNot Nothing Then
				' The caller must check Cancel on e before removing the item.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the ItemRemoved event.
		''' </summary>
		''' <param name="e">An ItemEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The ItemRemoved event is invoked after an existing UltraExplorerBarItem has been removed from the Bar.</p>
		''' <p class="body">When overriding the OnItemRemoved method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the ItemRemoved event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnItemRemoved(ByVal e As ItemEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As ItemRemovedEventHandler = CType(Events(EVENT_ITEMREMOVED), ItemRemovedEventHandler)
			If _delegate IsNot Nothing Then
				' With no handler under EVENT_ITEMREMOVED, the call is skipped.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the NavigationContextMenuInitializing event.
		''' </summary>
		''' <param name="e">A CancelableNavigationContextMenuInitializingEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The NavigationContextMenuInitializing event occurs before a context menu is shown. This event occurs when the user right clicks the 
		''' UltraExplorerBarNavigationOverflowButtonUIElement. This event is cancelable via the CancelableNavigationContextMenuInitializingEventArgs.Cancel member.</p>
		''' <p class="body">When overriding the OnNavigationContextMenuInitializing method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the NavigationContextMenuInitializing event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnNavigationContextMenuInitializing(ByVal e As CancelableNavigationContextMenuInitializingEventArgs)
			If e Is Nothing Then
				' Rejects Nothing, including a mismatched args type.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As NavigationContextMenuInitializingEventHandler = _
				CType(Events(EVENT_NAVIGATIONCONTEXTMENUINITIALIZING), NavigationContextMenuInitializingEventHandler)
			If _delegate IsNot Nothing Then
				' Cancel and any other changes to e are left for the caller.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the NavigationOptionsDialogDisplaying event.
		''' </summary>
		''' <param name="e">A CancelableNavigationOptionsDialogDisplayingEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The NavigationOptionsDialogDisplaying event occurs before the navigation options dialog is displayed. This event is cancelable via the CancelableNavigationOptionsDialogDisplayingEventArgs.Cancel member.</p>
		''' <p class="body">When overriding the OnNavigationOptionsDialogDisplaying method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the NavigationOptionsDialogDisplaying event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnNavigationOptionsDialogDisplaying(ByVal e As CancelableNavigationOptionsDialogDisplayingEventArgs)
			If e Is Nothing Then
				' Rejects Nothing before any subscriber is reached.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As NavigationOptionsDialogDisplayingEventHandler = _
				CType(Events(EVENT_NAVIGATIONOPTIONSDIALOGDISPLAYING), NavigationOptionsDialogDisplayingEventHandler)
			If _delegate IsNot Nothing Then
				' The caller reads Cancel from e before going on to show the dialog.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Raises OpenInNewWindow the same way as the documented On methods: Nothing is refused,
		''' and subscribers stored under EVENT_OPENINNEWWINDOW are invoked in the order they were
		''' added. Overrides should call this base method so other subscribers still run.
		''' </summary>
		Protected Overridable Sub OnOpenInNewWindow(ByVal e As OpenInNewWindowEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As OpenInNewWindowEventHandler = _
				CType(Events(EVENT_OPENINNEWWINDOW), OpenInNewWindowEventHandler)
			If _delegate IsNot Nothing Then
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the SelectedGroupChanging event.
		''' </summary>
		''' <param name="e">A CancelableGroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The SelectedGroupChanging event is invoked before a new group is about to be selected thereby becoming the SelectedGroup and being highlighted.</p>
		''' <p class="body">When overriding the OnSelectedGroupChanging method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the SelectedGroupChanging event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnSelectedGroupChanging(ByVal e As CancelableGroupEventArgs)
			If e Is Nothing Then
				' Rejects Nothing before any subscriber is reached.
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As SelectedGroupChangingEventHandler = CType(Events(EVENT_SELECTEDGROUPCHANGING), SelectedGroupChangingEventHandler)
			If _delegate IsNot Nothing Then
				' Cancel is not read here; the caller reads it from e.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Invokes the SelectedGroupChanged event.
		''' </summary>
		''' <param name="e">A GroupEventArgs that contains the event data.</param>
		''' <remarks>
		''' <p class="body">The SelectedGroupChanged event is invoked when the SelectedGroup has been changed.</p>
		''' <p class="body">When overriding the OnSelectedGroupChanged method, be sure to call the base class implementation. This will
		''' ensure that other subscribers to the SelectedGroupChanged event are notified. Your overriding method should
		''' not return a value.</p>
		''' </remarks>
		Protected Overridable Sub OnSelectedGroupChanged(ByVal e As GroupEventArgs)
			If e Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_24"))
			End If

			Dim _delegate As SelectedGroupChangedEventHandler = CType(Events(EVENT_SELECTEDGROUPCHANGED), SelectedGroupChangedEventHandler)
			If _delegate IsNot Nothing Then
				' Returns only after every subscriber has run.
				_delegate.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Single entry point for raising the control's events by id. The steps run in a fixed
		''' order: reject an undefined id, ask the EventManager whether this event may fire, mark it
		''' in progress, dispatch to the matching On method, and always clear the mark in the
		''' Finally.
		''' </summary>
		Friend Sub FireEvent(ByVal id As UltraExplorerBarEventIds, ByVal e As EventArgs)

			' This check is done here so we don't try to increment/decrement
			' the EventManager's InProgress properties within the try-finally below. Otherwise,
			' we run the risk of the ObjectDisposedException being thrown out of the FireEvent
			' method, which is not considered a threadsafe scenario in general.
			'
			If Not [Enum].IsDefined(GetType(UltraExplorerBarEventIds), id) Then
				' Debug.Assert only acts in debug builds, so in a release build an undefined id
				' just falls through to the Return below without any notice.
				Debug.Assert(False, "The given event does not exist!")
				Return
			End If

			' Design time selection
			' 
			If Not Me.EventManager.CanFireEvent(id) Then
				' A suppressed event returns before IncrementInProgress, so it never leaves an
				' in-progress count behind that has no matching decrement.
				Return
			End If

			' This must stay outside the Try. If it ran inside and threw, the Finally would
			' decrement a count that was never raised and unbalance the EventManager.
			Me.EventManager.IncrementInProgress(id)

			Try

				' Each Case pairs an id with one EventArgs type through TryCast. If e is some
				' other type, TryCast yields Nothing and the On method throws ArgumentException,
				' not InvalidCastException. A defined id with no Case here raises nothing, but it
				' still passes through the in-progress count.
				Select Case id

					' The ActiveGroupChanging, ActiveItemChanging and other "-ing" events
					' take CancelableGroupEventArgs or CancelableItemEventArgs
					' instead of GroupEventArgs and ItemEventArgs.

					' ActiveGroupChanging
					'
					Case UltraExplorerBarEventIds.ActiveGroupChanging

						' The caller reads Cancel from this same e after FireEvent returns, so it
						' must keep its own reference to the args it passed in.
						Me.OnActiveGroupChanging(TryCast(e, CancelableGroupEventArgs))


						' ActiveGroupChanged
						'
					Case UltraExplorerBarEventIds.ActiveGroupChanged

						Me.OnActiveGroupChanged(TryCast(e, GroupEventArgs))

						' ActiveItemChanging
						'
					Case UltraExplorerBarEventIds.ActiveItemChanging

						Me.OnActiveItemChanging(TryCast(e, CancelableItemEventArgs))


						' ActiveItemChanged
						'
					Case UltraExplorerBarEventIds.ActiveItemChanged

						Me.OnActiveItemChanged(TryCast(e, ItemEventArgs))

						' ContextMenuInitializing
						'
					Case UltraExplorerBarEventIds.ContextMenuInitializing

						Me.OnContextMenuInitializing( _
							 TryCast(e, CancelableContextMenuInitializingEventArgs))

						' GroupAdding
						'
					Case UltraExplorerBarEventIds.GroupAdding

						Me.OnGroupAdding(TryCast(e, CancelableGroupEventArgs))

						' GroupAdded
						'
					Case UltraExplorerBarEventIds.GroupAdded

						Me.OnGroupAdded(TryCast(e, GroupEventArgs))

						' GroupClick
						'
					Case UltraExplorerBarEventIds.GroupClick

						Me.OnGroupClick(TryCast(e, GroupEventArgs))

						' GroupCollapsing
						'
					Case UltraExplorerBarEventIds.GroupCollapsing

						Me.OnGroupCollapsing(TryCast(e, CancelableGroupEventArgs))

						' GroupCollapsed
						'
					Case UltraExplorerBarEventIds.GroupCollapsed

						Me.OnGroupCollapsed(TryCast(e, GroupEventArgs))


						' GroupDragging
						'
					Case UltraExplorerBarEventIds.GroupDragging

						Me.OnGroupDragging(TryCast(e, CancelableGroupEventArgs))


						' GroupDragOver
						'
					Case UltraExplorerBarEventIds.GroupDragOver

						' GroupDragOver has its own args type. Passing a CancelableGroupEventArgs
						' here would turn into Nothing and throw.
						Me.OnGroupDragOver(TryCast(e, GroupDragOverEventArgs))


						' GroupDropped
						'
					Case UltraExplorerBarEventIds.GroupDropped

						' Drops take GroupDroppedEventArgs, not the plain GroupEventArgs that the
						' other "-ed" group events use.
						Me.OnGroupDropped(TryCast(e, GroupDroppedEventArgs))


						' GroupEnteringEditMode
						'
					Case UltraExplorerBarEventIds.GroupEnteringEditMode

						Me.OnGroupEnteringEditMode(TryCast(e, CancelableGroupEventArgs))


						' GroupEnteredEditMode
						'
					Case UltraExplorerBarEventIds.GroupEnteredEditMode

						Me.OnGroupEnteredEditMode(TryCast(e, GroupEventArgs))

						' GroupExitingEditMode
						'
					Case UltraExplorerBarEventIds.GroupExitingEditMode

						' Exiting edit mode uses CancelableGroupExitingEditModeEventArgs; a plain
						' CancelableGroupEventArgs does not match this Case.
						Me.OnGroupExitingEditMode( _
							TryCast(e, CancelableGroupExitingEditModeEventArgs))


						' GroupExitedEditMode
						'
					Case UltraExplorerBarEventIds.GroupExitedEditMode

						Me.OnGroupExitedEditMode(TryCast(e, GroupEventArgs))


						' GroupExpanding
						'
					Case UltraExplorerBarEventIds.GroupExpanding

						Me.OnGroupExpanding(TryCast(e, CancelableGroupEventArgs))

						' GroupExpanded
						'
					Case UltraExplorerBarEventIds.GroupExpanded

						Me.OnGroupExpanded(TryCast(e, GroupEventArgs))

						' GroupRemoving
						'
					Case UltraExplorerBarEventIds.GroupRemoving

						Me.OnGroupRemoving(TryCast(e, CancelableGroupEventArgs))

						' GroupRemoved
						'
					Case UltraExplorerBarEventIds.GroupRemoved

						Me.OnGroupRemoved(TryCast(e, GroupEventArgs))

						' ItemAdding
						'
					Case UltraExplorerBarEventIds.ItemAdding

						Me.OnItemAdding(TryCast(e, CancelableItemEventArgs))

						' ItemAdded
						'
					Case UltraExplorerBarEventIds.ItemAdded

						Me.OnItemAdded(TryCast(e, ItemEventArgs))


						' ItemCheckStateChanging
						'
					Case UltraExplorerBarEventIds.ItemCheckStateChanging

						Me.OnItemCheckStateChanging(TryCast(e, CancelableItemEventArgs))


						' ItemCheckStateChanged
						'
					Case UltraExplorerBarEventIds.ItemCheckStateChanged

						Me.OnItemCheckStateChanged(TryCast(e, ItemEventArgs))


						' ItemClick
						'
					Case UltraExplorerBarEventIds.ItemClick

						Me.OnItemClick(TryCast(e, ItemEventArgs))

						' ItemDoubleClick
						'
					Case UltraExplorerBarEventIds.ItemDoubleClick

						Me.OnItemDoubleClick(TryCast(e, ItemEventArgs))


						' ItemDragging
						'
					Case UltraExplorerBarEventIds.ItemDragging

						Me.OnItemDragging(TryCast(e, CancelableItemEventArgs))

						' ItemDragOver
						'
					Case UltraExplorerBarEventIds.ItemDragOver

						' ItemDragOver uses ItemDragOverEventArgs, not CancelableItemEventArgs;
						' the wrong type becomes Nothing.
						Me.OnItemDragOver(TryCast(e, ItemDragOverEventArgs))


						' ItemDropped
						'
					Case UltraExplorerBarEventIds.ItemDropped

						' Item drops take ItemDroppedEventArgs, not ItemEventArgs.
						Me.OnItemDropped(TryCast(e, ItemDroppedEventArgs))

						' ItemEnteringEditMode
						'
					Case UltraExplorerBarEventIds.ItemEnteringEditMode

						Me.OnItemEnteringEditMode(TryCast(e, CancelableItemEventArgs))


						' ItemEnteredEditMode
						'
					Case UltraExplorerBarEventIds.ItemEnteredEditMode

						Me.OnItemEnteredEditMode(TryCast(e, ItemEventArgs))


						' ItemExitingEditMode
						'
					Case UltraExplorerBarEventIds.ItemExitingEditMode

						' Exiting edit mode for items uses CancelableItemExitingEditModeEventArgs,
						' the counterpart of the group case above.
						Me.OnItemExitingEditMode( _
							TryCast(e, CancelableItemExitingEditModeEventArgs))


						' ItemExitedEditMode
						'
					Case UltraExplorerBarEventIds.ItemExitedEditMode

						Me.OnItemExitedEditMode(TryCast(e, ItemEventArgs))

						' ItemRemoving
						'
					Case UltraExplorerBarEventIds.ItemRemoving

						Me.OnItemRemoving(TryCast(e, CancelableItemEventArgs))


						' ItemRemoved
						'
					Case UltraExplorerBarEventIds.ItemRemoved

						Me.OnItemRemoved(TryCast(e, ItemEventArgs))

						' Navigation
					Case UltraExplorerBarEventIds.NavigationContextMenuInitializing

						Me.OnNavigationContextMenuInitializing( _
							TryCast(e, CancelableNavigationContextMenuInitializingEventArgs))

					Case UltraExplorerBarEventIds.NavigationOptionsDialogDisplaying

						Me.OnNavigationOptionsDialogDisplaying( _
							TryCast(e, CancelableNavigationOptionsDialogDisplayingEventArgs))


					Case UltraExplorerBarEventIds.OpenInNewWindow

						' OpenInNewWindow expects OpenInNewWindowEventArgs; any other args type
						' ends in the ArgumentException from OnOpenInNewWindow.
						Me.OnOpenInNewWindow(TryCast(e, OpenInNewWindowEventArgs))
					Case UltraExplorerBarEventIds.SelectedGroupChanging

						Me.OnSelectedGroupChanging(TryCast(e, CancelableGroupEventArgs))

					Case UltraExplorerBarEventIds.SelectedGroupChanged

						Me.OnSelectedGroupChanged(TryCast(e, GroupEventArgs))

				End Select
			Finally

				' This runs even when a handler throws, so the in-progress count stays balanced;
				' the exception still reaches whoever called FireEvent.
				Me.EventManager.DecrementInProgress(id)
			End Try
		End Sub

#End Region ' Events

	End Class
End Namespace
