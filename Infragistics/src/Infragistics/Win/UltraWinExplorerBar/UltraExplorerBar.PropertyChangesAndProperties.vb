' Holds the explorer bar's core browsable properties and the logic that reacts when they or their
' sub-objects change. Most setters return early when the value is unchanged, validate the new
' value, store it, mark layout caches stale (VisibleGroupsManager flags, version counters,
' ControlUIElement.DirtyChildElements) and then call NotifyPropChange. Appearance holders, the
' appearances collection and other sub-objects are wired to one cached SubObjectPropChangeHandler
' delegate, so their changes arrive in OnSubObjectPropChanged, which finds the source by reference
' and dirties only the caches that change can affect. ActiveGroup and ActiveItem exclude each
' other: setting one clears the other, and each fires a cancelable Changing event before the
' Changed event. The Resolved properties turn a Default setting into a value chosen from the
' current style.
#Region "Namespace imports"

Imports System.ComponentModel

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinScrollBar

#End Region 'Namespace imports

Namespace Infragistics.Win.UltraWinExplorerBar

    Partial Public Class UltraExplorerBar
        Inherits UltraControlBase


#Region "Member Variables"

        ' private member variables -- in alphabetical order
        '
        Private _acceptsFocus As DefaultableBoolean
        ''' <summary>
        ''' The active group. The ActiveGroup and ActiveItem setters each clear the other field, so
        ''' after either setter runs, at most one of this and _activeItem is non-Nothing.
        ''' </summary>
        Private _activeGroup As UltraExplorerBarGroup
        Private _activeItem As UltraExplorerBarItem
        ''' <summary>
        ''' The serialization default is True. AnimationEnabledResolved also requires one of the
        ''' animating styles before animation is reported as on.
        ''' </summary>
        Private _animationEnabled As Boolean
        Private _animationSpeed As AnimationSpeed
        ''' <summary>
        ''' Created on first access to the Appearances getter, which also subscribes the shared
        ''' sub-object handler to it.
        ''' </summary>
        Private _appearances As AppearancesCollection
        Private _borderStyle As UIElementBorderStyle
        ''' <summary>
        ''' The ColumnCount setter keeps this between 1 and 10, and 1 is the value that is not
        ''' serialized.
        ''' </summary>
        Private _columnCount As Integer
        ''' <summary>
        ''' Spacing between columns. The setter keeps it between 0 and 100, and 5 is the value that
        ''' is not serialized.
        ''' </summary>
        Private _columnSpacing As Integer
        Private _groupSettings As UltraExplorerBarGroupSettings
        Private _itemSettings As UltraExplorerBarItemSettings
        ''' <summary>
        ''' OnSubObjectPropChanged compares a change's source with this by reference. A match marks
        ''' the resolved margins and the group positions dirty.
        ''' </summary>
        Private _margins As Margins

        ' keeps track of the last time a item sort specific change was made to the control
        ' because that change impacts sort caches
        '

        ' is the customization cusror active over the QuickButton
        '
        Private _scrollBarLook As ScrollBarLook
        ''' <summary>
        ''' Cached so that every AddHandler and its matching RemoveHandler pass the same delegate
        ''' instance. Without that, an unhook could fail to match the earlier hook.
        ''' </summary>
        Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler

#End Region ' Member Variables

#Region "Properties"

#Region "Browsable"

