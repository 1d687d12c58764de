' Supplies the UltraExplorerBar control's layout, image, margin, navigation-pane and settings
' properties, plus a computed flags value that describes the active group or item. Settings
' objects, collections, margins and the overflow-area appearance holder are created on first
' access, and most of them attach the control's SubObjectPropChangeHandler so that changes inside
' them reach the control. Value setters ignore unchanged values, validate ranges where needed, and
' mark group positions, cached image sizes or child UI elements dirty before calling
' NotifyPropChange. Each designer-visible property has a ShouldSerialize/Reset pair, and the
' defaults they compare against are the same values the Reset methods restore. MarginsResolved
' turns the unset (-1) sides of Margins into style-dependent values and caches the result until
' marginsResolvedDirty is set again.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing
Imports System.Security
Imports System.Windows.Forms

Imports Infragistics.Shared 
Imports Infragistics.Shared.Serialization

Imports Infragistics.Win

Imports System.Runtime.InteropServices
Imports System.Security.Permissions

#End Region

Namespace Infragistics.Win.UltraWinExplorerBar

#Region "UltraExplorerBar Class"

    Partial Public Class UltraExplorerBar
        Inherits Infragistics.Win.UltraControlBase

#Region "Member Variables"

#Region "Key Action Mapping Collection"

        ''' <summary>
        ''' Stays Nothing until KeyActionMappings is first read, which creates it.
        ''' </summary>
        Private _keyActionMappings As UltraExplorerBarKeyActionMappingsCollection

#End Region ' Key Action Mapping Collection

#End Region ' Member Variables

#Region "CurrentState"

        ''' <summary>
        ''' Rebuilt on every read, and no value is cached. The getter starts with no flags and ORs
        ''' in one UltraExplorerBarStates flag for each condition that holds, so the result combines
        ''' the active group and item position, the neighbouring groups' state, the current style,
        ''' edit mode and tab targets. It is hidden from the property grid and from designer
        ''' serialization because it is derived entirely from other state.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CurrentState() As UltraExplorerBarStates
            Get
                ' An unassigned enum local starts at zero, which means no flags are set.
                Dim state As UltraExplorerBarStates

                If ActiveGroup IsNot Nothing Then
                    state = state Or UltraExplorerBarStates.ActiveGroupExists
                End If
                If ActiveGroup IsNot Nothing AndAlso ActiveGroup.Expanded Then
                    state = state Or UltraExplorerBarStates.ActiveGroupExpanded
                End If
                ' VisibleIndex 0 means the group is first among the visible groups. With only one
                ' visible group, both the first-group and last-group flags below get set.
                If ActiveGroup IsNot Nothing AndAlso ActiveGroup.VisibleIndex = 0 Then
                    state = state Or UltraExplorerBarStates.ActiveGroupIsFirstGroup
                End If
                ' Example: with 4 visible groups, an active group at VisibleIndex 3 gets
                ' ActiveGroupIsLastGroup.
                If ActiveGroup IsNot Nothing AndAlso ActiveGroup.VisibleIndex = VisibleGroups.Count - 1 Then
                    state = state Or UltraExplorerBarStates.ActiveGroupIsLastGroup
                End If
                If ActiveItem IsNot Nothing Then
                    state = state Or UltraExplorerBarStates.ActiveItemExists
                End If
                ' ActivateableIndex counts only the activateable items of the item's group, so an
                ' item can be first here even when non-activateable items are shown above it.
                If ActiveItem IsNot Nothing AndAlso ActiveItem.ActivateableIndex = 0 Then
                    state = state Or UltraExplorerBarStates.ActiveItemIsFirstItemInGroup
                End If
                ' Example: a group with 5 activateable items marks the item at ActivateableIndex 4
                ' as last.
                If ActiveItem IsNot Nothing AndAlso ActiveItem.Group IsNot Nothing AndAlso ActiveItem.ActivateableIndex = ActiveItem.Group.ActivateableItems.Count - 1 Then
                    state = state Or UltraExplorerBarStates.ActiveItemIsLastItemInGroup
                End If
                ' Compares by reference against LastVisibleGroup, not by index.
                If ActiveItem IsNot Nothing AndAlso ActiveItem.Group IsNot Nothing AndAlso ActiveItem.Group Is LastVisibleGroup Then
                    state = state Or UltraExplorerBarStates.ActiveItemIsInLastGroup
                End If
                If ActiveItem IsNot Nothing AndAlso ActiveItem.Group IsNot Nothing AndAlso ActiveItem.Group.VisibleIndex = 0 Then
                    state = state Or UltraExplorerBarStates.ActiveItemIsInFirstGroup
                End If
                ' The combined flags below are set when either the group or the item qualifies, so
                ' both objects can contribute at the same time.
                If ActiveGroup IsNot Nothing OrElse ActiveItem IsNot Nothing Then
                    state = state Or UltraExplorerBarStates.ActiveGroupOrItemExists
                End If
                ' Because of the OrElse, an active item at visible index 0 in its group sets this
                ' flag even if the active group is not first.
                If (ActiveGroup IsNot Nothing AndAlso ActiveGroup.VisibleIndex = 0) OrElse (ActiveItem IsNot Nothing AndAlso ActiveItem.VisibleIndex = 0) Then
                    state = state Or UltraExplorerBarStates.ActiveGroupOrItemIsFirst
                End If
                ' For the item, "last" means last among its own group's VisibleItems. For the
                ' group, it means identity with LastVisibleGroup.
                If (ActiveGroup IsNot Nothing AndAlso ActiveGroup Is LastVisibleGroup) OrElse (ActiveItem IsNot Nothing AndAlso ActiveItem.Group IsNot Nothing AndAlso ActiveItem.VisibleIndex = ActiveItem.Group.VisibleItems.Count - 1) Then
                    state = state Or UltraExplorerBarStates.ActiveGroupOrItemIsLast
                End If
                ' Neighbour-expanded flags apply only in explorer bar style. The VisibleIndex > 0
                ' guard keeps the index - 1 lookup in range. Example: an active group at
                ' VisibleIndex 2 reads VisibleGroups(1).Expanded.
                If IsExplorerBarStyle AndAlso ActiveGroup IsNot Nothing AndAlso ActiveGroup.VisibleIndex > 0 AndAlso VisibleGroups(ActiveGroup.VisibleIndex - 1).Expanded Then
                    state = state Or UltraExplorerBarStates.GroupPreceedingActiveGroupExpanded
                End If
                If IsExplorerBarStyle AndAlso ActiveItem IsNot Nothing AndAlso ActiveItem.Group IsNot Nothing AndAlso ActiveItem.Group.VisibleIndex > 0 AndAlso VisibleGroups(ActiveItem.Group.VisibleIndex - 1).Expanded Then
                    state = state Or UltraExplorerBarStates.GroupPreceedingActiveItemGroupExpanded
                End If
                ' Outside explorer bar style, the previous group's Selected state is tested
                ' instead of Expanded.
                If Not IsExplorerBarStyle AndAlso ActiveGroup IsNot Nothing AndAlso ActiveGroup.VisibleIndex > 0 AndAlso VisibleGroups(ActiveGroup.VisibleIndex - 1).Selected Then
                    state = state Or UltraExplorerBarStates.GroupPreceedingActiveGroupSelected
                End If
                ' The < Count - 1 bound keeps the index + 1 lookup in range. Example: with 4
                ' visible groups, only indexes 0 through 2 look at a following group.
                If IsExplorerBarStyle AndAlso ActiveGroup IsNot Nothing AndAlso ActiveGroup.VisibleIndex < VisibleGroups.Count - 1 AndAlso VisibleGroups(ActiveGroup.VisibleIndex + 1).Expanded Then
                    state = state Or UltraExplorerBarStates.GroupFollowingActiveGroupExpanded
                End If
                If IsExplorerBarStyle AndAlso ActiveItem IsNot Nothing AndAlso ActiveItem.Group IsNot Nothing AndAlso ActiveItem.Group.VisibleIndex < VisibleGroups.Count - 1 AndAlso VisibleGroups(ActiveItem.Group.VisibleIndex + 1).Expanded Then
                    state = state Or UltraExplorerBarStates.GroupFollowingActiveItemGroupExpanded
                End If
                ' Listbar and toolbox styles both report the same ListbarMode flag.
                If IsListbarStyle OrElse IsToolboxStyle Then
                    state = state Or UltraExplorerBarStates.ListbarMode
                End If
                If IsExplorerBarStyle Then
                    state = state Or UltraExplorerBarStates.ExplorerBarMode
                End If
                If IsVisualStudio2005ToolboxStyle Then
                    state = state Or UltraExplorerBarStates.VisualStudio2005ToolboxMode
                End If
                If IsInEditMode Then
                    state = state Or UltraExplorerBarStates.InEditMode
                End If
                If IsOutlookNavigationPaneStyle Then
                    state = state Or UltraExplorerBarStates.OutlookNavigationPaneMode
                End If
                ' Selection-based flags are evaluated only when the control is not in explorer bar
                ' style.
                If Not IsExplorerBarStyle AndAlso ActiveGroup IsNot Nothing AndAlso ActiveGroup.Selected Then
                    state = state Or UltraExplorerBarStates.ActiveGroupIsSelected
                End If
                If VisibleGroups.Count > 0 Then
                    state = state Or UltraExplorerBarStates.VisibleGroupExists
                End If
                If Not IsExplorerBarStyle AndAlso LastVisibleGroup IsNot Nothing AndAlso LastVisibleGroup.Selected Then
                    state = state Or UltraExplorerBarStates.LastGroupIsSelected
                End If
                ' Multi-column is reported only in explorer bar style, when the resolved column
                ' count is greater than 1.
                If IsExplorerBarStyle AndAlso ColumnCountResolved > 1 Then
                    state = state Or UltraExplorerBarStates.IsMultiColumn
                End If
                ' These two flags call the tab-target lookups on each read of CurrentState. A
                ' non-Nothing target means tabbing in that direction is possible.
                If GetTargetForTabNextFromActiveGroupOrItem() IsNot Nothing Then
                    state = state Or UltraExplorerBarStates.CanTabNextFromActiveGroupOrItem
                End If
                If GetTargetForTabPreviousFromActiveGroupOrItem() IsNot Nothing Then
                    state = state Or UltraExplorerBarStates.CanTabPreviousFromActiveGroupOrItem
                End If
                ' ActivateableGroupOrItemExists counts groups and items together.
                If ActivateableGroupsAndItems.Count > 0 Then
                    state = state Or UltraExplorerBarStates.ActivateableGroupOrItemExists
                End If
                ' Compares against the group's last and first fully or currently visible items.
                ' These depend on the current scroll position and layout, not just on collection
                ' order.
                If ActiveItem IsNot Nothing AndAlso ActiveItem Is ActiveItem.Group.LastFullyVisibleItem Then
                    state = state Or UltraExplorerBarStates.ActiveItemIsLastCurrentlyVisibleItemInGroup
                End If
                If ActiveItem IsNot Nothing AndAlso ActiveItem Is ActiveItem.Group.FirstVisibleItem Then
                    state = state Or UltraExplorerBarStates.ActiveItemIsFirstCurrentlyVisibleItemInGroup
                End If

                ' The last or first currently visible object may be either a group or an item. It
                ' is therefore held as Object and compared by reference against both the active
                ' item and the active group.
                Dim lastVisibleObject As Object = LastCurrentlyVisibleGroupOrItem
                If (ActiveItem IsNot Nothing AndAlso ActiveItem Is lastVisibleObject) OrElse (ActiveGroup IsNot Nothing AndAlso ActiveGroup Is lastVisibleObject) Then
                    state = state Or UltraExplorerBarStates.ActiveGroupOrItemIsLastCurrentlyVisibleGroupOrItem
                End If

                Dim firstVisibleObject As Object = FirstCurrentlyVisibleGroupOrItem
                If (ActiveItem IsNot Nothing AndAlso ActiveItem Is firstVisibleObject) OrElse (ActiveGroup IsNot Nothing AndAlso ActiveGroup Is firstVisibleObject) Then
                    state = state Or UltraExplorerBarStates.ActiveGroupOrItemIsFirstCurrentlyVisibleGroupOrItem
                End If

                ' When an item is active, only the item decides editability. The group's AllowEdit
                ' is consulted only when there is no active item.
                If ActiveItem IsNot Nothing Then
                    If ActiveItem.IsActivateable AndAlso ActiveItem.SettingsResolved.AllowEdit Then
                        state = state Or UltraExplorerBarStates.ActiveGroupOrItemIsEditable
                    End If
                ElseIf ActiveGroup IsNot Nothing AndAlso ActiveGroup.IsActivateable AndAlso ActiveGroup.SettingsResolved.AllowEdit Then
                    state = state Or UltraExplorerBarStates.ActiveGroupOrItemIsEditable
                End If

                ' The quick customize flag is reported only in Outlook navigation pane style.
                If IsOutlookNavigationPaneStyle AndAlso IsQuickCustomizeButtonActive Then
                    state = state Or UltraExplorerBarStates.QuickCustomizeButtonActive
                End If
                ' A group counts as being in the overflow area when it currently has a
                ' NavigationOverflowButtonUIElement.
                If IsOutlookNavigationPaneStyle AndAlso ActiveGroup IsNot Nothing AndAlso ActiveGroup.NavigationOverflowButtonUIElement IsNot Nothing Then
                    state = state Or UltraExplorerBarStates.ActiveGroupInOverflowArea
                End If
                ' The active overflow group is flagged as the first overflow group when the entry
                ' before it in ActivateableGroupsAndItems is not a group with an overflow button.
                ' An index of 0, or -1 when the group is not found, never sets the flag. Example:
                ' for [G1 as header, G2 in overflow and active], the index is 1 and G1 has no
                ' overflow element, so the flag is set.
                If IsOutlookNavigationPaneStyle AndAlso ActiveGroup IsNot Nothing AndAlso ActiveGroup.NavigationOverflowButtonUIElement IsNot Nothing Then
                    Dim index As Integer = ActivateableGroupsAndItems.IndexOf(ActiveGroup)
                    If index > 0 Then
                        Dim previousGroup As UltraExplorerBarGroup = TryCast(ActivateableGroupsAndItems(index - 1), UltraExplorerBarGroup)
                        If previousGroup Is Nothing OrElse previousGroup.NavigationOverflowButtonUIElement Is Nothing Then
                            state = state Or UltraExplorerBarStates.ActiveGroupIsFirstActivateableOverflowGroup
                        End If
                    End If
                End If
                ' Example: with 3 activateable groups, the active group at ActivateableIndex 2 is
                ' flagged as the last activateable group.
                If ActiveGroup IsNot Nothing AndAlso ActiveGroup.ActivateableIndex = ActivateableGroups.Count - 1 Then
                    state = state Or UltraExplorerBarStates.ActiveGroupIsLastActivateableGroup
                End If

                Return state
            End Get
        End Property

#End Region ' CurrentState

#Region "EventManager"

        ''' <summary>
        ''' Created on first read with this control as its owner. The same instance is returned on
        ''' every later read.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property EventManager() As UltraExplorerBarEventManager
            Get
                If _eventManager Is Nothing Then
                    _eventManager = New UltraExplorerBarEventManager(Me)
                End If
                Return _eventManager
            End Get
        End Property

