#Region "Imports statements"

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Collections.Specialized
Imports System.Security.Permissions
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinTabs

#End Region

Namespace Infragistics.Win.UltraWinTabbedMdi
    ''' <summary>
    ''' The class is serializable through the custom ISerializable constructor and GetObjectData
    ''' below rather than through field-by-field serialization. The ExpandableObjectConverter lets a
    ''' property grid expand a group to show its members.
    ''' </summary>
    <Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class MdiTabGroup
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements ISerializable, IDeserializationCallback, ITabProvider

#Region "Member Variables"

        ''' <summary>
        ''' Assigned only through InitializeParentTabGroup, which the deserialization callback also
        ''' calls for each child. It is Nothing for a root group, whose siblings then live in the
        ''' manager's TabGroups collection (see ParentCollection).
        ''' </summary>
        Private parentGroup As MdiTabGroup
        ''' <summary>
        ''' Child groups, created lazily by TabGroups. A group with at least one child does not
        ''' write its selected and first-displayed tab indexes, and leaf navigation descends into it
        ''' instead of returning it.
        ''' </summary>
        Private _tabGroups As MdiTabGroupsCollection

        ''' <summary>
        ''' Set by the public constructor or by InitializeTabbedMdiManager. The deserialization
        ''' constructor leaves it Nothing, so many members below check for a missing manager and
        ''' fall back to fixed defaults.
        ''' </summary>
        Private _manager As UltraTabbedMdiManager = Nothing

        ''' <summary>
        ''' Lazily created by Settings and TabSettings. Both are hooked to SubObjectPropChanged when
        ''' created, or in the deserialization callback when they were read from a stream.
        ''' </summary>
        Private _settings As MdiTabGroupSettings = Nothing
        Private _tabSettings As MdiTabSettings = Nothing
        ''' <summary>
        ''' Resolver object created on first use by SettingsResolved and then reused for the life of
        ''' the group.
        ''' </summary>
        Private _settingsResolved As MdiTabGroupSettingsResolved = Nothing

        ''' <summary>
        ''' Tab collection, created lazily by Tabs. HasTabs reads this field directly so that asking
        ''' for tabs does not allocate an empty collection.
        ''' </summary>
        Private _tabs As MdiTabsCollection = Nothing

        ''' <summary>
        ''' Raw extent, which includes the splitter width when the group needs a splitter
        ''' (ClientExtent subtracts it). The field is written directly only when there is no
        ''' manager, by InitializeExtent, or by deserialization.
        ''' </summary>
        Private _extent As Integer = 0

        ''' <summary>
        ''' Created on demand by TabManager and recreated if it has been disposed. Its six event
        ''' handlers are attached when it is created and detached in DisposeTabManager, so the two
        ''' places must stay in step.
        ''' </summary>
        Private _tabManager As Infragistics.Win.UltraWinTabs.TabManager = Nothing
        ''' <summary>
        ''' True only while InitializeSelectedTab runs, so the selection-change handlers skip
        ''' raising events and activating forms during programmatic initialization.
        ''' </summary>
        Private isInitializingSelectedTab As Boolean = False

        ''' <summary>
        ''' Indexes read from a stream. SerializedFirstDisplayedTab and SerializedSelectedTab map
        ''' them back to tabs and return Nothing when an index is out of range.
        ''' </summary>
        Private serializedFirstDisplayedTabIndex As Integer = 0
        Private serializedSelectedTabIndex As Integer = 0

        ' a negative value indicates that the index has not been cached
        Private cachedIndex As Integer = -1

        ''' <summary>
        ''' Read from the ActiveTabGroupIndex entry, which is written only by a non-leaf group that
        ''' contained the active tab. It stays -1 when that entry is absent.
        ''' </summary>
        Private _serializedActiveTabGroupIndex As Integer = -1

        ''' <summary>
        ''' Stays -1 until CachePreMaximizedExtent stores a value. It is serialized while some group
        ''' is maximized, and ExtentForAdjustments returns it in place of Extent during that time.
        ''' </summary>
        Private preMaximizeExtent As Integer = -1

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Only the serialization constructor creates a group without a manager. This overload
        ''' rejects Nothing, so groups built in code always start attached to a manager.
        ''' </summary>
        Protected Friend Sub New(ByVal tabbedMdiManager As UltraTabbedMdiManager)
            If tabbedMdiManager Is Nothing Then
                Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_3"), _
                                                SR.GetString(Nothing, "LE_V2_Exception_7"))
            End If

            Me._manager = tabbedMdiManager
        End Sub

#End Region

#Region "Protected Constructor"

        ''' <summary>
        ''' Reads every entry by name and ignores names it does not recognize, so a stream with
        ''' extra or missing entries still loads, and missing entries leave the field defaults in
        ''' place. Owner links and change handlers are not set up here;
        ''' IDeserializationCallback.OnDeserialization does that once the whole object graph exists.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            Dim enumCurrent As SerializationEntry
            Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()

            While enumerator.MoveNext()
                enumCurrent = enumerator.Current

                ' Entry names must match the names written in ISerializable_GetObjectData exactly.
                ' Note that the first-displayed index is stored under FirstDisplayTabIndex.
                Select Case enumCurrent.Name
                    Case "Key"
                        Key = CStr(Utils.DeserializeProperty(enumCurrent, GetType(String), Key))

                    Case "Settings"
                        Me._settings = DirectCast(Utils.DeserializeProperty(enumCurrent, GetType(MdiTabGroupSettings), Nothing), MdiTabGroupSettings)

                    Case "TabSettings"
                        Me._tabSettings = DirectCast(Utils.DeserializeProperty(enumCurrent, GetType(MdiTabSettings), Nothing), MdiTabSettings)

                    Case "Tabs"
                        Me._tabs = DirectCast(Utils.DeserializeProperty(enumCurrent, GetType(MdiTabsCollection), Nothing), MdiTabsCollection)

                    Case "Extent"
                        Me._extent = CInt(Utils.DeserializeProperty(enumCurrent, GetType(Integer), Me._extent))

                    Case TagSerializationName
                        Me.DeserializeTag(enumCurrent)

                    Case "FirstDisplayTabIndex"
                        Me.serializedFirstDisplayedTabIndex = CInt(Utils.DeserializeProperty(enumCurrent, GetType(Integer), Me.serializedFirstDisplayedTabIndex))

                    Case "SelectedTabIndex"
                        Me.serializedSelectedTabIndex = CInt(Utils.DeserializeProperty(enumCurrent, GetType(Integer), Me.serializedSelectedTabIndex))

                    Case "TabGroups"
                        Me._tabGroups = DirectCast(Utils.DeserializeProperty(enumCurrent, GetType(MdiTabGroupsCollection), Nothing), MdiTabGroupsCollection)

                    Case "ActiveTabGroupIndex"
                        ' Unlike the other integer entries, the fallback here is the literal -1,
                        ' the value that means "no active child group recorded".
                        Me._serializedActiveTabGroupIndex = CInt(Utils.DeserializeProperty(enumCurrent, GetType(Integer), -1))

                    Case "PreMaximizedExtent"
                        Me.preMaximizeExtent = CInt(Utils.DeserializeProperty(enumCurrent, GetType(Integer), Me.preMaximizeExtent))
                End Select
            End While
        End Sub

#End Region ' Constructor

#Region "Public Properties"

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Manager() As UltraTabbedMdiManager
            Get
                Return Me._manager
            End Get
        End Property

#Region "Settings"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Settings() As MdiTabGroupSettings
            Get
                ' Creating the settings lazily and hooking SubObjectPropChanged here is what
                ' routes a change inside the settings into OnSubObjectPropChanged, and from there
                ' into dirtying the tab manager.
                If Me._settings Is Nothing Then

                    Me._settings = New MdiTabGroupSettings(Me)
                    AddHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._settings
            End Get
        End Property

        ''' <summary>
        ''' Reads the field rather than Settings so the question does not create an empty settings
        ''' object just to answer false.
        ''' </summary>
        Protected Function ShouldSerializeSettings() As Boolean

            Return (Me._settings IsNot Nothing AndAlso Me._settings.ShouldSerialize())

        End Function

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasSettings() As Boolean

            Get
                Return Me._settings IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Resets in place only when settings already exist, so calling Reset on a fresh group
        ''' allocates nothing.
        ''' </summary>
        Public Sub ResetSettings()

            If Me.HasSettings Then

                Me.Settings.Reset()
            End If

        End Sub

#End Region ' Settings

#Region "TabSettings"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property TabSettings() As MdiTabSettings
            Get
                ' Same lazy-create-and-hook pattern as Settings. A change in TabSettings reaches
                ' OnSubObjectPropChanged with the TabSettings property id.
                If Me._tabSettings Is Nothing Then

                    Me._tabSettings = New MdiTabSettings(Me)
                    AddHandler Me._tabSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._tabSettings
            End Get
        End Property

        ''' <summary>
        ''' Uses the field for the same reason as ShouldSerializeSettings: a never-touched
        ''' TabSettings object is not created.
        ''' </summary>
        Protected Function ShouldSerializeTabSettings() As Boolean

            Return (Me._tabSettings IsNot Nothing AndAlso Me._tabSettings.ShouldSerialize())

        End Function

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasTabSettings() As Boolean

            Get
                Return Me._tabSettings IsNot Nothing
            End Get
        End Property

        Public Sub ResetTabSettings()

            If Me.HasTabSettings Then

                Me.TabSettings.Reset()
            End If

        End Sub

#End Region ' TabSettings

#Region "SettingsResolved"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property SettingsResolved() As MdiTabGroupSettingsResolved

            Get
                ' The resolver is not hooked to any change event. It is created once with this
                ' group as its owner and reused for every resolution.
                If _settingsResolved Is Nothing Then
                    _settingsResolved = New MdiTabGroupSettingsResolved(Me)
                End If

                Return _settingsResolved
            End Get
        End Property

#End Region ' SettingsResolved

#Region "Extent"

        ''' <summary>
        ''' Negative values throw. When a manager exists, the value goes to the manager's
        ''' UpdateTabGroupExtent instead of being stored here, so the stored extent is whatever that
        ''' call decides. A change notification is raised in both cases.
        ''' </summary>
        Public Property Extent() As Integer
            Get
                Return Me._extent
            End Get

            Set(ByVal value As Integer)
                If value < 0 Then
                    Throw (New ArgumentOutOfRangeException("value", value, SR.GetString("LE_V2_Exception_65")))
                End If

                ' Without a manager, no layout can be adjusted, so the value is simply stored.
                If Me.Manager Is Nothing Then
                    Me._extent = value
                Else
                    Me.Manager.UpdateTabGroupExtent(Me, value)
                End If

                Me.NotifyPropChange(TabbedMdiPropertyIds.Extent)
            End Set
        End Property

        ''' <summary>
        ''' An extent of 0 is treated as the default and is not written, so a deserialized group
        ''' without an Extent entry also ends up at 0.
        ''' </summary>
        Protected Function ShouldSerializeExtent() As Boolean
            Return (_extent > 0)
        End Function

#End Region ' Extent

#Region "FirstDisplayedTab"

        ''' <summary>
        ''' The getter returns Nothing for an empty group without touching TabManager. Once tabs
        ''' exist, reading it creates the tab manager if needed.
        ''' </summary>
        Public Property FirstDisplayedTab() As MdiTab

            Get

                If Me.HasTabs = False Then
                    Return Nothing
                End If

                Return TryCast(Me.TabManager.FirstDisplayedTabItem, MdiTab)
            End Get

            Set(ByVal value As MdiTab)

                ' Only tabs already in this group's Tabs are accepted; any other value throws
                ' before the tab manager is touched.
                If Not Me.Tabs.Contains(value) Then
                    Throw (New ArgumentOutOfRangeException(SR.GetString(Nothing, "LE_V2_Exception_8"), value, SR.GetString(Nothing, "LE_V2_Exception_9")))
                End If

                Me.TabManager.FirstDisplayedTabItem = value
            End Set
        End Property

#End Region ' FirstDisplayedTab

