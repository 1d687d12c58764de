' Declares the property surface of the tabbed MDI manager component: default constants, backing
' fields, two constructors, and the properties with their ShouldSerialize and Reset companions
' used by design-time serialization. The value setters share one shape: return early when the
' value is unchanged, validate enum or range input, store the field, sometimes call DirtyTabGroups
' or a layout refresh, and finish with NotifyPropChange. IsInitializing decides whether some of
' these follow-up calls are skipped, and the setters differ on this. Sub-objects such as
' Appearances, TabSettings, TabGroupSettings, TabGroups and the two appearance holders are created
' on first use and subscribed to the shared SubObjectPropChangeHandler. The Has... properties test
' the backing fields directly, so callers can check state without forcing those objects into
' existence.
#Region "Imports directives"

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Collections.Specialized
Imports System.ComponentModel.Design
Imports System.Globalization
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabs

#End Region ' Imports directives

Namespace Infragistics.Win.UltraWinTabbedMdi

    <DefaultProperty("TabGroups"), _
    DefaultEventAttribute("InitializeTab"), _
    Designer(GetType(Infragistics.Win.UltraWinTabbedMdi.Design.UltraTabbedMdiManagerDesigner), GetType(IDesigner)), _
    ToolboxItemFilter("System.Windows.Forms", ToolboxItemFilterType.Allow), _
    ToolboxBitmap(GetType(UltraTabbedMdiManager))> _
    Partial Public Class UltraTabbedMdiManager
        Inherits UltraComponentControlManagerBase
        Implements IUltraLicensedComponent, IImageListProvider, ISupportInitialize, ITabbedMdiManager