#End Region ' EventManager

#Region "ForeColor"

        ''' <summary>
        ''' Passes the value straight through to the base class. The override exists only to hide
        ''' ForeColor from the property grid, from IntelliSense and from designer serialization.
        ''' </summary>
        <Browsable(False)> _
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property ForeColor() As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(ByVal value As Color)
                MyBase.ForeColor = value
            End Set
        End Property

#End Region ' ForeColor

#Region "Groups"

        ''' <summary>
        ''' Content serialization makes the designer write each group rather than a collection
        ''' reference. The collection is created on first access and is hooked to
        ''' SubObjectPropChangeHandler so that changes inside the groups are reported to the
        ''' control.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        <LocalizedDescription("LD_UltraExplorerBar_P_Groups")> _
        <LocalizedCategory("LC_Data")> _
        <Editor(GetType(GroupsItemsTypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public ReadOnly Property Groups() As UltraExplorerBarGroupsCollection
            Get
                If _groups Is Nothing Then
                    _groups = New UltraExplorerBarGroupsCollection(Me)
                    AddHandler _groups.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return _groups
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeGroups() As Boolean
            ' Reads the field rather than the property, so asking whether to serialize never
            ' creates the collection. A collection that was never created, or one that is empty,
            ' is not serialized.
            If _groups IsNot Nothing AndAlso _groups.Count > 0 Then
                Return True
            End If
            Return False
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Sub ResetGroups()
            ' Clears an existing collection. If the collection was never created, nothing happens
            ' and no collection is created.
            If _groups IsNot Nothing Then
                _groups.Clear()
            End If
        End Sub

#End Region ' Groups

#Region "GroupSettings"

        ''' <summary>
        ''' Created on first access and hooked to the same sub-object change handler as Groups.
        ''' </summary>
        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("LD_UltraExplorerBar_P_GroupSettings")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property GroupSettings() As UltraExplorerBarGroupSettings
            Get
                If _groupSettings Is Nothing Then
                    _groupSettings = New UltraExplorerBarGroupSettings(Me)
                    AddHandler _groupSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return _groupSettings
            End Get
        End Property

        ''' <summary>
        ''' Going through the GroupSettings property first guarantees that _groupSettings exists
        ''' before ForceSerialization is read. The settings are serialized when any of them differs
        ''' from its default, or when serialization is forced.
        ''' </summary>
        Protected Function ShouldSerializeGroupSettings() As Boolean
            Return GroupSettings.ShouldSerialize() OrElse _groupSettings.ForceSerialization
        End Function

        ''' <summary>
        ''' Does nothing if the settings object was never created.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetGroupSettings()
            If _groupSettings IsNot Nothing Then
                _groupSettings.Reset()
            End If
        End Sub

#End Region ' GroupSettings

#Region "GroupSpacing"

        ''' <summary>
        ''' Accepts values from 0 to 100, and the default is 15. Assigning the current value returns
        ''' before validation. A change always marks group positions dirty, but child elements are
        ''' re-dirtied only in explorer bar style.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_P_GroupSpacing")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property GroupSpacing() As Integer
            Get
                Return _groupSpacing
            End Get
            Set(ByVal value As Integer)
                If value <> _groupSpacing Then
                    If value < 0 OrElse value > 100 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_33"))
                    End If
                    _groupSpacing = value
                    Me.VisibleGroupsManager.GroupPositionsDirty = True
                    If IsExplorerBarStyle Then
                        ControlUIElement.DirtyChildElements()
                    End If
                    NotifyPropChange(PropertyIds.GroupSpacing)
                End If
            End Set
        End Property

        ''' <summary>
        ''' 15 is the default that ResetGroupSpacing restores.
        ''' </summary>
        Protected Friend Function ShouldSerializeGroupSpacing() As Boolean
            Return Not (_groupSpacing = 15)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetGroupSpacing()
            GroupSpacing = 15
        End Sub