#Region "SelectedTab"

        ''' <summary>
        ''' Like FirstDisplayedTab, the getter reports Nothing for an empty group. The value comes
        ''' from the tab manager's selection, cast to MdiTab.
        ''' </summary>
        Public Property SelectedTab() As MdiTab

            Get
                If Me.HasTabs = False Then
                    Return Nothing
                End If

                Dim tabResult As MdiTab = TryCast(Me.TabManager.SelectedTabItem, MdiTab)

                Return tabResult
            End Get

            Set(ByVal value As MdiTab)

                ' Nothing is rejected with ArgumentNullException before the membership check, so
                ' the two failure cases raise different exception types.
                If value Is Nothing Then
                    Throw (New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_8"), SR.GetString(Nothing, "LE_V2_Exception_10")))
                End If

                If Not Me.Tabs.Contains(value) Then
                    Throw (New ArgumentOutOfRangeException(SR.GetString(Nothing, "LE_V2_Exception_8"), value, SR.GetString(Nothing, "LE_V2_Exception_11")))
                End If

                ' Assigning through the tab manager raises its SelectedTabItemChanging and
                ' SelectedTabItemChanged events. This group's handlers turn those into
                ' TabSelecting and TabSelected and may activate the MDI child.
                Me.TabManager.SelectedTabItem = value
            End Set
        End Property

#End Region ' SelectedTab

#Region "Tabs"

        Public ReadOnly Property Tabs() As MdiTabsCollection
            Get
                ' Hooking SubObjectPropChanged here means changes to the collection or to a tab
                ' inside it reach OnSubObjectPropChanged with this collection as the source.
                If Me._tabs Is Nothing Then

                    ' the tab manager has its own wrapper collection
                    Me._tabs = New MdiTabsCollection()

                    AddHandler Me._tabs.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._tabs
            End Get
        End Property

        ''' <summary>
        ''' Any tab at all makes the collection worth writing; an empty or never-created collection
        ''' is skipped.
        ''' </summary>
        Protected Function ShouldSerializeTabs() As Boolean

            Return Me.HasTabs

        End Function

        ''' <summary>
        ''' Resets each tab's own state but leaves every tab in the collection; nothing is removed.
        ''' </summary>
        Public Sub ResetTabs()

            If Me.HasTabs Then

                For Each tab As MdiTab In Me.Tabs

                    tab.Reset()
                Next
            End If

        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasTabs() As Boolean

            Get
                ' False both when the collection was never created and when it exists but is
                ' empty.
                Return _tabs IsNot Nothing AndAlso _tabs.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Recursive: true if this group or any descendant has a tab. For example, a parent with no
        ''' tabs whose second child's grandchild holds one tab returns true after walking down to
        ''' that grandchild.
        ''' </summary>
        Friend ReadOnly Property HasTabsResolved() As Boolean
            Get
                If HasTabs Then
                    Return True
                End If

                ' HasTabGroups is checked first so the recursion never creates empty child
                ' collections.
                If HasTabGroups Then
                    For Each tg As MdiTabGroup In TabGroups
                        If tg.HasTabsResolved Then
                            Return True
                        End If
                    Next
                End If

                Return False
            End Get
        End Property

#End Region ' Tabs

#Region "TabManager"

        Protected Friend ReadOnly Property TabManager() As Infragistics.Win.UltraWinTabs.TabManager

            Get
                ' A disposed instance is replaced, so callers never receive a disposed tab
                ' manager. Creation goes through the overridable CreateTabManager, so a derived
                ' group can supply its own TabManager.
                If Me._tabManager Is Nothing OrElse _tabManager.Disposed Then

                    Me._tabManager = Me.CreateTabManager()

                    AddHandler _tabManager.SelectedTabItemChanging, AddressOf OnTabManagerSelectedTabItemChanging
                    AddHandler _tabManager.SelectedTabItemChanged, AddressOf OnTabManagerSelectedTabItemChanged
                    AddHandler _tabManager.TabScrolling, AddressOf OnTabManagerTabScrolling
                    AddHandler _tabManager.TabScrolled, AddressOf OnTabManagerTabScrolled
                    AddHandler _tabManager.TabItemMoving, AddressOf OnTabManagerTabMoving
                    AddHandler _tabManager.TabItemMoved, AddressOf OnTabManagerTabMoved
                End If

                Return Me._tabManager
            End Get
        End Property

        ''' <summary>
        ''' Reports whether a tab manager currently exists without creating one. Dirtying code
        ''' checks it first so it does not build a tab manager only to invalidate it.
        ''' </summary>
        Protected Friend ReadOnly Property HasTabManager() As Boolean
            Get
                Return Me._tabManager IsNot Nothing
            End Get
        End Property

#End Region ' TabManager

#Region "HotTrackTab"

        ''' <summary>
        ''' Returns Nothing instead of creating a tab manager when none exists yet.
        ''' </summary>
        Friend ReadOnly Property HotTrackTab() As MdiTab
            Get
                If Me.HasTabManager Then
                    Return TryCast(Me.TabManager.HotTrackTabItem, MdiTab)
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region ' HotTrackTab

#Region "ContainsActiveTab"

        ''' <summary>
        ''' Asks the manager's active tab whether it lies anywhere under this group, so it also
        ''' returns true when the tab sits in a nested child group.
        ''' </summary>
        Private ReadOnly Property ContainsActiveTab() As Boolean
            Get
                Dim activeTab As MdiTab = If(Me.Manager Is Nothing, Nothing, Me.Manager.ActiveTab)

                Return (activeTab IsNot Nothing AndAlso activeTab.IsDescendantOf(Me))
            End Get
        End Property

#End Region ' ContainsActiveTab

#Region "ClientExtent"

        ''' <summary>
        ''' Extent minus the splitter when the manager says this group needs one. For example,
        ''' Extent 200 with SplitterWidth 4 gives 196; setting ClientExtent to 196 adds the 4 back
        ''' and sets Extent to 200.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), RefreshProperties(RefreshProperties.Repaint)> _
        Public Property ClientExtent() As Integer
            Get
                Dim result As Integer = Me.Extent

                If Me.Manager IsNot Nothing Then
                    Dim needsSplitter As Boolean = Me.Manager.TabGroupManager.NeedsSplitter(Me)

                    If needsSplitter Then
                        result -= Me.Manager.SplitterWidth
                    End If
                End If

                Return result
            End Get

            Set(ByVal value As Integer)

                ' The reverse of the getter: the splitter width is added before the value goes
                ' through the validating Extent setter.
                If Me.Manager IsNot Nothing Then
                    Dim needsSplitter As Boolean = Me.Manager.TabGroupManager.NeedsSplitter(Me)

                    If needsSplitter Then
                        value += Me.Manager.SplitterWidth
                    End If
                End If

                Me.Extent = value
            End Set
        End Property

#End Region ' ClientExtent

#Region "SerializedFirstDisplayedTab"

        ''' <summary>
        ''' Used after deserialization to restore scrolling. Any index outside 0..Count-1, including
        ''' the default 0 on an empty group, yields Nothing.
        ''' </summary>
        Friend ReadOnly Property SerializedFirstDisplayedTab() As MdiTab
            Get
                If Me.HasTabs Then
                    Dim tabIndex As Integer = Me.serializedFirstDisplayedTabIndex

                    If tabIndex >= 0 AndAlso tabIndex < Me.Tabs.Count Then
                        Return Me.Tabs(tabIndex)
                    End If
                End If

                Return Nothing
            End Get
        End Property

#End Region

#Region "SerializedSelectedTab"

        ''' <summary>
        ''' Same bounds rule as SerializedFirstDisplayedTab, applied to the saved selected-tab
        ''' index.
        ''' </summary>
        Friend ReadOnly Property SerializedSelectedTab() As MdiTab
            Get
                If Me.HasTabs Then
                    Dim tabIndex As Integer = Me.serializedSelectedTabIndex

                    If tabIndex >= 0 AndAlso tabIndex < Me.Tabs.Count Then
                        Return Me.Tabs(tabIndex)
                    End If
                End If

                Return Nothing
            End Get
        End Property

#End Region

#Region "Index"

        ''' <summary>
        ''' Position within ParentCollection, cached in cachedIndex so repeated reads avoid an
        ''' IndexOf scan while the group has not moved.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property Index() As Integer
            Get
                Dim coll As MdiTabGroupsCollection = Me.ParentCollection

                If coll Is Nothing Then
                    ' With no parent and no manager, there is no collection to be in, so the cache
                    ' is cleared and -1 is returned.
                    cachedIndex = -1
                ElseIf Me.cachedIndex < 0 OrElse Me.cachedIndex >= coll.Count OrElse coll(Me.cachedIndex) IsNot Me Then
                    ' the cached index is only recalculated when it is no longer valid
                    Me.cachedIndex = coll.IndexOf(Me)
                End If

                ' The cache is recomputed only when it is out of range or no longer points at this
                ' instance. For example, after a sibling is inserted before this group, coll(old)
                ' is a different group, so IndexOf runs again.
                Return Me.cachedIndex
            End Get
        End Property

#End Region ' Index

#Region "Parent"

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Parent() As MdiTabGroup
            Get
                Return Me.parentGroup
            End Get
        End Property

        ''' <summary>
        ''' A nested group lives in its parent's TabGroups, and a root group lives in the manager's
        ''' TabGroups. Without either, the result is Nothing.
        ''' </summary>
        Friend ReadOnly Property ParentCollection() As MdiTabGroupsCollection
            Get
                If Parent IsNot Nothing Then
                    Return Parent.TabGroups
                End If
                If Manager IsNot Nothing Then
                    Return Manager.TabGroups
                End If

                Return Nothing
            End Get

        End Property

        ''' <summary>
        ''' The orientation of the container this group sits in: the parent's TabGroupOrientation,
        ''' otherwise the manager's Orientation, otherwise Horizontal.
        ''' </summary>
        Friend ReadOnly Property ParentOrientation() As System.Windows.Forms.Orientation
            Get
                If Parent IsNot Nothing Then
                    Return Parent.TabGroupOrientation
                End If
                If Manager IsNot Nothing Then
                    Return Manager.Orientation
                End If

                ' default to horizontal
                Return System.Windows.Forms.Orientation.Horizontal
            End Get
        End Property

#End Region

#Region "TabGroups"

        Public ReadOnly Property TabGroups() As MdiTabGroupsCollection
            Get
                If Me._tabGroups Is Nothing Then

                    Me._tabGroups = New MdiTabGroupsCollection()
                    AddHandler Me._tabGroups.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                Return Me._tabGroups
            End Get
        End Property

        Protected Function ShouldSerializeTabGroups() As Boolean
            If False = HasTabGroups Then
                Return False
            End If

            For Each tabGroup As MdiTabGroup In TabGroups
                If tabGroup.ShouldSerialize() Then
                    Return True
                End If
            Next

            Return False
        End Function

        Public Sub ResetTabGroups()
            If False = HasTabGroups Then
                Return
            End If

            For Each tabGroup As MdiTabGroup In TabGroups
                tabGroup.Reset()
            Next
        End Sub

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasTabGroups() As Boolean
            Get

                Return _tabGroups IsNot Nothing AndAlso _tabGroups.Count > 0
            End Get
        End Property

#End Region

#Region "TabGroupOrientation"

        ''' <summary>
        ''' Determines the orientation of tab groups within this tab group.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The value corresponds to the orientation of the tab groups and not the orientation of the splitter in between the tab groups.</p>
        ''' <para class="note"><b>Note: </b> This property is read-only.</para>
        ''' </remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property TabGroupOrientation() As System.Windows.Forms.Orientation
            Get

                ' Orientation alternates at each level: the result is always the opposite of the
                ' container's. For example, a manager set to Horizontal gives root groups
                ' Vertical, and their children get Horizontal again.
                Dim tabAreaOrientation As System.Windows.Forms.Orientation

                If Me.Parent IsNot Nothing Then
                    tabAreaOrientation = Me.Parent.TabGroupOrientation
                ElseIf Me.Manager IsNot Nothing Then
                    tabAreaOrientation = Me.Manager.Orientation
                Else
                    tabAreaOrientation = System.Windows.Forms.Orientation.Horizontal
                End If

                ' Any value other than Vertical is treated as Horizontal when flipping.
                If tabAreaOrientation <> System.Windows.Forms.Orientation.Vertical Then
                    Return System.Windows.Forms.Orientation.Vertical
                End If

                Return System.Windows.Forms.Orientation.Horizontal
            End Get
        End Property

#End Region ' TabGroupOrientation

#Region "NextLeafTabGroup"

        ''' <summary>
        ''' The next leaf in depth-first order: a group with children steps into its first leaf, and
        ''' otherwise the walk moves to the following sibling or an ancestor's sibling. The result
        ''' is Nothing at the end of the tree.
        ''' </summary>
        Friend ReadOnly Property NextLeafTabGroup() As MdiTabGroup
            Get
                Return MdiTabGroup.GetLeafTabGroup(Me, False)
            End Get
        End Property

#End Region ' NextLeafTabGroup

#Region "PreviousLeafTabGroup"

        ''' <summary>
        ''' The previous leaf in depth-first order. Unlike NextLeafTabGroup, it never descends into
        ''' this group's own children and always starts from the preceding sibling.
        ''' </summary>
        Friend ReadOnly Property PreviousLeafTabGroup() As MdiTabGroup
            Get
                Return MdiTabGroup.GetLeafTabGroup(Me, True)
            End Get
        End Property

#End Region ' PreviousLeafTabGroup

#Region "Level"

        ''' <summary>
        ''' Number of ancestors: 0 for a root group, 1 for its children, and so on.
        ''' </summary>
        Friend ReadOnly Property Level() As Integer
            Get
                Dim tg As MdiTabGroup = Me.Parent
                Dim depth As Integer = 0

                While tg IsNot Nothing
                    depth += 1
                    tg = tg.Parent

                End While

                Return depth
            End Get
        End Property

#End Region ' Level

#Region "SerializedActiveTabGroupIndex"

        Friend ReadOnly Property SerializedActiveTabGroupIndex() As Integer
            Get
                Return _serializedActiveTabGroupIndex
            End Get
        End Property

#End Region

#Region "IsMaximized"

        ''' <summary>
        ''' True only when the manager's MaximizedTabGroup is this exact instance, not when one of
        ''' its children is maximized.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsMaximized() As Boolean
            Get
                If Manager Is Nothing Then
                    Return False
                End If

                Return Manager.MaximizedTabGroup Is Me
            End Get
        End Property

#End Region ' IsMaximized

#Region "IsMinimized"

        ''' <summary>
        ''' A group counts as minimized only while some other group is maximized and the two are not
        ''' on the same ancestor line. For example, with A holding children A1 and A2 and A1
        ''' maximized, A2 is minimized but A is not.
        ''' </summary>
        Friend ReadOnly Property IsMinimized() As Boolean
            Get
                If Manager Is Nothing Then
                    Return False
                End If

                If IsMaximized OrElse Manager.MaximizedTabGroup Is Nothing Then
                    Return False
                End If

                ' Both directions are checked, so the maximized group's ancestors and its
                ' descendants count as visible.
                Return Not IsDescendantOf(Manager.MaximizedTabGroup) AndAlso Not Manager.MaximizedTabGroup.IsDescendantOf(Me)
            End Get

        End Property

#End Region ' IsMinimized

#Region "PreMaximizedExtent"

        Friend ReadOnly Property PreMaximizedExtent() As Integer
            Get
                Return preMaximizeExtent
            End Get
        End Property

#End Region ' PreMaximizedExtent

#Region "ExtentForAdjustments"

        ''' <summary>
        ''' While any group is maximized, the value cached before maximizing is returned, which is
        ''' -1 if it was never cached. Otherwise the current Extent is returned.
        ''' </summary>
        Friend ReadOnly Property ExtentForAdjustments() As Integer
            Get
                If Me.Manager IsNot Nothing AndAlso Me.Manager.MaximizedTabGroup IsNot Nothing Then
                    Return Me.PreMaximizedExtent
                End If

                Return Me.Extent
            End Get
        End Property

#End Region ' ExtentForAdjustments

#End Region ' Public Properties

#Region "Public Methods"

#Region "MoveAllTabs"

        ''' <summary>
        ''' Requires a manager. The manager performs the move of every tab in this group relative to
        ''' the given position.
        ''' </summary>
        Public Sub MoveAllTabs(ByVal relation As MdiTabGroupPosition)

            Dim mdiManager As UltraTabbedMdiManager = Me.Manager

            If mdiManager Is Nothing Then
                Throw New InvalidOperationException(SR.GetString(Nothing, "LE_V2_Exception_12"))
            End If

            mdiManager.MoveAllTabs(Me, relation)
        End Sub

#End Region ' MoveAllTabs

#Region "Reset"

        ''' <summary>
        ''' Resets this group's own state first and nested groups last. Tabs are reset in place
        ''' rather than removed.
        ''' </summary>
        Public Sub Reset()
            Me.ResetKey()
            Me.ResetSettings()
            Me.ResetTabs()
            Me.ResetTabSettings()
            Me.ResetTag()

            ' Reset the nested tab groups.
            Me.ResetTabGroups()
        End Sub

#End Region ' Reset

#Region "ShouldSerialize"

        ''' <summary>
        ''' True if any single part differs from its default. A change deep inside a nested group
        ''' makes every ancestor serializable through ShouldSerializeTabGroups.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean
            Return Me.ShouldSerializeExtent() OrElse Me.ShouldSerializeKey() OrElse Me.ShouldSerializeSettings() OrElse Me.ShouldSerializeTabSettings() OrElse Me.ShouldSerializeTabs() OrElse Me.ShouldSerializeTabGroups() OrElse Me.ShouldSerializeTag()
        End Function

#End Region ' ShouldSerialize

#Region "ResolveTabAreaAppearance"

        ''' <summary>
        ''' Resolves the appearance for the tab area of this tabgroup.
        ''' </summary>
        ''' <param name="appearance">An reference to the current appearance data</param>
        ''' <param name="requestedProps">The appearance properties that are still being looked for</param>
        Public Sub ResolveTabAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' Start with the settings for the this tab group
            If HasSettings AndAlso Settings.HasTabAreaAppearance Then
                Settings.TabAreaAppearance.MergeData(appearance, requestedProps)
            End If

            ' The mask is passed ByRef and checked for zero after merging; once every requested
            ' property has been found, lower-priority sources are skipped.
            If 0 = requestedProps Then
                Return
            End If

            ' Priority runs from this group's TabAreaAppearance, to the manager's
            ' TabGroupSettings.TabAreaAppearance, to the manager's general Appearance.
            Dim mdiManager As UltraTabbedMdiManager = Me.Manager

            If mdiManager IsNot Nothing Then
                ' See if the manager has TabAreaAppearance set
                If mdiManager.HasTabGroupSettings AndAlso mdiManager.TabGroupSettings.HasTabAreaAppearance Then
                    mdiManager.TabGroupSettings.TabAreaAppearance.MergeData(appearance, requestedProps)
                End If

                ' The manager's general Appearance is merged after its tab-group settings, so
                ' group-specific values win.
                If mdiManager.HasAppearance Then
                    mdiManager.Appearance.MergeData(appearance, requestedProps)
                End If
            End If

            If 0 = requestedProps Then
                Return
            End If

            ' Only when nothing above supplied a back color do the VisualStudio and Flat styles
            ' get a built-in default derived from SystemColors.Control.
            Select Case Me.SettingsResolved.TabStyle
                Case TabStyle.VisualStudio, TabStyle.Flat
                    If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColor) Then
                        Dim controlColor As Color = SystemColors.Control

                        ' The system control brightness is scaled up by a fixed factor and capped
                        ' at 1.0, so the tab area comes out slightly lighter than the control
                        ' color without exceeding the luminance range.
                        Dim lum As Single = CSng(Math.Min(controlColor.GetBrightness() * 1.0627451F, 1.0F))

                        controlColor = XPItemColor.ColorFromHLS(controlColor.GetHue(), lum, controlColor.GetSaturation())

                        appearance.BackColor = controlColor
                        ' Clearing the flag tells callers that BackColor has now been resolved.
                        requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
                    End If
            End Select

            ' the tab area does not use the font or the name settings
            requestedProps = requestedProps And (Not (AppearancePropFlags.FontBold Or AppearancePropFlags.FontItalic Or AppearancePropFlags.FontName Or AppearancePropFlags.FontSize Or AppearancePropFlags.FontStrikeout Or AppearancePropFlags.FontUnderline))
        End Sub

#End Region ' ResolveTabAreaAppearance

#Region "ToString"

        ''' <summary>
        ''' Reading Tabs here creates an empty tab collection when none exists. The key is shown
        ''' only when it is non-empty.
        ''' </summary>
        Public Overrides Function ToString() As String

            Dim hasKey As Boolean = Me.Key IsNot Nothing AndAlso Me.Key.Length > 0

            ' Count of the tabs directly in this group; tabs in child groups are not included.
            Dim ti As Integer = Me.Tabs.Count

            If hasKey Then
                Return String.Format(Nothing, "MdiTabGroup Key='{0}', Tab Count={1}", Me.Key, ti)
            End If

            Return String.Format(Nothing, "MdiTabGroup Tab Count={0}", ti)
        End Function

#End Region ' ToString

#Region "Scroll"

        ''' <summary>
        ''' Convenience overload that scrolls by a single step.
        ''' </summary>
        Public Sub Scroll(ByVal scrollType As ScrollType)
            Me.Scroll(scrollType, 1)
        End Sub

        Public Sub Scroll(ByVal scrollType As ScrollType, ByVal increment As Integer)
            Me.TabManager.ScrollTabs(scrollType, increment)
        End Sub

#End Region ' Scroll

#Region "ResolveScrollTrackAppearance"

        ''' <summary>
        ''' Only this group's own ScrollTrackAppearance is consulted; there is no fallback to the
        ''' manager's settings here.
        ''' </summary>
        Public Sub ResolveScrollTrackAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasSettings AndAlso Me.Settings.HasScrollTrackAppearance Then
                Me.Settings.ScrollTrackAppearance.MergeData(appearance, requestedProps)
            End If
        End Sub

#End Region ' ResolveScrollTrackAppearance

#End Region ' Public Methods

#Region "Protected Methods"

#Region "OnSubObjectPropChanged"

        ''' <summary>
        ''' Routes each notification by its source. Settings, tab settings and tabs both dirty the
        ''' tab manager and re-raise under their own property id; child-group changes are only
        ''' re-raised. The base handler runs in every case.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            If Me.HasSettings AndAlso propChangeInfo.Source Is Me._settings Then
                Me.NotifyTabManager(TabbedMdiPropertyIds.Settings, propChangeInfo)
                Me.NotifyPropChange(TabbedMdiPropertyIds.Settings, propChangeInfo)
            ElseIf Me.HasTabSettings AndAlso propChangeInfo.Source Is Me._tabSettings Then
                Me.NotifyTabManager(TabbedMdiPropertyIds.TabSettings, propChangeInfo)
                Me.NotifyPropChange(TabbedMdiPropertyIds.TabSettings, propChangeInfo)
            ElseIf Me._tabs IsNot Nothing AndAlso Me.Tabs Is propChangeInfo.Source Then
                Me.NotifyTabManager(TabbedMdiPropertyIds.Tabs, propChangeInfo)
                Me.NotifyPropChange(TabbedMdiPropertyIds.Tabs, propChangeInfo)
            ElseIf Me._tabGroups IsNot Nothing AndAlso Me._tabGroups Is propChangeInfo.Source Then
                Me.NotifyPropChange(TabbedMdiPropertyIds.TabGroups, propChangeInfo)
            End If

            ' Runs even when no branch matched, so the base class still sees notifications from
            ' sources it handles itself.
            MyBase.OnSubObjectPropChanged(propChangeInfo)
        End Sub

#End Region ' OnSubObjectPropChanged

#Region "CreateTabManager"

        ''' <summary>
        ''' Factory used by TabManager whenever a new tab manager is needed. Overriding it changes
        ''' the layout and drawing engine for this group.
        ''' </summary>
        Protected Overridable Function CreateTabManager() As Infragistics.Win.UltraWinTabs.TabManager
            Return New MdiTabGroupManager(Me)
        End Function

#End Region ' CreateTabManager

#Region "GetObjectData"

        ''' <summary>
        ''' Extension hook called as the last step of ISerializable_GetObjectData, so a derived
        ''' group can add its own entries after the base ones.
        ''' </summary>
        Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        End Sub

#End Region ' GetObjectData

#Region "OnDeserialization"

        ''' <summary>
        ''' Extension hook called at the end of the deserialization callback, after owners, parents
        ''' and handlers have been restored.
        ''' </summary>
        Protected Overridable Sub OnDeserialization(ByVal sender As Object)
        End Sub

#End Region ' OnDeserialization

#Region "OnDispose"

        ''' <summary>
        ''' The tab manager is torn down first, with its handlers removed. The settings object is
        ''' then unhooked before it is disposed so no late notification reaches this group.
        ''' </summary>
        Protected Overrides Sub OnDispose()
            Me.DisposeTabManager()

            If Me._settings IsNot Nothing Then
                RemoveHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._settings.Dispose()
                Me._settings = Nothing
            End If

            MyBase.OnDispose()
        End Sub

#End Region ' OnDispose

#End Region ' Protected Methods

#Region "Protected Internal Methods"

#Region "DirtyTabManager"

        ''' <summary>
        ''' Flags are combined with Or. For example, Collection Or Invalidate is 5, which means the
        ''' tab list must be re-laid out and the row repainted.
        ''' </summary>
        <Flags()> _
        Protected Friend Enum TabManagerChangeType
            None = 0
            Collection = 1
            AllMetrics = 2
            Invalidate = 4
            Font = 8
        End Enum

        ''' <summary>
        ''' Converts the flags into calls on the tab manager and the manager. A value of None
        ''' returns at once.
        ''' </summary>
        Protected Friend Sub DirtyTabManager(ByVal changeType As MdiTabGroup.TabManagerChangeType)

            If changeType = MdiTabGroup.TabManagerChangeType.None Then Return

            Dim invalidate As Boolean = 0 <> (changeType And MdiTabGroup.TabManagerChangeType.Invalidate)
            Dim collectionChanged As Boolean = 0 <> (changeType And MdiTabGroup.TabManagerChangeType.Collection)
            Dim allMetrics As Boolean = 0 <> (changeType And MdiTabGroup.TabManagerChangeType.AllMetrics)

            ' Only a tab manager that already exists is dirtied; a group that has never been
            ' displayed has nothing to recompute.
            If Me.HasTabManager Then
                If 0 <> (changeType And MdiTabGroup.TabManagerChangeType.Font) Then
                    Me.TabManager.DirtyFont()
                End If

                If invalidate OrElse collectionChanged OrElse allMetrics Then
                    Me.TabManager.Dirty(invalidate, collectionChanged, allMetrics)
                End If
            End If

            ' whether or not the tabgroup has a tab-manager, we may need to 
            ' recalculate locations of the sibling tabgroups.
            If collectionChanged OrElse allMetrics Then

                ' Collection and metric changes can change this group's size, so the manager is
                ' asked to reposition the group even when no tab manager exists.
                If Me.Manager IsNot Nothing Then
                    Me.Manager.DirtyGroupPosition(Me)
                End If
            End If
        End Sub

#End Region ' DirtyTabManager

#End Region ' Protected Internal Methods

#Region "Internal Methods"

#Region "DirtyTabItem"

        ''' <summary>
        ''' Forwards a per-tab change to the tab manager. Text changes get an extra step when the
        ''' text is drawn rotated.
        ''' </summary>
        Friend Sub DirtyTabItem(ByVal tab As MdiTab, ByVal invalidate As Boolean, ByVal textChanged As Boolean, ByVal imageChanged As Boolean)
            If False = Me.HasTabManager Then Return

            Me.TabManager.DirtyTabItem(tab, invalidate, textChanged, imageChanged)

            If textChanged Then
                Dim orientation As TextOrientation = Me.TabManager.TextOrientationResolved

                ' With text rotated 90 or 270 degrees, a text change is escalated to Collection
                ' plus Invalidate. Through DirtyTabManager this also asks the manager to
                ' reposition the group.
                If orientation = TextOrientation.HorizontalPlus90 OrElse orientation = TextOrientation.HorizontalPlus270 Then
                    Me.DirtyTabManager(MdiTabGroup.TabManagerChangeType.Collection Or MdiTabGroup.TabManagerChangeType.Invalidate)
                End If

            End If

        End Sub

#End Region ' DirtyTabItem

#Region "ResolveDefaultTabPhaseAppearance"

        ''' <summary>
        ''' Supplies built-in tab defaults after all user appearances have merged, and only in the
        ''' Final phase. Office2003 and VisualStudio2005 view styles get gradient colors; other
        ''' styles fall through to system-color defaults chosen by selection, hot-tracking and
        ''' TabStyle.
        ''' </summary>
        Friend Sub ResolveDefaultTabPhaseAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal phase As MdiTab.AppearanceResolutionPhase, ByVal tabState As TabState)

            ' the defaults are only provided in the final phase
            Select Case phase
                Case MdiTab.AppearanceResolutionPhase.Final
                Case Else
                    Return
            End Select

            ' Decodes the TabState flags once; a tab can be selected, hot and active at the same
            ' time.
            Dim isSelected As Boolean = 0 <> (tabState And TabState.Selected)
            Dim isHotTracked As Boolean = 0 <> (tabState And TabState.Hot)
            Dim isActive As Boolean = 0 <> (tabState And TabState.Active)

            Dim style As TabStyle = Me.SettingsResolved.TabStyle

            Dim isOffice2003 As Boolean = (Me.Manager.ViewStyle = ViewStyle.Office2003)
            Dim isVS2005 As Boolean = Me.Manager.ViewStyle = ViewStyle.VisualStudio2005

            ' True for the two view styles that get gradient backgrounds and transparent themed
            ' alpha.
            Dim handleStyles As Boolean = Me.Manager.ViewStyle = ViewStyle.Office2003 OrElse Me.Manager.ViewStyle = ViewStyle.VisualStudio2005

            If handleStyles Then
                Dim colorTop As Color = Color.Empty
                Dim colorBottom As Color = Color.Empty
                If isOffice2003 Then
                    colorTop = Me.Manager.MSColors.ToolbarGradientLight
                    colorBottom = Me.Manager.MSColors.ToolbarGradientDark
                ElseIf isVS2005 Then
                    ' Without visual themes, a selected VisualStudio2005 tab gets only the flat
                    ' window back color, and the early return skips every default that follows for
                    ' that tab.
                    If False = Me.Manager.ThemesActive Then
                        If isSelected Then
                            colorTop = SystemColors.Window
                            If (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                                appearance.BackColor = colorTop
                                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                            End If
                            Return
                        End If

                    End If
                    ' Themed VisualStudio2005 tabs, and unselected ones without themes, take the
                    ' gradient pair from the VisualStudio2005 color table.
                    colorTop = VisualStudio2005ColorTable.Colors.TabGradientLight
                    colorBottom = VisualStudio2005ColorTable.Colors.TabGradientDark

                End If

                ' Hot tracking replaces the style colors. A hot tab that is also selected uses the
                ' mouse-down pair, with the light and dark ends swapped compared with the
                ' not-pressed pair.
                If isHotTracked Then

                    colorTop = If(isSelected, Me.Manager.MSColors.HighlightMouseDownGradientDark, Me.Manager.MSColors.HighlightNotPressedGradientLight)
                    colorBottom = If(isSelected, Me.Manager.MSColors.HighlightMouseDownGradientLight, Me.Manager.MSColors.HighlightNotPressedGradientDark)

                End If

                ' decide the direction of the gradient to produce linear appearance
                Me.AdjustAppearancePropertiesForTabOrientation(colorTop, colorBottom, appearance, requestedProps)
            End If

            ' Reached for the classic styles, and for the gradient styles when the orientation
            ' step left BackColor unset. Selected Excel tabs use the window color, unselected
            ' VisualStudio tabs are transparent, and everything else uses the control color.
            If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColor) Then
                If isSelected Then
                    If style = TabStyle.Excel Then
                        appearance.BackColor = SystemColors.Window
                    Else
                        appearance.BackColor = SystemColors.Control
                    End If
                Else
                    Select Case style
                        Case TabStyle.VisualStudio
                            appearance.BackColor = Color.Transparent
                        Case Else
                            appearance.BackColor = SystemColors.Control
                    End Select
                End If

                requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
            End If

            ' In the gradient view styles, only hot tracking changes the text color. Otherwise the
            ' choice depends on hot, selected and active state and on TabStyle.
            If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.ForeColor) Then
                If handleStyles Then
                    If isHotTracked Then
                        appearance.ForeColor = Me.Manager.MSColors.ToolBorder
                    Else
                        appearance.ForeColor = SystemColors.ControlText
                    End If
                Else
                    ' For the classic styles, hot tracking wins; next a selected VisualStudio tab
                    ' shows WindowText only while its form is active, and an unselected
                    ' VisualStudio tab is grayed.
                    If isHotTracked Then
                        appearance.ForeColor = SystemColors.HotTrack
                    ElseIf isSelected Then
                        If TabStyle.VisualStudio = style Then
                            appearance.ForeColor = If(isActive, SystemColors.WindowText, SystemColors.GrayText)
                        Else
                            appearance.ForeColor = If(TabStyle.Excel = style, SystemColors.WindowText, SystemColors.ControlText)
                        End If
                    Else
                        Select Case style
                            Case TabStyle.VisualStudio
                                appearance.ForeColor = SystemColors.GrayText
                            Case Else
                                appearance.ForeColor = SystemColors.ControlText
                        End Select
                    End If
                End If
                requestedProps = requestedProps And (Not AppearancePropFlags.ForeColor)
            End If

            ' Office2003 uses the tool border color, VisualStudio2005 uses separate selected and
            ' unselected border colors, and other styles derive the border from the back color.
            If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BorderColor) Then
                If isOffice2003 Then
                    appearance.BorderColor = Me.Manager.MSColors.ToolBorder
                ElseIf isVS2005 Then
                    If isSelected Then
                        appearance.BorderColor = VisualStudio2005ColorTable.Colors.TabSelectedBorderColor
                    Else
                        appearance.BorderColor = VisualStudio2005ColorTable.Colors.TabBorderColor
                    End If
                Else
                    ' base the border color on the background color
                    Dim backColor As Color = If(appearance.BackColor = Color.Transparent OrElse appearance.BackColor.IsEmpty, SystemColors.Control, appearance.BackColor)
                    ' A transparent or empty back color is replaced by Control first, so DarkDark
                    ' always has a real color to darken.
                    appearance.BorderColor = DrawUtility.DarkDark(backColor)
                End If

                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor

            End If

            ' The 3D border base takes the resolved back color, with the same substitution of
            ' Control for transparent or empty.
            If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BorderColor3DBase) Then
                Dim backColor As Color = If(appearance.BackColor = Color.Transparent OrElse appearance.BackColor.IsEmpty, SystemColors.Control, appearance.BackColor)
                appearance.BorderColor3DBase = backColor
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If

            ' Set the alpha to transparent for the Office2003 and VS2005 styles.
            If handleStyles AndAlso (requestedProps And AppearancePropFlags.ThemedElementAlpha) = AppearancePropFlags.ThemedElementAlpha AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ThemedElementAlpha) Then
                ' Only the two gradient view styles force a transparent themed element. Classic
                ' styles leave ThemedElementAlpha to later resolution.
                appearance.ThemedElementAlpha = Alpha.Transparent
                requestedProps = requestedProps And (Not AppearancePropFlags.ThemedElementAlpha)
            End If

            ' Text defaults to centered both ways and images to left-aligned, vertically centered,
            ' each only when still requested and unset.
            If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.TextHAlign) Then
                appearance.TextHAlign = HAlign.Center
                requestedProps = requestedProps And (Not AppearancePropFlags.TextHAlign)
            End If

            If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.TextVAlign) Then
                appearance.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And (Not AppearancePropFlags.TextVAlign)
            End If

            ' Image alignment is resolved separately from text alignment, so an image can sit to
            ' the left of centered text.
            If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.ImageHAlign) Then
                appearance.ImageHAlign = HAlign.Left
                requestedProps = requestedProps And (Not AppearancePropFlags.ImageHAlign)

            End If

            If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.ImageVAlign) Then
                appearance.ImageVAlign = VAlign.Middle
                requestedProps = requestedProps And (Not AppearancePropFlags.ImageVAlign)

            End If

            ' VS2005 style: set the font defaults

            If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.FontBold) AndAlso Me.Manager.ViewStyle = ViewStyle.VisualStudio2005 Then
                ' Only the active tab in the VisualStudio2005 view is made bold. For an inactive
                ' tab the flag stays requested, so the caller still sees FontBold as unresolved.
                If isActive Then
                    appearance.FontData.Bold = DefaultableBoolean.True
                    requestedProps = requestedProps And (Not AppearancePropFlags.FontBold)
                End If
            End If

            ' Only set VS font if it hadn't been set yet
            If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.FontName) AndAlso appearance.FontData.Name <> "Tahoma" AndAlso Me.Manager.ViewStyle = ViewStyle.VisualStudio2005 Then
                ' The font name is forced only in the VisualStudio2005 view and only when it is
                ' still requested and not already that name.
                appearance.FontData.Name = "Tahoma"
                requestedProps = requestedProps And (Not AppearancePropFlags.FontName)
            End If
        End Sub

#End Region ' ResolveDefaultTabPhaseAppearance

#Region "InitializeSelectedTab"

        ''' <summary>
        ''' Selects a tab without raising selection events or activating a form: the flag makes both
        ''' tab-manager handlers return early, and Finally clears it even if the assignment throws.
        ''' </summary>
        Friend Sub InitializeSelectedTab(ByVal tab As MdiTab)

            Me.isInitializingSelectedTab = True

            Try
                Me.TabManager.SelectedTabItem = tab

                ' images are selected once the control is created
                Me.TabManager.Dirty(True, False, False)
            Finally
                Me.isInitializingSelectedTab = False
            End Try
        End Sub

#End Region ' InitializeSelectedTab

#Region "InitializeExtent"

        ''' <summary>
        ''' Sets the extent without validation, without the manager, and without a property-change
        ''' notification. It does nothing when the value is unchanged; otherwise it dirties the row
        ''' with the Extent change type, Collection plus Invalidate.
        ''' </summary>
        Friend Sub InitializeExtent(ByVal newExtent As Integer)

            If Me._extent = newExtent Then
                Return
            End If

            Me._extent = newExtent

            Me.DirtyTabManager(GetTabChangeType(TabbedMdiPropertyIds.Extent))
        End Sub