#Region "Constants"

        ' Defaults
        Private Const AllowHorizontalTabGroupsDefault As Boolean = True
        Private Const AllowVerticalTabGroupsDefault As Boolean = True
        Private Const ShowToolTipsDefault As Boolean = True
        ''' <summary>
        ''' UseMnemonics starts False. ResetUseMnemonics restores this value through the property
        ''' setter, so a reset reaches DirtyTabGroups only when the current value was True.
        ''' </summary>
        Private Const UseMnemonicsDefault As Boolean = False
        ''' <summary>
        ''' Friend rather than Private, so code elsewhere in the assembly can read it.
        ''' ShouldSerializeOrientation compares against it, and ResetOrientation restores it.
        ''' </summary>
        Friend Const OrientationDefault As Orientation = System.Windows.Forms.Orientation.Horizontal
        ''' <summary>
        ''' The MaxTabGroups setter rejects only negative values, so this zero default is itself a
        ''' legal setting. ShouldSerializeMaxTabGroups writes nothing while it holds.
        ''' </summary>
        Private Const MaxTabGroupsDefault As Integer = 0
        ''' <summary>
        ''' SplitterWidth starts at 5. The setter accepts any value from zero upward, and
        ''' ShouldSerializeSplitterWidth reports a change only when the width differs from 5.
        ''' </summary>
        Private Const SplitterWidthDefault As Integer = 5

        Private Const BorderStyleDefault As MdiClientBorderStyle = MdiClientBorderStyle.Solid
        ' Default display style used for MDI tab groups
        Private Const MaximizedTabGroupDisplayStyleDefault As MaximizedMdiTabGroupDisplayStyle = MaximizedMdiTabGroupDisplayStyle.CompressUnmaximizedGroups

        ' Whether the selected tab group is displayed in maximized mode
        Private Const IsActiveTabGroupMaximizedDefault As Boolean = False
        ' Whether tab groups may be maximized and restored by the end user
        Private Const AllowMaximizeDefault As Boolean = False

        ''' <summary>
        ''' An index of -1 can never equal a zero-based position, so it is free to stand for the
        ''' case where no tab group is active.
        ''' </summary>
        Friend Const NoActiveTabGroupIndex As Integer = -1

        Friend Const DoubleBufferControlStyle As ControlStyles = ControlStyles.DoubleBuffer

        Friend Const RootTabGroupLevel As Integer = 0

        ''' <summary>
        ''' A Size structure can't be a Visual Basic Const, so this default is a Shared ReadOnly
        ''' field. ImageSize's field initializer, ShouldSerializeImageSize and ResetImageSize all
        ''' compare against it or restore it.
        ''' </summary>
        Private Shared ReadOnly ImageSizeDefault As Size

#End Region ' Constants

#Region "Class Data Members"

#Region "Private Variables"

        ' These variables are used to store the properties of this class


        Private container As IContainer

        '
        ' Events
        '
        Private Shared ReadOnly EventInitializeContextMenu As Object

        ''' <summary>
        ''' These event fields are Shared and ReadOnly. One object per event is therefore common to
        ''' every manager instance and can't be replaced after type initialization.
        ''' </summary>
        Private Shared ReadOnly EventInitializeTab As Object

        Private Shared ReadOnly EventInitializeTabGroup As Object

        Private Shared ReadOnly EventRestoreTab As Object

        Private Shared ReadOnly EventTabClosing As Object

        Private Shared ReadOnly EventTabClosed As Object

        Private Shared ReadOnly EventTabDragging As Object

        Private Shared ReadOnly EventTabDragOver As Object
        Private Shared ReadOnly EventTabDropped As Object

        Private Shared ReadOnly EventTabGroupResizing As Object

        Private Shared ReadOnly EventTabGroupResized As Object

        Private Shared ReadOnly EventTabGroupScrolling As Object

        Private Shared ReadOnly EventTabGroupScrolled As Object
        Private Shared ReadOnly EventTabSelecting As Object

        Private Shared ReadOnly EventTabSelected As Object

        Private Shared ReadOnly EventTabDisplaying As Object

        Private Shared ReadOnly EventTabDisplayed As Object

        Private Shared ReadOnly EventSplitterDragging As Object

        Private Shared ReadOnly EventSplitterDragged As Object
        Private Shared ReadOnly EventTabMoving As Object

        Private Shared ReadOnly EventTabMoved As Object

        Private Shared ReadOnly EventStoreTab As Object

        Private Shared ReadOnly EventTabActivated As Object

        ''' <summary>
        ''' Stays Nothing until EventManager is first read. From then on the getter keeps returning
        ''' this same instance.
        ''' </summary>
        Private _eventManager As TabbedMdiEventManager = Nothing

        ''' <summary>
        ''' Created on demand by the Appearances getter and set back to Nothing by ResetAppearances.
        ''' Test it with HasAppearances to avoid creating it.
        ''' </summary>
        Private _appearances As AppearancesCollection = Nothing

        ''' <summary>
        ''' Holds the reference assigned through ImageList. The setter also copies the reference to
        ''' the tab context menu when that menu exists.
        ''' </summary>
        Private _imageList As System.Windows.Forms.ImageList = Nothing

        ' Tab group settings
        Private _tabGroupSettings As MdiTabGroupSettings = Nothing

        ' Individual tab settings
        Private _tabSettings As MdiTabSettings = Nothing

        ''' <summary>
        ''' Created lazily by TabGroups. HasTabGroups treats Nothing and an empty collection alike
        ''' as having no groups.
        ''' </summary>
        Private _tabGroups As MdiTabGroupsCollection = Nothing

        ' Whether horizontal tab groups may be created
        Private _allowHorizontalTabGroups As Boolean = AllowHorizontalTabGroupsDefault
        ' Whether vertical tab groups may be created
        Private _allowVerticalTabGroups As Boolean = AllowVerticalTabGroupsDefault
        ' Whether tooltips are displayed
        Private _showToolTips As Boolean = ShowToolTipsDefault
        ' Determines whether mnemonics will be used for associated tabs
        Private _useMnemonics As Boolean = UseMnemonicsDefault

        ' Direction in which tab groups will be arranged
        Private _orientation As Orientation = OrientationDefault
        ' Determines the border style for the splitters.
        Private _splitterBorderStyle As UIElementBorderStyle = UIElementBorderStyle.Default

        ''' <summary>
        ''' Backs Appearance. Either the getter or the setter may create it, and it is hooked to
        ''' SubObjectPropChangeHandler only at that moment of creation.
        ''' </summary>
        Private appearanceHolder As AppearanceHolder = Nothing

        ''' <summary>
        ''' Backs SplitterAppearance. It is created and hooked in the same way as appearanceHolder.
        ''' </summary>
        Private splitterAppearanceHolder As AppearanceHolder = Nothing

        ' Used to specify the color in an image which serves as a transparent mask.
        Private _imageTransparentColor As Color = Color.Transparent

        ' Used to size images displayed on tab items
        Private _imageSize As Size = ImageSizeDefault

        ' Used to specify the max number of tab groups displayed
        Private _maxTabGroups As Integer = MaxTabGroupsDefault
        ' Used to specify the width of the splitters. The splitter width is used to size all splitters.
        Private _splitterWidth As Integer = SplitterWidthDefault
        ' Instance specific MdiParent property.
        Private _mdiParent As Form = Nothing
        Private _hiddenTabs As HiddenMdiTabsCollection = Nothing
        ' Used to specify the border style of the parent form's MdiClient window.
        Private _borderStyle As MdiClientBorderStyle = BorderStyleDefault
        Private _borderColor As Color = Color.Empty

        ' Whether this container allows an external drop
        Private allowExternalDrop As Boolean = False

        ' Style of MDI areas
        Private _viewStyle As ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Standard

        ''' <summary>
        ''' Default resolves to False in AllowNestedTabGroupsResolved, so only an explicit True
        ''' enables nesting.
        ''' </summary>
        Private _allowNestedTabGroups As DefaultableBoolean = DefaultableBoolean.Default

        ' Used to determine how tab groups should be displayed when one tab group is maximized
        Private _maximizedTabGroupDisplayStyle As MaximizedMdiTabGroupDisplayStyle = MaximizedTabGroupDisplayStyleDefault

        ' Whether to only show the active tab group (i.e. only its tabs are displayed)
        Private _isActiveTabGroupMaximized As Boolean = IsActiveTabGroupMaximizedDefault
        ' Whether tab groups may be maximized and restored by the end user
        Private _allowMaximize As Boolean = AllowMaximizeDefault

        ' subobject property change delegate
        Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler = Nothing

        ' Are we in the midst of being initalized
        Private _isInitializing As Boolean = False

        ' runtime license
        Private license As UltraLicense = Nothing

        Private hookedMdiParent As Boolean = False

        ' Whether we've initiated a subclass the MdiClient window
        Private hookedMdiClient As Boolean = False
        ' Subclasser used to subclass the MdiClient window
        Private mdiClientSubclasser As IMdiClientWindow = Nothing

        ' Used to subclass the MdiParent window
        Private mdiParentSubclasser As IMdiParentWindow = Nothing

        ' Indicates whether we are presently activating an MdiChild form.
        Private _isActivatingMdiChild As Boolean = False

        ' Whether we're in the midst of creating tabs for all the MdiChildren.
        Private _isRestoringTabs As Boolean = False

        Private mdiClient As MdiClient = Nothing

        ' Whether are we in the midst of being disposed
        Private _isDisposing As Boolean = False

        Private isSubclasserActivatingMdiChild As Boolean = False



        ''' <summary>
        ''' The setters reach this object through the TabGroupManager property when they call
        ''' DirtyAllTabGroups.
        ''' </summary>
        Private _tabGroupManager As TabGroupInfoManager = Nothing

        Private _splitterAppearanceCallback As ResolveAppearanceCallback = Nothing

        Private lastActiveTabGroup As MdiTabGroup = Nothing

        Private suspendLayoutRequests As Integer = 0

        Private currentTabGroupExtentVersion As Integer = Integer.MinValue

        Private invokeTabGroupResized As Boolean = False

        Private suspendExtentInitialization As Boolean = False

        Private lastMdiClientSize As Size = Size.Empty

        Private cachedActiveTab As MdiTab = Nothing

        Private minDelta As Integer = 0

        Private maxDelta As Integer = 0

        Private _tabContextMenu As Infragistics.Win.IGControls.IGContextMenu = Nothing

        Private menuItems As System.Windows.Forms.MenuItem() = Nothing

        ' Delegates to handle the clicking and disposing of cloned menu items
        Private _menuItemClickHandler As EventHandler = Nothing
        Private _menuItemDisposedHandler As EventHandler = Nothing

        Private tabForContextMenu As MdiTab = Nothing

        ' Should be set to true when in code that releases tab.Tag references
        Private _isReleasingTabs As Boolean = False

        ' Set to true when we need to skip initializing the ContextMenu.
        Private ignoreContextMenuPopup As Boolean = False

        Private hookedIdle As Boolean = False

        Private serializedActiveTabGroupIndex As Integer = 0

        Private newTabGroupHorzImgStream As System.IO.Stream = Nothing
        Private newTabGroupVertImgStream As System.IO.Stream = Nothing
        Private newTabGroupVertImgStreamVS2005 As System.IO.Stream = Nothing
        Private newTabGroupHorzImage As System.Drawing.Bitmap = Nothing
        Private newTabGroupVertImage As System.Drawing.Bitmap = Nothing
        Private newTabGroupVertImageVS2005 As System.Drawing.Bitmap = Nothing

        Private ensuringTabIsSelected As Boolean = False

        Private _positioningControls As Boolean = False

        Private hasUnmanagedCodeRights As Boolean = True

        Private dragHelper As DragDropHelper = Nothing

        Private restoringTabGroup As Boolean = False

        Private lastActivatedTab As MdiTab = Nothing

        Private _maximizedTabGroup As MdiTabGroup = Nothing

        Private isDraggingTab As Boolean = False