#End Region ' GroupSpacing

#Region "ImageListLarge"

        ''' <summary>
        ''' Changes are detected by reference, so assigning the same ImageList instance again raises
        ''' no notification.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <LocalizedDescription("LD_UltraExplorerBar_P_ImageListLarge")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property ImageListLarge() As ImageList
            Get
                Return _imageListLarge
            End Get
            Set(ByVal value As ImageList)
                If value IsNot _imageListLarge Then
                    _imageListLarge = value
                    NotifyPropChange(PropertyIds.ImageListLarge)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeImageListLarge() As Boolean
            ' Serialized whenever an ImageList is assigned.
            Return Not (_imageListLarge Is Nothing)
        End Function

        ''' <summary>
        ''' Writes the field directly instead of going through the setter, so no property-change
        ''' notification is raised.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Sub ResetImageListLarge()
            _imageListLarge = Nothing
        End Sub

#End Region ' ImageListLarge

#Region "ImageListSmall"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <LocalizedDescription("LD_UltraExplorerBar_P_ImageListSmall")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property ImageListSmall() As ImageList
            Get
                Return _imageListSmall
            End Get
            Set(ByVal value As ImageList)
                If value IsNot _imageListSmall Then
                    _imageListSmall = value
                    NotifyPropChange(PropertyIds.ImageListSmall)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeImageListSmall() As Boolean
            Return Not (_imageListSmall Is Nothing)
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Sub ResetImageListSmall()
            _imageListSmall = Nothing
        End Sub