#End Region ' InitializeExtent

#Region "InitializeTabbedMdiManager"

        ''' <summary>
        ''' Pushes the manager reference down the whole subtree. Each child makes the same recursive
        ''' call, so every nested group ends up pointing at the same manager.
        ''' </summary>
        Friend Sub InitializeTabbedMdiManager(ByVal tabbedMdiManager As UltraTabbedMdiManager)

            Me._manager = tabbedMdiManager

            If Me.HasTabGroups Then
                For Each tabGroup As MdiTabGroup In Me.TabGroups
                    tabGroup.InitializeTabbedMdiManager(tabbedMdiManager)
                Next
            End If

            ' Detaching from a manager (Nothing) disposes the tab manager; because of the
            ' recursion, each descendant disposes its own.
            If Me._manager Is Nothing Then
                Me.DisposeTabManager()
            End If
        End Sub

#End Region ' InitializeTabbedMdiManager

#Region "InitializeParentTabGroup"

        ''' <summary>
        ''' Called by the deserialization callback and by whatever code re-parents a group. No other
        ''' state changes, and cachedIndex is refreshed lazily by Index.
        ''' </summary>
        Friend Sub InitializeParentTabGroup(ByVal parentGroup As MdiTabGroup)
            Me.parentGroup = parentGroup
        End Sub

#End Region ' InitializeParentTabGroup

#Region "GetTabChangeType"

        ''' <summary>
        ''' Maps a changed property to the work the tab row needs. Button and area appearances only
        ''' repaint, while tab appearances also re-measure and rebuild fonts. Sizing properties
        ''' re-measure, and layout properties such as Extent rebuild the collection layout; unknown
        ''' ids map to None.
        ''' </summary>
        Friend Shared Function GetTabChangeType(ByVal [property] As TabbedMdiPropertyIds) As TabManagerChangeType

            Select Case [property]
                Case TabbedMdiPropertyIds.CloseButtonAppearance, _
                 TabbedMdiPropertyIds.ScrollButtonAppearance, _
                 TabbedMdiPropertyIds.ScrollTrackAppearance, _
                 TabbedMdiPropertyIds.TabAreaAppearance, _
                 TabbedMdiPropertyIds.TabListButtonAppearance
                    Return TabManagerChangeType.Invalidate
                Case TabbedMdiPropertyIds.ActiveTabAppearance, _
                 TabbedMdiPropertyIds.Appearance, _
                 TabbedMdiPropertyIds.HotTrackTabAppearance, _
                 TabbedMdiPropertyIds.SelectedTabAppearance, _
                 TabbedMdiPropertyIds.TabAppearance
                    Return TabManagerChangeType.AllMetrics Or TabManagerChangeType.Invalidate Or TabManagerChangeType.Font
                Case TabbedMdiPropertyIds.AllowClose, _
                 TabbedMdiPropertyIds.ButtonStyle, _
                 TabbedMdiPropertyIds.HotTrack, _
                 TabbedMdiPropertyIds.ImageTransparentColor, _
                 TabbedMdiPropertyIds.ScrollArrowStyle, _
                 TabbedMdiPropertyIds.ShowPartialTabs
                    Return TabManagerChangeType.Invalidate
                ' Container ids map to None here because changes inside those objects arrive with
                ' a trigger and go through the two-argument overload instead.
                Case TabbedMdiPropertyIds.Settings, _
                 TabbedMdiPropertyIds.TabGroupSettings, _
                 TabbedMdiPropertyIds.TabSettings, _
                 TabbedMdiPropertyIds.Text
                    Return TabManagerChangeType.None
                Case TabbedMdiPropertyIds.DisplayFormIcon, _
                 TabbedMdiPropertyIds.ImageList, _
                 TabbedMdiPropertyIds.ImageSize, _
                 TabbedMdiPropertyIds.MaxTabWidth, _
                 TabbedMdiPropertyIds.MinTabWidth, _
                 TabbedMdiPropertyIds.TabButtonStyle, _
                 TabbedMdiPropertyIds.TabHeight, _
                 TabbedMdiPropertyIds.TabPadding, _
                 TabbedMdiPropertyIds.TabOrientation, _
                 TabbedMdiPropertyIds.TabSizing, _
                 TabbedMdiPropertyIds.TabStyle, _
                 TabbedMdiPropertyIds.TabWidth, _
                 TabbedMdiPropertyIds.TextOrientation, _
                 TabbedMdiPropertyIds.UseMnemonics, _
                 TabbedMdiPropertyIds.SpaceAfterTabs, _
                 TabbedMdiPropertyIds.SpaceBeforeTabs
                    Return TabManagerChangeType.AllMetrics Or TabManagerChangeType.Invalidate
                Case TabbedMdiPropertyIds.Extent, _
                 TabbedMdiPropertyIds.InterTabSpacing, _
                 TabbedMdiPropertyIds.Orientation, _
                 TabbedMdiPropertyIds.ScrollButtons, _
                 TabbedMdiPropertyIds.ScrollButtonTypes, _
                 TabbedMdiPropertyIds.ScrollTrackExtent, _
                 TabbedMdiPropertyIds.ShowButtonSeparators, _
                 TabbedMdiPropertyIds.ShowCloseButton, _
                 TabbedMdiPropertyIds.SplitterWidth, _
                 TabbedMdiPropertyIds.TabsPerRow, _
                 TabbedMdiPropertyIds.TabAreaMargins, _
                 TabbedMdiPropertyIds.ShowTabListButton
                    Return TabManagerChangeType.Collection Or TabManagerChangeType.Invalidate
                Case TabbedMdiPropertyIds.Tabs
                    Return TabManagerChangeType.Collection Or TabManagerChangeType.Invalidate
                Case TabbedMdiPropertyIds.MdiTab
                    Return TabManagerChangeType.Collection Or TabManagerChangeType.Invalidate
                Case Else
                    Return TabManagerChangeType.None
            End Select

        End Function

        ''' <summary>
        ''' Resolves nested notifications by following the Trigger chain. For example, a settings
        ''' notification naming TabAppearance whose trigger comes from an AppearanceBase with
        ''' FontData recurses once and returns AllMetrics, Invalidate and Font.
        ''' </summary>
        Friend Shared Function GetTabChangeType(ByVal propertyChanged As TabbedMdiPropertyIds, ByVal propChangeInfo As PropChangeInfo) As TabManagerChangeType

            If propChangeInfo Is Nothing Then
                Return TabManagerChangeType.None
            End If

            ' Container sources contribute only their TabbedMdiPropertyIds id; any other id type
            ' means this group cannot map the change, and None is returned.
            If TypeOf propChangeInfo.Source Is MdiTabGroupSettings OrElse TypeOf propChangeInfo.Source Is MdiTabSettings OrElse TypeOf propChangeInfo.Source Is MdiTabsCollection Then
                If Not TypeOf propChangeInfo.PropId Is TabbedMdiPropertyIds Then
                    Return TabManagerChangeType.None
                End If

                Dim id As TabbedMdiPropertyIds = CType(propChangeInfo.PropId, TabbedMdiPropertyIds)

                ' Without a trigger, the id itself is the change. With one, the method recurses
                ' with that id as the property that changed, one level deeper.
                If propChangeInfo.Trigger Is Nothing Then
                    Return GetTabChangeType(id)
                End If

                Return GetTabChangeType(id, propChangeInfo.Trigger)
            End If

            ' For an appearance object, the outer property id says which appearance changed, and
            ' the appearance's own id or trigger says what changed within it.
            If TypeOf propChangeInfo.Source Is AppearanceBase Then
                Select Case propertyChanged
                    Case TabbedMdiPropertyIds.CloseButtonAppearance, _
                     TabbedMdiPropertyIds.ScrollButtonAppearance, _
                     TabbedMdiPropertyIds.TabListButtonAppearance
                        Return GetTabChangeType(propertyChanged)

                    Case TabbedMdiPropertyIds.ActiveTabAppearance, _
                     TabbedMdiPropertyIds.Appearance, _
                     TabbedMdiPropertyIds.HotTrackTabAppearance, _
                     TabbedMdiPropertyIds.SelectedTabAppearance, _
                     TabbedMdiPropertyIds.TabAppearance, _
                     TabbedMdiPropertyIds.TabAreaAppearance
                        ' Font changes in any tab or tab-area appearance re-measure the tabs and
                        ' rebuild the metrics font.
                        If IsFontDataChange(propChangeInfo) Then
                            Return TabManagerChangeType.AllMetrics Or TabManagerChangeType.Invalidate Or TabManagerChangeType.Font
                        End If

                        ' Alignment, image, or whole-appearance changes move content inside a tab,
                        ' so they re-measure without touching the font. Any other appearance
                        ' change only repaints.
                        If TypeOf propChangeInfo.PropId Is AppearancePropIds Then
                            Dim appearancePropId As AppearancePropIds = CType(propChangeInfo.PropId, AppearancePropIds)

                            Select Case appearancePropId
                                Case AppearancePropIds.TextHAlign, _
                                 AppearancePropIds.TextVAlign, _
                                 AppearancePropIds.ImageHAlign, _
                                 AppearancePropIds.ImageVAlign, _
                                 AppearancePropIds.Image, _
                                 AppearancePropIds.Appearance
                                    Return TabManagerChangeType.AllMetrics Or TabManagerChangeType.Invalidate
                            End Select
                        End If

                        Return TabManagerChangeType.Invalidate

                    Case Else
                        Return TabManagerChangeType.None
                End Select
            ElseIf TypeOf propChangeInfo.Source Is Margins Then
                Return GetTabChangeType(propertyChanged)
            End If

            Return TabManagerChangeType.None
        End Function

#End Region ' GetTabChangeType

#Region "AdjustAppearancePropertiesForTabOrientation"

        ''' <summary>
        ''' Turns a top and bottom color pair into a gradient that runs away from the tab edge. For
        ''' example, BottomLeft tabs get a vertical gradient with the colors reversed, and RightTop
        ''' tabs get a horizontal gradient with the colors reversed.
        ''' </summary>
        Friend Sub AdjustAppearancePropertiesForTabOrientation(ByVal topColor As Color, ByVal bottomColor As Color, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim gradient As GradientStyle = GradientStyle.None
            Dim firstColor As Color = topColor
            Dim secondColor As Color = bottomColor

            ' Orientations not listed here leave GradientStyle.None with the colors unchanged.
            Select Case Me.SettingsResolved.TabOrientation
                Case TabOrientation.Default, TabOrientation.TopLeft, TabOrientation.TopRight
                    gradient = GradientStyle.Vertical
                    firstColor = topColor
                    secondColor = bottomColor
                Case TabOrientation.BottomLeft, TabOrientation.BottomRight
                    gradient = GradientStyle.Vertical
                    firstColor = bottomColor
                    secondColor = topColor
                Case TabOrientation.LeftTop, TabOrientation.LeftBottom
                    gradient = GradientStyle.Horizontal
                    firstColor = topColor
                    secondColor = bottomColor
                Case TabOrientation.RightTop, TabOrientation.RightBottom
                    gradient = GradientStyle.Horizontal
                    firstColor = bottomColor
                    secondColor = topColor
            End Select

            ' Each property is filled only when it is still requested and not already set, so user
            ' appearances merged earlier always win over these defaults.
            If (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = firstColor
                requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
            End If

            If (requestedProps And AppearancePropFlags.BackColor2) = AppearancePropFlags.BackColor2 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) Then
                appearance.BackColor2 = secondColor
                requestedProps = requestedProps And (Not AppearancePropFlags.BackColor2)
            End If

            If (requestedProps And AppearancePropFlags.BackGradientStyle) = AppearancePropFlags.BackGradientStyle AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                appearance.BackGradientStyle = gradient
                requestedProps = requestedProps And (Not AppearancePropFlags.BackGradientStyle)
            End If
        End Sub

#End Region ' AdjustAppearancePropertiesForTabOrientation

#Region "IsDescendantOf"

        ''' <summary>
        ''' Walks up the Parent chain starting with this group itself, so a group counts as a
        ''' descendant of itself.
        ''' </summary>
        Friend Function IsDescendantOf(ByVal tabGroup As MdiTabGroup) As Boolean
            Dim tg As MdiTabGroup = Me

            While tg IsNot Nothing
                If tg Is tabGroup Then
                    Return True
                End If

                tg = tg.Parent
            End While

            Return False
        End Function

#End Region ' IsDescendantOf

#Region "CachePreMaximizedExtent"

        ''' <summary>
        ''' Records the current raw extent. The overload lets the caller store some other value
        ''' instead.
        ''' </summary>
        Friend Sub CachePreMaximizedExtent()
            Me.CachePreMaximizedExtent(Me._extent)
        End Sub

        Friend Sub CachePreMaximizedExtent(ByVal newExtent As Integer)
            Me.preMaximizeExtent = newExtent
        End Sub

#End Region ' CachePreMaximizedExtent

#End Region ' Internal Methods

#Region "Private Methods"

#Region "TabManager Event Handlers"

        ''' <summary>
        ''' TabSelecting is raised even when the selection cannot be cancelled. A cancel request is
        ''' honoured only when the manager's CanAllowSelectionCancel allows it for that tab.
        ''' </summary>
        Private Sub OnTabManagerSelectedTabItemChanging(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabs.TabManager.SelectedTabItemChangingEventArgs)
            If Me.isInitializingSelectedTab Then
                Return
            End If

            If Me.Manager Is Nothing Then
                Return
            End If

            Dim args As New CancelableMdiTabEventArgs(TryCast(e.TabItem, MdiTab))
            Me.Manager.InvokeEvent(TabbedMdiEventIds.TabSelecting, args)

            ' Asked after the event is raised, so handlers always run even if their cancel request
            ' will be ignored.
            Dim canCancel As Boolean = Me.Manager.CanAllowSelectionCancel(TryCast(e.TabItem, MdiTab))

            If args.Cancel Then
                If canCancel Then
                    e.Cancel = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Order matters: the MDI child may be activated first, TabSelected is raised next, and
        ''' accessibility clients are told of the new selection last.
        ''' </summary>
        Private Sub OnTabManagerSelectedTabItemChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabs.TabManager.SelectedTabItemChangedEventArgs)
            If Me.isInitializingSelectedTab Then
                Return
            End If

            If Me.Manager Is Nothing Then
                Return
            End If

            ' Activation runs only when the manager allows selected tabs to activate their forms;
            ' otherwise only the event and the accessibility notice happen.
            If Me.Manager.AllowSelectedTabActivation Then
                Me.Manager.ActivateMdiChild(TryCast(e.TabItem, MdiTab), False, False, False, True)
            End If

            Dim args As New MdiTabEventArgs(TryCast(e.TabItem, MdiTab))
            Me.Manager.InvokeEvent(TabbedMdiEventIds.TabSelected, args)

            If Me.SelectedTab IsNot Nothing Then
                ' The control is looked up through the selected tab's own group and manager, and
                ' the accessibility notice carries that tab's index.
                Dim tabGroupControl As MdiTabGroupControl = Me.SelectedTab.TabGroup.Manager.GetTabGroupControl(Me.SelectedTab.TabGroup)

                If tabGroupControl IsNot Nothing Then
                    tabGroupControl.AccessibilityNotifyClientsInternal(AccessibleEvents.Selection, Me.SelectedTab.Index)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Forwards tab-row scrolling as a cancelable TabGroupScrolling event; a cancel from any
        ''' handler stops the scroll.
        ''' </summary>
        Private Sub OnTabManagerTabScrolling(ByVal sender As Object, ByVal e As TabScrollingEventArgs)
            If Me.Manager Is Nothing Then
                Return
            End If

            Dim args As New MdiTabGroupScrollingEventArgs(Me, e.ScrollType, e.ScrollIncrement)
            Me.Manager.InvokeEvent(TabbedMdiEventIds.TabGroupScrolling, args)

            If args.Cancel Then
                e.Cancel = True
            End If
        End Sub

        ''' <summary>
        ''' After the scroll completes, TabGroupScrolled is raised with the same type and increment.
        ''' </summary>
        Private Sub OnTabManagerTabScrolled(ByVal sender As Object, ByVal e As TabScrolledEventArgs)
            If Me.Manager Is Nothing Then
                Return
            End If

            Dim args As New MdiTabGroupScrolledEventArgs(Me, e.ScrollType, e.ScrollIncrement)
            Me.Manager.InvokeEvent(TabbedMdiEventIds.TabGroupScrolled, args)
        End Sub

        Private Sub OnTabManagerTabMoving(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabs.TabManager.TabItemMovingEventArgs)
        End Sub

        Private Sub OnTabManagerTabMoved(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabs.TabManager.TabItemMovedEventArgs)
        End Sub

#End Region ' TabManager Event Handlers

#Region "ResolveScrollButtonAppearance"

        ''' <summary>
        ''' Priority runs from this group's ScrollButtonAppearance, to the manager's tab-group
        ''' ScrollButtonAppearance, to the tab-area appearances of both, to the manager's
        ''' Appearance. A back color still missing at the end becomes transparent.
        ''' </summary>
        Private Sub ResolveScrollButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim mdiManager As UltraTabbedMdiManager = Me.Manager

            If Me.HasSettings AndAlso Me.Settings.HasScrollButtonAppearance Then
                Me.Settings.ScrollButtonAppearance.MergeData(appearance, requestedProps)
            End If

            ' Each manager lookup is guarded because the group may have no manager.
            If mdiManager IsNot Nothing AndAlso mdiManager.HasTabGroupSettings AndAlso mdiManager.TabGroupSettings.HasScrollButtonAppearance Then
                mdiManager.TabGroupSettings.ScrollButtonAppearance.MergeData(appearance, requestedProps)
            End If

            If 0 = requestedProps Then
                Return
            End If

            ' Whether BackColor was still needed is captured before the mask is narrowed, so the
            ' transparent fallback at the end still applies after the tab-area appearances are
            ' merged.
            Dim setBackColor As Boolean = Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColor)

            ' the background related settings of the tab area are not used for the scroll buttons
            requestedProps = requestedProps And CType(-4563407106L, AppearancePropFlags)

            ' The tab-area appearances are merged only for the flags left after narrowing.
            If Me.HasSettings AndAlso Me.Settings.HasTabAreaAppearance Then
                Me.Settings.TabAreaAppearance.MergeData(appearance, requestedProps)
            End If

            If mdiManager IsNot Nothing AndAlso mdiManager.HasTabGroupSettings AndAlso mdiManager.TabGroupSettings.HasTabAreaAppearance Then
                mdiManager.TabGroupSettings.TabAreaAppearance.MergeData(appearance, requestedProps)
            End If

            If 0 = requestedProps Then
                Return
            End If

            If mdiManager IsNot Nothing AndAlso mdiManager.HasAppearance Then
                mdiManager.Appearance.MergeData(appearance, requestedProps)
            End If

            ' A transparent back color lets the tab-area background show through the scroll
            ' buttons when no source set one.
            If setBackColor Then
                appearance.BackColor = Color.Transparent
                requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
            End If
        End Sub