#Region "AcceptsFocus"
        ''' <summary>
        ''' Runs the base handling first and then reads the same PropId twice. The first Select
        ''' reads it as an explorer bar PropertyIds value and the second as an UltraControlPropIds
        ''' value, so an id can trigger work in both blocks.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As Infragistics.Win.PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            Select Case CType(e.ChangeInfo.PropId, PropertyIds)

                Case PropertyIds.ActiveGroup, _
                     PropertyIds.ActiveItem, _
                     PropertyIds.Groups, _
                     PropertyIds.SelectedGroup, _
                     PropertyIds.Style

                    ' A Style change alters how items scroll, so every group's item scroll offset
                    ' is reset. Without this, an offset computed under the old style would carry
                    ' over.
                    If CType(e.ChangeInfo.PropId, PropertyIds) = PropertyIds.Style Then
                        ' to ensure that all items in our collection have their scroll positions reset
                        Me.ResetAllGroupItemScrollPositions()
                    End If

                    ' For the ActiveGroup property only -- if the vertical group headers
                    ' will not have been displayed in the NavigationAreaUIElement then we can 
                    ' optimize by not dirtying the positions of all of the groups. OTOH, 
                    ' the vertical heights take part of the NavigationAreaUIElement's height 
                    ' into account and if it's 0 (i.e. there aren't enough pixels) then the
                    ' groups aren't laid out and we don't rebuild the ChildElements. So in that
                    ' case let's go ahead and dirty everything -- The base setting has already
                    ' taken care of reseting the ImageSize for the groups
                    '
                    If CType(e.ChangeInfo.PropId, PropertyIds) = PropertyIds.ActiveGroup Then

                        ' Example: with the ExplorerBar style, the ExplorerBar view style and
                        ' large header images resolved, exclude is True and the group layout is
                        ' left alone. If any one of the three is False, everything below is
                        ' dirtied and rebuilt.
                        Dim exclude As Boolean = Me.IsExplorerBarStyle AndAlso Me.IsViewStyleExplorerBar AndAlso Me.UseLargeGroupHeaderImagesResolved

                        If Not exclude Then
                            ' UIElement is Nothing until the control's element tree exists, and
                            ' there is nothing to rebuild before then.
                            If Not Me.UIElement Is Nothing Then
                                Me.VisibleGroupsManager.GroupPositionsDirty = True
                                Me.VisibleGroupsManager.VisibleGroupsDirty = True
                                ' Although we reset these flags, make sure to run 
                                ' the VerifyVisibleGroups code to prevent unexpected state
                                ' in the future. Cases sensitive to the state of these 
                                ' variables frequently rely on being able to call
                                ' VerifyVisibleGroups rather than checking the flags, so
                                ' we should always be sure that it does everything they expect.
                                Me.VisibleGroupsManager.VerifyVisibleGroups()
                                ' Runs after VerifyVisibleGroups so that the child elements are
                                ' rebuilt from the recomputed group list rather than a stale one.
                                Me.UIElement.DirtyChildElements()

                            End If
                        End If
                    End If

                    ' Call these routines inside of a try-catch in case
                    ' we are running in the IDE. This will prevent errors
                    ' from popping up in the designer.
                    '
                    Try
                        ' If this is the designer then those property changes can
                        ' affect whether a verb can be selected or not so update
                        ' the context menu to reflect any changes.
                        '
                        If Me.DesignMode Then
                            ' This runs only at design time, where it refreshes which designer
                            ' verbs are enabled in the context menu.
                            Me.ContextMenuManager.SetVerbsEnabledStatus()
                        End If

                    Catch ex As Exception

                        ' FxCop - Do not catch "general" exception types
                        ' it is better to catch "specific" exception types.
                        ' Me is never null, so this if statement does nothing. It is needed so
                        ' the compiler knows it can throw the exception after this block.
                        '
                        If Me Is Nothing Then
                            Throw ex
                        End If
                    End Try

                ' No layout work is needed for the animation settings. The empty case only matches
                ' these ids so that they do nothing here.
                Case PropertyIds.AnimationEnabled, _
                     PropertyIds.AnimationSpeed

                ' A control appearance change can affect how every child element looks, so the
                ' whole child element tree is rebuilt.
                Case PropertyIds.Appearance
                    If Not Me.UIElement Is Nothing Then
                        Me.UIElement.DirtyChildElements()
                    End If

                ' The scroll bar look only takes effect after the child elements are recreated.
                Case PropertyIds.ScrollBarLook
                    If Not Me.UIElement Is Nothing Then
                        Me.UIElement.DirtyChildElements()
                    End If

                ' The overflow button area only exists in the Outlook navigation pane style, so
                ' other styles skip the rebuild.
                Case PropertyIds.NavigationOverflowButtonAreaAppearance
                    If Me.IsOutlookNavigationPaneStyle Then
                        Me.NavigationAreaUIElement.DirtyChildElements(True)
                    End If

                ' The splitter appearance only matters in the Outlook navigation pane style. In
                ' that style the whole control element is dirtied, not just the navigation area.
                Case PropertyIds.NavigationSplitterAppearance
                    If Me.IsOutlookNavigationPaneStyle Then
                        Me.UIElement.DirtyChildElements(True)
                    End If

            End Select

            ' This second Select handles ids defined by the control base class rather than by the
            ' explorer bar.
            Select Case CType(e.ChangeInfo.PropId, UltraControlPropIds)
                Case UltraControlPropIds.SupportThemes
                    ' Switching theme support changes how the hosted container controls draw, so
                    ' all of them are flagged for refresh along with the element rebuild.
                    Me.AllContainerControlsNeedRefresh = True

                    If Not Me.UIElement Is Nothing Then
                        Me.UIElement.DirtyChildElements(True)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Handles change notifications from every sub-object wired to SubObjectPropChangeHandler.
        ''' Before the control is Created, it only flags the visible groups and their positions for
        ''' recomputation. After creation, it branches on which sub-object raised the change,
        ''' compared by reference, and dirties the caches that sub-object can affect.
        ''' </summary>
        Protected Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            If Me.Created Then
                ' Header heights are cached per group, and any group settings change may alter
                ' them. The caches are cleared before the branching below, so the group settings
                ' branch also sees fresh heights.
                If propChangeInfo.Source Is Me._groupSettings Then
                    Me.Groups.DirtyCachedHeaderHeights()
                End If

                ' A change to the control's own appearance is checked first. Such a change is
                ' re-raised as Appearance, and the element tree is rebuilt.
                If Me.HasAppearance AndAlso propChangeInfo.Source Is appearanceHolder.RootAppearance Then
                    ' ChangeInfo.PropId will be Nothing if Appearance.ResetSomeProp was called
                    Me.NotifyPropChange(PropertyIds.Appearance, propChangeInfo)

                    ' A new image or font can change the size of group headers, so group positions
                    ' must be recomputed.
                    If (propChangeInfo.FindPropId(AppearancePropIds.Image) IsNot Nothing) OrElse _
                       (propChangeInfo.FindPropId(AppearancePropIds.FontData) IsNot Nothing) Then

                        ' The size of the image might change, reset sizes
                        Me.VisibleGroupsManager.GroupPositionsDirty = True
                    End If

                    ' Hosted container controls may draw with this appearance, so they are flagged
                    ' for refresh as well.
                    Me.AllContainerControlsNeedRefresh = True
                    Me.ControlUIElement.DirtyChildElements()
                Else
                    If propChangeInfo.Source Is Me._groupSettings Then
                        Me.NotifyPropChange(PropertyIds.GroupSettings, propChangeInfo)

                        ' A Style change in the group settings changes item metrics. The cached
                        ' item metrics are dropped, and scroll offsets are reset as in the Style
                        ' case of OnPropertyChanged.
                        If Not propChangeInfo.FindPropId(PropertyIds.Style) Is Nothing Then
                            Me.Metrics.Item.ResetCachedMetrics()

                            Me.ResetAllGroupItemScrollPositions()
                        End If

                        Me.VisibleGroupsManager.GroupPositionsDirty = True

                        ' Header visibility decides which groups can be activated, so that set is
                        ' recomputed.
                        If Not propChangeInfo.FindPropId(PropertyIds.HeaderVisible) Is Nothing Then
                            Me.VisibleGroupsManager.ActivateableGroupsDirty = True
                        End If

                        ' Item ordering depends on the sort mode and on the comparer. Bumping both
                        ' counters, for example _itemSortVersion from 3 to 4, makes anything that
                        ' recorded version 3 treat its sorted or visible item data as out of date.
                        If Not propChangeInfo.FindPropId(PropertyIds.ItemSort) Is Nothing OrElse Not propChangeInfo.FindPropId(PropertyIds.ItemSortComparer) Is Nothing Then
                            Me.VisibleItemsVersion += 1
                            Me._itemSortVersion += 1
                        End If

                        ' Unlike the item settings branch, every group settings change bumps the
                        ' item height and position versions, whatever property changed.
                        Me.BumpItemHeightVersion()
                        Me.BumpItemPositionsVersion()
                        Me.AllContainerControlsNeedRefresh = True
                        Me.ControlUIElement.DirtyChildElements()

                        ' Notify accessibility clients that the object has changed.
                        Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1)

                    ElseIf propChangeInfo.Source Is Me._itemSettings Then
                        ' Changes to item settings are re-raised as ItemSettings. Only the six ids
                        ' tested below can change item size or placement.
                        Me.NotifyPropChange(PropertyIds.ItemSettings, propChangeInfo)

                        ' Image, font, style, indent, height and line count can each change how
                        ' large an item is. Only these trigger the position and height
                        ' invalidation, while any other item setting just rebuilds the elements.
                        If Not propChangeInfo.FindPropId(AppearancePropIds.Image) Is Nothing OrElse _
                           Not propChangeInfo.FindPropId(AppearancePropIds.FontData) Is Nothing OrElse _
                           Not propChangeInfo.FindPropId(PropertyIds.Style) Is Nothing OrElse _
                           Not propChangeInfo.FindPropId(PropertyIds.Indent) Is Nothing OrElse _
                           Not propChangeInfo.FindPropId(PropertyIds.Height) Is Nothing OrElse _
                           Not propChangeInfo.FindPropId(PropertyIds.MaxLines) Is Nothing Then

                            Me.VisibleGroupsManager.GroupPositionsDirty = True

                            Me.BumpItemHeightVersion()
                            Me.BumpItemPositionsVersion()
                        End If

                        ' Every item settings change rebuilds the child elements, even when no
                        ' size-affecting id was found.
                        Me.ControlUIElement.DirtyChildElements()

                        ' Notify accessibility clients that the object has changed.
                        Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1)

                    ElseIf Me.HasAppearance AndAlso propChangeInfo.Source Is appearanceHolder.RootAppearance Then
                        Me.NotifyPropChange(PropertyIds.Appearance, propChangeInfo)

                    ElseIf propChangeInfo.Source Is Me._appearances Then
                        Me.NotifyPropChange(PropertyIds.Appearances, propChangeInfo)

                    ElseIf propChangeInfo.Source Is Me._groups Then
                        ' Any change in the groups collection can add, remove or hide groups, so
                        ' the visible and activateable group sets are always recomputed.
                        Me.NotifyPropChange(PropertyIds.Groups, propChangeInfo)

                        Me.VisibleGroupsManager.VisibleGroupsDirty = True
                        Me.VisibleGroupsManager.ActivateableGroupsDirty = True

                        ' These ids change the item area's size or margins, which affects how much
                        ' space the scroll bars need. The scroll bar metrics, group positions and
                        ' item versions are all refreshed.
                        If Not propChangeInfo.FindPropId(PropertyIds.Style) Is Nothing OrElse _
                           Not propChangeInfo.FindPropId(PropertyIds.ItemAreaOuterMargins) Is Nothing OrElse _
                           Not propChangeInfo.FindPropId(PropertyIds.ItemAreaInnerMargins) Is Nothing OrElse _
                           Not propChangeInfo.FindPropId(PropertyIds.BorderStyleItemArea) Is Nothing OrElse _
                           Not propChangeInfo.FindPropId(PropertyIds.MaxLines) Is Nothing OrElse _
                           Not propChangeInfo.FindPropId(PropertyIds.ContainerHeight) Is Nothing Then

                            Me.ResetScrollbarMetrics()
                            Me.VisibleGroupsManager.GroupPositionsDirty = True
                            Me.BumpItemHeightVersion()
                            Me.BumpItemPositionsVersion()
                        End If

                        Me.ControlUIElement.DirtyChildElements()

                        ' Notify accessibility clients that the object has changed.
                        Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1)

                    ElseIf propChangeInfo.Source Is Me._margins Then
                        ' Margin changes are re-raised as Margins. The resolved margins are
                        ' flagged for recomputation, and the groups are repositioned to fit the
                        ' new space.
                        Me.NotifyPropChange(PropertyIds.Margins, propChangeInfo)
                        Me.marginsResolvedDirty = True
                        Me.VisibleGroupsManager.GroupPositionsDirty = True
                        Me.ControlUIElement.DirtyChildElements()

                    ElseIf propChangeInfo.Source Is Me._scrollBarLook Then

                        ' The notification is only forwarded here, and no caches are dirtied in
                        ' this branch.
                        Me.NotifyPropChange(PropertyIds.ScrollBarLook, propChangeInfo)

                    ElseIf Me.HasNavigationOverflowButtonAreaAppearance AndAlso _
                           (propChangeInfo.Source Is Me.navigationOverflowButtonAreaAppearanceHolder.RootAppearance) Then

                        ' The overflow button area appearance is only checked when its holder
                        ' exists, because reading RootAppearance on a missing holder is avoided by
                        ' the Has check.
                        Me.NotifyPropChange(PropertyIds.NavigationOverflowButtonAreaAppearance, propChangeInfo)

                    ElseIf Me.HasNavigationSplitterAppearance AndAlso (propChangeInfo.Source Is Me.navigationSplitterAppearanceHolder.RootAppearance) Then
                        ' The splitter appearance is only checked when its holder exists, because
                        ' the Has check comes before RootAppearance is read.
                        Me.NotifyPropChange(PropertyIds.NavigationSplitterAppearance, propChangeInfo)

                    End If
                End If
            Else
                ' Before creation, nothing is rebuilt. Flagging the group data ensures that the
                ' first layout pass computes it from scratch.
                Me.VisibleGroupsManager.GroupPositionsDirty = True
                Me.VisibleGroupsManager.VisibleGroupsDirty = True
            End If
        End Sub

        ''' <summary>
        ''' The delegate is created on first use and then reused, so every subscribe and unsubscribe
        ''' in this class passes the same instance.
        ''' </summary>
        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                If Me._subObjectPropChangeHandler Is Nothing Then
                    Me._subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                End If

                Return Me._subObjectPropChangeHandler
            End Get
        End Property

        ''' <summary>
        ''' Stores the tri-state focus preference. AcceptsFocusResolved turns Default into a
        ''' style-dependent answer.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_P_AcceptsFocus")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property AcceptsFocus() As DefaultableBoolean
            Get
                Return Me._acceptsFocus
            End Get
            Set(ByVal value As DefaultableBoolean)
                ' Nothing is done for an unchanged value, so the rebuild and the notification
                ' happen only on a real change.
                If value <> Me._acceptsFocus Then
                    Me._acceptsFocus = value
                    ' The control's selectable setting is re-evaluated from the new value before
                    ' the elements are rebuilt and the change is announced.
                    Me.VerifySelectableControlStyleSetting()

                    Me.ControlUIElement.DirtyChildElements()

                    Me.NotifyPropChange(PropertyIds.AcceptsFocus)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Default is the value that is not serialized. Setting True or False explicitly makes the
        ''' property persist.
        ''' </summary>
        Protected Function ShouldSerializeAcceptsFocus() As Boolean
            Return Me._acceptsFocus <> DefaultableBoolean.Default
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAcceptsFocus()
            Me.AcceptsFocus = DefaultableBoolean.Default
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property AcceptsFocusResolved() As Boolean
            Get
                ' Example: with AcceptsFocus set to Default in the VisualStudio2005 toolbox style,
                ' the result is True. An explicit True or False is returned as it is.
                Select Case Me.AcceptsFocus

                    Case DefaultableBoolean.Default
                        ' Only the ExplorerBar and VisualStudio2005 toolbox styles take focus by
                        ' default.
                        Return Me.IsExplorerBarStyle OrElse Me.IsVisualStudio2005ToolboxStyle

                    Case DefaultableBoolean.True
                        Return True

                    Case DefaultableBoolean.False
                        Return False

                    Case Else
                        ' Reached only when an undefined DefaultableBoolean value was cast in.
                        ' Such a value resolves to False.
                        Debug.Fail("Unknown value for Accept Scope. - Shouldn't get here.")
                        Return False

                End Select
            End Get
        End Property

#End Region ' AcceptsFocus

#Region "ActiveGroup"
        ''' <summary>
        ''' Setting the active group clears the active item. The new group must belong to this
        ''' control and be activateable, and the change can be vetoed by a handler of the Changing
        ''' event.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public Property ActiveGroup() As UltraExplorerBarGroup
            Get
                Return Me._activeGroup
            End Get
            Set(ByVal value As UltraExplorerBarGroup)
                ' Re-setting the current group is a no-op, so no events are raised for it.
                If value Is Me._activeGroup Then
                    Return
                End If

                If Not value Is Nothing Then
                    ' A group belonging to another explorer bar, or to none, is rejected before
                    ' any event is raised.
                    If value.ExplorerBar Is Nothing OrElse Not value.ExplorerBar Is Me Then
                        Throw New ArgumentException(SR.GetString("LE_V2_Exception_25"))
                    End If

                    If Not value.IsActivateable Then
                        Throw New ArgumentException(SR.GetString("LE_V2_Exception_26"))
                    End If
                End If

                ' fire the ActiveGroupChanging event
                '
                Dim e As CancelableGroupEventArgs = _
                    New CancelableGroupEventArgs(value, False)
                ' The Changing event fires before any state changes. A handler that sets Cancel
                ' leaves the active group and item as they were.
                Me.FireEvent(UltraExplorerBarEventIds.ActiveGroupChanging, e)

                If e.Cancel Then
                    Return
                End If

                ' Raised for the whole switch and cleared in Finally, so the flag is restored even
                ' if an event handler throws.
                Me.dontProcessOnLeaveEditor = True
                Try
                    Dim oldGroup As UltraExplorerBarGroup = Me._activeGroup
                    Dim oldItem As UltraExplorerBarItem = Me._activeItem
                    Me._activeGroup = value
                    ' The active group and the active item exclude each other, so the item is
                    ' cleared whenever a group is activated.
                    Me._activeItem = Nothing
                    Me.isQuickCustomizeButtonActive = False

                    ' Resetting the active group causes the previously active group
                    ' and new active group to be dirtied so we need to take care
                    ' of any header height caching that resides in the structure
                    '
                    Dim dirtyHeights As Boolean = False

                    ' Some header styles are taller when active. Both the newly active group and
                    ' the previously active group have their cached header heights cleared when
                    ' their height depends on the Active state.
                    If Not Me._activeGroup Is Nothing AndAlso Me._activeGroup.DoesHeaderHeightChangeWithState(GroupHeaderState.Active) Then
                        Me._activeGroup.DirtyCachedHeaderHeight()
                        dirtyHeights = True
                    End If

                    If Not oldGroup Is Nothing AndAlso oldGroup.DoesHeaderHeightChangeWithState(GroupHeaderState.Active) Then
                        oldGroup.DirtyCachedHeaderHeight()
                        dirtyHeights = True
                    End If

                    ' The visible group list is recomputed only when a header height actually
                    ' changed, so that groups are repositioned for the new heights.
                    If dirtyHeights Then
                        If Not Me._activeGroup Is Nothing OrElse Not oldGroup Is Nothing Then
                            Me.VisibleGroupsManager.VisibleGroupsDirty = True
                            Me.VisibleGroupsManager.VerifyVisibleGroups()
                        End If
                    End If

                    Me.ControlUIElement.DirtyChildElements()

                    Me.NotifyPropChange(PropertyIds.ActiveGroup)

                    ' The Changed event fires after the fields, the elements and the property
                    ' notification are updated. Handlers therefore read the new state.
                    Me.FireEvent(UltraExplorerBarEventIds.ActiveGroupChanged, New GroupEventArgs(value))

                    ' Change the "cell" out of edit mode if necessary. Cells already have the code for this, but
                    ' groups and items do not, so we need to add it in here
                    If oldItem IsNot Nothing AndAlso oldItem.IsInEditMode Then
                        ' Edit mode is left on the previously active item, or failing that the
                        ' previous group, after the Changed event has fired.
                        Me.ExitEditMode(oldItem)
                    ElseIf oldGroup IsNot Nothing AndAlso oldGroup.IsInEditMode Then
                        Me.ExitEditMode(oldGroup)
                    End If

                    If Me.ActiveGroup IsNot Nothing Then
                        ' Accessibility clients are told which element now has focus, using the
                        ' group's accessible index.
                        Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Focus, Me.GetAccessibleIndex(Me.ActiveGroup))
                    End If
                Finally
                    Me.dontProcessOnLeaveEditor = False
                End Try
            End Set
        End Property
#End Region ' ActiveGroup

#Region "ActiveItem"
        ''' <summary>
        ''' Setting the active item clears the active group. This mirrors ActiveGroup, with an extra
        ''' rule that in the ExplorerBar style the item's group must be expanded.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public Property ActiveItem() As UltraExplorerBarItem
            Get
                Return Me._activeItem
            End Get
            Set(ByVal value As UltraExplorerBarItem)
                If value Is Me._activeItem Then
                    Return
                End If

                If Not value Is Nothing Then
                    ' An item belonging to another explorer bar, or to none, is rejected before
                    ' any event is raised.
                    If value.ExplorerBar Is Nothing OrElse Not value.ExplorerBar Is Me Then
                        Throw New ArgumentException(SR.GetString("LE_V2_Exception_27"))
                    End If

                    ' In the ExplorerBar style, an item inside a collapsed group cannot become
                    ' active. Other styles skip this check.
                    If Me.IsExplorerBarStyle AndAlso Not value.Group Is Nothing AndAlso Not value.Group.Expanded Then
                        Throw New ArgumentException(SR.GetString("LER_Exception_CannotActivateItemInCollapsedGroup"))
                    End If

                    If Not value.IsActivateable Then
                        Throw New ArgumentException(SR.GetString("LE_V2_Exception_28"))
                    End If
                End If

                ' fire the ActiveItemChanging event
                '
                Dim e As CancelableItemEventArgs = _
                    New CancelableItemEventArgs(value, False)
                ' The Changing event fires before any state changes. Setting Cancel keeps the
                ' current active item and group.
                Me.FireEvent(UltraExplorerBarEventIds.ActiveItemChanging, e)

                If e.Cancel Then
                    Return
                End If

                ' The flag is held for the whole switch and restored in Finally, even if a handler
                ' throws.
                Me.dontProcessOnLeaveEditor = True
                Try
                    Dim oldItem As UltraExplorerBarItem = Me._activeItem
                    Dim oldGroup As UltraExplorerBarGroup = Me._activeGroup
                    Me._activeItem = value
                    ' Clears the group to keep the rule that only one of the active group and the
                    ' active item is set.
                    Me._activeGroup = Nothing
                    Me.isQuickCustomizeButtonActive = False

                    Me.ControlUIElement.DirtyChildElements()

                    Me.NotifyPropChange(PropertyIds.ActiveItem)

                    ' The Changed event fires after the fields and the elements are updated.
                    Me.FireEvent(UltraExplorerBarEventIds.ActiveItemChanged, New ItemEventArgs(value))

                    ' Change the "cell" out of edit mode if necessary. Cells already have the code for this, but
                    ' groups and items do not, so we need to add it in here
                    If oldItem IsNot Nothing AndAlso oldItem.IsInEditMode Then
                        ' The previously active item leaves edit mode, or failing that the
                        ' previous group, as in ActiveGroup.
                        Me.ExitEditMode(oldItem)
                    ElseIf oldGroup IsNot Nothing AndAlso oldGroup.IsInEditMode Then
                        Me.ExitEditMode(oldGroup)
                    End If

                    If Me.ActiveItem IsNot Nothing Then
                        Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Focus, Me.GetAccessibleIndex(Me.ActiveItem))
                    End If
                Finally
                    Me.dontProcessOnLeaveEditor = False
                End Try
            End Set
        End Property