#End Region ' ImageListSmall

#Region "ImageSizeLarge"

        ''' <summary>
        ''' Any size change invalidates group positions, the cached group header image size and the
        ''' child elements, because header layout depends on image size. No range is enforced on the
        ''' value.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraExplorerBar_P_ImageSizeLarge")> _
        Public Property ImageSizeLarge() As Size
            Get
                Return _imageSizeLarge
            End Get
            Set(ByVal value As Size)
                If value <> _imageSizeLarge Then
                    _imageSizeLarge = value
                    Me.VisibleGroupsManager.GroupPositionsDirty = True
                    cachedGroupHeaderImageSizeDirty = True
                    ControlUIElement.DirtyChildElements()
                    NotifyPropChange(PropertyIds.ImageSizeLarge)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeImageSizeLarge() As Boolean
            ' 32x32 is the default that ResetImageSizeLarge restores.
            Return _imageSizeLarge <> New Size(32, 32)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetImageSizeLarge()
            ImageSizeLarge = New Size(32, 32)
        End Sub

#End Region ' ImageSizeLarge

#Region "ImageSizeSmall"

        ''' <summary>
        ''' Follows the same invalidation steps as ImageSizeLarge, so small image size also affects
        ''' header layout.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraExplorerBar_P_ImageSizeSmall")> _
        Public Property ImageSizeSmall() As Size
            Get
                Return _imageSizeSmall
            End Get
            Set(ByVal value As Size)
                If value <> _imageSizeSmall Then
                    _imageSizeSmall = value
                    Me.VisibleGroupsManager.GroupPositionsDirty = True
                    cachedGroupHeaderImageSizeDirty = True
                    ControlUIElement.DirtyChildElements()
                    NotifyPropChange(PropertyIds.ImageSizeSmall)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeImageSizeSmall() As Boolean
            ' 16x16 is the default that ResetImageSizeSmall restores.
            Return _imageSizeSmall <> New Size(16, 16)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetImageSizeSmall()
            ImageSizeSmall = New Size(16, 16)
        End Sub

#End Region ' ImageSizeSmall

#Region "ImageTransparentColor"

        ''' <summary>
        ''' Only stores the value and notifies. Nothing is invalidated here, unlike the image size
        ''' setters.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraExplorerBar_P_ImageTransparentColor")> _
        Public Property ImageTransparentColor() As Color
            Get
                Return _imageTransparentColor
            End Get
            Set(ByVal value As Color)
                If value <> _imageTransparentColor Then
                    _imageTransparentColor = value
                    NotifyPropChange(PropertyIds.ImageTransparentColor)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeImageTransparentColor() As Boolean
            ' Color.Transparent is the default that ResetImageTransparentColor restores.
            Return _imageTransparentColor <> Color.Transparent
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetImageTransparentColor()
            ImageTransparentColor = Color.Transparent
        End Sub