#End Region 'Private Variables

#End Region ' Class Data Members

#Region "Constructors"

        ''' <summary>
        ''' Validates the license for this type. TryCast leaves license as Nothing when the returned
        ''' object is not an UltraLicense. Only FileNotFoundException is swallowed: a missing file
        ''' leaves license Nothing, while any other exception from Validate propagates out of the
        ''' constructor.
        ''' </summary>
        Public Sub New()
            Try
                Me.license = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraTabbedMdiManager), Me), Infragistics.Shared.UltraLicense)
            Catch ex As System.IO.FileNotFoundException
            End Try
        End Sub

        ''' <summary>
        ''' Runs the parameterless constructor first, so license validation always happens, and then
        ''' registers the manager with the container. A Nothing container is accepted and simply
        ''' skips registration.
        ''' </summary>
        Public Sub New(ByVal container As IContainer)
            MyClass.New()
            Me.container = container

            If Not Me.container Is Nothing Then
                Me.container.Add(Me)
            End If

        End Sub

#End Region ' Constructors

#Region "Properties"

#Region "Non-Browsable Properties"

        ''' <summary>
        ''' Provides access to the TabbedMdiEventManager instance that can be used to 
        ''' enable events.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property EventManager() As TabbedMdiEventManager
            Get
                ' The first read builds an event manager bound to this instance. Later reads
                ' return the same object.
                If Me._eventManager Is Nothing Then

                    Me._eventManager = New TabbedMdiEventManager(Me)

                End If

                Return Me._eventManager
            End Get
        End Property

        ''' <summary>
        ''' Derives the active tab from the MDI parent's ActiveMdiChild on each read instead of
        ''' storing it. The result is Nothing when there is no MdiParent or no active child.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ActiveTab() As MdiTab
            Get
                If Me.MdiParent Is Nothing Then
                    Return Nothing
                End If

                Dim activeChild As Form = Me.MdiParent.ActiveMdiChild

                If activeChild Is Nothing Then
                    Return Nothing
                End If

                ' If the manager has been initialized, create a tab object associated with the 
                ' MdiChild form if one doesn't exist.
                Dim createTabIfNeeded As Boolean = Not Me.IsInitializing AndAlso _
                    Not Me.IsReleasingTabs AndAlso Not Me.IsRestoringTabs AndAlso _
                    Not Me.IsDisposing


                ' While the manager is initializing, releasing tabs, restoring tabs or disposing,
                ' createTabIfNeeded is False, so the lookup runs without asking GetTabFromForm to
                ' create a tab. Outside those states, reading ActiveTab for a child without a tab
                ' may create one.
                Return Me.GetTabFromForm(activeChild, True, False, createTabIfNeeded)
            End Get
        End Property

        <Browsable(False), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
            Public ReadOnly Property HasTabSettings() As Boolean
            Get
                ' Reads the field directly, so callers can test for settings without the
                ' TabSettings getter allocating them.
                Return Me._tabSettings IsNot Nothing

            End Get
        End Property


        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasTabGroupSettings() As Boolean
            Get
                ' As with HasTabSettings, this reads the field directly, so checking never
                ' allocates a settings object.
                Return Me._tabGroupSettings IsNot Nothing

            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasTabGroups() As Boolean
            Get
                ' An allocated but empty collection counts as having no groups. For example, once
                ' every group has been removed this returns False, and both
                ' ShouldSerializeTabGroups and ResetTabGroups exit at once.
                Return Me._tabGroups IsNot Nothing AndAlso Me._tabGroups.Count > 0
            End Get
        End Property
#End Region ' Non-Browsable Properties

#Region "Public Browsable Properties"

        ''' <summary>
        ''' Used to store and apply common Appearance settings to various parts of the control.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Use the Appearances collection to store commonly used appearance settings so that 
        ''' they may be applied to various parts of the control that use Appearance. Use the 
        ''' relevant Appearance properties to set AppearanceIndex to specify the appearance using 
        ''' its unique key.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraTabbedMdiManager_P_Appearances"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Appearances() As AppearancesCollection
            Get
                ' On first access the collection is created and subscribed to
                ' SubObjectPropChangeHandler, so changes made inside it reach this manager.
                ' Reading Appearances therefore always leaves a collection allocated.
                If Nothing Is Me._appearances Then
                    Me._appearances = New AppearancesCollection(Me)
                    AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._appearances
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether the <see cref="Appearances"/> collection has been instantiated.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearances() As Boolean
            Get
                Return Not Me._appearances Is Nothing
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeAppearances() As Boolean
            ' Writes the collection only when it exists and holds at least one appearance. An
            ' empty collection created merely by a getter is not serialized.
            Return Me._appearances IsNot Nothing AndAlso Me._appearances.Count > 0
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearances()
            ' Unhooks the handler before dropping the collection, so the discarded instance no
            ' longer raises into this manager. When no collection was ever created, no
            ' notification is sent.
            If Me._appearances IsNot Nothing Then
                RemoveHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._appearances = Nothing
                Me.NotifyPropChange(TabbedMdiPropertyIds.Appearances)
            End If
        End Sub

        ''' <summary>
        ''' Returns or sets an ImageList control that contains the images to be displayed in elements.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">To use images, set the ImageList property of the <b>UltraTabbedMdiManager</b> 
        ''' to the appropriate ImageList control. The ImageList control itself is assigned to a form, 
        ''' so you don't have to keep it visible in design view. Set the ImageIndex property 
        ''' to the index of the image of the ImageList that you want to use.</p>
        ''' </remarks>
        <DefaultValue(CStr(Nothing)), LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraTabbedMdiManager_P_ImageList")> _
        Public Property ImageList() As ImageList
            Get
                Return Me._imageList
            End Get
            Set(ByVal value As ImageList)
                ' This is a reference comparison. Assigning the same ImageList again does nothing
                ' and skips every notification.
                If Me._imageList Is value Then
                    Return
                End If

                Me._imageList = value

                ' During initialization DirtyTabGroups is skipped, but the context menu update and
                ' NotifyPropChange below still run.
                If Not Me.IsInitializing Then
                    Me.DirtyTabGroups(TabbedMdiPropertyIds.ImageList)
                End If

                If Not Me.tabContextMenu Is Nothing Then
                    ' If we had already auto created the simulated context menu, we have 
                    ' to propagate the image list reference when it is set.
                    '
                    Me.tabContextMenu.ImageList = value
                End If

                Me.NotifyPropChange(TabbedMdiPropertyIds.ImageList)
            End Set
        End Property

        Protected Function ShouldSerializeImageList() As Boolean
            Return Not Me._imageList Is Nothing
        End Function

        Public Sub ResetImageList()
            ' Resets through the setter, so a reset also updates the context menu and raises the
            ' same notifications as an ordinary assignment.
            Me.ImageList = Nothing
        End Sub

        <LocalizedDescription("LD_UltraTabbedMdiManager_P_TabSettings"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property TabSettings() As MdiTabSettings
            Get
                ' The handler is attached only when the settings object is created, so repeated
                ' reads never subscribe it twice.
                If Me._tabSettings Is Nothing Then
                    Me._tabSettings = New MdiTabSettings(Me)

                    AddHandler Me._tabSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                Return Me._tabSettings

            End Get
        End Property

        Protected Function ShouldSerializeTabSettings() As Boolean
            ' Calling TabSettings creates the settings object if it is absent, so _tabSettings
            ' can't be Nothing by the time the OrElse is evaluated. ForceSerialization is
            ' consulted only when ShouldSerialize returns False.
            Return Me.TabSettings.ShouldSerialize() OrElse Me._tabSettings.ForceSerialization
        End Function

        Public Sub ResetTabSettings()
            ' The HasTabSettings guard avoids creating a settings object just to reset it. When
            ' none exists there is nothing to reset.
            If Me.HasTabSettings Then
                Me.TabSettings.Reset()
            End If
        End Sub


        <LocalizedDescription("LD_UltraTabbedMdiManager_P_TabGroupSettings"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property TabGroupSettings() As MdiTabGroupSettings
            Get
                If Me._tabGroupSettings Is Nothing Then
                    Me._tabGroupSettings = New MdiTabGroupSettings(Me)

                    AddHandler Me._tabGroupSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                Return Me._tabGroupSettings

            End Get
        End Property

        Protected Function ShouldSerializeTabGroupSettings() As Boolean
            ' As in ShouldSerializeTabSettings, the getter call guarantees that _tabGroupSettings
            ' exists before ForceSerialization is read.
            Return Me.TabGroupSettings.ShouldSerialize() OrElse Me._tabGroupSettings.ForceSerialization
        End Function

        Public Sub ResetTabGroupSettings()
            ' Same guard as ResetTabSettings: the group settings are never created just to be
            ' reset.
            If Me.HasTabGroupSettings Then
                Me.TabGroupSettings.Reset()
            End If
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property TabGroups() As MdiTabGroupsCollection
            Get
                If Me._tabGroups Is Nothing Then
                    ' Unlike the two settings objects, the collection is created without the
                    ' manager passed in. It is still hooked to SubObjectPropChangeHandler.
                    Me._tabGroups = New MdiTabGroupsCollection()

                    AddHandler Me._tabGroups.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                Return Me._tabGroups

            End Get
        End Property

        Protected Function ShouldSerializeTabGroups() As Boolean
            If Not Me.HasTabGroups Then
                Return False
            End If

            ' Returns True as soon as any group reports something to serialize. The loop stops at
            ' the first such group, and the result is False only when no group has anything to
            ' write.
            For Each tabGroup As MdiTabGroup In Me.TabGroups
                If tabGroup.ShouldSerialize() Then
                    Return True
                End If
            Next

            Return False
        End Function

        Public Sub ResetTabGroups()
            If Not Me.HasTabGroups Then
                Return
            End If

            ' Each group is reset and its extent set to 0 inside the loop. A single
            ' InitializeTabGroupExtents(True) call then runs only after every group has been
            ' zeroed.
            For Each tabGroup As MdiTabGroup In Me.TabGroups
                tabGroup.Reset()
                tabGroup.InitializeExtent(0)
            Next

            Me.InitializeTabGroupExtents(True)
        End Sub


        ''' <summary>
        ''' Determines whether horizontal TabGroups may be created.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTabbedMdiManager_P_AllowHorizontalTabGroups")> _
        Public Property AllowHorizontalTabGroups() As Boolean
            Get
                Return Me._allowHorizontalTabGroups
            End Get
            Set(ByVal value As Boolean)
                ' The early return keeps NotifyPropChange from firing for an unchanged value. The
                ' other setters in this region follow the same pattern.
                If Me._allowHorizontalTabGroups = value Then
                    Return
                End If

                Me._allowHorizontalTabGroups = value

                ' Unlike UseMnemonics, this setter only notifies. No tab groups are dirtied.
                Me.NotifyPropChange(TabbedMdiPropertyIds.AllowHorizontalTabGroups)
            End Set
        End Property

        Public Function ShouldSerializeAllowHorizontalTabGroups() As Boolean
            Dim defaultValue As Boolean = AllowHorizontalTabGroupsDefault
            ' Reports a change only when the value differs from its default. With the default
            ' True, False is serialized and True is not.
            Return Not (Me.AllowHorizontalTabGroups = defaultValue)
        End Function

        Public Sub ResetAllowHorizontalTabGroups()
            Me.AllowHorizontalTabGroups = AllowHorizontalTabGroupsDefault
        End Sub


        ''' <summary>
        ''' Determines whether vertical TabGroups may be created.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTabbedMdiManager_P_AllowVerticalTabGroups")> _
        Public Property AllowVerticalTabGroups() As Boolean
            Get
                Return Me._allowVerticalTabGroups
            End Get
            Set(ByVal value As Boolean)
                If Me._allowVerticalTabGroups = value Then
                    Return
                End If

                Me._allowVerticalTabGroups = value

                Me.NotifyPropChange(TabbedMdiPropertyIds.AllowVerticalTabGroups)
            End Set
        End Property

        Public Function ShouldSerializeAllowVerticalTabGroups() As Boolean
            Dim defaultValue As Boolean = AllowVerticalTabGroupsDefault
            ' The default is True, so this returns True only after vertical groups have been
            ' turned off.
            Return Not (Me.AllowVerticalTabGroups = defaultValue)
        End Function

        Public Sub ResetAllowVerticalTabGroups()
            Me.AllowVerticalTabGroups = AllowVerticalTabGroupsDefault
        End Sub


        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTabbedMdiManager_P_AllowNestedTabGroups")> _
        Public Property AllowNestedTabGroups() As DefaultableBoolean
            Get
                Return Me._allowNestedTabGroups
            End Get
            Set(ByVal value As DefaultableBoolean)
                ' Equality is checked before validation, so assigning the current value returns
                ' without being validated.
                If Me._allowNestedTabGroups = value Then
                    Return
                End If

                ' Enum.IsDefined rejects numeric values outside DefaultableBoolean, such as
                ' CType(99, DefaultableBoolean). The InvalidEnumArgumentException carries the
                ' offending integer and the enum type.
                If Not [Enum].IsDefined(GetType(DefaultableBoolean), value) Then
                    Throw New InvalidEnumArgumentException( _
                        SR.GetString(Nothing, "LE_V2_Exception_8"), _
                        CInt(value), _
                        GetType(DefaultableBoolean))
                End If

                Me._allowNestedTabGroups = value

                ' Every group is dirtied through the TabGroupManager, but not during
                ' initialization. NotifyPropChange still runs in both cases.
                If Not Me.IsInitializing Then
                    Me.TabGroupManager.DirtyAllTabGroups()
                End If

                Me.NotifyPropChange(TabbedMdiPropertyIds.AllowNestedTabGroups)
            End Set
        End Property

        Public Function ShouldSerializeAllowNestedTabGroups() As Boolean
            ' Default is the initial value, so only an explicit True or False is serialized.
            Return Not (Me.AllowNestedTabGroups = DefaultableBoolean.Default)
        End Function

        Public Sub ResetAllowNestedTabGroups()
            Me.AllowNestedTabGroups = DefaultableBoolean.Default
        End Sub


        ''' <summary>
        ''' Resolves the effective <b>AllowNestedTabGroups</b> property.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property AllowNestedTabGroupsResolved() As Boolean
            Get
                ' Only an explicit True yields True. Default gives False, the same result as an
                ' explicit False.
                Return Me._allowNestedTabGroups = DefaultableBoolean.True

            End Get
        End Property


        ''' <summary>
        ''' Determines whether tooltips are enabled.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTabbedMdiManager_P_ShowToolTips")> _
        Public Property ShowToolTips() As Boolean
            Get
                Return Me._showToolTips
            End Get
            Set(ByVal value As Boolean)
                If Me._showToolTips = value Then
                    Return
                End If

                Me._showToolTips = value

                Me.NotifyPropChange(TabbedMdiPropertyIds.ShowToolTips)
            End Set
        End Property

        Public Function ShouldSerializeShowToolTips() As Boolean
            Dim defaultValue As Boolean = ShowToolTipsDefault
            ' Serialized only when tooltips are turned off, because the default is True.
            Return Not (Me.ShowToolTips = defaultValue)
        End Function

        Public Sub ResetShowToolTips()
            Me.ShowToolTips = ShowToolTipsDefault
        End Sub


        ''' <summary>
        ''' Determines whether mnemonics are used for associated tabs.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTabbedMdiManager_P_UseMnemonics")> _
        Public Property UseMnemonics() As Boolean
            Get
                Return Me._useMnemonics
            End Get
            Set(ByVal value As Boolean)
                If Me._useMnemonics = value Then
                    Return
                End If

                Me._useMnemonics = value

                ' Unlike ImageList and SplitterWidth, DirtyTabGroups runs here even while
                ' IsInitializing is True.
                Me.DirtyTabGroups(TabbedMdiPropertyIds.UseMnemonics)

                Me.NotifyPropChange(TabbedMdiPropertyIds.UseMnemonics)
            End Set
        End Property

        ''' <summary>
        ''' Resets through the setter. Tab groups are dirtied only when the value was True, because
        ''' an unchanged value returns early.
        ''' </summary>
        Public Sub ResetUseMnemonics()
            Me.UseMnemonics = UseMnemonicsDefault
        End Sub


        ''' <summary>
        ''' Determines the direction in which TabGroups will be assigned.
        ''' </summary>
        <LocalizedDescription("LD_UltraTabbedMdiManager_P_Orientation"), LocalizedCategory("LC_Appearance")> _
        Public Property Orientation() As Orientation
            Get
                Return Me._orientation
            End Get
            Set(ByVal value As Orientation)
                If Me._orientation = value Then
                    Return
                End If

                ' Validation follows the equality check, so an out-of-range value throws only when
                ' it differs from the stored one.
                If Not [Enum].IsDefined(GetType(System.Windows.Forms.Orientation), value) Then
                    Throw New InvalidEnumArgumentException( _
                        SR.GetString(Nothing, "LE_V2_Exception_8"), _
                        CInt(value), _
                        GetType(System.Windows.Forms.Orientation))
                End If

                Me._orientation = value
                ' Splitter properties are synchronized first, and then the extents of every group
                ' are re-initialized. Both steps run even during initialization.
                Me.SynchronizeSplitterProperties()

                ' We don't need to mark all the tab groups as dirty. Simply re-initializing all
                ' the tab groups' extents should suffice.
                Me.InitializeTabGroupExtents(True)

                Me.NotifyPropChange(TabbedMdiPropertyIds.Orientation)
            End Set
        End Property

        Public Function ShouldSerializeOrientation() As Boolean
            Return Not (Me.Orientation = OrientationDefault)
        End Function

        Public Sub ResetOrientation()
            Me.Orientation = OrientationDefault
        End Sub

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraTabbedMdiManager_P_SplitterBorderStyle")> _
        Public Property SplitterBorderStyle() As UIElementBorderStyle
            Get
                Return Me._splitterBorderStyle
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Me._splitterBorderStyle = value Then
                    Return
                End If

                If Not [Enum].IsDefined(GetType(UIElementBorderStyle), value) Then
                    Throw New InvalidEnumArgumentException( _
                        SR.GetString(Nothing, "LE_V2_Exception_8"), _
                        CInt(value), _
                        GetType(UIElementBorderStyle))
                End If

                Me._splitterBorderStyle = value

                ' SynchronizeSplitterProperties runs in every case. The intersection refresh and
                ' the two dirtying calls are skipped while initializing.
                Me.SynchronizeSplitterProperties()

                If Not Me.IsInitializing Then
                    Me.RefreshSplitterIntersections()

                    Me.DirtyTabGroups(TabbedMdiPropertyIds.SplitterBorderStyle)
                    ' A border style change goes through both DirtyTabGroups with its property id
                    ' and the manager's DirtyAllTabGroups.
                    Me.TabGroupManager.DirtyAllTabGroups()
                End If

                Me.NotifyPropChange(TabbedMdiPropertyIds.SplitterBorderStyle)
            End Set
        End Property

        Public Function ShouldSerializeSplitterBorderStyle() As Boolean
            Return Not (Me.SplitterBorderStyle = UIElementBorderStyle.Default)
        End Function

        Public Sub ResetSplitterBorderStyle()
            Me.SplitterBorderStyle = UIElementBorderStyle.Default
        End Sub


        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property SplitterBorderStyleResolved() As UIElementBorderStyle
            Get
                ' An explicit style always wins. Default maps to Solid for the Office2003 and
                ' VisualStudio2005 view styles and to RaisedSoft for every other view style. For
                ' example, Default with Standard gives RaisedSoft, while an explicit Solid with
                ' Standard stays Solid.
                Dim result As UIElementBorderStyle = Me.SplitterBorderStyle

                If result <> UIElementBorderStyle.Default Then
                    Return result
                End If

                If Me.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Office2003 OrElse Me._viewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.VisualStudio2005 Then
                    Return UIElementBorderStyle.Solid
                End If

                Return UIElementBorderStyle.RaisedSoft

            End Get

        End Property


        ''' <summary>
        ''' Gets or sets the maximum number of MdiTabGroups allowed.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraTabbedMdiManager_P_MaxTabGroups")> _
        Public Property MaxTabGroups() As Integer
            Get
                Return Me._maxTabGroups
            End Get
            Set(ByVal value As Integer)
                If Me._maxTabGroups = value Then
                    Return
                End If

                ' Only negative counts throw. Zero, the default, is accepted.
                If value < 0 Then
                    Throw New ArgumentOutOfRangeException( _
                        SR.GetString(Nothing, "LE_V2_Exception_8"), _
                        value, _
                        SR.GetString(Nothing, "LE_V2_Exception_33"))
                End If

                ' A new maximum triggers no dirtying or layout refresh here, only the
                ' property-change notification.
                Me._maxTabGroups = value
                Me.NotifyPropChange(TabbedMdiPropertyIds.MaxTabGroups)
            End Set
        End Property

        Public Function ShouldSerializeMaxTabGroups() As Boolean
            Return Not (Me.MaxTabGroups = MaxTabGroupsDefault)
        End Function

        Public Sub ResetMaxTabGroups()
            Me.MaxTabGroups = MaxTabGroupsDefault
        End Sub


        ''' <summary>
        ''' Gets or sets the size of MdiTabSplitters.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraTabbedMdiManager_P_SplitterWidth")> _
        Public Property SplitterWidth() As Integer
            Get
                Return Me._splitterWidth
            End Get
            Set(ByVal value As Integer)
                If Me._splitterWidth = value Then
                    Return
                End If

                ' Zero is allowed; only negative widths throw.
                If value < 0 Then
                    Throw New ArgumentOutOfRangeException( _
                        SR.GetString(Nothing, "LE_V2_Exception_8"), _
                        value, _
                        SR.GetString(Nothing, "LE_V2_Exception_34"))
                End If

                Me._splitterWidth = value

                If Not Me.IsInitializing Then
                    Me.DirtyTabGroups(TabbedMdiPropertyIds.SplitterWidth)
                End If

                ' Only the CompressUnmaximizedGroups display style triggers a refresh of the
                ' maximized extents after a width change. The check runs even during
                ' initialization.
                If MaximizedMdiTabGroupDisplayStyle.CompressUnmaximizedGroups = Me.MaximizedTabGroupDisplayStyle Then
                    Me.RefreshMaximizedTabGroupExtents()
                End If

                Me.NotifyPropChange(TabbedMdiPropertyIds.SplitterWidth)
            End Set
        End Property

        Public Function ShouldSerializeSplitterWidth() As Boolean
            Return Not (Me.SplitterWidth = SplitterWidthDefault)
        End Function

        Public Sub ResetSplitterWidth()
            Me.SplitterWidth = SplitterWidthDefault
        End Sub


        ''' <summary>
        ''' Returns or sets a value indicating the size of the images displayed on tab items.
        ''' </summary>
        <LocalizedDescription("LD_UltraTabbedMdiManager_P_ImageSize"), LocalizedCategory("LC_Appearance")> _
        Public Property ImageSize() As Size
            Get
                Return Me._imageSize
            End Get
            Set(ByVal value As Size)

                ' Size equality compares both Width and Height, so assigning the same dimensions
                ' is a no-op.
                If Me._imageSize = value Then
                    Return
                End If

                ' A negative value in either dimension throws. For example, (16,-1) fails while
                ' (0,0) passes.
                If value.Width < 0 OrElse value.Height < 0 Then
                    Throw New ArgumentOutOfRangeException( _
                        SR.GetString(Nothing, "LE_V2_Exception_8"), _
                        value, _
                        "The 'ImageSize' must be at least (0,0).")
                End If

                Me._imageSize = value
                ' Called regardless of IsInitializing, unlike ImageTransparentColor.
                Me.DirtyTabGroups(TabbedMdiPropertyIds.ImageSize)

                Me.NotifyPropChange(TabbedMdiPropertyIds.ImageSize)
            End Set
        End Property

        Public Function ShouldSerializeImageSize() As Boolean
            Return Me.ImageSize <> ImageSizeDefault
        End Function

        Public Sub ResetImageSize()
            Me.ImageSize = ImageSizeDefault
        End Sub


        ''' <summary>
        ''' Specifies the color in an image which serves as a transparent mask.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraTabbedMdiManager_P_ImageTransparentColor")> _
        Public Property ImageTransparentColor() As Color
            Get
                Return Me._imageTransparentColor
            End Get
            Set(ByVal value As Color)
                If Me._imageTransparentColor = value Then
                    Return
                End If

                Me._imageTransparentColor = value
                ' DirtyTabGroups is skipped while initializing. NotifyPropChange always runs.
                If Not Me.IsInitializing Then
                    Me.DirtyTabGroups(TabbedMdiPropertyIds.ImageTransparentColor)
                End If

                Me.NotifyPropChange(TabbedMdiPropertyIds.ImageTransparentColor)
            End Set
        End Property

        Protected Function ShouldSerializeImageTransparentColor() As Boolean
            ' Any color other than Color.Transparent is serialized, including Color.Empty.
            Return Me.ImageTransparentColor <> Color.Transparent
        End Function

        Public Sub ResetImageTransparentColor()
            Me.ImageTransparentColor = Color.Transparent
        End Sub


        ''' <summary>
        ''' Determines whether only the tabs of the 'MdiTabGroup' containing the ActiveTab are displayed.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), Description("Determines whether only the tabs of the 'MdiTabGroup' containing the ActiveTab are displayed.")> _
        Public Property IsActiveTabGroupMaximized() As Boolean
            Get
                Return Me._isActiveTabGroupMaximized
            End Get
            Set(ByVal value As Boolean)
                If value = Me._isActiveTabGroupMaximized Then
                    Return
                End If

                Me._isActiveTabGroupMaximized = value

                ' VerifyMaximizedTabGroup runs after the field is updated, so it sees the new
                ' value.
                Me.VerifyMaximizedTabGroup()

                Me.NotifyPropChange(TabbedMdiPropertyIds.IsActiveTabGroupMaximized)
            End Set
        End Property

        ''' <summary>
        ''' Resets through the setter, so VerifyMaximizedTabGroup runs again whenever the value
        ''' actually changes.
        ''' </summary>
        Public Sub ResetIsActiveTabGroupMaximized()
            Me.IsActiveTabGroupMaximized = IsActiveTabGroupMaximizedDefault
        End Sub


        ''' <summary>
        ''' Determines the behavior of MdiTabGroups other than the active tab group when one tab group is maximized.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        Public Property MaximizedTabGroupDisplayStyle() As MaximizedMdiTabGroupDisplayStyle
            Get
                Return Me._maximizedTabGroupDisplayStyle
            End Get
            Set(ByVal value As MaximizedMdiTabGroupDisplayStyle)
                If value = Me._maximizedTabGroupDisplayStyle Then
                    Return
                End If

                If Not [Enum].IsDefined(GetType(MaximizedMdiTabGroupDisplayStyle), value) Then
                    Throw New InvalidEnumArgumentException( _
                        SR.GetString(Nothing, "LE_V2_Exception_8"), _
                        CInt(value), _
                        GetType(MaximizedMdiTabGroupDisplayStyle))
                End If

                Me._maximizedTabGroupDisplayStyle = value

                ' The maximized extents are refreshed on every change of display style, whether or
                ' not the manager is initializing.
                Me.RefreshMaximizedTabGroupExtents()

                Me.NotifyPropChange(TabbedMdiPropertyIds.MaximizedTabGroupDisplayStyle)
            End Set
        End Property

        Public Function ShouldSerializeMaximizedTabGroupDisplayStyle() As Boolean
            Return Not (Me.MaximizedTabGroupDisplayStyle = MaximizedTabGroupDisplayStyleDefault)
        End Function

        Public Sub ResetMaximizedTabGroupDisplayStyle()
            Me.MaximizedTabGroupDisplayStyle = MaximizedTabGroupDisplayStyleDefault
        End Sub


        ''' <summary>
        ''' Determines whether end users are allowed to maximize and restore MdiTabGroups.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), Description("Determines whether only the tabs of the 'MdiTabGroup' containing the ActiveTab are displayed.")> _
        Public Property AllowMaximize() As Boolean
            Get
                Return Me._allowMaximize
            End Get
            Set(ByVal value As Boolean)
                If value = Me._allowMaximize Then
                    Return
                End If

                Me._allowMaximize = value

                ' Same follow-up as IsActiveTabGroupMaximized: the maximized group is verified
                ' again with the new flag in place.
                Me.VerifyMaximizedTabGroup()

                Me.NotifyPropChange(TabbedMdiPropertyIds.AllowMaximize)
            End Set
        End Property

        Public Sub ResetAllowMaximize()
            Me.AllowMaximize = AllowMaximizeDefault
        End Sub


        ''' <summary>
        ''' The appearance object used by the controls of the UltraTabbedMdiManager.
        ''' </summary>
        <LocalizedDescription("LD_UltraTabbedMdiManager_P_Appearance"), LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Appearance() As AppearanceBase
            Get
                ' The getter creates the holder on first use, so it never dereferences a missing
                ' holder.
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                ' The collection is reassigned on every read, which also forces creation of the
                ' Appearances collection.
                Me.appearanceHolder.Collection = Me.Appearances

                Return Me.appearanceHolder.Appearance

            End Get
            Set(ByVal value As AppearanceBase)
                ' Continues only when there is no holder, the holder has no appearance yet, or a
                ' different object is being assigned. Assigning the object already held is a
                ' no-op, with no dirtying and no notification.
                If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse _
                    value IsNot Me.appearanceHolder.Appearance Then

                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder()
                        AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.appearanceHolder.Collection = Me.Appearances

                    Me.appearanceHolder.Appearance = value

                    ' Unlike SplitterAppearance, changing Appearance dirties the tab groups before
                    ' notifying.
                    Me.DirtyTabGroups(TabbedMdiPropertyIds.Appearance)

                    Me.NotifyPropChange(TabbedMdiPropertyIds.Appearance)
                End If
            End Set
        End Property


        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get

                ' Tests for an appearance without creating the holder, unlike reading Appearance.
                Return (Not Me.appearanceHolder Is Nothing AndAlso Me.appearanceHolder.HasAppearance)

            End Get
        End Property

        Protected Function ShouldSerializeAppearance() As Boolean
            ' HasAppearance is evaluated first with AndAlso, so the holder is known to exist when
            ' ShouldSerialize is called on it.
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function


        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetAppearance()
            ' There is nothing to reset when no holder exists or it holds no appearance. In that
            ' case no dirtying or notification happens.
            If Nothing Is Me.appearanceHolder OrElse Not Me.appearanceHolder.HasAppearance Then
                Return
            End If

            Me.appearanceHolder.Reset()

            ' We need to call dirty tab groups.
            '
            Me.DirtyTabGroups(TabbedMdiPropertyIds.Appearance)
            Me.NotifyPropChange(TabbedMdiPropertyIds.Appearance)

        End Sub

        <LocalizedDescription("LD_UltraTabbedMdiManager_P_SplitterAppearance"), LocalizedCategory("LC_Appearance"), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property SplitterAppearance() As AppearanceBase
            Get
                If Me.splitterAppearanceHolder Is Nothing Then
                    Me.splitterAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.splitterAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                Me.splitterAppearanceHolder.Collection = Me.Appearances

                Return Me.splitterAppearanceHolder.Appearance

            End Get
            Set(ByVal value As AppearanceBase)
                ' Same entry test as the Appearance setter, but only NotifyPropChange follows. Tab
                ' groups are not dirtied.
                If Me.splitterAppearanceHolder Is Nothing OrElse Not Me.splitterAppearanceHolder.HasAppearance OrElse _
                    value IsNot Me.splitterAppearanceHolder.Appearance Then

                    If Me.splitterAppearanceHolder Is Nothing Then
                        Me.splitterAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.splitterAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.splitterAppearanceHolder.Collection = Me.Appearances

                    Me.splitterAppearanceHolder.Appearance = value

                    Me.NotifyPropChange(TabbedMdiPropertyIds.SplitterAppearance)
                End If
            End Set
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasSplitterAppearance() As Boolean
            Get
                Return Not Me.splitterAppearanceHolder Is Nothing AndAlso Me.splitterAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeSplitterAppearance() As Boolean
            ' Short-circuits like ShouldSerializeAppearance, so ShouldSerialize is never called on
            ' a missing holder.
            Return HasSplitterAppearance AndAlso Me.splitterAppearanceHolder.ShouldSerialize()

        End Function

#End Region ' Public Browsable Properties

#End Region ' Properties

    End Class
End Namespace