#End Region ' ActiveItem

#Region "AnimationEnabled"
        ''' <summary>
        ''' Stores the user's preference. AnimationEnabledResolved decides whether animation
        ''' actually runs in the current style.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_P_AnimationEnabled")> _
            <LocalizedCategory("LC_Behavior")> _
        Public Property AnimationEnabled() As Boolean
            Get
                Return Me._animationEnabled
            End Get
            Set(ByVal Value As Boolean)
                If Value = Me._animationEnabled Then
                    Return
                End If

                Me._animationEnabled = Value
                Me.NotifyPropChange(PropertyIds.AnimationEnabled)
            End Set
        End Property
        ''' <summary>
        ''' True is the value that is not serialized, matching ResetAnimationEnabled.
        ''' </summary>
        Protected Function ShouldSerializeAnimationEnabled() As Boolean
            Dim defaultVal As Boolean = True
            Return Me._animationEnabled <> defaultVal
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAnimationEnabled()
            Me.AnimationEnabled = True
        End Sub

        ''' <summary>
        ''' Example: with AnimationEnabled True in the Outlook navigation pane style, this returns
        ''' False. In the ExplorerBar, Toolbox or Listbar style it returns True. When
        ''' AnimationEnabled is False, it is always False.
        ''' </summary>
        Friend ReadOnly Property AnimationEnabledResolved() As Boolean
            Get
                If Not Me.AnimationEnabled Then
                    Return False
                End If

                Return Me.IsExplorerBarStyle OrElse Me.IsToolboxStyle OrElse Me.IsListbarStyle

            End Get

        End Property
#End Region ' AnimationEnabled

#Region "AnimationSpeed"
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraExplorerBar_P_AnimationSpeed")> _
        Public Property AnimationSpeed() As AnimationSpeed
            Get
                Return Me._animationSpeed
            End Get
            Set(ByVal value As AnimationSpeed)
                If value = Me._animationSpeed Then
                    Return
                End If

                ' The range check runs after the equality check and rejects values that are not
                ' members of AnimationSpeed.
                If Not System.Enum.IsDefined(GetType(AnimationSpeed), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_29"))
                End If

                Me._animationSpeed = value
                Me.NotifyPropChange(PropertyIds.AnimationSpeed)
            End Set
        End Property
        ''' <summary>
        ''' Medium is the value that is not serialized, matching ResetAnimationSpeed.
        ''' </summary>
        Protected Friend Function ShouldSerializeAnimationSpeed() As Boolean
            Return Me._animationSpeed <> Infragistics.Win.UltraWinExplorerBar.AnimationSpeed.Medium
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAnimationSpeed()
            Me.AnimationSpeed = Infragistics.Win.UltraWinExplorerBar.AnimationSpeed.Medium
        End Sub