#End Region ' ImageTransparentColor

#Region "ItemSettings"

        ''' <summary>
        ''' Created on first access and hooked to the sub-object change handler, the same way as
        ''' GroupSettings.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_P_ItemSettings")> _
        <LocalizedCategory("LC_Data")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property ItemSettings() As UltraExplorerBarItemSettings
            Get
                If _itemSettings Is Nothing Then
                    _itemSettings = New UltraExplorerBarItemSettings(Me)
                    AddHandler _itemSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return _itemSettings
            End Get
        End Property

        ''' <summary>
        ''' Accessing ItemSettings first ensures that _itemSettings exists before ForceSerialization
        ''' is read.
        ''' </summary>
        Protected Function ShouldSerializeItemSettings() As Boolean
            Return ItemSettings.ShouldSerialize() OrElse _itemSettings.ForceSerialization
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetItemSettings()
            ' Does nothing if the settings object was never created.
            If _itemSettings IsNot Nothing Then
                _itemSettings.Reset()
            End If
        End Sub

#End Region ' ItemSettings

#Region "Collections"

#Region "KeyActionMappingsCollection"

        ''' <summary>
        ''' Created on first read. Unlike the settings objects, it receives no owner and has no
        ''' change handler attached.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property KeyActionMappings() As UltraExplorerBarKeyActionMappingsCollection
            Get
                If Me._keyActionMappings Is Nothing Then
                    Me._keyActionMappings = New UltraExplorerBarKeyActionMappingsCollection()
                End If
                Return Me._keyActionMappings
            End Get
        End Property