#End Region ' ResolveScrollButtonAppearance

#Region "ResolveCloseButtonAppearance"

        ''' <summary>
        ''' Only the explicit close-button appearances are merged here; unlike the scroll buttons,
        ''' there is no tab-area or manager Appearance fallback.
        ''' </summary>
        Private Sub ResolveCloseButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim mdiManager As UltraTabbedMdiManager = Me.Manager

            If Me.HasSettings AndAlso Me.Settings.HasCloseButtonAppearance Then
                Me.Settings.CloseButtonAppearance.MergeData(appearance, requestedProps)
            End If

            If mdiManager IsNot Nothing AndAlso mdiManager.HasTabGroupSettings AndAlso mdiManager.TabGroupSettings.HasCloseButtonAppearance Then
                mdiManager.TabGroupSettings.CloseButtonAppearance.MergeData(appearance, requestedProps)
            End If
        End Sub

#End Region ' ResolveCloseButtonAppearance

#Region "ResolveTabListButtonAppearance"

        Private Sub ResolveTabListButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim mdiManager As UltraTabbedMdiManager = Me.Manager

            If Me.HasSettings AndAlso Me.Settings.HasTabListButtonAppearance Then
                Me.Settings.TabListButtonAppearance.MergeData(appearance, requestedProps)
            End If

            If mdiManager IsNot Nothing AndAlso mdiManager.HasTabGroupSettings AndAlso mdiManager.TabGroupSettings.HasTabListButtonAppearance Then
                mdiManager.TabGroupSettings.TabListButtonAppearance.MergeData(appearance, requestedProps)
            End If
        End Sub

#End Region ' ResolveTabListButtonAppearance

#Region "IsFontDataChange"

        ''' <summary>
        ''' True for a FontDataPropIds id, for an appearance whose trigger chain ends in a font
        ''' change, or for an AppearancePropIds id of FontData or the whole Appearance.
        ''' </summary>
        Private Shared Function IsFontDataChange(ByVal propChangeInfo As PropChangeInfo) As Boolean
            If propChangeInfo Is Nothing Then
                Return False
            End If

            If TypeOf propChangeInfo.PropId Is FontDataPropIds Then
                Return True
            End If

            ' Recurses down the trigger chain only while the source is an appearance, so a nested
            ' font change inside an appearance is still detected.
            If TypeOf propChangeInfo.Source Is AppearanceBase AndAlso propChangeInfo.Trigger IsNot Nothing Then
                Return IsFontDataChange(propChangeInfo.Trigger)
            End If

            If Not TypeOf propChangeInfo.PropId Is AppearancePropIds Then
                Return False
            End If

            Dim appearancePropId As AppearancePropIds = CType(propChangeInfo.PropId, AppearancePropIds)

            Return appearancePropId = AppearancePropIds.FontData OrElse appearancePropId = AppearancePropIds.Appearance
        End Function

#End Region ' IsFontDataChange

#Region "NotifyTabManager"

        ''' <summary>
        ''' Turns one notification into dirty flags. Child-group changes are ignored, tab changes
        ''' with a trigger are handled per tab, and everything else goes through GetTabChangeType.
        ''' </summary>
        Private Sub NotifyTabManager(ByVal propertyChanged As TabbedMdiPropertyIds, ByVal propChangeInfo As PropChangeInfo)

            If propChangeInfo Is Nothing Then Return

            ' Only TabbedMdiPropertyIds can be mapped to change types; any other id type is
            ' ignored.
            If False = TypeOf propChangeInfo.PropId Is TabbedMdiPropertyIds Then
                Return
            End If

            ' if we are diving into the tabgroups and their properties
            ' then just exit since there is nothing to be updated in this case
            If propChangeInfo.Source Is Me._tabGroups Then
                Return
            End If

            Dim id As TabbedMdiPropertyIds = CType(propChangeInfo.PropId, TabbedMdiPropertyIds)

            ' A change that came from inside one tab dirties just that tab. When
            ' ProcessTabChangeNotification returns True, the general path is skipped.
            If propChangeInfo.Source Is Me._tabs AndAlso propChangeInfo.Trigger IsNot Nothing AndAlso Me.ProcessTabChangeNotification(propChangeInfo.Trigger) Then
                Return
            End If

            ' A direct change with no trigger maps from its id alone. For example, Tabs maps to
            ' Collection plus Invalidate, as when tabs are added or removed.
            If propChangeInfo.Trigger Is Nothing Then
                Me.DirtyTabManager(GetTabChangeType(id))
                Return
            End If

            ' Tab-collection notifications with a trigger that was not a tab change end here with
            ' nothing dirtied. Other sources map through the trigger-aware overload.
            If propChangeInfo.Source IsNot Me._tabs Then
                Me.DirtyTabManager(GetTabChangeType(id, propChangeInfo.Trigger))
            End If

        End Sub

        ''' <summary>
        ''' Returns False unless the trigger came from an MdiTab, and True in every other case, even
        ''' when nothing ends up dirtied.
        ''' </summary>
        Private Function ProcessTabChangeNotification(ByVal propChangeInfo As PropChangeInfo) As Boolean

            If Not TypeOf propChangeInfo.Source Is MdiTab Then
                Return False
            End If

            Dim tab As MdiTab = TryCast(propChangeInfo.Source, MdiTab)
            ' The originating change, as found by FindTrigger, decides what to dirty on the tab.
            Dim triggerInfo As PropChangeInfo = propChangeInfo.FindTrigger(Nothing)

            If TypeOf triggerInfo.PropId Is TabbedMdiPropertyIds AndAlso CType(triggerInfo.PropId, TabbedMdiPropertyIds) = TabbedMdiPropertyIds.Text Then
                Me.DirtyTabItem(tab, True, True, False)
            Else

                If TypeOf triggerInfo.PropId Is AppearancePropIds Then
                    Dim appPropId As AppearancePropIds = CType(triggerInfo.PropId, AppearancePropIds)

                    Select Case appPropId
                        Case AppearancePropIds.Appearance
                            Me.DirtyTabItem(tab, True, True, True)

                        Case AppearancePropIds.TextHAlign, AppearancePropIds.TextVAlign
                            Me.DirtyTabItem(tab, True, True, False)

                        Case AppearancePropIds.ImageHAlign, _
                         AppearancePropIds.ImageVAlign, _
                         AppearancePropIds.Image

                            Me.DirtyTabItem(tab, True, False, True)
                        Case Else
                            Me.DirtyTabItem(tab, True, False, False)
                    End Select
                ElseIf TypeOf triggerInfo.PropId Is TabbedMdiPropertyIds Then
                    Dim tabGroupPropId As TabbedMdiPropertyIds = CType(triggerInfo.PropId, TabbedMdiPropertyIds)

                    ' A change to DisplayFormIcon alters only the tab image, so text is not
                    ' re-measured.
                    If tabGroupPropId = TabbedMdiPropertyIds.DisplayFormIcon Then
                        ' treat this as just an image change
                        Me.DirtyTabItem(tab, True, False, True)

                    Else
                        ' Other tab-level property ids are mapped with the same table. Metric
                        ' changes re-measure both text and image, and Invalidate alone only
                        ' repaints the tab.
                        Dim changeType As MdiTabGroup.TabManagerChangeType = MdiTabGroup.GetTabChangeType(tabGroupPropId)

                        ' get whether we need to recalc metrics or invalidate the tab
                        Dim recalcMetrics As Boolean = 0 <> (changeType And MdiTabGroup.TabManagerChangeType.AllMetrics)
                        Dim invalidate As Boolean = 0 <> (changeType And MdiTabGroup.TabManagerChangeType.Invalidate)

                        If recalcMetrics OrElse invalidate Then
                            Me.DirtyTabItem(tab, invalidate, recalcMetrics, recalcMetrics)
                        End If
                    End If
                End If
            End If

            ' Reporting True stops NotifyTabManager from also dirtying the whole row.
            Return True
        End Function

#End Region ' NotifyTabManager

#Region "DisposeTabManager"

        ''' <summary>
        ''' Detaches exactly the six handlers attached in TabManager before disposing, so a disposed
        ''' manager cannot call back into this group. Clearing the field lets TabManager create a
        ''' fresh one later.
        ''' </summary>
        Private Sub DisposeTabManager()
            If Me._tabManager IsNot Nothing Then
                RemoveHandler _tabManager.SelectedTabItemChanging, AddressOf OnTabManagerSelectedTabItemChanging
                RemoveHandler _tabManager.SelectedTabItemChanged, AddressOf OnTabManagerSelectedTabItemChanged
                RemoveHandler _tabManager.TabScrolling, AddressOf OnTabManagerTabScrolling
                RemoveHandler _tabManager.TabScrolled, AddressOf OnTabManagerTabScrolled
                RemoveHandler _tabManager.TabItemMoving, AddressOf OnTabManagerTabMoving
                RemoveHandler _tabManager.TabItemMoved, AddressOf OnTabManagerTabMoved

                Me._tabManager.Dispose()
                Me._tabManager = Nothing
            End If
        End Sub

#End Region ' DisposeTabManager

#Region "GetLeafTabGroup"

        ''' <summary>
        ''' A forward step first descends into this group's own children. Every other step goes
        ''' through the helper, which moves between siblings.
        ''' </summary>
        Private Shared Function GetLeafTabGroup(ByVal startTabGroup As MdiTabGroup, ByVal previous As Boolean) As MdiTabGroup

            ' if we're going to the next leaf tabgroup and the current one has child tabgroups then
            ' just get the first leaf tabgroup from its child tabgroups
            If previous = False AndAlso startTabGroup.HasTabGroups Then
                Return UltraTabbedMdiManager.GetFirstLeafTabGroup(startTabGroup.TabGroups)
            End If

            Return GetLeafTabGroupHelper(startTabGroup, previous)

        End Function

        ''' <summary>
        ''' Moves one sibling in the chosen direction. A leaf sibling is returned as is; otherwise
        ''' the walk enters its first leaf (forward) or last leaf (backward). At the end of a
        ''' collection it retries from the parent, and a root group at the end yields Nothing.
        ''' </summary>
        Private Shared Function GetLeafTabGroupHelper(ByVal startTabGroup As MdiTabGroup, ByVal previous As Boolean) As MdiTabGroup
            Dim coll As MdiTabGroupsCollection = startTabGroup.ParentCollection
            Dim increment As Integer = If(previous, -1, 1)
            ' Index is cached, so stepping through siblings repeatedly stays cheap.
            Dim newIndex As Integer = startTabGroup.Index + increment

            ' For example, with siblings A, B, C, stepping forward from C fails this check and the
            ' walk continues at C's parent.
            If newIndex >= 0 AndAlso newIndex < coll.Count Then

                Dim nextTabGroup As MdiTabGroup = coll(newIndex)

                ' if the next tab group doesn't have children then we found our next tab group
                If nextTabGroup.HasTabGroups = False Then
                    Return nextTabGroup
                End If

                ' if we are going to the next/prev tabgroup then get the first/last leaf
                ' from that tabgroup
                If previous Then
                    Return UltraTabbedMdiManager.GetLastLeafTabGroup(nextTabGroup.TabGroups)
                End If

                Return UltraTabbedMdiManager.GetFirstLeafTabGroup(nextTabGroup.TabGroups)
            End If

            ' a root tab group has no next or previous leaf tab group
            If startTabGroup.Parent Is Nothing Then
                Return Nothing
            End If

            ' if the start tab group does not have a next sibling then move up the tree
            ' to the parent to try and find a tab group.
            Return GetLeafTabGroupHelper(startTabGroup.Parent, previous)
        End Function

#End Region ' GetLeafTabGroup

#End Region ' Private Methods

#Region "ISerializable.GetObjectData"

        ''' <summary>
        ''' Serialization demands the SerializationFormatter permission from callers.
        ''' </summary>
        <SecurityPermission(SecurityAction.Demand, Flags:=SecurityPermissionFlag.SerializationFormatter)> _
        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

            ' Each entry is written only when its ShouldSerialize test passes, which keeps default
            ' state out of the stream; the constructor handles any absent entry.
            If Me.ShouldSerializeKey() Then
                Utils.SerializeProperty(info, "Key", Key)
            End If

            If Me.ShouldSerializeSettings() Then
                Utils.SerializeProperty(info, "Settings", Me.Settings)
            End If

            If Me.ShouldSerializeTabSettings() Then
                Utils.SerializeProperty(info, "TabSettings", Me.TabSettings)
            End If

            If Me.ShouldSerializeTabs() Then
                Utils.SerializeProperty(info, "Tabs", Me.Tabs)
            End If

            If Me.ShouldSerializeExtent() Then
                Utils.SerializeProperty(info, "Extent", Extent)
            End If

            If Me.ShouldSerializeTag() Then
                SerializeTag(info)
            End If

            ' Tab indexes are written only for leaf groups, since a group with children has no tab
            ' row of its own to restore.
            If Me.HasTabGroups = False AndAlso Me.FirstDisplayedTab IsNot Nothing Then
                Utils.SerializeProperty(info, "FirstDisplayTabIndex", CType(Me.FirstDisplayedTab, ITabItem).Index)
            End If

            If Me.HasTabGroups = False AndAlso Me.SelectedTab IsNot Nothing Then
                Utils.SerializeProperty(info, "SelectedTabIndex", CType(Me.SelectedTab, ITabItem).Index)
            End If

            If Me.ShouldSerializeTabGroups() Then
                Utils.SerializeProperty(info, "TabGroups", Me.TabGroups)
            End If

            ' For a non-leaf group, the manager computes which descendant holds the active tab,
            ' and that index is saved so activation can be restored.
            If Me.HasTabGroups AndAlso Me.ContainsActiveTab Then
                Utils.SerializeProperty(info, "ActiveTabGroupIndex", Me.Manager.GetTabGroupIndex(Me.Manager.ActiveTab, Me))
            End If

            ' The cached pre-maximize extent is saved only while some group is maximized, matching
            ' when ExtentForAdjustments uses it.
            If Me.Manager IsNot Nothing AndAlso Me.Manager.MaximizedTabGroup IsNot Nothing Then
                Utils.SerializeProperty(info, "PreMaximizedExtent", PreMaximizedExtent)
            End If

            ' Derived groups add their entries last, after all base entries are in place.
            Me.GetObjectData(info, context)
        End Sub

#End Region ' ISerializable.GetObjectData

#Region "IDeserializationCallback.OnDeserialization"

        ''' <summary>
        ''' Runs after the whole graph is deserialized. It gives settings and tabs their owner
        ''' again, rehooks change handlers, sets each child's parent, and then calls the overridable
        ''' hook.
        ''' </summary>
        Private Sub IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
            If Me._settings IsNot Nothing Then
                Me._settings.InitializeOwner(Me)
                AddHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Me._tabSettings IsNot Nothing Then
                Me._tabSettings.InitializeOwner(Me)
                AddHandler Me._tabSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' Each deserialized tab is told that this group owns it; the tab collection itself
            ' gets only the change handler.
            If Me._tabs IsNot Nothing Then
                AddHandler Me._tabs.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                For Each tab As MdiTab In Me.Tabs
                    tab.InitializeOwner(Me)
                Next
            End If

            If Me._tabGroups IsNot Nothing Then
                AddHandler Me._tabGroups.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                For Each tabGroup As MdiTabGroup In Me.TabGroups
                    tabGroup.InitializeParentTabGroup(Me)
                Next
            End If

            ' The derived hook runs after all base links are restored, so it can rely on parents
            ' and owners.
            Me.OnDeserialization(sender)
        End Sub

#End Region ' IDeserializationCallback.OnDeserialization