#End Region ' AnimationSpeed

#Region "Appearance"
        ''' <summary>
        ''' The holder is created lazily and subscribed to the shared handler, so that changes to
        ''' the appearance's own properties reach OnSubObjectPropChanged.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_P_Appearance"), _
        LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Appearance() As AppearanceBase
            Get
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, _
                        Me.SubObjectPropChangeHandler
                End If

                ' The holder is rebound to the current Appearances collection on every read, so a
                ' replaced collection is picked up.
                Me.appearanceHolder.Collection = Me.Appearances
                Return Me.appearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Assigns when no holder exists yet, when the holder has no appearance, or when a
                ' different appearance object is passed. Re-assigning the same object is a no-op.
                If (Me.appearanceHolder Is Nothing) OrElse _
                   (Not Me.appearanceHolder.HasAppearance) OrElse _
                   Not value Is Me.appearanceHolder.Appearance Then

                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder()
                        AddHandler Me.appearanceHolder.SubObjectPropChanged, _
                            Me.SubObjectPropChangeHandler
                    End If

                    Me.appearanceHolder.Collection = Me.Appearances
                    Me.appearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.Appearance)
                End If
            End Set
        End Property
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                ' True only when a holder exists and actually holds an appearance. Reading it
                ' never creates a holder, unlike the Appearance getter.
                Return Not (Me.appearanceHolder Is Nothing) AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property
        Protected Function ShouldSerializeAppearance() As Boolean
            ' Serialized only when an appearance exists and the holder reports that it has
            ' something to persist.
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearance()
            ' Resets only when an appearance exists, so that calling reset on a fresh control does
            ' not create a holder.
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Sub

#End Region ' Appearance

#Region "Appearances"
        ''' <summary>
        ''' The collection is created lazily. Replacing it moves the sub-object subscription from
        ''' the old collection to the new one.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_P_Appearances"), _
        LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property Appearances() As AppearancesCollection
            Get
                If Me._appearances Is Nothing Then
                    Me._appearances = New AppearancesCollection(Me)
                    AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._appearances
            End Get
            Set(ByVal Value As AppearancesCollection)
                ' Re-assigning the same collection is a no-op. Otherwise the old collection is
                ' unsubscribed first, so its later changes no longer reach this control.
                If Not Value Is Me._appearances Then
                    If Not Me._appearances Is Nothing Then
                        RemoveHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me._appearances = Value

                    If Not Me._appearances Is Nothing Then
                        AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                End If
            End Set
        End Property
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeAppearances() As Boolean
            ' An empty or never-created collection is not serialized.
            Return Not (Me._appearances Is Nothing) AndAlso _
                Me._appearances.Count > 0
        End Function
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Sub ResetAppearances()
            ' Unsubscribes the collection and drops it. The next read of Appearances creates a new
            ' empty collection.
            If Not Me._appearances Is Nothing Then
                RemoveHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._appearances = Nothing
            End If
        End Sub