#End Region 'KeyActionMappingsCollection

#End Region ' Collections

#Region "Margins"

        ''' <summary>
        ''' Starts with -1 on all four sides. MarginsResolved treats -1 as "use the style default"
        ''' and uses any other value as given.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_P_Margins")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        <LocalizedCategory("LC_Data")> _
        Public ReadOnly Property Margins() As Margins
            Get
                If _margins Is Nothing Then
                    _margins = New Margins(-1, -1, -1, -1, False)
                    AddHandler _margins.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return _margins
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeMargins() As Boolean
            ' Goes through the Margins property, so this call creates the Margins object if it
            ' does not exist yet.
            Return Me.Margins.ShouldSerialize()
        End Function

        ''' <summary>
        ''' After resetting, sets marginsResolvedDirty so that the next MarginsResolved read
        ''' recomputes. It also marks the visible groups dirty and, when a UI element exists,
        ''' dirties its child elements. Nothing happens if Margins was never created.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Sub ResetMargins()
            If _margins IsNot Nothing Then
                _margins.Reset()
                marginsResolvedDirty = True
                Me.VisibleGroupsManager.VisibleGroupsDirty = True
                If Me.UIElement IsNot Nothing Then
                    Me.UIElement.DirtyChildElements(True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Recomputed only when marginsResolvedDirty is set or nothing has been cached yet.
        ''' Otherwise the cached object is returned. Example: Margins of (-1, 5, -1, -1) resolve to
        ''' (15, 5, 15, 15) in explorer bar style and to (0, 5, 0, 0) in other styles.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property MarginsResolved() As Margins
            Get
                If marginsResolvedDirty OrElse _marginsResolved Is Nothing Then
                    ' A new object is built on each recompute, so a Margins reference returned
                    ' earlier keeps its old values.
                    _marginsResolved = New Margins(0, 0, 0, 0, False)

                    If Me.Margins.Left = -1 Then
                        _marginsResolved.Left = If(IsExplorerBarStyle, 15, 0)
                    Else
                        _marginsResolved.Left = Me.Margins.Left
                    End If

                    If Me.Margins.Top = -1 Then
                        _marginsResolved.Top = If(IsExplorerBarStyle, 15, 0)
                    Else
                        _marginsResolved.Top = Me.Margins.Top
                    End If

                    If Me.Margins.Right = -1 Then
                        _marginsResolved.Right = If(IsExplorerBarStyle, 15, 0)
                    Else
                        _marginsResolved.Right = Me.Margins.Right
                    End If

                    If Me.Margins.Bottom = -1 Then
                        _marginsResolved.Bottom = If(IsExplorerBarStyle, 15, 0)
                    Else
                        _marginsResolved.Bottom = Me.Margins.Bottom
                    End If

                    ' The flag is cleared only after all four sides have been written.
                    marginsResolvedDirty = False
                End If
                Return _marginsResolved
            End Get
        End Property

#End Region ' Margins

#Region "NavigationAllowGroupReorder"

        ''' <summary>
        ''' Defaults to True. The layout is refreshed only in Outlook navigation pane style, and
        ''' Update() makes the control repaint its invalidated areas right away.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraExplorerBar_P_NavigationAllowGroupReorder")> _
        Public Property NavigationAllowGroupReorder() As Boolean
            Get
                Return _navigationAllowGroupReorder
            End Get
            Set(ByVal value As Boolean)
                If value <> _navigationAllowGroupReorder Then
                    _navigationAllowGroupReorder = value
                    If IsOutlookNavigationPaneStyle Then
                        Me.VisibleGroupsManager.GroupPositionsDirty = True
                        ControlUIElement.DirtyChildElements(True)
                        Update()
                    End If
                    NotifyPropChange(PropertyIds.NavigationAllowGroupReorder)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Serialized only when the value is False.
        ''' </summary>
        Protected Function ShouldSerializeNavigationAllowGroupReorder() As Boolean
            Dim defaultValue As Boolean = True
            Return Not (_navigationAllowGroupReorder = defaultValue)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNavigationAllowGroupReorder()
            NavigationAllowGroupReorder = True
        End Sub

#End Region ' NavigationAllowGroupReorder

#Region "NavigationCurrentGroupAreaHeaderVisible"

        ''' <summary>
        ''' Dirties child elements in every style, not only navigation pane style. The default is
        ''' True.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_P_NavigationCurrentGroupAreaHeaderVisible")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property NavigationCurrentGroupAreaHeaderVisible() As Boolean
            Get
                Return _navigationCurrentGroupAreaHeaderVisible
            End Get
            Set(ByVal value As Boolean)
                If value <> _navigationCurrentGroupAreaHeaderVisible Then
                    _navigationCurrentGroupAreaHeaderVisible = value
                    ControlUIElement.DirtyChildElements()
                    NotifyPropChange(PropertyIds.NavigationCurrentGroupAreaHeaderVisible)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeNavigationCurrentGroupAreaHeaderVisible() As Boolean
            Dim defaultValue As Boolean = True
            ' Serialized only when the header is hidden.
            Return Not (_navigationCurrentGroupAreaHeaderVisible = defaultValue)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNavigationCurrentGroupAreaHeaderVisible()
            NavigationCurrentGroupAreaHeaderVisible = True
        End Sub