#Region "ITabProvider Interface Implementation"

        ' ITabProvider members, which enable the MdiTabGroup to be hosted within a 
        ' Tab Group Control.

        Private Function ITabProvider_CreateMetricsFont() As Font Implements ITabProvider.CreateMetricsFont
            ' The manager builds the metrics font for this group. Without a manager, a copy of the
            ' default control font is returned instead of the shared instance.
            If Me.Manager IsNot Nothing Then
                Return Manager.CreateTabMetricsFont(Me)
            End If

            Return TryCast(System.Windows.Forms.Control.DefaultFont.Clone(), Font)
        End Function

        Private Sub ITabProvider_ResolveDefaultAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements ITabProvider.ResolveDefaultAppearance
            Me.ResolveTabAreaAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' Office2003 leaves the client area unresolved. VisualStudio2005 sets only the border
        ''' color. Other styles borrow the selected tab's appearance so the client area matches that
        ''' tab.
        ''' </summary>
        Private Sub ITabProvider_ResolveClientAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements ITabProvider.ResolveClientAreaAppearance

            If Me._manager IsNot Nothing AndAlso Me.Manager.ViewStyle = ViewStyle.Office2003 Then
                Return
            End If

            If Me.Manager.ViewStyle = ViewStyle.VisualStudio2005 Then
                If Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BorderColor) Then
                    appearance.BorderColor = VisualStudio2005ColorTable.Colors.TabSelectedBorderColor
                End If
                Return
            End If

            ' With no selected tab, nothing is resolved and the caller's defaults remain.
            Dim tab As ITabItem = Me.SelectedTab
            If tab IsNot Nothing Then
                tab.ResolveAppearance(Me.ITabProvider_GetTabItemState(tab), appearance, requestedProps)
            End If
        End Sub

        Private Sub ITabProvider_ResolveScrollButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements ITabProvider.ResolveScrollButtonAppearance
            Me.ResolveScrollButtonAppearance(appearance, requestedProps)
        End Sub

        Private Sub ITabProvider_ResolveScrollTrackAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements ITabProvider.ResolveScrollTrackAppearance
            Me.ResolveScrollTrackAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' Builds state flags for one tab. For example, the selected tab of an active form that the
        ''' mouse is not over yields Selected Or Active.
        ''' </summary>
        Private Function ITabProvider_GetTabItemState(ByVal tab As ITabItem) As TabState Implements ITabProvider.GetTabItemState

            Dim state As TabState = TabState.Normal

            If tab IsNot Nothing Then
                If Me.TabManager.SelectedTabItem Is tab Then
                    state = state Or TabState.Selected
                End If

                ' Hot state is suppressed while either the tab manager or the manager is dragging,
                ' and for tabs whose own HotTrack is off.
                If Not Me.TabManager.IsDragging AndAlso Me.TabManager.HotTrackTabItem Is tab AndAlso Me.Manager IsNot Nothing AndAlso Not Me.Manager.IsDraggingInternal AndAlso tab.HotTrack Then
                    state = state Or TabState.Hot
                End If

                ' Active is based on the tab's form, so a tab can be active without being the
                ' selected tab of its group.
                If TypeOf tab Is MdiTab AndAlso CType(tab, MdiTab).IsFormActive Then
                    state = state Or TabState.Active
                End If
            End If

            Return state
        End Function

        Private ReadOnly Property ITabProvider_AutoSelect() As Boolean Implements ITabProvider.AutoSelect
            Get
                Return SettingsResolved.AutoSelect
            End Get
        End Property

        Private ReadOnly Property ITabProvider_AutoSelectDelay() As Integer Implements ITabProvider.AutoSelectDelay
            Get
                Return SettingsResolved.AutoSelectDelay
            End Get
        End Property

        ''' <summary>
        ''' The tab manager's own tab moving is turned off for this provider.
        ''' </summary>
        Private ReadOnly Property ITabProvider_AllowTabMoving() As Boolean Implements ITabProvider.AllowTabMoving
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Mnemonic prefixes are shown when there is no manager; otherwise the manager's
        ''' UseMnemonics decides.
        ''' </summary>
        Private ReadOnly Property ITabProvider_HotkeyPrefix() As System.Drawing.Text.HotkeyPrefix Implements ITabProvider.HotkeyPrefix
            Get
                Dim mdiManager As UltraTabbedMdiManager = Me.Manager
                Dim useMnemonics As Boolean = mdiManager Is Nothing OrElse mdiManager.UseMnemonics

                If useMnemonics Then
                    Return System.Drawing.Text.HotkeyPrefix.Show
                End If

                Return System.Drawing.Text.HotkeyPrefix.None
            End Get
        End Property

        ' hot tracking is handled via the tab style
        Private ReadOnly Property ITabProvider_HotTrack() As Boolean Implements ITabProvider.HotTrack
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property ITabProvider_ImageList() As System.Windows.Forms.ImageList Implements ITabProvider.ImageList
            Get
                Dim mdiManager As UltraTabbedMdiManager = Me.Manager

                If mdiManager IsNot Nothing Then
                    Return mdiManager.ImageList
                End If

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Falls back to a 16 by 16 image size when no manager exists.
        ''' </summary>
        Private ReadOnly Property ITabProvider_ImageSize() As Size Implements ITabProvider.ImageSize
            Get
                Dim mdiManager As UltraTabbedMdiManager = Me.Manager

                If mdiManager IsNot Nothing Then
                    Return mdiManager.ImageSize
                End If

                Return New Size(16, 16)
            End Get
        End Property

        Private ReadOnly Property ITabProvider_ImageTransparentColor() As Color Implements ITabProvider.ImageTransparentColor
            Get
                Dim mdiManager As UltraTabbedMdiManager = Me.Manager

                If mdiManager IsNot Nothing Then
                    Return mdiManager.ImageTransparentColor
                End If

                Return Color.Transparent
            End Get
        End Property

        Private ReadOnly Property ITabProvider_InterRowSpacing() As DefaultableInteger Implements ITabProvider.InterRowSpacing
            Get
                Return DefaultableInteger.Default
            End Get
        End Property

        Private ReadOnly Property ITabProvider_InterTabSpacing() As DefaultableInteger Implements ITabProvider.InterTabSpacing
            Get
                Return SettingsResolved.InterTabSpacing
            End Get
        End Property

        ''' <summary>
        ''' The manager's group layout computes the largest size this group's tab area may use;
        ''' without a manager the result is empty.
        ''' </summary>
        Private ReadOnly Property ITabProvider_MaxAvailableTabAreaSize() As Size Implements ITabProvider.MaxAvailableTabAreaSize
            Get
                If Me.Manager Is Nothing Then
                    Return Size.Empty
                End If

                Return Me.Manager.TabGroupManager.CalcMaxAvailableTabGroupSize(Me)
            End Get
        End Property

        Private ReadOnly Property ITabProvider_MaxTabWidth() As Integer Implements ITabProvider.MaxTabWidth
            Get
                Return SettingsResolved.MaxTabWidth
            End Get
        End Property

        Private ReadOnly Property ITabProvider_MinTabWidth() As Integer Implements ITabProvider.MinTabWidth
            Get
                Return SettingsResolved.MinTabWidth
            End Get
        End Property

        ''' <summary>
        ''' Always a single visible row, consistent with the SingleRow layout styles chosen in
        ''' TabLayoutStyle.
        ''' </summary>
        Private ReadOnly Property ITabProvider_MaxVisibleTabRows() As Integer Implements ITabProvider.MaxVisibleTabRows
            Get
                Return 1
            End Get
        End Property

        Private ReadOnly Property ITabProvider_MultiRowSelectionStyle() As MultiRowSelectionStyle Implements ITabProvider.MultiRowSelectionStyle
            Get
                Return MultiRowSelectionStyle.DefaultForStyle
            End Get
        End Property

        Private ReadOnly Property ITabProvider_ScaleImages() As ScaleImage Implements ITabProvider.ScaleImages
            Get
                Return ScaleImage.OnlyWhenNeeded
            End Get
        End Property

        Private ReadOnly Property ITabProvider_ScrollArrowStyle() As ScrollArrowStyle Implements ITabProvider.ScrollArrowStyle
            Get
                Return SettingsResolved.ScrollArrowStyle
            End Get
        End Property

        Private ReadOnly Property ITabProvider_ScrollButtons() As TabScrollButtons Implements ITabProvider.ScrollButtons
            Get
                Return SettingsResolved.ScrollButtons
            End Get
        End Property

        Private ReadOnly Property ITabProvider_ScrollButtonTypes() As ScrollButtonTypes Implements ITabProvider.ScrollButtonTypes
            Get
                Return SettingsResolved.ScrollButtonTypes
            End Get
        End Property

        Private ReadOnly Property ITabProvider_ScrollButtonStyle() As UIElementButtonStyle Implements ITabProvider.ScrollButtonStyle
            Get
                Return SettingsResolved.ButtonStyle
            End Get
        End Property

        Private ReadOnly Property ITabProvider_ScrollTrackExtent() As Integer Implements ITabProvider.ScrollTrackExtent
            Get
                Return SettingsResolved.ScrollTrackExtent
            End Get
        End Property

        Private ReadOnly Property ITabProvider_ShowButtonSeparators() As Boolean Implements ITabProvider.ShowButtonSeparators
            Get
                Return SettingsResolved.ShowButtonSeparators
            End Get
        End Property

        Private ReadOnly Property ITabProvider_ShowCloseButton() As Boolean Implements ITabProvider.ShowCloseButton
            Get
                Return SettingsResolved.ShowCloseButton
            End Get
        End Property

        Private ReadOnly Property ITabProvider_ShowFocus() As Boolean Implements ITabProvider.ShowFocus
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ITabProvider_ShowToolTips() As Boolean Implements ITabProvider.ShowToolTips

            Get
                Dim mdiManager As UltraTabbedMdiManager = Me.Manager

                Return mdiManager Is Nothing OrElse mdiManager.ShowToolTips
            End Get
        End Property

        Private ReadOnly Property ITabProvider_Style() As TabStyle Implements ITabProvider.Style
            Get
                Return SettingsResolved.TabStyle
            End Get
        End Property

        Private ReadOnly Property ITabProvider_TabButtonStyle() As UIElementButtonStyle Implements ITabProvider.TabButtonStyle
            Get
                Return SettingsResolved.TabButtonStyle
            End Get
        End Property

        ''' <summary>
        ''' Each TabSizing value maps to its single-row layout counterpart; any value not listed
        ''' falls back to SingleRowAutoSize.
        ''' </summary>
        Private ReadOnly Property ITabProvider_TabLayoutStyle() As TabLayoutStyle Implements ITabProvider.TabLayoutStyle
            Get
                Dim layoutStyle As TabLayoutStyle

                Select Case SettingsResolved.TabSizing
                    Case TabSizing.Fixed
                        layoutStyle = TabLayoutStyle.SingleRowFixed
                    Case TabSizing.Justified
                        layoutStyle = TabLayoutStyle.SingleRowJustified
                    Case TabSizing.Compressed
                        layoutStyle = TabLayoutStyle.SingleRowCompressed
                    Case TabSizing.TabsPerRow
                        layoutStyle = TabLayoutStyle.SingleRowTabsPerRow
                    Case TabSizing.SizeToFit
                        layoutStyle = TabLayoutStyle.SingleRowSizeToFit
                    Case Else
                        layoutStyle = TabLayoutStyle.SingleRowAutoSize
                End Select

                Return layoutStyle
            End Get
        End Property

        Private ReadOnly Property ITabProvider_Tabs() As IList Implements ITabProvider.Tabs
            Get
                Return Me.Tabs.InternalTabList
            End Get
        End Property

        Private ReadOnly Property ITabProvider_TabOrientation() As TabOrientation Implements ITabProvider.TabOrientation
            Get
                Return SettingsResolved.TabOrientation
            End Get
        End Property

        Private ReadOnly Property ITabProvider_TabPadding() As Size Implements ITabProvider.TabPadding
            Get
                Return Me.SettingsResolved.TabPadding
            End Get
        End Property

        ''' <summary>
        ''' Width comes from this group's TabSettings, then from the manager's TabSettings, and
        ''' stays -1 when neither gives a non-negative value. Height always comes from the resolved
        ''' settings.
        ''' </summary>
        Private ReadOnly Property ITabProvider_TabSize() As Size Implements ITabProvider.TabSize
            Get

                Dim tabWidth As Integer = -1

                If Me.HasTabSettings Then
                    tabWidth = Me.TabSettings.TabWidth
                End If

                ' A negative width from the group's own settings counts as unset and lets the
                ' manager's value through.
                If tabWidth < 0 AndAlso Me.Manager IsNot Nothing AndAlso Me.Manager.HasTabSettings Then
                    tabWidth = Me.Manager.TabSettings.TabWidth
                End If

                Dim tabHeight As Integer = Me.SettingsResolved.TabHeight

                Return New Size(tabWidth, tabHeight)
            End Get
        End Property

        Private ReadOnly Property ITabProvider_TabsPerRow() As Integer Implements ITabProvider.TabsPerRow
            Get
                Return SettingsResolved.TabsPerRow
            End Get
        End Property

        Private ReadOnly Property ITabProvider_TextOrientation() As TextOrientation Implements ITabProvider.TextOrientation
            Get
                Return Me.SettingsResolved.TextOrientation
            End Get
        End Property

        ''' <summary>
        ''' Counts visible tabs only when the first tab is hidden; when the first tab is visible,
        ''' the full count is returned without a scan.
        ''' </summary>
        Private ReadOnly Property ITabProvider_VisibleTabsCount() As Integer Implements ITabProvider.VisibleTabsCount
            Get
                Dim count As Integer = Me.Tabs.Count

                If count > 0 AndAlso Not CType(Me.Tabs(0), ITabItem).Visible Then
                    Dim i As Integer = 0

                    For Each tab As ITabItem In Me.Tabs
                        If tab.Visible Then
                            i = i + 1
                        End If
                    Next
                    Return i
                End If
                Return count
            End Get
        End Property

        ''' <summary>
        ''' Tab events are marshalled through the control that hosts this group, obtained from the
        ''' manager.
        ''' </summary>
        Private Function ITabProvider_GetMarshallingControl() As System.Windows.Forms.Control Implements ITabProvider.GetMarshallingControl
            Return Me.Manager.GetTabGroupControl(Me)
        End Function

        Private Function ITabProvider_GetTabParentAccessibleObject() As System.Windows.Forms.AccessibleObject Implements ITabProvider.GetTabParentAccessibleObject
            Return Me.Manager.GetTabGroupControl(Me).AccessibilityObject
        End Function

#End Region ' ITabProvider Interface Implementation

#Region "CreateTabAccessibilityInstance"

        ''' <summary>
        ''' Overridable factory for a tab's accessible object. The default wraps the tab together
        ''' with this group's tab manager.
        ''' </summary>
        Protected Friend Overridable Function CreateTabAccessibilityInstance(ByVal tab As MdiTab) As System.Windows.Forms.AccessibleObject
            Return New Infragistics.Win.UltraWinTabs.TabManager.TabItemAccessibleObject(tab, Me.TabManager).AccessibleObject
        End Function

#End Region ' CreateTabAccessibilityInstance

#Region "MdiTabGroupManager Class"

        ''' <summary>
        ''' TabManager specialization that reads its options from the owning group's resolved
        ''' settings, delegates button appearances to the group, and adds MDI behaviour: closing the
        ''' selected tab, right-click selection, activation on click, custom tab images, and a
        ''' dedicated drag manager.
        ''' </summary>
        Protected Class MdiTabGroupManager
            Inherits Infragistics.Win.UltraWinTabs.TabManager

            Public Sub New(ByVal tabGroup As MdiTabGroup)
                MyBase.New(tabGroup)
            End Sub

#Region "TabGroup"

            Public ReadOnly Property TabGroup() As MdiTabGroup
                Get
                    ' The group is the TabProvider passed to the base constructor; TryCast yields
                    ' Nothing if the provider is something else.
                    Return TryCast(Me.TabProvider, MdiTabGroup)
                End Get
            End Property

#End Region ' TabGroup

#Region "Manager"

            <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
            Public ReadOnly Property Manager() As UltraTabbedMdiManager
                Get
                    If Me.TabGroup IsNot Nothing Then
                        Return Me.TabGroup.Manager
                    End If

                    Return Nothing
                End Get
            End Property

#End Region ' Manager

#Region "Overrides"

            ''' <summary>
            ''' The close button is allowed only when a tab is selected and that tab's resolved
            ''' settings allow closing.
            ''' </summary>
            Protected Overrides ReadOnly Property AllowClose() As Boolean
                Get
                    Dim tab As MdiTab = TryCast(Me.SelectedTabItem, MdiTab)
                    Return tab IsNot Nothing AndAlso tab.SettingsResolved.AllowClose
                End Get
            End Property

            Protected Overrides ReadOnly Property ButtonAlignment() As VAlign
                Get
                    Return VAlign.Middle
                End Get
            End Property

            Protected Overrides ReadOnly Property ShowPartialTabs() As Boolean
                Get
                    Return TabGroup.SettingsResolved.ShowPartialTabs
                End Get
            End Property

            Protected Overrides ReadOnly Property ShowTabListButton() As Boolean
                Get
                    Return TabGroup.SettingsResolved.ShowTabListButton
                End Get
            End Property

            ''' <summary>
            ''' An explicit SpaceAfterTabs setting overrides the base value; the default falls back
            ''' to the base class. SpaceBeforeTabs below follows the same rule.
            ''' </summary>
            Protected Overrides ReadOnly Property SpaceAfterTabs() As Integer
                Get
                    If Not Me.TabGroup.SettingsResolved.SpaceAfterTabs.IsDefault Then
                        Return Me.TabGroup.SettingsResolved.SpaceAfterTabs.Value
                    End If

                    Return MyBase.SpaceAfterTabs
                End Get
            End Property

            Protected Overrides ReadOnly Property SpaceBeforeTabs() As Integer
                Get
                    If Not Me.TabGroup.SettingsResolved.SpaceBeforeTabs.IsDefault Then
                        Return Me.TabGroup.SettingsResolved.SpaceBeforeTabs.Value
                    End If

                    Return MyBase.SpaceBeforeTabs
                End Get
            End Property

            ' The menu style of the tab list popup follows the view style of the manager
            Protected Overrides ReadOnly Property TabListContextMenuStyle() As Infragistics.Win.IGControls.MenuStyle
                Get
                    ' The tab list popup menu matches the manager's view style; OfficeXP is used
                    ' for every other style.
                    If Me.Manager.ViewStyle = ViewStyle.VisualStudio2005 Then
                        Return Infragistics.Win.IGControls.MenuStyle.VisualStudio2005
                    End If

                    If Me.Manager.ViewStyle = ViewStyle.Office2003 Then
                        Return Infragistics.Win.IGControls.MenuStyle.Office2003
                    End If

                    Return Infragistics.Win.IGControls.MenuStyle.OfficeXP
                End Get
            End Property

            Protected Overrides ReadOnly Property TabAreaMargins() As Margins
                Get
                    Return TabGroup.SettingsResolved.TabAreaMargins
                End Get
            End Property

            ''' <summary>
            ''' Dragging uses MdiTabDragManager, which supports moving tabs across groups and
            ''' creating new groups.
            ''' </summary>
            Protected Overrides Function CreateDragManager() As Infragistics.Win.UltraWinTabs.TabDragManager
                Return New MdiTabDragManager(Me.TabGroup, Me)
            End Function

            Protected Overrides Sub ResolveCloseButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal buttonState As UIElementButtonState)
                TabGroup.ResolveCloseButtonAppearance(appearance, requestedProps)
            End Sub

            Protected Overrides Sub ResolveTabListButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal buttonState As UIElementButtonState)
                TabGroup.ResolveTabListButtonAppearance(appearance, requestedProps)
            End Sub

            ''' <summary>
            ''' The close button closes the group's selected tab; with no group or no selection, it
            ''' does nothing.
            ''' </summary>
            Protected Overrides Sub CloseButtonClick()
                If Me.TabGroup Is Nothing Then
                    Return
                End If

                Dim tab As MdiTab = Me.TabGroup.SelectedTab

                If tab Is Nothing Then
                    Return
                End If

                tab.Close()
            End Sub

            ''' <summary>
            ''' A right-button press runs TabClick and reports the press as handled, skipping the
            ''' base mouse-down handling.
            ''' </summary>
            Protected Overrides Function MouseDownTab(ByVal element As UIElement, ByVal tab As ITabItem, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
                If e.Button = MouseButtons.Right Then

                    ' don't call the base implementation
                    Me.TabClick(tab)
                    Return True
                End If

                Return MyBase.MouseDownTab(element, tab, e)
            End Function

            ''' <summary>
            ''' After the base click processing, a tab that ended up selected is also activated,
            ''' which brings its MDI child forward.
            ''' </summary>
            Protected Overrides Sub TabClick(ByVal tab As ITabItem)
                MyBase.TabClick(tab)

                Dim clickedTab As MdiTab = TryCast(tab, MdiTab)

                If clickedTab IsNot Nothing AndAlso clickedTab.IsSelected Then
                    clickedTab.Activate()
                End If
            End Sub

            ''' <summary>
            ''' A custom tab that supplies its own image takes its image list from the custom tab;
            ''' all other tabs use the base lookup.
            ''' </summary>
            Protected Overrides Function GetImageList(ByVal tab As ITabItem) As System.Windows.Forms.ImageList

                Dim drivingTab As MdiTab = TryCast(tab, MdiTab)

                If drivingTab IsNot Nothing AndAlso drivingTab.IsCustomTab AndAlso drivingTab.CustomMdiTab.HasTabImage Then

                    Return drivingTab.CustomMdiTab.ImageList
                Else

                    Return MyBase.GetImageList(tab)
                End If
            End Function

            ' Provides color mapping for the images on custom mdi tabs
            Protected Overrides Function GetImageColorMapTable(ByVal tab As ITabItem, ByVal appearanceImage As Object) As ColorMap()

                ' Without an image there is nothing to recolor.
                If appearanceImage Is Nothing Then
                    Return Nothing
                End If

                Dim mdiTabItem As MdiTab = TryCast(tab, MdiTab)

                Dim customTab As ICustomMdiTab = If(mdiTabItem Is Nothing, Nothing, mdiTabItem.CustomMdiTab)

                ' return an array to map the custom image's transparent color 
                If customTab IsNot Nothing AndAlso customTab.HasTabImage Then
                    Dim transpColor As Color = customTab.ImageTransparentColor

                    ' When the image comes from the custom tab's image list rather than as an
                    ' Image object, and that list defines a transparent color, the list's color
                    ' takes precedence.
                    If customTab.ImageList IsNot Nothing AndAlso Not TypeOf appearanceImage Is Image AndAlso customTab.ImageList.TransparentColor <> Color.Transparent Then
                        transpColor = customTab.ImageList.TransparentColor
                    End If

                    ' A single map entry turns the chosen color transparent. For example, a custom
                    ' tab whose transparent color is magenta gets magenta pixels drawn
                    ' transparent; a color of Transparent means no mapping.
                    If transpColor <> Color.Transparent Then
                        Dim colorMap As New ColorMap()

                        colorMap.NewColor = Color.Transparent
                        colorMap.OldColor = transpColor

                        Dim oneColorMap As ColorMap() = New ColorMap(0) {}
                        oneColorMap(0) = colorMap
                        Return oneColorMap
                    End If

                    Return Nothing
                End If

                Return MyBase.GetImageColorMapTable(tab, appearanceImage)
            End Function

            Protected Overrides Function GetTabListItemImage(ByVal tab As ITabItem) As System.Drawing.Image
                Dim baseImage As Image = MyBase.GetTabListItemImage(tab)

                Return baseImage
            End Function

#End Region ' Overrides

        End Class

#End Region ' MdiTabGroupManager Class

#Region "MdiTabDragManager Class"

        ''' <summary>
        ''' Drag manager for MDI tabs. It reorders tabs live within the source group, marks other
        ''' groups or edges with a reversible frame, raises TabDragOver for every candidate drop,
        ''' and on drop restores the original order before the manager moves the tab. It can also
        ''' filter keyboard messages so Escape cancels the drag.
        ''' </summary>
        Protected Class MdiTabDragManager
            Inherits Infragistics.Win.UltraWinTabs.TabDragManager
            Implements IMessageFilter

#Region "Member Variables"

            ''' <summary>
            ''' Standard Windows keyboard message range and the Escape virtual key, used by
            ''' PreFilterMessage to swallow keystrokes and cancel on Escape.
            ''' </summary>
            Private Const WM_KEYFIRST As Integer = &H100
            Private Const WM_KEYDOWN As Integer = &H100
            Private Const WM_KEYLAST As Integer = &H108
            Private Const VK_ESCAPE As Integer = 27

            ''' <summary>
            ''' Set from the hit test while the pointer is near the end of the tab row and reset on
            ''' every mouse move; OnScrollTimerTick scrolls only while it is not None.
            ''' </summary>
            Private scrollDirection As Infragistics.Win.UltraWinTabs.DragScrollDirection
            Private owningTabGroup As MdiTabGroup = Nothing

            ''' <summary>
            ''' Cursors are loaded lazily from embedded resources. Each keeps its stream alongside,
            ''' and DragEnded disposes the cursor and closes the stream.
            ''' </summary>
            Private _dragCursor As Cursor = Nothing
            Private dragCursorStream As Stream = Nothing
            Private _noDragCursor As Cursor = Nothing
            Private noDragCursorStream As Stream = Nothing

            ''' <summary>
            ''' Tracks whether this instance is registered as a message filter, so adding and
            ''' removing happen at most once each.
            ''' </summary>
            Private messageFilterAdded As Boolean = False
            ''' <summary>
            ''' True during ProcessDrop. It keeps IsDragging true and makes CancelDrag a no-op while
            ''' the drop runs.
            ''' </summary>
            Private isProcessingDrop As Boolean = False
            ''' <summary>
            ''' Last pointer position in screen coordinates. Repeated moves to the same point are
            ''' ignored, and the drop uses this point for the context menu.
            ''' </summary>
            Private lastScreenPt As Point = Point.Empty
            ''' <summary>
            ''' Drop decision recorded by InvokeDragOver on each move. ProcessDrop copies these
            ''' values before DragEnded clears them.
            ''' </summary>
            Private dropAction As MdiTabDropAction = MdiTabDropAction.None
            Private dropTabGroup As MdiTabGroup = Nothing
            Private dropTabIndex As Integer = 0
            ''' <summary>
            ''' Per-group table of each tab's index as first seen during this drag, built by
            ''' CacheOriginalIndexes and dropped in DragEnded.
            ''' </summary>
            Private originalIndexes As HybridDictionary = Nothing

            ''' <summary>
            ''' Source group, the dragged tab's index in it, and its first displayed tab;
            ''' RestoreTabPosition moves the tab back to originalTabIndex in this group.
            ''' </summary>
            Private originalSrcTabGroup As MdiTabGroup = Nothing
            Private originalTabIndex As Integer = 0
            Private originalFirstDisplayedTab As MdiTab = Nothing

            ''' <summary>
            ''' Frame currently drawn on screen, so ShowDropRect can erase it before drawing
            ''' another.
            ''' </summary>
            Private previousDropRect As Rectangle = Rectangle.Empty
            Private dropNewGroupArea As TabGroupDropArea = TabGroupDropArea.Middle

#End Region ' Member Variables

#Region "Constructor"

            ''' <summary>
            ''' The owning group must not be Nothing; the tab manager goes to the base drag manager.
            ''' </summary>
            Public Sub New(ByVal tabGroup As MdiTabGroup, ByVal tabManager As Infragistics.Win.UltraWinTabs.TabManager)
                MyBase.New(tabManager)

                If tabGroup Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_13"), SR.GetString(Nothing, "LE_V2_Exception_14"))
                End If

                Me.owningTabGroup = tabGroup
            End Sub

#End Region ' Constructor

#Region "Properties"

#Region "TabGroup"

            Public ReadOnly Property TabGroup() As MdiTabGroup
                Get
                    Return Me.owningTabGroup
                End Get
            End Property

#End Region ' TabGroup

#Region "DragCursor"

            ''' <summary>
            ''' Loaded on first use from the assembly's manifest resources.
            ''' </summary>
            Private ReadOnly Property DragCursor() As Cursor
                Get
                    If _dragCursor Is Nothing Then
                        Dim type As Type = GetType(MdiTabGroup)
                        dragCursorStream = type.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "CursorDragMono.cur")

                        _dragCursor = New Cursor(dragCursorStream)
                    End If

                    Return _dragCursor
                End Get
            End Property