#End Region ' Appearances

#Region "BackColor"
        ''' <summary>
        ''' Hidden from the designer and the editor. It only forwards to the base control.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property BackColor() As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal value As Color)
                MyBase.BackColor = value
            End Set
        End Property

#End Region ' BackColor

#Region "BackgroundImage"

        ''' <summary>
        ''' Hidden from the designer and the editor. It only forwards to the base control.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property BackgroundImage() As System.Drawing.Image
            Get
                Return MyBase.BackgroundImage
            End Get
            Set(ByVal value As System.Drawing.Image)
                MyBase.BackgroundImage = value
            End Set
        End Property

#End Region ' BackgroundImage

#Region "BorderStyle"
        ''' <summary>
        ''' The border style of the whole control. Default is resolved per view style by
        ''' BorderStyleResolved.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_P_BorderStyle"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me._borderStyle
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If value = Me._borderStyle Then
                    Return
                End If

                ' Values that are not members of UIElementBorderStyle are rejected before being
                ' stored.
                If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), value) Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_30"))
                End If

                Me._borderStyle = value
                ' The scroll bar metrics are reset and the elements rebuilt together with the new
                ' border.
                Me.ResetScrollbarMetrics()
                Me.ControlUIElement.DirtyChildElements()
                Me.NotifyPropChange(PropertyIds.BorderStyle)
            End Set
        End Property
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBorderStyle() As Boolean
            ' Default is the value that is not serialized, matching ResetBorderStyle.
            Return Me._borderStyle <> UIElementBorderStyle.Default
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetBorderStyle()
            Me.BorderStyle = UIElementBorderStyle.Default
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                ' Example: Default with the XP or Office2003 view style gives Solid, with the
                ' ExplorerBar view style it gives None, and with any other view style it gives
                ' Inset. A non-Default setting is returned as it is.
                If Me.BorderStyle = UIElementBorderStyle.Default Then
                    If Me.IsViewStyleExplorerBar Then
                        Return UIElementBorderStyle.None
                    ElseIf Me.IsViewStyleXP Then
                        Return UIElementBorderStyle.Solid
                    ElseIf Me.IsViewStyleOffice2003 Then
                        Return UIElementBorderStyle.Solid
                    Else
                        Return UIElementBorderStyle.Inset
                    End If
                Else
                    Return Me.BorderStyle
                End If
            End Get
        End Property

#End Region ' BorderStyle

#Region "CheckedItem"
        ''' <summary>
        ''' Returns the checked state button for the resolved check style. It returns Nothing when
        ''' the style is neither exclusive mode, when no item is checked, or when the found item's
        ''' resolved style is not StateButton.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Property CheckedItem() As UltraExplorerBarItem
            Get

                Dim result As UltraExplorerBarItem = Nothing

                ' Within a group, the active group is looked at, or, when only an item is active,
                ' that item's group.
                If Me.StateButtonCheckStyleResolved = Infragistics.Win.UltraWinExplorerBar.StateButtonCheckStyle.ExclusiveWithinGroup Then
                    If Not Me.ActiveGroup Is Nothing Then
                        result = Me.ActiveGroup.CheckedItem

                    ElseIf Not Me.ActiveItem Is Nothing Then
                        result = Me.ActiveItem.Group.CheckedItem

                    End If

                ElseIf Me.StateButtonCheckStyleResolved = Infragistics.Win.UltraWinExplorerBar.StateButtonCheckStyle.ExclusiveWithinControl Then

                    ' Within the control, the first group in Groups order that has a checked item
                    ' wins.
                    Dim group As UltraExplorerBarGroup
                    For Each group In Me.Groups
                        If Not group.CheckedItem Is Nothing Then
                            result = group.CheckedItem
                            Exit For
                        End If
                    Next

                End If

                If Not result Is Nothing Then
                    ' Only an item whose resolved style is StateButton counts as checked here.
                    If result.SettingsResolved.Style = ItemStyle.StateButton Then
                        Return result
                    End If
                End If

                Return Nothing
            End Get
            Set(ByVal value As UltraExplorerBarItem)
                ' Assigning an item checks it through its own Checked property. Assigning Nothing
                ' does nothing, so it does not uncheck anything.
                If Not value Is Nothing Then
                    value.Checked = True
                End If
            End Set
        End Property
#End Region ' CheckedItem

#Region "ColumnCount"

        ''' <summary>
        ''' The number of group columns. The setter accepts values from 1 to 10.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
         LocalizedDescription("LD_UltraExplorerBar_P_ColumnCount")> _
        Public Property ColumnCount() As Integer
            Get
                Return Me._columnCount
            End Get
            Set(ByVal Value As Integer)
                If Value = Me._columnCount Then
                    Return
                End If

                ' Example: 0 or 11 throws, while 1 through 10 are stored.
                If Value < 1 OrElse Value > 10 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_31"))
                End If

                Me._columnCount = Value
                ' Group positions are flagged in every style, but the child elements are rebuilt
                ' immediately only in the ExplorerBar style.
                Me.VisibleGroupsManager.GroupPositionsDirty = True

                If Me.IsExplorerBarStyle Then
                    Me.ControlUIElement.DirtyChildElements()
                End If

                Me.NotifyPropChange(PropertyIds.ColumnCount)

            End Set
        End Property

        ''' <summary>
        ''' One column is the value that is not serialized, matching ResetColumnCount.
        ''' </summary>
        Protected Friend Function ShouldSerializeColumnCount() As Boolean
            Return Me._columnCount <> 1
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetColumnCount()
            Me.ColumnCount = 1
        End Sub