#End Region ' NavigationCurrentGroupAreaHeaderVisible

#Region "NavigationCurrentGroupAreaMinHeight"

        ''' <summary>
        ''' Valid values run from 0 up to one less than the control's current Height, so the allowed
        ''' range depends on the size at the time of assignment. Example: at Height 300, values 0
        ''' through 299 are accepted. Layout is refreshed only in Outlook navigation pane style.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraExplorerBar_P_NavigationCurrentGroupAreaMinHeight")> _
        Public Property NavigationCurrentGroupAreaMinHeight() As Integer
            Get
                Return _navigationCurrentGroupAreaMinHeight
            End Get
            Set(ByVal value As Integer)
                If value <> _navigationCurrentGroupAreaMinHeight Then
                    If value < 0 OrElse value >= MyBase.Height Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("Invalid value for NavigationCurrentGroupAreaMinHeight!"))
                    End If
                    _navigationCurrentGroupAreaMinHeight = value
                    If IsOutlookNavigationPaneStyle Then
                        Me.VisibleGroupsManager.GroupPositionsDirty = True
                        ControlUIElement.DirtyChildElements()
                    End If
                    NotifyPropChange(PropertyIds.NavigationCurrentGroupAreaMinHeight)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeNavigationCurrentGroupAreaMinHeight() As Boolean
            ' The comparison is against the same constant that
            ' ResetNavigationCurrentGroupAreaMinHeight restores.
            Return Not (_navigationCurrentGroupAreaMinHeight = DEFAULT_NAVIGATION_CURRENT_GROUP_AREA_MIN_HEIGHT)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNavigationCurrentGroupAreaMinHeight()
            NavigationCurrentGroupAreaMinHeight = DEFAULT_NAVIGATION_CURRENT_GROUP_AREA_MIN_HEIGHT
        End Sub

#End Region ' NavigationCurrentGroupAreaMinHeight

#Region "NavigationCurrentGroupAreaUIElement"

        ''' <summary>
        ''' Walks the UI element tree on each read. It returns the first GroupUIElement under the
        ''' first GroupAreaUIElement, or Nothing when either element is absent.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <LocalizedDescription("LD_UltraExplorerBar_P_NavigationCurrentGroupAreaUIElement")> _
        Public ReadOnly Property NavigationCurrentGroupAreaUIElement() As GroupUIElement
            Get
                Dim groupAreaElement As GroupAreaUIElement = TryCast(ControlUIElement.GetDescendant(GetType(GroupAreaUIElement)), GroupAreaUIElement)
                If groupAreaElement IsNot Nothing Then
                    Return TryCast(groupAreaElement.GetDescendant(GetType(GroupUIElement)), GroupUIElement)
                End If
                Return Nothing
            End Get
        End Property

#End Region ' NavigationCurrentGroupAreaUIElement

#Region "NavigationMaxGroupHeaders"

        ''' <summary>
        ''' Accepts -1 and any larger value, and -1 is also the default. Values below -1 throw.
        ''' Layout is refreshed and repainted only in Outlook navigation pane style.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraExplorerBar_P_NavigationMaxGroupHeaders")> _
        Public Property NavigationMaxGroupHeaders() As Integer
            Get
                Return _navigationMaxGroupHeaders
            End Get
            Set(ByVal value As Integer)
                If value <> _navigationMaxGroupHeaders Then
                    If value < -1 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("Invalid value for NavigationMaxGroupHeaders!"))
                    End If
                    _navigationMaxGroupHeaders = value
                    If IsOutlookNavigationPaneStyle Then
                        Me.VisibleGroupsManager.GroupPositionsDirty = True
                        ControlUIElement.DirtyChildElements(True)
                        Update()
                    End If
                    NotifyPropChange(PropertyIds.NavigationMaxGroupHeaders)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeNavigationMaxGroupHeaders() As Boolean
            ' -1 is the default that ResetNavigationMaxGroupHeaders restores.
            Return Not (_navigationMaxGroupHeaders = -1)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNavigationMaxGroupHeaders()
            NavigationMaxGroupHeaders = -1
        End Sub