#End Region ' DragCursor

#Region "NoDragCursor"

            Private ReadOnly Property NoDragCursor() As Cursor
                Get
                    If _noDragCursor Is Nothing Then
                        Dim type As Type = GetType(MdiTabGroup)
                        noDragCursorStream = type.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "CursorNoDragMono.cur")
                        _noDragCursor = New Cursor(noDragCursorStream)
                    End If

                    Return _noDragCursor
                End Get
            End Property

#End Region ' NoDragCursor

#Region "IsDragging"

            ''' <summary>
            ''' Includes the drop phase, so hot tracking stays off and keyboard filtering stays
            ''' active until the drop finishes.
            ''' </summary>
            Public Overrides ReadOnly Property IsDragging() As Boolean
                Get
                    Return MyBase.IsDragging OrElse Me.isProcessingDrop
                End Get
            End Property

#End Region ' IsDragging

#Region "AllowScroll"

            ''' <summary>
            ''' Overridable switch for auto-scrolling the tab row during a drag.
            ''' </summary>
            Protected Overridable ReadOnly Property AllowScroll() As Boolean
                Get
                    Return True
                End Get
            End Property

#End Region ' AllowScroll

#Region "ScrollDistanceMinimum / ScrollDistanceMaximum"

            ''' <summary>
            ''' Auto-scroll runs only while the hit-test distance lies strictly between these
            ''' bounds; with the defaults, that is from -19 to -1.
            ''' </summary>
            Protected Overridable ReadOnly Property ScrollDistanceMinimum() As Integer
                Get
                    Return -20
                End Get
            End Property

            Protected Overridable ReadOnly Property ScrollDistanceMaximum() As Integer
                Get
                    Return 0
                End Get
            End Property

#End Region ' ScrollDistanceMinimum / ScrollDistanceMaximum

#Region "GetScrollInterval"

            ''' <summary>
            ''' Overridable timer interval for a given distance; ProcessTabRowAreaDrop enables the
            ''' timer when the value is not negative.
            ''' </summary>
            Protected Overridable Function GetScrollInterval(ByVal distance As Integer) As Integer
                Return 500

            End Function

#End Region ' GetScrollInterval

#Region "TabDragStyle"

            ''' <summary>
            ''' The dragged tab's resolved AllowDrag setting, except that dragging across groups is
            ''' reduced to within the group while the active group is maximized. Without a tab or a
            ''' manager, the result is None.
            ''' </summary>
            Private ReadOnly Property TabDragStyle() As MdiTabDragStyle
                Get
                    Dim draggedTab As MdiTab = TryCast(Me.Tab, MdiTab)

                    If draggedTab Is Nothing OrElse draggedTab.Manager Is Nothing Then
                        Return MdiTabDragStyle.None
                    End If

                    Dim dragStyle As MdiTabDragStyle = draggedTab.SettingsResolved.AllowDrag

                    ' If dragging is allowed within and across groups but the active tabgroup
                    ' is maximized then we only allow drags within the group.
                    If dragStyle = MdiTabDragStyle.WithinAndAcrossGroups AndAlso draggedTab.Manager.IsActiveTabGroupMaximized Then
                        Return MdiTabDragStyle.WithinGroup
                    End If

                    Return dragStyle
                End Get
            End Property

#End Region ' TabDragStyle

#End Region ' Properties

#Region "Methods"

#Region "ProcessMouseMove"

            ''' <summary>
            ''' Classifies the pointer position on each move. Outside the MDI client, it may offer
            ''' an edge drop that creates a root group; on a tab row, it reorders or targets that
            ''' group; on a group's form or splitter, it offers a split; anywhere else, it is a
            ''' context-menu or invalid drop.
            ''' </summary>
            Public Overrides Sub ProcessMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
                ' Losing the manager mid-drag cancels the drag, since no drop can be performed.
                Dim mdiManager As UltraTabbedMdiManager = Me.TabGroup.Manager

                If mdiManager Is Nothing Then
                    Me.TabGroup.TabManager.CancelDrag()
                    Return
                End If

                ' Make sure we convert the point to screen coords.
                Dim pt As Point = New Point(e.X, e.Y)
                ' The event coordinates are relative to the drag source control, so they are
                ' converted to screen coordinates to compare with other groups.
                Dim screenPt As Point = Me.DragSourceControl.PointToScreen(pt)

                ' Identical screen points are ignored so repeated mouse messages do not raise
                ' TabDragOver again.
                If screenPt = Me.lastScreenPt Then
                    Return
                End If

                ' reset the scroll direction flag.
                Me.scrollDirection = Infragistics.Win.UltraWinTabs.DragScrollDirection.None

                ' Stored before any branch so every drop path, including InvokeDragOver and
                ' ProcessDrop, sees the current position.
                Me.lastScreenPt = screenPt

                Dim rect As Rectangle = mdiManager.MdiClientScreenRect

                ' Outside the MDI client area, only an edge drop is possible, and only when the
                ' tab may be dragged across groups.
                If rect.Contains(screenPt) = False Then
                    Dim draggedTab As MdiTab = TryCast(Me.Tab, MdiTab)

                    ' Check if the drag style allows for cross tabgroup dragging before
                    ' calculating the edge drop.
                    If draggedTab IsNot Nothing AndAlso Me.TabDragStyle = MdiTabDragStyle.WithinAndAcrossGroups Then
                        ' Distance beyond each side of the client rectangle. For example, with
                        ' Left 100, Right 900 and the pointer at X 90, w is 10 and e2 is -810.
                        Dim n As Integer = (rect.Top - screenPt.Y)
                        Dim s As Integer = (screenPt.Y - rect.Bottom)
                        Dim w As Integer = (rect.Left - screenPt.X)
                        Dim e2 As Integer = (screenPt.X - rect.Right)

                        ' A negative distance means the pointer is inside the rectangle on that
                        ' axis. Replacing it with Int32.MaxValue keeps that side from ever being
                        ' the nearest.
                        If n < 0 Then n = Int32.MaxValue
                        If s < 0 Then s = Int32.MaxValue
                        If w < 0 Then w = Int32.MaxValue
                        If e2 < 0 Then e2 = Int32.MaxValue
                        Dim area As TabGroupDropArea = TabGroupDropArea.Middle

                        ' Within 24 pixels of the left or right side, a vertical root group is
                        ' offered when allowed; the nearer side wins.
                        If mdiManager.CanCreateRootVerticalGroup AndAlso Math.Min(w, e2) < 24 Then
                            area = If(w < e2, TabGroupDropArea.LeftEdge, TabGroupDropArea.RightEdge)
                        End If

                        If mdiManager.CanCreateRootHorizontalGroup AndAlso Math.Min(n, s) < 24 Then
                            ' The top or bottom side takes over only when no side edge was picked
                            ' or when it is strictly closer than the nearest side edge.
                            If area = TabGroupDropArea.Middle OrElse Math.Min(n, s) < Math.Min(w, e2) Then
                                area = If(n < s, TabGroupDropArea.TopEdge, TabGroupDropArea.BottomEdge)
                            End If
                        End If

                        If area <> TabGroupDropArea.Middle Then
                            Dim newDropAction As MdiTabDropAction

                            Select Case area
                                Case TabGroupDropArea.LeftEdge, TabGroupDropArea.RightEdge
                                    newDropAction = MdiTabDropAction.NewVerticalGroup
                                Case Else
                                    newDropAction = MdiTabDropAction.NewHorizontalGroup
                            End Select

                            ' The frame is shown only if TabDragOver handlers allow the drop;
                            ' otherwise the code falls through to the invalid-location handling.
                            If Me.InvokeDragOver(newDropAction, screenPt, Nothing, Nothing, area) Then
                                Dim rectNew As Rectangle = rect

                                If newDropAction = MdiTabDropAction.NewVerticalGroup Then
                                    ' The preview takes one more column's share of the width. For
                                    ' example, a width of 900 with 2 columns gives a 300-wide
                                    ' frame, placed at the right end for RightEdge.
                                    rectNew.Width = rect.Width \ (mdiManager.CalculateMaxTabGroupCols() + 1)

                                    If area = TabGroupDropArea.RightEdge Then
                                        rectNew.X = rect.Right - rectNew.Width
                                    End If
                                Else
                                    rectNew.Height = rect.Height \ (mdiManager.CalculateMaxTabGroupRows() + 1)

                                    If area = TabGroupDropArea.BottomEdge Then
                                        rectNew.Y = rect.Bottom - rectNew.Height
                                    End If
                                End If

                                Me.ShowDropRect(rectNew)
                                Return
                            End If
                        End If
                    End If

                    ' Reached outside the client area when no edge drop applies or when it was
                    ' refused: the frame is cleared and the no-drop cursor is shown.
                    Me.ProcessInvalidDropLocation()
                    Return
                End If

                ' determine tab group in which the drop occurred.
                Dim targetTabGroup As MdiTabGroup = mdiManager.TabGroupFromPoint(screenPt)

                ' if the tabgroup cannot be determined then they cannot drop there
                If targetTabGroup Is Nothing Then
                    ' Inside the client area but not over any group, so no drop is possible.
                    Me.ProcessInvalidDropLocation()
                    Return
                End If

                ' determine which part of the TabGroup that the drop occurred in.
                Dim area2 As TabGroupArea = Me.GetTabGroupArea(targetTabGroup, screenPt)

                ' None leads to a context-menu drop, the tab row leads to a tab-row drop, and the
                ' splitter or form area leads to a split drop.
                Select Case area2
                    Case TabGroupArea.None

                        ' The point is in the group's bounds but not in any of its known regions.
                        Me.ProcessContextMenuDrop(targetTabGroup)
                        Return

                    Case TabGroupArea.TabGroupControl

                        If targetTabGroup IsNot Me.TabGroup Then
                            ' A different group accepts the tab in its row only when cross-group
                            ' dragging is allowed and that group allows drops; otherwise a
                            ' context-menu drop is offered.
                            If Me.TabDragStyle <> MdiTabDragStyle.WithinAndAcrossGroups OrElse Not targetTabGroup.SettingsResolved.AllowDrop Then
                                Me.ProcessContextMenuDrop(targetTabGroup)
                                Return
                            End If
                        End If

                        ' if this is the drag source tab group then we can skip transforming the point
                        Dim pointInTabGroup As Point = If(targetTabGroup Is Me.TabGroup, pt, mdiManager.PointToClient(targetTabGroup, screenPt))

                        ' The hit test runs in the target group's own coordinates, converted by
                        ' the manager unless the target is the source group.
                        Dim hitInfo As TabHitTestInfo = targetTabGroup.TabManager.HitTest(pointInTabGroup)

                        Me.ProcessTabRowAreaDrop(targetTabGroup, hitInfo, pointInTabGroup)
                        Return

                    Case Else
                        ' Form and splitter areas are handled as a possible split of the target
                        ' group.
                        Me.ProcessTabGroupClientArea(targetTabGroup)
                        Return

                End Select
            End Sub

#End Region ' ProcessMouseMove