#End Region ' ColumnCount

#Region "ColumnSpacing"

        ''' <summary>
        ''' The gap between group columns. The setter accepts values from 0 to 100.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_P_ColumnSpacing"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property ColumnSpacing() As Integer
            Get
                Return Me._columnSpacing
            End Get
            Set(ByVal Value As Integer)
                If Value = Me._columnSpacing Then
                    Return
                End If

                ' Example: -1 or 101 throws, while 0 through 100 are stored.
                If Value < 0 OrElse Value > 100 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_32"))
                End If

                Me._columnSpacing = Value
                ' As in ColumnCount, group positions are always flagged, and the child elements
                ' are rebuilt only in the ExplorerBar style.
                Me.VisibleGroupsManager.GroupPositionsDirty = True

                If Me.IsExplorerBarStyle Then
                    Me.ControlUIElement.DirtyChildElements()
                End If

                Me.NotifyPropChange(PropertyIds.ColumnSpacing)
            End Set
        End Property

        ''' <summary>
        ''' A spacing of 5 is the value that is not serialized, matching ResetColumnSpacing.
        ''' </summary>
        Protected Friend Function ShouldSerializeColumnSpacing() As Boolean
            Return Me._columnSpacing <> 5
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetColumnSpacing()
            Me.ColumnSpacing = 5
        End Sub

#End Region ' ColumnSpacing

#End Region ' Browsable

#End Region ' Properties

    End Class  ' UltraExplorerBar


End Namespace