#End Region ' NavigationMaxGroupHeaders

#Region "NavigationOverflowButtonAreaAppearance"

        ''' <summary>
        ''' The holder is created on first use and hooked to the sub-object change handler. Its
        ''' Collection is reassigned to the control's Appearances on every get and set, so
        ''' appearances are resolved against the collection the control currently holds.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_P_NavigationOverflowButtonAreaAppearance")> _
        <LocalizedCategory("LC_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property NavigationOverflowButtonAreaAppearance() As AppearanceBase
            Get
                If navigationOverflowButtonAreaAppearanceHolder Is Nothing Then
                    navigationOverflowButtonAreaAppearanceHolder = New AppearanceHolder()
                    AddHandler navigationOverflowButtonAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                navigationOverflowButtonAreaAppearanceHolder.Collection = Appearances
                Return navigationOverflowButtonAreaAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' The setter proceeds when there is no holder yet, when the holder has no
                ' appearance, or when a different reference is assigned. Re-assigning the
                ' appearance that is already held is skipped.
                If navigationOverflowButtonAreaAppearanceHolder Is Nothing OrElse Not navigationOverflowButtonAreaAppearanceHolder.HasAppearance OrElse value IsNot navigationOverflowButtonAreaAppearanceHolder.Appearance Then
                    If navigationOverflowButtonAreaAppearanceHolder Is Nothing Then
                        navigationOverflowButtonAreaAppearanceHolder = New AppearanceHolder()
                        AddHandler navigationOverflowButtonAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    navigationOverflowButtonAreaAppearanceHolder.Collection = Appearances
                    navigationOverflowButtonAreaAppearanceHolder.Appearance = value
                    NotifyPropChange(PropertyIds.NavigationOverflowButtonAreaAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unlike the main property, this check never creates the holder.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasNavigationOverflowButtonAreaAppearance() As Boolean
            Get
                Return navigationOverflowButtonAreaAppearanceHolder IsNot Nothing AndAlso navigationOverflowButtonAreaAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeNavigationOverflowButtonAreaAppearance() As Boolean
            ' Serialized only when an appearance exists and the holder itself reports something to
            ' serialize.
            Return HasNavigationOverflowButtonAreaAppearance AndAlso navigationOverflowButtonAreaAppearanceHolder.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNavigationOverflowButtonAreaAppearance()
            ' Resets and notifies only when an appearance is actually held.
            If HasNavigationOverflowButtonAreaAppearance Then
                navigationOverflowButtonAreaAppearanceHolder.Reset()
                NotifyPropChange(PropertyIds.NavigationOverflowButtonAreaAppearance)
            End If
        End Sub

#End Region ' NavigationOverflowButtonAreaAppearance

#Region "NavigationOverflowButtonAreaUIElement"

        ''' <summary>
        ''' Searches three levels of the element tree on each read: the group area, then the
        ''' navigation area, then the overflow button area. If any level is missing, the property
        ''' returns Nothing.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        <LocalizedDescription("LD_UltraExplorerBar_P_NavigationOverflowButtonAreaUIElement")> _
        Public ReadOnly Property NavigationOverflowButtonAreaUIElement() As NavigationOverflowButtonAreaUIElement
            Get
                Dim groupAreaElement As GroupAreaUIElement = TryCast(ControlUIElement.GetDescendant(GetType(GroupAreaUIElement)), GroupAreaUIElement)
                If groupAreaElement IsNot Nothing Then
                    Dim navigationAreaElement As NavigationAreaUIElement = TryCast(groupAreaElement.GetDescendant(GetType(NavigationAreaUIElement)), NavigationAreaUIElement)
                    If navigationAreaElement IsNot Nothing Then
                        Return TryCast(navigationAreaElement.GetDescendant(GetType(NavigationOverflowButtonAreaUIElement)), NavigationOverflowButtonAreaUIElement)
                    End If
                End If
                Return Nothing
            End Get
        End Property

#End Region ' NavigationOverflowButtonAreaUIElement

    End Class ' UltraExplorerBar

#End Region ' UltraExplorerBar Class

End Namespace ' namespace Infragistics.Win.UltraWinExplorerBar