#Region "DragEnded"

            ''' <summary>
            ''' The base cleanup runs first, then the drop frame is erased, the cursors and their
            ''' streams are released, all drag state is reset, the message filter is removed, and
            ''' finally the manager is told the drag ended.
            ''' </summary>
            Protected Overrides Sub DragEnded()
                MyBase.DragEnded()

                ' Erasing with an empty rectangle redraws the previous reversible frame, which
                ' removes it from the screen.
                Me.ShowDropRect(Rectangle.Empty)

                If _dragCursor IsNot Nothing Then
                    _dragCursor.Dispose()
                    _dragCursor = Nothing
                End If

                If dragCursorStream IsNot Nothing Then
                    dragCursorStream.Close()
                    dragCursorStream = Nothing
                End If

                If _noDragCursor IsNot Nothing Then
                    _noDragCursor.Dispose()
                    _noDragCursor = Nothing
                End If

                If noDragCursorStream IsNot Nothing Then
                    noDragCursorStream.Close()
                    noDragCursorStream = Nothing
                End If

                ' Clearing this state is why ProcessDrop copies every value it needs before
                ' calling DragEnded.
                Me.originalIndexes = Nothing
                Me.originalSrcTabGroup = Nothing
                Me.originalTabIndex = 0
                Me.originalFirstDisplayedTab = Nothing
                Me.dropAction = MdiTabDropAction.None
                Me.dropTabGroup = Nothing
                Me.dropNewGroupArea = TabGroupDropArea.Middle

                ' Unhooking does nothing if the filter was never added.
                Me.UnhookMessageFilter()

                If Me.TabGroup.Manager IsNot Nothing Then
                    Me.TabGroup.Manager.OnDragTabEnd()
                End If
            End Sub

#End Region ' DragEnded

#Region "ProcessDrop"

            ''' <summary>
            ''' Performs the drop in a fixed order: copy state, restore the live reordering, end the
            ''' drag, then have the manager move the tab according to the recorded action, restore
            ''' the source group's first displayed tab when needed, activate the tab, and raise
            ''' TabDropped.
            ''' </summary>
            Public Overrides Sub ProcessDrop()
                Me.isProcessingDrop = True

                Try

                    Dim droppedTab As MdiTab = TryCast(Me.Tab, MdiTab)

                    ' need to cache these before calling DragEnded since it will clear them out
                    Dim action As MdiTabDropAction = Me.dropAction

                    ' The absolute and cached drop indexes start equal; the TabGroup action
                    ' compares one with the original index and moves to the other.
                    Dim cachedDropTabGroup As MdiTabGroup = Me.dropTabGroup
                    Dim cachedDropTabIndex As Integer = Me.dropTabIndex
                    Dim dropAbsoluteTabIndex As Integer = Me.dropTabIndex
                    Dim dropPoint As Point = Me.lastScreenPt

                    ' cache the original first displayed tab to see if it changed after the move.
                    Dim originalFirstDisplayedTabIndex As Integer = CType(Me.originalSrcTabGroup.FirstDisplayedTab, ITabItem).Index
                    Dim sourceTabGroup As MdiTabGroup = Me.originalSrcTabGroup
                    ' True when the dragged tab was the first visible tab, in which case scrolling
                    ' may need to be restored after the move.
                    Dim wasFirstDisplayedTab As Boolean = Me.originalSrcTabGroup.FirstDisplayedTab Is Me.Tab
                    Dim cachedOriginalTabIndex As Integer = Me.originalTabIndex
                    Dim dropArea As TabGroupDropArea = Me.dropNewGroupArea

                    ' The index of the tab may have been modified during the drag so
                    ' keep the final index before it is restored.
                    Dim newOriginalTabIndex As Integer = Me.Tab.Index

                    ' restore tabs back to their original place in the original tab group
                    ' and then perform the drop action
                    Me.RestoreTabPosition()

                    ' Determine whether the first displayed tab changed by the restoration.
                    Dim firstDisplayedTabIndex As Integer = CType(sourceTabGroup.FirstDisplayedTab, ITabItem).Index
                    ' Tracks whether putting the tab back shifted the visible start of the row.
                    Dim firstDisplayedTabChanged As Boolean = firstDisplayedTabIndex <> originalFirstDisplayedTabIndex

                    Dim mdiManager As UltraTabbedMdiManager = Me.TabGroup.Manager

                    ' Ending the drag before the move erases the frame and resets state, so the
                    ' manager's move runs outside drag mode.
                    Me.DragEnded()

                    If mdiManager IsNot Nothing Then
                        ' Nothing is moved without a manager, but the finally block still clears
                        ' isProcessingDrop.
                        Select Case action
                            Case MdiTabDropAction.ContextMenu
                                ' Only move the tab if the indexes are different
                                If CType(droppedTab, ITabItem).Index <> newOriginalTabIndex Then
                                    ' A context-menu drop still keeps any live reordering: the tab
                                    ' is moved to the index it reached during the drag before the
                                    ' menu opens.
                                    mdiManager.MoveToGroup(droppedTab, sourceTabGroup, newOriginalTabIndex)

                                    ' The first displayed tab is set back only when the group
                                    ' still holds the tab, has enough tabs for the old index, and
                                    ' actually scrolled; otherwise the current scroll is kept.
                                    If wasFirstDisplayedTab OrElse firstDisplayedTabChanged Then
                                        If sourceTabGroup.ParentCollection IsNot Nothing AndAlso _
                                        sourceTabGroup.Tabs.Count > originalFirstDisplayedTabIndex AndAlso _
                                        sourceTabGroup.Tabs.Contains(droppedTab) AndAlso _
                                        sourceTabGroup.FirstDisplayedTab IsNot Nothing AndAlso _
                                        CType(sourceTabGroup.FirstDisplayedTab, ITabItem).Index <> originalFirstDisplayedTabIndex Then

                                            ' restore the original first displayed tab
                                            sourceTabGroup.FirstDisplayedTab = sourceTabGroup.Tabs(originalFirstDisplayedTabIndex)
                                        End If
                                    End If

                                    ' activate the tab if it can be activated
                                    If droppedTab.CanActivate Then
                                        droppedTab.Activate()
                                    End If
                                End If

                                ' The menu is shown even when the tab did not move, at the last
                                ' pointer position in screen coordinates.
                                mdiManager.ShowDragDropContextMenu(droppedTab, dropPoint)

                            ' The edge picks the orientation and side: the bottom and right edges
                            ' place the new group after the target, the top and left edges before
                            ' it.
                            Case MdiTabDropAction.NewHorizontalGroup, MdiTabDropAction.NewVerticalGroup
                                Dim newOrientation As System.Windows.Forms.Orientation
                                Dim newPosition As RelativePosition

                                Select Case dropArea
                                    Case TabGroupDropArea.BottomEdge
                                        newOrientation = System.Windows.Forms.Orientation.Horizontal
                                        newPosition = RelativePosition.After
                                    Case TabGroupDropArea.TopEdge
                                        newOrientation = System.Windows.Forms.Orientation.Horizontal
                                        newPosition = RelativePosition.Before
                                    Case TabGroupDropArea.LeftEdge
                                        newOrientation = System.Windows.Forms.Orientation.Vertical
                                        newPosition = RelativePosition.Before
                                    Case TabGroupDropArea.RightEdge
                                        newOrientation = System.Windows.Forms.Orientation.Vertical
                                        newPosition = RelativePosition.After
                                    Case Else
                                        ' A drop that did not come from an edge follows the target
                                        ' group's container orientation and goes after it.
                                        newOrientation = cachedDropTabGroup.ParentOrientation
                                        newPosition = RelativePosition.After
                                End Select

                                ' The manager creates the new group next to the target and moves
                                ' the tab into it.
                                mdiManager.MoveToNewGroup(droppedTab, cachedDropTabGroup, newPosition, newOrientation)

                                If wasFirstDisplayedTab OrElse firstDisplayedTabChanged Then
                                    If sourceTabGroup.ParentCollection IsNot Nothing AndAlso _
                                    sourceTabGroup.Tabs.Count > originalFirstDisplayedTabIndex AndAlso _
                                    sourceTabGroup.Tabs.Contains(droppedTab) AndAlso _
                                    sourceTabGroup.FirstDisplayedTab IsNot Nothing AndAlso _
                                    CType(sourceTabGroup.FirstDisplayedTab, ITabItem).Index <> originalFirstDisplayedTabIndex Then

                                        ' restore the original first displayed tab
                                        sourceTabGroup.FirstDisplayedTab = sourceTabGroup.Tabs(originalFirstDisplayedTabIndex)
                                    End If
                                End If

                                ' activate the tab if it can be activated
                                If droppedTab.CanActivate Then
                                    droppedTab.Activate()
                                End If

                            Case MdiTabDropAction.None
                                ' With no drop action, the tab is moved only when live reordering
                                ' left it at a different index; otherwise nothing happens.
                                If cachedOriginalTabIndex <> newOriginalTabIndex Then
                                    mdiManager.MoveToGroup(droppedTab, sourceTabGroup, newOriginalTabIndex)

                                    If wasFirstDisplayedTab OrElse firstDisplayedTabChanged Then
                                        If sourceTabGroup.ParentCollection IsNot Nothing AndAlso _
                                        sourceTabGroup.Tabs.Count > originalFirstDisplayedTabIndex AndAlso _
                                        sourceTabGroup.Tabs.Contains(droppedTab) AndAlso _
                                        sourceTabGroup.FirstDisplayedTab IsNot Nothing AndAlso _
                                        CType(sourceTabGroup.FirstDisplayedTab, ITabItem).Index <> originalFirstDisplayedTabIndex Then

                                            ' restore the original first displayed tab
                                            sourceTabGroup.FirstDisplayedTab = sourceTabGroup.Tabs(originalFirstDisplayedTabIndex)
                                        End If
                                    End If

                                    ' activate the tab if it can be activated
                                    If droppedTab.CanActivate Then
                                        droppedTab.Activate()
                                    End If
                                End If

                            Case MdiTabDropAction.TabGroup
                                ' only move the tab if the drop index or the tab group has changed
                                If dropAbsoluteTabIndex <> cachedOriginalTabIndex OrElse cachedDropTabGroup IsNot sourceTabGroup Then
                                    ' The tab is moved only when its index or its group changed.
                                    ' For a drop on another group's row, the index was set to that
                                    ' group's tab count, which appends the tab.
                                    mdiManager.MoveToGroup(droppedTab, cachedDropTabGroup, cachedDropTabIndex)
                                End If

                                If wasFirstDisplayedTab OrElse firstDisplayedTabChanged Then
                                    If sourceTabGroup.ParentCollection IsNot Nothing AndAlso _
                                    sourceTabGroup.Tabs.Count > originalFirstDisplayedTabIndex AndAlso _
                                    sourceTabGroup.Tabs.Contains(droppedTab) AndAlso _
                                    sourceTabGroup.FirstDisplayedTab IsNot Nothing AndAlso _
                                    CType(sourceTabGroup.FirstDisplayedTab, ITabItem).Index <> originalFirstDisplayedTabIndex Then

                                        ' restore the original first displayed tab
                                        sourceTabGroup.FirstDisplayedTab = sourceTabGroup.Tabs(originalFirstDisplayedTabIndex)
                                    End If
                                End If

                                If droppedTab.CanActivate Then
                                    droppedTab.Activate()
                                End If
                        End Select
                    End If

                    ' TabDropped is raised for every drop that has a manager, including the case
                    ' where the action was None and nothing moved.
                    If mdiManager IsNot Nothing Then
                        Dim e As New MdiTabDroppedEventArgs(droppedTab)
                        mdiManager.InvokeEvent(TabbedMdiEventIds.TabDropped, e)
                    End If

                Finally
                    ' Cleared even if the move throws, so CancelDrag and IsDragging behave
                    ' normally again.
                    Me.isProcessingDrop = False
                End Try
            End Sub

#End Region ' ProcessDrop

#Region "CancelDrag"

            ''' <summary>
            ''' Cancelling puts a reordered tab back in its original place before the base cancel.
            ''' </summary>
            Public Overrides Sub CancelDrag()
                ' CancelDrag may be called as a result of messages
                ' that come in during a drop.
                If Me.isProcessingDrop Then
                    Return
                End If

                ' The base flag is checked, not the overridden IsDragging, so drop processing
                ' alone does not trigger a restore.
                If MyBase.IsDragging Then
                    Me.RestoreTabPosition()
                End If

                MyBase.CancelDrag()
            End Sub

#End Region ' CancelDrag

#Region "OnScrollTimerTick"

            ''' <summary>
            ''' Scrolls the target group's tab row one step per tick while a drag is active, a drop
            ''' action is pending, and the pointer is near the row's end.
            ''' </summary>
            Protected Overrides Sub OnScrollTimerTick(ByVal sender As Object, ByVal e As System.EventArgs)
                If MyBase.IsDragging AndAlso Me.dropAction <> MdiTabDropAction.None AndAlso Me.scrollDirection <> Infragistics.Win.UltraWinTabs.DragScrollDirection.None Then

                    Dim scrollType As Infragistics.Win.UltraWinTabs.ScrollType = If(Me.scrollDirection = Infragistics.Win.UltraWinTabs.DragScrollDirection.Next, Infragistics.Win.UltraWinTabs.ScrollType.Next, Infragistics.Win.UltraWinTabs.ScrollType.Previous)

                    ' The target group's tab manager scrolls, which may belong to a group other
                    ' than the drag source.
                    Me.dropTabGroup.TabManager.ScrollTabs(scrollType, 1)
                End If
            End Sub

#End Region ' OnScrollTimerTick

#Region "ProcessTabGroupClientArea"

            ''' <summary>
            ''' Decides whether a drop on a group's form area splits it. Within 24 pixels of an
            ''' edge, the nearer allowed edge wins and half the group is framed; elsewhere, a
            ''' context-menu drop is offered.
            ''' </summary>
            Private Sub ProcessTabGroupClientArea(ByVal destTabGroup As MdiTabGroup)

                Dim mdiManager As UltraTabbedMdiManager = Me.TabGroup.Manager

                ' And binds tighter than Or here. For example, with a manager that cannot create
                ' new groups and a source group of 3 tabs, a context-menu drop is offered; with a
                ' single tab, processing continues.
                If mdiManager Is Nothing OrElse Not mdiManager.CanCreateNewGroup AndAlso Me.TabGroup.Tabs.Count > 1 Then
                    Me.ProcessContextMenuDrop(destTabGroup)
                    Return
                End If

                ' The manager limits which split directions are possible.
                Dim vertical As Boolean = mdiManager.CanCreateVerticalGroup
                Dim horizontal As Boolean = mdiManager.CanCreateHorizontalGroup

                Dim r As Rectangle = mdiManager.TabGroupManager.GetTabGroupDropRect(destTabGroup)

                ' Converted to the MDI parent's client coordinates to match the drop rectangle r.
                Dim location2 As Point = mdiManager.MdiParent.PointToClient(Me.lastScreenPt)

                ' A tab group with a single tab cannot be split by dropping its own tab on it.
                If destTabGroup Is Me.originalSrcTabGroup AndAlso destTabGroup.Tabs.Count = 1 Then
                    vertical = False
                    horizontal = False
                Else

                    ' Disable the drops within the tabgroup area based
                    ' on whether the drag is allowed.
                    Dim tabItem As MdiTab = TryCast(Me.Tab, MdiTab)

                    ' Splitting any group also needs cross-group dragging to be allowed for this
                    ' tab.
                    If tabItem IsNot Nothing AndAlso Me.TabDragStyle <> MdiTabDragStyle.WithinAndAcrossGroups Then
                        vertical = False
                        horizontal = False
                    End If
                End If

                ' determine which edge they are closest to
                Dim n As Integer = (location2.Y - r.Top)
                ' Distances are measured inward from each side. For example, with Top 50, Bottom
                ' 450 and the pointer at Y 60, n is 10 and s is 390, so TopEdge is chosen when
                ' horizontal splits are allowed.
                Dim s As Integer = (r.Bottom - location2.Y)
                Dim w As Integer = (location2.X - r.Left)
                Dim e3 As Integer = (r.Right - location2.X)

                Dim area As TabGroupDropArea = TabGroupDropArea.Middle

                ' Same 24-pixel rule as edge drops outside the client area, applied inside the
                ' target group.
                If vertical AndAlso Math.Min(w, e3) < 24 Then
                    area = If(w < e3, TabGroupDropArea.LeftEdge, TabGroupDropArea.RightEdge)
                End If

                ' The top or bottom edge overrides a side edge only when it is strictly closer.
                If horizontal AndAlso Math.Min(n, s) < 24 Then
                    If area = TabGroupDropArea.Middle OrElse Math.Min(n, s) < Math.Min(w, e3) Then
                        area = If(n < s, TabGroupDropArea.TopEdge, TabGroupDropArea.BottomEdge)
                    End If
                End If

                ' A refused TabDragOver clears the frame and leaves dropAction at None, because
                ' InvokeDragOver resets it.
                If area = TabGroupDropArea.LeftEdge OrElse area = TabGroupDropArea.RightEdge Then
                    ' let the client decide whether they want to process the drop
                    If False = Me.InvokeDragOver(MdiTabDropAction.NewVerticalGroup, Me.lastScreenPt, destTabGroup, Nothing, area) Then
                        Me.ShowDropRect(Rectangle.Empty)
                        Return
                    End If

                    Dim tabGroupArea As Rectangle

                    ' When the group already sits in a vertical container, its whole area is
                    ' framed; otherwise the form rectangle is joined with the tab-group control
                    ' rectangle.
                    If destTabGroup.ParentOrientation = System.Windows.Forms.Orientation.Vertical Then
                        tabGroupArea = mdiManager.TabGroupManager.GetTabGroupArea(destTabGroup)
                    Else
                        tabGroupArea = mdiManager.TabGroupManager.GetTabGroupFormRect(destTabGroup)

                        ' the form area does not include the area of the tabgroup control
                        Dim tgc As Rectangle = mdiManager.TabGroupManager.GetTabGroupControlRectangle(destTabGroup)

                        If Not tgc.IsEmpty Then
                            tabGroupArea = Rectangle.Union(tabGroupArea, tgc)
                        End If
                    End If

                    ' The frame is drawn in screen coordinates, so the client rectangle is
                    ' converted.
                    Dim area2 As Rectangle = mdiManager.MdiParent.RectangleToScreen(tabGroupArea)

                    If area = TabGroupDropArea.RightEdge Then
                        ' For example, an area 401 wide at X 100: the right half starts at 300 and
                        ' is 201 wide, and the left half starts at 100 and is 201 wide.
                        area2.X += area2.Width \ 2
                    End If

                    ' Subtracting half (integer division) leaves the larger half when the width is
                    ' odd.
                    area2.Width -= (area2.Width \ 2)

                    Me.ShowDropRect(area2)
                    Return
                End If

                If area = TabGroupDropArea.TopEdge OrElse area = TabGroupDropArea.BottomEdge Then
                    ' let the client know that we are going to create a new horizontal group
                    If False = Me.InvokeDragOver(MdiTabDropAction.NewHorizontalGroup, Me.lastScreenPt, destTabGroup, Nothing, area) Then
                        Me.ShowDropRect(Rectangle.Empty)
                        Return
                    End If

                    Dim tabGroupArea As Rectangle

                    If destTabGroup.ParentOrientation = System.Windows.Forms.Orientation.Horizontal Then
                        tabGroupArea = mdiManager.TabGroupManager.GetTabGroupArea(destTabGroup)
                    Else
                        tabGroupArea = mdiManager.TabGroupManager.GetTabGroupFormRect(destTabGroup)

                        ' the form area does not include the area of the tabgroup control
                        Dim tgc As Rectangle = mdiManager.TabGroupManager.GetTabGroupControlRectangle(destTabGroup)

                        If Not tgc.IsEmpty Then
                            tabGroupArea = Rectangle.Union(tabGroupArea, tgc)
                        End If
                    End If

                    Dim area2 As Rectangle = mdiManager.MdiParent.RectangleToScreen(tabGroupArea)

                    If area = TabGroupDropArea.BottomEdge Then
                        area2.Y += area2.Height \ 2
                    End If

                    area2.Height -= (area2.Height \ 2)

                    Me.ShowDropRect(area2)
                    Return
                End If

                ' Pointer in the middle of the group, or no split allowed: the drop is offered as
                ' a context-menu drop.
                Me.ProcessContextMenuDrop(destTabGroup)
            End Sub

#End Region ' ProcessTabGroupClientArea

#Region "ProcessInvalidDropLocation"

            ''' <summary>
            ''' Clears the frame and reports a None action. InvokeDragOver then shows the no-drop
            ''' cursor and returns False without raising TabDragOver.
            ''' </summary>
            Private Sub ProcessInvalidDropLocation()
                Me.ShowDropRect(Rectangle.Empty)

                Me.InvokeDragOver(MdiTabDropAction.None, Me.lastScreenPt, Nothing, Nothing)
            End Sub

#End Region ' ProcessInvalidDropLocation

#Region "ProcessContextMenuDrop"

            ''' <summary>
            ''' Clears the frame and records a ContextMenu action for the group under the pointer,
            ''' raising TabDragOver so handlers can refuse it.
            ''' </summary>
            Private Sub ProcessContextMenuDrop(ByVal containingTabGroup As MdiTabGroup)
                Me.ShowDropRect(Rectangle.Empty)

                Me.InvokeDragOver(MdiTabDropAction.ContextMenu, Me.lastScreenPt, containingTabGroup, Nothing)
            End Sub

#End Region ' ProcessContextMenuDrop

#Region "ProcessTabRowAreaDrop"

            ''' <summary>
            ''' For another group, frames that whole group and targets the end of its tabs. For the
            ''' source group, it reorders the dragged tab live as the pointer crosses neighbours,
            ''' and it starts or stops auto-scroll near the row's ends.
            ''' </summary>
            Private Sub ProcessTabRowAreaDrop(ByVal destTabGroup As MdiTabGroup, ByVal hitInfo As TabHitTestInfo, ByVal tabGroupPt As Point)
                Dim mdiManager As UltraTabbedMdiManager = Me.TabGroup.Manager

                ' Dropping on another group's tab row does no live reordering; the tab is appended
                ' there on drop.
                If destTabGroup IsNot Me.TabGroup Then

                    If Me.InvokeDragOver(MdiTabDropAction.TabGroup, Me.lastScreenPt, destTabGroup, Nothing) = False Then
                        Me.ShowDropRect(Rectangle.Empty)
                        Return
                    End If

                    ' The drop rect of the tab group is in client coords of the mdi parent.
                    Dim r2 As Rectangle = mdiManager.TabGroupManager.GetTabGroupDropRect(destTabGroup)
                    ' The group's drop rectangle is in MDI parent client coordinates and must be
                    ' converted for the screen frame.
                    Dim r As Rectangle = mdiManager.MdiParent.RectangleToScreen(r2)

                    Me.ShowDropRect(r)

                    ' Setting the index to the current count appends the tab at the end of the
                    ' target group.
                    Me.dropTabIndex = destTabGroup.Tabs.Count
                    Return
                End If

                ' The first visit to this group during the drag records every tab's index, so
                ' later moves can be compared with the starting order.
                Me.CacheOriginalIndexes(destTabGroup)

                ' No frame is shown while reordering within the source row.
                Me.ShowDropRect(Rectangle.Empty)

                ' if there is no tab then show no drop
                If hitInfo.Tab Is Nothing Then
                    Me.ProcessContextMenuDrop(destTabGroup)
                    Return
                End If

                Dim hit As MdiTab = TryCast(hitInfo.Tab, MdiTab)
                Dim src As MdiTab = TryCast(Me.Tab, MdiTab)
                Dim srcIndex As Integer = CType(src, ITabItem).Index
                Dim hitIndex As Integer = CType(hit, ITabItem).Index

                ' A tab missing from the cached table gets Integer.MaxValue, which puts it after
                ' every cached tab in the comparisons below.
                Dim origSrcIndex As Integer = Me.GetOriginalTabIndex(src, destTabGroup)
                Dim origHitIndex As Integer = Me.GetOriginalTabIndex(hit, destTabGroup)

                ' Remembered so scrolling can be restored after a reposition shifts the row.
                Dim origFirstDisplayedIndex As Integer = CType(destTabGroup.FirstDisplayedTab, ITabItem).Index

                Dim newTabIndex As Integer = -1

                ' Still at its original index: hovering over any other tab moves the dragged tab
                ' to that tab's index, whichever side it is on.
                If srcIndex = origSrcIndex Then
                    ' We are in the original position. If we are over another
                    ' tab then the dragged tab takes its position.
                    If hit IsNot src Then
                        If srcIndex < hitIndex Then
                            newTabIndex = hitIndex
                        ElseIf srcIndex > hitIndex Then
                            newTabIndex = hitIndex
                        End If
                    End If
                ElseIf hit Is src Then
                    ' We are still over the drag tab but not in its original position.
                    Dim dragRect As Rectangle = hitInfo.Element.Rect

                    ' The tab has moved left of its origin and the pointer is back over it. The
                    ' hit rectangle is shifted one neighbour's size, plus the spacing, toward the
                    ' origin; if the pointer is inside the shifted rectangle, the tab steps one
                    ' place back.
                    If srcIndex < origSrcIndex Then
                        Dim nextTab As MdiTab = TryCast(destTabGroup.TabManager.GetNextVisibleTabItem(CType(src, ITabItem), False), MdiTab)

                        If nextTab IsNot Nothing Then
                            ' The next visible tab's size is used because the dragged tab would
                            ' take that neighbour's place.
                            Dim tabSize As Size = destTabGroup.TabManager.GetTabItemSize(CType(nextTab, ITabItem))
                            Dim interTabSpacing As Integer = destTabGroup.TabManager.InterTabSpacingResolved

                            Select Case destTabGroup.SettingsResolved.TabOrientation
                                Case Infragistics.Win.UltraWinTabs.TabOrientation.LeftTop, Infragistics.Win.UltraWinTabs.TabOrientation.RightTop
                                    If interTabSpacing > 0 Then
                                        dragRect.Y += tabSize.Height + interTabSpacing
                                    Else
                                        dragRect.Y += tabSize.Height
                                    End If
                                Case Infragistics.Win.UltraWinTabs.TabOrientation.LeftBottom, Infragistics.Win.UltraWinTabs.TabOrientation.RightBottom
                                    If interTabSpacing > 0 Then
                                        dragRect.Y -= (tabSize.Height + interTabSpacing)
                                    Else
                                        dragRect.Y -= tabSize.Height
                                    End If
                                Case Infragistics.Win.UltraWinTabs.TabOrientation.TopRight, Infragistics.Win.UltraWinTabs.TabOrientation.BottomRight
                                    If interTabSpacing > 0 Then
                                        dragRect.X -= (tabSize.Width + interTabSpacing)
                                    Else
                                        dragRect.X -= tabSize.Width
                                    End If
                                Case Else
                                    If interTabSpacing > 0 Then
                                        dragRect.X += (tabSize.Width + interTabSpacing)
                                    Else
                                        dragRect.X += tabSize.Width
                                    End If
                            End Select

                            ' For example, with top tabs 80 wide, spacing 2, and the dragged tab
                            ' at X 100, the shifted rectangle starts at X 182; a pointer at X 190
                            ' moves the tab to srcIndex + 1.
                            If dragRect.Contains(tabGroupPt) Then
                                newTabIndex = srcIndex + 1
                            End If
                        End If
                    Else
                        ' The mirror case: the tab has moved right of its origin, so the rectangle
                        ' is shifted toward the previous neighbour, and stepping back means
                        ' srcIndex - 1.
                        Dim previousTab As MdiTab = TryCast(destTabGroup.TabManager.GetPreviousVisibleTabItem(CType(src, ITabItem), False), MdiTab)

                        If previousTab IsNot Nothing Then
                            Dim tabSize As Size = destTabGroup.TabManager.GetTabItemSize(CType(previousTab, ITabItem))
                            Dim interTabSpacing As Integer = destTabGroup.TabManager.InterTabSpacingResolved

                            Select Case destTabGroup.SettingsResolved.TabOrientation
                                Case Infragistics.Win.UltraWinTabs.TabOrientation.LeftBottom, Infragistics.Win.UltraWinTabs.TabOrientation.RightBottom
                                    If interTabSpacing > 0 Then
                                        dragRect.Y += tabSize.Height + interTabSpacing
                                    Else
                                        dragRect.Y += tabSize.Height
                                    End If
                                Case Infragistics.Win.UltraWinTabs.TabOrientation.LeftTop, Infragistics.Win.UltraWinTabs.TabOrientation.RightTop
                                    If interTabSpacing > 0 Then
                                        dragRect.Y -= (tabSize.Height + interTabSpacing)
                                    Else
                                        dragRect.Y -= tabSize.Height
                                    End If
                                Case Infragistics.Win.UltraWinTabs.TabOrientation.TopRight, Infragistics.Win.UltraWinTabs.TabOrientation.BottomRight
                                    If interTabSpacing > 0 Then
                                        dragRect.X += (tabSize.Width + interTabSpacing)
                                    Else
                                        dragRect.X += tabSize.Width
                                    End If
                                Case Else
                                    If interTabSpacing > 0 Then
                                        dragRect.X -= (tabSize.Width + interTabSpacing)
                                    Else
                                        dragRect.X -= tabSize.Width
                                    End If
                            End Select

                            ' Only a pointer inside the shifted rectangle moves the tab back one
                            ' place; otherwise it stays.
                            If dragRect.Contains(tabGroupPt) Then
                                newTabIndex = srcIndex - 1
                            End If
                        End If
                    End If
                ElseIf hitIndex > srcIndex AndAlso origHitIndex < origSrcIndex OrElse hitIndex > srcIndex AndAlso origHitIndex > origSrcIndex Then
                    Dim hitRect As Rectangle = hitInfo.Element.Rect
                    Dim tabSize As Size = destTabGroup.TabManager.GetTabItemSize(CType(src, ITabItem))
                    Dim newDragRect As Rectangle

                    Select Case destTabGroup.SettingsResolved.TabOrientation
                        Case Infragistics.Win.UltraWinTabs.TabOrientation.LeftTop, Infragistics.Win.UltraWinTabs.TabOrientation.RightTop
                            ' The slice of the hit tab farthest along the row, sized like the
                            ' dragged tab, is where the dragged tab would sit after swapping.
                            newDragRect = New Rectangle(hitRect.X, hitRect.Bottom - tabSize.Height, hitRect.Width, tabSize.Height)
                        Case Infragistics.Win.UltraWinTabs.TabOrientation.LeftBottom, Infragistics.Win.UltraWinTabs.TabOrientation.RightBottom
                            newDragRect = New Rectangle(hitRect.X, hitRect.Y, hitRect.Width, tabSize.Height)
                        Case Infragistics.Win.UltraWinTabs.TabOrientation.TopRight, Infragistics.Win.UltraWinTabs.TabOrientation.BottomRight
                            newDragRect = New Rectangle(hitRect.X, hitRect.Y, tabSize.Width, hitRect.Height)
                        Case Else
                            newDragRect = New Rectangle(hitRect.Right - tabSize.Width, hitRect.Y, tabSize.Width, hitRect.Height)
                    End Select

                    ' If the mouse is over the area of the hit tab that the dragged tab
                    ' would occupy then move the dragged tab to the hit tab's position.
                    If newDragRect.Contains(tabGroupPt) Then
                        ' For example, with a 100-wide hit tab at X 200 and an 80-wide dragged
                        ' tab, the slice spans X 220 to 300; a pointer at X 250 takes the hit
                        ' tab's index.
                        newTabIndex = hitIndex
                    ElseIf srcIndex <> hitIndex - 1 Then
                        ' Outside that slice, the dragged tab moves just before the hit tab,
                        ' unless it is already there.
                        newTabIndex = hitIndex - 1
                    End If
                ElseIf hitIndex < srcIndex AndAlso origHitIndex > origSrcIndex OrElse hitIndex < srcIndex AndAlso origHitIndex < origSrcIndex Then
                    Dim hitRect As Rectangle = hitInfo.Element.Rect
                    Dim tabSize As Size = destTabGroup.TabManager.GetTabItemSize(CType(src, ITabItem))
                    Dim newDragRect As Rectangle

                    Select Case destTabGroup.SettingsResolved.TabOrientation
                        Case Infragistics.Win.UltraWinTabs.TabOrientation.LeftTop, Infragistics.Win.UltraWinTabs.TabOrientation.RightTop
                            newDragRect = New Rectangle(hitRect.X, hitRect.Y, hitRect.Width, tabSize.Height)
                        Case Infragistics.Win.UltraWinTabs.TabOrientation.LeftBottom, Infragistics.Win.UltraWinTabs.TabOrientation.RightBottom
                            newDragRect = New Rectangle(hitRect.X, hitRect.Bottom - tabSize.Height, hitRect.Width, tabSize.Height)
                        Case Infragistics.Win.UltraWinTabs.TabOrientation.TopRight, Infragistics.Win.UltraWinTabs.TabOrientation.BottomRight
                            newDragRect = New Rectangle(hitRect.Right - tabSize.Width, hitRect.Y, tabSize.Width, hitRect.Height)
                        Case Else
                            newDragRect = New Rectangle(hitRect.X, hitRect.Y, tabSize.Width, hitRect.Height)
                    End Select

                    ' Using the dragged tab's size for the slice avoids flicker when tabs differ
                    ' in width, since the tab swaps only when the pointer covers the space it
                    ' would occupy.
                    If newDragRect.Contains(tabGroupPt) Then
                        newTabIndex = hitIndex
                    ElseIf srcIndex <> hitIndex + 1 Then
                        newTabIndex = hitIndex + 1
                    End If
                End If

                ' scroll the tabs when the mouse is near the edge of the tab row
                If Not Me.AllowScroll OrElse hitInfo.ScrollDirection = Infragistics.Win.UltraWinTabs.DragScrollDirection.None OrElse hitInfo.Distance >= Me.ScrollDistanceMaximum OrElse hitInfo.Distance <= Me.ScrollDistanceMinimum Then
                    If Me.HasScrollTimer AndAlso Me.ScrollTimer.Enabled Then
                        Me.ScrollTimer.Enabled = False
                    End If
                Else
                    ' The interval comes from the overridable GetScrollInterval; a negative value
                    ' disables auto-scroll.
                    Dim interval As Integer = Me.GetScrollInterval(hitInfo.Distance)

                    ' The timer is started or restarted only when it is missing, stopped, or set
                    ' to a different interval.
                    If Not Me.HasScrollTimer OrElse Not Me.ScrollTimer.Enabled OrElse Me.ScrollTimer.Interval <> interval Then
                        If interval >= 0 Then
                            Me.ScrollTimer.Interval = 500
                            Me.ScrollTimer.Enabled = True
                        ElseIf Me.ScrollTimer.Enabled Then
                            Me.ScrollTimer.Enabled = False
                        End If
                    End If

                    ' Recorded here so OnScrollTimerTick knows which way to scroll;
                    ' ProcessMouseMove resets it on each move.
                    Me.scrollDirection = hitInfo.ScrollDirection
                End If

                ' TabDragOver is raised when the tab would move, or to refresh an action still
                ' pending from earlier moves.
                If newTabIndex <> -1 OrElse Me.dropAction <> MdiTabDropAction.None Then
                    If Me.InvokeDragOver(MdiTabDropAction.TabGroup, Me.lastScreenPt, destTabGroup, Cursors.Arrow) Then
                        ' if newTabIndex is -1 then the tab stays where it is, otherwise
                        ' the tab has been dragged beyond a neighbor.
                        If newTabIndex <> -1 Then
                            ' The live reorder is what the user sees during the drag; ProcessDrop
                            ' undoes it and then performs the real move.
                            destTabGroup.Tabs.Reposition(src, newTabIndex)
                        End If

                        ' A reposition can scroll the row, so the tab that was first displayed
                        ' before this move is restored as first.
                        If destTabGroup.Tabs(origFirstDisplayedIndex) IsNot destTabGroup.FirstDisplayedTab Then
                            ' If no tab is at that index anymore, the row scrolls to show its last
                            ' visible tab instead.
                            If destTabGroup.Tabs(origFirstDisplayedIndex) Is Nothing Then
                                destTabGroup.TabManager.FirstDisplayedTabItem = destTabGroup.TabManager.LastVisibleTabItem
                            Else
                                destTabGroup.FirstDisplayedTab = destTabGroup.Tabs(origFirstDisplayedIndex)
                            End If
                        End If

                        ' With no move, the drop target stays at the dragged tab's current index.
                        If newTabIndex = -1 Then
                            Me.dropTabIndex = srcIndex
                            Return
                        End If

                        Me.dropTabIndex = newTabIndex
                        Return
                    End If

                    ' A refused drag-over leaves the tab in place and targets its current index.
                    Me.dropTabIndex = srcIndex
                End If
            End Sub

#End Region ' ProcessTabRowAreaDrop

#Region "InvokeDragOver"

            ''' <summary>
            ''' Overload for drops that do not create a group; Middle gives the After position and
            ''' Horizontal orientation.
            ''' </summary>
            Private Function InvokeDragOver(ByVal dropAction As MdiTabDropAction, ByVal screenPt As Point, ByVal targetTabGroup As MdiTabGroup, ByVal defaultCursor As Cursor) As Boolean
                Return Me.InvokeDragOver(dropAction, screenPt, targetTabGroup, defaultCursor, TabGroupDropArea.Middle)
            End Function

            ''' <summary>
            ''' Records the action, target group and edge first, raises TabDragOver for any real
            ''' action, applies the cursor, and returns whether the drop is allowed.
            ''' </summary>
            Private Function InvokeDragOver(ByVal dropAction As MdiTabDropAction, ByVal screenPt As Point, ByVal targetTabGroup As MdiTabGroup, ByVal defaultCursor As Cursor, _
             ByVal newTabGroupDropArea As TabGroupDropArea) As Boolean

                Me.dropAction = dropAction
                Me.dropTabGroup = targetTabGroup
                Me.dropNewGroupArea = newTabGroupDropArea

                Dim mdiManager As UltraTabbedMdiManager = Me.TabGroup.Manager

                If mdiManager Is Nothing Then
                    Return False
                End If

                Dim resultCursor As Cursor
                ' A None action never raises the event. It only shows the given cursor, or the
                ' no-drop cursor, and reports False.
                If dropAction = MdiTabDropAction.None Then
                    resultCursor = defaultCursor
                    If resultCursor Is Nothing Then
                        resultCursor = Me.NoDragCursor
                    End If

                    If Cursor.Current <> resultCursor Then
                        Cursor.Current = resultCursor
                    End If

                    Return False
                End If

                ' Left and top edges place the new group before the target; every other area,
                ' including Middle, places it after.
                Dim dropPosition As RelativePosition = If(newTabGroupDropArea = TabGroupDropArea.LeftEdge OrElse newTabGroupDropArea = TabGroupDropArea.TopEdge, RelativePosition.Before, RelativePosition.After)
                Dim dropOrientation As System.Windows.Forms.Orientation
                Select Case newTabGroupDropArea
                    Case TabGroupDropArea.LeftEdge, TabGroupDropArea.RightEdge
                        dropOrientation = System.Windows.Forms.Orientation.Vertical
                    Case Else
                        dropOrientation = System.Windows.Forms.Orientation.Horizontal
                End Select

                Dim e As New MdiTabDragOverEventArgs(TryCast(Me.Tab, MdiTab), screenPt, dropAction, targetTabGroup, dropPosition, dropOrientation)

                mdiManager.InvokeEvent(TabbedMdiEventIds.TabDragOver, e)

                ' A cursor chosen by a handler wins, then the caller's default; only when both are
                ' missing does the allow flag pick between the drag and no-drop cursors.
                resultCursor = If(e.DragCursor IsNot Nothing, e.DragCursor, defaultCursor)

                ' Make sure we set the cursor
                If resultCursor Is Nothing Then
                    ' For example, the tab-row path passes Cursors.Arrow as its default, so the
                    ' built-in drag cursors appear only for edge, group and context-menu drops.
                    resultCursor = If(e.AllowDrop, Me.DragCursor, Me.NoDragCursor)
                End If

                If Cursor.Current <> resultCursor Then
                    Cursor.Current = resultCursor
                End If

                ' A refused drop clears the recorded action, so ProcessDrop treats it as None and
                ' scrolling stops.
                If e.AllowDrop = False Then
                    Me.dropAction = MdiTabDropAction.None
                End If

                Return e.AllowDrop
            End Function

#End Region ' InvokeDragOver

#Region "CacheOriginalIndexes"

            ''' <summary>
            ''' Built lazily, once per group per drag, and discarded in DragEnded, so it always
            ''' reflects the order when the pointer first entered each row.
            ''' </summary>
            Private Sub CacheOriginalIndexes(ByVal targetTabGroup As MdiTabGroup)
                If Me.originalIndexes Is Nothing Then
                    Me.originalIndexes = New HybridDictionary(Me.TabGroup.Manager.TabGroups.Count)
                End If

                ' Each tab is stored with its index as the key's value; GetOriginalTabIndex reads
                ' it back.
                If Me.originalIndexes(targetTabGroup) Is Nothing Then
                    Dim tabTable As New HybridDictionary(targetTabGroup.Tabs.Count)
                    Me.originalIndexes.Add(targetTabGroup, tabTable)

                    For Each tab As ITabItem In targetTabGroup.Tabs
                        tabTable.Add(tab, tab.Index)
                    Next
                End If
            End Sub

#End Region ' CacheOriginalIndexes

#Region "GetOriginalTabIndex"

            ''' <summary>
            ''' Requires CacheOriginalIndexes to have run for the group first; a tab not in the
            ''' table yields Integer.MaxValue.
            ''' </summary>
            Private Function GetOriginalTabIndex(ByVal tab As MdiTab, ByVal targetTabGroup As MdiTabGroup) As Integer

                Dim tabTable As HybridDictionary = TryCast(Me.originalIndexes(targetTabGroup), HybridDictionary)

                If tabTable(tab) IsNot Nothing Then
                    Return CInt(tabTable(tab))
                End If

                Return Integer.MaxValue
            End Function

#End Region ' GetOriginalTabIndex

#Region "GetTabGroupArea"

            ''' <summary>
            ''' Tests the regions in a fixed order: tab-group control, splitter, then form area. A
            ''' point in several regions gets the first match, and no manager or MDI parent means
            ''' None.
            ''' </summary>
            Private Function GetTabGroupArea(ByVal targetTabGroup As MdiTabGroup, ByVal screenPt As Point) As TabGroupArea
                Dim mdiManager As UltraTabbedMdiManager = Me.TabGroup.Manager

                If mdiManager Is Nothing OrElse mdiManager.MdiParent Is Nothing Then
                    Return TabGroupArea.None
                End If

                Dim pClient As Point = mdiManager.MdiParent.PointToClient(screenPt)

                Dim helper As TabGroupInfoManager = mdiManager.TabGroupManager

                ' Rectangles from the group layout helper are in MDI parent client coordinates, so
                ' the screen point is converted once above.
                If helper.GetTabGroupControlRectangle(targetTabGroup).Contains(pClient) Then
                    Return TabGroupArea.TabGroupControl
                End If

                If helper.GetSplitterControlRectangle(targetTabGroup).Contains(pClient) Then
                    Return TabGroupArea.Splitter
                End If

                If helper.GetTabGroupFormRect(targetTabGroup).Contains(pClient) Then
                    Return TabGroupArea.Form
                End If

                Return TabGroupArea.None
            End Function

#End Region ' GetTabGroupArea

#Region "HookMessageFilter"

            ''' <summary>
            ''' Registers this drag manager as an application message filter so keystrokes can be
            ''' swallowed during the drag. A SecurityException leaves the filter unregistered and
            ''' the flag false.
            ''' </summary>
            Private Sub HookMessageFilter()

                If Me.messageFilterAdded Then
                    Return
                End If

                ' The UnmanagedCode permission is asserted for the filter registration.
                Try
                    Dim sp As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                    sp.Assert()

                    Infragistics.Win.Utilities.AddMessageFilter(Me)
                    Me.messageFilterAdded = True
                Catch ex As System.Security.SecurityException
                End Try
            End Sub

#End Region ' HookMessageFilter

#Region "UnhookMessageFilter"

            ''' <summary>
            ''' Mirror of HookMessageFilter, called from DragEnded; it does nothing when the filter
            ''' was never added.
            ''' </summary>
            Private Sub UnhookMessageFilter()

                If Not Me.messageFilterAdded Then
                    Return
                End If

                Try
                    Dim sp As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                    sp.Assert()

                    Infragistics.Win.Utilities.RemoveMessageFilter(Me)
                    Me.messageFilterAdded = False
                Catch ex As System.Security.SecurityException
                End Try
            End Sub

#End Region ' UnhookMessageFilter

#Region "RestoreTabPosition"

            ''' <summary>
            ''' Moves the dragged tab back to its original index in the source group and restores
            ''' that group's first displayed tab, so the manager's move starts from the pre-drag
            ''' order.
            ''' </summary>
            Private Sub RestoreTabPosition()

                If Me.originalSrcTabGroup IsNot Nothing Then

                    ' keep the first displayed tab so it can be restored after
                    ' the repositioning of the tab.
                    Dim originalFirstDisplayedTabIndex As Integer = CType(originalSrcTabGroup.FirstDisplayedTab, ITabItem).Index

                    ' A tab still at its original index is not repositioned, which avoids an extra
                    ' collection change and its notifications.
                    If originalTabIndex <> Me.Tab.Index Then
                        originalSrcTabGroup.Tabs.Reposition(TryCast(Me.Tab, MdiTab), originalTabIndex)
                    End If

                    ' The first displayed tab is set back by index, because repositioning can
                    ' scroll the row.
                    If originalSrcTabGroup.FirstDisplayedTab IsNot Nothing AndAlso CType(originalSrcTabGroup.FirstDisplayedTab, ITabItem).Index <> originalFirstDisplayedTabIndex Then
                        originalSrcTabGroup.FirstDisplayedTab = originalSrcTabGroup.Tabs(originalFirstDisplayedTabIndex)
                    End If
                End If
            End Sub

#End Region ' RestoreTabPosition

#Region "ShowDropRect"

            ''' <summary>
            ''' Draws the drop frame as a reversible frame: drawing the same rectangle twice erases
            ''' it, so the previous frame is redrawn before the new one. An empty rectangle just
            ''' erases.
            ''' </summary>
            Private Sub ShowDropRect(ByVal screenRect As Rectangle)

                If screenRect = Me.previousDropRect Then
                    Return
                End If

                ' Skipped when nothing was drawn, since drawing would otherwise leave a stray
                ' frame.
                If Not Me.previousDropRect.IsEmpty Then
                    NativeWindowMethods.DrawReversibleFrame(Me.previousDropRect)
                End If

                If Not screenRect.IsEmpty Then
                    NativeWindowMethods.DrawReversibleFrame(screenRect)
                End If

                Me.previousDropRect = screenRect
            End Sub

#End Region ' ShowDropRect

#Region "IMessageFilter.PreFilterMessage"

            ''' <summary>
            ''' Outside a drag, all messages pass through. During a drag, every keyboard message is
            ''' consumed, and Escape also cancels the drag.
            ''' </summary>
            Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
                If Me.IsDragging = False Then
                    Return False
                End If

                ' The range covers key down, key up, character and system key messages.
                If m.Msg >= WM_KEYFIRST AndAlso m.Msg <= WM_KEYLAST Then

                    If m.Msg = WM_KEYDOWN Then
                        If m.WParam.ToInt32() = VK_ESCAPE Then
                            Me.TabManager.CancelDrag()
                        End If
                    End If

                    ' keyboard messages should not go to the control while dragging
                    Return True
                End If

                Return False
            End Function

#End Region ' IMessageFilter.PreFilterMessage

#End Region ' Methods

#Region "TabGroupArea Enum"

            ''' <summary>
            ''' Region of a group under the pointer, as returned by GetTabGroupArea; None means the
            ''' point is in no known region.
            ''' </summary>
            Private Enum TabGroupArea
                TabGroupControl = 0
                Splitter = 1
                Form = 2
                None = 3
            End Enum

#End Region ' TabGroupArea Enum

#Region "TabGroupDropArea Enum"

            ''' <summary>
            ''' Where a split or edge drop would go. The four edges choose the orientation and side
            ''' of the new group, and Middle means no edge was chosen.
            ''' </summary>
            Private Enum TabGroupDropArea
                LeftEdge = 0
                TopEdge = 1
                RightEdge = 2
                BottomEdge = 3
                Middle = 4
            End Enum

#End Region ' TabGroupDropArea Enum

        End Class

#End Region ' MdiTabDragManager Class

    End Class
End Namespace
